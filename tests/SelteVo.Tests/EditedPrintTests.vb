Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Print View of a view whose texts were edited with Edit View Text.
Public Class EditedPrintTests

    ' On the first idle moment a visible form of type T is open, inAct drives it (then it is closed).
    Private Shared Sub OnIdle(Of T As Form)(ByVal inAct As Action(Of T), ByVal inRun As Action)
        Dim seen As Boolean = False
        Dim h As EventHandler = Sub(s, e)
                                    Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                    If seen OrElse f Is Nothing OrElse Not f.Visible Then Return
                                    seen = True
                                    Try
                                        inAct(f)
                                    Finally
                                        If Not f.IsDisposed Then f.Close()
                                    End Try
                                End Sub
        AddHandler Application.Idle, h
        Try
            inRun()
        Finally
            RemoveHandler Application.Idle, h
        End Try
        Assert.True(seen)
    End Sub

    Private Shared Sub Click(ByVal pic As PictureBox, ByVal x As Integer, ByVal y As Integer)
        For Each m As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(m, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pic, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        Next
    End Sub

    ' The box of a printed page's dark pixels under its header band (top eighth).
    Private Shared Function InkBox(ByVal b As Bitmap) As Rectangle
        Dim x0 As Integer = b.Width, x1 As Integer = -1, y0 As Integer = b.Height, y1 As Integer = -1
        For y As Integer = b.Height \ 8 To b.Height - 1
            For x As Integer = 0 To b.Width - 1
                If b.GetPixel(x, y).GetBrightness < 0.5 Then
                    x0 = Math.Min(x0, x) : x1 = Math.Max(x1, x) : y0 = Math.Min(y0, y) : y1 = Math.Max(y1, y)
                End If
            Next
        Next
        Return Rectangle.FromLTRB(x0, y0, x1 + 1, y1 + 1)
    End Function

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
                OnIdle(Of fCDEditorText)(Sub(ed)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width \ 5, ed.picMain.Height \ 4)
                                             ed.miAddText.PerformClick()
                                             Click(ed.picMain, ed.picMain.Width * 3 \ 4, ed.picMain.Height * 3 \ 4)
                                             ed.miOK.PerformClick()
                                         End Sub, Sub() w.EditViewText())
                For Each fit As Boolean In {True, False}
                    OnIdle(Of fCDFilePrintView)(Sub(d)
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
