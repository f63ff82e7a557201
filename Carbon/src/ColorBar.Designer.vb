Partial Public Class ColorBar
    Inherits System.Windows.Forms.PictureBox

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub


    'Required by Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not Me.components Is Nothing Then
                Me.components.Dispose()
            End If
            Me._BorderPen.Dispose()
            Me._BorderPen = Nothing

            Me._Base.Dispose()
            Me._Base = Nothing
            Me._Alpha.Dispose()
            Me._Alpha = Nothing
            Me.Image.Dispose()
            If Not Me._DropperCursor Is Nothing Then Me._DropperCursor.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows.Forms Class Composition Designer
    'It can be modified using the Windows.Forms Class Composition Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
