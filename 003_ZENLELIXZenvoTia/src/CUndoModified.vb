''' <summary>
''' Builds a cUndoAboutToModify after a change has been made, using a snapshot the caller supplies
''' instead of cloning at construction.
''' </summary>
Public Class cUndoModified : Inherits cUndoAboutToModify

  Public Sub New(ByVal receiver As IBaseCollection, ByVal index As Integer, ByVal original As cModelBase)
    If receiver Is Nothing Or original Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_AboutToModifyType = eAboutToModifyType.ObjectInACollection
    m_Receiver = receiver
    m_Index = index
    ' Stored as given, not cloned.
    m_Original = original
  End Sub

  Public Sub New(ByVal current As cModelBase, ByVal original As cModelBase)
    If original Is Nothing Or current Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_AboutToModifyType = eAboutToModifyType.ObjectFromProperty
    m_Receiver = Nothing
    m_Index = -1
    ' The live object goes into m_Original and the earlier state into m_Modified, so the first
    ' Undo copies the earlier state back.
    m_Original = current
    m_Modified = original
  End Sub
End Class
