Public Class CarbonTests

    <Fact>
    Public Sub AMessageBoxIsBuiltAndShown()
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.OkCancel, "Saved.", "Rumshot", String.Empty)
        Dim Result As DialogResult
        Dim Seen As List(Of String) = Answering(Sub() Result = Box.ShowDialog(), Sub(Dialog) Click(Dialog, "&OK"))
        Assert.Contains("Saved.", Seen.Single())
        Assert.Equal(DialogResult.OK, Result)
    End Sub

    <Fact>
    Public Sub TheColorDialogOpensOnItsColorAndOkReturnsIt()
        Dim Given As Color = Color.FromArgb(18, 52, 86)
        Dim Dialog As New Carbon.CarbonColorDialog With {.Color = Given}
        Dim Result As DialogResult
        Answering(Sub() Result = Dialog.ShowDialog(), Sub(Shown) Click(Shown, "&OK"))
        Assert.Equal(DialogResult.OK, Result)
        Assert.Equal(Given.ToArgb(), Dialog.Color.ToArgb())
    End Sub

    <Fact>
    Public Sub FileIconsComeFromTheFileAndFoldersGetOne()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim IconFile As String = IO.Path.Combine(Folder, "red.ico")
        Using Picture As New Bitmap(16, 16), g As Graphics = Graphics.FromImage(Picture), Written As New IO.FileStream(IconFile, IO.FileMode.Create)
            g.Clear(Color.Red)
            Icon.FromHandle(Picture.GetHicon()).Save(Written)
        End Using

        Dim Saved As String = IO.Path.Combine(Folder, "saved.ico")
        Dim FileIcon As Icon = Carbon.CarbonFileIcon.GetFileIcon(IconFile, True, Carbon.CarbonFileIcon.IconSize.SmallIcon, Saved)
        Assert.Equal(Color.Red.ToArgb(), FileIcon.ToBitmap().GetPixel(8, 8).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), New Icon(Saved).ToBitmap().GetPixel(8, 8).ToArgb())
        Assert.NotNull(Carbon.CarbonFileIcon.GetFolderIcon(Carbon.CarbonFileIcon.FolderIconType.Closed))
    End Sub

End Class
