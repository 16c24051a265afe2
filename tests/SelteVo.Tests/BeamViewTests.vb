Imports SelteVo
Imports SelteVo.Globals

' The elevation and section of an RC beam (cDetObjBeamRC) after a new detailing run: they draw what
' its GenerateRebars put in the schedule. The views of grouped steel beams.
Public Class BeamViewTests

    ' A new detailing run on a model file, as Main starts it; the first RC beam.
    Private Shared Function DetailFirstBeam(ByVal inFile As String) As cDetailedObject
        DetailNew(inFile)
        Return cAppDet.DetModel(DetModelTypes.BeamsRC).DetObjects.Item(0)
    End Function

    ' The beam's view of type inType as a drawing gets it.
    Private Shared Function ViewOf(ByVal inObj As cDetailedObject, ByVal inType As MemberDetViewTypes) As sView2D
        Dim BV As cDetBaseView = Enumerable.Range(0, inObj.BaseViews.Count).Select(Function(i) inObj.BaseViews.Item(i)).First(Function(v) v.ViewType = inType)
        Return inObj.GetNewViewCopy(BV.IDName, BV.Caption).View2D
    End Function

    Private Shared Function Ents(ByVal inList As iGraphicEntities2D, ByVal inTag As RCDetViewItems) As List(Of iGraphicEntity2D)
        Return Enumerable.Range(1, inList.Count).Select(Function(i) inList.Item(i)).Where(Function(e) e.DisplayTag = inTag.ToString).ToList()
    End Function

    Private Shared Function Calls(ByVal inView As sView2D) As List(Of String)
        Return Ents(inView.Annotations, RCDetViewItems.RebarBeamCall).Select(Function(e) CType(e, sCallOut2D).TextPt.Text).ToList()
    End Function

    ' The beam's schedule rows as their calls, e.g. "5-B-1-1 #6".
    Private Shared Function ScheduleCalls(ByVal inObj As cDetailedObject) As List(Of String)
        Dim T As sTextTable = inObj.RebarSchedule.RebarTableView("x").Tables.Tables(1)
        Return Enumerable.Range(2, T.NRows - 1).Select(Function(r) T.CellText(r, 4) & "-" & T.CellText(r, 2) & " " & T.CellText(r, 3)).ToList()
    End Function

    ' SAFE sample, B-1: 1.8 top and 1.6 bottom give 5 and 4 #6, and the shear steel (0.02 per inch)
    ' #3 stirrups. The elevation shows a top and a bottom bar in the concrete, the end stirrups,
    ' the length and depth; the section each bar as a dot and the stirrup; both call every
    ' schedule row.
    <Fact>
    Public Sub ElevationAndSectionDrawTheBarsAndStirrupsOfTheScheduleWithDimensionsAndCalls()
        Dim B As cDetailedObject = DetailFirstBeam(Sample("SAFE.csx"))
        Dim Sched As List(Of String) = ScheduleCalls(B)
        Assert.Equal(3, Sched.Count)

        Dim E As sView2D = ViewOf(B, MemberDetViewTypes.Elevation)
        Dim Top As List(Of iGraphicEntity2D) = Ents(E.Plines, RCDetViewItems.RebarBeamTop), Bot As List(Of iGraphicEntity2D) = Ents(E.Plines, RCDetViewItems.RebarBeamBot)
        Assert.Equal({1, 1, 2, 2}, {Top.Count, Bot.Count, Ents(E.Plines, RCDetViewItems.RebarBeamWeb).Count, Ents(E.DimLines, RCDetViewItems.BeamDim).Count})
        Dim C As New sBounds2D(0)
        E.Areas.UpdateBounds(C)
        For Each Bar As iGraphicEntity2D In {Top(0), Bot(0)}
            Dim BB As sBounds2D = Bar.GetBounds()
            Assert.True(BB.MinX > C.MinX And BB.MaxX < C.MaxX And BB.MinY > C.MinY And BB.MaxY < C.MaxY)
            Assert.True(BB.Width > 0.9 * C.Width)
        Next
        Assert.True(Top(0).GetBounds().MaxY > Bot(0).GetBounds().MaxY)
        Dim EC As List(Of String) = Calls(E)
        Assert.True(Sched.All(Function(r) EC.Any(Function(t) t.StartsWith(r))), String.Join(" | ", EC))

        Dim S As sView2D = ViewOf(B, MemberDetViewTypes.Section)
        Dim N = Function(inTag As RCDetViewItems) Ents(S.Points, inTag).Count
        Assert.Equal({5, 4, 1}, {N(RCDetViewItems.RebarBeamTop), N(RCDetViewItems.RebarBeamBot), Ents(S.Plines, RCDetViewItems.RebarBeamWeb).Count})
        Dim SC As List(Of String) = Calls(S)
        Assert.True(Sched.All(Function(r) SC.Any(Function(t) t.StartsWith(r))), String.Join(" | ", SC))
        Assert.True(Ents(S.DimLines, RCDetViewItems.BeamDimXS).Count >= 2)
    End Sub

    ' Without shear steel the beam gets no stirrups; more top steel, more top bars in the section.
    <Fact>
    Public Sub BeamWithoutShearSteelHasNoStirrupsAndItsTopBarsFollowTheArea()
        Dim B As cDetailedObject = DetailFirstBeam(SampleCopy("SAFE.csx", Function(t) t.Replace("<AstShear>0.02</AstShear>", "<AstShear>0</AstShear>").Replace("<AstTop>1.8</AstTop>", "<AstTop>3.0</AstTop>")))
        Assert.Equal(2, ScheduleCalls(B).Count)
        Dim E As sView2D = ViewOf(B, MemberDetViewTypes.Elevation), S As sView2D = ViewOf(B, MemberDetViewTypes.Section)
        Assert.Empty(Ents(E.Plines, RCDetViewItems.RebarBeamWeb))
        Assert.Empty(Ents(S.Plines, RCDetViewItems.RebarBeamWeb))
        Assert.Equal(7, Ents(S.Points, RCDetViewItems.RebarBeamTop).Count)
        Assert.Equal(2, Calls(S).Count)
    End Sub

    ' Where the design asks for less, the beam takes the preferences' minimum, a percent of its web
    ' (0.33 % of 12 x 24 is 0.95, three #6), not that number as an area (two, the fewest it places).
    <Fact>
    Public Sub BeamWithLittleDesignSteelTakesTheMinimumPercentOfItsWeb()
        Dim B As cDetailedObject = DetailFirstBeam(SampleCopy("SAFE.csx", Function(t) Text.RegularExpressions.Regex.Replace(t, "<AstBot>[0-9.]*</AstBot>", "<AstBot>0.1</AstBot>")))
        Assert.Equal(3, Ents(ViewOf(B, MemberDetViewTypes.Section).Points, RCDetViewItems.RebarBeamBot).Count)
    End Sub

    ' Two steel beams (cDetObjBeamHRS) on line 1 of the ETABS sample, grouped: each is set its beam
    ' anew and keeps one elevation and one section.
    <Fact>
    Public Sub GroupedSteelBeamsKeepOneElevationAndOneSection()
        Dim Beam = Function(inID As String, inX As Integer) String.Join(vbLf, "<EDBeamHRS>", "<IDName>" & inID & "</IDName>", "<StoryID>1</StoryID>", $"<Pt1>{inX},0,144</Pt1>",
                                                                        $"<Pt2>{inX + 240},0,144</Pt2>", "<EDFrameXS>", "<IDName>W12</IDName>", "<ShapeID>Isection</ShapeID>", "<Depth>12</Depth>", "<TopB>8</TopB>", "</EDFrameXS>", "</EDBeamHRS>", "")
        StartOn(SampleCopy("ETABS.csx", Function(t) t.Replace("</ETABSDetailingModel>", "<EDBeamsHRS>" & vbLf & Beam("1", 0) & Beam("2", 240) & "</EDBeamsHRS>" & vbLf & "</ETABSDetailingModel>")))
        Dim O As cDetailedObjects = cAppDet.DetModel(DetModelTypes.BeamsHRS).DetObjects
        cAppDet.DetModel.GenerateNewGroup(DetModelTypes.BeamsHRS, "SG", {"", "1", "2"})
        For I As Integer = 0 To 1
            Dim V As cDetBaseViews = O.Item(I).BaseViews
            Assert.Equal({"Elevation", "Section"}, Enumerable.Range(0, V.Count).Select(Function(k) V.Item(k).ViewType.ToString))
        Next
    End Sub

End Class
