''' <summary>
''' Borderless layered window that shows a themed preview of the screen beneath it. UpdateWindow
''' composes everything into one ARGB bitmap and hands it to UpdateLayeredWindow. GeneratePreview
''' cuts the theme's shot rectangle out of the _Screen image at the window's current position,
''' MaskPreview2 applies the theme's alpha mask, and the slice is stacked among the theme's layer
''' images before the pop button is drawn on top. A left-button drag starts a native caption drag,
''' and each move either redraws at once when UpdateRealtime is set or waits for a 500 ms timer to
''' find the window at rest. _Loading stops that timer from drawing before Load has done the first
''' draw.
''' </summary>
Public Class frmPop

#Region "Functions & Variables"
    'Window API Calls
    'Window drawing
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Private Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    Private Declare Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As IntPtr
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As IntPtr
    Private Declare Function SaveDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Private Declare Function RestoreDC Lib "gdi32" (ByVal hdc As IntPtr, ByVal nSavedDC As IntPtr) As IntPtr

    'Window image editing
    Private Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    ''' <summary>
    ''' Copies the bitmap selected into hdcSrc onto the layered window at pptDst with size psize;
    ''' with ULW_ALPHA, the source's per-pixel alpha and the blend settings decide how see-through
    ''' each pixel of the window is.
    ''' </summary>
    Private Declare Function UpdateLayeredWindow Lib "user32" _
        (ByVal hwnd As IntPtr, _
         ByVal hdcDst As IntPtr, _
         ByRef pptDst As POINTAPI, _
         ByRef psize As ST_SIZE, _
         ByVal hdcSrc As IntPtr, _
         ByRef pptSrc As POINTAPI, _
         ByVal crKey As IntPtr, _
         ByRef pblend As BLENDFUNCTION, _
         ByVal dwFlags As Integer) _
    As IntPtr
    Private Declare Function SetWindowPos Lib "user32" _
        (ByVal hwnd As Integer, _
         ByVal hWndInsertAfter As Integer, _
         ByVal x As Integer, _
         ByVal y As Integer, _
         ByVal cx As Integer, _
         ByVal cy As Integer, _
         ByVal wFlags As Integer) _
    As Integer
    Private Declare Function SetWindowLong Lib "user32" _
    Alias "SetWindowLongA" _
    (ByVal hwnd As Integer, _
     ByVal nIndex As Integer, _
     ByVal dwNewLong As Integer) _
    As Integer
    Private Declare Function GetWindowLong Lib "user32" _
    Alias "GetWindowLongA" _
    (ByVal hwnd As Integer, _
     ByVal nIndex As Integer) _
    As Integer

    Private Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Private Declare Function SendMessage Lib "user32" _
    Alias "SendMessageA" _
    (ByVal hwnd As System.IntPtr, _
     ByVal wMsg As Integer, _
     ByVal wParam As Integer, _
     ByVal lParam As Integer) _
    As Integer
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySoundA" (ByVal lpszName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer

    Private Declare Function RegisterHotKey Lib "user32" _
    (ByVal hwnd As Integer, _
     ByVal id As Integer, _
     ByVal fsModifiers As Integer, _
     ByVal vk As Integer) _
    As Integer

    Private Declare Function ReleaseCapture Lib "user32.dll" () As Integer
    Private Declare Function GetWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function FindWindowEx Lib "user32.dll" Alias "FindWindowExA" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer

    'Other Windows API calls
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Integer, ByVal dwMaximumWorkingSetSize As Integer) As Integer

    'Declarations req. by API
    Private Structure ST_SIZE
        Dim cx As Integer
        Dim cy As Integer
    End Structure

    Private Structure RECT
        Dim Left As Long
        Dim Top As Long
        Dim Right As Long
        Dim Bottom As Long
    End Structure

    Private Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    ''' <summary>
    ''' Four bytes in the order the native structure expects; UpdateWindow fills it for per-pixel
    ''' alpha at full constant opacity.
    ''' </summary>
    Private Structure BLENDFUNCTION
        Dim BlendOp As Byte
        Dim BlendFlags As Byte
        Dim SourceConstantAlpha As Byte
        Dim AlphaFormat As Byte
    End Structure

    Private Structure WINDOWPOS
        Dim hwnd As Integer
        Dim hWndInsertAfter As Integer
        Dim x As Integer
        Dim y As Integer
        Dim cx As Integer
        Dim cy As Integer
        Dim flags As Integer
    End Structure
    Private _IEHandle As IntPtr

    ''' <summary>
    ''' Passing 0 as the new parent makes the window behind Handle a top-level window again.
    ''' </summary>
    Public Shared Sub FormOrderReset(ByVal Handle As IntPtr)
        SetParent(Handle, 0)
    End Sub

    ''' <summary>
    ''' Tells UpdateLayeredWindow to use the blend function, so the bitmap's alpha channel shapes
    ''' the window.
    ''' </summary>
    Private Const ULW_ALPHA As Integer = &H2
    Private Const GWL_EXSTYLE As Integer = (-20)
    Private Const GWL_STYLE As Integer = (-16)
    Private Const WS_CHILD As Integer = &H40000000
    Private Const HWND_BOTTOM As Integer = 1
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    Private Const WS_EX_TRANSPARENT As Integer = &H20
    Private Const WS_EX_LAYERED As Integer = &H80000
    Private Const WS_EX_TOOLWINDOW As Integer = &H80
    Private Const WS_POPUP As Integer = &H80000000
    Private Const HWND_TOP As Integer = 0
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOSENDCHANGING As Integer = &H400
    Private Const AC_SRC_OVER As Byte = &H0
    Private Const AC_SRC_ALPHA As Byte = &H1
    Private Const CS_DROPSHADOW As Long = &H20000

    Private Const WM_DISPLAYCHANGE As Integer = &H7E
    Private Const WM_WINDOWPOSCHANGED As Integer = &H47
    Private Const WM_WINDOWPOSCHANGING As Integer = &H46
    Private Const WM_USER As Integer = &H400
    Private Const WM_HOTKEY As Integer = &H312
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const WM_NCPAINT As Integer = &H85
    Private Const WM_LBUTTONDBLCLK As Integer = &H203
    Private Const WM_MBUTTONDBLCLK As Integer = &H209
    Private Const WM_RBUTTONDBLCLK As Integer = &H206
    Private Const WM_CTLCOLOREDIT As Integer = &H133
    Private Const HTCAPTION As Integer = 2
    Private Const SND_FILENAME As Integer = &H20000
    Private Const GW_CHILD As Integer = 5
    Private Const GW_HWNDNEXT As Integer = 2
    Private Const WM_GETTEXT As Integer = &HD
    Private Const WM_GETTEXTLENGTH As Integer = &HE
