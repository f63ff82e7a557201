' Implements a colour-picking form that keeps one actual colour in sync across a colour bar,
' hue/saturation/value sliders, their numeric text boxes, a hex text box and the standard Windows
' colour dialog. Every path converts the colour to HSV through Carbon.ColorConverter, pushes the
' scaled components back to the sliders, and ends in ChangeActualColor, which sets the preview
' panel and the hex text. Boolean gate fields break feedback loops: the _Change* flags keep slider
' events from recomputing the colour while code moves the sliders, and the _Change*Text flags keep
' slider events from rewriting a text box being typed into. The starting colour is given through
' the Color property before the form loads and is applied in the Load handler, which also renders
' the button images for the system-dialog button.
#Region "Usings"
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Text
#End Region

Public Class CarbonColorDialog

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "ColorBar"
    ''' <summary>
    ''' Runs when a colour is picked on the bar and is also the Load handler's way of applying the
    ''' starting colour; ActualColor becomes the preview, BaseColor is the fully saturated,
    ''' full-value colour that tops the L bar, and BrightColor is the light end of the S bar.
    ''' </summary>
    Private Sub ColorBar_ColorSelected(ByVal ActualColor As System.Drawing.Color, ByVal BaseColor As System.Drawing.Color, ByVal BrightColor As System.Drawing.Color) Handles ColorBar.ColorSelected
        Try
            ChangeActualColor(ActualColor)
            pnlBaseColor.BackColor = BaseColor
            LBar.Reset(System.Drawing.Color.Black, BaseColor)

            ' The sliders work in fractions from 0 to 1, so each HSV component from the converter
            ' is divided by 255 before it is assigned.
            Dim RGB As New Carbon.ColorConverter.RGB(ActualColor.R, ActualColor.G, ActualColor.B)
            Dim HSVValue As ColorConverter.HSV = Carbon.ColorConverter.RGBtoHSV(RGB)

            ' With these flags off, any slider ValueChanged raised by the assignments below only
            ' refreshes its text box and does not rebuild the actual colour from the panel, which
            ' would overwrite ActualColor with a colour rounded through HSV.
            _ChangeH = False
            _ChangeS = False
            _ChangeL = False

            HTrack.Value = HSVValue.Hue / 255
            STrack.Value = HSVValue.Saturation / 255
            LTrack.Value = HSVValue.Value / 255

            _ChangeH = True
            _ChangeS = True
            _ChangeL = True

            ' Forcing saturation to 255 keeps the hue and value of the actual colour, so the S bar
            ' runs from the bright colour to the fully saturated form of the current colour.
            HSVValue.Saturation = 255
            SBar.Reset(BrightColor, Carbon.ColorConverter.HSVtoColor(HSVValue))

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Tracky"
    ''' <summary>
    ''' Cleared by the text boxes while they set a slider, so the slider's ValueChanged does not
    ''' write the text back into the box the user is editing.
    ''' </summary>
    Private _ChangeHText As Boolean = True
    Private _ChangeSText As Boolean = True
    Private _ChangeLText As Boolean = True
    ''' <summary>
    ''' The text box shows hue in degrees, e.g. a slider value of 0.5 gives CInt(180) = "180"; the
    ''' colour is rebuilt only when _ChangeH is set.
    ''' </summary>
    Private Sub HTrack_ValueChanged(ByVal Value As Single) Handles HTrack.ValueChanged
        If _ChangeHText Then HText.Text = CStr(CInt(Value * 360))
        If _ChangeH = False Then Exit Sub

        Dim Color As System.Drawing.Color
        Dim HSVValue As ColorConverter.HSV

        Color = pnlActualColor.BackColor

        Dim RGB As New Carbon.ColorConverter.RGB(Color.R, Color.G, Color.B)
        HSVValue = Carbon.ColorConverter.RGBtoHSV(RGB)
        ' The new hue replaces the old one while saturation and value come from the current panel
        ' colour, e.g. slider 0.5 gives hue 0.5 * 255 = 127.5.
        HSVValue.Hue = HTrack.Value * 255

        ChangeActualColor(Carbon.ColorConverter.HSVtoColor(HSVValue))

        ' The S bar is rebuilt for the new hue at full saturation; _ChangeL is cleared around the
        ' reset so a lightness notification raised during it leaves the actual colour alone.
        HSVValue.Saturation = 255
        _ChangeL = False
        SBar.Reset(cbColor.GetBrightColor(pnlActualColor.BackColor), Carbon.ColorConverter.HSVtoColor(HSVValue))
        _ChangeL = True

        ' With saturation already at 255, setting value to 255 gives the base colour for the new
        ' hue, which tops the L bar that runs up from black.
        HSVValue.Value = 255
        pnlBaseColor.BackColor = Carbon.ColorConverter.HSVtoColor(HSVValue)

        _ChangeL = False
        LBar.Reset(System.Drawing.Color.Black, pnlBaseColor.BackColor)
        _ChangeL = True
    End Sub
    ''' <summary>
    ''' Saturation is shown as a percentage, e.g. 0.42 gives "42"; only saturation changes, so the
    ''' bars keep the current hue.
    ''' </summary>
    Private Sub STrack_ValueChanged(ByVal Value As Single) Handles STrack.ValueChanged
        If _ChangeSText Then SText.Text = CStr(CInt(Value * 100))
        If _ChangeS = False Then Exit Sub

        Dim Color As System.Drawing.Color
        Dim HSVValue As ColorConverter.HSV

        Color = pnlActualColor.BackColor

        Dim RGB As New Carbon.ColorConverter.RGB(Color.R, Color.G, Color.B)
        HSVValue = Carbon.ColorConverter.RGBtoHSV(RGB)
        HSVValue.Saturation = Value * 255

        ChangeActualColor(Carbon.ColorConverter.HSVtoColor(HSVValue))
    End Sub
    ''' <summary>
    ''' Same as the saturation handler but for HSV value: the panel colour is read back, its value
    ''' replaced by Value * 255 and the result shown.
    ''' </summary>
    Private Sub LTrack_ValueChanged(ByVal Value As Single) Handles LTrack.ValueChanged
        If _ChangeLText Then LText.Text = CStr(CInt(Value * 100))
        If _ChangeL = False Then Exit Sub

        Dim Color As System.Drawing.Color
        Dim HSVValue As ColorConverter.HSV

        Color = pnlActualColor.BackColor

        Dim RGB As New Carbon.ColorConverter.RGB(Color.R, Color.G, Color.B)
        HSVValue = Carbon.ColorConverter.RGBtoHSV(RGB)
        HSVValue.Value = Value * 255

        ChangeActualColor(Carbon.ColorConverter.HSVtoColor(HSVValue))
    End Sub
#End Region

#Region "Texty"
    ''' <summary>
    ''' Typed degrees are mapped onto the slider, e.g. "90" gives 90 / 360 = 0.25, and the slider
    ''' handler then rebuilds the colour.
    ''' </summary>
    Private Sub HText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HText.TextChanged
        ' Setting Text here raises TextChanged again, so the nested call handles "0" and the outer
        ' call then goes on with the new text.
        If IsNumeric(HText.Text) = False Then HText.Text = "0"
        If HText.Text = String.Empty Then Exit Sub
        ' A value above 360 is replaced by "360", and the nested TextChanged call then moves the
        ' slider to 1.
        If CInt(HText.Text) > 360 Then
            HText.Text = "360"
        Else
            Dim Wert As Single = CSng(HText.Text) / 360
            ' The gate is lowered only while the slider is assigned, so the slider's handler skips
            ' the text update but still recomputes the colour.
            _ChangeHText = False
            HTrack.Value = Wert
            _ChangeHText = True
        End If
    End Sub
    ''' <summary>
    ''' Percentages 0 to 100 map to slider fractions, e.g. "75" gives 0.75; values above 100 are
    ''' replaced by "100", which re-enters this handler.
    ''' </summary>
    Private Sub SText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SText.TextChanged
        If IsNumeric(SText.Text) = False Then SText.Text = "0"
        If SText.Text = String.Empty Then Exit Sub
        If CInt(SText.Text) > 100 Then
            SText.Text = "100"
        Else
            Dim Wert As Single = CSng(SText.Text) / 100
            _ChangeSText = False
            STrack.Value = Wert
            _ChangeSText = True
        End If
    End Sub
    ''' <summary>
    ''' Lightness text box; it follows the same rules as the saturation one, on the value slider.
    ''' </summary>
    Private Sub LText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LText.TextChanged
        If IsNumeric(LText.Text) = False Then LText.Text = "0"
        If LText.Text = String.Empty Then Exit Sub
        If CInt(LText.Text) > 100 Then
            LText.Text = "100"
        Else
            Dim Wert As Single = CSng(LText.Text) / 100
            _ChangeLText = False
            LTrack.Value = Wert
            _ChangeLText = True
        End If
    End Sub
