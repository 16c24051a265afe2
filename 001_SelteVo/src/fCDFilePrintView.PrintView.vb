Option Compare Text

Partial Class fCDFilePrintView
    ''' <summary>
    ''' Lays the view on a page of the chosen paper, orientation and margins, fitted to the page
    ''' or at the chosen drawing scale, and centred; then previews it (inPreviewOnly) or prints
    ''' it. Views holding only tables go to the table paths.
    ''' </summary>
    Public Function PrintView(ByVal inPreviewOnly As Boolean) As FunctionResponse
        If myView Is Nothing OrElse myPs Is Nothing OrElse myViewer Is Nothing Then Return FunctionResponse.NotOK
        Dim M As New sMargins2D(CDbl(txtTop.Text) * myUnitFactor, CDbl(txtLeft.Text) * myUnitFactor,
                                CDbl(txtBot.Text) * myUnitFactor, CDbl(txtRight.Text) * myUnitFactor, True)
        Dim W As Double = PrintDocView.DefaultPageSettings.PaperSize.Width / 100
        Dim H As Double = PrintDocView.DefaultPageSettings.PaperSize.Height / 100
        If PrintDocView.DefaultPageSettings.Landscape Then
            Dim T As Double = W : W = H : H = T
        End If
        myPage = New cReportPage(W, H, M, StdReportPageStyles.SingleView)

        If myView.View2D.CheckOnlyHasTables Then
            If optScaleToFit.Checked Then Return HandleSinglePageTablePrinting(inPreviewOnly)
            Return HandleMultiPageTablePrinting(inPreviewOnly)
        End If

        Dim V As cGrView2D = myView.Clone
        V.Ghost = False
        V.Selected = False
        If optScaleToFit.Checked Then
            V.ScaleToFitRectangle(myPage.ClientArea, chkAspectRatio.Checked)
        Else
            ' Printing at a drawing scale: a view drawn at 1:50 printed at 1:100 comes out half
            ' size.
            Dim F As Double = DrgScales.GetFactor(cboScale.Text)
            If F > 0 And V.ScaleFactor > 0 Then V.Scale(V.ScaleFactor / F)
        End If
        myPage.GrObjects.Add(V, "")
        myPage.CenterObjects()
        myPage.HeaderText("Title") = myView.Caption
        myPage.HeaderText("PageNo") = "1"

        If inPreviewOnly Then
            UpdatePreview()
            Return FunctionResponse.OK
        End If
        myViewPrinter.PrinterDocument = PrintDocView
        myViewPrinter.GraphicModel = myPage
        Return myViewPrinter.Print()
    End Function
End Class
