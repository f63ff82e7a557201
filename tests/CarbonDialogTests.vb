Public Class CarbonDialogTests

    <Fact>
    Public Sub AMessageBoxIsBuiltAndShown()
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.OkCancel, "Saved.", "Rumshot", String.Empty)
        Dim Result As DialogResult
        Dim Seen As List(Of String) = Answering(Sub() Result = Box.ShowDialog(), Sub(Dialog) Click(Dialog, "&OK"))
        Assert.Contains("Saved.", Seen.Single())
        Assert.Equal(DialogResult.OK, Result)
    End Sub

End Class
