Imports System.Runtime.InteropServices

''' <summary>
''' Form base whose custom look is drawn only while PaintCustom is true.
''' </summary>
Public Class DialogBase
  Inherits System.Windows.Forms.Form

#Region " Private Fields "

  Protected _HeaderBrush As Brush
  Private _PanelBrush As Brush
  Private _PanelPen As Pen
  ''' <summary>
  ''' Class styles are read only when the window handle is created, so ShowShadow must be set
  ''' before the form is first shown.
  ''' </summary>
  Private Const CS_DROPSHADOW As Long = &H20000
  Private _HeaderStartColor As Color
  Private _HeaderEndColor As Color
  Private _ShowShadow As Boolean
  Private _PaintCustom As Boolean
  Protected _MessageStyle As MessageStyle = MessageStyle.OkCancel

#End Region

#Region " Enumerations "

  Public Enum MessageResult
    Ok = 0
    Yes = 1
    No = 2
    Cancel = 3
  End Enum

  Public Enum MessageStyle
    Ok = 0
    OkCancel = 1
    YesNo = 2
    YesNoCancel = 3
  End Enum

#End Region

#Region " Constructor "

  Public Sub New()
    MyBase.New()

    ' Parsed through ColorTranslator.FromHtml; text it cannot parse throws here, in the
    ' constructor.
    Me.HeaderStartColor = "#FD8812"
    Me.HeaderEndColor = "#FABC28"

    Me.SetStyle(ControlStyles.DoubleBuffer, True)
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
    Me.SetStyle(ControlStyles.UserPaint, True)
  End Sub

#End Region

#Region " Baseclass Overrides "

  Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
    Get
      Dim p As CreateParams = MyBase.CreateParams
      If _ShowShadow Then
        p.ClassStyle = p.ClassStyle Or CS_DROPSHADOW
      End If
      Return p
    End Get
  End Property

  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    ' MyBase.OnPaint is never called, so Paint event handlers on this form are not raised. While
    ' PaintCustom is false only the default background shows.
    If Not Me._PaintCustom Then
      Exit Sub
    End If

    ''//draw the background
    PaintBackground(e.Graphics)

    ''//draw the small header text bar
    PaintHeader(e.Graphics)

    ''//draw a 'combobox panel' for the images and controls to sit on
    PaintPanel(e.Graphics, 10, 32, _
    Me.ClientSize.Width - 20, Me.ClientSize.Height - 22 - 20 - 25)
    'Painting header text in the header bar
    Dim sb As SolidBrush = New SolidBrush(Color.White)
    ' Drawn last so the title sits on top of the header strip. The text at (8,4) falls inside
    ' the 22-pixel header.
    Dim f As Font = New Font("Tahoma", 8, FontStyle.Bold)
    e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
    ' TextContrast accepts 0 to 12.
    e.Graphics.TextContrast = 0
    e.Graphics.DrawString(Me.Text, f, sb, 8, 4)
    sb.Dispose()
    sb = Nothing
    f.Dispose()
    f = Nothing

  End Sub

  ''' <summary>
  ''' PaintPanel uses these, so they must exist before any custom paint; they are only created on
  ''' Load.
  ''' </summary>
  Private Sub DialogBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles MyBase.Load
    Me._PanelBrush = _
    New SolidBrush(Color.White)

    Me._PanelPen = _
    New Pen(ColorTranslator.FromHtml("#999999"))

  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso Me._PanelBrush IsNot Nothing Then
      Me._PanelBrush.Dispose()
      Me._PanelPen.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

#Region " Painting Methods "

  ''' <summary>
  ''' The optional parameters are Objects. StartColor must be a Color and r a Rectangle, or the
  ''' CType calls below throw. Vertical blend: StartColor at the top, Control at 80%, ControlDark
  ''' at the bottom.
  ''' </summary>
  Protected Sub PaintBackground(ByRef g As Drawing.Graphics, _
  Optional ByVal StartColor As Object = Nothing, Optional ByVal r As Object = Nothing)

    If StartColor Is Nothing Then
      StartColor = SystemColors.ControlLight
    End If
    If r Is Nothing Then
      r = New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
    End If

    Dim cb As Drawing2D.ColorBlend
    Dim lgb As Drawing2D.LinearGradientBrush

    'create our LinearGradientBrush instance
    lgb = New Drawing2D.LinearGradientBrush( _
    CType(r, Rectangle), _
    SystemColors.ControlLight, _
    SystemColors.ControlDark, _
    90, _
    False)

    'create the ColorBlend
    Dim colors() As Color = _
    {CType(StartColor, Color), _
    SystemColors.Control, _
    SystemColors.ControlDark}

    Dim pos() As Single = {0.0, 0.8, 1.0}

    cb = New Drawing2D.ColorBlend
    cb.Colors = colors
    cb.Positions = pos

    'create the interpolation colors for the colorblend:
    lgb.InterpolationColors = cb

    'fill the object using the Graphics.FillRectangle method
    g.FillRectangle(lgb, r)

    'release our resources
    lgb.Dispose()
    lgb = Nothing
    cb = Nothing

  End Sub

  ''' <summary>
  ''' Horizontal 22-pixel strip. The start colour sits at both edges and the end colour near the
  ''' middle (0.502).
  ''' </summary>
  Protected Sub PaintHeader(ByRef g As Drawing.Graphics)

    Dim cb As Drawing2D.ColorBlend
    Dim lgb As Drawing2D.LinearGradientBrush

    'Get a LinearGradientBrush instance
    lgb = New Drawing2D.LinearGradientBrush( _
    New Rectangle(0, 0, Me.ClientSize.Width, 22), _
    Me._HeaderStartColor, _
    Me._HeaderEndColor, _
    0, _
    False)

    'create our ColorBlend
    Dim colors() As Color = {Me._HeaderStartColor, Me._HeaderEndColor, _
    Me._HeaderStartColor}
    Dim pos() As Single = {0.0, 0.502, 1.0}

    cb = New Drawing2D.ColorBlend
    cb.Colors = colors
    cb.Positions = pos

    'create the interpolation colors for the colorblend:
    lgb.InterpolationColors = cb

    'draw the background
    g.FillRectangle( _
    lgb, _
    New Rectangle(0, 0, Me.ClientSize.Width, 22))

    'release our resources
    lgb.Dispose()
    lgb = Nothing
    cb = Nothing

  End Sub

  ''' <summary>
  ''' Width and height are reduced by one so the pen's right and bottom edges stay inside the
  ''' requested area. For the default 292x266 client the panel is 271x198 at (10,32).
  ''' </summary>
  Protected Sub PaintPanel(ByRef g As Drawing.Graphics, _
  ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)

    Dim rect As RectangleF = New RectangleF(x, y, width - 1, height - 1)
    Dim p As Drawing2D.GraphicsPath = GetRoundedRect(rect, 6)

    ' These settings stay on the Graphics for the rest of this paint.
    g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
    g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
    g.CompositingMode = Drawing2D.CompositingMode.SourceOver
    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

    g.FillPath(Me._PanelBrush, p)
    g.DrawPath(Me._PanelPen, p)

    p.Dispose()
    p = Nothing

  End Sub

  ''' <summary>
  ''' A radius of 0 or less gives a plain rectangle. A radius of at least half the shorter side
  ''' gives a capsule. Otherwise four corner arcs are joined clockwise from the top left.
  ''' </summary>
  Protected Function GetRoundedRect(ByVal BaseRect As RectangleF, ByVal Radius As Single) As Drawing2D.GraphicsPath

    ' The arc box is the diameter square, e.g. 12x12 for radius 6.
    Dim offset As Single = Radius + Radius
    Dim gp As New Drawing2D.GraphicsPath
    Dim ArcRectangle As RectangleF = New RectangleF(BaseRect.Location, New SizeF(offset, offset))

    If Radius <= 0.0F Then
      'there is no radius, so return a standard rectangle
      gp.AddRectangle(BaseRect)
      gp.CloseFigure()
    ElseIf Radius >= (Math.Min(BaseRect.Width, BaseRect.Height)) / 2 Then
      'if you pass a crazy large radius then you are probably
      'just trying to create a capsule instead with this otherwise
      'ugly rectangle
      gp = GetCapsule(BaseRect)
    Else
      'create the rounded rectangle
      With gp
        'top left corner
        .AddArc(ArcRectangle, 180, 90)

        'top right corner
        ArcRectangle.X = BaseRect.Right - offset
        .AddArc(ArcRectangle, 270, 90)

        'bottom right corner
        ArcRectangle.Y = BaseRect.Bottom - offset
        .AddArc(ArcRectangle, 0, 90)

        'bottom left corner
        ArcRectangle.X = BaseRect.Left
        .AddArc(ArcRectangle, 90, 90)

        'join the beginning and end points.
        .CloseFigure()
      End With
    End If

    Return gp

  End Function

  ''' <summary>
  ''' The shorter side becomes the diameter, e.g. 100x20 gives 20x20 end arcs at x=0 and x=80. A
  ''' square gives a circle, and any exception falls back to an ellipse.
  ''' </summary>
  Protected Function GetCapsule(ByVal BaseRect As RectangleF) As Drawing2D.GraphicsPath

    Dim Diameter As Single
    Dim ArcRectangle As RectangleF
    Dim p As New Drawing2D.GraphicsPath

    With p
      Try
        If BaseRect.Width > BaseRect.Height Then
          'Return Horizontal Capsule
          Diameter = BaseRect.Height
          ArcRectangle = New RectangleF(BaseRect.Location, _
          New SizeF(Diameter, Diameter))
          .AddArc(ArcRectangle, 90, 180)
          ArcRectangle.X = BaseRect.Right - Diameter
          .AddArc(ArcRectangle, 270, 180)
        ElseIf BaseRect.Height > BaseRect.Width Then
          'Return Vertical Capsule
          Diameter = BaseRect.Width
          ArcRectangle = New RectangleF(BaseRect.Location, _
          New SizeF(Diameter, Diameter))
          .AddArc(ArcRectangle, 180, 180)
          ArcRectangle.Y = BaseRect.Bottom - Diameter
          .AddArc(ArcRectangle, 0, 180)
        Else
          'Return Circle
          .AddEllipse(BaseRect)
        End If
      Catch ex As Exception
        .AddEllipse(BaseRect)
      Finally
        .CloseFigure()
      End Try
    End With

    Return p

  End Function

#End Region

#Region " Properties "

  ''' <summary>
  ''' Setting the colour does not repaint; it shows on the next paint.
  ''' </summary>
  Public Property HeaderStartColor() As String
    Get
      Return ColorTranslator.ToHtml(Me._HeaderStartColor)
    End Get
    Set(ByVal Value As String)
      Me._HeaderStartColor = ColorTranslator.FromHtml(Value)
    End Set
  End Property

  Public Property HeaderEndColor() As String
    Get
      Return ColorTranslator.ToHtml(Me._HeaderEndColor)
    End Get
    Set(ByVal Value As String)
      Me._HeaderEndColor = ColorTranslator.FromHtml(Value)
    End Set
  End Property

  ''' <summary>
  ''' Read only in CreateParams, so it takes effect only when the handle is created.
  ''' </summary>
  Public WriteOnly Property ShowShadow() As Boolean
    Set(ByVal Value As Boolean)
      Me._ShowShadow = Value
    End Set
  End Property

  Public Property PaintCustom() As Boolean
    Get
      Return Me._PaintCustom
    End Get
    Set(ByVal Value As Boolean)
      Me._PaintCustom = Value
    End Set
  End Property

#End Region

End Class
