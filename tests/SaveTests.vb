Imports System.IO
Imports System.Net

Public Class SaveTests

    Private Shared Function TempFolder() As String
        ' Each call makes a new, empty random folder.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' Starts RumShot with a screenshot taken, ready to save.
    ''' </summary>
    Private Shared Function StartWithShot() As RumShot.frmMain
        Dim Main As RumShot.frmMain = StartFresh()
        Main._ButtonTake.PerformClick()
        Pump(200)
        Return Main
    End Function

    ''' <summary>
    ''' A real FTP server (pyftpdlib) on 127.0.0.1 at a free port, user "rum", password "shot",
    ''' serving Folder; it is stopped when the returned process is disposed.
    ''' </summary>
    Private Shared Function StartFtpServer(ByVal Folder As String, ByRef Port As Integer) As Process
        ' Port 0 makes the system pick a free port, which is read back and released for the server
        ' to bind.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        ' pyftpdlib flags: -i is the address, -p the port, -w grants write access, -u and -P set
        ' the login, and -d is the served folder.
        Dim Server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -u rum -P shot -d " & Folder) With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Tries to connect every 100 ms for up to about 10 seconds; a successful connection means
        ' the server is listening.
        For Attempt As Integer = 1 To 100
            Try
                Using Client As New Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Return Server
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("The FTP server did not start.")
    End Function

    ''' <summary>
    ''' Saves a shot as shot.png with the FTP upload on and the fields set, against a server
    ''' serving ServerFolder, and returns the messages shown.
    ''' </summary>
    Private Shared Function SaveWithFtp(ByVal ServerFolder As String, ByVal Address As String, ByVal Password As String, ByRef Details As String) As List(Of String)
        Dim Port As Integer
        Using Server As Process = StartFtpServer(ServerFolder, Port)
            Dim Main As RumShot.frmMain = StartWithShot()
            Main._CheckFtp.Checked = True
            Main._FtpUsername.Text = "rum"
            Main._FtpPassword.Text = Password
            Main._FtpAddress.Text = Address
            Main._FtpPort.Text = Port
            Main._FtpTargetDir.Text = "/up"
            Dim Shown As String = Nothing
            Dim Saving As Action(Of Form) = SavingAs(Path.Combine(TempFolder(), "shot.png"))
            Dim Messages As List(Of String) = Answering(Sub() Main._ButtonSave.PerformClick(),
                                                        Sub(Dialog)
                                                            ' The details text of a message box is captured,
                                                            ' while every dialog, including the file dialog, is
                                                            ' passed on to Saving.
                                                            If TypeOf Dialog Is Carbon.MessageBox Then Shown = All(Dialog).OfType(Of TextBox).Single().Text
                                                            Saving(Dialog)
                                                        End Sub)
            Details = Shown
            Assert.False(Main.IsDisposed)
            Main.Close()
            ' Kill stops the server explicitly before the Using block disposes the process object.
            Server.Kill()
            Return Messages
        End Using
    End Function

    <Fact>
    Public Sub FtpUploadSendsThePreviewAndTheShotToTheTargetFolder()
        Dim ServerFolder As String = TempFolder()
        Directory.CreateDirectory(Path.Combine(ServerFolder, "up"))
        Dim Messages As List(Of String) = SaveWithFtp(ServerFolder, "127.0.0.1", "shot", Nothing)

        Assert.Contains("FTP Upload Complete!", Messages.Last())
        For Each Name As String In {"shot.png", "shot_preview.png"}
            ' The uploaded files must match, byte for byte, the files just saved into the
            ' remembered target folder.
            Assert.Equal(File.ReadAllBytes(Path.Combine(RumShot.Settings.App.TargetDir, Name)), File.ReadAllBytes(Path.Combine(ServerFolder, "up", Name)))
        Next
    End Sub

    <Fact>
    Public Sub FtpWithAnEmptyFieldAsksForAllTheInformationAndSendsNothing()
        Dim ServerFolder As String = TempFolder()
        ' An empty address stops the upload before any connection, so the served folder stays
        ' empty.
        Dim Messages As List(Of String) = SaveWithFtp(ServerFolder, "", "shot", Nothing)

        Assert.Contains("Please fill in all FTP information first.", Messages.Last())
        Assert.Empty(Directory.GetFileSystemEntries(ServerFolder))
    End Sub

    <Fact>
    Public Sub FtpWithAWrongPasswordShowsTheErrorWithDetails()
        Dim ServerFolder As String = TempFolder()
        Directory.CreateDirectory(Path.Combine(ServerFolder, "up"))
        Dim Details As String = Nothing
        Dim Messages As List(Of String) = SaveWithFtp(ServerFolder, "127.0.0.1", "wrong", Details)

        Assert.Contains("An error occurred while attempting to upload your screenshot.", Messages.Last())
        ' The details text names the exception type raised by the failed login.
        Assert.Contains("WebException", Details)
        Assert.Empty(Directory.GetFiles(Path.Combine(ServerFolder, "up")))
    End Sub

    <Fact>
    Public Sub SaveWritesTheShotAndPreviewInEachFormatAndRemembersFolderAndFormat()
        Dim Main As RumShot.frmMain = StartWithShot()
        Dim Folder As String = TempFolder()
        Dim Formats As New Dictionary(Of String, Imaging.ImageFormat) From {
            {"png", Imaging.ImageFormat.Png}, {"jpg", Imaging.ImageFormat.Jpeg}, {"gif", Imaging.ImageFormat.Gif}, {"bmp", Imaging.ImageFormat.Bmp}}
        For Each Format As KeyValuePair(Of String, Imaging.ImageFormat) In Formats
            Dim Messages As List(Of String) = Answering(Sub() Main._ButtonSave.PerformClick(), SavingAs(Path.Combine(Folder, "shot." & Format.Key)))
            Assert.Contains("have been saved", Messages.Last())
            ' RawFormat reports the format the file was actually encoded in, not just its
            ' extension.
            Using Shot As Image = Image.FromFile(Path.Combine(Folder, "shot." & Format.Key)), Preview As Image = Image.FromFile(Path.Combine(Folder, "shot_preview." & Format.Key))
                Assert.Equal(Format.Value, Shot.RawFormat)
                Assert.Equal(Format.Value, Preview.RawFormat)
                Assert.Equal(RumShot._Screen.Rect.Size, Shot.Size)
                ' The preview is always written at 472 × 48, whatever the screen size.
                Assert.Equal(New Size(472, 48), Preview.Size)
            End Using
        Next

        ' A lower quality must give a smaller JPEG than the earlier one saved at the default.
        Main._TextJPGQuality.Text = "3"
        Answering(Sub() Main._ButtonSave.PerformClick(), SavingAs(Path.Combine(Folder, "low.jpg")))
        Assert.True(New FileInfo(Path.Combine(Folder, "low.jpg")).Length < New FileInfo(Path.Combine(Folder, "shot.jpg")).Length)
        Main.Close()

        ' The last save sets the remembered folder and the format for both shot and preview.
        Dim Remembered As New Carbon.XmlManager(ConfigFile, Carbon.XmlManager.XML_TYPE.FILE)
        Assert.Equal(Folder, Remembered.Item("rumshot/targetdir"))
        Assert.Equal("jpg", Remembered.Item("rumshot/ssformat"))
        Assert.Equal("jpg", Remembered.Item("rumshot/previewformat"))
    End Sub

End Class