#End Region

#Region "Form Load"
    ''' <summary>
    ''' Three prepared button images for picSystemDialog, swapped by the mouse handlers: hot state,
    ''' pressed state, and a version without a button frame for when the mouse is away.
    ''' </summary>
    Private _SystemDialogImage As System.Drawing.Image
    Private _SystemDialogImagePressed As System.Drawing.Image
    Private _SystemDialogImageBW As System.Drawing.Image

    ''' <summary>
    ''' These stay False, their default, until Load sets them, so slider changes made before the
    ''' form loads never rebuild the actual colour.
    ''' </summary>
    Private _ChangeH As Boolean
    Private _ChangeS As Boolean
    Private _ChangeL As Boolean
    Private _ttHtml As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Set to OK on load and to Cancel only by cmdCancel; FormClosing copies it into DialogResult,
    ''' so any other way of closing reports OK.
    ''' </summary>
    Private _Result As System.Windows.Forms.DialogResult
    ''' <summary>
    ''' The order matters: the button images are built before any mouse event can swap them, and the
    ''' gates are opened before the starting colour from the Color property is applied.
    ''' </summary>
    Private Sub CarbonColorDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _Result = DialogResult.OK

        ' Picks on cbColor are sent through the same handler that updates the panels, sliders and
        ' bars.
        AddHandler Me.cbColor.ColorSelected, AddressOf ColorBar_ColorSelected

        picSystemDialog.SizeMode = PictureBoxSizeMode.AutoSize
        _SystemDialogImageBW = GetResource("Icon.StructBW.png")
        _SystemDialogImage = GetResource("Icon.Struct.png")
        _SystemDialogImagePressed = GetResource("Icon.Struct.png")

        ' Each image is composed on a bitmap the size of the picture box: button frame first, then
        ' the icon offset by 2 pixels. A copy is stored in the field, and the loaded resource and
        ' the scratch bitmap are disposed.
        Dim b As New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(b)
        DrawToolbarButton(g, False, True)
        g.DrawImage(Me._SystemDialogImage, 2, 2, _SystemDialogImage.Width, _SystemDialogImage.Height)

        picSystemDialog.Image = b
        _SystemDialogImage.Dispose()
        _SystemDialogImage = Nothing
        _SystemDialogImage = New Bitmap(b)
        b.Dispose()
        b = Nothing
        g.Dispose()
        g = Nothing

        b = New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        g = Drawing.Graphics.FromImage(b)
        DrawToolbarButton(g, True, False)
        g.DrawImage(Me._SystemDialogImagePressed, 2, 2, _SystemDialogImagePressed.Width, _SystemDialogImagePressed.Height)
        picSystemDialog.Image = b

        _SystemDialogImagePressed.Dispose()
        _SystemDialogImagePressed = Nothing
        _SystemDialogImagePressed = New Bitmap(b)
        b.Dispose()
        b = Nothing
        g.Dispose()
        g = Nothing

        ' The third image has only the icon on a transparent bitmap with no button frame, and it
        ' is what the picture box shows while the mouse is elsewhere.
        b = New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        g = Drawing.Graphics.FromImage(b)
        g.DrawImage(Me._SystemDialogImageBW, 2, 2, _SystemDialogImageBW.Width, _SystemDialogImageBW.Height)
        _SystemDialogImageBW.Dispose()
        _SystemDialogImageBW = Nothing
        _SystemDialogImageBW = New Bitmap(b)
        b.Dispose()
        b = Nothing
        g.Dispose()
        g = Nothing
        picSystemDialog.Image = _SystemDialogImageBW

        ' The tooltips are created with the form's components container, so they are disposed with
        ' the form.
        Dim ttpc As New System.Windows.Forms.ToolTip(components)
        ttpc.Active = True
        ttpc.ShowAlways = True
        ttpc.SetToolTip(pnlActualColor, "Actual Color")

        Dim ttpb As New System.Windows.Forms.ToolTip(components)
        ttpb.Active = True
        ttpb.ShowAlways = True
        ttpb.SetToolTip(pnlBaseColor, "Base Color")


        ' All delays are zero so the hint on the hex box shows without waiting.
        _ttHtml = New System.Windows.Forms.ToolTip(components)
        _ttHtml.Active = True
        _ttHtml.ShowAlways = True
        _ttHtml.AutomaticDelay = 0
        _ttHtml.AutoPopDelay = 0
        _ttHtml.InitialDelay = 0
        _ttHtml.SetToolTip(txtHTML, "Enter a valid Hex (HTML) Color and press Enter")

        _ChangeH = True
        _ChangeS = True
        _ChangeL = True

        ' Value and saturation are forced to 255 to get the base colour for the starting hue, e.g.
        ' a dark red gives pure red as the L bar's top.
        Dim RGB As New Carbon.ColorConverter.RGB(_SetColor.R, _SetColor.G, _SetColor.B)
        Dim HSVValue As Carbon.ColorConverter.HSV = Carbon.ColorConverter.RGBtoHSV(RGB)
        HSVValue.Saturation = 255
        HSVValue.Value = 255
        ' Running the colour-bar handler puts the sliders, bars and panels in the state they would
        ' have if the user had picked _SetColor on the bar.
        ColorBar_ColorSelected(_SetColor, Carbon.ColorConverter.HSVtoColor(HSVValue), cbColor.GetBrightColor(_SetColor))

        ChangeActualColor(_SetColor)
    End Sub
