Option Compare Text

''' <summary>
''' What the detail regions of a mat strip (sDetailRegionMat) and of a slab strip (sDetailRegionSlab) share:
''' their quads, the provided areas from the quads' bars and their XML. The region's fields come in as
''' arguments, ByRef where they change, as a Structure cannot hand itself over to be changed.
''' </summary>
Friend Module modDetailRegion

    ''' <summary>
    ''' The quads of one face of a detail region (sDetailRegionMat, sDetailRegionSlab): one quad for each run
    ''' of mesh pieces at the same level along the strip, across the strip's full width; runs shorter than
    ''' inMinW are left out. Each quad takes its part of the Ast profile with its peaks; its corners 1-2 are
    ''' at the run's start and 3-4 at its end (sDetailTrapezoid takes its centre line from them), and its
    ''' bars sit the cover in from its face.
    ''' </summary>
    Friend Function MakeRegionQuads(ByVal inPgs As sPolygons2D, ByVal inProf As sSDAstProfile, ByVal inLoc As SurfaceLocations, _
                                    ByVal inMinW As Double, ByVal inCovT As Double, ByVal inCovB As Double, ByRef inOLine As sPolygon2D, _
                                    ByRef inSlabPart As sSDSlabPortion, ByVal inIDName As String, ByVal inLayerID As RebarStripLayerTypes, _
                                    ByVal inStripID As Integer, ByVal inSegmentID As Integer, ByVal inDetObj As cDetObjectSlab, _
                                    ByVal inRegionType As SlabRegionTypes) As sDetailTrapezoids
        ' Quads are collected into this 1-based list and returned in order along the strip, left
        ' to right.
        Dim R As New sDetailTrapezoids(0)
        Dim OB As New sBounds2D(0)
        ' The outline's bounds give every quad its full width across the strip (MinY to MaxY);
        ' runs are measured along X only.
        inOLine.UpdateBounds(OB)
        Dim Runs As New List(Of Double())
        If inPgs.Count = 0 Then
            ' With no mesh pieces, one run covers the whole outline length at level 0.
            Runs.Add(New Double() {OB.MinX, OB.MaxX, 0})
        Else
            Dim Pcs As New List(Of Double())
            For I As Integer = 1 To inPgs.Count
                Dim B As New sBounds2D(0)
                inPgs.Polygons(I).UpdateBounds(B)
                ' Each mesh piece becomes {start X, end X, level Z}, the same layout a run uses.
                Pcs.Add(New Double() {B.MinX, B.MaxX, inPgs.Polygons(I).LevelZ})
            Next
            ' Sorting by start X lets runs be built in one left-to-right pass.
            Pcs.Sort(Function(A, B) A(0).CompareTo(B(0)))
            For Each P As Double() In Pcs
                ' A piece joins the last run when it is at the same level and starts no more than
                ' 0.001 past that run's end. For example, run {0, 2, 0} and piece {1.9995, 3, 0}
                ' become run {0, 3, 0}.
                If Runs.Count > 0 AndAlso cApp.IsEqual(Runs(Runs.Count - 1)(2), P(2)) AndAlso P(0) <= Runs(Runs.Count - 1)(1) + 0.001 Then
                    Runs(Runs.Count - 1)(1) = Math.Max(Runs(Runs.Count - 1)(1), P(1))
                ElseIf Runs.Count = 0 OrElse P(0) >= Runs(Runs.Count - 1)(1) - 0.001 Then
                    ' The piece's own array becomes the run, so later merges extend it in place.
                    Runs.Add(P)
                End If
            Next
        End If
        Dim Thk As Double = 0
        ' Both slab thickness ends come from the first slab of the portion; with no slabs they
        ' stay 0.
        If inSlabPart.Slabs.Count > 0 Then Thk = inSlabPart.Slabs.Items(1).Thickness
        Dim Q As Integer = 0
        For Each Rn As Double() In Runs
            ' Runs shorter than inMinW make no quad, and Q counts only kept quads, so quad numbers
            ' have no gaps.
            If Rn(1) - Rn(0) >= inMinW Then
                Q += 1
                ' Slot 0 is the unused first point of the 1-based list. Points 1 to 5 close the
                ' rectangle: 1 at (start, MinY), 2 at (start, MaxY), 3 at (end, MaxY), 4 at (end,
                ' MinY), and 5 repeats 1.
                Dim Pg As New sPolygon2D(New sPoint2D() {New sPoint2D, New sPoint2D(Rn(0), OB.MinY), New sPoint2D(Rn(0), OB.MaxY),
                                                         New sPoint2D(Rn(1), OB.MaxY), New sPoint2D(Rn(1), OB.MinY), New sPoint2D(Rn(0), OB.MinY)})
                Pg.LevelZ = Rn(2)
                Dim QB As New sBounds2D(0)
                Pg.UpdateBounds(QB)
                ' The ID joins the region name, the quad number padded to three digits and the
                ' face name, e.g. "R1|Q002Top".
                Dim T As New sDetailTrapezoid(inIDName & "|Q" & Q.ToString("000") & inLoc.ToString, Pg, QB, inLoc, inLayerID, inCovT, inCovB)
                T.StripID = inStripID
                T.SegID = inSegmentID
                T.QuadID = Q
                T.DetObj = inDetObj
                T.RegionType = inRegionType
                T.SlabZLevel = Rn(2)
                ' Top bars sit inCovT below the face, hence the negative offset; bottom bars sit
                ' inCovB above it.
                T.BarOffset = If(inLoc = SurfaceLocations.Top, -inCovT, inCovB)
                T.SlabTStart = Thk
                T.SlabTEnd = Thk
                ' Each quad starts with an empty bar line list.
                T.BarLines = New sRebarShapeClines(0)
                ' The quad takes only the part of the Ast profile between its run's start and end.
                T.AstProf = inProf.GetPortion(Rn(0), Rn(1))
                R.Add(T)
            End If
        Next
        ' Neighbours that touch with no gap are marked QuadSame at the shared edge; other edges
        ' keep their default type. For example, if quad 1 ends at X=3 and quad 2 starts at X=3,
        ' quad 1 gets ContAtEnd and quad 2 gets ContAtStart.
        For K As Integer = 1 To R.Count
            If K > 1 AndAlso cApp.IsEqual(R.Items(K - 1).Bounds.MaxX, R.Items(K).Bounds.MinX) Then R.Items(K).ContAtStart = DetQuadEdgeTypes.QuadSame
            If K < R.Count AndAlso cApp.IsEqual(R.Items(K + 1).Bounds.MinX, R.Items(K).Bounds.MaxX) Then R.Items(K).ContAtEnd = DetQuadEdgeTypes.QuadSame
        Next
        Return R
    End Function

    ''' <summary>
    ''' Each top quad, then each bottom quad, builds its own bars. The result is always OK, whatever
    ''' the quads do.
    ''' </summary>
    Friend Function GenerateQuadRebars(ByRef inTop As sDetailTrapezoids, ByRef inBot As sDetailTrapezoids) As FunctionResponse
        For I As Integer = 1 To inTop.Count
            inTop.Items(I).GenerateRebars()
        Next
        For I As Integer = 1 To inBot.Count
            inBot.Items(I).GenerateRebars()
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Recomputes the provided area at each profile point from the bars of all given quads and
    ''' overwrites Prov. Only sRebarExtentStrip extents count, and a point that no strip covers gets
    ''' 0.
    ''' </summary>
    Friend Sub UpdateProvidedFromQuads(ByRef inProf As sSDAstProfile, ByVal inQuads As sDetailTrapezoids)
        For I As Integer = 1 To inProf.Count
            Dim X As Double = inProf.Points(I).Dist
            Dim A As Double = 0
            For Q As Integer = 1 To inQuads.Count
                With inQuads.Items(Q)
                    For P As Integer = 1 To .AstProf.Peaks.Count
                        Dim E As sRebarExtents = .AstProf.Peaks.Items(P).BarExts
                        For K As Integer = 1 To E.Count
                            ' Areas from every quad and peak are added, so bars from overlapping
                            ' quads at the same X are summed.
                            If TypeOf E.Items(K) Is sRebarExtentStrip Then A += StripAstAt(CType(E.Items(K), sRebarExtentStrip), X)
                        Next
                    Next
                End With
            Next
            inProf.Points(I).Prov = A
        Next
    End Sub

    ''' <summary>
    ''' Bar ranges are stored relative to the extent's centre line start, so they are shifted by X0
    ''' before the test. Both range ends count as covered.
    ''' </summary>
    Private Function StripAstAt(ByVal inExt As sRebarExtentStrip, ByVal inX As Double) As Double
        Dim X0 As Double = inExt.CLine.Pt1.X
        Dim N As Integer = inExt.NumbBarsTot
        ' A second bar exists only when its range has positive length and the first bar takes less
        ' than 100 percent.
        Dim HasBar2 As Boolean = inExt.Bar2X2 > inExt.Bar2X1 And inExt.Bar1Perc < 100
        ' The second bar gets half the bars, rounded down, and the first bar gets the rest. For
        ' example, N=7 gives N2=3 and 4 first bars.
        Dim N2 As Integer = If(HasBar2, N \ 2, 0)
        Dim A As Double = 0
        ' With X0=10 and a first-bar range of 0 to 5, any X from 10 to 15 adds (N - N2) times the
        ' bar area.
        If inX >= X0 + inExt.Bar1X1 And inX <= X0 + inExt.Bar1X2 Then A += (N - N2) * cApp.RebarSet.Area(inExt.Rebar1.Desig)
        If HasBar2 AndAlso inX >= X0 + inExt.Bar2X1 And inX <= X0 + inExt.Bar2X2 Then A += N2 * cApp.RebarSet.Area(inExt.Rebar2.Desig)
        Return A
    End Function

    ''' <summary>
    ''' Quads are paired by position. New quads beyond the previous count keep their own settings,
    ''' and extra previous quads are ignored.
    ''' </summary>
    Friend Function SynchoriseQuads(ByRef inTop As sDetailTrapezoids, ByRef inBot As sDetailTrapezoids, ByVal inPrevTop As sDetailTrapezoids, _
                                    ByVal inPrevBot As sDetailTrapezoids) As FunctionResponse
        For I As Integer = 1 To Math.Min(inTop.Count, inPrevTop.Count)
            inTop.Items(I).SynchoriseWithPrevious(inPrevTop.Items(I))
        Next
        For I As Integer = 1 To Math.Min(inBot.Count, inPrevBot.Count)
            inBot.Items(I).SynchoriseWithPrevious(inPrevBot.Items(I))
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Writes the region as one inTag node in the order ReadDetailRegion reads back. Always returns
    ''' True.
    ''' </summary>
    Friend Function WriteDetailRegion(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String, ByVal inIDName As String, ByVal inCaption As String, _
                                      ByVal inStripID As Integer, ByVal inSegmentID As Integer, ByVal inStripModelID As Integer, ByVal inLayerID As RebarStripLayerTypes, _
                                      ByVal inRegionType As SlabRegionTypes, ByRef inCLOrginal As sLine2D, ByRef inOLine As sPolygon2D, ByRef inTopProf As sSDAstProfile, _
                                      ByRef inBotProf As sSDAstProfile, ByRef inTopQuads As sDetailTrapezoids, ByRef inBotQuads As sDetailTrapezoids) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("IDName", inIDName, inTabs + 1)
        inFile.WriteValueLine("Caption", inCaption, inTabs + 1)
        inFile.WriteValueLine("StripID", inStripID.ToString, inTabs + 1)
        inFile.WriteValueLine("SegmentID", inSegmentID.ToString, inTabs + 1)
        inFile.WriteValueLine("StripModelID", inStripModelID.ToString, inTabs + 1)
        inFile.WriteValueLine("LayerID", inLayerID.ToString, inTabs + 1)
        inFile.WriteValueLine("RegionType", inRegionType.ToString, inTabs + 1)
        ' The tag is set on the caller's line, since it comes in ByRef, and stays set after the
        ' write.
        inCLOrginal.XMLTag = "CLOrginal"
        inCLOrginal.WriteToXML(inFile, inTabs + 1)
        inOLine.XMLTag = "OLine"
        inOLine.WriteToXML(inFile, inTabs + 1)
        ' Profiles are wrapped in their own TopProf and BotProf nodes, because the read side
        ' selects them by these tags.
        inFile.WriteNodeStart("TopProf", inTabs + 1)
        inTopProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("TopProf", inTabs + 1)
        inFile.WriteNodeStart("BotProf", inTabs + 1)
        inBotProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("BotProf", inTabs + 1)
        inTopQuads.WriteToXML(inFile, inTabs + 1, "TopQuads")
        inBotQuads.WriteToXML(inFile, inTabs + 1, "BotQuads")
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Tags are taken in any order until inEndTag or the end of the file. A value with no tag in
    ''' the file keeps what the caller passed in.
    ''' </summary>
    Friend Function ReadDetailRegion(ByRef inFile As cXMLFile, ByVal inEndTag As String, ByRef ioIDName As String, ByRef ioCaption As String, _
                                     ByRef ioStripID As Integer, ByRef ioSegmentID As Integer, ByRef ioStripModelID As Integer, ByRef ioLayerID As RebarStripLayerTypes, _
                                     ByRef ioRegionType As SlabRegionTypes, ByRef ioCLOrginal As sLine2D, ByRef ioCLine As sLine2D, ByRef ioOLine As sPolygon2D, _
                                     ByRef ioTopProf As sSDAstProfile, ByRef ioBotProf As sSDAstProfile, ByRef ioTopQuads As sDetailTrapezoids, _
                                     ByRef ioBotQuads As sDetailTrapezoids) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : ioIDName = inFile.ValString
                Case "Caption" : ioCaption = inFile.ValString
                Case "StripID" : ioStripID = inFile.ValInteger
                Case "SegmentID" : ioSegmentID = inFile.ValInteger
                Case "StripModelID" : ioStripModelID = inFile.ValInteger
                Case "LayerID"
                    Try
                        ' A LayerID that is not a name of the enum leaves ioLayerID unchanged.
                        ioLayerID = CType([Enum].Parse(GetType(RebarStripLayerTypes), inFile.ValString), RebarStripLayerTypes)
                    Catch ex As Exception
                    End Try
                Case "RegionType"
                    Try
                        ioRegionType = CType([Enum].Parse(GetType(SlabRegionTypes), inFile.ValString), SlabRegionTypes)
                    Catch ex As Exception
                    End Try
                Case "CLOrginal"
                    ioCLOrginal.ReadFromXML(inFile, inFile.TagTextEnd)
                    ' No separate centre line tag is read; CLine is set from the original line.
                    ioCLine = ioCLOrginal
                Case "OLine"
                    ' OLine is replaced by an empty polygon before reading, so none of the
                    ' caller's points are kept.
                    ioOLine = New sPolygon2D(0)
                    ioOLine.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "TopProf" : ioTopProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "BotProf" : ioBotProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "TopQuads" : ioTopQuads.ReadFromXML(inFile, inFile.TagTextEnd, "DetailTrapezoid")
                Case "BotQuads" : ioBotQuads.ReadFromXML(inFile, inFile.TagTextEnd, "DetailTrapezoid")
                ' Leaves the loop; any tag not listed here is skipped.
                Case inEndTag : Exit Do
            End Select
        Loop
        ' Returns True even when the end of the file comes before inEndTag.
        Return True
    End Function

End Module
