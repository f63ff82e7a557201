''' <summary>
''' Drives the Carbon library's message boxes, colour dialog, file-icon helpers and colour
''' converter, together with the example form, through xUnit facts. Dialog tests hand a step that
''' opens dialogs to Answering along with a handler that receives each dialog shown, and the handler
''' presses buttons by caption with Click, finds controls with Named, and calls protected handlers
''' such as OnKeyDown through Raise. The strings Answering returns are read as the text of the
''' message boxes that appeared. The test that installs its own xdg-open prepends a folder to PATH,
''' which lasts for the rest of the process.
''' </summary>
Public Class CarbonTests

    <Fact>
    Public Sub AMessageBoxIsBuiltAndShown()
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.OkCancel, "Saved.", "Rumshot", String.Empty)
        Dim Result As DialogResult
        ' Single() also checks that exactly one message box appeared.
        Dim Seen As List(Of String) = Answering(Sub() Result = Box.ShowDialog(), Sub(Dialog) Click(Dialog, "&OK"))
        Assert.Contains("Saved.", Seen.Single())
        Assert.Equal(DialogResult.OK, Result)
    End Sub

    <Fact>
    Public Sub TheColorDialogOpensOnItsColorAndOkReturnsIt()
        ' Colours are compared through ToArgb, because Color equality also compares names and
        ' known-colour state, not just the value.
        Dim Given As Color = Color.FromArgb(18, 52, 86)
        Dim Dialog As New Carbon.CarbonColorDialog With {.Color = Given}
        Dim Result As DialogResult
        Answering(Sub() Result = Dialog.ShowDialog(), Sub(Shown) Click(Shown, "&OK"))
        Assert.Equal(DialogResult.OK, Result)
        Assert.Equal(Given.ToArgb(), Dialog.Color.ToArgb())
    End Sub

    <Fact>
    Public Sub FileIconsComeFromTheFileAndFoldersGetOne()
        ' A fresh random folder keeps test runs from sharing files.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim IconFile As String = IO.Path.Combine(Folder, "red.ico")
        Using Picture As New Bitmap(16, 16), g As Graphics = Graphics.FromImage(Picture), Written As New IO.FileStream(IconFile, IO.FileMode.Create)
            g.Clear(Color.Red)
            ' GetHicon turns the all-red 16×16 bitmap into an icon handle, and Save writes it as a
            ' .ico file.
            Icon.FromHandle(Picture.GetHicon()).Save(Written)
        End Using

        Dim Saved As String = IO.Path.Combine(Folder, "saved.ico")
        ' The fourth argument is a path the icon is also written to; the test reads saved.ico back
        ' below. Pixel (8, 8) is the centre of the 16-pixel icon.
        Dim FileIcon As Icon = Carbon.CarbonFileIcon.GetFileIcon(IconFile, True, Carbon.CarbonFileIcon.IconSize.SmallIcon, Saved)
        Assert.Equal(Color.Red.ToArgb(), FileIcon.ToBitmap().GetPixel(8, 8).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), New Icon(Saved).ToBitmap().GetPixel(8, 8).ToArgb())
        Assert.NotNull(Carbon.CarbonFileIcon.GetFolderIcon(Carbon.CarbonFileIcon.FolderIconType.Closed))

        ' A missing file gets the stock icon, a document with no icons of its own its associated one.
        Assert.NotNull(Carbon.CarbonFileIcon.GetFileIcon(IO.Path.Combine(Folder, "gone.txt"), True))
        ' Asking for the large size gives a 32-pixel icon even though the file holds only a
        ' 16-pixel image.
        Assert.Equal(32, Carbon.CarbonFileIcon.GetFileIcon(IconFile, True, Carbon.CarbonFileIcon.IconSize.LargeIcon).Width)
        IO.File.WriteAllText(IO.Path.Combine(Folder, "notes.txt"), "notes")
        Assert.NotNull(Carbon.CarbonFileIcon.GetFileIcon(IO.Path.Combine(Folder, "notes.txt"), True))
    End Sub

    <Fact>
    Public Sub TheExamplesColorButtonTakesBackTheColorChosenInTheDialog()
        Dim Example As New CarbonExample.ExampleForm
        Example.Show()
        Answering(Sub() Example.ColorChoice.PerformClick(),
                  Sub(Dialog)
                      ' The HTML field is applied only on Enter, so the key is raised before OK.
                      ' "#336699" becomes 51, 102, 153.
                      Named(Dialog, "txtHTML").Text = "#336699"
                      Raise(Named(Dialog, "txtHTML"), "OnKeyDown", New KeyEventArgs(Keys.Enter))
                      Click(Dialog, "&OK")
                  End Sub)
        Assert.Equal(Color.FromArgb(&H33, &H66, &H99).ToArgb(), Example.ColorChoice.DialogColor.ToArgb())
        Example.Close()
    End Sub

    <Fact>
    Public Sub TheColorDialogTakesHtmlStripAndSliderInputAndRejectsBadHtml()
        Dim Dialog As New Carbon.CarbonColorDialog With {.Color = Color.White}
        Dialog.Show()
        Pump(100)
        Dim Html As Control = Named(Dialog, "txtHTML")

        ' "#zz" is not a colour, so an "Invalid Color" box appears and the field goes back to the
        ' current colour, white, as "#FFFFFF".
        Html.Text = "#zz"
        Dim Messages As List(Of String) = Answering(Sub() Raise(Html, "OnKeyDown", New KeyEventArgs(Keys.Enter)), Sub(Box) Box.Close())
        Assert.Equal("Invalid Color", Messages.Single())
        Assert.Equal("#FFFFFF", Html.Text)

        Dim Strip As Carbon.ColorBar = Named(Dialog, "cbColor")
        ' A left-button move at x 60, y 9 picks the strip image's pixel at that point as the
        ' colour, and the HTML field follows it.
        Raise(Strip, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 1, 60, 9, 0))
        Assert.Equal(CType(Strip.Image, Bitmap).GetPixel(60, 9).ToArgb(), Dialog.Color.ToArgb())
        Assert.Equal(Dialog.Color.ToArgb(), ColorTranslator.FromHtml(Html.Text).ToArgb())
        ' The base colour is the unshaded hue under the same point, and the strip's clear edge picks nothing.
        Assert.InRange(Named(Dialog, "pnlBaseColor").BackColor.GetHue() - Dialog.Color.GetHue(), -1.0F, 1.0F)
        ' At x 1 the colour stays the one picked at (60, 9).
        Raise(Strip, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 1, 1, 9, 0))
        Assert.Equal(CType(Strip.Image, Bitmap).GetPixel(60, 9).ToArgb(), Dialog.Color.ToArgb())

        Dim Hue As Carbon.CarbonSlider = Named(Dialog, "HTrack")
        ' The slider value is a fraction of the hue circle: 0.5 × 360 gives 180 degrees. The
        ' 175–185 range allows for rounding.
        Hue.Value = 0.5
        Assert.InRange(Dialog.Color.GetHue(), 175.0F, 185.0F)
        Assert.Equal("180", Named(Dialog, "HText").Text)
        Dialog.Close()

        Dim Result As DialogResult
        Answering(Sub() Result = New Carbon.CarbonColorDialog().ShowDialog(), Sub(Shown) Click(Shown, "&Cancel"))
        Assert.Equal(DialogResult.Cancel, Result)
    End Sub

    <Fact>
    Public Sub EachMessageStyleShowsItsButtonsAndReturnsTheOneClicked()
        ' Captions include the "&" mnemonic marker and are listed in sorted order, matching the
        ' OrderBy applied to the visible buttons below. Each caption is pressed on a fresh box.
        Dim Styles As New Dictionary(Of Carbon.DialogBase.MessageStyle, String()) From {
            {Carbon.DialogBase.MessageStyle.Ok, {"&OK"}},
            {Carbon.DialogBase.MessageStyle.OkCancel, {"&Cancel", "&OK"}},
            {Carbon.DialogBase.MessageStyle.YesNo, {"&No", "&Yes"}},
            {Carbon.DialogBase.MessageStyle.YesNoCancel, {"&Cancel", "&No", "&Yes"}}}
        Dim Results As New Dictionary(Of String, DialogResult) From {
            {"&OK", DialogResult.OK}, {"&Cancel", DialogResult.Cancel}, {"&Yes", DialogResult.Yes}, {"&No", DialogResult.No}}
        For Each Style As KeyValuePair(Of Carbon.DialogBase.MessageStyle, String()) In Styles
            For Each Caption As String In Style.Value
                Dim Box As New Carbon.MessageBox(Style.Key, "Go on?", "Rumshot", String.Empty)
                Dim Shown As String() = Nothing
                Dim Result As DialogResult
                Answering(Sub() Result = Box.ShowDialog(),
                          Sub(Dialog)
                              ' Only visible buttons count, so a style is judged by what the user
                              ' can press.
                              Shown = All(Dialog).OfType(Of Button).Where(Function(Button) Button.Visible).Select(Function(Button) Button.Text).OrderBy(Function(Text) Text).ToArray()
                              Click(Dialog, Caption)
                          End Sub)
                Assert.Equal(Style.Value, Shown)
                Assert.Equal(Results(Caption), Result)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies the dialog's text with Ctrl+C and returns what the clipboard then holds.
    ''' </summary>
    Private Shared Function CopyText(ByVal Box As Form) As String
        ' Or combines the C key with the Control modifier flag into one key value.
        Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.C Or Keys.Control))
        Return Clipboard.GetText()
    End Function

    <Fact>
    Public Sub TheExamplesDetailsOpenAndCloseAndCtrlCCopiesTitleMessageAndDetails()
        Dim Example As New CarbonExample.ExampleForm
        Example.Show()
        Dim Copied As String = Nothing
        Dim Heights As New List(Of Integer)
        Dim DetailsShown As New List(Of Boolean)
        Answering(Sub() Example.Details.PerformClick(),
                  Sub(Box)
                      Dim Details As TextBox = All(Box).OfType(Of TextBox).Single()
                      ' Heights are taken before More, between More and Less, and after Less.
                      ' Heights(1) is the expanded box, and the details box is visible only after
                      ' More.
                      For Each Caption As String In {"&More Information", "&Less Information"}
                          Heights.Add(Box.Height)
                          Click(Box, Caption)
                          DetailsShown.Add(Details.Visible)
                      Next
                      Heights.Add(Box.Height)
                      Copied = CopyText(Box)
                      ' Escape closes the box, which ends the Answering call.
                      Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                  End Sub)
        Assert.Equal({True, False}, DetailsShown)
        Assert.True(Heights(1) > Heights(0) AndAlso Heights(2) < Heights(1))
        ' The copied text is title, message and details, separated by blank lines.
        Assert.Equal("Carbon example" & vbCrLf & vbCrLf & "The settings could not be saved." & vbCrLf & vbCrLf & "Access to the path is denied.", Copied)
        Example.Close()
    End Sub

    <Fact>
    Public Sub EngineErrorAndUpdateNoticeCopyTheirLinkAndItsAddressAndTheLinkOpensIt()
        ' An xdg-open of the test's own, first on PATH, records the address that it is given.
        Dim Opener As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim Opened As String = IO.Path.Combine(Opener, "opened.txt")
        ' The script appends its first argument to opened.txt, one line per link opened; chmod
        ' makes it runnable.
        IO.File.WriteAllText(IO.Path.Combine(Opener, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & Opened & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(Opener, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Opener & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))

        Dim Example As New CarbonExample.ExampleForm
        Example.Show()
        Dim Copied As New List(Of String)
        For Each Shows As Button In {Example.EngineError, Example.UpdateNotice}
            Answering(Sub() Shows.PerformClick(),
                      Sub(Box)
                          If TypeOf Box Is Carbon.MessageBox Then
                              Copied.Add(CopyText(Box))
                              Dim Link As LinkLabel = Named(Box, "Link")
                              Raise(Link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Link.Links(0)))
                              Click(Box, "&OK")
                          Else
                              Box.Close() ' the error message of a link that opened nothing
                          End If
                      End Sub)
        Next
        Example.Close()
        ' Links open in another process, so the check waits up to 50 × 100 ms for both lines to
        ' appear.
        For Attempt As Integer = 1 To 50
            If IO.File.Exists(Opened) AndAlso IO.File.ReadAllLines(Opened).Length = 2 Then Exit For
            Pump(100)
        Next
        ' One address per box, in the order the buttons were pressed: engine error first, then
        ' update notice.
        Assert.Equal({"http://www.product-site.example/guide/ow.asp?PythonScript", "http://www.product-site.example/beta"}, If(IO.File.Exists(Opened), IO.File.ReadAllLines(Opened), {}))
        Assert.StartsWith("Widget ScriptEngine Error" & vbCrLf & vbCrLf & "Clock could not be loaded.", Copied(0))
        Assert.EndsWith("Python FAQ - READ THIS! (http://www.product-site.example/guide/ow.asp?PythonScript)", Copied(0))
        Assert.Contains("A new BETA version", Copied(1))
        Assert.EndsWith("Click here to download! (http://www.product-site.example/beta)", Copied(1))

        Dim Release As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, String.Empty, String.Empty, String.Empty)
        ' For version "2.0" the copied link is a downloads page rather than the address passed in.
        Release.UpdateNotice("2.0", "http://www.product-site.example/beta")
        Release.Show()
        Assert.EndsWith("(http://www.product-site.example/downloads.aspx)", CopyText(Release))
        Release.Close()
        Dim Unknown As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, String.Empty, String.Empty, String.Empty)
        ' A "Lua" engine error links to the user guide instead of the Python FAQ.
        Unknown.EngineError("Clock", "Lua")
        Unknown.Show()
        Assert.EndsWith("Kapsules User Guide (http://www.product-site.example/wiki)", CopyText(Unknown))
        Unknown.Close()
    End Sub

    <Fact>
    Public Sub ColorConverterGivesTheExamplesOfItsCommentsAndRoundTrips()
        ' Hue, saturation and value run from 0 to 255 here, so hue 85 is 85 / 255 × 360 = 120
        ' degrees, which is pure green.
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), Carbon.ColorConverter.HSVtoColor(85, 255, 255).ToArgb())
        ' (255, 0, 128) lies at about 330 degrees, and 330 / 360 × 255 ≈ 233.7 rounds to 234.
        Dim Pink As Carbon.ColorConverter.HSV = Carbon.ColorConverter.RGBtoHSV(New Carbon.ColorConverter.RGB(255, 0, 128))
        Assert.Equal("(234, 255, 255)", Pink.ToString())
        ' A grey has no saturation, so hue is reported as 0 and value equals the channel value,
        ' 128.
        Dim Grey As Carbon.ColorConverter.HSV = Carbon.ColorConverter.RGBtoHSV(New Carbon.ColorConverter.RGB(128, 128, 128))
        Assert.Equal("(0, 0, 128)", Grey.ToString())
        ' The round trip must give back the exact channel values.
        Dim Back As Carbon.ColorConverter.RGB = Carbon.ColorConverter.HSVtoRGB(Carbon.ColorConverter.RGBtoHSV(New Carbon.ColorConverter.RGB(18, 52, 86)))
        Assert.Equal("(18, 52, 86)", Back.ToString())
    End Sub

End Class
