Option Compare Text
Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' Prints a graphic model (drawing or report page) on one page of a PrintDocument, fitted to the
''' paper and centred; a report page in inches comes out at full size.
''' </summary>
Public Class cGrPrinterDrawing
    Private WithEvents myDoc As PrintDocument
    Private myModel As cGraphicModel

    Public Sub New(ByVal inDoc As PrintDocument)
        myDoc = inDoc
    End Sub
    Public Property PrinterDocument As PrintDocument
        Get
            Return myDoc
        End Get
        Set(value As PrintDocument)
            myDoc = value
        End Set
    End Property
    Public Property GraphicModel As cGraphicModel
        Get
            Return myModel
        End Get
        Set(value As cGraphicModel)
            myModel = value
        End Set
    End Property
    ''' <summary>
    ''' NotOK when there is no document or model, or the printer fails.
    ''' </summary>
    Public Function Print() As FunctionResponse
        If myDoc Is Nothing Or myModel Is Nothing Then Return FunctionResponse.NotOK
        Try
            myDoc.Print()
            Return FunctionResponse.OK
        Catch ex As Exception
            cApp.HandleException(ex, "cGrPrinterDrawing.Print", "Unable to Print", ExceptionActions.AddToLog)
            Return FunctionResponse.NotOK
        End Try
    End Function
    Private Sub myDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles myDoc.PrintPage
        e.HasMorePages = False
        DrawPage(e.Graphics, e.PageBounds, e.PageSettings.HardMarginX, e.PageSettings.HardMarginY)
    End Sub
    ''' <summary>
    ''' Draws the model fitted and centred on a page of inPageBounds (hundredths of an inch, the
    ''' printer's page units), in points (0.72 per hundredth) so text and lines share one unit;
    ''' the Graphics origin sits at the printable corner, inHardX/inHardY from the paper's edge.
    ''' </summary>
    Public Sub DrawPage(ByVal inPaper As Graphics, ByVal inPageBounds As Rectangle, ByVal inHardX As Double, ByVal inHardY As Double)
        If myModel Is Nothing Then Exit Sub
        Dim B As sBounds2D = myModel.GetBounds()
        If Not B.IsValid Then Exit Sub
        Dim W As Double = inPageBounds.Width, H As Double = inPageBounds.Height
        Dim BW As Double = Math.Max(B.MaxX - B.MinX, 0.000001), BH As Double = Math.Max(B.MaxY - B.MinY, 0.000001)
        Dim S As Double = Math.Min(W / BW, H / BH)
        Dim Dx As Double = (W - BW * S) / 2 - B.MinX * S - inHardX
        Dim Dy As Double = H - (H - BH * S) / 2 + B.MinY * S - inHardY
        Dim OldDev As OutputDevices = cApp.OutputDevice
        cApp.OutputDevice = OutputDevices.Printer
        Try
            Dim V As New cGraphicViewerGDI With {.GraphicModel = myModel}
            inPaper.PageUnit = GraphicsUnit.Point
            V.DrawModelTo(inPaper, S * 0.72, Dx * 0.72, Dy * 0.72, 1.0)
        Finally
            cApp.OutputDevice = OldDev
        End Try
    End Sub
End Class
