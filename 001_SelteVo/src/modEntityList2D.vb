Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' The list handling the 1-based entity lists (sLines2D, sPoints2D, sPolygons2D, sPolyLines2D, ...) share:
''' inItems(0) is never used and the upper bound is the count. Each item is worked on as an iGraphicEntity2D
''' and stored back, so Structure items change in place just as boxed ones do.
''' </summary>
Friend Module modEntityList2D

    ''' <summary>
    ''' A Nothing list becomes a one-slot array (slot 0 only), so later ReDim Preserve works.
    ''' Because slot 0 is never used, the upper bound is the count: bound 3 holds items 1 to 3.
    ''' </summary>
    Friend Function ListCount(Of T)(ByRef inItems() As T) As Integer
        If inItems Is Nothing Then
            ReDim inItems(0)
            Return 0
        End If
        Return inItems.GetUpperBound(0)
    End Function

    Friend Function ListItem(Of T)(ByRef inItems() As T, ByVal Index As Integer) As T
        ' An index outside 1 to the count gives Nothing, which for a Structure T is its default
        ' value.
        If Index > 0 And Index <= ListCount(inItems) Then Return inItems(Index)
        Return Nothing
    End Function

    Friend Sub ListSetItem(Of T)(ByRef inItems() As T, ByVal Index As Integer, ByVal inValue As T)
        ' Setting beyond the count grows the list. For example, a count of 2 and Index 5 give
        ' bound 5, with items 3 and 4 left at their defaults. A negative index changes nothing.
        If Index > ListCount(inItems) Then ReDim Preserve inItems(Index)
        If Index >= 0 Then inItems(Index) = inValue
    End Sub

    Friend Sub ListAdd(Of T)(ByRef inItems() As T, ByVal inItem As T)
        Dim n As Integer = ListCount(inItems)
        ' Each add grows the array by one and copies it.
        ReDim Preserve inItems(n + 1)
        inItems(n + 1) = inItem
    End Sub

    Friend Sub ListAddAll(Of T)(ByRef inItems() As T, ByVal inMore() As T)
        ' A Nothing inMore counts as 0 items, so nothing is added.
        For i As Integer = 1 To ListCount(inMore)
            ListAdd(inItems, inMore(i))
        Next
    End Sub

    ''' <summary>
    ''' Keeps, in order, the items inKeep says yes to.
    ''' </summary>
    Friend Sub ListKeep(Of T)(ByRef inItems() As T, ByVal inKeep As Func(Of T, Boolean))
        Dim keep As New List(Of T)
        For i As Integer = 1 To ListCount(inItems)
            If inKeep(inItems(i)) Then keep.Add(inItems(i))
        Next
        ' The list is rebuilt from slot 1. If nothing is kept, only slot 0 remains and the count
        ' is 0.
        ReDim inItems(keep.Count)
        For i As Integer = 1 To keep.Count
            inItems(i) = keep(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' The item is passed ByRef, so the action can change a Structure item where it is stored.
    ''' </summary>
    Friend Delegate Sub ItemAction(Of T)(ByRef ioItem As T)

    ''' <summary>
    ''' Runs inDo on each item in place (for items that share no interface, as sGMPoint and sGMArea).
    ''' </summary>
    Friend Sub ListEachRef(Of T)(ByRef inItems() As T, ByVal inDo As ItemAction(Of T))
        For i As Integer = 1 To ListCount(inItems)
            ' The array element itself is passed ByRef, so changes land in the list with no
            ' store-back.
            inDo(inItems(i))
        Next
    End Sub

    Friend Sub ListEach(Of T)(ByRef inItems() As T, ByVal inDo As Action(Of iGraphicEntity2D))
        For i As Integer = 1 To ListCount(inItems)
            ' Converting a Structure item to the interface boxes it, so the action changes the
            ' box. Storing the box back is what keeps the change; without it the change would be
            ' lost.
            Dim e As iGraphicEntity2D = inItems(i)
            inDo(e)
            inItems(i) = e
        Next
    End Sub

    Friend Sub ListSetItemProps(Of T)(ByRef inItems() As T, ByVal Index As Integer, ByVal inDo As Action(Of iGraphicEntity2D))
        ' No index check here: the index must already be within the array.
        Dim e As iGraphicEntity2D = inItems(Index)
        inDo(e)
        inItems(Index) = e
    End Sub

    Friend Sub ListSetItemArrows(Of T)(ByRef inItems() As T, ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead)
        Dim e As iGraphicEntity2D = inItems(Index)
        e.ArrowStart = inAr1
        e.ArrowEnd = inAr2
        inItems(Index) = e
    End Sub

    Friend Sub ListUpdateBounds(Of T)(ByRef inItems() As T, ByRef inBound As sBounds2D)
        For i As Integer = 1 To ListCount(inItems)
            Dim e As iGraphicEntity2D = inItems(i)
            ' Each item widens the same shared bounds and is stored back, as in ListEach.
            e.UpdateBounds(inBound)
            inItems(i) = e
        Next
    End Sub

    Friend Function ListDraw2D(Of T)(ByRef inItems() As T, ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        ' Drawing goes through ListEach, so any change an item makes to itself while drawing is
        ' kept.
        ListEach(inItems, Sub(e) e.Draw2D(inPaper, inViewer))
        Return True
    End Function

    Friend Function ListWriteToGraphicFile(Of T)(ByRef inItems() As T, ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        ListEach(inItems, Sub(e) e.WriteToGraphicFile(inGRF))
        Return FunctionResponse.OK
    End Function

    Friend Function ListWriteToXML(Of T)(ByRef inItems() As T, ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        ' The items are written inside one inTag node, which ListReadFromXML reads item by item.
        inFile.WriteNodeStart(inTag, inTabs)
        For i As Integer = 1 To ListCount(inItems)
            Dim e As iGraphicEntity2D = inItems(i)
            e.WriteToXML(inFile, inTabs + 1)
            inItems(i) = e
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the inItemTag nodes (each into a fresh inNew()) up to inEndTag or inListEnd.
    ''' </summary>
    Friend Function ListReadFromXML(Of T)(ByRef inItems() As T, ByRef inFile As cXMLFile, ByVal inEndTag As String, ByVal inListEnd As String,
                                          ByVal inItemTag As String, ByVal inNew As Func(Of T)) As Boolean
        ' The list is cleared before reading. Lines that are neither an item nor an end tag are
        ' skipped, and reading also stops at the end of the file.
        ReDim inItems(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim e As iGraphicEntity2D = inNew()
                    ' Each item reads up to its own closing tag.
                    e.ReadFromXML(inFile, "/" & inItemTag)
                    ' The boxed interface item is converted back to T; Option Strict Off allows
                    ' this narrowing.
                    ListAdd(inItems, CType(e, T))
                Case inEndTag, inListEnd : Exit While
            End Select
        End While
        ' Always True, even if no end tag was found.
        Return True
    End Function

End Module
