''' <summary>
''' Adds an item to a collection when constructed and keeps the index the collection returns. Undo
''' and Redo then only switch the element's Alive flag, so the element and its index stay in place.
''' </summary>
Public Class cUndoAdd : Inherits cUndo

  ''' <summary>
  ''' Adds an item to the receiver
  ''' </summary>
  ''' <param name="receiver"></param>
  ''' <param name="item"></param>
  ''' <param name="index">index of the item that is being addded</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal receiver As IBaseCollection, ByVal item As cModelBase, ByRef index As Integer)
    If receiver Is Nothing Or item Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_Receiver = receiver
    m_Index = m_Receiver.Add(item)
    ' The caller gets the new index through the ByRef argument.
    index = m_Index
  End Sub

  Public Sub New(ByVal receiver As INamedCollection, ByVal item As cModelNamed, ByRef index As Integer)
    ' Passes an empty root name to the named overload.
    Me.New(receiver, item, "", index)
  End Sub

  Public Sub New(ByVal receiver As INamedCollection, ByVal item As cModelNamed, ByVal rootName As String, ByRef index As Integer)
    If receiver Is Nothing Or item Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_Receiver = receiver
    m_Index = receiver.Add(item, rootName)
    index = m_Index
  End Sub

  Public Overrides ReadOnly Property IsModelObject As Boolean
    Get
      Return m_Receiver.Item(m_Index).IsModelObject
    End Get
  End Property

  Public Overrides Sub Redo()
    ' Redo revives the element instead of adding it again, which would give it a new index.
    m_Receiver.Item(m_Index).Alive = True
  End Sub

  Public Overrides Sub Undo()
    m_Receiver.Item(m_Index).Alive = False
  End Sub
End Class
