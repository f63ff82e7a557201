Public Class frmProgress
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Properties"


    Public Property ProgressPercent() As Integer
        Get
            Return _ProgressBar.Value
        End Get
        Set(ByVal value As Integer)
            ' Values above Maximum are clamped, since setting ProgressBar.Value beyond its range
            ' throws.
            If value > _ProgressBar.Maximum Then value = _ProgressBar.Maximum
            _ProgressBar.Value = value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _Message.Text
        End Get
        Set(ByVal value As String)
            _Message.Text = value
        End Set
    End Property
#End Region


End Class