#End Region

#Region "Mouse Events"
    ''' <summary>
    ''' Last generated preview, PreviewWidth by PreviewHeight; it is Nothing until the first
    ''' GeneratePreview, which disposes and replaces it on every call.
    ''' </summary>
    Private _PreviewSlice As Bitmap
#End Region

#Region "Properties"
    ''' <summary>
    ''' WS_EX_LAYERED is assigned as the whole extended style rather than combined with the base
    ''' value, so other extended styles from the base CreateParams are dropped; the layered style is
    ''' what lets UpdateWindow call UpdateLayeredWindow on this handle.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim _Params As System.Windows.Forms.CreateParams = MyBase.CreateParams
            _Params.ExStyle = WS_EX_LAYERED
            Return _Params
        End Get
    End Property
    Private _Loading As Boolean
    ''' <summary>
    ''' The window takes the theme's preview size and the pop button sits 4 pixels in from the
    ''' top-right corner; for example, a width of 300 and a button width of 20 give Left 276.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Size = New Size(Settings.Theme.PreviewWidth, Settings.Theme.PreviewHeight)
        _ButtonPop.Left = Me.Width - 4 - _ButtonPop.Width
        _ButtonPop.Top = 4
        ' While True, MoveTimerElapsed will not redraw; Load clears it only after its own
        ' UpdateWindow.
        _Loading = True
    End Sub

    Private Sub frmPop_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Me.Close()
    End Sub
    ''' <summary>
    ''' Created on the first move and reused afterwards; while running it checks the window position
    ''' every 500 ms.
    ''' </summary>
    Private _MoveTimer As Timers.Timer
    ''' <summary>
    ''' Position seen at the last check; the same position at two checks in a row means the drag has
    ''' stopped.
    ''' </summary>
    Private _LastPos As System.Drawing.Point
    Private Sub frmPop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateWindow()
        _Loading = False
    End Sub

    Private Sub frmPop_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Only left-button drags start the native move, and none while the wait cursor shows
        ' during masking.
        If e.Button = Windows.Forms.MouseButtons.Left And Me.Cursor <> Windows.Forms.Cursors.WaitCursor Then
            ' Capture is released and a caption hit is sent so Windows runs its own window drag.
            ReleaseCapture()
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub



#End Region

#Region "Control Previewing"
    ''' <summary>
    ''' Renders the control through its own painting into a new bitmap of its size, which the caller
    ''' must dispose. UpdateWindow needs this because the layered window's image comes wholly from
    ''' the bitmap passed to UpdateLayeredWindow.
    ''' </summary>
    Private Function CreateScreenshot(ByVal Control As Control) As Bitmap
        Dim Shot As New Bitmap(Control.Width, Control.Height)
        Control.DrawToBitmap(Shot, New Rectangle(0, 0, Control.Width, Control.Height))
        Return Shot
    End Function

    ''' <summary>
    ''' Writes the mask's alpha into the preview in place, through locked pixel memory and
    ''' single-byte Marshal reads and writes; the form is blocked and a progress window shows while
    ''' it runs.
    ''' </summary>
    Private Sub MaskPreview2(ByRef Preview As Bitmap)
        If Settings.Theme.ShotMask Is Nothing Then Exit Sub

        'Lock the images to memory
        ' Get a reference to the images.
        Dim MaskRef As System.Drawing.Imaging.BitmapData
        Dim SliceRef As System.Drawing.Imaging.BitmapData
        ' Locked in the preview's own format; the Shot passed in by GeneratePreview is
        ' Format32bppArgb, whose 4 bytes per pixel the offsets below rely on.
        SliceRef = Preview.LockBits(New Rectangle(0, 0, Preview.Width, Preview.Height), System.Drawing.Imaging.ImageLockMode.ReadWrite, Preview.PixelFormat)
        MaskRef = Settings.Theme.ShotMask.LockBits(New Drawing.Rectangle(0, 0, Settings.Theme.ShotMask.Width, Settings.Theme.ShotMask.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, Settings.Theme.ShotMask.PixelFormat)

        Dim bytes As Integer = Preview.Width * Preview.Height * 4

        Dim pixelSize As Integer = 4
        Dim stride As Integer = SliceRef.Stride

        ' Input to this form is disabled and the progress window is centred over it; a 300-pixel
        ' form and a 200-pixel progress window put it 50 pixels in from the form's left edge.
        Me.Enabled = False
        Dim ProgressForm As New frmProgress
        ProgressForm.Icon = Me.Icon
        ProgressForm.Location = New System.Drawing.Point(Location.X + (Me.Width - ProgressForm.Width) / 2, Location.Y + (Me.Height - ProgressForm.Height) / 2)
        ProgressForm.Show()
        Me.Cursor = Cursors.WaitCursor
        ' Lets the progress window paint before the loop starts, since the loop itself pumps no
        ' messages.
        Application.DoEvents()

        For y As Integer = 0 To SliceRef.Height - 1
            For x As Integer = 0 To SliceRef.Width - 1
                ' Byte offset of pixel (x, y); with a stride of 400, pixel (5, 2) starts at 820
                ' and its alpha byte, the fourth, is at 823.
                Dim TrueX As Integer = stride * y + pixelSize * x
                Dim MaskByte As Byte
                MaskByte = System.Runtime.InteropServices.Marshal.ReadByte(MaskRef.Scan0, TrueX + 3)
                ' A fully opaque mask pixel leaves the preview's alpha as it is; any lower mask
                ' alpha replaces it, so a mask alpha of 0 makes the pixel fully transparent.
                If MaskByte < 255 Then
                    System.Runtime.InteropServices.Marshal.WriteByte(SliceRef.Scan0, TrueX + 3, MaskByte)
                End If
            Next
        Next

        Me.Cursor = Cursors.Arrow
        Me.Enabled = True
        ProgressForm.Close()

        ' Both bitmaps must be unlocked before anything draws them again, and GeneratePreview
        ' draws Shot right after this returns.
        Preview.UnlockBits(SliceRef)
        Settings.Theme.ShotMask.UnlockBits(MaskRef)
    End Sub

    ''' <summary>
    ''' Cuts the masked part of the shot under the window's shot area into _PreviewSlice and
    ''' draws the theme with it onto g, the slice before the images of layer ShotLayerPos.
    ''' </summary>
    Private Sub GeneratePreview(ByVal g As Graphics)
        Dim Shot As New Bitmap(Settings.Theme.ShotWidth, Settings.Theme.ShotHeight, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim sg As Graphics = Graphics.FromImage(Shot)
        ' The source rectangle is the window's shot area in screen coordinates, made relative to
        ' the captured image; window Left 300, ShotX 20 and Rect.X -1920 give source x 2240.
        sg.DrawImage(_Screen.ShotImage, New Rectangle(0, 0, Shot.Width, Shot.Height), Me.Left + Settings.Theme.ShotX - _Screen.Rect.X, Me.Top + Settings.Theme.ShotY - _Screen.Rect.Y, Shot.Width, Shot.Height, GraphicsUnit.Pixel)
        sg.Dispose()
        ' Masking runs on the ShotWidth by ShotHeight cut, before it is placed in the larger
        ' slice.
        MaskPreview2(Shot)

        If Not _PreviewSlice Is Nothing Then
            _PreviewSlice.Dispose()
        End If
        ' The slice spans the whole preview, with the masked shot at ShotX, ShotY and transparent
        ' pixels elsewhere, so it can be drawn at 0, 0 like a layer.
        _PreviewSlice = New Bitmap(Settings.Theme.PreviewWidth, Settings.Theme.PreviewHeight, Drawing.Imaging.PixelFormat.Format32bppArgb)
        sg = Graphics.FromImage(_PreviewSlice)
        sg.DrawImage(Shot, Settings.Theme.ShotX, Settings.Theme.ShotY, Shot.Width, Shot.Height)
        sg.Dispose()
        Shot.Dispose()

        ' With three layers and ShotLayerPos 1, the order is layer 0's images, the slice, then
        ' layers 1 and 2; a ShotLayerPos outside 0 to Count - 1 means the slice is never drawn.
        For Layer As Integer = 0 To Settings.Theme.Layers.Count - 1
            If Settings.Theme.ShotLayerPos = Layer Then
                g.DrawImage(_PreviewSlice, 0, 0, _PreviewSlice.Width, _PreviewSlice.Height)
            End If
            For Each LayerImg As ThemeToolbox.RumshotTheme.RumshotThemeLayerImage In Settings.Theme.Layers.Item(Layer).Images
                ' Images whose bitmap is Nothing are skipped rather than drawn.
                If LayerImg.LayerImage IsNot Nothing Then
                    g.DrawImage(LayerImg.LayerImage, LayerImg.X, LayerImg.Y, LayerImg.Width, LayerImg.Height)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Does the same alpha transfer as MaskPreview2, but on managed copies: both locked bitmaps are
    ''' copied into byte arrays, the preview array is changed, and the result is copied back in one
    ''' block.
    ''' </summary>
    Private Sub MaskPreview(ByRef Preview As Bitmap)
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False

        Dim ProgressForm As New frmProgress
        ProgressForm.Icon = Me.Icon
        ProgressForm.Location = New System.Drawing.Point(Location.X + (Me.Width - ProgressForm.Width) / 2, Location.Y + (Me.Height - ProgressForm.Height) / 2)
        ProgressForm.Show()

        'Declarations
        Dim szImage, BytesPerPixel, szResult As Integer
        Dim SliceRef, MaskRef As System.Drawing.Imaging.BitmapData
        Dim resultValues, maskValues As Byte()
        Dim I, X As Integer
        Dim AlphaByte As Byte

        'Lock the images to memory
        SliceRef = Preview.LockBits(New Rectangle(0, 0, Preview.Width, Preview.Height), Drawing.Imaging.ImageLockMode.ReadWrite, Preview.PixelFormat)
        MaskRef = Settings.Theme.ShotMask.LockBits(New Drawing.Rectangle(0, 0, Settings.Theme.ShotMask.Width, Settings.Theme.ShotMask.Height), Drawing.Imaging.ImageLockMode.ReadOnly, Settings.Theme.ShotMask.PixelFormat)

        'Get the number of bytes our image requires
        szImage = Preview.Width * Preview.Height * 4

        'Allocate the appropriate space for the images in memory
        ReDim resultValues(szImage), maskValues(szImage)

        'Copy the image from memory to resultValues
        Runtime.InteropServices.Marshal.Copy(SliceRef.Scan0, resultValues, 0, szImage)
        Runtime.InteropServices.Marshal.Copy(MaskRef.Scan0, maskValues, 0, (szImage))
        ' The mask is unlocked as soon as its bytes are copied; only the preview stays locked
        ' through the loop.
        Settings.Theme.ShotMask.UnlockBits(MaskRef)

        BytesPerPixel = 4

        'Loop through each row in the result array
        For I = 0 To SliceRef.Height - 1

            'Loop through each pixel in the current row
            For X = 0 To SliceRef.Width - 1

                'Get the start position in bytes
                szResult = (SliceRef.Stride * I) + (BytesPerPixel * X)

                'Get the alpha byte
                AlphaByte = maskValues(szResult + 3)

                'Change if different
                If AlphaByte < Byte.MaxValue Then
                    ' BytesPerPixel * 3 \ 4 is 3, the alpha byte of the pixel.
                    resultValues((szResult) + BytesPerPixel * 3 \ 4) = AlphaByte
                End If

                ' Progress is the alpha offset divided by the array length, which ReDim makes
                ' szImage + 1; for a 100 by 100 preview the last pixel gives 39999 / 40001 * 100,
                ' stored as 100.
                ProgressForm.ProgressPercent = ((((szResult) + BytesPerPixel * 3 \ 4) / (resultValues.Length)) * 100)

                ' Pumping messages for every pixel keeps the progress window painting while this
                ' form stays disabled.
                Application.DoEvents()

            Next
        Next

        'Copy the image to the ResultImage
        Runtime.InteropServices.Marshal.Copy(resultValues, 0, SliceRef.Scan0, (szImage))

        'Unlock the images
        Try
            ' An ExternalException from UnlockBits is caught and ignored, so the cursor and form
            ' state below are still restored.
            Preview.UnlockBits(SliceRef)
        Catch ex As Runtime.InteropServices.ExternalException
        End Try

        ' Ends with the SizeAll cursor, where MaskPreview2 ends with Arrow.
        Me.Cursor = Cursors.SizeAll
        Me.Enabled = True

        ProgressForm.Close()
    End Sub
