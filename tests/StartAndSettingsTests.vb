Imports System.IO

Public Class StartAndSettingsTests

    <Fact>
    Public Sub StartWritesEveryDefaultAndListsTheBuiltInTheme()
        Dim Main As RumShot.frmMain = StartFresh()
        Assert.Equal("Default", Main._ListTheme.Items(0))
        Assert.Equal(0, Main._ListTheme.SelectedIndex)
        Assert.Equal("Default", RumShot.Settings.Theme.Name)
        Main.Close()

        Dim Xml As New Xml.XmlDocument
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
        Dim Main As RumShot.frmMain = Start()
        Assert.Equal({"Default", "Wide"}, Main._ListTheme.Items.Cast(Of String))

        Main._ListTheme.SelectedIndex = 1
        Assert.Equal(New Size(300, 80), Main._PanelPreview.Size)
        Assert.Equal("wide.rstheme", New Carbon.XmlManager(ConfigFile, Carbon.XmlManager.XML_TYPE.FILE).Item("rumshot/theme"))
        Main.Close()
    End Sub

End Class
