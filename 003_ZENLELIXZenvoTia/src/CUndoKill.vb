''' <summary>
''' Marks an element dead when constructed. Undo revives it and Redo kills it again, so the element
''' keeps its index.
''' </summary>
Public Class cUndoKill : Inherits cUndo

  Public Sub New(ByVal receiver As IBaseCollection, ByVal index As Integer)
    If receiver Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_Receiver = receiver
    m_Index = index
    m_Receiver.Item(m_Index).Alive = False
  End Sub

  Public Overrides ReadOnly Property IsModelObject As Boolean
    Get
      Return m_Receiver.Item(m_Index).IsModelObject
    End Get
  End Property

  Public Overrides Sub Redo()
    m_Receiver.Item(m_Index).Alive = False
  End Sub

  Public Overrides Sub Undo()
    m_Receiver.Item(m_Index).Alive = True
  End Sub
End Class
