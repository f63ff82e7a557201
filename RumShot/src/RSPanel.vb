''' <summary>
''' Panel that turns on double buffering, full painting in WM_PAINT and redraw on resize to cut
''' flicker.
''' </summary>
Public Class RSPanel
    Inherits Panel

    Public Sub New()
        SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint _
                      Or System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer _
                      Or System.Windows.Forms.ControlStyles.ResizeRedraw, True)
    End Sub
End Class
