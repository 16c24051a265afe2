Imports System
Imports System.Collections.Generic
Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' Keyed store of grid entries. Keyed and positional access both go through the same
''' SortedObjectCollection.
''' </summary>
Public Class ItemCollection
    ''' <summary>
    ''' The single backing store for every member, so an entry added by key is the same one later
    ''' read or replaced by position, and Count, Remove and Clear all act on that one list.
    ''' </summary>
    Private ItemList As SortedObjectCollection
    Public Sub New(ByVal initialCapacity As Integer)
        ItemList = New SortedObjectCollection(initialCapacity)
    End Sub 'New
    Public Sub New()
        ItemList = New SortedObjectCollection()
    End Sub

    ''' <summary>
    ''' Empties the backing list when the garbage collector finalizes this collection, rather than
    ''' when a caller asks.
    ''' </summary>
    Protected Overloads Overrides Sub Finalize()
        ItemList.Clear()
    End Sub


    ''' <summary>
    ''' The stored object is cast on the way out, so an entry that is not a PropertyItemGeneric
    ''' fails with InvalidCastException. Assigning through this setter does not reset Changed,
    ''' unlike the typed Add overloads.
    ''' </summary>
    Public Default Property Item(ByVal key As String) As PropertyItemGeneric
        Get
            Return CType(ItemList(key), PropertyItemGeneric)
        End Get
        Set(ByVal value As PropertyItemGeneric)
            ItemList(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Reading a position outside 0 to Count - 1 returns Nothing rather than throwing.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As PropertyItemGeneric
        Get
            ' With Count = 3, indexes 0 to 2 return entries, while 3 or -1 return Nothing.
            If index < 0 OrElse index >= ItemList.Count Then
                Return Nothing
            Else
                Return CType(ItemList.Item(index), PropertyItemGeneric)
            End If
        End Get
        Set(ByVal value As PropertyItemGeneric)
            ' Writing by position looks up the key at that position and replaces the entry stored
            ' under it.
            Dim key As String = GetKey(index)
            ' Unlike the getter, the setter has no range check, so an out-of-range index gets
            ' whatever GetKey does with it.
            ItemList(key) = value
        End Set
    End Property

    ''' <summary>
    ''' This position-to-key lookup is what lets the positional setter reuse the keyed store.
    ''' </summary>
    Public Function GetKey(ByVal index As Integer) As String
        Return ItemList.GetKey(index)
    End Function
    ''' <summary>
    ''' Every typed overload clears Changed after insertion. An entry therefore counts as unchanged
    ''' once added, whatever assignments it saw before.
    ''' </summary>
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemString)
        ' Changed is cleared only after the backing Add returns, so if that Add throws, the item's
        ' Changed flag stays as it was.
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemInt32)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemDouble)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemBoolean)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemColor)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemDateTime)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemFont)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemImage)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemFile)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemDirectory)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemProgressBar)
        ItemList.Add(key, Value)
        Value.Changed = False
    End Sub
    ''' <summary>
    ''' Looks only at keys, not at the stored values.
    ''' </summary>
    Public Function Contains(ByVal key As String) As Boolean
        Return ItemList.Contains(key)
    End Function

    Public Sub Remove(ByVal key As String)
        ItemList.Remove(key)
    End Sub
    ''' <summary>
    ''' Works by position, so the index must match GetKey and the positional indexer.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer)
        ItemList.RemoveAt(index)
    End Sub
    Public Sub Clear()
        ItemList.Clear()
    End Sub
    ''' <summary>
    ''' The upper bound the positional getter checks, so valid indexes run from 0 to Count - 1.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return ItemList.Count
        End Get
    End Property
End Class
End Namespace
