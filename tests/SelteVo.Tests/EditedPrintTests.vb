Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Print View of a view whose texts were edited with Edit View Text.
Public Class EditedPrintTests

    ' Two texts added to B-1:Elevation with Edit View Text; Print View then prints the view with
    ' its texts on the page and centred, fitted (filling the width) and at 1''=8'-0''.
    <Fact>
    Public Sub EditedViewPrintsFittedAndAtScaleCentredOnThePage()
        SafeSession()
        Dim pc As New PreviewPrintController, pages As New List(Of Bitmap)
        cApp.PrintDocView.PrintController = pc
        Try
            Using w As New fDetMain
                GetControls(w).OfType(Of ListBox)().First().SelectedIndex = AllDrawings().ToList().FindIndex(Function(d) d.Caption = "Beam Rebar")
                WhenOpen(Of fCDEditorText)(Sub(ed)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width \ 5, ed.picMain.Height \ 4)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width * 3 \ 4, ed.picMain.Height * 3 \ 4)
                                             ed.miOK.PerformClick()
                                         End Sub, Sub() w.EditViewText())
                For Each fit As Boolean In {True, False}
                    WhenOpen(Of fCDFilePrintView)(Sub(d)
                                                    d.optUseScale.Checked = Not fit
                                                    d.optScaleToFit.Checked = fit
                                                    d.cboScale.SelectedIndex = d.cboScale.FindStringExact("1''=8'-0''")
                                                    d.btnStartPrinting.PerformClick()
                                                    pages.Add(New Bitmap(pc.GetPreviewPageInfo()(0).Image))
                                                End Sub, Sub() w.PrintView())
                Next
            End Using
        Finally
            cApp.PrintDocView.PrintController = New StandardPrintController
        End Try
        Dim boxes As List(Of Rectangle) = pages.Select(Function(b) InkBox(b)).ToList()
        For Each r As Rectangle In boxes
            Assert.True(r.Left > 0 And r.Right < pages(0).Width And r.Top < r.Bottom And r.Bottom < pages(0).Height)
            Assert.InRange((r.Left + r.Right) / 2 / pages(0).Width, 0.45, 0.55)
            Assert.InRange((r.Top + r.Bottom) / 2 / pages(0).Height, 0.45, 0.55)
        Next
        Assert.True(boxes(0).Width > 0.8 * pages(0).Width)
    End Sub
End Class
