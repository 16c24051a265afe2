Option Compare Text

''' <summary>
''' One rib of a waffle slab detailed on its own: its centre line in plan, section sizes and
''' covers, the top and bottom Ast profiles along it (taken from the design strips it lies in)
''' and the bars laid for their peaks (one sRebarExtentRib per peak, at the rib's start).
''' </summary>
Public Structure sDetailedRib
    ''' <summary>
    ''' Prefix of every bar ID that AddPeakBars builds, followed by "|Top" or "|Bot" and the peak
    ''' number.
    ''' </summary>
    Public IDName As String
    ''' <summary>
    ''' Centre line in plan; its LevelZ is the rib's bottom level, since SlabZLevel is set to LevelZ
    ''' plus Depth and the section's bottom is SlabZLevel minus Depth.
    ''' </summary>
    Public CLine As sLine2D
    Public Direction As Integer
    ''' <summary>
    ''' Width of slab a rib carries; the numerator of the rib's share of each strip's steel.
    ''' </summary>
    Public Spacing As Double
    Public Depth As Double
    Public TopW As Double
    Public BotW As Double
    ''' <summary>
    ''' Top of slab; set by ExtractProfileFromStrips, so call it before GenerateRebars, which places
    ''' the bars from it.
    ''' </summary>
    Public SlabZLevel As Double
    Public CoverTop As Double
    Public CoverBot As Double
    Public CoverSide As Double
    Public TopAstProf As sSDAstProfile
    Public BotAstProf As sSDAstProfile
    Public DetObj As cDetObjectSlab
    Public XMLTag As String

    ''' <summary>
    ''' The rib's share (Spacing over the strip width) of the required areas of every strip
    ''' segment running along the rib and containing its mid point, at the rib's stations.
    ''' </summary>
    Public Sub ExtractProfileFromStrips(ByVal inStrips As sSDRebarStrips)
        ' Stations run along CLine and profiles are rebuilt from zero on each call.
        SlabZLevel = CLine.LevelZ + Depth
        Dim L As Double = CLine.Length
        ' About one station per 12 units, never fewer than two. Example: L = 30 gives Ceiling(2.5)
        ' + 1 = 4 stations, at 0, 10, 20 and 30; L = 0 still gives two, both at 0.
        Dim N As Integer = Math.Max(2, CInt(Math.Ceiling(L / 12)) + 1)
        ReDim TopAstProf.Points(N)
        ReDim BotAstProf.Points(N)
        For I As Integer = 1 To N
            Dim D As Double = L * (I - 1) / (N - 1)
            TopAstProf.Points(I) = New sSDAstPoint(D, 0)
            BotAstProf.Points(I) = New sSDAstPoint(D, 0)
        Next
        Dim Mid As sPoint2D = CLine.GetMidPoint
        For S As Integer = 1 To inStrips.Count
            For G As Integer = 1 To inStrips.Items(S).Segments.Count
                Dim Sg As sSDRebarStripSegment = inStrips.Items(S).Segments.Items(G)
                Dim SL As sLine2D = Sg.GetCLine
                ' Full strip width at the segment's first point; zero or less, or a segment with
                ' no rebar points, is skipped, which also keeps the division below from being by
                ' zero.
                Dim W As Double = (Sg.Pt1.WLeft + Sg.Pt1.WRight)
                If W <= 0 OrElse Sg.RebarPoints.Count = 0 Then Continue For
                ' Only strips within about 5.7 degrees of the rib count (sine of the angle between
                ' them up to 0.1); a strip drawn the other way also passes, since the sine of 180
                ' degrees is zero.
                If Math.Abs(Math.Sin((SL.AngleDeg - CLine.AngleDeg) * Math.PI / 180)) > 0.1 Then Continue For
                ' A strip counts only if its area holds the rib's mid point, so a rib takes steel
                ' from the strips it lies in.
                If Not Sg.StripArea.CheckPointInside(Mid) Then Continue For
                Dim Tp As sSDAstProfile = Sg.RebarPoints.GetTopAstProfile
                Dim Bt As sSDAstProfile = Sg.RebarPoints.GetBotAstProfile
                For I As Integer = 1 To N
                    Dim P As sPoint2D = CLine.GetPointAtDist(TopAstProf.Points(I).Dist)
                    ' Station along the strip: the segment's start distance plus how far the rib
                    ' point, projected onto the strip line, lies from that line's start.
                    Dim X As Double = Sg.Pt1.Dist + SL.Pt1.DistanceFromPoint(SL.GetNormalProjectionPoint(P))
                    ' Sums over all matching strips. Example: strip Req 2.0, Spacing 3, W 12 adds
                    ' 0.5 at this station.
                    TopAstProf.Points(I).Req += Tp.GetAstPointForDist(X).Req * Spacing / W
                    BotAstProf.Points(I).Req += Bt.GetAstPointForDist(X).Req * Spacing / W
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Bars for each peak of the two profiles: the slab bar choice for the peak area, from the
    ''' peak's start to its end.
    ''' </summary>
    Public Function GenerateRebars() As FunctionResponse
        ' Peaks must be computed before bars are laid for them.
        TopAstProf.ComputePeaks()
        BotAstProf.ComputePeaks()
        AddPeakBars(TopAstProf, SlabZLevel - CoverTop, "Top")
        ' Bottom bars at the rib's bottom plus cover: SlabZLevel 100, Depth 20, CoverBot 1.5 gives
        ' 81.5.
        AddPeakBars(BotAstProf, SlabZLevel - Depth + CoverBot, "Bot")
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' ByRef so the extents stored in the peaks reach TopAstProf or BotAstProf.
    ''' </summary>
    Private Sub AddPeakBars(ByRef inProf As sSDAstProfile, ByVal inZ As Double, ByVal inTag As String)
        For I As Integer = 1 To inProf.Peaks.Count
            Dim Chk As RebarAstSelectionChecks
            ' The bar list for the peak's highest required area is read as 1-based: the first
            ' entry sets the bar, the upper bound the bar count.
            Dim Bars As String = cApp.RebarSet.GetSlabBarChoiceForAst(inProf.Peaks.Items(I).High.Req, Chk)
            Dim Lst() As String = cApp.RebarSet.ExpandBarListToArray(Bars)
            Dim E As New sRebarExtentRib
            If Lst IsNot Nothing AndAlso Lst.GetUpperBound(0) >= 1 Then
                E.Rebar = New sRebarShape(Lst(1), cApp.RebarSet.Dia(Lst(1)))
                E.BarsTotal = Lst.GetUpperBound(0)
            Else
                ' With no usable list, one bar of the set's first designation is used.
                E.Rebar = New sRebarShape(cApp.RebarSet.Desig(1), cApp.RebarSet.Dia(cApp.RebarSet.Desig(1)))
                E.BarsTotal = 1
            End If
            E.X1 = inProf.Peaks.Items(I).AtStart.Dist
            E.X2 = inProf.Peaks.Items(I).AtEnd.Dist
            E.X3 = E.X1
            E.X4 = E.X2
            ' A straight bar cut at both ends, as long as the peak.
            E.Rebar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, E.X2 - E.X1)
            ' Example: IDName "R5", third top peak gives "R5|Top003".
            E.IDName = IDName & "|" & inTag & I.ToString("000")
            E.XMLTag = "RebarExtentRib"
            E.ExtType = "Rib"
            E.Alive = True
            ' Origin at the rib's start point and bar level, turned to the rib's angle, so X1 and
            ' X2 are distances along CLine from Pt1.
            E.SetDistances(CLine.Pt1.X, CLine.Pt1.Y, inZ)
            E.SetRotations(0, 0, CLine.AngleDeg)
            ' Replaces any earlier extents of the peak, so running GenerateRebars again does not
            ' add a second set.
            inProf.Peaks.Items(I).BarExts = New sRebarExtents(0)
            inProf.Peaks.Items(I).BarExts.Add(E)
        Next
    End Sub

    ''' <summary>
    ''' Each rib bar of the profile's peaks as a plan line between its stations on CLine, at the
    ''' bar's level.
    ''' </summary>
    Private Function GetBars(ByVal inProf As sSDAstProfile) As sRebarShapeClines
        Dim R As New sRebarShapeClines(0)
        For I As Integer = 1 To inProf.Peaks.Count
            Dim E As sRebarExtents = inProf.Peaks.Items(I).BarExts
            For K As Integer = 1 To E.Count
                If TypeOf E.Items(K) Is sRebarExtentRib Then
                    Dim X As sRebarExtentRib = CType(E.Items(K), sRebarExtentRib)
                    Dim L As New sLine2D(CLine.GetPointAtDist(X.X1), CLine.GetPointAtDist(X.X2))
                    L.LevelZ = X.Origin.Point.Z
                    R.Add(New sRebarShapeCline(L, X.Rebar))
                End If
            Next
        Next
        Return R
    End Function

    Public Function GetAllTopBars() As sRebarShapeClines
        Return GetBars(TopAstProf)
    End Function

    Public Function GetAllBotBars() As sRebarShapeClines
        Return GetBars(BotAstProf)
    End Function

    ''' <summary>
    ''' Where inLine cuts the rib: a callout of the top and bottom bars passing there, at the
    ''' station along inLine.
    ''' </summary>
    Public Function GetRebarCallOutsInSection(ByVal inLine As sLine2D, ByVal inDispTag As String) As sLineDotCalls
        Dim Pts() As sPoint2D = Nothing
        Dim L As New List(Of sLineDotCall)
        ' With no crossing the result is empty.
        If inLine.CheckIntersectionWithLine(CLine, Pts) = LineLineChecks.Intersect Then
            ' X places the callout along the cut; D finds which bars pass at the crossing.
            Dim X As Double = inLine.Pt1.DistanceFromPoint(Pts(1))
            Dim D As Double = CLine.Pt1.DistanceFromPoint(Pts(1))
            For Each Pr As sSDAstProfile In New sSDAstProfile() {TopAstProf, BotAstProf}
                For I As Integer = 1 To Pr.Peaks.Count
                    Dim E As sRebarExtents = Pr.Peaks.Items(I).BarExts
                    For K As Integer = 1 To E.Count
                        If TypeOf E.Items(K) Is sRebarExtentRib Then
                            Dim Ex As sRebarExtentRib = CType(E.Items(K), sRebarExtentRib)
                            ' Inclusive ends: a cut exactly at a bar's end still calls it.
                            If D >= Ex.X1 And D <= Ex.X2 Then
                                Dim C As New sCallOut2D(Ex.BarsTotal.ToString & "-" & cAppDet.GenerateRebarCall(Ex.BarMark, Ex.BarDesig, Ex.BarPlace), X, Ex.Origin.Point.Z, 6, 6)
                                C.DispTag = inDispTag
                                L.Add(New sLineDotCall(C, New sPolyLines2D(0)))
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Copies the list into the 1-based collection; an empty list gives Count zero.
        Dim R As New sLineDotCalls(L.Count)
        For I As Integer = 1 To L.Count
            R.Items(I) = L(I - 1)
        Next
        Return R
    End Function

    ''' <summary>
    ''' For a cut along the rib (within 10 degrees and inVDepth of it): each bar as a line in the
    ''' elevation with its callout at inCallFact along it.
    ''' </summary>
    Public Function GetRebarCallOutsInElevation(ByVal inLine As sLine2D, ByVal inVDepth As Double, ByVal inDispTag As String, _
                                                ByVal inCallFact As Double, ByVal inDx As Double, ByVal inDy As Double) As sLineDotCalls
        Dim L As New List(Of sLineDotCall)
        ' Sine of the angle between cut and rib, so a cut drawn either way along the rib passes.
        Dim A As Double = Math.Abs(Math.Sin((inLine.AngleDeg - CLine.AngleDeg) * Math.PI / 180))
        If A < Math.Sin(10 * Math.PI / 180) AndAlso CLine.GetMidPoint.DistanceFromLine(inLine) <= inVDepth Then
            ' Station on the cut line of the rib's start; bar stations are added to it to place
            ' them in the elevation.
            Dim X0 As Double = inLine.Pt1.DistanceFromPoint(inLine.GetNormalProjectionPoint(CLine.Pt1))
            For Each Pr As sSDAstProfile In New sSDAstProfile() {TopAstProf, BotAstProf}
                For I As Integer = 1 To Pr.Peaks.Count
                    Dim E As sRebarExtents = Pr.Peaks.Items(I).BarExts
                    For K As Integer = 1 To E.Count
                        If TypeOf E.Items(K) Is sRebarExtentRib Then
                            Dim Ex As sRebarExtentRib = CType(E.Items(K), sRebarExtentRib)
                            Dim Z As Double = Ex.Origin.Point.Z
                            Dim P As New sPolyLines2D(1)
                            P.Item(1) = New sPolyLine2D(New sLine2D(X0 + Ex.X1, Z, X0 + Ex.X2, Z))
                            P.AssignDispTag(inDispTag)
                            ' Callout at inCallFact of the bar's length from its start: X1 = 10,
                            ' X2 = 50, inCallFact 0.25 gives X0 + 20.
                            Dim C As New sCallOut2D(Ex.BarsTotal.ToString & "-" & cAppDet.GenerateRebarCall(Ex.BarMark, Ex.BarDesig, Ex.BarPlace), _
                                                    X0 + Ex.X1 + inCallFact * (Ex.X2 - Ex.X1), Z, inDx, inDy)
                            L.Add(New sLineDotCall(C, P))
                        End If
                    Next
                Next
            Next
        End If
        Dim R As New sLineDotCalls(L.Count)
        For I As Integer = 1 To L.Count
            R.Items(I) = L(I - 1)
        Next
        Return R
    End Function

    ''' <summary>
    ''' Adds the rib's cross-section (TopW at the slab soffit to BotW at the bottom) where inLine
    ''' cuts it, at the station along inLine.
    ''' </summary>
    Public Sub AddSectionToPolygons(ByVal inLine As sLine2D, ByRef inPgs As sPolygons2D)
        Dim Pts() As sPoint2D = Nothing
        ' A cut that misses the rib adds nothing.
        If inLine.CheckIntersectionWithLine(CLine, Pts) <> LineLineChecks.Intersect Then Exit Sub
        Dim X As Double = inLine.Pt1.DistanceFromPoint(Pts(1))
        Dim Zb As Double = SlabZLevel - Depth
        ' Slot 0 is left unused; points run bottom-left, bottom-right, top-right, top-left.
        Dim P(4) As sPoint2D
        P(1) = New sPoint2D(X - BotW / 2, Zb)
        P(2) = New sPoint2D(X + BotW / 2, Zb)
        P(3) = New sPoint2D(X + TopW / 2, SlabZLevel)
        P(4) = New sPoint2D(X - TopW / 2, SlabZLevel)
        Dim Pg As New sPolygon2D(P)
        Pg.DispTag = RCDetViewItems.SlabXS.ToString
        inPgs.Add(Pg)
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        ' An empty tag falls back to "DetailedRib".
        If XMLTag = "" Then XMLTag = "DetailedRib"
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        ' The leading blank name and 0 fill slot 0, matching the 1-based lists used elsewhere.
        inFile.WriteAttributeLine("Dims", inTabs + 1, New String() {"", "Direction", "Spacing", "Depth", "TopW", "BotW", "SlabZLevel", "CoverTop", "CoverBot", "CoverSide"}, _
                                  New Double() {0, Direction, Spacing, Depth, TopW, BotW, SlabZLevel, CoverTop, CoverBot, CoverSide})
        ' Tag set so ReadFromXML's "CLine" case finds the node.
        CLine.XMLTag = "CLine"
        CLine.WriteToXML(inFile, inTabs + 1)
        ' Each profile is wrapped in a named node that ReadFromXML matches on.
        inFile.WriteNodeStart("TopAstProf", inTabs + 1)
        TopAstProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("TopAstProf", inTabs + 1)
        inFile.WriteNodeStart("BotAstProf", inTabs + 1)
        BotAstProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("BotAstProf", inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Reads until inEndTag; unknown tags are skipped and fields not found keep their current
        ' values.
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Dims"
                    Dim L() As String = inFile.AttributesPairString(",")
                    ' Missing Direction reads as 1; the other sizes as 0.
                    Direction = CInt(cXMLFile.FindDblAttrFromPairList(L, "Direction", 1))
                    Spacing = cXMLFile.FindDblAttrFromPairList(L, "Spacing", 0)
                    Depth = cXMLFile.FindDblAttrFromPairList(L, "Depth", 0)
                    TopW = cXMLFile.FindDblAttrFromPairList(L, "TopW", 0)
                    BotW = cXMLFile.FindDblAttrFromPairList(L, "BotW", 0)
                    SlabZLevel = cXMLFile.FindDblAttrFromPairList(L, "SlabZLevel", 0)
                    CoverTop = cXMLFile.FindDblAttrFromPairList(L, "CoverTop", 0)
                    CoverBot = cXMLFile.FindDblAttrFromPairList(L, "CoverBot", 0)
                    CoverSide = cXMLFile.FindDblAttrFromPairList(L, "CoverSide", 0)
                Case "CLine" : CLine.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "TopAstProf" : TopAstProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "BotAstProf" : BotAstProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
