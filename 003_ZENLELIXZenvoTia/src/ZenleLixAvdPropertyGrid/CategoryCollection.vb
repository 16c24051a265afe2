' Keeps PropertyItemCategory objects in an inner SortedObjectCollection and exposes them by string
' key or by position. Every member forwards to that inner collection. The integer indexer is the
' exception: its getter returns Nothing for an out-of-range index instead of passing it on, and
' its setter turns the position into a key and then assigns by key.
Imports System
Imports System.Collections.Generic

Namespace ZenleLixAvdPropertyGrid
Public Class CategoryCollection
    Private CategoryList As SortedObjectCollection
    Public Sub New(ByVal initialCapacity As Integer)
        CategoryList = New SortedObjectCollection(initialCapacity)
    End Sub 'New
    Public Sub New()
        CategoryList = New SortedObjectCollection()
    End Sub
    Protected Overloads Overrides Sub Finalize()
        CategoryList.Clear()
    End Sub


    Public Default Property Item(ByVal key As String) As PropertyItemCategory
        Get
            Return CType(CategoryList.Item(key), PropertyItemCategory)
        End Get
        Set(ByVal value As PropertyItemCategory)
            CategoryList.Item(key) = value
        End Set
    End Property

    Public Default Property Item(ByVal index As Integer) As PropertyItemCategory
        Get
            ' Both ends are excluded, so index -1 or an index equal to Count yields Nothing rather
            ' than an exception from the inner collection.
            If index < 0 OrElse index >= CategoryList.Count Then
                Return Nothing
            Else
                Return CType(CategoryList.Item(index), PropertyItemCategory)
            End If
        End Get
        Set(ByVal value As PropertyItemCategory)
            ' Writing by position never stores by index directly; it replaces whatever entry owns
            ' the key found at that position.
            Dim key As String = GetKey(index)
            CategoryList(key) = value
        End Set
    End Property

    Public Function GetKey(ByVal index As Integer) As String
        Return CategoryList.GetKey(index)
    End Function
    Public Sub Add(ByVal key As String, ByVal Value As PropertyItemCategory)
        CategoryList.Add(key, Value)
    End Sub

    Public Function Contains(ByVal key As String) As Boolean
        Return CategoryList.Contains(key)
    End Function
    Public Sub Remove(ByVal key As String)
        CategoryList.Remove(key)
    End Sub
    Public Sub RemoveAt(ByVal index As Integer)
        CategoryList.RemoveAt(index)
    End Sub
    Public Sub Clear()
        CategoryList.Clear()
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Return CategoryList.Count
        End Get
    End Property
End Class
End Namespace
