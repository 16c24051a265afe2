Option Compare Text

''' <summary>
''' Design points (station and required top and bottom steel) along a beam. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDBeamDesignPoints
    Public Items() As sSDBeamDesignPoint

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
    Default Public Property Item(ByVal Index As Integer) As sSDBeamDesignPoint
        Get
            Dim R As sSDBeamDesignPoint
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDBeamDesignPoint)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDBeamDesignPoint)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDBeamDesignPoints)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDBeamDesignPoints"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDBeamDesignPoint")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDBeamDesignPoint") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDBeamDesignPoint
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Raises each point's required areas to those of the same point of inMaster (a group's
    ''' members are detailed for the largest demand).
    ''' </summary>
    Public Sub UpdateMaxValues(ByVal inMaster As sSDBeamDesignPoints)
        For I As Integer = 1 To Math.Min(Count, inMaster.Count)
            Items(I).AstTop = Math.Max(Items(I).AstTop, inMaster.Items(I).AstTop)
            Items(I).AstBot = Math.Max(Items(I).AstBot, inMaster.Items(I).AstBot)
            Items(I).AstShear = Math.Max(Items(I).AstShear, inMaster.Items(I).AstShear)
        Next
    End Sub

    Public Sub Clear()
        ReDim Items(0)
    End Sub

    Public Function MaxAstTop() As Double
        Dim M As Double = 0
        For I As Integer = 1 To Count()
            M = Math.Max(M, Items(I).AstTop)
        Next
        Return M
    End Function

    Public Function MaxAstBot() As Double
        Dim M As Double = 0
        For I As Integer = 1 To Count()
            M = Math.Max(M, Items(I).AstBot)
        Next
        Return M
    End Function

    Public Function MaxAstShear() As Double
        Dim M As Double = 0
        For I As Integer = 1 To Count()
            M = Math.Max(M, Items(I).AstShear)
        Next
        Return M
    End Function
End Structure
