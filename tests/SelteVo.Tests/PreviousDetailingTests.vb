Imports SelteVo
Imports SelteVo.Globals

' A later session on a model that was detailed before (the host names the last return file as
' PreviousDetFile), and the detailer run by a host that loads it as a library.
Public Class PreviousDetailingTests

    Private Shared Function Count(ByVal inText As String, ByVal inWhat As String) As Integer
        Return (inText.Length - inText.Replace(inWhat, "").Length) \ inWhat.Length
    End Function

    ' Opening and viewing the previous drawings of a model that matches them hands the same
    ' detailing back: the slab's regions and bar extents, the objects detailed, each tendon its mark.
    <Fact>
    Public Sub OpenAndViewHandsBackTheSameDetailing()
        Dim f1 As String = PreviousCopy("SAFE.csx")
        Session(f1)
        Dim first As String = Close(f1)
        Dim f2 As String = PreviousCopy("SAFE.csx", Path.ChangeExtension(f1, ".csdb"))
        Assert.Equal(FunctionResponse.OK, Session(f2, "Yes"))
        Assert.True(cAppDet.DetActivation.DetCurrent)
        Dim again As String = Close(f2)
        For Each t As String In {"<DetailRegionSlab>", "<RebarExtentStrip>", "<IsDetailed>True", "<Caption>T1<", "<Caption>T2<", "<GrView2D>"}
            Assert.True(Count(first, t) > 0, t)
            Assert.Equal(Count(first, t), Count(again, t))
        Next
        Assert.Equal(0, Count(again, "<IsDetailed>False"))
        ' A view made after reopening gets an ID of its own.
        Assert.DoesNotContain("<IDName>" & cAppDet.GenerateDetItemID(DetItemTypes.BaseView) & "<", again)
    End Sub

    ' Re-running with the previous drawings synchronised: each drawing gets the revision, each view
    ' is redrawn from the current model in its place and scale, and a text added to a view in the
    ' first session stays on it.
    <Fact>
    Public Sub SynchronisedReRunKeepsThePreviousDrawingsAndTheirEditedText()
        Dim f1 As String = PreviousCopy("SAFE.csx")
        Session(f1)
        Dim Plan = Function() cAppDet.Drawings(7).GrViews(0)
        Plan().DrawnEntities.Add(New cGrEntTextInRect(Plan().Outline.X1, Plan().Outline.Y1, 1, 0.2, "Pour strip by others"))
        Dim Place = Function() String.Format("{0} {1} {2:0.###} {3:0.###}", cAppDet.Drawings(7).Caption, Plan().ScaleFactor, Plan().Outline.X1, Plan().Outline.Y1)
        Dim before As String = Place()
        Close(f1)
        Dim f2 As String = PreviousCopy("SAFE.csx", Path.ChangeExtension(f1, ".csdb"))
        Assert.Equal(FunctionResponse.OK, Session(f2, "No", "Yes"))
        Assert.Equal(before, Place())
        Assert.Equal("Pour strip by others", CType(Plan().DrawnEntities(0), cGrEntTextInRect).Text)
        Assert.True(Plan().IsCurrent)
        For I As Integer = 0 To cAppDet.Drawings.Count - 1
            Assert.Equal("Drawing Updated and Synchronized", cAppDet.Drawings(I).Revisions.Items(2).Desc)
        Next
    End Sub

    ' The change history beside a model (its base text longer than a default record): the second
    ' run reads back what the first stored and adds its own entry.
    <Fact>
    Public Sub ChangeHistoryIsStoredAndReadBack()
        Dim m As String = SampleCopy("ETABS.csx")
        Activate(m)
        Dim ch As sXMLChange
        ch.UppdateChangeFile(Path.ChangeExtension(m, ".csdc"), m)
        ch.UppdateChangeFile(Path.ChangeExtension(m, ".csdc"), m)
        Assert.Equal(2, ch.Changes.GetUpperBound(0))
        Assert.Equal(" ", ch.Changes(1))
        Assert.StartsWith("<ETABSDetailingModel>", ch.Changes(2))
    End Sub

    ' A host that loads the detailer as a library in a new process gets what the program's start
    ' gives: the detailed model, its drawing set with the schedules, and the full return file on
    ' closing; whether it hands over its activation and its model in memory, or its model file.
    <Fact>
    Public Sub HostGetsTheDetailedModelAndDrawingsThroughTheLibrary()
        Dim f As String = PreviousCopy("SAFE.csx")
        Session(f)
        Dim Caps = Function() String.Join("|", AllDrawings().Select(Function(d) d.Caption & d.GrViews.Count))
        Dim Detailed = Function(t As String) String.Join("|", {"<DetailRegionSlab>", "<RebarExtentStrip>", "<IsDetailed>True", "<GrView2D>"}.Select(Function(k) Count(t, k)))
        Dim drawings As String = Caps(), returned As String = Detailed(Close(f))
        Dim act As sDetAppActivation = cAppDet.DetActivation
        Dim sd As sSDModel = SafeModel(f)
        Dim h As New cDetailerMain
        For Each Run As Func(Of cDetailedModel) In {Function() If(h.InitializeDetailer(act), h.RunDetailing(sd, Nothing, DetailingRunOpts.NewModelRunNew), Nothing),
                                                   Function() h.RunDetailing(f, "")}
            ' Nothing of an earlier start is left.
            cApp.WorkUnits = Nothing : cAppDet.PrefSets = Nothing : cAppDet.PrefMain = Nothing : cAppDet.DetModel = Nothing : cAppDet.Drawings.Clear()
            Dim m As cDetailedModel = Run()
            Assert.Equal(3, Enumerable.Range(0, m.SubModelCount).Count(Function(i) m.IsSubModelActive(i)))
            Assert.Equal(drawings, Caps())
            Assert.Equal(returned, Detailed(Close(f)))
        Next
    End Sub

End Class
