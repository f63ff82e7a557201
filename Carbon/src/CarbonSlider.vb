''' <summary>
''' A horizontal slider drawn as a 9 by 8 pixel arrow whose left edge is held in _ArrowLeft. A
''' click, or a drag with the left button, centres the arrow on the pointer, clamps it inside the
''' control, repaints and raises ValueChanged. Value maps _ArrowLeft to a fraction of the travel
''' Width - 9, and X exposes the arrow's centre column. Both setters move the arrow, repaint and
''' raise ValueChanged.
''' </summary>
Public Class CarbonSlider
    Inherits System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Left edge of the arrow in client pixels. OnPaint offsets every line by it, and the mouse
    ''' handlers keep it between 0 and Width - 9.
    ''' </summary>
    Private _ArrowLeft As Integer

    Public Sub New()

        MyBase.New()

        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        ' The pens take their system colours once, at construction. OnPaint uses the darkest one
        ' for the lower-right shadow edges and the other two for the highlights.
        Me._LightPen = New System.Drawing.Pen(System.Drawing.SystemColors.ControlDark)
        Me._DarkPen = New System.Drawing.Pen(System.Drawing.SystemColors.ControlDarkDark)
        Me._HiLitePen = New System.Drawing.Pen(System.Drawing.SystemColors.InactiveCaption)

        InitializeComponent()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        With e.Graphics

            .InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            .CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
            .CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
            .SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            .TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            .TextContrast = 0

            'shadows 
            .DrawLine(Me._DarkPen, 4 + Me._ArrowLeft, 0, 8 + Me._ArrowLeft, 4)
            .DrawLine(Me._DarkPen, 8 + Me._ArrowLeft, 4, 8 + Me._ArrowLeft, 6)
            .DrawLine(Me._DarkPen, 0 + Me._ArrowLeft, 7, 8 + Me._ArrowLeft, 7)

            'hilites 
            .DrawLine(Me._LightPen, 3 + Me._ArrowLeft, 1, 0 + Me._ArrowLeft, 4)
            .DrawLine(Me._LightPen, 0 + Me._ArrowLeft, 4, 0 + Me._ArrowLeft, 6)
            .DrawLine(Me._HiLitePen, 4 + Me._ArrowLeft, 1, 7 + Me._ArrowLeft, 4)
            .DrawLine(Me._HiLitePen, 1 + Me._ArrowLeft, 6, 7 + Me._ArrowLeft, 6)

        End With

    End Sub

    Private Sub SliderArrow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then

            If e.X < 0 Or e.Y > (Me.Width + 1) Then
                Exit Sub
            End If

            ' Subtracting 4 centres the 9-pixel-wide arrow on the pointer, so a press at X = 54
            ' puts the left edge at 50.
            _ArrowLeft = e.X
            _ArrowLeft -= 4

            If e.X < 4 Then
                _ArrowLeft = 0
            End If

            ' Clamping at Width - 9 keeps the arrow's rightmost column, drawn at _ArrowLeft + 8,
            ' on the last client column, Width - 1.
            If _ArrowLeft > Me.Width - 9 Then
                _ArrowLeft = Me.Width - 9
            End If

            Me.Invalidate()
            RaiseEvent ValueChanged(Value)

        End If

    End Sub

    Private Sub SliderArrow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

        Dim P As Point = PointToClient(MousePosition)

        If P.X < 0 Or P.Y > (Me.Width + 1) Then
            Exit Sub
        End If

        _ArrowLeft = P.X
        _ArrowLeft -= 4

        If P.X < 4 Then
            _ArrowLeft = 0
        End If

        If _ArrowLeft > Me.Width - 9 Then
            _ArrowLeft = Me.Width - 9
        End If

        Me.Invalidate()
        RaiseEvent ValueChanged(Value)

    End Sub

    Private _Value As Single
    Public Shadows Event ValueChanged(ByVal Value As Single)
    Private _LightPen As System.Drawing.Pen
    Private _DarkPen As System.Drawing.Pen
    Private _HiLitePen As System.Drawing.Pen

    Public Shadows Property Value() As Single
        Get
            Dim X As Integer = Me._ArrowLeft
            Dim Max As Integer = Me.Width - 5 - 4

            If X < 0 Then
                Return 0
            End If

            ' The travel is Width - 9, the largest left edge the handlers allow, so the result
            ' runs from 0 to 1. With Width 109 and the arrow at 50, it is 50 / 100 = 0.5.
            _Value = X / Max
            Return _Value
        End Get
        Set(ByVal value As Single)

            If value = 0 Then
                _ArrowLeft = 0
            Else
                Dim Max As Integer = Me.Width - 5 - 4
                ' The Single product is converted to an Integer pixel position, so 0.25 on a
                ' 109-wide control gives 25.
                _ArrowLeft = value * Max
            End If

            Me.Invalidate()
            RaiseEvent ValueChanged(value)

        End Set
    End Property

    Public Property X() As Integer
        Get
            ' The 4 added here matches the 4 the mouse handlers subtract, so X is the arrow's
            ' centre column.
            Return _ArrowLeft + 4
        End Get
        Set(ByVal value As Integer)
            _ArrowLeft = value - 4
            Me.Invalidate()
            RaiseEvent ValueChanged(value)
        End Set
    End Property


End Class
