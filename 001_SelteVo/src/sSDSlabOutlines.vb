Option Compare Text

''' <summary>
''' Slab outlines of the host model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDSlabOutlines
    Public Items() As sSDSlabOutline

    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub

    Public Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' An index outside 1 to Count reads a default item, and a write there is ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sSDSlabOutline
        Get
            Dim R As sSDSlabOutline
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDSlabOutline)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDSlabOutline)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDSlabOutlines)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function Duplicate() As sSDSlabOutlines
        Dim R As New sSDSlabOutlines(Count)
        For I As Integer = 1 To Count()
            R.Items(I) = Items(I).Duplicate
        Next
        Return R
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDSlabOutlines"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDSlabOutline")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDSlabOutline") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDSlabOutline
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The outlines merged where they touch or overlap. Each merged outline keeps the
    ''' properties of the first outline whose centroid lies inside it (of the first outline when none does).
    ''' </summary>
    ''' <summary>
    ''' Sorts the outlines by mid-plane area, largest first when inLargestFirst.
    '''
    ''' </summary>
    Public Sub SortByArea(ByVal inLargestFirst As Boolean)
        Dim N As Integer = Count()
        If N < 2 Then Exit Sub
        Dim L As New List(Of sSDSlabOutline)
        For I As Integer = 1 To N
            L.Add(Items(I))
        Next
        L.Sort(Function(A, B) Math.Abs(A.MidPlane.ComputeArea).CompareTo(Math.Abs(B.MidPlane.ComputeArea)))
        If inLargestFirst Then L.Reverse()
        For I As Integer = 1 To N
            Items(I) = L(I - 1)
        Next
    End Sub

    ''' <summary>
    ''' Drops the outlines that are not alive.
    ''' </summary>
    Public Sub Purge()
        Dim R As New sSDSlabOutlines(0)
        For I As Integer = 1 To Count()
            If Items(I).Alive Then R.Add(Items(I))
        Next
        Items = R.Items
    End Sub

    Public Function GetMergedOutLinesFromMesh() As sSDSlabOutlines
        Dim Pgs As New sPolygons2D(0)
        For I As Integer = 1 To Count()
            Pgs.Add(Items(I).MidPlane.Duplicate)
        Next
        Pgs.Merge()
        Dim R As New sSDSlabOutlines(0)
        For K As Integer = 1 To Pgs.Count
            Dim OL As sSDSlabOutline = Items(1).Duplicate
            For I As Integer = 1 To Count()
                If Pgs.Polygons(K).CheckPointInside(Items(I).MidPlane.Centroid) Then OL = Items(I).Duplicate : Exit For
            Next
            OL.MidPlane = Pgs.Polygons(K)
            OL.Alive = True
            R.Add(OL)
        Next
        Return R
    End Function

    ''' <summary>
    ''' The parts of inLine inside each outline (the slab lengths a section along inLine cuts).
    ''' </summary>
    Public Function GetLinesForSectionPolygons(ByVal inLine As sLine2D) As sLines2D
        Dim R As New sLines2D(0)
        For I As Integer = 1 To Count()
            R.Add(Items(I).MidPlane.GetLinesInside(inLine))
        Next
        Return R
    End Function
End Structure
