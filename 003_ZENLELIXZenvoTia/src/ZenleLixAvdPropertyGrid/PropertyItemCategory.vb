' A grid item that groups other items under a heading, holding them in ItemList and tracking
' whether the group is shown expanded, which starts as True.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemCategory
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mExpanded As Boolean = True
  Public ItemList As ItemCollection = Nothing
#End Region
#Region ".:: Constructors ::."
  ''' <summary>
  ''' ItemList stays Nothing here; only the text constructor creates a collection.
  ''' </summary>
  Public Sub New()
    Me.Text = "New string item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String)
    Me.Text = text
    ItemList = New ItemCollection
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Expanded() As Boolean
    Get
      Return mExpanded
    End Get
    Set(ByVal value As Boolean)
      mExpanded = value
    End Set
  End Property
#End Region
End Class
End Namespace
