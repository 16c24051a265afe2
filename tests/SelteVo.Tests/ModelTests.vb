Imports System.Text.RegularExpressions
Imports SelteVo
Imports SelteVo.Globals

' The detailing model read from the sample model files that ship with the program (001_SelteVo/samples).
Public Class ModelTests

    ' The rows of a rebar schedule as (size, number of bars).
    Private Shared Function Rows(ByVal inSched As cRebarSchedule) As List(Of Tuple(Of String, Integer))
        Dim R As New List(Of Tuple(Of String, Integer))
        Dim T As sTextTable = inSched.RebarTableView("x").Tables.Tables(1)
        For I As Integer = 2 To T.NRows
            R.Add(Tuple.Create(T.CellText(I, 3), CInt(T.CellText(I, 4))))
        Next
        Return R
    End Function

    Private Shared Function SteelArea(ByVal inSched As cRebarSchedule) As Double
        Return Rows(inSched).Sum(Function(r) r.Item2 * cApp.RebarSet.Area(r.Item1))
    End Function

    Private Shared Function ObjCount(ByVal inType As DetModelTypes) As Integer
        Return cAppDet.DetModel(inType).DetObjects.Count
    End Function

    <Fact>
    Public Sub ReadsTheSampleModels()
        StartOn(Sample("SAFE.csx"))
        Assert.IsType(GetType(cDetModelSAFE), cAppDet.DetModel)
        Dim sd As sSDModel = cAppDet.DetModel.GetSDModel()
        Assert.Equal({1, 1, 4, 6, 6, 2}, {sd.Slabs.Count, sd.Openings.Count, sd.Beams.Count, sd.Columns.Count, sd.RebarStrips.Count, sd.Tendons.Count})
        Assert.Equal(5, sd.GridSystems(1).GetPlanGridLinesInBounds(New sBounds2D({0, -10, -10, 500, 400})).Count)
        ' A window crossed by grid B alone gives that one line.
        Dim OneLine As sGridLines2D = sd.GridSystems(1).GetPlanGridLinesInBounds(New sBounds2D(200, 100, 300, 200))
        Assert.Equal(1, OneLine.Count)
        Assert.Equal("B", OneLine.GridLines(1).Caption)
        ' The tendons (sSDTendons.ReadFromXML): profile, force, ends.
        With sd.Tendons(2)
            Assert.Equal({"T2", "132", "Jack", "Anchor", "3", "7"}, {.IDName, .JackingForce.ToString, .StartType.ToString, .EndType.ToString, .CLPlan.Points.Count.ToString, .Curve3D.Points.Count.ToString})
            Assert.Equal(-7.5, .Curve3D.Points(4).Z)
        End With
        ' A duplicate's plan and 3D points are its own: editing them leaves the tendon alone.
        Dim Copy As sSDTendon = sd.Tendons(2).Duplicate
        Copy.CLPlan.Points.Points(1).X = 1000000.0 : Copy.Curve3D.Points.Points(4).Model.Z = 0
        Assert.NotEqual(1000000.0, sd.Tendons(2).CLPlan.Points(1).X)
        Assert.Equal(-7.5, sd.Tendons(2).Curve3D.Points(4).Z)
        ' One slab system, the two edge beams made continuous over their columns, two tendons.
        Assert.Equal({1, 2, 2}, {ObjCount(DetModelTypes.Slabs), ObjCount(DetModelTypes.BeamsRC), ObjCount(DetModelTypes.Tendons)})
        Assert.Equal(6, CType(cAppDet.DetModel(DetModelTypes.Slabs).DetObjects.Item(0), cDetObjSlabRC).SDSlabObject.Columns.Count)

        StartOn(Sample("ETABS.csx"))
        Dim ed As sEDModel = cAppDet.DetModel.GetSDModel()
        ' Two stories and the base the reader adds below them.
        Assert.Equal({3, 2, 10, 8, 2}, {ed.Storys.Count, ed.Slabs.Count, ed.BeamsRC.Count, ed.ColumnsRC.Count, ed.WallObjs.Count})
        Assert.Equal("Story2", ed.Storys(2).IDName)
        ' Per story: lines 1, 2 and A as continuous beams; 4 column stacks; the wall on line C as
        ' one group per story and one stack.
        Assert.Equal({6, 4, 2, 1}, {ObjCount(DetModelTypes.BeamsRC), ObjCount(DetModelTypes.ColumnsRC), ObjCount(DetModelTypes.WallGroup), ObjCount(DetModelTypes.WallStack)})
    End Sub
    ' GenerateRebars, DefineDefaultViews and the default drawings, as a new detailing run makes them.
    <Theory>
    <InlineData("SAFE.csx", new DetModelTypes() {DetModelTypes.Slabs, DetModelTypes.BeamsRC}, DetModelTypes.Tendons)>
    <InlineData("ETABS.csx", new DetModelTypes() {DetModelTypes.BeamsRC, DetModelTypes.ColumnsRC, DetModelTypes.WallGroup, DetModelTypes.WallStack}, DetModelTypes.Slabs)>
    Public Sub NewRunGeneratesRebarsAndDefaultViewsPerObjectType(ByVal inSample As String, ByVal inRebarTypes() As DetModelTypes, ByVal inViewOnly As DetModelTypes)
        DetailNew(Sample(inSample))
        Assert.Empty(cApp.ErrorLog)
        For Each T As DetModelTypes In inRebarTypes.Concat({inViewOnly})
            Dim S As cDetailedSubModel = cAppDet.DetModel(T)
            Assert.True(S.DetObjects.Count > 0 AndAlso S.BaseViews.Count > 0, T.ToString)
            For I As Integer = 0 To S.DetObjects.Count - 1
                Dim O As cDetailedObject = S.DetObjects.Item(I)
                If inRebarTypes.Contains(T) Then Assert.True(O.IsRebarGenerated, T.ToString & " " & O.Caption)
                Assert.True(O.BaseViews.Count > 0, T.ToString & " " & O.Caption)
                Assert.NotNull(O.GetNewViewCopy(O.BaseViews.Item(0).IDName, O.BaseViews.Item(0).Caption))
            Next
        Next
        Assert.True(cAppDet.Drawings.Count > 2)
        ' Every view's bounds are finite; the column, wall and beam sheets' views hold what they draw.
        For Each D As cDrawing In Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i))
            For Each V As cGrView2D In D.GrViews
                Dim B As sBounds2D = V.ProjectedBounds
                Assert.True({B.MinX, B.MinY, B.MaxX, B.MaxY}.All(Function(x) Not Double.IsNaN(x) And Not Double.IsInfinity(x)), D.Caption & " | " & V.Caption)
                If D.Caption.StartsWith("Column") Or D.Caption.StartsWith("Wall") Or D.Caption.StartsWith("Beam Re") Then Assert.True(B.IsValid And B.Width > 0 And B.Height > 0, D.Caption & " | " & V.Caption)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ScheduleAndBOQHoldTheBarsFromTheDesignData()
        DetailNew(Sample("SAFE.csx"))
        ' Slab: the slab detailing's schedule and BOQ (Slabs sub model) hold its strip bars, and more
        ' steel when the strips ask for three times the area.
        Dim SlabSched As cRebarSchedule = cAppDet.DetModel(DetModelTypes.Slabs).RebarSchedule
        Assert.True(SlabSched.Count > 0)
        Dim Sizes As List(Of String) = Rows(SlabSched).Select(Function(r) r.Item1).Distinct().ToList()
        Dim BOQ As sTextTable = SlabSched.GenerateRebarBOQ("BOQ").Tables.Tables(1)
        Assert.Equal(Sizes.Count + 1, BOQ.NRows)
        Assert.Equal(Sizes(0), BOQ.CellText(2, 1))
        Dim A1 As Double = SteelArea(SlabSched)
        Dim F As String = SampleCopy("SAFE.csx", Function(t) Regex.Replace(t, "(TopReq|BotReq)=""([0-9.]+)""",
                                                                        Function(m) m.Groups(1).Value & "=""" & (3 * CDbl(m.Groups(2).Value)).ToString & """"))
        DetailNew(F)
        File.Delete(F)
        Assert.True(SteelArea(cAppDet.DetModel(DetModelTypes.Slabs).RebarSchedule) > 1.5 * A1)

        ' Beam: top and bottom bars, the fewest whose area covers the largest design area (1.8 top,
        ' 1.6 bottom in the sample), then the stirrups, in its own schedule and, once each, in the
        ' beams' BOQ.
        Dim B As cDetailedObject = cAppDet.DetModel(DetModelTypes.BeamsRC).DetObjects.Item(0)
        Dim BR As List(Of Tuple(Of String, Integer)) = Rows(B.RebarSchedule)
        Assert.Equal(3, BR.Count)
        For Each P In BR.Zip({1.8, 1.6}, Function(r, a) Tuple.Create(r.Item2, cApp.RebarSet.Area(r.Item1), a))
            Assert.True(P.Item1 * P.Item2 >= P.Item3 And (P.Item1 - 1) * P.Item2 < P.Item3)
        Next
        Assert.Equal(2 * 3, cAppDet.DetModel(DetModelTypes.BeamsRC).RebarSchedule.Count)
    End Sub

    ' The wall stacks' Bill of Quantities view is the BOQ of their schedule (size, total length,
    ' weight), not the rebar table.
    <Fact>
    Public Sub WallStackBOQViewHoldsTheBillOfQuantities()
        DetailNew(Sample("ETABS.csx"))
        Dim S As cDetailedSubModel = cAppDet.DetModel(DetModelTypes.WallStack)
        Dim BV As cDetBaseView = Enumerable.Range(0, S.BaseViews.Count).Select(Function(i) S.BaseViews.Item(i)).Single(Function(v) v.ViewType = MemberDetViewTypes.BOQ)
        Dim T As sTextTable = S.GetNewViewCopy(BV.IDName, BV.Caption).View2D.Tables.Tables(1)
        Dim E As sTextTable = S.RebarSchedule.GenerateRebarBOQ("x").Tables.Tables(1)
        Assert.True(E.NRows > 1)
        Assert.Equal({"Size", "Total Length", "Weight"}, {T.CellText(1, 1), T.CellText(1, 2), T.CellText(1, 3)})
        Assert.Equal(Enumerable.Range(2, E.NRows - 1).Select(Function(r) E.CellText(r, 1)), Enumerable.Range(2, T.NRows - 1).Select(Function(r) T.CellText(r, 1)))
    End Sub

    ' Generating a column stack's bars again gives each column the same bar callouts, not a second set.
    <Fact>
    Public Sub ColumnBarCallsAreMadeAfreshWhenTheBarsAreGeneratedAgain()
        DetailNew(Sample("ETABS.csx"))
        Dim C As cDetObjColumnStackRC = cAppDet.DetModel(DetModelTypes.ColumnsRC).DetObjects.Item(0)
        Dim Calls = Function() Enumerable.Range(1, C.SDColumnObject.Columns.Count).Select(Function(i) C.SDColumnObject.Columns.Item(i).GetRebarCalls().Count).ToList()
        Dim First As List(Of Integer) = Calls()
        Assert.True(First.Sum() > 0)
        C.GenerateRebars()
        Assert.Equal(First, Calls())
    End Sub

    ' Re-running against the previous detailing: the unchanged slab and beam keep their views; a
    ' moved beam gets new ones.
    <Fact>
    Public Sub ReRunAndSynchronizeKeepsTheViewsOfUnchangedObjects()
        Dim D As cDetailer = StartOn(Sample("SAFE.csx"))
        D.StartDetailingProcess(Nothing, DetailingRunOpts.NewModelRunNew)
        Dim Prev As cDetailedModel = cAppDet.DetModel
        Dim ViewIDs = Function(inM As cDetailedModel, inT As DetModelTypes, inI As Integer) As String
                          Dim V As cDetBaseViews = inM(inT).DetObjects.Item(inI).BaseViews
                          Return String.Join(",", Enumerable.Range(0, V.Count).Select(Function(k) V.Item(k).IDName))
                      End Function
        Dim Before = {ViewIDs(Prev, DetModelTypes.Slabs, 0), ViewIDs(Prev, DetModelTypes.BeamsRC, 0), ViewIDs(Prev, DetModelTypes.BeamsRC, 1)}
        ' The beam on line 2 moved 12 in.
        cAppDet.DetActivation.GetFileNameModel = SampleCopy("SAFE.csx", Function(t) t.Replace(",360</Pt1>", ",348</Pt1>").Replace(",360</Pt2>", ",348</Pt2>"))
        D.GenerateDetailingModel()
        Assert.NotSame(Prev, cAppDet.DetModel)
        D.StartDetailingProcess(Prev, DetailingRunOpts.OldModelSynchronize)
        Dim M As cDetailedModel = cAppDet.DetModel
        Assert.Equal(Before(0), ViewIDs(M, DetModelTypes.Slabs, 0))
        Assert.Equal(Before(1), ViewIDs(M, DetModelTypes.BeamsRC, 0))
        Assert.NotEqual(Before(2), ViewIDs(M, DetModelTypes.BeamsRC, 1))
        Assert.True(M(DetModelTypes.Slabs).DetObjects.Item(0).IsRebarGenerated)
        File.Delete(cAppDet.DetActivation.GetFileNameModel)
    End Sub

    ' The detailed model written to XML and read back gives the same objects: type, names, views and
    ' bounds (read back as PreviousBounds, which a later synchronisation compares), and for a SAFE
    ' model the design data of each object (the same text when written again).
    <Theory>
    <InlineData("SAFE.csx", True)>
    <InlineData("ETABS.csx", False)>
    Public Sub WriteToXMLAndReadFromXMLGiveTheSameModel(ByVal inSample As String, ByVal inSameText As Boolean)
        DetailNew(Sample(inSample))
        Dim M As cDetailedModel = cAppDet.DetModel
        Dim F1 As String = Path.GetTempFileName(), F2 As String = Path.GetTempFileName()
        Dim W As New cXMLFile(F1, OpenMode.Output)
        M.WriteToXML(W, 0)
        W.CloseFile()
        Dim M2 As cDetailedModel = Activator.CreateInstance(M.GetType())
        Dim R As New cXMLFile(F1, OpenMode.Input)
        R.ReadNextLine()
        M2.ReadFromXML(R, "/" & M2.XMLTag)
        R.CloseFile()
        For I As Integer = 0 To M.SubModelCount() - 1
            If M.SubModel(I) Is Nothing Then Continue For
            Dim O1 As cDetailedObjects = M.SubModel(I).DetObjects, O2 As cDetailedObjects = M2.SubModel(I).DetObjects
            Assert.Equal(O1.Count, O2.Count)
            For K As Integer = 0 To O1.Count - 1
                Dim A As cDetailedObject = O1.Item(K), B As cDetailedObject = O2.Item(K)
                Assert.Equal({A.GetType().Name, A.IDName, A.Caption & "", A.SequenceID & "", A.IsMaster.ToString, A.BaseViews.Count.ToString},
                             {B.GetType().Name, B.IDName, B.Caption & "", B.SequenceID & "", B.IsMaster.ToString, B.BaseViews.Count.ToString})
                Assert.Equal(1, B.PreviousBounds.CompareTo(A.Bounds()))
            Next
        Next
        Assert.Equal(M.GetBaseViews().Count, M2.GetBaseViews().Count)
        ' The stations of a slab region's design profile (the first attribute of each AstPoint line).
        Dim Dists = Function(X As cDetailedModel) CType(X(DetModelTypes.Slabs).DetObjects.Item(0), cDetObjectSlab).GetDetRegions()(1).TopProf.Points.Skip(1).Select(Function(P) P.Dist)
        If inSameText Then Assert.Equal(Dists(M), Dists(M2))
        ' The names of the beams a continuous beam is made of.
        Dim BeamIDs = Function(X As cDetailedModel) CType(X(DetModelTypes.BeamsRC).DetObjects.Item(0), cDetObjBeamRC).SDBeamObject.Beams.Items.Skip(1).Select(Function(b) b.IDName & "")
        If inSameText Then Assert.Equal({"B1", "B2"}, BeamIDs(M2))
        ' The slab outline's strengths and covers (4 ksi and 1 in in the sample).
        Dim Mat = Function(X As cDetailedModel) CType(X(DetModelTypes.Slabs).DetObjects.Item(0), cDetObjSlabRC).SDSlabObject.Slabs(1).MatProps
        If inSameText Then Assert.Equal({4.0, 1.0}, {Mat(M2).ConcFc, Mat(M2).CoverT})
        W = New cXMLFile(F2, OpenMode.Output)
        M2.WriteToXML(W, 0)
        W.CloseFile()
        If inSameText Then Assert.Equal(File.ReadAllText(F1), File.ReadAllText(F2))
        File.Delete(F1) : File.Delete(F2)
    End Sub

    ' With lengths set to be worked in feet, a detailing run's start takes the preferences'
    ' lengths into model units (inches): the column tie spacing and the waffle slab's top bar
    ' spacing as the others.
    <Fact>
    Public Sub PreferenceSpacingsAreTakenIntoModelUnits()
        StartOn(Sample("SAFE.csx"))
        cAppDet.PrefSets.SetPrefValUnitMain(DetDimensionUnitMain.Length, "Foot")
        cAppDet.PrefMain.UpdateFromDetPrefSets()
        cAppDet.PrefMain.ConvertToModelUnits()
        Dim InInches = Function(inPref As DetPrefOptsMain, inName As String) 12 * CDbl(cAppDet.PrefSets.Memb.GetMainPreference(inPref)(inName))
        With cAppDet.PrefMain.Memb
            Assert.Equal(InInches(DetPrefOptsMain.DetPrefOptsMainColumn, "HoopSp"), .ColumnRC.HoopSp)
            Assert.Equal(InInches(DetPrefOptsMain.DetPrefOptsMainColumn, "TieSP"), .ColumnRC.TieSP)
            Assert.Equal(InInches(DetPrefOptsMain.DetPrefOptsMainSlab, "WaffleTopSlabBarSp"), .Slab.BarSelect.WaffleTopSlabBarSp)
        End With
    End Sub

    ' A sub model's base view by caption, generated anew.
    Private Shared Function SubModelView(ByVal inType As DetModelTypes, ByVal inCap As String) As sView2D
        Dim S As cDetailedSubModel = cAppDet.DetModel(inType)
        Dim V As cDetBaseView = Enumerable.Range(0, S.BaseViews.Count).Select(Function(k) S.BaseViews.Item(k)).Single(Function(x) x.Caption = inCap)
        S.GenerateNewView(V)
        Return V.View2D
    End Function

    ' The tendons' bill counts the ends of both tendons of the sample (each jacked at one end,
    ' anchored at the other).
    <Fact>
    Public Sub TendonBillCountsTheEndsOfEveryTendon()
        DetailNew(Sample("SAFE.csx"))
        Dim T As sTextTable = SubModelView(DetModelTypes.Tendons, "Tendon Bill of Quantities").Tables.Tables(1)
        Assert.Equal({"Jacking Ends", "2", "Anchor Ends", "2"}, {T.CellText(T.NRows - 1, 2), T.CellText(T.NRows - 1, 3), T.CellText(T.NRows, 2), T.CellText(T.NRows, 3)})
    End Sub

    ' Expanding a beam out of a group takes only its own ID off the group's similar list, not the
    ' IDs that merely start with it.
    <Fact>
    Public Sub ExpandedBeamLeavesTheLongerIDsOnTheSimilarList()
        DetailNew(Sample("SAFE.csx"))
        Dim S As cDetailedSubModel = cAppDet.DetModel(DetModelTypes.BeamsRC)
        Dim B0 As cDetObjBeamRC = S.DetObjects.Item(0), ID As String = S.DetObjects.Item(1).SequenceID
        B0.SetSimilarObjList(ID & "0," & ID)
        S.ExandObjetGroup(B0, {"", ID})
        Assert.Equal(ID & "0,", B0.SDBeamObject.SimilarList)
    End Sub
End Class
