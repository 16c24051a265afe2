Option Compare Text

''' <summary>
''' Slab openings of the host model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDOpeningOutlines
    Public Items() As sSDOpeningOutline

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
    Default Public Property Item(ByVal Index As Integer) As sSDOpeningOutline
        Get
            Dim R As sSDOpeningOutline
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDOpeningOutline)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDOpeningOutline)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDOpeningOutlines)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDOpeningOutlines"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDOpeningOutline")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDOpeningOutline") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDOpeningOutline
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The opening outlines offset by inOffset (negative: inwards), as lines.
    ''' </summary>
    Public Function GetMarkLines(ByVal inOffset As Double) As sLines2D
        Dim R As New sLines2D(0)
        For I As Integer = 1 To Count()
            Dim P As sPolygon2D = Items(I).MidPlane.Duplicate
            P.Expand(inOffset)
            R.Add(P.GetLines())
        Next
        Return R
    End Function

    Public Function GetOutLines() As sLines2D
        Dim R As New sLines2D(0)
        For I As Integer = 1 To Count()
            R.Add(Items(I).MidPlane.GetLines())
        Next
        Return R
    End Function

    ''' <summary>
    ''' The parts of inLine outside every opening.
    ''' </summary>
    Public Function ClipAndGetLinesOutside(ByVal inLine As sLine2D) As sLines2D
        Dim R As New sLines2D(0)
        R.Add(inLine)
        For I As Integer = 1 To Count()
            Dim Nw As New sLines2D(0)
            For K As Integer = 1 To R.Count
                Nw.Add(Items(I).MidPlane.ClipLine(R.Lines(K), ClipReturnTypes.Outside))
            Next
            R = Nw
        Next
        Return R
    End Function
End Structure
