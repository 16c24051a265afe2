Imports System.Text.RegularExpressions
Imports SelteVo
Imports SelteVo.Globals

' The slab bars of a new detailing run of the SAFE sample (three strips each way, supports at the
' grid lines) as the default drawings show them and as the return file keeps them.
Public Class SlabBarTests

    Private Shared Function Views(ByVal inDrawing As String) As List(Of cGrView2D)
        Dim D As IEnumerable(Of cDrawing) = AllDrawings().Where(Function(x) x.Caption = inDrawing Or x.Caption.StartsWith(inDrawing & " ("))
        Return D.SelectMany(Function(x) x.GrViews.Cast(Of cGrView2D)).ToList()
    End Function

    ' The strip bar callouts (those naming a bar mark) of a view.
    Private Shared Function BarCalls(ByVal inView As cGrView2D) As List(Of sLineDotCall)
        Dim C As sLineDotCalls = inView.View2D.RebarCalls
        Return Enumerable.Range(1, C.Count).Select(Function(i) C.Items(i)).Where(Function(c1) c1.CallOut.TextPt.Text.Contains("Slabs-")).ToList()
    End Function

    ' One callout per design peak: top bars over each support (three along X, two along Y per
    ' strip), one bottom run per strip; each bar line runs along its strip. The view shows its own
    ' name, and an edge line on each side of every one of the six strips (12).
    <Theory>
    <InlineData("Slab Rebar Plan - Top Bars", "Top Rebar Plan", 15, 6)>
    <InlineData("Slab Rebar Plan - Bottom Bars", "Bottom Rebar Plan", 6, 3)>
    Public Sub RebarPlansShowTheStripBarsWithTheirCallouts(ByVal inDrawing As String, ByVal inView As String, ByVal inCalls As Integer, ByVal inAlongY As Integer)
        DetailNew(Sample("SAFE.csx"))
        Dim V As cGrView2D = Views(inDrawing).Single()
        Assert.Equal(inView, V.View2D.Caption.MainText)
        Dim Calls As List(Of sLineDotCall) = BarCalls(V)
        Assert.Equal(inCalls, Calls.Count)
        Dim AlongY As Integer = 0
        For Each C As sLineDotCall In Calls
            Dim P As sPoints2D = C.Lines.Item(1).Points
            Dim Dx As Double = Math.Abs(P.Item(P.Count).X - P.Item(1).X), Dy As Double = Math.Abs(P.Item(P.Count).Y - P.Item(1).Y)
            Assert.True(Math.Min(Dx, Dy) < 0.001 And Math.Max(Dx, Dy) > 0.5, C.CallOut.TextPt.Text)
            If Dy > Dx Then AlongY += 1
        Next
        Assert.Equal(inAlongY, AlongY)
        Dim L As sLines2D = V.View2D.Lines
        Assert.Equal(12, Enumerable.Range(1, L.Count).Count(Function(i) L.Item(i).DisplayTag = RCDetViewItems.RebarStripOL.ToString))
    End Sub

    ' Every cut through the slab shows bars along it with their callouts, and the bars it cuts
    ' lie inside the concrete, under their cover.
    <Fact>
    Public Sub SlabSectionsShowTheBarsInsideTheConcrete()
        DetailNew(Sample("SAFE.csx"))
        Dim Secs As List(Of cGrView2D) = Views("Slab Sections")
        Assert.Equal(4, Secs.Count)
        For Each V As cGrView2D In Secs
            Dim C As sLineDotCalls = V.View2D.RebarCalls
            Dim All As List(Of sLineDotCall) = Enumerable.Range(1, C.Count).Select(Function(i) C.Items(i)).ToList()
            Assert.True(All.Any(Function(x) x.Lines.Count > 0 And x.CallOut.TextPt.Text <> ""), V.Caption)
            Dim Cut As List(Of sPoint2D) = All.SelectMany(Function(x) Enumerable.Range(1, x.Dots.Count).Select(Function(i) x.Dots.Item(i))).ToList()
            Assert.NotEmpty(Cut)
            Dim Concrete As sPolygon2D = V.View2D.Areas.Item(1)
            For Each P As sPoint2D In Cut
                Assert.True(Concrete.CheckPointInside(P) And Not Concrete.CheckPointOnBoundary(P), V.Caption & " " & P.X & "," & P.Y)
            Next
        Next
    End Sub

    ' The bar extents written to the return file read back as they were laid.
    <Fact>
    Public Sub StripBarExtentsReadBackFromTheReturnFile()
        DetailNew(Sample("SAFE.csx"))
        Dim M As cDetailedModel = cAppDet.DetModel
        Dim F As String = Path.GetTempFileName()
        Dim W As New cXMLFile(F, OpenMode.Output)
        M.WriteToXML(W, 0)
        W.CloseFile()
        Dim M2 As cDetailedModel = New cDetModelSAFE
        Dim R As New cXMLFile(F, OpenMode.Input)
        R.ReadNextLine()
        M2.ReadFromXML(R, "/" & M2.XMLTag)
        R.CloseFile()
        File.Delete(F)
        Dim Ends = Function(inM As cDetailedModel) As List(Of String)
                       Dim L As New List(Of String)
                       Dim Rs As sDetailRegions = CType(inM(DetModelTypes.Slabs).DetObjects.Item(0), cDetObjectSlab).GetDetRegions()
                       For I As Integer = 1 To Rs.Count
                           For Each Q As sDetailTrapezoids In {Rs.Items(I).TopQuads, Rs.Items(I).BotQuads}
                               For K As Integer = 1 To Q.Count
                                   For P As Integer = 1 To Q.Items(K).AstProf.Peaks.Count
                                       Dim E As sRebarExtents = Q.Items(K).AstProf.Peaks.Items(P).BarExts
                                       For J As Integer = 1 To E.Count
                                           Dim S As sRebarExtentStrip = CType(E.Items(J), sRebarExtentStrip)
                                           L.Add(S.Bar1X1 & ".." & S.Bar1X2)
                                       Next
                                   Next
                               Next
                           Next
                       Next
                       Return L
                   End Function
        Dim Laid As List(Of String) = Ends(M)
        Assert.Equal(21, Laid.Count)
        Assert.Equal(Laid, Ends(M2))
    End Sub

    ' Eight bars at 2 apart in a T: five fill the 10 wide web. The left flange ends 8 from the
    ' centre, where the first flange bar (1.5 spacings past the web face) would go, so it is full
    ' and the other three go out along the right flange (to 20): at 8, 10 and 12.
    <Fact>
    Public Sub FlangeBarsGoToTheSideWithRoom()
        Dim S As New sSDXSBarSlots(10, 8, 20, 8, 2)
        Assert.Equal(8, S.Slots.Count)
        Assert.Equal({8.0, 10.0, 12.0}, Enumerable.Range(6, 3).Select(Function(i) S.Slots(i).X))
    End Sub

End Class
