''' <summary>
''' Fixed 103x7 strip showing the full hue spectrum. Paint uses hard-coded rectangles, so resizing
''' the control never stretches the drawing.
''' </summary>
Public Class ColorTrackBar
  Inherits PictureBox

  Private _GradBrush As Drawing2D.LinearGradientBrush
  Private _BorderPen As Pen
  Private _ColorBlend As Drawing2D.ColorBlend = New Drawing2D.ColorBlend

#Region " Constructor "

  Public Sub New()

    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
    Me.SetStyle(ControlStyles.UserPaint, True)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    Me.Width = 103
    Me.Height = 7

    'Add any initialization after the InitializeComponent() call
    Dim rect As New Rectangle(0, 0, 99, 4)
    ' The brush starts at x=0 but the fill starts at x=2. The brush tiles, and because the
    ' spectrum begins and ends with red the seam does not show.
    _GradBrush = New Drawing2D.LinearGradientBrush( _
    rect, Color.Blue, Color.Red, 0, False)

    Dim hColors() As Color = {Color.Red, Color.Yellow, _
    Color.FromArgb(0, 255, 0), Color.Cyan, Color.Blue, Color.Magenta, Color.Red}
    ' Seven positions for seven colours, ascending from 0.0 to 1.0 about one-sixth apart. GDI+
    ' rejects a blend whose counts differ.
    Dim hPositions() As Single = {0.0, 0.1667, 0.3372, 0.502, 0.6686, 0.8313, 1.0}

    _ColorBlend = New Drawing2D.ColorBlend
    _ColorBlend.Colors = hColors
    _ColorBlend.Positions = hPositions

    'create the interpolation colors for the colorblend:
    _GradBrush.InterpolationColors = _ColorBlend
    _BorderPen = New Pen(Color.Black)

  End Sub

#End Region

#Region " Paint Events "

  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    MyBase.OnPaint(e)

    Dim rect As Rectangle
    With e.Graphics
      rect = New Rectangle(0, 0, 103, 7)
      ControlPaint.DrawBorder3D(e.Graphics, rect)
      'this is the area of the gradient, except colorblend doesn't work with >100 % colors
      'so we need to have 4 pixels more (100+4=104)
      'and 2x up and 2x down.
      'So, the area of the gradient is 7-4 =3 :
      rect = New Rectangle(2, 2, 99, 4)

      e.Graphics.FillRectangle(_GradBrush, rect)

      rect = Nothing
      rect = New Rectangle(1, 1, 100, 5)
      ' Outline covers pixels 1..101 by 1..6, framing the filled area.
      e.Graphics.DrawRectangle(_BorderPen, rect)
    End With
  End Sub

#End Region

End Class
