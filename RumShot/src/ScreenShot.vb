Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Captures the whole virtual desktop, spanning all monitors, into a bitmap held by the instance.
''' TakeShot first records the virtual screen rectangle, then ResetShot disposes any earlier bitmap
''' and allocates one of that size. TakeShot paints it in the desktop colour and BitBlts the desktop
''' window's pixels into it, offset by the rectangle's origin. Rect and ShotImage expose the last
''' rectangle and bitmap; until TakeShot runs they are Rectangle.Empty and Nothing.
''' </summary>
Public Class ScreenShot
    ''' <summary>
    ''' Combined with CAPTUREBLT at the BitBlt call, so layered windows are included in the copy.
    ''' </summary>
    Public Const SRCCOPY As Int32 = &HCC0020
    Private Const CAPTUREBLT As Int32 = &H40000000

    Private _RectScreen As System.Drawing.Rectangle = Rectangle.Empty
    ''' <summary>
    ''' Replaced on every TakeShot, so a reference taken from ShotImage is left pointing at a
    ''' disposed bitmap after the next shot.
    ''' </summary>
    Private _Shot As Bitmap

    <System.Runtime.InteropServices.DllImport("gdi32.dll")> _
    Private Shared Function StretchBlt(ByVal hdcDst As IntPtr, ByVal xDst As Integer, ByVal yDst As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal ulRop As Integer) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="CreateDC")> _
    Private Shared Function CreateDC(ByVal lpszDriver As IntPtr, ByVal lpszDevice As String, ByVal lpszOutput As IntPtr, ByVal lpInitData As IntPtr) As IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteDC")> _
    Private Shared Function DeleteDC(ByVal hdc As IntPtr) As IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetWindowDC")> _
    Private Shared Function GetWindowDC(ByVal hwnd As IntPtr) As IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="ReleaseDC")> _
    Private Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Int32
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetDesktopWindow")> _
    Private Shared Function GetDesktopWindow() As IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="BitBlt")> _
    Private Shared Function BitBlt _
   (ByVal hDestDC As IntPtr, _
    ByVal x As Integer, _
    ByVal y As Integer, _
    ByVal nWidth As Integer, _
    ByVal nHeight As Integer, _
    ByVal hSrcDC As IntPtr, _
    ByVal xSrc As Integer, _
    ByVal ySrc As Integer, _
    ByVal dwRop As Integer) As Integer
    End Function

    Public Sub TakeShot()

        ' Get the rectangle of the entire screen.
        _RectScreen = SystemInformation.VirtualScreen
        ' Must follow the assignment above, because ResetShot sizes the new bitmap from
        ' _RectScreen.
        ResetShot()
        ' create a graphics contect and clear the screenshot out to 
        ' the desktop colour before copying the desktop
        ' into it.
        Dim dibGraph As Graphics = Graphics.FromImage(_Shot)

        dibGraph.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        ' With one 1920x1080 monitor the origin is 0,0, so the fill covers the whole bitmap and
        ' any pixel BitBlt cannot read keeps the desktop colour.
        dibGraph.FillRectangle(SystemBrushes.Desktop, 0, 0, _RectScreen.Width - _RectScreen.X, _RectScreen.Height - _RectScreen.Y)

        ' While the HDC is held the Graphics object must not be drawn on; it is handed back at the
        ' ReleaseHdc call below.
        Dim hDC As IntPtr = dibGraph.GetHdc()
        Dim desktopDC, deskhwnd As IntPtr

        deskhwnd = GetDesktopWindow()
        desktopDC = GetWindowDC(deskhwnd)

        ' Reading from the virtual screen origin maps a monitor left of the primary, where X is
        ' negative such as -1920, onto bitmap column 0.
        Dim succeeded As Boolean = BitBlt(hDC, 0, 0, _RectScreen.Width, _RectScreen.Height, desktopDC, _RectScreen.X, _RectScreen.Y, SRCCOPY Or CAPTUREBLT)

        ' Both device contexts are given back before the Graphics is disposed; a window DC that is
        ' never released stays held.
        ReleaseDC(deskhwnd, desktopDC)
        dibGraph.ReleaseHdc(hDC)

        dibGraph.Dispose()
        ' Hmm Smells yummy!
    End Sub

    Private Sub ResetShot()
        ' creates a clean bitmap image of the correct size.
        If Not _Shot Is Nothing Then
            _Shot.Dispose()
        End If
        ' A zero-sized rectangle makes the Bitmap constructor throw an ArgumentException.
        _Shot = New Bitmap(_RectScreen.Width, _RectScreen.Height)
    End Sub

    Public ReadOnly Property Rect() As System.Drawing.Rectangle
        Get
            Return _RectScreen
        End Get
    End Property

    Public ReadOnly Property ShotImage() As System.Drawing.Bitmap
        Get
            Return _Shot
        End Get
    End Property

End Class
