''' <summary>
''' Finds the first alive element of a type, adding one only when none exists, and returns its index
''' to the caller.
''' </summary>
Public Class cUndoGetAddFirstAlive : Inherits cUndo

  Public Sub New(ByVal receiver As IBaseCollection, ByRef index As Integer, Optional ByVal objectToSkip As Integer = -1)
    Me.New(receiver, Nothing, index, objectToSkip)
  End Sub

  Public Sub New(ByVal receiver As IBaseCollection, ByVal myType As Type, ByRef index As Integer, Optional ByVal objectToSkip As Integer = -1)
    If receiver Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_Receiver = receiver
    ' A result of -1 means no alive element was found.
    m_Index = m_Receiver.GetFirstAlive(myType, objectToSkip)
    If m_Index = -1 Then
      m_Index = m_Receiver.GetAddFirstAlive(myType, objectToSkip)
      ' Only a newly added element must be undone; CanDiscard False keeps this record in
      ' cUndoGroup.Add.
      CanDiscard = False
    Else
      ' Nothing changed, so cUndoGroup.Add drops the record.
      CanDiscard = True
    End If
    index = m_Index
  End Sub

  Public Overrides ReadOnly Property IsModelObject As Boolean
    Get
      Return m_Receiver(m_Index).IsModelObject
    End Get
  End Property

  Public Overrides Sub Redo()
    If CanDiscard = False Then
      m_Receiver(m_Index).Alive = True
    End If
  End Sub

  Public Overrides Sub Undo()
    If CanDiscard = False Then
      m_Receiver(m_Index).Alive = False
    End If
  End Sub

End Class
