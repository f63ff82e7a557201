Imports System.ComponentModel

Public Class Label

  Inherits System.Windows.Forms.Label

  Public Sub New()
    MyBase.New()

    SetDefaultControlStyles()

    customInitialisation()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

  Private Sub SetDefaultControlStyles()
    SetStyle(ControlStyles.DoubleBuffer, True)
    SetStyle(ControlStyles.AllPaintingInWmPaint, False)
    SetStyle(ControlStyles.ResizeRedraw, True)
    SetStyle(ControlStyles.UserPaint, True)
    ' Must be on before BackColor is made transparent below; the BackColor setter accepts
    ' Transparent only with this style.
    SetStyle(ControlStyles.SupportsTransparentBackColor, True)
  End Sub


  Private Sub customInitialisation()
    SuspendLayout()

    MyBase.BackColor = Color.Transparent

    BorderStyle = Windows.Forms.BorderStyle.None

    ' False skips an immediate layout pass.
    ResumeLayout(False)
  End Sub

End Class
