Partial Class ColorTrackBar

  Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    'Required by the Windows Form Designer
    components = New System.ComponentModel.Container
  End Sub

#End Region

#Region " Dispose "

  Protected Overloads Overrides Sub Dispose( _
  ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
      _GradBrush.Dispose()
      _GradBrush = Nothing
      _BorderPen.Dispose()
      _BorderPen = Nothing
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

End Class
