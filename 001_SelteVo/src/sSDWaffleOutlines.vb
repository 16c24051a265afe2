Option Compare Text

''' <summary>
''' Waffle (ribbed) slab areas of the host model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDWaffleOutlines
    Public Items() As sSDWaffleOutline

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
    Default Public Property Item(ByVal Index As Integer) As sSDWaffleOutline
        Get
            Dim R As sSDWaffleOutline
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDWaffleOutline)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDWaffleOutline)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDWaffleOutlines)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDWaffleOutlines"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDWaffleOutline")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDWaffleOutline") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDWaffleOutline
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
