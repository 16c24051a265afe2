Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' Objects kept sorted by their key, reachable by key or by position in key order.
''' </summary>
Public Class SortedObjectCollection
  Private mList As SortedList

  Public Sub New()
    mList = New SortedList(StringComparer.Ordinal)
  End Sub

  Public Sub New(ByVal initialCapacity As Integer)
    mList = New SortedList(StringComparer.Ordinal, initialCapacity)
  End Sub

  ''' <summary>Writing a key that is not there yet adds it.</summary>
  Default Public Property Item(ByVal key As String) As Object
    Get
      Return mList(key)
    End Get
    Set(ByVal value As Object)
      mList(key) = value
    End Set
  End Property

  Default Public ReadOnly Property Item(ByVal index As Integer) As Object
    Get
      Return mList.GetByIndex(index)
    End Get
  End Property

  Public Function GetKey(ByVal index As Integer) As String
    Return CStr(mList.GetKey(index))
  End Function

  Public Sub Add(ByVal key As String, ByVal value As Object)
    mList.Add(key, value)
  End Sub

  Public Function Contains(ByVal key As String) As Boolean
    Return mList.ContainsKey(key)
  End Function

  Public Sub Remove(ByVal key As String)
    mList.Remove(key)
  End Sub

  Public Sub RemoveAt(ByVal index As Integer)
    mList.RemoveAt(index)
  End Sub

  Public Sub Clear()
    mList.Clear()
  End Sub

  Public ReadOnly Property Count() As Integer
    Get
      Return mList.Count
    End Get
  End Property
End Class
End Namespace