#End Region

#Region "Form Events"
    Private Sub _ButtonPop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ButtonPop.Click
        Me.Close()
    End Sub

    Private Sub frmPop_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' In realtime mode every Move event regenerates the whole preview.
        If Settings.App.UpdateRealtime Then
            Me.UpdateWindow()
        End If

        If _MoveTimer Is Nothing Then
            _MoveTimer = New Timers.Timer(500)
            ' Elapsed then runs on the form's thread, which owns the window and _LastPos.
            _MoveTimer.SynchronizingObject = Me
            AddHandler _MoveTimer.Elapsed, AddressOf MoveTimerElapsed
        End If
        ' A running timer is left alone, so continued moves do not restart it; the position to
        ' compare against is recorded only when the timer starts.
        If _MoveTimer.Enabled = False Then
            _LastPos = Me.Location
            _MoveTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stops once the window has stayed put for a whole interval; a window moved at 0 ms, still
    ''' moving at 500 ms and unchanged at 1000 ms stops the timer at 1000 ms.
    ''' </summary>
    Private Sub MoveTimerElapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        If _LastPos.Equals(Me.Location) Then
            _MoveTimer.Stop()
            ' In realtime mode Move has already redrawn, so the redraw at rest is only for delayed
            ' mode.
            If Settings.App.UpdateRealtime = False And _Loading = False Then
                Me.UpdateWindow()
            End If

            ' Passing -1 for both sizes asks Windows to trim the process working set as far as it
            ' can.
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, -1, -1)
        Else
            _LastPos = Me.Location
        End If
    End Sub

    ''' <summary>
    ''' Returns the field itself, so the next GeneratePreview disposes the bitmap handed out here;
    ''' it is Nothing before the first preview.
    ''' </summary>
    Public ReadOnly Property PreviewSlice() As Bitmap
        Get
            Return _PreviewSlice
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds the full window image and hands it to the layered window; with PreventUpdate True the
    ''' preview is skipped, so only the pop button is drawn on an otherwise transparent bitmap.
    ''' </summary>
    Public Overridable Sub UpdateWindow(Optional ByVal PreventUpdate As Boolean = False)
        Console.WriteLine("Updating")
        ' Memory DC compatible with the screen, used only to hold the bitmap during
        ' UpdateLayeredWindow.
        Dim screenDC As IntPtr = CreateCompatibleDC(IntPtr.Zero)
        Dim Blend As BLENDFUNCTION
        Dim hOldBitmap As IntPtr
        Dim bmpTemp As Bitmap
        Dim pDst As POINTAPI
        Dim pSrc As POINTAPI
        Dim imageSize As ST_SIZE
        Dim hBitmap As IntPtr
        With pDst
            ' The destination is the window's own screen position, so the update leaves the window
            ' where it is.
            .X = Me.Left
            .Y = Me.Top
        End With
        'set the source layer position
        With pSrc
            .X = 0
            .Y = 0
        End With

        'set the source layer blend properties
        With Blend
            .BlendOp = AC_SRC_OVER
            .BlendFlags = 0
            ' A constant alpha of 255 with AC_SRC_ALPHA leaves transparency wholly to each pixel's
            ' alpha.
            .SourceConstantAlpha = 255
            .AlphaFormat = AC_SRC_ALPHA
        End With

        'set the window size to that of the foreground picture
        With imageSize
            .cy = Me.Height
            .cx = Me.Width
        End With

        '// create a temp bitmap to make all our changes on
        bmpTemp = New Bitmap(Me.Width, Me.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)


        Dim g As Graphics = Graphics.FromImage(bmpTemp)
        If PreventUpdate = False Then
            Me.GeneratePreview(g)
        End If

        ' The button is painted into the bitmap because the layered window shows only what
        ' UpdateLayeredWindow receives.
        Dim ButtonImage As Bitmap = CreateScreenshot(_ButtonPop)
        g.DrawImage(ButtonImage, _ButtonPop.Left, _ButtonPop.Top, _ButtonPop.Width, _ButtonPop.Height)
        g.Dispose()
        ButtonImage.Dispose()
        ButtonImage = Nothing

        'retrieve bitmap handle
        hBitmap = bmpTemp.GetHbitmap(Drawing.Color.FromArgb(0))

        'select the bitmap into the screen display context
        ' The bitmap must be selected into the DC for UpdateLayeredWindow to read it, and is
        ' selected out again before being deleted.
        hOldBitmap = SelectObject(screenDC, hBitmap)

        'perform the UpdateLayeredWindowCall
        UpdateLayeredWindow(Me.Handle, IntPtr.Zero, pDst, imageSize, screenDC, pSrc, 0, Blend, ULW_ALPHA)

        'restore display context 
        SelectObject(screenDC, hOldBitmap)

        'release the backgroundbitmap._Handle
        DeleteObject(hBitmap)
        DeleteObject(hOldBitmap)
        'release the screen DC
        ReleaseDC(IntPtr.Zero, screenDC)
        DeleteDC(screenDC)
        screenDC = Nothing
        hOldBitmap = Nothing
        hBitmap = Nothing
        Blend = Nothing
        pSrc = Nothing
        pDst = Nothing
        imageSize = Nothing
        bmpTemp.Dispose()
        bmpTemp = Nothing

    End Sub

    ''' <summary>
    ''' On press the window is redrawn without the preview, ahead of the click that closes it.
    ''' </summary>
    Private Sub _ButtonPop_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ButtonPop.MouseDown
        Me.UpdateWindow(True)
    End Sub

End Class
