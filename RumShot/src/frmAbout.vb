' Shows an about box whose background is a preview image, with version text on top that can't be
' typed into. The constructor loads the image before sizing the form to it, and the paint handler
' redraws that same bitmap on every paint. Clicking the form closes it.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Microsoft.Win32

Public Class frmAbout

    Private Const CS_DROPSHADOW = &H20000
    Private _BackgroundBitmap As Bitmap

    Public Sub New()
        ' These paint styles skip the separate background erase and buffer each paint, which
        ' limits flicker when the full-size image is redrawn.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        InitializeComponent()
        _BackgroundBitmap = ThemeToolbox.GetImageResource("rumshot_preview.jpg")
        ' The form's outer size matches the image, so the bitmap must load before this line runs.
        Me.Size = New Size(_BackgroundBitmap.Width, _BackgroundBitmap.Height)
        _AboutText.Text = "Rumshot v" & Application.ProductVersion & " - Create screenshots with stylish previews." & vbNewLine
        _AboutText.Text &= "Copyright © 2006 Chris Taylor, Bluefield Labs"
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Version 5.0 gets no shadow, 5.1 does, and any major version from 6 up does.
            Select Case Environment.OSVersion.Version.Major
                Case 5
                    If Environment.OSVersion.Version.Minor > 0 Then
                        ' Enable drop shadows for Win XP and up
                        cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
                    End If
                Case Is > 5
                    ' Enable drop shadows for Win XP and up
                    cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            End Select
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' The returned bitmap belongs to the caller to dispose.
    ''' </summary>
    Private Function CreateScreenshot(ByVal Control As Control) As Bitmap
        Dim Screenshot As New Bitmap(Control.Width, Control.Height)
        Dim Rect As New Rectangle(0, 0, Control.Width, Control.Height)
        Control.DrawToBitmap(Screenshot, Rect)
        Return Screenshot
    End Function

    Private Sub _AboutText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _AboutText.KeyPress
        ' Marking every key press as handled stops typed characters from reaching the text box.
        e.Handled = True
    End Sub

    Private Sub frmAbout_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawImage(_BackgroundBitmap, 0, 0, _BackgroundBitmap.Width, _BackgroundBitmap.Height)
    End Sub

    Private Sub frmAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        Me.Close()
    End Sub

End Class
