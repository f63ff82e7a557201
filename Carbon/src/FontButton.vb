''' <summary>
''' Button in system flat style; setting DialogFont gives it that font's name and style but keeps
''' its current size.
''' </summary>
Public Class FontButton
  Inherits Button
  Private _DialogFont As Font


  Public Sub New()
    MyBase.New()

    InitializeComponent()
    Me.FlatStyle = Windows.Forms.FlatStyle.System
  End Sub

  Public Overloads Property DialogFont() As Font
    Get
      Return Me._DialogFont
    End Get
    Set(ByVal value As Font)
      Dim OldFont As Font = Nothing
      If (Not Me._DialogFont Is Nothing) Then
        Me._DialogFont.Dispose()
        ' The control's font was made by the previous set, so it goes too.
        OldFont = Me.Font
      End If
      Me._DialogFont = value
      ' The Single font size is rounded to whole points here, e.g. 8.25 becomes 8.
      Dim size As Integer = Me.Font.Size
      Me.Font = New Font(value.Name, size, value.Style)
      ' Disposed only after the replacement font is assigned.
      If (Not OldFont Is Nothing) Then OldFont.Dispose()
    End Set
  End Property

End Class
