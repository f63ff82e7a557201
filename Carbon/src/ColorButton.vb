''' <summary>
''' A system-styled button with a small square ColorPanel swatch on its left and its text aligned
''' right. Setting DialogColor stores the colour and paints the swatch with it.
''' </summary>
Public Class ColorButton
    Inherits System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me._ColorPanel = New ColorPanel
        ' The swatch side comes from the button's height at construction, leaving 4 pixels above
        ' and below.
        Me._ColorPanel.Height = Me.Height - 8
        Me._ColorPanel.Width = Me._ColorPanel.Height
        Me._ColorPanel.Location = New System.Drawing.Point(5, 4)
        Me.Controls.Add(Me._ColorPanel)

    End Sub

    Private _DialogColor As System.Drawing.Color = System.Drawing.Color.Black
    Public Property DialogColor() As System.Drawing.Color
        Get
            Return Me._DialogColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._DialogColor = Value
            Me._ColorPanel.BackColor = Value
        End Set
    End Property

    Private _ColorPanel As ColorPanel

End Class
