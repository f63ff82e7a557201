' A double-buffered panel that paints a 3D border around its whole client area.
Public Partial Class ColorPanel
    Inherits System.Windows.Forms.Panel

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        InitializeComponent()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        With e.Graphics
            ' The border uses the current Width and Height, and ResizeRedraw repaints it after
            ' each resize.
            System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, New System.Drawing.Rectangle(0, 0, Width, Height))
        End With
    End Sub

End Class
