Imports SelteVo
Imports SelteVo.Globals

' The wall drawings of a new detailing run on the ETABS sample (the wall on line C over both stories,
' pier P1 with a section a story): the views draw the bars of the panels' detail quads that the
' walls' GenerateRebars put in the schedule, called with the schedule's marks.
Public Class WallViewTests

    ' A new detailing run as Main starts it; the views of the drawing inCaption as it holds them.
    Private Shared Function DrawingViews(ByVal inCaption As String) As List(Of sView2D)
        DetailNew(Sample("ETABS.csx"))
        Return Views(inCaption).Select(Function(v) v.View2D).ToList()
    End Function

    ' The rows of a sub model's schedule for inMember as (number, "number-mark size").
    Private Shared Function Rows(ByVal inType As DetModelTypes, ByVal inMember As String) As List(Of Tuple(Of Integer, String))
        Dim T As sTextTable = cAppDet.DetModel(inType).RebarSchedule.RebarTableView("x").Tables.Tables(1)
        Return Enumerable.Range(2, T.NRows - 1).Where(Function(r) T.CellText(r, 1) = inMember).
            Select(Function(r) Tuple.Create(CInt(T.CellText(r, 4)), T.CellText(r, 4) & "-" & T.CellText(r, 2) & " " & T.CellText(r, 3))).ToList()
    End Function

    Private Shared Function Calls(ByVal inView As sView2D) As List(Of sLineDotCall)
        Return Enumerable.Range(1, inView.RebarCalls.Count).Select(Function(i) inView.RebarCalls.Item(i)).ToList()
    End Function

    ' The stack's elevation draws each bar of a face once (half the scheduled number) and calls every
    ' row of the stack's schedule; its section, the lowest panel, calls that panel's two rows, with
    ' the vertical bars as dots on both faces.
    <Fact>
    Public Sub WallStackElevationAndSectionCallTheScheduledBarsWithTheirMarks()
        Dim V As List(Of sView2D) = DrawingViews("Wall Stack Reinforcement")
        Dim R As List(Of Tuple(Of Integer, String)) = Rows(DetModelTypes.WallStack, "WS1")
        Assert.Equal(4, R.Count)
        Dim E As List(Of sLineDotCall) = Calls(V(0)), S As List(Of sLineDotCall) = Calls(V(1))
        Assert.Equal(R.Select(Function(x) x.Item2), E.Select(Function(c) c.CallOut.TextPt.Text.Split("@"c)(0).Trim))
        Assert.Equal(R.Sum(Function(x) x.Item1) \ 2, E.Sum(Function(c) c.Lines.Count))
        Assert.Equal({R(1).Item2, R(0).Item2}, S.Select(Function(c) c.CallOut.TextPt.Text.Split("@"c)(0).Trim))
        Assert.Equal({R(1).Item1, 2}, {S(0).Dots.Count, S(1).Lines.Count})
    End Sub

    ' Each wall group's plan calls the rows its own GenerateRebars scheduled, though its panels are
    ' those of the stack detailed after it.
    <Fact>
    Public Sub WallGroupPlansCallTheirOwnScheduleMarks()
        Dim V As List(Of sView2D) = DrawingViews("Wall Group Reinforcement")
        Assert.Equal(2, V.Count)
        For Each G In {"W-1", "W-2"}.Zip(V, Function(m, w) Tuple.Create(m, w))
            Dim R As List(Of Tuple(Of Integer, String)) = Rows(DetModelTypes.WallGroup, G.Item1)
            Dim C As List(Of sLineDotCall) = Calls(G.Item2)
            Assert.Equal({R(1).Item2, R(0).Item2}, C.Select(Function(x) x.CallOut.TextPt.Text.Split("@"c)(0).Trim))
            Assert.Equal(R(1).Item1, C(0).Dots.Count)
        Next
    End Sub

End Class
