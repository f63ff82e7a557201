Public Class FontButton
  Inherits Button
  Private _DialogFont As Font


  Public Sub New()
    MyBase.New()

    InitializeComponent()
    Me.FlatStyle = Windows.Forms.FlatStyle.System
  End Sub

  ''' <summary>
  ''' The previous font is disposed, so it must not be used elsewhere. Only name and style apply;
  ''' size stays the current one, rounded to whole points.
  ''' </summary>
  Public Overloads Property DialogFont() As Font
    Get
      Return Me._DialogFont
    End Get
    Set(ByVal value As Font)
      If (Not Me._DialogFont Is Nothing) Then
        Me._DialogFont.Dispose()
      End If
      Me._DialogFont = value
      Dim size As Integer = Me.Font.Size
      Me.Font = New Font(value.Name, size, value.Style)
    End Set
  End Property

End Class
