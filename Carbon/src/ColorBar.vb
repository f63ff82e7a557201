''' <summary>
''' A colour picker strip. The constructor builds a 199 by 16 hue bitmap, _Base, and paints it,
''' shifted by 2 pixels and shaded from white at the top to dark at the bottom, into the control's
''' Image. It also keeps that shade alone, over white, in _Alpha. A click, or a drag with the left
''' button, inside the fixed 203 by 20 frame reads the shaded pixel, the unshaded _Base pixel and
''' the _Alpha pixel under the pointer, then raises ColorSelected with those three. Inside the frame
''' a dropper cursor replaces the default one.
''' </summary>
Public Class ColorBar
    Inherits System.Windows.Forms.PictureBox

    Public Event ColorSelected(ByVal ActualColor As System.Drawing.Color, ByVal BaseColor As System.Drawing.Color, ByVal BrightColor As System.Drawing.Color)

    Private _Base As System.Drawing.Bitmap
    Private _Alpha As System.Drawing.Bitmap
    Private _DropperCursor As System.Windows.Forms.Cursor
    Private _Dropper As Boolean
    Private _BorderPen As System.Drawing.Pen

    Private Declare Function SetCursor Lib "user32.dll" (ByVal hCursor As Integer) As Integer

    Public Sub New()
        MyBase.New()

        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        Me._BorderPen = New System.Drawing.Pen(Drawing.Color.Black)
        InitializeComponent()

        If Not Me.Image Is Nothing Then Me.Image.Dispose()

        ' _Base is kept unshaded so the hue alone can be read back, at coordinates 2 less than
        ' those of Image.
        Me._Base = ColorBar.DrawMultiGradientBitmap()

        Dim Whites As System.Drawing.SolidBrush
        ' The shade goes from opaque white at the top, through fully clear just past the middle,
        ' to translucent black at the bottom; the 90 degree angle makes the brush run downward.
        Dim Colors() As System.Drawing.Color = {Drawing.Color.White, Drawing.Color.Transparent, System.Drawing.Color.FromArgb(200, 0, 0, 0)}
        Dim Position() As Single = {0.0F, 0.502F, 1.0F}

        Dim g As System.Drawing.Graphics
        Dim R As System.Drawing.Rectangle = New System.Drawing.Rectangle(2, 2, _Base.Width, _Base.Height)
        Dim cb As New System.Drawing.Drawing2D.ColorBlend
        Dim ShadeBrush As New System.Drawing.Drawing2D.LinearGradientBrush(R, _
                                  System.Drawing.Color.White, _
                                  System.Drawing.Color.Black, _
                                  90.0F, False)

        cb.Colors = Colors
        cb.Positions = Position
        ShadeBrush.InterpolationColors = cb

        ' This bitmap is the same size as _Base but drawn at offset 2,2, so its top two rows and
        ' left two columns stay transparent, and the last two of _Base are cut off.
        Dim bmpOut As New System.Drawing.Bitmap(_Base.Width, _Base.Height, _
                                                Imaging.PixelFormat.Format32bppArgb)

        g = System.Drawing.Graphics.FromImage(bmpOut)
        g.DrawImage(Me._Base, 2, 2, _Base.Width, _Base.Height)
        R = New Rectangle(2, 2, Me._Base.Width, Me._Base.Height)
        g.FillRectangle(ShadeBrush, R)
        g.Dispose()
        g = Nothing
        Me.Image = bmpOut

        R = New Rectangle(2, 2, Me._Base.Width, Me._Base.Height)
        Whites = New SolidBrush(Drawing.Color.White)
        ' It is filled white first, so each pixel holds only the colour the shade gives over white
        ' at that row.
        Me._Alpha = New Bitmap(_Base.Width, _Base.Height, Imaging.PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(Me._Alpha)
        g.FillRectangle(Whites, R)
        g.FillRectangle(ShadeBrush, R)
        Whites.Dispose()
        Whites = Nothing
        ShadeBrush.Dispose()
        ShadeBrush = Nothing
        g.Dispose()
        g = Nothing

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        With e.Graphics

            ' The frame sizes are fixed rather than taken from the control's size; the mouse
            ' handlers test the same 203 by 20 bounds.
            System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, New System.Drawing.Rectangle(0, 0, 203, 20))
            .DrawRectangle(_BorderPen, 1, 1, 200, 17)

        End With
    End Sub

    Private Shared Function DrawMultiGradientBitmap() As Bitmap

        Dim intCounter As Integer

        Dim v As Integer = 255

        ' The bitmap has only 16 rows, so of the 199 one-pixel rows the loop fills, those from row
        ' 16 on fall outside it and draw nothing.
        Dim objBitmap As New Bitmap(199, 16)

        Using objGraphics As Graphics = Graphics.FromImage(objBitmap)
            Do While intCounter < 199
                Dim objRect As Rectangle = New Rectangle(0, intCounter, 199, 1)
                Using objBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(objRect, Drawing.Color.Blue, Drawing.Color.Red, 0, False)
                    ' The stops run red, yellow, green, cyan, blue, magenta, red. Channels not at
                    ' 255 take the row number, so row 0 has pure hues and each lower row is paler,
                    ' up to 15 on row 15.
                    Dim clrColors() As System.Drawing.Color = {Color.FromArgb(v, intCounter, intCounter), Color.FromArgb(v, v, intCounter), Color.FromArgb(intCounter, v, intCounter), Color.FromArgb(intCounter, v, v), Color.FromArgb(intCounter, intCounter, v), Color.FromArgb(v, intCounter, v), Color.FromArgb(v, intCounter, intCounter)}
                    Dim floatPositions() As Single = {0.0F, 0.1667F, 0.3372F, 0.502F, 0.6686F, 0.8313F, 1.0F}

                    Dim objColorBlend As Drawing2D.ColorBlend = New Drawing2D.ColorBlend
                    objColorBlend.Colors = clrColors
                    objColorBlend.Positions = floatPositions
                    objBrush.InterpolationColors = objColorBlend

                    'Draw while graphic blend brush is still current, else you get solid blue again.
                    objGraphics.FillRectangle(objBrush, objRect)
                End Using
                intCounter += 1
            Loop
        End Using

        Return objBitmap
    End Function

    Private Sub ColorBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.X > 0 And e.X < 203 And e.Y > 0 And e.Y < 20 Then
            Dim Base As System.Drawing.Bitmap
            Dim Color As System.Drawing.Color
            Dim Bright As System.Drawing.Color
            Dim Alpha As System.Drawing.Color

            SetDropperCursor()

            If e.Button = Windows.Forms.MouseButtons.Left Then
                Base = New System.Drawing.Bitmap(Me.Image)

                Try

                    Color = Base.GetPixel(e.X, e.Y)
                    ' Image pixel (x, y) came from _Base pixel (x - 2, y - 2). In the margin or
                    ' near the right or bottom edge an index falls outside a bitmap, GetPixel
                    ' throws, and the empty Catch drops the event.
                    Bright = Me._Base.GetPixel(e.X - 2, e.Y - 2)
                    Alpha = Me._Alpha.GetPixel(e.X, e.Y)

                    ' The alpha tests skip the transparent 2-pixel margin of Image.
                    If Not Color.A = 0 And Not Bright.A = 0 Then
                        RaiseEvent ColorSelected(Color, Bright, Alpha)
                    End If

                Catch ex As Exception

                End Try

                Base.Dispose()
                Base = Nothing
            End If

        Else
            ' Leaving the frame while still over the control restores the normal cursor.
            Me._Dropper = False
            Me.Cursor = System.Windows.Forms.Cursors.Default

        End If
    End Sub

    Private Sub ColorBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim Base As System.Drawing.Bitmap
        Dim Color As System.Drawing.Color
        Dim Bright As System.Drawing.Color
        Dim Alpha As System.Drawing.Color

        Dim P As System.Drawing.Point = Me.PointToClient(MousePosition)

        If P.X > 0 And P.X < 203 And P.Y > 0 And P.Y < 20 Then

            SetDropperCursor()
            Base = New System.Drawing.Bitmap(Me.Image)

            Try

                Color = Base.GetPixel(P.X, P.Y)
                Bright = Me._Base.GetPixel(P.X - 2, P.Y - 2)
                Alpha = Me._Alpha.GetPixel(P.X, P.Y)

                If Not Color.A = 0 And Not Bright.A = 0 Then
                    RaiseEvent ColorSelected(Color, Bright, Alpha)
                End If

            Catch ex As Exception

            End Try

            Base.Dispose()
            Base = Nothing
        End If

    End Sub

    Private Sub SetDropperCursor()
        If Not Me._Dropper Then
            ' The cursor is read from the embedded resource Carbon.dropper.cur only on first use,
            ' then cached in _DropperCursor.
            If Me._DropperCursor Is Nothing Then
                Dim Stream As System.IO.Stream = GetResource("dropper.cur")
                Me._DropperCursor = New System.Windows.Forms.Cursor(Stream)
                Stream.Close()
                Stream = Nothing
            End If

            Me.Cursor = Me._DropperCursor
        End If

    End Sub

    Function GetResource(ByVal FileName As String) As IO.Stream
        Try
            ' GetCallingAssembly gives the assembly of the method that called GetResource; any
            ' failure returns Nothing.
            Dim Asm As Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()
            Dim MyStream As IO.Stream = Asm.GetManifestResourceStream("Carbon." & FileName)
            Return MyStream
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    Private Sub ColorBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.X > 0 And e.X < 203 And e.Y > 0 And e.Y < 20 Then SetDropperCursor()
    End Sub

    Private Sub ColorBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Public Function GetBrightColor(ByVal ActualColor As System.Drawing.Color) As System.Drawing.Color

        Dim Base As System.Drawing.Bitmap = Me.Image

        ' Scans column by column and returns the _Alpha pixel at the first Image pixel equal to
        ' ActualColor. With no match the function ends without Return and gives the default Color,
        ' Color.Empty.
        For i As Integer = 0 To Base.Width - 1
            For j As Integer = 0 To Base.Height - 1
                If Base.GetPixel(i, j).Equals(ActualColor) Then
                    Return Me._Alpha.GetPixel(i, j)
                End If
            Next
        Next

    End Function

End Class
