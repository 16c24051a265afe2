Option Compare Text

''' <summary>
''' RC walls of the host model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDRCWalls
    Public Items() As sSDRCWall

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
    Default Public Property Item(ByVal Index As Integer) As sSDRCWall
        Get
            Dim R As sSDRCWall
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDRCWall)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDRCWall)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDRCWalls)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function Duplicate() As sSDRCWalls
        Dim R As New sSDRCWalls(Count)
        For I As Integer = 1 To Count()
            R.Items(I) = Items(I).Duplicate
        Next
        Return R
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDRCWalls"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDRCWall")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDRCWall") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDRCWall
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The plan outlines of all walls merged into one set of polygons.
    ''' </summary>
    Public Function GetCombinedPolygonsInPlan(ByVal inLoc As WallColLocationTypes) As sPolygons2D
        Dim R As New sPolygons2D(0)
        For I As Integer = 1 To Count()
            R.Add(Items(I).GetPolygonsInPlan())
        Next
        R.Merge()
        Return R
    End Function

    Public Function GetCombinedOutlinesInPlan(ByVal inLoc As WallColLocationTypes) As sLines2D
        Return GetCombinedPolygonsInPlan(inLoc).GetLines()
    End Function
End Structure
