''' <summary>
''' Fixed 103x7 strip with a two-colour gradient set through Reset.
''' </summary>
Public Class GradientTrackBar
  Inherits PictureBox

  Private _GradBrush As Drawing2D.LinearGradientBrush
  Private _BorderPen As Pen
  Private _StartColor As Color
  Private _EndColor As Color

#Region " Constructor "

  Public Sub New()
    MyBase.New()
    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
    Me.SetStyle(ControlStyles.UserPaint, True)

    InitializeComponent()

    Me.Width = 103
    Me.Height = 7

    'Add any initialization after the InitializeComponent() call
    _BorderPen = New Pen(Color.Black)
    ' The brush rectangle equals the fill rectangle, so the colours land exactly on the first
    ' and last filled pixels.
    Dim rect As New Rectangle(2, 2, 99, 4)
    ' Both colours are still Color.Empty here, so the strip shows no gradient until Reset is
    ' called.
    _GradBrush = New Drawing2D.LinearGradientBrush( _
   rect, _StartColor, _EndColor, 0, False)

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
      e.Graphics.DrawRectangle(_BorderPen, rect)
    End With
  End Sub

  Public Sub Reset(ByVal StartColor As Color, ByVal EndColor As Color)
    Me._StartColor = StartColor
    Me._EndColor = EndColor
    Dim rect As New Rectangle(2, 2, 99, 4)
    ' The old brush is released before the new one replaces it. Invalidate then repaints with
    ' the new colours.
    _GradBrush.Dispose()
    _GradBrush = New Drawing2D.LinearGradientBrush( _
rect, _StartColor, _EndColor, 0, False)
    Me.Invalidate()
  End Sub
#End Region

End Class
