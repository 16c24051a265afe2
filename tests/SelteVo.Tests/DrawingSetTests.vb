Imports System.Text.RegularExpressions
Imports SelteVo
Imports SelteVo.Globals

' The drawing set of a new detailing run (GenerateRebars, DefineDefaultViews, GenerateDefaultDrawings)
' on copies of the sample models (001_SelteVo/samples), edited where a test needs more members.
Public Class DrawingSetTests

    ' Starts a session on a copy of the sample with inEdit applied to its text, as Main does, runs a
    ' new detailing and returns the drawings.
    Private Shared Function Run(ByVal inName As String, Optional ByVal inEdit As Func(Of String, String) = Nothing) As List(Of cDrawing)
        DetailNew(SampleCopy(inName, inEdit))
        Return AllDrawings().ToList()
    End Function

    ' One cover sheet first, then the notes pages in the notes slot, and no blank sheet or
    ' placeholder view anywhere.
    <Fact>
    Public Sub CoverSheetAndNotesPagesTakeTheirSlots()
        Dim D As List(Of cDrawing) = Run("SAFE.csx")
        Dim Caps As List(Of String) = D.Select(Function(x) x.Caption).ToList()
        Dim N As Integer = Caps.Where(Function(c) c.StartsWith("General Notes")).Count()
        Assert.Equal("Cover Sheet", Caps(0))
        Assert.All(Caps.Skip(1).Take(N), Sub(c) Assert.StartsWith("General Notes", c))
        Assert.Equal("List of Drawings", D(1).GrViews(0).Caption)
        Assert.Equal("Slab Framing Plan", Caps(N + 1))
        Assert.All(D, Sub(x) Assert.True(x.GrViews.Count > 0 AndAlso x.GrViews.Cast(Of cGrView2D).All(Function(v) v.Caption <> "Temp"), x.Caption))
    End Sub

    ' SAFE: the tendon layout plan draws both tendons and the beams get their framing plan. ETABS: the
    ' wall stack's drawing holds its elevation over both stories (2 x 144 in) and its section.
    <Fact>
    Public Sub EachListedDrawingIsMadeForTheMembersOfTheModel()
        Run("SAFE.csx")
        Assert.Equal(2, Views("Tendon Layout Plan").Single().View2D.Plines.Count)
        Assert.Single(Views("Beam Framing Plans"))
        Run("ETABS.csx")
        Dim W As List(Of cGrView2D) = Views("Wall Stack Reinforcement")
        Assert.Equal({"Elevation", "Section"}, W.Select(Function(v) v.ViewType.ToString))
        Assert.Equal(288 / W(0).View2D.ScaleY, W(0).ProjectedBounds.Height, 6)
    End Sub

    ' The two wall groups of the ETABS sample and three steel column stacks of different sections
    ' each get a mark of their own.
    <Fact>
    Public Sub EveryWallGroupAndSteelColumnStackKeepsItsOwnMark()
        Run("ETABS.csx", Function(t) t.Replace("</ETABSDetailingModel>",
                         "<EDColumnsHRS>" & vbLf & SteelColumn(2, 0, 0, 10) & SteelColumn(2, 0, 120, 12) & SteelColumn(2, 0, 240, 14) & "</EDColumnsHRS>" & vbLf & "</ETABSDetailingModel>"))
        Assert.Equal({"W-1:Plan", "W-2:Plan"}, Views("Wall Group Reinforcement").Select(Function(v) v.Caption))
        Dim S As cDetailedObjects = cAppDet.DetModel(DetModelTypes.ColumnsHRS).DetObjects
        Assert.Equal({"SC-1", "SC-2", "SC-3"}, Enumerable.Range(0, S.Count).Select(Function(i) S.Item(i).Caption))
    End Sub

    ' Column C1 with two more bars in its upper story than in its lower one gets two sections for the
    ' column section table, each with only its own outline and bars.
    <Fact>
    Public Sub ColumnSectionTableDrawsEachSectionOnItsOwn()
        Run("ETABS.csx", Function(t) New Regex("<BarsAlongX>3-#8</BarsAlongX>").Replace(t, "<BarsAlongX>4-#8</BarsAlongX>", 1))
        Dim V As sViews2D = CType(cAppDet.DetModel(DetModelTypes.ColumnsRC).DetObjects.Item(0), cDetObjColumnStackRC).GenerateSectionViewsForTable()
        Assert.Equal(2, V.Count)
        Assert.Equal({1, 1}, {V.Items(1).Areas.Count, V.Items(2).Areas.Count})
        Assert.Equal({8, 10}, {V.Items(1).Points.Count, V.Items(2).Points.Count})
    End Sub

    ' The columns with seven bars along Y (2.67 in apart, within the 3 in that needs no cross tie)
    ' and three along X get the outer tie and one cross tie along X only.
    <Fact>
    Public Sub ColumnBarsWithinTheMinimumSpacingGetNoCrossTie()
        Run("ETABS.csx", Function(t) t.Replace("<BarsAlongY>3-#8</BarsAlongY>", "<BarsAlongY>7-#8</BarsAlongY>"))
        Dim C As cDetObjColumnStackRC = cAppDet.DetModel(DetModelTypes.ColumnsRC).DetObjects.Item(0)
        Assert.All(Enumerable.Range(1, C.SDColumnObject.Columns.Count), Sub(i) Assert.Equal(2, C.SDColumnObject.Columns.Item(i).GetTiePlines().Count))
    End Sub

    ' A mat beside the slab: the slab's opening changes the slab plan, and the mat plan is the same
    ' with or without it.
    <Fact>
    Public Sub MatPlanHoldsNoneOfTheSlabsOpenings()
        Dim Plans = Function(inOpening As Boolean) As List(Of cGrView2D)
                        Run("SAFE.csx", Function(t)
                                            t = t.Replace("</SDSlabOutlines>", SlabOutline("Mat", 600, 0, 1080, 360) & "</SDSlabOutlines>")
                                            Return If(inOpening, t, Regex.Replace(t, "<SDSlabOpenings>.*</SDSlabOpenings>", "", RegexOptions.Singleline))
                                        End Function)
                        Return {"Slab Rebar Plan - Top Bars", "Mat Rebar Plan - Top Bars"}.Select(Function(c) Views(c).Single()).ToList()
                    End Function
        Dim Size = Function(V As cGrView2D) {V.View2D.Lines.Count + V.View2D.Plines.Count + V.View2D.RebarCalls.Count, V.ProjectedBounds.Width}
        Dim A As List(Of cGrView2D) = Plans(True), B As List(Of cGrView2D) = Plans(False)
        Assert.NotEqual(Size(B(0)), Size(A(0)))
        Assert.Equal(Size(B(1)), Size(A(1)))
    End Sub

End Class
