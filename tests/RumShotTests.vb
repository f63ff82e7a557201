Imports System.IO

Public Class RumShotTests

    <Fact>
    Public Sub StartWritesEveryDefaultAndListsTheBuiltInTheme()
        Dim Main As RumShot.frmMain = StartFresh()
        ' The built-in theme is listed first and selected on a fresh start.
        Assert.Equal("Default", Main._ListTheme.Items(0))
        Assert.Equal(0, Main._ListTheme.SelectedIndex)
        Assert.Equal("Default", RumShot.Settings.Theme.Name)
        Main.Close()

        Dim Xml As New Xml.XmlDocument
        ' The configuration file must hold every setting node after the first close, not only the
        ' ones the user changed.
        Xml.Load(ConfigFile)
        For Each Name As String In {"ssformat", "previewformat", "jpgquality", "filename", "theme", "targetdir", "bgcolor", "showbgcolor",
                                    "updaterealtime", "ssdiff", "ftpsave", "ftpuser", "ftppass", "ftpaddr", "ftpport", "ftptarget"}
            Assert.NotNull(Xml.SelectSingleNode("rumshot/" & Name))
        Next
        Assert.Equal("90", Xml.SelectSingleNode("rumshot/jpgquality").InnerText)
        Assert.Equal("default", Xml.SelectSingleNode("rumshot/theme").InnerText)
    End Sub

    <Fact>
    Public Sub SettingsAndTheEncryptedPasswordSurviveARestart()
        Dim Main As RumShot.frmMain = StartFresh()
        ' Closing the form writes the settings. The stored password must be non-empty without
        ' containing the plain text, and the next start must read it back.
        Main._FtpPassword.Text = "s3cret"
        Main._CheckShowSolid.Checked = True
        Main.Close()

        Dim Stored As String = New Carbon.XmlManager(ConfigFile, Carbon.XmlManager.XML_TYPE.FILE).Item("rumshot/ftppass")
        Assert.NotEqual("", Stored)
        Assert.DoesNotContain("s3cret", File.ReadAllText(ConfigFile))

        Main = Start()
        Assert.Equal("s3cret", Main._FtpPassword.Text)
        Assert.True(Main._CheckShowSolid.Checked)
        Main.Close()
    End Sub

    <Fact>
    Public Sub AThemeInTheFolderIsListedAndChoosingItResizesThePreviewAndIsSaved()
        StartFresh().Close()
        WriteTheme("wide.rstheme", "Wide", 300, 80)
        ' A package that is not a zip cannot be extracted, so it never becomes a theme and is not
        ' listed.
        File.WriteAllText(Path.Combine(ThemeFolder, "broken.rstheme"), "not a zip")
        Dim Main As RumShot.frmMain = Start()
        Assert.Equal({"Default", "Wide"}, Main._ListTheme.Items.Cast(Of String))

        Main._ListTheme.SelectedIndex = 1
        ' The 300 and 80 passed to WriteTheme come back as the preview panel's size.
        Assert.Equal(New Size(300, 80), Main._PanelPreview.Size)
        ' The configuration stores the package file name, not the theme's display name.
        Assert.Equal("wide.rstheme", New Carbon.XmlManager(ConfigFile, Carbon.XmlManager.XML_TYPE.FILE).Item("rumshot/theme"))
        Main.Close()

        Main = Start()
        Assert.Equal("Wide", Main._ListTheme.SelectedItem)
        Main.Close()

        ' A chosen package that can no longer be read gives the built-in theme.
        File.WriteAllText(Path.Combine(ThemeFolder, "wide.rstheme"), "not a zip")
        Main = Start()
        Assert.Equal("Default", Main._ListTheme.SelectedItem)
        Main.Close()
    End Sub

    <Fact>
    Public Sub MasksThatDoNotFitAreDroppedAndAFittingOneIsAppliedWithRealTimeOff()
        StartFresh().Close()
        ' A new Bitmap starts fully transparent. Only the right half (x 100 to 199) is painted
        ' white, so pixels 150 and 50 must differ in the preview.
        Dim Fitting As New Bitmap(200, 40)
        Using g As Graphics = Graphics.FromImage(Fitting)
            g.FillRectangle(Brushes.White, 100, 0, 100, 40)
        End Using
        ' "a" has a mask 10 pixels too wide; "b" has the right size but a 24-bit format with no
        ' alpha.
        WriteTheme("a.rstheme", "A wrong size", 200, 40, New Bitmap(210, 40))
        WriteTheme("b.rstheme", "B wrong format", 200, 40, New Bitmap(200, 40, Imaging.PixelFormat.Format24bppRgb))
        WriteTheme("c.rstheme", "C fitting", 200, 40, Fitting)
        Dim Main As RumShot.frmMain = Start()
        Main._ButtonTake.PerformClick()
        Pump(200)

        ' Selecting an index shows one box, which is answered Yes when offered and OK otherwise.
        ' Its text is returned. Index 0 is Default, and 1 to 3 are the themes written above.
        Dim Choose As Func(Of Integer, String) = Function(Index) Answering(Sub() Main._ListTheme.SelectedIndex = Index, Sub(Box) Click(Box, If(Find(Box, "&Yes") Is Nothing, "&OK", "&Yes"))).Single()
        Assert.Contains("the size of the mask image does not match", Choose(1))
        Assert.Null(RumShot.Settings.Theme.ShotMask)
        Assert.Contains("mask format is invalid", Choose(2))
        Assert.Null(RumShot.Settings.Theme.ShotMask)

        Assert.Contains("The real-time preview has been disabled", Choose(3))
        Assert.False(Main._CheckRealtime.Checked)
        Assert.NotEqual(0, PreviewPixel(Main, 150, 20).A)
        Assert.NotEqual(PreviewPixel(Main, 150, 20).ToArgb(), PreviewPixel(Main, 50, 20).ToArgb())

        ' Going back to a theme without a mask offers to turn real-time updating back on, and the
        ' Yes answer does so.
        Assert.Contains("Should Rumshot turn real-time updating back on?", Choose(0))
        Assert.True(Main._CheckRealtime.Checked)
        Main.Close()
    End Sub

    <Fact>
    Public Sub ATypedJpegQualityTakesItsBandsPresetOnlyWhenTheBandChangesAndSurvivesARestart()
        Dim Main As RumShot.frmMain = StartFresh()
        ' Quality 90 falls in band 2.
        Assert.Equal(2, Main._ComboJPGQuality.SelectedIndex)
        ' A digit is tenths of quality: "7" sets 70, which stays in band 2, so the band's preset
        ' is not applied.
        Main._TextJPGQuality.Text = "7"
        Assert.Equal(70, RumShot.Settings.App.JpgQuality)
        Assert.Equal(2, Main._ComboJPGQuality.SelectedIndex)

        ' "4" falls in band 1, so that band's preset of 50 replaces it and the text becomes "5".
        Main._TextJPGQuality.Text = "4"
        Assert.Equal(1, Main._ComboJPGQuality.SelectedIndex)
        Assert.Equal(50, RumShot.Settings.App.JpgQuality)
        Assert.Equal("5", Main._TextJPGQuality.Text)
        Main.Close()

        Main = Start()
        Assert.Equal(50, RumShot.Settings.App.JpgQuality)
        Assert.Equal(1, Main._ComboJPGQuality.SelectedIndex)
        Assert.Equal("5", Main._TextJPGQuality.Text)
        Main.Close()
    End Sub

    <Fact>
    Public Sub AboutOpensAtItsPictureSizeWithTheVersionAndAClickClosesIt()
        Dim Main As RumShot.frmMain = StartFresh()
        Dim Shown As Size
        Dim Text As String = Nothing
        Answering(Sub() Main._ButtonAbout.PerformClick(),
                  Sub(About)
                      Shown = About.Size
                      Text = All(About).OfType(Of TextBox).Single().Text
                      Raise(About, "OnClick", EventArgs.Empty)
                  End Sub)
        Assert.Equal(New Size(287, 152), Shown)
        Assert.Matches("^Rumshot v[0-9.]+ - ", Text)
        Main.Close()
    End Sub

End Class
