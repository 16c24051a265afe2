Imports System.Drawing
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' The model's grid lines as the plan views, the slab sections and a printed plan show them, on
' copies of the sample models.
Public Class GridLineTests

    Private Shared Function Drawing(ByVal inStart As String) As cDrawing
        Return AllDrawings().First(Function(d) d.Caption.StartsWith(inStart))
    End Function

    ' The drawn grid lines of a view by caption.
    Private Shared Function Lines(ByVal inView As cGrView2D) As Dictionary(Of String, sLine2D)
        Dim G As sGridSystem2D = inView.View2D.GridSystems.GridSys(1)
        Return Enumerable.Range(1, G.GridLines.Count).Select(Function(i) G.GridLines(i)).Where(Function(l) l.Caption <> "").ToDictionary(Function(l) l.Caption, Function(l) l.CLine)
    End Function

    ' A plan on its drawing (a copy of the view made through its XML) keeps the model's grid lines
    ' laid across it, drawn in the grid's colour: the SAFE plan from the slab's own grid, the ETABS
    ' framing plan from the grid as the model file stores it.
    <Theory>
    <InlineData("SAFE.csx", "Slab Rebar Plan - Top Bars")>
    <InlineData("ETABS.csx", "Beam Framing Plans")>
    Public Sub PlansOnTheirDrawingsShowTheGridLines(ByVal inModel As String, ByVal inDrawing As String)
        DetailNew(SampleCopy(inModel))
        Dim V As cGrView2D = Drawing(inDrawing).GrViews(0)
        Dim L As Dictionary(Of String, sLine2D) = Lines(V)
        Assert.Equal({"1", "2", "A", "B", "C"}, L.Keys.OrderBy(Function(k) k))
        Dim B As sBounds2D = V.View2D.Bounds
        For Each k As String In L.Keys
            Assert.True(L(k).Length > 1, k)
            For Each P As sPoint2D In {L(k).Pt1, L(k).Pt2}
                Assert.True(P.X > B.MinX - 0.001 And P.X < B.MaxX + 0.001 And P.Y > B.MinY - 0.001 And P.Y < B.MaxY + 0.001, k)
            Next
        Next
        ' Grid A and C span the plan's width, 40 ft at its scale.
        Assert.Equal(480 / V.ScaleFactor, L("C").Pt1.X - L("A").Pt1.X, 3)
        Assert.NotEqual(0, V.View2D.GridSystems.GridSys(1).DrawProperties.LineColor.A)
    End Sub

    ' A slab section shows the grid lines it cuts, each drawn across the concrete.
    <Fact>
    Public Sub SlabSectionsShowTheGridLinesTheyCut()
        DetailNew(SampleCopy("SAFE.csx"))
        Dim V As cGrView2D = Drawing("Slab Sections").GrViews(0)
        Dim L As Dictionary(Of String, sLine2D) = Lines(V)
        Assert.Equal({"A", "B", "C"}, L.Keys.OrderBy(Function(k) k))
        Dim C As New sBounds2D(0.0)
        V.View2D.Areas.Item(1).UpdateBounds(C)
        For Each k As String In L.Keys
            Assert.True(Math.Min(L(k).Pt1.Y, L(k).Pt2.Y) < C.MinY And Math.Max(L(k).Pt1.Y, L(k).Pt2.Y) > C.MaxY, k)
        Next
    End Sub

    ' Print View of the plan, Scale to Fit: the page holds the whole plan with its grid, caption
    ' and marks, centred in the area within the margins.
    <Fact>
    Public Sub APlanPrintedToFitIsCentredOnThePage()
        DetailNew(SampleCopy("SAFE.csx"))
        Dim page As Bitmap = Nothing
        Previewing(Sub(pc)
            Using w As New fDetMain
                Dim drg As Integer = Enumerable.Range(0, cAppDet.Drawings.Count).First(Function(i) cAppDet.Drawings(i).Caption = "Slab Rebar Plan - Top Bars")
                GetControls(w).OfType(Of ListBox)().First().SelectedIndex = drg
                WhenOpen(Of fCDFilePrintView)(Sub(d)
                                                  d.optScaleToFit.Checked = True
                                                  d.btnStartPrinting.PerformClick()
                                                  page = New Bitmap(pc.GetPreviewPageInfo()(0).Image)
                                              End Sub, Sub() w.PrintView())
            End Using
        End Sub)
        ' The ink below the header band, against the page's width and its area within 0.5 in margins.
        Dim r As Rectangle = InkBox(page)
        Dim dpi As Double = page.Width / (cApp.PrintDocView.DefaultPageSettings.PaperSize.Width / 100)
        Assert.True(r.Width > page.Width * 0.8, (r.Left & "-" & r.Right).ToString)
        Assert.InRange((r.Left + r.Right) / 2.0, page.Width / 2.0 - 0.25 * dpi, page.Width / 2.0 + 0.25 * dpi)
        Assert.InRange((r.Top + r.Bottom) / 2.0, page.Height / 2.0 - 0.5 * dpi, page.Height / 2.0 + 0.5 * dpi)
        Assert.True(r.Bottom < page.Height - 0.5 * dpi, r.Bottom.ToString)
    End Sub

End Class
