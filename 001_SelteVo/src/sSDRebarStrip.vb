Option Compare Text

''' <summary>
''' A design strip of the host model: its segments with the design rebar areas, its layer
''' (A/B), type (column/middle strip) and covers.
''' </summary>
Public Structure sSDRebarStrip
    Public ModelID As String
    Public IDName As String
    ''' <summary>
    ''' Parsed from the enum member name that WriteToXML writes; a name that fails to parse leaves
    ''' the field unchanged.
    ''' </summary>
    Public LayerID As RebarStripLayerTypes
    Public DesignType As SlabRegionTypes
    Public CoverTop As Double
    Public CoverBot As Double
    Public RebarFy As Double
    ''' <summary>
    ''' GetCLPline uses each segment's Pt1 and the last segment's Pt2, so consecutive segments are
    ''' expected to share ends.
    ''' </summary>
    Public Segments As sSDRebarStripSegments

    Public Function Duplicate() As sSDRebarStrip
        ' Assigning Me copies the value fields but would share the Segments array, so a new list
        ' is built. Segments still copy as structure values, so arrays inside them, such as
        ' SupportsDist, stay shared.
        Dim R As sSDRebarStrip = Me
        R.Segments = New sSDRebarStripSegments(0)
        For I As Integer = 1 To Segments.Count
            R.Segments.Add(Segments.Items(I))
        Next
        Return R
    End Function

    ''' <summary>
    ''' The strip's centre line through all segment ends.
    ''' </summary>
    Public Function GetCLPline() As sPolyLine2D
        Dim N As Integer = Segments.Count
        If N = 0 Then Return New sPolyLine2D(0)
        ' N segments give N + 1 points, with slot 0 unused. With 3 segments, points 1 to 3 are the
        ' segment starts and point 4 is the end of segment 3.
        Dim Pts(N + 1) As sPoint2D
        For I As Integer = 1 To N
            Pts(I) = Segments.Items(I).Pt1.ToPoint2D
        Next
        Pts(N + 1) = Segments.Items(N).Pt2.ToPoint2D
        Return New sPolyLine2D(Pts)
    End Function

    ''' <summary>
    ''' True when an end of the strip's centre line lies within inB or the line crosses its edge.
    ''' </summary>
    Public Function CheckCrossesBounds(ByVal inB As sBounds2D) As Boolean
        For I As Integer = 1 To Segments.Count
            Dim L As sLine2D = Segments.Items(I).GetCLine
            If inB.CheckPointInside(L.Pt1) Or inB.CheckPointInside(L.Pt2) Then Return True
            ' A segment with both ends outside can still pass through the box. Clipping the line
            ' by the bounds rectangle catches that case, and any piece left means the line
            ' crosses.
            Dim R As New sPolygon2D(New sRectangle2D(inB.MinX, inB.MinY, inB.Width, inB.Height))
            If R.GetLinesInside(L).Count > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Each segment's strip area, cut to the part over the slab outlines inSlabs.
    ''' </summary>
    Public Sub GenerateSegmentsOutline(ByVal inSlabs As sSDSlabOutlines)
        For I As Integer = 1 To Segments.Count
            Dim Full As sPolygon2D = Segments.Items(I).StripArea()
            ' Starts from the unclipped area with a best area of zero, so with no slabs or no
            ' overlap the full strip area is kept.
            Dim Best As sPolygon2D = Full
            Dim BestA As Double = 0
            For K As Integer = 1 To inSlabs.Count
                Dim P As sPolygons2D = Full.ClipPolygon(inSlabs.Items(K).MidPlane)
                For J As Integer = 1 To P.Count
                    ' Absolute area ignores vertex order. Only the largest single piece over all
                    ' slabs is kept: pieces of 2.0 and 5.5 give the 5.5 one.
                    If Math.Abs(P.Polygons(J).ComputeArea) > BestA Then BestA = Math.Abs(P.Polygons(J).ComputeArea) : Best = P.Polygons(J)
                Next
            Next
            Segments.Items(I).Outline = Best
        Next
    End Sub

    ''' <summary>
    ''' The range of required areas at the strip's points inside inB: X the bottom areas, Y the
    ''' top areas.
    ''' </summary>
    Public Function FindMaxAstBoundsInBounds(ByVal inB As sBounds2D) As sBounds2D
        Dim R As New sBounds2D(0)
        For I As Integer = 1 To Segments.Count
            Dim S As sSDRebarStripSegment = Segments.Items(I)
            Dim L As sLine2D = S.GetCLine
            For K As Integer = 1 To S.RebarPoints.Count
                ' Stations are measured along the whole strip, so subtracting Pt1.Dist gives the
                ' distance from this segment's start. Pt1.Dist 10 and a station of 12.5 give 2.5.
                Dim P As sPoint2D = L.GetPointAtDist(S.RebarPoints.Items(K).Dist - S.Pt1.Dist)
                If inB.CheckPointInside(P) Then
                    ' Each point adds a zero-size box at (BotReq, TopReq), so X spans the bottom
                    ' areas and Y the top areas. With no point inside, R stays as constructed.
                    R.Update(New sBounds2D(S.RebarPoints.Items(K).BotReq, S.RebarPoints.Items(K).TopReq, S.RebarPoints.Items(K).BotReq, S.RebarPoints.Items(K).TopReq))
                End If
            Next
        Next
        Return R
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Cleared so that a reused strip does not keep its old segments; the other fields change
        ' only when their tag appears.
        Segments = New sSDRebarStripSegments(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ModelID" : ModelID = inFile.ValString
                Case "IDName" : IDName = inFile.ValString
                Case "LayerID"
                    Try
                        LayerID = CType([Enum].Parse(GetType(RebarStripLayerTypes), inFile.ValString), RebarStripLayerTypes)
                    Catch ex As Exception
                    End Try
                Case "DesignType"
                    Try
                        DesignType = CType([Enum].Parse(GetType(SlabRegionTypes), inFile.ValString), SlabRegionTypes)
                    Catch ex As Exception
                    End Try
                Case "CoverTop" : CoverTop = inFile.ValDouble
                Case "CoverBot" : CoverBot = inFile.ValDouble
                Case "RebarFy" : RebarFy = inFile.ValDouble
                ' The segment reads up to its own end tag, so its nested ModelID line does not
                ' overwrite the strip's.
                Case "SDRebarStripSegment"
                    Dim S As New sSDRebarStripSegment
                    S.ReadFromXML(inFile, inFile.TagTextEnd)
                    Segments.Add(S)
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("ModelID", ModelID, inTabs + 1)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("LayerID", LayerID.ToString, inTabs + 1)
        inFile.WriteValueLine("DesignType", DesignType.ToString, inTabs + 1)
        inFile.WriteValueLine("CoverTop", cApp.DblToStr(CoverTop), inTabs + 1)
        inFile.WriteValueLine("CoverBot", cApp.DblToStr(CoverBot), inTabs + 1)
        inFile.WriteValueLine("RebarFy", cApp.DblToStr(RebarFy), inTabs + 1)
        For I As Integer = 1 To Segments.Count
            Segments.Items(I).WriteToXML(inFile, inTabs + 1, "SDRebarStripSegment")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
