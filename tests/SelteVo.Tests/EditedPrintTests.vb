Imports System.Drawing
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Print View of a view whose texts were edited with Edit View Text.
Public Class EditedPrintTests

    ' Two texts added to B-1:Elevation with Edit View Text, above and left of the view and below and
    ' right of it; Print View then prints the view fitted (filling the width) and at 1''=8'-0'',
    ' with the bottom margin as deep as the top margin and header band, so the client area is the
    ' middle of the paper (drawn grey from the page image's corner). The texts are the ink's top
    ' left and bottom right corners, on the page, and the ink is centred on the paper to 1/200 of
    ' its height (texts framed a text height above where they are drawn put it 1/100 low).
    <Fact>
    Public Sub EditedViewPrintsFittedAndAtScaleCentredOnThePage()
        SafeSession()
        Dim pages As New List(Of Bitmap)
        Previewing(Sub(pc)
            Using w As New fDetMain
                GetControls(w).OfType(Of ListBox)().First().SelectedIndex = AllDrawings().ToList().FindIndex(Function(d) d.Caption = "Beam Rebar")
                WhenOpen(Of fCDEditorText)(Sub(ed)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width \ 20, ed.picMain.Height \ 20)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width * 9 \ 10, ed.picMain.Height * 9 \ 10)
                                             ed.miOK.PerformClick()
                                         End Sub, Sub() w.EditViewText())
                For Each fit As Boolean In {True, False}
                    WhenOpen(Of fCDFilePrintView)(Sub(d)
                                                    d.optUseScale.Checked = Not fit
                                                    d.optScaleToFit.Checked = fit
                                                    d.cboScale.SelectedIndex = d.cboScale.FindStringExact("1''=8'-0''")
                                                    d.txtBot.Text = "0.8"
                                                    d.btnStartPrinting.PerformClick()
                                                    pages.Add(New Bitmap(pc.GetPreviewPageInfo()(0).Image))
                                                End Sub, Sub() w.PrintView())
                Next
            End Using
        End Sub)
        Dim p As Bitmap = pages(0)
        Dim grey As Func(Of Integer, Integer, Boolean) = Function(x, y) p.GetPixel(x, y).ToArgb() = Color.Gray.ToArgb()
        Dim pw As Integer = Enumerable.Range(0, p.Width).Last(Function(x) grey(x, p.Height \ 2))
        Dim ph As Integer = Enumerable.Range(0, p.Height).Last(Function(y) grey(p.Width \ 2, y))
        Dim boxes As List(Of Rectangle) = pages.Select(Function(b) InkBox(b)).ToList()
        For I As Integer = 0 To 1
            Dim r As Rectangle = boxes(I), b As Bitmap = pages(I)
            Dim ink As Func(Of Integer, IEnumerable(Of Integer)) = Function(y) Enumerable.Range(0, b.Width).Where(Function(x) b.GetPixel(x, y).GetBrightness < 0.5)
            Assert.True(r.Left > 0 And r.Right < pw And r.Top < r.Bottom And r.Bottom < ph)
            Assert.True(ink(r.Top).Max() < r.Left + r.Width \ 10 And ink(r.Bottom).Min() > r.Right - r.Width \ 10)
            Assert.InRange((r.Left + r.Right) / 2 - pw / 2, -ph / 200, ph / 200)
            Assert.InRange((r.Top + r.Bottom) / 2 - ph / 2, -ph / 200, ph / 200)
        Next
        Assert.True(boxes(0).Width > 0.8 * pw)
    End Sub
End Class