#End Region

#Region "Get ResourceImage"
    ''' <summary>
    ''' Looks up an embedded image in the assembly that calls this method, under the name "Carbon."
    ''' plus FileName, e.g. "Icon.Struct.png" becomes "Carbon.Icon.Struct.png"; a missing resource
    ''' or any exception yields Nothing.
    ''' </summary>
    Public Function GetResource(ByVal FileName As String) As System.Drawing.Image
        Try
            Dim CallingAssembly As Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly()
            Dim ResourceImageStream As System.IO.Stream
            Dim ResourceImage As System.Drawing.Bitmap

            ResourceImageStream = CallingAssembly.GetManifestResourceStream("Carbon." & FileName)
            If Not (ResourceImageStream Is Nothing) Then
                ResourceImage = New System.Drawing.Bitmap(ResourceImageStream)
                Return ResourceImage
            End If
        Catch err As Exception
        End Try
        Return Nothing
    End Function
#End Region

#Region "Theme Form"

    ''' <summary>
    ''' The four mouse handlers switch among the prepared images: frameless away from the button,
    ''' hot on enter and after release, pressed while held.
    ''' </summary>
    Private Sub picSystemDialog_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.MouseLeave
        picSystemDialog.Image = _SystemDialogImageBW
    End Sub
    Private Sub picSystemDialog_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.MouseEnter
        picSystemDialog.Image = _SystemDialogImage
    End Sub
    Private Sub picSystemDialog_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSystemDialog.MouseDown
        picSystemDialog.Image = _SystemDialogImagePressed
    End Sub
    Private Sub picSystemDialog_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSystemDialog.MouseUp
        picSystemDialog.Image = _SystemDialogImage
    End Sub

#Region "UxTheme"

#Region "Constants"
    Private Const UXTHEMEBUTTONCLASS As String = "Button"
    Private Const UXTHEMETOOLBARCLASS As String = "Toolbar"

    ''' <summary>
    ''' Part and state ids passed to the uxtheme drawing calls; DrawToolbarButton uses TP_BUTTON
    ''' with the normal, hot or pressed state.
    ''' </summary>
    Private Const TS_NORMAL As Integer = 1
    Private Const TS_HOT As Integer = 2
    Private Const TS_PRESSED As Integer = 3
    Private Const TS_DISABLED As Integer = 4
    Private Const TP_BUTTON As Integer = 1
    Private Const TS_HOTCHECKED As Integer = 6
#End Region

#Region "Types"
    ''' <summary>
    ''' Laid out as four consecutive Integers in the order of the Win32 RECT structure, so it can be
    ''' passed ByRef to the theme functions; ToString formats it as (left,top)-(right,bottom).
    ''' </summary>
    Private Structure RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer

        Public Overrides Function ToString() As String
            Dim Format As String = "({0},{1})-({2},{3})"
            Return String.Format(Format, left, top, right, bottom)
        End Function
    End Structure

    ''' <summary>
    ''' Width and height pair in the layout of the Win32 SIZE structure, for GetThemePartSize.
    ''' </summary>
    Private Structure SIZEAPI
        Dim cx As Integer
        Dim cy As Integer

        Public Overrides Function ToString() As String
            Return String.Format("{0} x {1}", cx, cy)
        End Function
    End Structure
