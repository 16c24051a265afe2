Option Compare Text

''' <summary>
''' A straight segment of a design strip: its ends with widths, the required / provided rebar
''' areas along it and the stations of the supports it crosses.
''' </summary>
Public Structure sSDRebarStripSegment
    Public ModelID As String
    Public Pt1 As sSDRebarStripPoint
    Public Pt2 As sSDRebarStripPoint
    ''' <summary>
    ''' Filled in ReadFromXML from AstPoint lines, 1-based, with Dist as a station along the whole
    ''' strip like Pt1.Dist and Pt2.Dist.
    ''' </summary>
    Public RebarPoints As sSDAstPointsTB
    Public SupportsDist() As Double
    ''' <summary>
    ''' Not written to the file; sSDRebarStrip.GenerateSegmentsOutline sets it to the part of
    ''' StripArea over the slabs.
    ''' </summary>
    Public Outline As sPolygon2D

    Public Function GetCLine() As sLine2D
        Return New sLine2D(Pt1.ToPoint2D, Pt2.ToPoint2D)
    End Function

    ''' <summary>
    ''' The strip area of the segment: WLeft to the left and WRight to the right of the centre line.
    ''' </summary>
    Public Function StripArea() As sPolygon2D
        Dim L As sLine2D = GetCLine()
        Dim Ln As Double = L.Length
        ' A zero-length segment has no direction, so an empty polygon is returned before dividing
        ' by Ln.
        If Ln = 0 Then Return New sPolygon2D(0)
        Dim Nx As Double = -(Pt2.Y - Pt1.Y) / Ln
        ' (Nx, Ny) is the unit normal pointing left of the direction Pt1 to Pt2. For example, Pt1
        ' (0,0) and Pt2 (10,0) give (0, 1); with WLeft 2 and WRight 3 at both ends, the corners
        ' are (0,-3), (0,2), (10,2), (10,-3).
        Dim Ny As Double = (Pt2.X - Pt1.X) / Ln
        Dim Pts(4) As sPoint2D
        ' Corners run right-start, left-start, left-end, right-end so the outline does not cross
        ' itself. Differing end widths give a trapezoid.
        Pts(1) = New sPoint2D(Pt1.X - Nx * Pt1.WRight, Pt1.Y - Ny * Pt1.WRight)
        Pts(2) = New sPoint2D(Pt1.X + Nx * Pt1.WLeft, Pt1.Y + Ny * Pt1.WLeft)
        Pts(3) = New sPoint2D(Pt2.X + Nx * Pt2.WLeft, Pt2.Y + Ny * Pt2.WLeft)
        Pts(4) = New sPoint2D(Pt2.X - Nx * Pt2.WRight, Pt2.Y - Ny * Pt2.WRight)
        Return New sPolygon2D(Pts)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' N tracks the last AstPoint slot. RebarPoints is reset on the next line, so the slots
        ' fill from 1.
        Dim N As Integer = 0
        RebarPoints = New sSDAstPointsTB(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            ' Attribute pairs are split for every line. A missing attribute reads as 0.
            Dim L() As String = inFile.AttributesPairString(",")
            Select Case inFile.TagText
                Case "ModelID" : ModelID = inFile.ValString
                Case "Pt1", "Pt2"
                    Dim P As sSDRebarStripPoint
                    P.Dist = cXMLFile.FindDblAttrFromPairList(L, "Dist", 0)
                    P.X = cXMLFile.FindDblAttrFromPairList(L, "X", 0)
                    P.Y = cXMLFile.FindDblAttrFromPairList(L, "Y", 0)
                    P.WLeft = cXMLFile.FindDblAttrFromPairList(L, "WLeft", 0)
                    P.WRight = cXMLFile.FindDblAttrFromPairList(L, "WRight", 0)
                    If inFile.TagText = "Pt1" Then Pt1 = P Else Pt2 = P
                Case "AstPoint"
                    N += 1
                    ReDim Preserve RebarPoints.Items(N)
                    With RebarPoints.Items(N)
                        .Dist = cXMLFile.FindDblAttrFromPairList(L, "Dist", 0)
                        .TopReq = cXMLFile.FindDblAttrFromPairList(L, "TopReq", 0)
                        .TopProv = cXMLFile.FindDblAttrFromPairList(L, "TopProv", 0)
                        .BotReq = cXMLFile.FindDblAttrFromPairList(L, "BotReq", 0)
                        .BotProv = cXMLFile.FindDblAttrFromPairList(L, "BotProv", 0)
                    End With
                Case "SupportsDist"
                    SupportsDist = inFile.AttributesDouble(",")
                Case inEndTag : Exit Do
            End Select
        Loop
        ' Any clipped outline from earlier is replaced by the full strip area.
        Outline = StripArea()
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("ModelID", ModelID, inTabs + 1)
        ' These attribute names match the ones ReadFromXML looks up, with names and values paired
        ' by index.
        inFile.WriteAttributeLine("Pt1", inTabs + 1, New String() {"", "Dist", "X", "Y", "WLeft", "WRight"}, New Double() {0, Pt1.Dist, Pt1.X, Pt1.Y, Pt1.WLeft, Pt1.WRight})
        inFile.WriteAttributeLine("Pt2", inTabs + 1, New String() {"", "Dist", "X", "Y", "WLeft", "WRight"}, New Double() {0, Pt2.Dist, Pt2.X, Pt2.Y, Pt2.WLeft, Pt2.WRight})
        For I As Integer = 1 To RebarPoints.Count
            With RebarPoints.Items(I)
                inFile.WriteAttributeLine("AstPoint", inTabs + 1, New String() {"", "Dist", "TopReq", "TopProv", "BotReq", "BotProv"}, _
                                          New Double() {0, .Dist, .TopReq, .TopProv, .BotReq, .BotProv})
            End With
        Next
        ' Written only when set, as a comma-separated list that ReadFromXML splits on commas. Slot
        ' 0 is left out by Skip(1).
        If SupportsDist IsNot Nothing Then inFile.WriteValueLine("SupportsDist", String.Join(",", SupportsDist.Skip(1)), inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
