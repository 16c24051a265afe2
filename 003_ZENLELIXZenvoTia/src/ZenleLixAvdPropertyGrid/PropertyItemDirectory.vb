' A string item for directory paths that adds a free-text Description to what PropertyItemString
' provides. Its constructors set Text, then DefaultValue, then Value.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemDirectory
  Inherits PropertyItemString

#Region ".:: Member Variables ::."
  Private mDescription As String = ""
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New directory item" 'Set default text
  End Sub


  Public Sub New(ByVal text As String, ByVal value As String)
    Me.Text = text
    ' The two-argument form uses the same string for both the default and the current value.
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As String, ByVal defaultValue As String)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Description() As String
    Get
      Return mDescription
    End Get
    Set(ByVal value As String)
      mDescription = value
    End Set
  End Property
#End Region
End Class
End Namespace
