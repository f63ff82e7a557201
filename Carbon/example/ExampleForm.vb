''' <summary>
''' Carbon's example: its colour and font buttons and its message boxes, used as a caller uses
''' them.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Each button is 25 pixels high and sits 31 pixels below the one before it, which leaves a 6
    ''' pixel gap. DialogColor holds the colour that ColorChoice_Click passes to the dialog.
    ''' </summary>
    Friend WithEvents ColorChoice As New Carbon.ColorButton With {.Text = "Colour ", .DialogColor = Color.SteelBlue, .Bounds = New Rectangle(12, 12, 180, 25)}
    Friend WithEvents FontChoice As New Carbon.FontButton With {.Text = "Font", .Bounds = New Rectangle(12, 43, 180, 25)}
    Friend WithEvents Details As New Button With {.Text = "Message with details", .Bounds = New Rectangle(12, 74, 180, 25)}
    Friend WithEvents EngineError As New Button With {.Text = "Engine error", .Bounds = New Rectangle(12, 105, 180, 25)}
    Friend WithEvents UpdateNotice As New Button With {.Text = "Update notice", .Bounds = New Rectangle(12, 136, 180, 25)}

    <STAThread()>
    Public Shared Sub Main()
        ' This must run before any control is created. The form is therefore built afterwards, as
        ' the argument to Run.
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "Carbon example"
        ' The size fits the buttons with a 12 pixel margin. The width is 12 + 180 + 12 = 204, and
        ' the last button ends at 136 + 25 = 161, which plus 12 gives a height of 173.
        ClientSize = New Size(204, 173)
        Controls.AddRange({ColorChoice, FontChoice, Details, EngineError, UpdateNotice})
    End Sub

    Private Sub ColorChoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ColorChoice.Click
        ' The dialog applies Color only during its Load, so Color has to be set before ShowDialog.
        ' On Cancel, DialogColor keeps its old value.
        Dim Dialog As New Carbon.CarbonColorDialog With {.Color = ColorChoice.DialogColor}
        If Dialog.ShowDialog() = DialogResult.OK Then
            ColorChoice.DialogColor = Dialog.Color
        End If
    End Sub

    Private Sub FontChoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FontChoice.Click
        ' The dialog starts from the button's Font, and DialogFont is written only when the dialog
        ' returns OK.
        Dim Dialog As New FontDialog With {.Font = FontChoice.Font}
        If Dialog.ShowDialog() = DialogResult.OK Then
            FontChoice.DialogFont = Dialog.Font
        End If
    End Sub

    Private Sub Details_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Details.Click
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.OkCancel, "The settings could not be saved.", "Carbon example", "Access to the path is denied.")
        Box.ShowDialog()
    End Sub

    Private Sub EngineError_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EngineError.Click
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, String.Empty, String.Empty, String.Empty)
        Box.EngineError("Clock", "Python")
        Box.ShowDialog()
    End Sub

    Private Sub UpdateNotice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateNotice.Click
        Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, String.Empty, String.Empty, String.Empty)
        Box.UpdateNotice("2.0", "http://www.product-site.example/beta", True)
        Box.ShowDialog()
    End Sub

End Class
