Option Compare Text

''' <summary>
''' The detail region of one design strip segment of a slab: the strip area, its part of the
''' slab, its Ast profiles and the top and bottom detail quads with their bars.
''' Move and Rotate put the region (outline, centre line, slab part) into the strip's local frame
''' (centre line from the origin along +X) before its quads are made; CLOrginal keeps the
''' centre line in plan.
''' </summary>
Public Structure sDetailRegionSlab
    Public IDName As String
    Public Caption As String
    Public DetObj As cDetObjectSlab
    Public CLOrginal As sLine2D
    Public CLine As sLine2D
    Public OLine As sPolygon2D
    Public SlabPart As sSDSlabPortion
    Public TopProf As sSDAstProfile
    Public BotProf As sSDAstProfile
    Public TopQuads As sDetailTrapezoids
    Public BotQuads As sDetailTrapezoids
    Public TopPgs As sPolygons2D
    Public BotPgs As sPolygons2D
    Public Cols As sSDRCColumns
    Public SupDistModel() As Double
    Public StripID As Integer
    Public SegmentID As Integer
    Public StripModelID As Integer
    Public LayerID As RebarStripLayerTypes
    Public RegionType As SlabRegionTypes
    Public XMLTag As String

    Public Sub New(ByVal inID As String, ByVal inType As SlabRegionTypes, ByVal inLayerID As RebarStripLayerTypes)
        IDName = inID
        RegionType = inType
        LayerID = inLayerID
        Cols = New sSDRCColumns(0)
        TopQuads = New sDetailTrapezoids(0)
        BotQuads = New sDetailTrapezoids(0)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        OLine.Move(inDx, inDy)
        CLine.Move(inDx, inDy)
        SlabPart.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double)
        OLine.Rotate(inAngle)
        CLine.Rotate(inAngle)
        SlabPart.Rotate(inAngle)
    End Sub

    ''' <summary>
    ''' Makes the top and bottom quads: one quad for each run of mesh pieces at the same level
    ''' along the strip, across the strip's full width. Runs shorter than inMinW are left out.
    ''' Each quad takes its part of the Ast profile with its peaks.
    ''' </summary>
    Public Sub GenerateDetQuads(ByVal inStrID As Integer, ByVal inSegID As Integer, ByVal inMinW As Double, ByVal inMinH As Double, ByVal inCovT As Double, ByVal inCovB As Double, ByVal inPlanes() As sObjectsAtZPlane)
        TopQuads = MakeQuads(TopPgs, TopProf, SurfaceLocations.Top, inMinW, inCovT, inCovB)
        BotQuads = MakeQuads(BotPgs, BotProf, SurfaceLocations.Bottom, inMinW, inCovT, inCovB)
    End Sub

    Private Function MakeQuads(ByVal inPgs As sPolygons2D, ByVal inProf As sSDAstProfile, ByVal inLoc As SurfaceLocations, _
                               ByVal inMinW As Double, ByVal inCovT As Double, ByVal inCovB As Double) As sDetailTrapezoids
        Dim R As New sDetailTrapezoids(0)
        Dim OB As New sBounds2D(0)
        OLine.UpdateBounds(OB)
        Dim Runs As New List(Of Double())
        If inPgs.Count = 0 Then
            Runs.Add(New Double() {OB.MinX, OB.MaxX, 0})
        Else
            Dim Pcs As New List(Of Double())
            For I As Integer = 1 To inPgs.Count
                Dim B As New sBounds2D(0)
                inPgs.Polygons(I).UpdateBounds(B)
                Pcs.Add(New Double() {B.MinX, B.MaxX, inPgs.Polygons(I).LevelZ})
            Next
            Pcs.Sort(Function(A, B) A(0).CompareTo(B(0)))
            For Each P As Double() In Pcs
                If Runs.Count > 0 AndAlso cApp.IsEqual(Runs(Runs.Count - 1)(2), P(2)) AndAlso P(0) <= Runs(Runs.Count - 1)(1) + 0.001 Then
                    Runs(Runs.Count - 1)(1) = Math.Max(Runs(Runs.Count - 1)(1), P(1))
                ElseIf Runs.Count = 0 OrElse P(0) >= Runs(Runs.Count - 1)(1) - 0.001 Then
                    Runs.Add(P)
                End If
            Next
        End If
        Dim Thk As Double = 0
        If SlabPart.Slabs.Count > 0 Then Thk = SlabPart.Slabs.Items(1).Thickness
        Dim Q As Integer = 0
        For Each Rn As Double() In Runs
            If Rn(1) - Rn(0) >= inMinW Then
                Q += 1
                Dim Pg As New sPolygon2D(New sRectangle2D(Rn(0), OB.MinY, Rn(1) - Rn(0), OB.Height))
                Pg.LevelZ = Rn(2)
                Dim QB As New sBounds2D(0)
                Pg.UpdateBounds(QB)
                Dim T As New sDetailTrapezoid(IDName & "|Q" & Q.ToString("000") & inLoc.ToString, Pg, QB, inLoc, LayerID, inCovT, inCovB)
                T.StripID = StripID
                T.SegID = SegmentID
                T.QuadID = Q
                T.DetObj = DetObj
                T.RegionType = RegionType
                T.SlabZLevel = Rn(2)
                T.SlabTStart = Thk
                T.SlabTEnd = Thk
                T.BarLines = New sRebarShapeClines(0)
                T.AstProf = inProf.GetPortion(Rn(0), Rn(1))
                R.Add(T)
            End If
        Next
        For K As Integer = 1 To R.Count
            If K > 1 AndAlso cApp.IsEqual(R.Items(K - 1).Bounds.MaxX, R.Items(K).Bounds.MinX) Then R.Items(K).ContAtStart = DetQuadEdgeTypes.QuadSame
            If K < R.Count AndAlso cApp.IsEqual(R.Items(K + 1).Bounds.MinX, R.Items(K).Bounds.MaxX) Then R.Items(K).ContAtEnd = DetQuadEdgeTypes.QuadSame
        Next
        Return R
    End Function

    ''' <summary>
    ''' Lays the bars of every quad for its peaks.
    ''' </summary>
    Public Function GenerateRebars() As FunctionResponse
        For I As Integer = 1 To TopQuads.Count
            TopQuads.Items(I).GenerateRebars()
        Next
        For I As Integer = 1 To BotQuads.Count
            BotQuads.Items(I).GenerateRebars()
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The provided area at every station of the top and bottom profiles: the bars of the quads'
    ''' extents that pass the station.
    ''' </summary>
    Public Sub UpdateProvidedProfile()
        UpdateProvided(TopProf, TopQuads)
        UpdateProvided(BotProf, BotQuads)
    End Sub

    Private Shared Sub UpdateProvided(ByRef inProf As sSDAstProfile, ByVal inQuads As sDetailTrapezoids)
        For I As Integer = 1 To inProf.Count
            Dim X As Double = inProf.Points(I).Dist
            Dim A As Double = 0
            For Q As Integer = 1 To inQuads.Count
                With inQuads.Items(Q)
                    For P As Integer = 1 To .AstProf.Peaks.Count
                        Dim E As sRebarExtents = .AstProf.Peaks.Items(P).BarExts
                        For K As Integer = 1 To E.Count
                            If TypeOf E.Items(K) Is sRebarExtentStrip Then A += StripAstAt(CType(E.Items(K), sRebarExtentStrip), X)
                        Next
                    Next
                End With
            Next
            inProf.Points(I).Prov = A
        Next
    End Sub

    Private Shared Function StripAstAt(ByVal inExt As sRebarExtentStrip, ByVal inX As Double) As Double
        Dim X0 As Double = inExt.CLine.Pt1.X
        Dim N As Integer = inExt.NumbBarsTot
        Dim HasBar2 As Boolean = inExt.Bar2X2 > inExt.Bar2X1 And inExt.Bar1Perc < 100
        Dim N2 As Integer = If(HasBar2, N \ 2, 0)
        Dim A As Double = 0
        If inX >= X0 + inExt.Bar1X1 And inX <= X0 + inExt.Bar1X2 Then A += (N - N2) * cApp.RebarSet.Area(inExt.Rebar1.Desig)
        If HasBar2 AndAlso inX >= X0 + inExt.Bar2X1 And inX <= X0 + inExt.Bar2X2 Then A += N2 * cApp.RebarSet.Area(inExt.Rebar2.Desig)
        Return A
    End Function

    ''' <summary>
    ''' Takes the bar extents of the matching quads of the previous detailing.
    ''' </summary>
    Public Function SynchoriseWithPrevious(ByVal inPrev As sDetailRegionSlab) As FunctionResponse
        For I As Integer = 1 To Math.Min(TopQuads.Count, inPrev.TopQuads.Count)
            TopQuads.Items(I).SynchoriseWithPrevious(inPrev.TopQuads.Items(I))
        Next
        For I As Integer = 1 To Math.Min(BotQuads.Count, inPrev.BotQuads.Count)
            BotQuads.Items(I).SynchoriseWithPrevious(inPrev.BotQuads.Items(I))
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Adds the rib bars of a waffle region that run along this strip to the provided areas.
    ''' </summary>
    Public Sub UpdateProvidedProfileFromWaffles(ByVal inWaffle As sDetailRegionWaffle)
        UpdateProvidedProfile()
        For R As Integer = 1 To inWaffle.Ribs.Count
            Dim Rib As sDetailedRib = inWaffle.Ribs.Items(R)
            If Math.Abs(Math.Sin((Rib.CLine.AngleDeg - CLOrginal.AngleDeg) * Math.PI / 180)) < 0.1 Then
                AddRibAst(TopProf, Rib.TopAstProf)
                AddRibAst(BotProf, Rib.BotAstProf)
            End If
        Next
    End Sub

    Private Shared Sub AddRibAst(ByRef inProf As sSDAstProfile, ByVal inRib As sSDAstProfile)
        For I As Integer = 1 To inProf.Count
            inProf.Points(I).Prov += inRib.GetAstPointForDist(inProf.Points(I).Dist).Prov
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        If XMLTag = "" Then XMLTag = "DetailRegionSlab"
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("StripID", StripID.ToString, inTabs + 1)
        inFile.WriteValueLine("SegmentID", SegmentID.ToString, inTabs + 1)
        inFile.WriteValueLine("StripModelID", StripModelID.ToString, inTabs + 1)
        inFile.WriteValueLine("LayerID", LayerID.ToString, inTabs + 1)
        inFile.WriteValueLine("RegionType", RegionType.ToString, inTabs + 1)
        CLOrginal.XMLTag = "CLOrginal"
        CLOrginal.WriteToXML(inFile, inTabs + 1)
        OLine.XMLTag = "OLine"
        OLine.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeStart("TopProf", inTabs + 1)
        TopProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("TopProf", inTabs + 1)
        inFile.WriteNodeStart("BotProf", inTabs + 1)
        BotProf.WriteToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("BotProf", inTabs + 1)
        TopQuads.WriteToXML(inFile, inTabs + 1, "TopQuads")
        BotQuads.WriteToXML(inFile, inTabs + 1, "BotQuads")
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "StripID" : StripID = inFile.ValInteger
                Case "SegmentID" : SegmentID = inFile.ValInteger
                Case "StripModelID" : StripModelID = inFile.ValInteger
                Case "LayerID"
                    Try
                        LayerID = CType([Enum].Parse(GetType(RebarStripLayerTypes), inFile.ValString), RebarStripLayerTypes)
                    Catch ex As Exception
                    End Try
                Case "RegionType"
                    Try
                        RegionType = CType([Enum].Parse(GetType(SlabRegionTypes), inFile.ValString), SlabRegionTypes)
                    Catch ex As Exception
                    End Try
                Case "CLOrginal"
                    CLOrginal.ReadFromXML(inFile, inFile.TagTextEnd)
                    CLine = CLOrginal
                Case "OLine"
                    OLine = New sPolygon2D(0)
                    OLine.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "TopProf" : TopProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "BotProf" : BotProf.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "TopQuads" : TopQuads.ReadFromXML(inFile, inFile.TagTextEnd, "DetailTrapezoid")
                Case "BotQuads" : BotQuads.ReadFromXML(inFile, inFile.TagTextEnd, "DetailTrapezoid")
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