#End Region

#Region "Theme API Imports"
    ''' <summary>
    ''' Theme handles from OpenThemeData must be released with CloseThemeData, which
    ''' DrawToolbarButton does after drawing.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function OpenThemeData(ByVal hWnd As IntPtr, ByVal pszClassList As String) As IntPtr
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function CloseThemeData(ByVal hTheme As IntPtr) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawThemeBackground(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByRef pClipRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawThemeParentBackground(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByRef prc As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function GetThemeBackgroundContentRect(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pBoundingRect As RECT, ByRef pContentRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawThemeText(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlag As Integer, ByVal dwTextFlags2 As Integer, ByRef pRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawThemeIcon( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pRect As RECT, _
    ByVal hIml As IntPtr, _
    ByVal iImageIndex As Integer) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function GetThemePartSize(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByVal iSize As Integer, ByRef pSz As SIZEAPI) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function GetThemeTextExtent(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlags As Integer, ByRef pBoundingRect As RECT, ByRef pExtentRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawThemeBackground(ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pDestRect As RECT, ByVal uEdge As Integer, ByVal uFlags As Integer, ByRef pContentRect As RECT) As Integer
    End Function

    <DllImport("gdi32")> _
    Private Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Draws a 20 by 20 button frame at the top-left of g, using the themed toolbar look where
    ''' ShowShadow allows it and hand-drawn 3D lines otherwise; Pressed wins over Hover.
    ''' </summary>
    Public Sub DrawToolbarButton(ByRef g As Graphics, ByVal Pressed As Boolean, ByVal Hover As Boolean)

        If ShowShadow() = True Then
            ' If theme data cannot be opened, e.g. with visual styles turned off, this branch
            ' draws nothing and the image gets only its icon.
            Dim hTheme As IntPtr = OpenThemeData(Me.Handle, UXTHEMETOOLBARCLASS)
            If hTheme.Equals(IntPtr.Zero) = False Then

                ' The device context must be released before g is used again, because
                ' CarbonColorDialog_Load draws the icon on the same Graphics right after this call.
                Dim hDC As IntPtr = g.GetHdc()
                Dim r, c As RECT
                r = New RECT
                r.right = 20
                r.bottom = 20
                c = New RECT

                ' Load calls this with (False, True) for the TS_HOT image and (True, False) for
                ' the TS_PRESSED image.
                If Pressed Then
                    DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_PRESSED, r, r)
                Else
                    If Hover Then
                        DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_HOT, r, r)
                    Else
                        DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_NORMAL, r, r)
                    End If
                End If

                GetThemeBackgroundContentRect(hTheme, hDC, TP_BUTTON, TS_NORMAL, r, c)
                g.ReleaseHdc(hDC)
                CloseThemeData(hTheme)
            End If

        Else

            ' Without themes a raised or sunken edge is faked with system colours so it follows
            ' the user's colour scheme.
            Dim ControlDark As New System.Drawing.Pen(SystemColors.ControlDark)
            Dim ControlLightLight As New System.Drawing.Pen(SystemColors.ControlLightLight)
            Dim ControlDarkDark As New System.Drawing.Pen(SystemColors.ControlDarkDark)

            ' DrawRectangle covers one pixel more than its size, so the 19 by 19 rectangle
            ' outlines pixels 0 to 19, matching the 20 by 20 themed frame.
            Dim key As New Rectangle(0, 0, 19, 19)
            ' Pressed puts the light lines on the right and bottom inner edges for a sunken look;
            ' otherwise they go on the left and top for a raised look.
            If Pressed Then
                g.DrawRectangle(ControlDark, key)
                g.DrawLine(ControlLightLight, 18, 1, 18, 18)
                g.DrawLine(ControlLightLight, 2, 18, 18, 18)
            Else
                g.DrawRectangle(ControlDark, key)
                g.DrawLine(ControlLightLight, 1, 1, 1, 18)
                g.DrawLine(ControlLightLight, 1, 1, 18, 1)
            End If

            ControlDark.Dispose()
            ControlLightLight.Dispose()
            ControlDarkDark.Dispose()
        End If
    End Sub
#End Region

#Region "OS Check for Button Style"
    ''' <summary>
    ''' Returns False only on the NT platform with version 5.0, e.g. 5.0 gives False while 5.1 and
    ''' 6.1 give True; every other platform gives True.
    ''' </summary>
    Friend Function ShowShadow() As Boolean
        Dim OS As OperatingSystem = System.Environment.OSVersion

        With OS
            Select Case .Platform
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 5
                            If .Version.Major = 5 And .Version.Minor = 0 Then
                                Return False
                            End If
                    End Select
            End Select
        End With

        Return True
    End Function
#End Region

#Region "System Color Dialog"
    ''' <summary>
    ''' Opens the standard Windows colour dialog seeded with the shared custom colours, and on OK
    ''' runs its colour through the same path as a typed hex value.
    ''' </summary>
    Private Sub picSystemDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.Click
        Dim d As New ColorDialog
        d.CustomColors = CarbonGlobal.CustomColors
        If d.ShowDialog() = DialogResult.OK Then
            ColorChanged(d.Color)
        End If

        ' The custom colours are written back whether the dialog was confirmed or cancelled, so
        ' edits to them are kept either way.
        CarbonGlobal.CustomColors = d.CustomColors
    End Sub

    ''' <summary>
    ''' Applies a colour from outside the bar (system dialog or hex box): the sliders, S bar, base
    ''' panel and L bar are set from its HSV form, and any exception is swallowed so a failed
    ''' conversion leaves the form as it was.
    ''' </summary>
    Private Sub ColorChanged(ByVal c As System.Drawing.Color)
        Try
            Dim RGB As New Carbon.ColorConverter.RGB(c.R, c.G, c.B)
            Dim HSVValue As Carbon.ColorConverter.HSV = Carbon.ColorConverter.RGBtoHSV(RGB)

            ' The gate flags stay open here, so any slider handler run by these assignments may
            ' write intermediate colours to the panel; the final ChangeActualColor call replaces
            ' them with c.
            HTrack.Value = HSVValue.Hue / 255
            STrack.Value = HSVValue.Saturation / 255
            LTrack.Value = HSVValue.Value / 255

            ' The S bar gets the colour at full saturation, then full value as well gives the base
            ' colour shown in the panel and at the top of the L bar.
            HSVValue.Saturation = 255
            SBar.Reset(cbColor.GetBrightColor(c), Carbon.ColorConverter.HSVtoColor(HSVValue))

            HSVValue.Saturation = 255
            HSVValue.Value = 255

            pnlBaseColor.BackColor = Carbon.ColorConverter.HSVtoColor(HSVValue)
            LBar.Reset(System.Drawing.Color.Black, pnlBaseColor.BackColor)

            ' Called last so the panel and hex box end on exactly c rather than on a colour
            ' rebuilt from rounded HSV values.
            ChangeActualColor(c)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Change calls and Text Color"
    ''' <summary>
    ''' Single place where the preview changes, and Color reads it back; the hex text is kept in
    ''' step on every change.
    ''' </summary>
    Public Sub ChangeActualColor(ByVal ActualColor As System.Drawing.Color)
        pnlActualColor.BackColor = ActualColor
        SetHtmlText(ActualColor)
    End Sub

    ''' <summary>
    ''' Only Enter applies the text; FromHtml accepts forms such as "#FF8000" or a known colour name
    ''' and throws on text it cannot parse.
    ''' </summary>
    Private Sub txtHTML_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHTML.KeyDown
        If e.KeyCode = Keys.Enter Then
            Try
                ' On a parse failure the message is shown and the box is reset to the hex text of
                ' the current panel colour.
                Dim Color As Drawing.Color = ColorTranslator.FromHtml(txtHTML.Text)
                ColorChanged(Color)
            Catch ex As Exception
                MsgBox("Invalid HTML color value!", MsgBoxStyle.Exclamation, "Invalid Color")
                SetHtmlText(pnlActualColor.BackColor)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' ColorTranslator.ToHtml returns a name for named and system colours, e.g. "Red", so anything
    ''' not starting with "#" is rebuilt from the components, giving "#FF0000".
    ''' </summary>
    Public Sub SetHtmlText(ByVal c As System.Drawing.Color)
        Dim s As String = ColorTranslator.ToHtml(c)
        If s.StartsWith("#") = False Then
            Dim sb As New System.Text.StringBuilder
            sb.Append("#")
            sb.Append(ToHex(c.R))
            sb.Append(ToHex(c.G))
            sb.Append(ToHex(c.B))
            s = sb.ToString()
        End If
        txtHTML.Text = s

    End Sub

    ''' <summary>
    ''' Hex returns uppercase digits without leading zeros, so odd-length results get one "0" in
    ''' front, e.g. 5 gives "05", 0 gives "00" and 255 stays "FF".
    ''' </summary>
    Public Function ToHex(ByVal Num As Integer) As String
        Dim sTemp As String = Hex(Num)
        If Len(sTemp) Mod 2 = 1 Then
            sTemp = "0" & sTemp
        End If

        ToHex = sTemp
    End Function

#End Region

#Region "Color Property"

    ''' <summary>
    ''' Starting colour; it takes effect only in the Load handler, so it must be set before the form
    ''' is shown.
    ''' </summary>
    Private _SetColor As System.Drawing.Color
    ''' <summary>
    ''' Get returns the colour currently in the preview panel, which is the user's choice after the
    ''' dialog closes, not the value passed to Set.
    ''' </summary>
    Public Property Color() As System.Drawing.Color
        Get
            Color = pnlActualColor.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _SetColor = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Copying _Result here makes the reported result depend only on whether cmdCancel was pressed.
    ''' </summary>
    Private Sub CarbonColorDialog_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        DialogResult = _Result
    End Sub

    ''' <summary>
    ''' Marks the dialog as cancelled; because _Result now holds Cancel, the FormClosing handler
    ''' keeps that result.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        _Result = DialogResult.Cancel
        ' Mono closes the form, running the Closing handler, before this Click handler runs, so
        ' the result is set here as well.
        DialogResult = _Result
    End Sub

End Class
