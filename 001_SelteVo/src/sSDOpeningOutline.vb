Option Compare Text

''' <summary>
''' A slab opening of the host model (its outline at mid plane).
''' </summary>
Public Structure sSDOpeningOutline
    Public ModelID As String
    Public IDName As String
    Public GroupID As Integer
    Public MidPlane As sPolygon2D

    ''' <summary>
    ''' The opening's outline offset outwards by inOffset (the trimmer bar lines), each line
    ''' extended by inExt at both ends.
    ''' </summary>
    Public Function GetPerimeterLines(ByVal inOffset As Double, ByVal inExt As Double) As sLines2D
        Dim P As sPolygon2D = MidPlane.Duplicate
        P.Expand(inOffset)
        Dim L As sLines2D = P.GetLines()
        For I As Integer = 1 To L.Count
            L.Lines(I).ExpandShrink(inExt, inExt, False)
        Next
        Return L
    End Function

    ''' <summary>
    ''' The voids the opening cuts in a section along inLine (one per crossing).
    ''' </summary>
    Public Function GetPolygonsInSection(ByVal inLine As sLine2D) As sPolygons2D
        Dim R As New sPolygons2D(0)
        Dim L As sLines2D = MidPlane.GetLinesInside(inLine)
        For I As Integer = 1 To L.Count
            Dim X1 As Double = inLine.Pt1.DistanceFromPoint(L.Lines(I).Pt1)
            Dim X2 As Double = inLine.Pt1.DistanceFromPoint(L.Lines(I).Pt2)
            R.Add(New sPolygon2D(New sRectangle2D(Math.Min(X1, X2), -1, Math.Abs(X2 - X1), 1)))
        Next
        Return R
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ModelID" : ModelID = inFile.ValString
                Case "IDName" : IDName = inFile.ValString
                Case "GroupID" : GroupID = inFile.ValInteger
                Case "MidPlane"
                    MidPlane = New sPolygon2D(0)
                    MidPlane.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("ModelID", ModelID, inTabs + 1)
        inFile.WriteValueLine("GroupID", GroupID.ToString, inTabs + 1)
        MidPlane.XMLTag = "MidPlane"
        MidPlane.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
