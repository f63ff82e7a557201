' A Windows Forms main window that hides itself to capture the screen, then builds a themed
' preview: it cuts the part of the shot lying under the theme's shot area on screen, applies the
' theme's optional alpha mask, and draws the theme's layer images around it. The window saves the
' full shot and the preview in the chosen image formats and can upload both by FTP. It keeps user
' settings in an XML file under Application Data and lists the themes found in a folder under My
' Documents in an owner-drawn list. Settings.App, Settings.Theme, _Screen and three cached bitmaps
' (_PrePreview, _PreviewSlice, _FullPreview) are shared by almost every method. The constructor
' must open and validate the configuration before anything reads Settings. The _Loading flag,
' cleared only after Shown has loaded the themes, keeps the event handlers from saving, rebuilding
' or showing dialogs during start-up.
Imports System.IO
Imports Carbon
Imports RumShot.ThemeToolbox
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' The constructor assigns the instance to Main, so code that reaches the form through Main sees
''' whichever instance was constructed last.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Backdrop image loaded from the "transback.gif" resource and drawn at the origin of the
    ''' preview when there is no shot, or when the solid background is turned off.
    ''' </summary>
    Private _TransBack As Image
    ''' <summary>
    ''' One-pixel pen in #c8c8c8 that GenerateFullPreview uses to outline the preview bitmap.
    ''' </summary>
    Private _GreyPen As Pen
    ''' <summary>
    ''' Set in FormClosing before the final SaveSettings; the owner-draw DrawItem and MeasureItem
    ''' handlers return at once when it is set, so list items are not drawn while the form tears
    ''' down.
    ''' </summary>
    Private _Closed As Boolean
    ''' <summary>
    ''' RumshotTheme objects kept index for index with _ListTheme.Items. After LoadThemes, index 0
    ''' is the built-in default. DrawItem, MeasureItem and SelectedIndexChanged look themes up by
    ''' list index, so any insert or removal must be made in both collections.
    ''' </summary>
    Private _Themes As New ArrayList
    ''' <summary>
    ''' True from construction until frmMain_Shown has run LoadThemes. While it is set, handlers
    ''' skip saving settings, switching themes and reacting to moves, and mask warnings are not
    ''' shown.
    ''' </summary>
    Private _Loading As Boolean = True
    ''' <summary>
    ''' Raised by the quality combo handler while it writes the quality text box, so the TextChanged
    ''' handler does not recompute the quality or pick a combo band again.
    ''' </summary>
    Private _TextChanging As Boolean
    ''' <summary>
    ''' Outer window height. Resize overwrites it, GenerateFullPreview sets it from the layout while
    ''' settings are hidden, and the settings toggle puts back the value it had before the toggle.
    ''' </summary>
    Private _LastHeight As Integer
    ''' <summary>
    ''' Whether the settings and FTP groups are shown below the preview. GenerateFullPreview grows
    ''' the client area to include both groups when this is set.
    ''' </summary>
    Private _SettingsVisible As Boolean
    ''' <summary>
    ''' Bold copy of the list font, used for theme names in the owner-drawn list.
    ''' </summary>
    Private _ThemeListTitleFont As Font
    ''' <summary>
    ''' List font one size unit smaller, used for the "v" version text next to each theme name.
    ''' </summary>
    Private _ThemeListSmallFont As Font
    ''' <summary>
    ''' Configuration document opened by VerifyConfig. VerifySettings, LoadSettings and SaveSettings
    ''' all use it, so VerifyConfig has to run first.
    ''' </summary>
    Private _XmlMan As XmlManager
    Private InstanceMutex As Threading.Mutex
    ''' <summary>
    ''' Bitmap handed back by the pop-out window. While it is set, it is drawn at 0,0 at its own
    ''' size in place of the masked slice of the shot. Any window move, a theme change, or a new
    ''' pop-out disposes it.
    ''' </summary>
    Private _PreviewSlice As Bitmap
    ''' <summary>
    ''' Composed preview that the panel's Paint handler draws. GenerateFullPreview disposes and
    ''' rebuilds it, and a theme change disposes it.
    ''' </summary>
    Private _FullPreview As Bitmap
    ''' <summary>
    ''' Slice of the shot under the theme's shot area, ShotWidth by ShotHeight in 32bpp ARGB, with
    ''' the mask already applied. GeneratePreview rebuilds it, and GetPreviewForSave reuses the last
    ''' one built.
    ''' </summary>
    Private _PrePreview As Bitmap
    Private _BlockPreviewUpdate As Boolean
    ''' <summary>
    ''' 500 ms timer created on the first move after a shot. It detects when the window has stopped
    ''' moving.
    ''' </summary>
    Private _MoveTimer As System.Timers.Timer
    ''' <summary>
    ''' Window location at the previous timer tick; a tick that finds the same location means the
    ''' move has ended.
    ''' </summary>
    Private _LastPos As Point
    ''' <summary>
    ''' Elapsed time of the last MaskPreview2 run, as recorded at the end of that method.
    ''' </summary>
    Private Mask2Time As Integer
    ''' <summary>
    ''' Elapsed time of the last MaskPreview run, as recorded at the end of that method.
    ''' </summary>
    Private MaskTime As Integer

    ''' <summary>
    ''' Win32 call. Passing -1 for both sizes asks Windows to remove as many pages as it can from
    ''' the process working set. It is called after a capture and after a move settles.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Int32, ByVal dwMaximumWorkingSetSize As Int32) As Int32
    Private Declare Sub CopyMemory Lib "kernel32.dll" Alias "RtlMoveMemory" (ByVal Destination As Int32, ByRef Source As IntPtr, ByVal Length As Int32)

    ''' <summary>
    ''' The order of steps matters: folders and resources first, then the configuration (open, fill
    ''' defaults, load), then the panel size taken from the loaded theme. The final
    ''' GenerateFullPreview draws the backdrop and theme layers, because no shot exists yet, and
    ''' lays out the controls. Themes for the list are loaded later, in Shown.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CheckForIllegalCrossThreadCalls = False

        ' Published before any other set-up, so code that reaches the form through Main during
        ' construction gets this instance.
        Main = Me '***Singleton Form Set

        ' Theme packages are read from a "Rumshot Themes" folder in My Documents. The folder is
        ' created below if missing, so the GetFiles call in LoadThemes never meets a missing
        ' folder.
        ThemeDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Rumshot Themes"
        ApplicationPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)

        Dim ThemeDirInfo As New DirectoryInfo(ThemeToolbox.ThemeDir)
        If Not ThemeDirInfo.Exists Then
            ThemeDirInfo.Create()
        End If

        ThemeDirInfo = Nothing '**Dispose

        _TransBack = GetImageResource("transback.gif")
        _GreyPen = New Pen(ColorTranslator.FromHtml("#c8c8c8"))

        ' Holds the capture. ShotImage stays Nothing until TakeShot runs, and the preview, move
        ' and save code all branch on that.
        _Screen = New ScreenShot

        ' These three calls must stay in this order: VerifyConfig opens _XmlMan, VerifySettings
        ' adds every missing key with a default, and only then can LoadSettings read every key and
        ' fill Settings.App and Settings.Theme.
        VerifyConfig() '***Configuration File Creation and Validation
        VerifySettings() '***Setting Variable verification
        LoadSettings() '***Load all user settings

        ' The preview panel takes the theme's preview size. GenerateFullPreview positions the
        ' buttons, list and window from the panel's bounds, so this must come before it.
        _PanelPreview.Size = New Size(Settings.Theme.PreviewWidth, Settings.Theme.PreviewHeight)
        _ThemeListTitleFont = New Font(_ListTheme.Font, FontStyle.Bold)

        '**list item font
        _ThemeListSmallFont = New Font(_ListTheme.Font.FontFamily, _ListTheme.Font.Size - 1, _ListTheme.Font.Style, _ListTheme.Font.Unit)

        '***Reflect settings
        _ButtonBgColor.DialogColor = ColorTranslator.FromHtml(Settings.App.BgColor)
        _CheckShowSolid.Checked = Settings.App.ShowSolidBackground
        _CheckRealtime.Checked = Settings.App.UpdateRealtime
        _CheckSaveDiff.Checked = Settings.App.SaveSsDiff
        ' Quality is stored as 0 to 100 and shown in tenths. CInt rounds half to even, so 85 shows
        ' as "8". Setting the text runs _TextJPGQuality_TextChanged, which picks the combo band;
        ' while loading, that band's handler keeps the quality.
        _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)

        ' Quality bands: 30 or less is index 0, 31 to 50 is 1, 51 to 99 is 2, and exactly 100 is
        ' 3. For example, the default 90 selects index 2. A value over 100 selects nothing.
        ' Because _Loading is still true, the combo's handler leaves the stored quality untouched.
        If Settings.App.JpgQuality <= 30 Then
            _ComboJPGQuality.SelectedIndex = 0
        ElseIf Settings.App.JpgQuality <= 50 And Settings.App.JpgQuality > 30 Then
            _ComboJPGQuality.SelectedIndex = 1
        ElseIf Settings.App.JpgQuality <= 99 And Settings.App.JpgQuality > 50 Then
            _ComboJPGQuality.SelectedIndex = 2
        ElseIf Settings.App.JpgQuality = 100 Then
            _ComboJPGQuality.SelectedIndex = 3
        End If

        ' Builds the first preview and sizes the window around it, so the form shows at the right
        ' size before Shown.
        GenerateFullPreview()

    End Sub

    ''' <summary>
    ''' Themes load only after the form is on screen, so the progress window appears over it.
    ''' _Loading is cleared after LoadThemes, so the list selections made while filling the list do
    ''' not trigger a theme switch.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        LoadThemes() '***Load all themes
        _Loading = False
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
    End Sub

    ''' <summary>
    ''' After the capture, the buttons are enabled and the preview is rebuilt from the new shot. The
    ''' pop-out button appears only from this point, because it needs a shot to slice.
    ''' </summary>
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ButtonTake.Click
        ' The form is hidden, the hide is sent to the display at once, and the form is given
        ' 100 ms to leave the screen so it does not appear in the capture.
        Visible = False
        ' DoEvents lets the hide be processed before the sleep, which the capture timing relies
        ' on.
        Application.DoEvents()
        Threading.Thread.Sleep(100)
        ' TakeShot fills _Screen.ShotImage and _Screen.Rect. GeneratePreview later subtracts the
        ' Rect origin from screen coordinates to find pixels in ShotImage.
        _Screen.TakeShot()
        Visible = True
        _ButtonTake.Enabled = True
        _ButtonSave.Enabled = True
        Threading.Thread.Sleep(100)
        _ButtonSave.Enabled = True

        GenerateFullPreview()
        _ButtonPop.Visible = True
        ' Trims the working set after the capture and preview bitmaps have been built.
        SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, -1, -1)
    End Sub

    ''' <summary>
    ''' _Closed is set before SaveSettings so the owner-drawn list stops painting. Settings are
    ''' written one last time on close.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        _Closed = True
        SaveSettings()
    End Sub

#Region " Save Functions "

    ''' <summary>
    ''' Returns the chosen file, or Nothing when the user cancels. The filter lists the last used
    ''' screenshot format first, so that format is the one preselected; an unknown format puts PNG
    ''' first. For example, SsImageFormat "gif" opens with the GIF filter.
    ''' </summary>
    Private Function SaveSsDialog() As FileInfo

        Dim SaveDia As New SaveFileDialog

        SaveDia.Title = "Save Screenshot As..."
        SaveDia.OverwritePrompt = True
        SaveDia.InitialDirectory = Settings.App.TargetDir

        Select Case Settings.App.SsImageFormat
            Case "jpeg", "jpg"
                SaveDia.Filter = "JPG Images (*.jpg)|*.jpg|PNG Images (*.png)|*.png|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "gif"
                SaveDia.Filter = "GIF Images (*.gif)|*.gif|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|Bitmap Images (*.bmp)|*.bmp"
            Case "png"
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "bmp"
                SaveDia.Filter = "Bitmap Images (*.bmp)|*.bmp|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif"
            Case Else
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
        End Select

        If SaveDia.ShowDialog = DialogResult.OK Then
            Dim SaveFile As New FileInfo(SaveDia.FileName)

            Return SaveFile
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Same as SaveSsDialog, but ordered by PreviewImageFormat and prefilled with DefaultName,
    ''' which cmdSave_Click derives from the screenshot's path.
    ''' </summary>
    Private Function SavePreviewDialog(ByVal DefaultName As String) As FileInfo

        Dim SaveDia As New SaveFileDialog

        SaveDia.Title = "Save Preview As..."
        SaveDia.OverwritePrompt = True
        SaveDia.FileName = DefaultName
        SaveDia.InitialDirectory = Settings.App.TargetDir

        Select Case Settings.App.PreviewImageFormat
            Case "jpeg", "jpg"
                SaveDia.Filter = "JPG Images (*.jpg)|*.jpg|PNG Images (*.png)|*.png|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "gif"
                SaveDia.Filter = "GIF Images (*.gif)|*.gif|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|Bitmap Images (*.bmp)|*.bmp"
            Case "png"
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "bmp"
                SaveDia.Filter = "Bitmap Images (*.bmp)|*.bmp|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif"
            Case Else
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
        End Select

        If SaveDia.ShowDialog = DialogResult.OK Then
            Dim SaveFile As New FileInfo(SaveDia.FileName)
            Return SaveFile
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Single dialog used when the shot and the preview are saved together. The preview's path is
    ''' derived from this file, so only the screenshot format orders the filter.
    ''' </summary>
    Private Function SaveBothDialog() As FileInfo

        Dim SaveDia As New SaveFileDialog

        SaveDia.Title = "Save Screenshot and Preview As..."
        SaveDia.OverwritePrompt = True
        SaveDia.InitialDirectory = Settings.App.TargetDir

        Select Case Settings.App.SsImageFormat
            Case "jpeg", "jpg"
                SaveDia.Filter = "JPG Images (*.jpg)|*.jpg|PNG Images (*.png)|*.png|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "gif"
                SaveDia.Filter = "GIF Images (*.gif)|*.gif|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|Bitmap Images (*.bmp)|*.bmp"
            Case "png"
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
            Case "bmp"
                SaveDia.Filter = "Bitmap Images (*.bmp)|*.bmp|PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif"
            Case Else
                SaveDia.Filter = "PNG Images (*.png)|*.png|JPG Images (*.jpg)|*.jpg|GIF Images (*.gif)|*.gif|Bitmap Images (*.bmp)|*.bmp"
        End Select

        If SaveDia.ShowDialog = DialogResult.OK Then
            Dim SaveFile As New FileInfo(SaveDia.FileName)
            Return SaveFile
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Two save modes. With SaveSsDiff set, the user picks both files and both formats in two
    ''' dialogs. Otherwise, one dialog names the screenshot and the preview goes beside it in the
    ''' same format. Cancelling any dialog leaves without writing anything. After saving, a summary
    ''' is shown, an optional FTP upload runs, and settings are persisted.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ButtonSave.Click

        Dim PreviewSaveFile As FileInfo

        Dim SsSaveFile As FileInfo

        If Settings.App.SaveSsDiff Then
            SsSaveFile = SaveSsDialog()
            If SsSaveFile Is Nothing Then
                Exit Sub
            End If
            ' The suggested preview name is the screenshot path with its extension text replaced
            ' by "_preview". For example, C:\shots\a.png suggests C:\shots\a_preview, and the user
            ' then picks the format.
            PreviewSaveFile = SavePreviewDialog(SsSaveFile.FullName.Replace(SsSaveFile.Extension, "_preview"))
        Else
            SsSaveFile = SaveBothDialog()
            If SsSaveFile Is Nothing Then
                Exit Sub
            Else
                ' Preview path for the single-dialog mode. For example, C:\shots\a.jpg gives
                ' C:\shots\a_preview.jpg, in the same format as the shot.
                PreviewSaveFile = New FileInfo(SsSaveFile.FullName.Replace(SsSaveFile.Extension, "_preview" & SsSaveFile.Extension))
            End If
        End If

        ' Only reachable with Nothing when the user cancelled the second dialog in separate-dialog
        ' mode; the screenshot has not been written at this point either.
        If PreviewSaveFile Is Nothing Then
            Exit Sub
        End If

        Cursor = Cursors.WaitCursor

        ' SaveSs and SavePreview also record the target folder and the two formats in
        ' Settings.App, which the SaveSettings call at the end writes out.
        SaveSs(SsSaveFile)
        SavePreview(PreviewSaveFile)

        Cursor = Cursors.Arrow

        Dim SavedDetails As New System.Text.StringBuilder
        SavedDetails.Append(vbNewLine & vbNewLine)
        SavedDetails.Append("Full Screenshot - ")
        SavedDetails.Append(SsSaveFile.FullName)
        SavedDetails.Append(vbNewLine)
        SavedDetails.Append("Preview - ")
        SavedDetails.Append(PreviewSaveFile.FullName)

        Dim SavedMessage As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, "Screenshot and Preview Image have been saved!", "Rumshot", SavedDetails.ToString)
        SavedMessage.Icon = Me.Icon
        SavedMessage.ShowDialog()
        SavedDetails = Nothing

        ' The FTP fields are copied from the text boxes into Settings.App first, because Ftp
        ' builds the address, port and target from Settings.App and GetFtpRequest reads the
        ' credentials from it.
        If Settings.App.FtpSave Then

            Settings.App.FtpUsername = _FtpUsername.Text
            Settings.App.FtpPassword = _FtpPassword.Text
            Settings.App.FtpAddress = _FtpAddress.Text
            Settings.App.FtpPort = _FtpPort.Text
            Settings.App.FtpTarget = _FtpTargetDir.Text

            ' The preview is uploaded first, then the full screenshot.
            Ftp(PreviewSaveFile.FullName, SsSaveFile.FullName)
        End If

        SaveSettings()

    End Sub

    ''' <summary>
    ''' Records the folder and the lowercase extension without its dot (for example "Shot.JPG" gives
    ''' "jpg") as the screenshot format. That format also orders the save dialog's filter next time.
    ''' An unknown extension is encoded as PNG under the name the user typed.
    ''' </summary>
    Private Sub SaveSs(ByVal SaveFile As FileInfo)

        Settings.App.TargetDir = SaveFile.DirectoryName
        Settings.App.SsImageFormat = SaveFile.Extension.Replace(".", String.Empty).ToLower

        Dim ImgFormat As ImageFormat

        '**Check Format so that director doesn't need to pass a live object
        Select Case Settings.App.SsImageFormat
            Case "jpeg", "jpg"
                ImgFormat = ImageFormat.Jpeg
            Case "gif"
                ImgFormat = ImageFormat.Gif
            Case "png"
                ImgFormat = ImageFormat.Png
            Case "bmp"
                ImgFormat = ImageFormat.Bmp
            Case Else
                ImgFormat = ImageFormat.Png
        End Select

        If Not IO.Directory.Exists(SaveFile.DirectoryName) Then
            IO.Directory.CreateDirectory(SaveFile.DirectoryName)
        End If

        ' JPEG goes through the explicit encoder so the stored quality (0 to 100, for example 90)
        ' can be passed. Other formats use Image.Save with the format alone.
        If ImgFormat Is ImageFormat.Jpeg Then
            Dim Params As New EncoderParameters(1)
            ' CLng picks the EncoderParameter constructor that takes a 64-bit value, which is the
            ' type GDI+ uses for JPEG quality.
            Params.Param(0) = New EncoderParameter(Encoder.Quality, CLng(Settings.App.JpgQuality))
            _Screen.ShotImage.Save(SaveFile.FullName, GetEncoderInfo("image/jpeg"), Params)
        Else
            _Screen.ShotImage.Save(SaveFile.FullName, ImgFormat)
        End If

    End Sub

    Private Sub SavePreview(ByVal SaveFile As FileInfo)

        '***This function handles saving the generated preview image
        '***It cannot save from the form due to the fact that it uses
        '***a special drawing procedure to account for images that were
        '***previously modified to a 32bppArgb pixel format due to the
        '***special drawing instructions of a previous layer.

        Settings.App.TargetDir = SaveFile.DirectoryName
        ' Stored the same way as the screenshot format, but separately, so the preview can keep
        ' its own format when the files are saved with separate dialogs.
        Settings.App.PreviewImageFormat = SaveFile.Extension.Replace(".", String.Empty).ToLower

        Dim ImgFormat As ImageFormat

        '**Check Format so that director doesn't need to pass a live object
        Select Case Settings.App.PreviewImageFormat
            Case "jpeg", "jpg"
                ImgFormat = ImageFormat.Jpeg
            Case "gif"
                ImgFormat = ImageFormat.Gif
            Case "png"
                ImgFormat = ImageFormat.Png
            Case "bmp"
                ImgFormat = ImageFormat.Bmp
            Case Else
                ImgFormat = ImageFormat.Png
        End Select

        If Not IO.Directory.Exists(SaveFile.DirectoryName) Then
            IO.Directory.CreateDirectory(SaveFile.DirectoryName)
        End If

        If ImgFormat Is ImageFormat.Jpeg Then

            Dim Params As New EncoderParameters(1)
            Params.Param(0) = New EncoderParameter(Encoder.Quality, CLng(Settings.App.JpgQuality))

            ' GetPreviewForSave returns a new bitmap that this method owns, so it is disposed
            ' right after saving. The JPEG branch uses the same quality setting as the screenshot.
            Dim PrevViewImg As Bitmap = GetPreviewForSave()
            PrevViewImg.Save(SaveFile.FullName, GetEncoderInfo("image/jpeg"), Params)

            PrevViewImg.Dispose()
            PrevViewImg = Nothing

        Else

            Dim PrevViewImg As Bitmap = GetPreviewForSave()
            PrevViewImg.Save(SaveFile.FullName, ImgFormat)

            PrevViewImg.Dispose()
            PrevViewImg = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Searches the installed GDI+ encoders for an exact MIME type match and returns the first one,
    ''' or Nothing when none matches.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing

    End Function

    ''' <summary>
    ''' Composes the preview as GenerateFullPreview does, but without the backdrop image and the
    ''' grey border, so unfilled areas stay transparent unless the solid background is on. It does
    ''' not rebuild _PrePreview; it reuses the slice made by the last GenerateFullPreview.
    ''' </summary>
    Private Function GetPreviewForSave() As Bitmap

        '***This function handles the rendering
        '***of a preview image for saving

        Dim Preview As New Bitmap(_FullPreview.Width, _FullPreview.Height)
        ' The new Bitmap above uses the default 32bpp ARGB format, so any area left undrawn is
        ' saved with zero alpha in formats that keep alpha.
        Dim pg As Graphics = Graphics.FromImage(Preview)
        Dim BgBrush As SolidBrush

        If Settings.App.ShowSolidBackground Then
            BgBrush = New SolidBrush(ColorTranslator.FromHtml(Settings.App.BgColor))
            pg.FillRectangle(BgBrush, New Rectangle(0, 0, _PanelPreview.Width, _PanelPreview.Height))
        End If

        ' The shot is drawn just before the layer whose index equals ShotLayerPos, so earlier
        ' layers lie under it and later ones over it. For example, with ShotLayerPos 1 and three
        ' layers the order is layer 0, shot, layer 1, layer 2. A ShotLayerPos outside the layer
        ' range leaves the shot out.
        For Layer As Integer = 0 To Settings.Theme.Layers.Count - 1
            If Not _Screen.ShotImage Is Nothing And Settings.Theme.ShotLayerPos = Layer Then
                If _PreviewSlice Is Nothing Then
                    pg.DrawImage(_PrePreview, Settings.Theme.ShotX, Settings.Theme.ShotY, Settings.Theme.ShotWidth, Settings.Theme.ShotHeight)
                Else
                    pg.DrawImage(_PreviewSlice, 0, 0, _PreviewSlice.Width, _PreviewSlice.Height)
                End If
            End If
            Dim ThemeLayer As RumshotTheme.RumshotThemeLayer = Settings.Theme.Layers.Item(Layer)
            For LayerImage As Integer = 0 To ThemeLayer.Images.Count - 1
                Dim LayerImg As RumshotTheme.RumshotThemeLayerImage = ThemeLayer.Images.Item(LayerImage)
                ' Layer entries without a loaded image are skipped instead of drawn.
                If LayerImg.LayerImage IsNot Nothing Then
                    pg.DrawImage(LayerImg.LayerImage, LayerImg.X, LayerImg.Y, LayerImg.Width, LayerImg.Height)
                End If
            Next
        Next

        '**Free Objects
        pg.Dispose()
        pg = Nothing

        Return Preview
    End Function

#End Region

#Region " Screenshot Preview Functions "

    ''' <summary>
    ''' Any move makes the popped-out slice stale, because it matched the old position, so the slice
    ''' is dropped. In real-time mode the preview is rebuilt on every Move event. The timer then
    ''' detects when moving stops, so non-real-time mode can rebuild once at the end.
    ''' </summary>
    Private Sub frmMain_Move(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Move

        ' Skipped while loading, because the constructor's layout changes can move the form before
        ' any shot or theme list exists.
        If _Loading Then
            Exit Sub
        End If

        If Not _PreviewSlice Is Nothing Then
            _PreviewSlice.Dispose()
            _PreviewSlice = Nothing
        End If

        If _Screen.ShotImage Is Nothing Then
            Exit Sub
        End If

        If Settings.App.UpdateRealtime Then
            GenerateFullPreview()
        End If

        ' Created once, on the first move that has a shot, and kept for the form's lifetime.
        If _MoveTimer Is Nothing Then
            _MoveTimer = New System.Timers.Timer(500)
            _MoveTimer.SynchronizingObject = Me
            AddHandler _MoveTimer.Elapsed, AddressOf MoveTimerElapsed
        End If

        ' The timer is started only when it is idle, and _LastPos seeds the comparison. For
        ' example, a move at 0 ms starts it; if the window is elsewhere at the 500 ms tick,
        ' _LastPos is updated and the timer keeps going; the first tick that finds the same
        ' location stops it.
        If Not _MoveTimer.Enabled Then
            _LastPos = Location
            _MoveTimer.Start()
        End If

    End Sub

    ''' <summary>
    ''' The timer's SynchronizingObject is this form, so Elapsed runs on the form's thread and
    ''' never rebuilds the preview while the panel paints it.
    ''' </summary>
    Private Sub MoveTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' The window has not moved for a full interval. In non-real-time mode this is the only
        ' place a move rebuilds the preview, once per settle.
        If _LastPos.Equals(Location) Then
            _MoveTimer.Stop()
            If Not Settings.App.UpdateRealtime Then
                GenerateFullPreview()
            End If
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, -1, -1)
        Else
            _LastPos = Location
        End If

    End Sub

    ''' <summary>
    ''' Paint only copies the cached bitmap. All composition happens in GenerateFullPreview, which
    ''' ends by invalidating the panel.
    ''' </summary>
    Private Sub _PanelPreview_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _PanelPreview.Paint
        If Not _FullPreview Is Nothing Then
            e.Graphics.DrawImage(_FullPreview, 0, 0, _FullPreview.Width, _FullPreview.Height)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds _FullPreview from the background, the theme layers and the shot slice, then lays
    ''' out the buttons, the list and the window around the panel, and invalidates the panel. It
    ''' runs after a capture, settings changes, theme changes, pop-outs and moves, so layout changes
    ''' here affect all of those.
    ''' </summary>
    Private Sub GenerateFullPreview()

        If Not _FullPreview Is Nothing Then
            _FullPreview.Dispose()
            _FullPreview = Nothing
        End If

        ' A fresh ARGB bitmap at the theme's preview size each time; the previous one is disposed
        ' first, so only one exists at a time.
        _FullPreview = New Bitmap(Settings.Theme.PreviewWidth, Settings.Theme.PreviewHeight, PixelFormat.Format32bppArgb)

        Dim pg As Graphics = Graphics.FromImage(_FullPreview)

        ' Without a shot the backdrop is always drawn, even when the solid background is on.
        If _Screen.ShotImage Is Nothing Then
            pg.DrawImage(_TransBack, 0, 0)
        Else
            If Settings.App.ShowSolidBackground Then
                Dim BgBrush As New SolidBrush(ColorTranslator.FromHtml(Settings.App.BgColor))
                ' The fill uses the panel size, which equals the theme's preview size because the
                ' panel is sized from the theme in the constructor and on each theme change.
                pg.FillRectangle(BgBrush, New Rectangle(0, 0, _PanelPreview.Width, _PanelPreview.Height))
                BgBrush.Dispose()
            Else
                pg.DrawImage(_TransBack, 0, 0)
            End If
        End If

        ' The rectangle is one pixel smaller than the panel because a one-pixel DrawRectangle
        ' covers its right and bottom edges, so the full panel size would put those two sides
        ' outside the bitmap.
        pg.DrawRectangle(_GreyPen, New Rectangle(0, 0, _PanelPreview.Width - 1, _PanelPreview.Height - 1))

        For Layer As Integer = 0 To Settings.Theme.Layers.Count - 1
            If Not _Screen.ShotImage Is Nothing And Settings.Theme.ShotLayerPos = Layer Then
                ' With no popped-out slice, GeneratePreview cuts and masks the shot afresh at the
                ' panel's current screen position, so every rebuild follows the window's location.
                If _PreviewSlice Is Nothing Then
                    Me.GeneratePreview()
                    pg.DrawImage(_PrePreview, Settings.Theme.ShotX, Settings.Theme.ShotY, Settings.Theme.ShotWidth, Settings.Theme.ShotHeight)
                Else
                    pg.DrawImage(_PreviewSlice, 0, 0, _PreviewSlice.Width, _PreviewSlice.Height)
                End If
            End If
            Dim ThemeLayer As RumshotTheme.RumshotThemeLayer = Settings.Theme.Layers.Item(Layer)
            For LayerImage As Integer = 0 To ThemeLayer.Images.Count - 1
                Dim LayerImg As RumshotTheme.RumshotThemeLayerImage = ThemeLayer.Images.Item(LayerImage)
                If LayerImg.LayerImage IsNot Nothing Then
                    pg.DrawImage(LayerImg.LayerImage, LayerImg.X, LayerImg.Y, LayerImg.Width, LayerImg.Height)
                End If
            Next
        Next
        pg.Dispose()

        ' The button row sits 6 pixels below the panel, and the theme list starts 10 pixels to the
        ' right of it.
        _ButtonTake.Top = _PanelPreview.Height + _PanelPreview.Top + 6
        _ButtonSave.Top = _ButtonTake.Top
        _ButtonSettings.Top = _ButtonTake.Top
        _ButtonPop.Top = _ButtonTake.Top
        _ButtonAbout.Top = _ButtonTake.Top

        _ListTheme.Left = _PanelPreview.Right + 10


        _LabelTheme.Left = _ListTheme.Left + 6

        ' About is aligned to the panel's right edge, and Settings and Pop are placed to its left
        ' with 6-pixel gaps.
        _ButtonAbout.Left = _PanelPreview.Right - _ButtonAbout.Width
        _ButtonSettings.Left = _ButtonAbout.Left - _ButtonSettings.Width - 6
        _ButtonPop.Left = _ButtonSettings.Left - _ButtonPop.Width - 6

        ' The client height ends 6 pixels below the buttons, with a floor of 184.
        Dim WindowHeight As Integer = _ButtonTake.Top + _ButtonTake.Height + 6
        Dim WindowWidth As Integer = ClientSize.Width

        If WindowHeight < 184 Then
            WindowHeight = 184
        End If

        ' The width becomes the list's right edge plus 12, except when the current client width
        ' already lies between the list's right edge and 12 pixels past it; then it is kept.
        If _ListTheme.Right > ClientSize.Width Then
            WindowWidth = _ListTheme.Right + 12
        ElseIf _ListTheme.Right + 12 < ClientSize.Width Then
            WindowWidth = _ListTheme.Right + 12
        End If

        ' When the panel is too narrow, Pop would overlap Save, so Pop, Settings and About are
        ' laid out left to right after Save, and the list and window widen by the same amount. For
        ' example, Save.Right 200 and Pop.Left 180 give diff 26, and Pop moves to 206.
        If _ButtonPop.Left < _ButtonSave.Right Then
            Dim diff As Integer = _ButtonSave.Right - _ButtonPop.Left + 6
            WindowWidth += diff
            _ButtonPop.Left = _ButtonSave.Right + 6
            _ButtonSettings.Left = _ButtonPop.Right + 6
            _ButtonAbout.Left = _ButtonSettings.Right + 6
            _ListTheme.Left += diff
            _LabelTheme.Left = _ListTheme.Left + 6
        End If

        ' With settings hidden, the client area takes the layout size and the settings group sits
        ' at the client bottom, out of view. Otherwise the client area is extended by both groups
        ' plus their 6 and 10 pixel gaps.
        If (Width <> WindowWidth Or Height <> WindowHeight) And Not _SettingsVisible Then
            ClientSize = New Size(WindowWidth, WindowHeight)
            _GroupSettings.Top = ClientSize.Height
        Else
            _GroupSettings.Top = WindowHeight
            ' DiffHeight is the title bar and border height, so _LastHeight records an outer
            ' height comparable with Me.Height.
            Dim DiffHeight As Integer = Me.Height - ClientSize.Height
            ClientSize = New Size(WindowWidth, WindowHeight + _GroupSettings.Height + 6 + _GroupFtp.Height + 10)
            If Not _SettingsVisible Then
                _LastHeight = WindowHeight + DiffHeight
            End If
        End If

        ' The FTP group always follows 6 pixels under the settings group.
        _GroupFtp.Top = _GroupSettings.Top + _GroupSettings.Height + 6

        _PanelPreview.Invalidate()

    End Sub

    ''' <summary>
    ''' Rebuilds _PrePreview from the part of the shot that lies under the theme's shot area on
    ''' screen, then applies the theme's mask to it.
    ''' </summary>
    Private Sub GeneratePreview()
        ' The previous slice is disposed before it is replaced, so repeated moves do not keep old
        ' bitmaps.
        If Not _PrePreview Is Nothing Then
            _PrePreview.Dispose()
        End If
        _PrePreview = New Bitmap(Settings.Theme.ShotWidth, Settings.Theme.ShotHeight, PixelFormat.Format32bppArgb)

        ' The shot area's origin is converted from panel coordinates to screen coordinates.
        ' Subtracting the capture's origin then gives the source pixel in ShotImage. For example,
        ' panel at screen 300,200 with ShotX 20, ShotY 30 and Rect at 0,0 reads from 320,230.
        Dim ShotPos As Point = _PanelPreview.PointToScreen(New Point(Settings.Theme.ShotX, Settings.Theme.ShotY))
        Dim pg As Graphics = Graphics.FromImage(_PrePreview)
        ' The source rectangle is copied one to one in pixels, so the slice shows exactly what
        ' lies under the shot area on screen.
        pg.DrawImage(_Screen.ShotImage, New Rectangle(0, 0, _PrePreview.Width, _PrePreview.Height), ShotPos.X - _Screen.Rect.X, ShotPos.Y - _Screen.Rect.Y, _PrePreview.Width, _PrePreview.Height, GraphicsUnit.Pixel)
        pg.Dispose()

        ' The mask is applied in place, so _PrePreview already holds the masked result when
        ' GenerateFullPreview draws it.
        MaskPreview2(_PrePreview)
    End Sub

    ''' <summary>
    ''' Copies the mask's alpha into the preview's alpha directly in locked bitmap memory, one byte
    ''' read and at most one byte written per pixel. It returns at once when the theme has no mask.
    ''' The form is disabled and a progress window is shown while it runs.
    ''' </summary>
    Private Sub MaskPreview2(ByRef Preview As Bitmap)

        If Settings.Theme.ShotMask Is Nothing Then
            Exit Sub
        End If

        Dim StartTime As TimeSpan = Now.TimeOfDay

        '**Form Lock
        Enabled = False
        ' _BlockPreviewUpdate is raised together with the form lock.
        _BlockPreviewUpdate = True

        '**Progress Bar
        Dim ProgressForm As New frmProgress
        ' The progress window is centred over the main form.
        ProgressForm.Icon = Icon
        With ProgressForm
            .Location = New Point(Me.Location.X + ((Me.Width - ProgressForm.Width) / 2), Me.Location.Y + ((Me.Height - ProgressForm.Height) / 2))
        End With

        ProgressForm.Show()

        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        '**********************************************
        '***Use Pointers for faster image manipulation
        Dim PreviewPreData As BitmapData = Preview.LockBits(New Rectangle(0, 0, Preview.Width, Preview.Height), ImageLockMode.ReadWrite, Preview.PixelFormat)

        ' Both bitmaps are locked in their own formats. The preview is always 32bpp ARGB from
        ' GeneratePreview, and a loaded mask must match ShotWidth by ShotHeight or LoadSettings
        ' and theme selection drop it. Theme selection also requires 32bpp ARGB, so the same byte
        ' offset addresses the same pixel in both images.
        Dim MaskImage As Bitmap = Settings.Theme.ShotMask
        Dim PreviewMaskData As BitmapData = MaskImage.LockBits(New Rectangle(0, 0, Settings.Theme.ShotMask.Width, Settings.Theme.ShotMask.Height), ImageLockMode.ReadOnly, Settings.Theme.ShotMask.PixelFormat)

        Dim Bytes As Integer = Preview.Width * Preview.Height * 4
        Dim BytesPerPixel As Integer = 4

        Dim AlphaHeap As Byte
        Dim PixelHeap As Integer
        Dim HeightHeap As Integer
        Dim ScanHeap As Integer

        Dim Stride As Integer = PreviewPreData.Stride

        For HeightHeap = 0 To PreviewPreData.Height - 1
            For ScanHeap = 0 To PreviewPreData.Width - 1
                ' Byte offset of the pixel is row times stride plus four per column; byte +3 is
                ' alpha in the 32bpp ARGB memory layout. For example, stride 400, row 2 and column
                ' 5 give 820, so alpha is at 823.
                PixelHeap = (Stride * HeightHeap) + (BytesPerPixel * ScanHeap)
                AlphaHeap = Marshal.ReadByte(PreviewMaskData.Scan0, PixelHeap + 3)
                ' Only mask alpha below 255 replaces the preview's alpha, so fully opaque mask
                ' pixels keep the shot as it is. Mask alpha 0 makes the pixel fully transparent,
                ' and 128 makes it about half transparent.
                If AlphaHeap < 255 Then
                    Marshal.WriteByte(PreviewPreData.Scan0, PixelHeap + 3, AlphaHeap)
                End If
            Next
            '**for x
        Next
        '**for y

        Cursor = Cursors.Arrow
        ' The form is unlocked and the progress window closed before the bits are released below.
        Enabled = True

        ProgressForm.Close()

        '*********************************************************
        '***Unlock the bits on both images and clean up
        '***variables to relinquish the memory.
        Preview.UnlockBits(PreviewPreData)
        ' Both locks are released so the edited alpha is committed to the preview and the theme's
        ' mask can be locked again on the next rebuild.
        Settings.Theme.ShotMask.UnlockBits(PreviewMaskData)

        Dim stopTime As TimeSpan = Now.TimeOfDay

        ' Stores the elapsed time between the start and end of this method.
        Mask2Time = stopTime.Subtract(StartTime).Milliseconds

    End Sub

    ''' <summary>
    ''' Gives the same result as MaskPreview2 by copying both images into managed byte arrays,
    ''' editing the preview array and copying it back. It also updates a progress percentage for
    ''' every pixel.
    ''' </summary>
    Private Sub MaskPreview(ByRef Preview As Bitmap)

        Dim StartTime As TimeSpan = Now.TimeOfDay

        '**Use pointers for faster image manipulation
        Dim PreviewPreData As BitmapData = Preview.LockBits(New Rectangle(0, 0, Preview.Width, Preview.Height), ImageLockMode.ReadWrite, Preview.PixelFormat)
        ' The mask is locked read-only; only its alpha bytes are read.
        Dim PreviewMaskData As BitmapData = Settings.Theme.ShotMask.LockBits(New Rectangle(0, 0, Settings.Theme.ShotMask.Width, Settings.Theme.ShotMask.Height), ImageLockMode.ReadOnly, Settings.Theme.ShotMask.PixelFormat)
        ' The whole pixel block of a 32-bit image. The arrays are declared with upper bound Bytes,
        ' so each holds one spare element.
        Dim Bytes As Integer = Preview.Width * Preview.Height * 4
        Dim PreviewPrePixel(Bytes) As Byte

        Dim PreviewMaskPixel(Bytes) As Byte
        Dim PixelHeap As Integer
        Dim HeightHeap As Integer
        Dim ScanHeap As Integer
        Dim Stride As Integer = PreviewPreData.Stride

        System.Runtime.InteropServices.Marshal.Copy(PreviewPreData.Scan0, PreviewPrePixel, 0, Bytes)
        System.Runtime.InteropServices.Marshal.Copy(PreviewMaskData.Scan0, PreviewMaskPixel, 0, Bytes)

        ' The mask is unlocked as soon as its bytes are copied, because only the array copy is
        ' read afterwards.
        Settings.Theme.ShotMask.UnlockBits(PreviewMaskData)

        '**Form Lock
        Enabled = False
        _BlockPreviewUpdate = True

        '**Progress Bar
        Dim ProgressForm As New frmProgress
        ProgressForm.Icon = Icon
        With ProgressForm
            .Location = New Point(Me.Location.X + ((Me.Width - ProgressForm.Width) / 2), Me.Location.Y + ((Me.Height - ProgressForm.Height) / 2))
        End With

        ProgressForm.Show()
        Cursor = Cursors.WaitCursor
        '**********************************************

        '*********************************************************
        ''***MAIN ROUTINE
        Dim BytesPerPixel As Integer = 4
        ' Same offset and alpha rule as in MaskPreview2, applied to the array copies.
        For HeightHeap = 0 To PreviewPreData.Height - 1
            For ScanHeap = 0 To PreviewPreData.Width - 1
                PixelHeap = (Stride * HeightHeap) + (BytesPerPixel * ScanHeap)
                Dim AlphaHeap As Byte = PreviewMaskPixel(PixelHeap + 3)
                If AlphaHeap < 255 Then
                    PreviewPrePixel(PixelHeap + 3) = AlphaHeap
                End If

                ' The progress window is repainted explicitly while the percentage is still below
                ' 1, so it shows before the loop gets going. The percentage is the alpha byte's
                ' offset over the total. For example, offset 240000 of 480000 gives about 50.
                If ProgressForm.ProgressPercent < 1 Then
                    ProgressForm.Update()
                End If
                ProgressForm.ProgressPercent = ((PixelHeap + 3) / Bytes) * 100

            Next
        Next

        ' The edited bytes are copied back before UnlockBits, which commits them to the bitmap.
        System.Runtime.InteropServices.Marshal.Copy(PreviewPrePixel, 0, PreviewPreData.Scan0, Bytes)
        Preview.UnlockBits(PreviewPreData)
        Cursor = Cursors.Arrow
        Enabled = True

        ProgressForm.Close()


        Dim stopTime As TimeSpan = Now.TimeOfDay

        MaskTime = stopTime.Subtract(StartTime).Milliseconds

    End Sub

#End Region

#Region " Theme Functions "

    Private Structure PrevTheme
        Public Path As String
        Public Name As String
    End Structure

    ''' <summary>
    ''' Draws each theme as its bold name, "v" and its version 10 pixels to the right in the small
    ''' font, and a thumbnail below. The thumbnail renders only the theme's layers (no shot) at full
    ''' size, then draws it scaled into the item, keeping the aspect ratio within the item width
    ''' less 8 and a height of 44.
    ''' </summary>
    Private Sub _ListTheme_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _ListTheme.DrawItem

        If _Closed Then
            Exit Sub
        End If

        ' List index and _Themes index match because LoadThemes adds to both in the same order.
        Dim CurrentTheme As RumshotTheme = _Themes.Item(e.Index)

        If CurrentTheme Is Nothing Then
            Exit Sub
        End If

        Dim ItemBrush As New SolidBrush(e.ForeColor)
        Dim TitleSize As SizeF = e.Graphics.MeasureString(CurrentTheme.Name, _ThemeListTitleFont)
        Dim VerSize As SizeF = e.Graphics.MeasureString(CurrentTheme.Name, _ThemeListSmallFont)

        e.DrawBackground()

        e.Graphics.DrawString(CurrentTheme.Name, _ThemeListTitleFont, ItemBrush, e.Bounds.X + 4, e.Bounds.Y + 4)
        e.Graphics.DrawString("v " & CurrentTheme.Version, _ThemeListSmallFont, ItemBrush, e.Bounds.X + 4 + TitleSize.Width + 10, e.Bounds.Y + 4)
        Dim ThemeSize As New Size(CurrentTheme.PreviewWidth, CurrentTheme.PreviewHeight)
        Dim ThemeScale As Single

        ' Wide previews are fitted to the width first and then capped at 44 high; tall or square
        ' ones are capped at 44 high first and then fitted to the width. For example, 400x300 in a
        ' 208-wide item becomes 200x150, then 44 high with width 200*44/150, stored as 59.
        If CurrentTheme.PreviewWidth > CurrentTheme.PreviewHeight Then
            If ThemeSize.Width > e.Bounds.Width - 8 Then
                ThemeScale = (e.Bounds.Width - 8) / ThemeSize.Width
                ThemeSize.Width = e.Bounds.Width - 8
                ThemeSize.Height = ThemeSize.Height * ThemeScale
                If ThemeSize.Height > 44 Then
                    ThemeScale = 44 / ThemeSize.Height
                    ThemeSize.Height = 44
                    ThemeSize.Width = ThemeSize.Width * ThemeScale
                End If
            End If
        Else
            If ThemeSize.Height > 44 Then
                ThemeScale = 44 / ThemeSize.Height
                ThemeSize.Height = 44
                ThemeSize.Width = ThemeSize.Width * ThemeScale
                If ThemeSize.Width > e.Bounds.Width - 8 Then
                    ThemeScale = (e.Bounds.Width - 8) / ThemeSize.Width
                    ThemeSize.Width = e.Bounds.Width - 8
                    ThemeSize.Height = ThemeSize.Height * ThemeScale
                End If

            End If
        End If

        '***Draw Preview
        Dim PreviewImage As New Bitmap(CurrentTheme.PreviewWidth, CurrentTheme.PreviewHeight, PixelFormat.Format32bppArgb)
        ' Thumbnail rendered at the theme's own preview size, then scaled once in the DrawImage
        ' call below.
        Dim pg As Graphics = Graphics.FromImage(PreviewImage)

        For Layer As Integer = 0 To CurrentTheme.Layers.Count - 1
            Dim ThemeLayer As RumshotTheme.RumshotThemeLayer = CurrentTheme.Layers.Item(Layer)
            For LayerImage As Integer = 0 To ThemeLayer.Images.Count - 1
                Dim LayerImg As RumshotTheme.RumshotThemeLayerImage = ThemeLayer.Images.Item(LayerImage)
                If LayerImg.LayerImage IsNot Nothing Then
                    pg.DrawImage(LayerImg.LayerImage, LayerImg.X, LayerImg.Y, LayerImg.Width, LayerImg.Height)
                End If
            Next
        Next

        '***Free Objects
        pg.Dispose()
        pg = Nothing

        ' The thumbnail sits 3 pixels under the title, matching the height MeasureItem reserves.
        e.Graphics.DrawImage(PreviewImage, e.Bounds.X + 4, e.Bounds.Y + 4 + TitleSize.Height + 3, ThemeSize.Width, ThemeSize.Height)


        '**Free objects
        PreviewImage.Dispose()
        PreviewImage = Nothing

        ' The focus rectangle is drawn only when the state is exactly Focus, not for a selected
        ' item.
        If e.State <> DrawItemState.Selected _
            AndAlso e.State = (DrawItemState.Focus) Then
            e.DrawFocusRectangle()
        End If

        ItemBrush.Dispose()
        ItemBrush = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same fit rules as DrawItem, with the item width set to the list width less 2. The
    ''' height is 4 + title height + 3 + thumbnail height + 2. For example, a 13-pixel title and a
    ''' 44-pixel thumbnail give 66. The title is measured with the list font here, not the bold one
    ''' DrawItem uses.
    ''' </summary>
    Private Sub _ListTheme_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles _ListTheme.MeasureItem

        If _Closed Then
            Exit Sub
        End If

        Dim CurrentTheme As RumshotTheme = _Themes.Item(e.Index)
        If CurrentTheme Is Nothing Then
            Exit Sub
        End If

        Dim TitleSize As SizeF = e.Graphics.MeasureString(CurrentTheme.Name, _ListTheme.Font)
        Dim ThemeSize As New Size(CurrentTheme.PreviewWidth, CurrentTheme.PreviewHeight)
        Dim ThemeScale As Single
        e.ItemWidth = _ListTheme.Width - 2

        If CurrentTheme.PreviewWidth > CurrentTheme.PreviewHeight Then
            If ThemeSize.Width > e.ItemWidth - 8 Then
                ThemeScale = (e.ItemWidth - 8) / ThemeSize.Width
                ThemeSize.Width = e.ItemWidth - 8
                ThemeSize.Height = ThemeSize.Height * ThemeScale
                If ThemeSize.Height > 44 Then
                    ThemeScale = 44 / ThemeSize.Height
                    ThemeSize.Height = 44
                    ThemeSize.Width = ThemeSize.Width * ThemeScale
                End If
            End If
        Else
            If ThemeSize.Height > 44 Then
                ThemeScale = 44 / ThemeSize.Height
                ThemeSize.Height = 44
                ThemeSize.Width = ThemeSize.Width * ThemeScale
                If ThemeSize.Width > e.ItemWidth - 8 Then
                    ThemeScale = (e.ItemWidth - 8) / ThemeSize.Width
                    ThemeSize.Width = e.ItemWidth - 8
                    ThemeSize.Height = ThemeSize.Height * ThemeScale
                End If
            End If
        End If

        e.ItemHeight = 4 + TitleSize.Height + 3 + ThemeSize.Height + 2

    End Sub

    ''' <summary>
    ''' Loads every .rstheme file (extension compared case-insensitively) from the theme folder and
    ''' skips files that LoadTheme returns as Nothing. It sorts the themes, fills the list, then
    ''' puts the built-in default first in both collections. The first half of the progress bar
    ''' covers loading files, the second half filling the list.
    ''' </summary>
    Private Sub LoadThemes()

        Dim ThemePgs As New frmProgress
        ThemePgs.Icon = Icon
        ThemePgs.Message = "Loading Rumshot Themes..."
        ThemePgs.Show()

        Dim ThemeDir As New DirectoryInfo(ThemeToolbox.ThemeDir)
        If Not ThemeDir.Exists Then
            ThemeDir.Create()
        End If

        ' The default theme is loaded first but inserted only after sorting, so it always stays at
        ' index 0.
        Dim DefaultRumTheme As RumshotTheme = LoadDefaultTheme()

        Dim ThemeFiles As FileInfo() = ThemeDir.GetFiles()
        ' At least 1, so the progress division never divides by zero. For example, 5 files give 4
        ' steps, and file index 4 shows 4/4*100/2 = 50.
        Dim ProgressSteps As Integer = Math.Max(ThemeFiles.Length - 1, 1)

        For FileIndex As Integer = 0 To ThemeFiles.Length - 1
            Dim ThemeFile As FileInfo = ThemeFiles(FileIndex)

            If ThemeFile.Extension.ToLower = ".rstheme" Then
                Dim CurrentRumTheme As RumshotTheme = LoadTheme(ThemeFile)
                If CurrentRumTheme IsNot Nothing Then
                    _Themes.Add(CurrentRumTheme)
                End If
            End If

            ThemePgs.ProgressPercent = (FileIndex / ProgressSteps) * 100 / 2

            Application.DoEvents()
        Next

        ' Sorting happens before any name is added, so list order follows _Themes order and the
        ' indices stay aligned.
        _Themes.Sort()

        For Theme As Integer = 0 To _Themes.Count - 1
            Dim TheTheme As RumshotTheme = _Themes.Item(Theme)
            _ListTheme.Items.Add(TheTheme.Name)

            ' Selecting the match by name is harmless during loading, because SelectedIndexChanged
            ' returns early while _Loading is set.
            If Settings.Theme.Name.Equals(TheTheme.Name) Then
                _ListTheme.SelectedIndex = _ListTheme.Items.Count - 1
            End If

            ThemePgs.ProgressPercent = 50 + (Theme / ProgressSteps) * 100 / 2

            Application.DoEvents()
        Next

        ' Inserting at 0 in both collections shifts every theme down by one in step.
        _Themes.Insert(0, DefaultRumTheme)
        _ListTheme.Items.Insert(0, DefaultRumTheme.Name)
        ' For Mono: its ListBox keeps the selected index, not the item, across Insert, so the
        ' current theme is selected again by name.
        _ListTheme.SelectedIndex = _ListTheme.Items.IndexOf(Settings.Theme.Name)
        ' The default's name is checked separately because it was not in the list during the name
        ' matching above.
        If Settings.Theme.Name.Equals(DefaultRumTheme.Name) Then
            _ListTheme.SelectedIndex = 0
        End If


        ThemePgs.Close()

    End Sub

#End Region

#Region " Configuration Handling "

    ''' <summary>
    ''' The configuration lives at Rumshot\Rumshot.xml under Application Data. A missing folder is
    ''' created, and a missing file is written as an XML declaration with an empty rumshot root,
    ''' which VerifySettings then fills.
    ''' </summary>
    Private Sub VerifyConfig()

        Dim ConfigFile As New FileInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\Rumshot\Rumshot.xml")

        If Not ConfigFile.Directory.Exists Then
            ConfigFile.Directory.Create()
        End If

        If Not ConfigFile.Exists Then
            Dim w As StreamWriter = ConfigFile.CreateText()
            w.WriteLine("<?xml version=" + Chr(34) + "1.0" + Chr(34) + " encoding=" + Chr(34) + "utf-8" + Chr(34) + " ?>")
            w.WriteLine("<rumshot>")
            w.WriteLine("</rumshot>")
            w.Close()
            w.Dispose()
        End If

        _XmlMan = New XmlManager(ConfigFile.FullName, XmlManager.XML_TYPE.FILE)

        If _XmlMan.XmlError Then
            Dim ErrorMessage As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, "There was an error loading the Rumshot configuration." + vbNewLine _
                                + vbNewLine + "Rumshot will now close.", "Rumshot", String.Empty)
            ErrorMessage.Icon = Me.Icon
            ErrorMessage.ShowDialog()
            ' Application.Exit only asks the message loops to close and returns; End stops the
            ' process at once, so the constructor never goes on with an unusable _XmlMan.
            Application.Exit()
            End
        End If

    End Sub

    ''' <summary>
    ''' Adds every missing key under the rumshot root with its default, so an empty or partial
    ''' configuration still gives LoadSettings every key. Booleans are stored as "0" and "-1", the
    ''' numbers CInt gives for False and True, which is also how SaveSettings writes them.
    ''' </summary>
    Private Sub VerifySettings()

        If Not _XmlMan.NodeExists("rumshot/ssformat") Then
            _XmlMan.CreateNode("ssformat", "rumshot", "Png")
        End If

        If Not _XmlMan.NodeExists("rumshot/previewformat") Then
            _XmlMan.CreateNode("previewformat", "rumshot", "Png")
        End If

        If Not _XmlMan.NodeExists("rumshot/jpgquality") Then
            _XmlMan.CreateNode("jpgquality", "rumshot", "90")
        End If

        If Not _XmlMan.NodeExists("rumshot/filename") Then
            _XmlMan.CreateNode("filename", "rumshot", "test")
        End If

        If Not _XmlMan.NodeExists("rumshot/theme") Then
            _XmlMan.CreateNode("theme", "rumshot", "default")
        End If

        If Not _XmlMan.NodeExists("rumshot/targetdir") Then
            _XmlMan.CreateNode("targetdir", "rumshot", System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\Rumshot Screenshots")
        End If

        If Not _XmlMan.NodeExists("rumshot/bgcolor") Then
            _XmlMan.CreateNode("bgcolor", "rumshot", "#ffffff")
        End If

        If Not _XmlMan.NodeExists("rumshot/showbgcolor") Then
            _XmlMan.CreateNode("showbgcolor", "rumshot", "0")
        End If

        If Not _XmlMan.NodeExists("rumshot/showpopout") Then
            _XmlMan.CreateNode("showpopout", "rumshot", "-1")
        End If

        If Not _XmlMan.NodeExists("rumshot/updaterealtime") Then
            _XmlMan.CreateNode("updaterealtime", "rumshot", "-1")
        End If

        If Not _XmlMan.NodeExists("rumshot/ssdiff") Then
            _XmlMan.CreateNode("ssdiff", "rumshot", "0")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftpsave") Then
            _XmlMan.CreateNode("ftpsave", "rumshot", "0")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftpuser") Then
            _XmlMan.CreateNode("ftpuser", "rumshot", "")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftppass") Then
            _XmlMan.CreateNode("ftppass", "rumshot", "")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftpaddr") Then
            _XmlMan.CreateNode("ftpaddr", "rumshot", "")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftpport") Then
            _XmlMan.CreateNode("ftpport", "rumshot", "21")
        End If

        If Not _XmlMan.NodeExists("rumshot/ftptarget") Then
            _XmlMan.CreateNode("ftptarget", "rumshot", "/")
        End If

    End Sub

    ''' <summary>
    ''' Reads every key into Settings.App, converting strings implicitly (for example "-1" becomes
    ''' True). It decrypts the FTP password only when one is stored and creates the target folder.
    ''' It then picks the theme: "default", an empty name, a missing file or a package LoadTheme
    ''' cannot read all give the built-in one. Finally it checks the mask and fills the FTP text
    ''' boxes.
    ''' </summary>
    Public Sub LoadSettings()

        Settings.App.SsImageFormat = _XmlMan.Item("rumshot/ssformat")
        Settings.App.PreviewImageFormat = _XmlMan.Item("rumshot/previewformat")
        Settings.App.JpgQuality = _XmlMan.Item("rumshot/jpgquality")
        Settings.App.SavedFilename = _XmlMan.Item("rumshot/filename")
        Settings.App.TargetDir = _XmlMan.Item("rumshot/targetdir")
        Settings.App.CurrentTheme = _XmlMan.Item("rumshot/theme")
        Settings.App.BgColor = _XmlMan.Item("rumshot/bgcolor")
        Settings.App.ShowSolidBackground = _XmlMan.Item("rumshot/showbgcolor")
        Settings.App.UpdateRealtime = _XmlMan.Item("rumshot/updaterealtime")
        Settings.App.SaveSsDiff = _XmlMan.Item("rumshot/ssdiff")

        Settings.App.FtpSave = _XmlMan.Item("rumshot/ftpsave")
        Settings.App.FtpUsername = _XmlMan.Item("rumshot/ftpuser")
        Settings.App.FtpAddress = _XmlMan.Item("rumshot/ftpaddr")
        Settings.App.FtpPort = _XmlMan.Item("rumshot/ftpport")
        Settings.App.FtpTarget = _XmlMan.Item("rumshot/ftptarget")

        If Not _XmlMan.Item("rumshot/ftppass").Equals(String.Empty) Then
            Settings.App.FtpPassword = Decrypt(_XmlMan.Item("rumshot/ftppass"))
        End If

        ' Created up front so the save dialogs' initial folder exists.
        If Not IO.Directory.Exists(Settings.App.TargetDir) Then
            IO.Directory.CreateDirectory(Settings.App.TargetDir)
        End If


        ' CurrentTheme holds a file name inside the theme folder, as written by the theme list
        ' handler, or "default".
        If (Settings.App.CurrentTheme = "default") Or (Settings.App.CurrentTheme.Equals(String.Empty)) Then
            Settings.Theme = LoadDefaultTheme()
        Else
            Dim ThemeFile As New FileInfo(ThemeDir & "\" & Settings.App.CurrentTheme)
            If Not ThemeFile.Exists Then
                Settings.Theme = LoadDefaultTheme()
            Else
                ' A package that can no longer be read gives the built-in theme too.
                Settings.Theme = If(LoadTheme(ThemeFile), LoadDefaultTheme())
            End If
        End If

        ' A mask whose size differs from the shot area is disposed and dropped; the message
        ' appears only after loading, so at start-up the drop is silent. A matching mask turns
        ' real-time updating off, because every rebuild then runs the per-pixel mask pass and
        ' real-time mode rebuilds on each Move event.
        If Settings.Theme.ShotMask IsNot Nothing Then
            If Settings.Theme.ShotMask.Width <> Settings.Theme.ShotWidth Or Settings.Theme.ShotMask.Height <> Settings.Theme.ShotHeight Then
                Dim Msg As String = "The theme you've selected uses an alpha mask to generate the preview." _
                                  + vbNewLine _
                                  + "However, the size of the mask image does not match the size of the preview in the theme file." _
                                  + vbNewLine _
                                  + "The mask will not be used."
                If Not _Loading Then
                    Dim mb As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, Msg, "Rumshot", String.Empty)
                    mb.Icon = Me.Icon
                    mb.ShowDialog()
                End If
                Settings.Theme.ShotMask.Dispose()
                Settings.Theme.ShotMask = Nothing
            Else
                Settings.App.UpdateRealtime = False
                _CheckRealtime.Checked = False
            End If
        End If

        ' Checking the box runs _CheckFtp_CheckedChanged, which flips the FTP group's enabled
        ' state and sets FtpSave from it.
        If Settings.App.FtpSave Then
            _CheckFtp.Checked = True
        End If

        ' SaveSettings and cmdSave_Click read these boxes back into Settings.App, so the boxes are
        ' the working copy of the FTP settings.
        _FtpUsername.Text = Settings.App.FtpUsername
        _FtpPassword.Text = Settings.App.FtpPassword
        _FtpAddress.Text = Settings.App.FtpAddress
        _FtpPort.Text = Settings.App.FtpPort
        _FtpTargetDir.Text = Settings.App.FtpTarget

    End Sub

    ''' <summary>
    ''' Writes Settings.App back to the XML and saves the file. Booleans go out through CInt as -1
    ''' or 0, matching what LoadSettings reads. FTP values come from the text boxes, the password is
    ''' encrypted when non-empty and stored as an empty string otherwise. It runs after most
    ''' settings changes and on close.
    ''' </summary>
    Private Sub SaveSettings()

        _XmlMan.Item("rumshot/ssformat") = Settings.App.SsImageFormat
        _XmlMan.Item("rumshot/previewformat") = Settings.App.PreviewImageFormat
        _XmlMan.Item("rumshot/jpgquality") = Settings.App.JpgQuality
        _XmlMan.Item("rumshot/filename") = Settings.App.SavedFilename
        _XmlMan.Item("rumshot/targetdir") = Settings.App.TargetDir
        _XmlMan.Item("rumshot/theme") = Settings.App.CurrentTheme
        _XmlMan.Item("rumshot/bgcolor") = Settings.App.BgColor
        _XmlMan.Item("rumshot/showbgcolor") = CInt(Settings.App.ShowSolidBackground)
        _XmlMan.Item("rumshot/updaterealtime") = CInt(Settings.App.UpdateRealtime)
        _XmlMan.Item("rumshot/ssdiff") = CInt(Settings.App.SaveSsDiff)

        Settings.App.FtpUsername = _FtpUsername.Text
        Settings.App.FtpPassword = _FtpPassword.Text
        Settings.App.FtpAddress = _FtpAddress.Text
        Settings.App.FtpPort = _FtpPort.Text
        Settings.App.FtpTarget = _FtpTargetDir.Text

        If Not _FtpPassword.Text.Equals(String.Empty) Then
            _XmlMan.Item("rumshot/ftppass") = Encrypt(_FtpPassword.Text)
        Else
            _XmlMan.Item("rumshot/ftppass") = ""
        End If

        _XmlMan.Item("rumshot/ftpsave") = CInt(Settings.App.FtpSave)
        _XmlMan.Item("rumshot/ftpuser") = Settings.App.FtpUsername
        _XmlMan.Item("rumshot/ftpaddr") = Settings.App.FtpAddress
        _XmlMan.Item("rumshot/ftpport") = Settings.App.FtpPort
        _XmlMan.Item("rumshot/ftptarget") = Settings.App.FtpTarget

        _XmlMan.Save()

    End Sub

#End Region

#Region " Setting Event Handlers "

    '***Show Solid Background in Preview
    Private Sub _CheckShowSolid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _CheckShowSolid.CheckedChanged
        ' The colour button is usable only while the solid background is on. Setting Checked in
        ' the constructor also runs this handler, which rebuilds the preview but skips saving
        ' because _Loading is set.
        Settings.App.ShowSolidBackground = _CheckShowSolid.Checked
        _ButtonBgColor.Enabled = _CheckShowSolid.Checked
        GenerateFullPreview()
        If Not _Loading Then
            SaveSettings()
        End If
    End Sub

    Private Sub _CheckShowPopout_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The pop-out button is shown only when Save is enabled, which happens after a capture.
        If _ButtonSave.Enabled Then
            _ButtonPop.Visible = True
        End If
        If Not _Loading Then
            SaveSettings()
        End If
    End Sub

    '***Change background color of all images (Find a way to load GDI once, resource heavy)
    Private Sub _ButtonBgColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ButtonBgColor.Click

        ' The colour is kept as an HTML colour string and the preview redrawn. It is written to
        ' the file by the next SaveSettings, not here.
        Dim ColorDia As New CarbonColorDialog
        ColorDia.Color = _ButtonBgColor.DialogColor

        If ColorDia.ShowDialog() = DialogResult.OK Then
            _ButtonBgColor.DialogColor = ColorDia.Color
            Settings.App.BgColor = ColorTranslator.ToHtml(_ButtonBgColor.DialogColor)
            GenerateFullPreview()
        End If

    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize

        ' Every resize overwrites _LastHeight with the current outer height, which is why the
        ' settings toggle saves and restores it.
        _LastHeight = Me.Height

        ' The list stretches to 10 pixels above the client bottom. When the settings groups are
        ' visible and would lie under the list horizontally, it stops 10 pixels above the settings
        ' group instead.
        If _SettingsVisible AndAlso _ListTheme.Left < _GroupSettings.Left + _GroupSettings.Width + 10 Then
            _ListTheme.Height = _GroupSettings.Top - 10 - _ListTheme.Top
        Else
            _ListTheme.Height = ClientSize.Height - 10 - _ListTheme.Top
        End If

    End Sub

    Private Sub _ButtonSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ButtonSettings.Click

        ' Changing Height below raises Resize, which overwrites _LastHeight, so the value from
        ' before the toggle is kept and put back afterwards.
        Dim OldHeight As Integer = _LastHeight

        If _SettingsVisible Then
            _SettingsVisible = False
            ' The outer height shrinks or grows by both groups plus their 6 and 10 pixel gaps, the
            ' same amount GenerateFullPreview adds to the client area when settings are visible.
            Me.Height = Me.Height - (_GroupSettings.Height + 6 + _GroupFtp.Height + 10)
        Else
            _SettingsVisible = True
            Me.Height = Me.Height + (_GroupSettings.Height + 6 + _GroupFtp.Height + 10)
        End If

        _LastHeight = OldHeight

    End Sub

    Private Sub _TextJPGQuality_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _TextJPGQuality.KeyPress
        ' Backspace is always allowed so the box can be cleared.
        If e.KeyChar = ControlChars.Back Then
            ' Any other character is rejected unless it is a digit and the text with it appended
            ' is still numeric.
            Exit Sub
        ElseIf Char.IsNumber(e.KeyChar) = False Then
            e.Handled = True
        ElseIf IsNumeric(_TextJPGQuality.Text & e.KeyChar.ToString) = False Then
            e.Handled = True
        End If

    End Sub

    Private Sub _TextJPGQuality_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _TextJPGQuality.LostFocus
        ' When focus leaves, the box is reset to the stored quality in tenths if it is empty, not
        ' numeric, or above 10. For example, "12" with a stored 90 becomes "9".
        If _TextJPGQuality.Text.Equals(String.Empty) Then
            _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)
        End If
        If Not IsNumeric(_TextJPGQuality.Text) Then
            _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)
        End If
        If CInt(_TextJPGQuality.Text) > 10 Then
            _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)
        End If
    End Sub

    '***Select JPG Save Quality
    Private Sub _TextJPGQuality_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _TextJPGQuality.TextChanged

        ' The box holds quality in tenths, so "7" sets 70 and selects band 2. An empty box is
        ' ignored so it can be cleared while typing. Selecting a new band runs the combo handler,
        ' which replaces the quality with that band's preset; when the band does not change, no
        ' event fires and the typed value stays.
        If _TextChanging Then
            Exit Sub
        End If

        If _TextJPGQuality.Text.Equals(String.Empty) Then
            Exit Sub
        End If

        If Not IsNumeric(_TextJPGQuality.Text) Then
            ' Writing the stored value raises TextChanged again, so the nested call also processes
            ' the restored text before this one goes on.
            _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)
        End If

        If CInt(_TextJPGQuality.Text) > 10 Then
            _TextJPGQuality.Text = CInt(Settings.App.JpgQuality / 10)
        End If

        Settings.App.JpgQuality = CInt(_TextJPGQuality.Text) * 10

        If Settings.App.JpgQuality <= 30 Then
            _ComboJPGQuality.SelectedIndex = 0
        ElseIf Settings.App.JpgQuality <= 50 And Settings.App.JpgQuality > 30 Then
            _ComboJPGQuality.SelectedIndex = 1
        ElseIf Settings.App.JpgQuality <= 99 And Settings.App.JpgQuality > 50 Then
            _ComboJPGQuality.SelectedIndex = 2
        ElseIf Settings.App.JpgQuality = 100 Then
            _ComboJPGQuality.SelectedIndex = 3
        End If

    End Sub

    Private Sub _ComboJPGQuality_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ComboJPGQuality.SelectedIndexChanged

        ' While loading, the combo only shows the stored quality's band and keeps the quality.
        If _Loading Then
            ' Each band maps to a fixed preset, 30, 50, 90 or 100, with the matching tenths in the
            ' text box. _TextChanging keeps the text write from running the text handler again.
            Exit Sub
        End If

        ' The quality is first taken from the text box; each of the four cases then replaces it,
        ' so only a selection outside 0 to 3 keeps the typed value.
        Settings.App.JpgQuality = CInt(_TextJPGQuality.Text) * 10
        _TextChanging = True

        Select Case _ComboJPGQuality.SelectedIndex
            Case 0
                Settings.App.JpgQuality = 30
                _TextJPGQuality.Text = "3"
            Case 1
                Settings.App.JpgQuality = 50
                _TextJPGQuality.Text = "5"
            Case 2
                Settings.App.JpgQuality = 90
                _TextJPGQuality.Text = "9"
            Case 3
                Settings.App.JpgQuality = 100
                _TextJPGQuality.Text = "10"
        End Select

        _TextChanging = False

        If Not _Loading Then
            SaveSettings()
        End If

    End Sub

    Private Sub _ButtonAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _ButtonAbout.Click
        frmAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Hides the main window while the pop-out window is open and modal. When it closes, any
    ''' previous slice is disposed and the pop-out window's PreviewSlice becomes the new one, which
    ''' the preview then draws instead of the masked cut until the next move or theme change. The
    ''' pop-out window is disposed afterwards.
    ''' </summary>
    Private Sub _ButtonPop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _ButtonPop.Click

        Dim frmPop As New frmPop
        frmPop.Icon = Icon
        ' The pop-out window opens over the preview panel's position on screen.
        frmPop.Location = PointToScreen(_PanelPreview.Location)

        Visible = False
        frmPop.ShowDialog()
        If Not _PreviewSlice Is Nothing Then
            _PreviewSlice.Dispose()
            _PreviewSlice = Nothing
        End If
        _PreviewSlice = frmPop.PreviewSlice
        Visible = True

        If Not frmPop Is Nothing Then
            frmPop.Dispose()
            frmPop = Nothing
        End If

        GenerateFullPreview()

    End Sub

    ''' <summary>
    ''' Replaces the current theme with a deep copy of the selected one, so disposing or changing
    ''' Settings.Theme never touches the _Themes entry. The new theme's mask is checked for size and
    ''' for 32bpp ARGB format, which the mask pass's four-byte offsets rely on. It then drops every
    ''' cached bitmap, resizes the panel, rebuilds the preview, records the theme's file name and
    ''' saves the settings.
    ''' </summary>
    Private Sub _ListTheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ListTheme.SelectedIndexChanged

        If _Loading Then
            Exit Sub
        End If

        ' Read before the old theme is disposed, to know whether the previous theme had a mask.
        Dim PreviousMask As Boolean

        If Settings.Theme.ShotMask IsNot Nothing Then
            PreviousMask = True
        End If

        Settings.Theme.Dispose()
        ' ObjectCopy returns a serialized copy, so the selected theme must be serializable.
        Settings.Theme = ObjectCopy(_Themes.Item(_ListTheme.SelectedIndex))

        If Settings.Theme.ShotMask IsNot Nothing Then
            If Settings.Theme.ShotMask.Width <> Settings.Theme.ShotWidth Or Settings.Theme.ShotMask.Height <> Settings.Theme.ShotHeight Then
                Dim Msg As String = "The theme you've selected uses an alpha mask to generate the preview." _
                                  + vbNewLine _
                                  + "However, the size of the mask image does not match the size of the preview in the theme file." _
                                  + vbNewLine _
                                  + "The mask will not be used."
                If Not _Loading Then
                    Dim mb As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, Msg, "Rumshot", String.Empty)
                    mb.Icon = Me.Icon
                    mb.ShowDialog()
                End If
                Settings.Theme.ShotMask.Dispose()
                Settings.Theme.ShotMask = Nothing
            ElseIf Settings.Theme.ShotMask.PixelFormat <> PixelFormat.Format32bppArgb Then
                Dim Msg As String = "The theme you've selected uses an alpha mask to generate the preview." _
                                  + vbNewLine _
                                  + "However, mask format is invalid. Mask images must be a 32 Bit Per Pixel PNG." _
                                  + vbNewLine _
                                  + "The mask will not be used."
                If Not _Loading Then
                    Dim mb As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, Msg, "Rumshot", String.Empty)
                    mb.Icon = Me.Icon
                    mb.ShowDialog()
                End If
                Settings.Theme.ShotMask.Dispose()
                Settings.Theme.ShotMask = Nothing
            Else
                ' Unchecking runs _CheckRealtime_CheckedChanged, which updates the setting and
                ' saves it because loading has finished.
                _CheckRealtime.Checked = False
                Dim Msg As String = "The theme you've selected uses an alpha mask to generate the preview." _
                                  + vbNewLine _
                                  + "The real-time preview has been disabled to increase performance." _
                                  + vbNewLine _
                                  + "The preview image will be generated when you have stopped moving the Rumshot window."
                If Not _Loading Then
                    Dim mb As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, Msg, "Rumshot", String.Empty)
                    mb.Icon = Me.Icon
                    mb.ShowDialog()
                End If
            End If
        Else
            ' Only when leaving a masked theme for one without a mask is the user asked about
            ' turning real-time updating back on.
            If PreviousMask Then
                Dim Msg As String = "The theme you had previously selected used a mask and real-time updating was disabled." _
                                  + vbNewLine _
                                  + vbNewLine _
                                  + "Should Rumshot turn real-time updating back on?"
                Dim mb As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.YesNo, Msg, "Rumshot", String.Empty)
                mb.Icon = Me.Icon
                If mb.ShowDialog() = DialogResult.Yes Then
                    _CheckRealtime.Checked = True
                End If
            End If
        End If

        ' All three cached bitmaps belong to the old theme's sizes and positions, so none may be
        ' drawn again.
        If Not _FullPreview Is Nothing Then
            _FullPreview.Dispose()
            _FullPreview = Nothing
        End If

        If Not _PrePreview Is Nothing Then
            _PrePreview.Dispose()
            _PrePreview = Nothing
        End If

        If Not _PreviewSlice Is Nothing Then
            _PreviewSlice.Dispose()
            _PreviewSlice = Nothing
        End If

        _PanelPreview.Size = New Size(Settings.Theme.PreviewWidth, Settings.Theme.PreviewHeight)
        GenerateFullPreview()

        ' The file name is what LoadSettings looks up in the theme folder at the next start.
        Settings.App.CurrentTheme = Settings.Theme.Filename

        SaveSettings()

    End Sub

    ''' <summary>
    ''' Deep copy by serializing into a memory stream with BinaryFormatter under the Clone context
    ''' and reading it back; 5000 is only the stream's starting capacity, which grows as needed. A
    ''' type that is not serializable makes Serialize throw.
    ''' </summary>
    Public Function ObjectCopy(ByVal obj As Object) As Object

        Dim InitCopyStream As New MemoryStream(5000)
        Dim CopyStreamContext As New Runtime.Serialization.StreamingContext(Runtime.Serialization.StreamingContextStates.Clone)
        Dim CopyFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, CopyStreamContext)
        CopyFormatter.Serialize(InitCopyStream, obj)
        InitCopyStream.Seek(0, SeekOrigin.Begin)
        ObjectCopy = CopyFormatter.Deserialize(InitCopyStream)
        InitCopyStream.Close()

    End Function

    Private Sub _CheckRealtime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _CheckRealtime.CheckedChanged

        If _Loading Then
            Exit Sub
        End If

        ' Read by the move handlers, which rebuild on every Move when this is set and only after
        ' the move settles when it is not.
        Settings.App.UpdateRealtime = _CheckRealtime.Checked

        SaveSettings()

    End Sub

    Private Sub _CheckSaveDiff_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _CheckSaveDiff.CheckedChanged

        If _Loading Then
            Exit Sub
        End If

        ' Decides, on the next save, whether cmdSave_Click opens two dialogs or one.
        Settings.App.SaveSsDiff = _CheckSaveDiff.Checked

        SaveSettings()

    End Sub

    Private Sub _FtpPort_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _FtpPort.TextChanged
        ' An empty or non-numeric port is replaced with 21 at once. The write raises this handler
        ' again, and "21" is numeric, so it stops there.
        If Not IsNumeric(_FtpPort.Text) Then
            _FtpPort.Text = 21
        End If
    End Sub

    Private Sub _CheckFtp_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _CheckFtp.CheckedChanged
        ' Each change flips the FTP group's enabled state, and FtpSave follows the group, not the
        ' check box's own value.
        _GroupFtp.Enabled = Not _GroupFtp.Enabled
        Settings.App.FtpSave = _GroupFtp.Enabled
    End Sub

#End Region

#Region " FTP "

    Private Sub Ftp(ByVal PreviewFile As String, ByVal ScreenFile As String)

        If _FtpAddress.Text.Equals(String.Empty) Or _FtpUsername.Text.Equals(String.Empty) Or _FtpPassword.Text.Equals(String.Empty) Or _FtpPort.Text.Equals(String.Empty) Then
            Dim ErrMsgText As String = "Rumshot could not upload your screenshot. Please fill in all FTP information first."
            Dim ErrMsg As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, ErrMsgText, "Rumshot FTP Error", String.Empty)
            ErrMsg.Icon = Me.Icon
            ErrMsg.ShowDialog()
            Exit Sub
        End If

        Try

            Dim FtpInfo As New IO.FileInfo(PreviewFile)

            Dim FtpRequest As System.Net.FtpWebRequest = GetFtpRequest(Settings.App.FtpAddress & ":" & Settings.App.FtpPort & Settings.App.FtpTarget & "/" & FtpInfo.Name)
            FtpRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
            FtpRequest.UseBinary = True
            FtpRequest.Proxy = System.Net.WebRequest.GetSystemWebProxy
            FtpRequest.ContentLength = FtpInfo.Length

            ' GetRequestStream opens the data connection; FtpUploadFile takes the stream and
            ' disposes it through its Using block.
            If Not FtpUploadFile(PreviewFile, FtpRequest.GetRequestStream()) Then
                Exit Sub
            End If
            FtpInfo = Nothing
            FtpRequest = Nothing

            FtpInfo = New FileInfo(ScreenFile)
            FtpRequest = GetFtpRequest(Settings.App.FtpAddress & ":" & Settings.App.FtpPort & Settings.App.FtpTarget & "/" & FtpInfo.Name)
            FtpRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
            FtpRequest.UseBinary = True
            FtpRequest.Proxy = System.Net.WebRequest.GetSystemWebProxy
            FtpRequest.ContentLength = FtpInfo.Length

            If Not FtpUploadFile(ScreenFile, FtpRequest.GetRequestStream()) Then
                Exit Sub
            End If

            FtpInfo = Nothing
            FtpRequest = Nothing

            Dim ErrMsgText As String = "FTP Upload Complete!"
            Dim ErrMsg As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, ErrMsgText, "Rumshot FTP", String.Empty)
            ErrMsg.Icon = Me.Icon
            ErrMsg.ShowDialog()


        Catch e As System.Net.WebException
            Dim ErrMsgText As String = "An error occurred while attempting to upload your screenshot." _
                                        + vbNewLine _
                                        + vbNewLine _
                                        + "Please check to make sure your FTP details are correct."
            Dim ErrMsg As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, ErrMsgText, "Rumshot FTP Error", e.ToString)
            ErrMsg.Icon = Me.Icon
            ErrMsg.ShowDialog()
        Catch e As Exception
            Dim ErrMsgText As String = "An error occurred while attempting to upload your screenshot."
            Dim ErrMsg As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, ErrMsgText, "Rumshot FTP Error", e.ToString)
            ErrMsg.Icon = Me.Icon
            ErrMsg.ShowDialog()
        Finally

        End Try

        ' Cleared again after every upload attempt, so a cancel never carries over to the next
        ' upload.
        _CancelFtp = False

    End Sub

    ''' <summary>
    ''' Copies the file to the FTP stream in 2048-byte chunks and shows the sent share in a progress
    ''' window. Closing that window raises FtpCancel, which is checked after each chunk and makes
    ''' the method return False. The loop ends when a read returns fewer than 2048 bytes; for
    ''' example, 5000 bytes go as 2048, 2048 and 904. Exceptions are passed on to Ftp.
    ''' </summary>
    Private Function FtpUploadFile(ByVal DataFile As String, ByVal FtpStream As IO.Stream) As Boolean

        Dim buffer() As Byte = New Byte(2047) {}
        Dim readcdata As Integer
        Dim FileInfo As New FileInfo(DataFile)
        Dim FileSize As Long

        Dim FtpStatus As New frmProgress
        FtpStatus.Icon = Icon

        With FtpStatus
            .Location = New Point(Me.Location.X + ((Me.Width - FtpStatus.Width) / 2), Me.Location.Y + ((Me.Height - FtpStatus.Height) / 2))
        End With

        FtpStatus.Message = "Uploading " + FileInfo.Name + "..."
        FtpStatus.Text = "Rumshot FTP (Close to Cancel)"
        FtpStatus.TopMost = True
        ' Closing the progress window, whether by the user or by the code below, raises FormClosed
        ' and sets _CancelFtp.
        AddHandler FtpStatus.FormClosed, AddressOf FtpCancel
        FtpStatus.Show()

        Try

            Using FtpFileStream As New FileStream(DataFile, FileMode.Open, FileAccess.Read)

                Try

                    Using Stream As IO.Stream = FtpStream

                        Do

                            ' Percentage sent so far, computed before each read from the running
                            ' byte count and the file length.
                            FtpStatus.ProgressPercent = (FileSize / FileInfo.Length) * 100
                            readcdata = FtpFileStream.Read(buffer, 0, 2048)
                            Stream.Write(buffer, 0, readcdata)
                            FileSize += readcdata
                            ' DoEvents lets the progress window repaint and lets the user close it
                            ' to cancel during the upload.
                            Application.DoEvents()
                            If _CancelFtp Then
                                Return False
                            End If
                        Loop Until readcdata < 2048

                        Stream.Close()

                    End Using

                Finally
                    FtpFileStream.Close()
                End Try

            End Using

            Return True

        Catch e As Exception
            ' The window is closed before the exception is passed on to Ftp's handlers.
            FtpStatus.Close()
            Throw e
        Finally
            ' This Close raises FormClosed, which sets _CancelFtp, so the reset on the next line
            ' has to come after it.
            FtpStatus.Close()
            _CancelFtp = False
        End Try

    End Function

    ''' <summary>
    ''' Attached to the upload progress window's FormClosed event.
    ''' </summary>
    Private Sub FtpCancel(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        _CancelFtp = True
    End Sub

    Private Function GetFtpRequest(ByVal URI As String) As System.Net.FtpWebRequest
        GetFtpRequest = System.Net.WebRequest.Create("ftp://" & URI)
        GetFtpRequest.Credentials = New System.Net.NetworkCredential(Settings.App.FtpUsername, Settings.App.FtpPassword)
        GetFtpRequest.KeepAlive = False
    End Function

    ''' <summary>
    ''' Set by FtpCancel when the progress window closes, polled by the upload loop, and cleared in
    ''' FtpUploadFile's Finally and at the end of Ftp.
    ''' </summary>
    Private _CancelFtp As Boolean

#End Region

End Class
