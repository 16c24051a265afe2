''' <summary>
''' Holds a 1-based list of sTextItem with slot 0 unused, so Count returns the upper bound. A count
''' of n gives n usable slots. The string-array constructor copies elements 1 to upper with one
''' shared Selected flag and leaves Items as Nothing for a Nothing list. The indexer returns a
''' default item for indexes outside 1 to Count, and writes to those indexes are ignored.
''' </summary>
Public Structure sTextItemList
    Public Items() As sTextItem

    Public Sub New(ByVal inCount As Object)
        ReDim Items(CInt(inCount))
    End Sub

    Public Sub New(ByVal inList() As String, ByVal inSelected As Boolean)
        If inList IsNot Nothing Then
            Dim upper As Integer = inList.GetUpperBound(0)
            ReDim Items(upper)
            For i As Integer = 1 To upper
                Items(i).Caption = inList(i)
                Items(i).Selected = inSelected
            Next
        End If
    End Sub

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Default Public Property Item(ByVal Index As Integer) As sTextItem
        Get
            If Index > 0 And Index <= Count() Then
                Return Items(Index)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As sTextItem)
            If Index > 0 And Index <= Count() Then
                Items(Index) = value
            End If
        End Set
    End Property
End Structure
