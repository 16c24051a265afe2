Imports System.Drawing
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' The main window's model tree, the Print View dialog, the preferences kept in a saved project and
' the drawing scales each standard/unit pair gets.
Public Class PrefsPrintTests

    Private Shared Function Captions() As List(Of String)
        Return AllDrawings().Select(Function(d) d.Caption).ToList()
    End Function

    Private Shared Function AllNodes(ByVal inNodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return inNodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    ' Dark pixels of a printed page below its header band.
    Private Shared Function Ink(ByVal inPage As Image) As HashSet(Of Integer)
        Dim b As New Bitmap(inPage)
        Dim R As New HashSet(Of Integer)
        For y As Integer = b.Height \ 8 To b.Height - 1
            For x As Integer = 0 To b.Width - 1
                If b.GetPixel(x, y).GetBrightness < 0.5 Then R.Add(y * b.Width + x)
            Next
        Next
        Return R
    End Function

    ' A view node of the tree shows the drawing holding the view, with that view current; a view
    ' on no drawing is shown by itself.
    <Fact>
    Public Sub SelectingAViewNodeShowsThatView()
        SafeSession()
        Using w As New fDetMain
            w.Show()
            Dim tree As TreeView = GetControls(w).OfType(Of TreeView)().First()
            Dim elev As TreeNode = AllNodes(tree.Nodes).First(Function(n) n.Text = "B-1:Elevation")
            tree.SelectedNode = elev
            Assert.Equal("Beam Rebar", w.CurrentDrawing.Caption)
            Assert.Equal(CType(elev.Tag, cDetBaseView).IDName, w.CurrentView.BaseViewID)
            Dim sched As TreeNode = AllNodes(tree.Nodes).First(Function(n) n.Text = "Rebar Schedule")
            tree.SelectedNode = sched
            Assert.Null(w.CurrentDrawing)
            Assert.Equal(CType(sched.Tag, cDetBaseView).IDName, w.CurrentView.BaseViewID)
            Assert.True(w.CurrentView.View2D.CheckOnlyHasTables)
        End Using
    End Sub

    ' The dialog offers the scales of the active list at the view's own; each Print puts only its
    ' own view on the page (the print document is shared by every dialog).
    <Fact>
    Public Sub PrintViewPrintsTheViewFittedAndAtItsScale()
        SafeSession()
        Dim scales As New List(Of String), pages As New List(Of Image)
        Previewing(Sub(pc)
            Using w As New fDetMain
                Dim list As ListBox = GetControls(w).OfType(Of ListBox)().First()
                For Each cap As String In {"Beam Rebar", "Slab Sections (1 of 4)"}
                    list.SelectedIndex = Captions().IndexOf(cap)
                    WhenOpen(Of fCDFilePrintView)(Sub(d)
                                                      scales.Add(d.cboScale.Text)
                                                      d.optUseScale.Checked = (cap = "Slab Sections (1 of 4)")
                                                      d.btnStartPrinting.PerformClick()
                                                      pages.AddRange(pc.GetPreviewPageInfo().Select(Function(p) New Bitmap(p.Image)))
                                                  End Sub, Sub() w.PrintView())
                Next
            End Using
        End Sub)
        Assert.Equal({"1''=4'-0''", "1''=2'-0''"}, scales)
        Assert.Equal(2, pages.Count)
        Dim beam As HashSet(Of Integer) = Ink(pages(0)), sect As HashSet(Of Integer) = Ink(pages(1))
        Assert.True(beam.Count > 500 And sect.Count > 500)
        Assert.True(beam.Intersect(sect).Count < beam.Count / 2)
    End Sub

    ' Texts with commas and a quote as the inch symbol come back from a saved project unchanged.
    <Fact>
    Public Sub PreferencesComeBackFromASavedProjectUnchanged()
        SafeSession()
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_pp_" & Guid.NewGuid().ToString("N") & ".xml")
        Using w As New fDetMain
            Assert.Equal(FunctionResponse.OK, w.SaveDetailing(f))
            Assert.Equal(FunctionResponse.OK, w.OpenDetailing(f))
        End Using
        With cAppDet.PrefSets
            Assert.Equal("MK-01, MK02...", .GetPrefValUnitMain(DetDimensionUnitMain.RebarMarkType))
            Assert.Equal(", (Comma)", .GetPrefValUnitMain(DetDimensionUnitMain.BarMarkNumbSep))
            Assert.Equal("A,B,C", .GetDetPrefVal(DetPrefOptsMainSlab.SectionNoFormat))
            Assert.Equal("""", .Gen.GetMainPreference(DetPrefOptsMain.DetDimUnitFormatCombined)("InSymbol"))
        End With
    End Sub

    ' The engineering scale 1''=0'-3'' is a factor of 3, and the next scale up from the smallest
    ' (1''=0'-1'') is that scale itself.
    <Fact>
    Public Sub EngineeringScalesGiveTheirFactors()
        Dim L As New sDODrawingScalesList(0)
        Assert.Equal(3.0, L.GetFactor("1''=0'-3''"))
        Assert.Equal(1.0, L.FindClosestHigherScaleFact(1))
    End Sub

    ' An ACI model in kN-m gets the metric list; the standard's imperial scale names map onto it.
    <Fact>
    Public Sub ImperialStandardInMetricUnitsDrawsItsPlansAtAMetricScale()
        SafeSession(Function(t) t.Replace("<DataBaseUnits>3<", "<DataBaseUnits>6<").Replace("<PresentUnits>3<", "<PresentUnits>6<"))
        Dim plan As cGrView2D = cAppDet.Drawings(Captions().IndexOf("Slab Rebar Plan - Top Bars")).GrViews(0)
        Assert.Equal(100, plan.ScaleFactor)
        Assert.False(Double.IsNaN(plan.GetBounds.MinX))
        Assert.Contains("Slab Sections (4 of 4)", Captions())
    End Sub

    ' Landscape and a paper size picked in the dialog reach the printer: the print document is set
    ' to landscape, the page is of the chosen paper (Mono's preview keeps it upright) and what is
    ' printed on it is laid out wider than tall.
    <Fact>
    Public Sub PrintViewPrintsOnTheChosenPaperAndOrientation()
        SafeSession()
        Dim chosen As Printing.PaperSize = Nothing, page As Bitmap = Nothing
        Previewing(Sub(pc)
            Using w As New fDetMain
                GetControls(w).OfType(Of ListBox)().First().SelectedIndex = Captions().IndexOf("Beam Rebar")
                WhenOpen(Of fCDFilePrintView)(Sub(d)
                                                  Dim sizes = cApp.PrintDocView.PrinterSettings.PaperSizes.Cast(Of Printing.PaperSize).ToList()
                                                  Dim i As Integer = sizes.FindIndex(Function(z) z.Width <> sizes(0).Width AndAlso z.Height > z.Width)
                                                  chosen = sizes(i)
                                                  d.cboPaperSize.SelectedIndex = i
                                                  d.optLandscape.Checked = True
                                                  d.btnStartPrinting.PerformClick()
                                                  page = New Bitmap(pc.GetPreviewPageInfo()(0).Image)
                                                  Assert.True(cApp.PrintDocView.DefaultPageSettings.Landscape)
                                              End Sub, Sub() w.PrintView())
            End Using
        End Sub)
        Assert.Equal({chosen.Width, chosen.Height}.OrderBy(Function(v) v), {page.Width, page.Height}.OrderBy(Function(v) v))
        Dim ink As Func(Of Integer, Integer, Boolean) = Function(x, y) page.GetPixel(x, y).GetBrightness < 0.9
        Dim xs = Enumerable.Range(0, page.Width).Where(Function(x) Enumerable.Range(0, page.Height).Any(Function(y) ink(x, y))).ToList()
        Dim ys = Enumerable.Range(0, page.Height).Where(Function(y) Enumerable.Range(0, page.Width).Any(Function(x) ink(x, y))).ToList()
        Assert.True(xs.Last() - xs.First() > ys.Last() - ys.First())
    End Sub
End Class
