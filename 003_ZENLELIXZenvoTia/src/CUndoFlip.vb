''' <summary>
''' Swaps two elements when constructed and keeps their indices. A swap is its own inverse, so Undo
''' and Redo make the same Flip call.
''' </summary>
Public Class cUndoFlip : Inherits cUndo
  Protected m_Index1 As Integer
  Protected m_Index2 As Integer

  Public Sub New(ByVal receiver As IBaseCollection, ByVal index1 As Integer, ByVal index2 As Integer)
    If receiver Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_Receiver = receiver
    m_Index1 = index1
    m_Index2 = index2
    m_Receiver.Flip(m_Index1, m_Index2)
  End Sub

  Protected Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property IsModelObject As Boolean
    Get
      Return m_Receiver.Item(m_Index1).IsModelObject
    End Get
  End Property

  Public Overrides Sub Redo()
    m_Receiver.Flip(m_Index1, m_Index2)
  End Sub

  Public Overrides Sub Undo()
    m_Receiver.Flip(m_Index1, m_Index2)
  End Sub

  Public Overrides Function CompareTo(obj As Object) As Integer
    ' Never reports equal, and the identity hash below goes with this, so a cUndoList keeps every
    ' flip, even repeated ones on the same pair.
    Return 1
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(Me)
  End Function

End Class
