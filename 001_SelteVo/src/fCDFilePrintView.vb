' Print-setup dialog for one 2D graphic view: it lists the installed printers, paper sizes and
' sources, scales and margins, and redraws a preview in picPreview when a choice changes.
' Form_Load fills the controls through InitializeDisplay while myInternal is True, which makes
' most change handlers return early, and then clears the flag so later edits call PrintView. Paper
' choices are written to PrintDocView.DefaultPageSettings, which the table-layout routines read
' when they size each page. Margins are shown in the drawing units chosen by ComputeUnitFactor and
' are turned back into inches with myUnitFactor when a page is built.
Option Compare Text
Option Strict Off
Option Explicit On

Imports calvoNex

Public Class fCDFilePrintView
    Private myResponse As UserResponseTypes = UserResponseTypes.Ignore
    ''' <summary>
    ''' True while the form fills its own controls. Every change handler except the printer one
    ''' returns at once while it is set, so loading does not redraw once for each control.
    ''' </summary>
    Private myInternal As Boolean = True
    Private myModel As cGraphicModel
    Private myPage As cReportPage
    Private myDrgs As cDrawings
    Private myViewPrinter As cGrPrinterDrawing
    Private myViewer As cGraphicViewerGDI
    Private currDrgScalesID As Integer
    Private currDrgScale As Integer
    Private currDrgSizesID As Integer
    Private myPs As Printing.PrinterSettings
    Private myUnitFactor As Double   ' factor to convert drawing units to internal units
    Private myApproxUnitFact As Double
    ''' <summary>
    ''' Decimal places used to show margins: 1 for mm and cm, 2 for all other units.
    ''' </summary>
    Private myNDigit As Integer
    Private myEnablePrint As Boolean = False
    ''' <summary>
    ''' Paper sizes and sources are stored in the same order as the combo box items, so a selected
    ''' index picks the matching object.
    ''' </summary>
    Private myPapSizes() As Object
    Private myPapSources() As Object
    Private myView As cGrView2D

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        myInternal = True
        ConfromFormToZENLELIXStandards(Me)
        Me.Text = " Print View: Initializing..."
        Me.Cursor = Cursors.WaitCursor
        '
        EnableButtons(False)
        myViewPrinter = New cGrPrinterDrawing(PrintDocView)

        myPs = PrintDocView.PrinterSettings
        ' The document's own page settings carry the choices below to the preview and the print
        ' (the printer's DefaultPageSettings is a new copy on each read); each dialog starts from
        ' the printer's defaults, as its controls do.
        PrintDocView.DefaultPageSettings = New Printing.PageSettings(myPs)
        Me.Refresh()
        '
        Me.Cursor = Cursors.WaitCursor
        ' Must run after myPs and the page settings are set, because it fills the printer and
        ' paper lists from myPs. The buttons stay disabled until it returns.
        Call InitializeDisplay()
        EnableButtons(True)
        Me.Refresh()
        '
        Me.Cursor = Cursors.Default
        ' myView is Nothing if GrView was never set; in that case the Try falls back to a plain
        ' caption.
        Try
            Me.Text = " Print View:" & myView.Caption
        Catch e1 As Exception
            Me.Text = " Print View"
        End Try
        SetSafeHelp(Me, hlpMain, mDetHelp.WindowHelpIDs.PrintView)
        ' From here on the change handlers react to the user.
        myInternal = False
    End Sub
    ''' <summary>
    ''' Runs on every activation, not only the first, so each return to the dialog calls
    ''' PrintView(True) with myEnablePrint set. Any exception is ignored.
    ''' </summary>
    Private Sub fCDFilePrintView_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' this is the kludge to printing outlines
        '   -it gets printed here if enalbld
        '   -it gets disabled upon Button click
        Me.Cursor = Cursors.Default
        Try
            myEnablePrint = True
            PrintView(True)
            Me.Refresh()
        Catch e1 As Exception

        End Try

    End Sub


    Public ReadOnly Property UserResponse() As UserResponseTypes
        Get
            UserResponse = myResponse
        End Get
    End Property
    Public Property GrView() As cGrView2D
        Get
            GrView = myView
        End Get
        Set(ByVal Value As cGrView2D)
            ' Keeps the object returned by Value.Clone rather than Value itself and wraps it alone
            ' in a fresh cGraphicModel. Passing Nothing throws on Clone.
            myView = Value.Clone
            myModel = New cGraphicModel
            myModel.GrObjects.Add(myView, "")
        End Set
    End Property

    ''' <summary>
    ''' Fills the printer, paper, scale and margin controls, then builds the viewer on picPreview
    ''' and draws the first preview. It reads myView, so GrView has to be set before the form loads;
    ''' any exception stops the rest silently.
    ''' </summary>
    Private Function InitializeDisplay() As FunctionResponse
        Try
            Dim cntr As Integer
            Dim idefault As Integer = -1
            Dim colPrintersInstalled As Printing.PrinterSettings.StringCollection = Printing.PrinterSettings.InstalledPrinters
            '
            For cntr = 0 To colPrintersInstalled.Count - 1
                cboPrinter.Items.Add(colPrintersInstalled(cntr))
                ' With Option Compare Text this match ignores case. The last matching name wins,
                ' and if none matches idefault stays -1 and no printer is selected.
                If colPrintersInstalled(cntr) = myPs.PrinterName Then idefault = cntr
            Next
            ' Setting the index raises cboPrinter_SelectedIndexChanged, which updates
            ' myPs.PrinterName and reloads the paper lists even though myInternal is True.
            cboPrinter.SelectedIndex = idefault
            '
            Call UpdatePaperSizeSource()
            '
            currDrgScalesID = PrefMain.Drg.Setup.DrgScalesID - 1
            currDrgSizesID = PrefMain.Drg.Setup.DrgSizesID - 1

            ' Needs currDrgSizesID from the line above.
            Call ComputeUnitFactor()

            Dim drgS As Double
            Dim scalesCount As Integer
            currDrgScale = 7
            drgS = myView.ScaleFactor
            ' The GetIndex result minus one becomes the combo index; a result of 0 or less is
            ' clamped to the first scale.
            scalesCount = DrgScales.GetIndex(drgS)
            currDrgScale = scalesCount - 1
            If currDrgScale < 0 Then currDrgScale = 0
            UpdateCurrentDrawingScales()


            ' Default half-inch margins, shown in drawing units: with mm, 0.5 / (1/25.4) = 12.7,
            ' formatted with one digit as 12.7.
            Dim localMargins As New sMargins2D(0.5, 0.5, 0.5, 0.5, True)

            txtBot.Text = FormatNumber(localMargins.Bottom / myUnitFactor, myNDigit)
            txtLeft.Text = FormatNumber(localMargins.Left / myUnitFactor, myNDigit)
            txtRight.Text = FormatNumber(localMargins.Right / myUnitFactor, myNDigit)
            txtTop.Text = FormatNumber(localMargins.Top / myUnitFactor, myNDigit)

            '
            ' update viewer properties
            myViewer = New cGraphicViewerGDI(picPreview)
            With myViewer
                .ShowGrid = False
                .BackColor = picPreview.BackColor
                .ShowHover = False
                .AllowSelect = False
            End With
            '
            PrintView(True)
            '
        Catch e1 As Exception

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the size and source combos and their parallel arrays from the current myPs, so it
    ''' must run again whenever the printer name changes.
    ''' </summary>
    Private Function UpdatePaperSizeSource() As FunctionResponse
        '
        Try
            '
            '------------------------------------
            'get and set the paper sizes
            cboPaperSize.Items.Clear()
            Dim cntr As Integer
            Dim idefault As Integer = -1
            Dim sizeCount As Integer
            Dim sources As Integer
            Dim colPaperSizes As Printing.PrinterSettings.PaperSizeCollection = myPs.PaperSizes
            sizeCount = colPaperSizes.Count
            ReDim myPapSizes(sizeCount)
            For cntr = 0 To colPaperSizes.Count - 1
                cboPaperSize.Items.Add(colPaperSizes(cntr).PaperName)
                idefault = idefault + 1
                ' idefault rises in step with cntr, so each array slot matches the combo item at
                ' the same index.
                myPapSizes(idefault) = myPs.PaperSizes(cntr)
            Next
            ' For a printer with no paper sizes this assignment throws, and the Catch ends the
            ' method before the sources are loaded.
            cboPaperSize.SelectedIndex = 0
            '
            '-------------------------------------
            'get and set the paper sources
            cboPaperSource.Items.Clear()
            idefault = -1
            Dim colPaperSources As Printing.PrinterSettings.PaperSourceCollection = _
                myPs.PaperSources
            sources = colPaperSources.Count
            ReDim myPapSources(sources)
            For cntr = 0 To colPaperSources.Count - 1
                cboPaperSource.Items.Add(colPaperSources(cntr).SourceName)
                idefault = idefault + 1
                myPapSources(idefault) = myPs.PaperSources(cntr)
            Next
            If cboPaperSource.Items.Count > 0 Then cboPaperSource.SelectedIndex = 0
        Catch e1 As Exception

        End Try

    End Function

    ''' <summary>
    ''' Fills cboScale and selects currDrgScale. A view holding only tables gets fixed percentages
    ''' and is forced to index 4, which is 100%. Otherwise the captions of the current DrgScales
    ''' entry are listed, and currDrgScale must be within their count.
    ''' </summary>
    Private Sub UpdateCurrentDrawingScales()
        '
        cboScale.Items.Clear()
        If myView.View2D.CheckOnlyHasTables Then
            cboScale.Items.AddRange(New String() {"10%", "25%", "50%", "75%", "100%", "150%", "200%", "300%", "400%"})
            currDrgScale = 4
        Else
            cboScale.Items.AddRange(DrgScales.Item(currDrgScalesID + 1).Captions(True))
        End If
        cboScale.SelectedIndex = currDrgScale

    End Sub

    Private Sub optPortrait_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optPortrait.CheckedChanged
        If myInternal = True Then Exit Sub
        Try
            ' Writes to the document's own page settings; the layout routines read Landscape there
            ' to decide whether to swap paper width and height.
            PrintDocView.DefaultPageSettings.Landscape = False
            picLandscape.Visible = False
            picPortrait.Visible = True
            Me.Refresh()
            PrintView(True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub optLandscape_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLandscape.CheckedChanged
        If myInternal = True Then Exit Sub
        '
        Try
            PrintDocView.DefaultPageSettings.Landscape = True
            picLandscape.Visible = True
            picPortrait.Visible = False
            Me.Refresh()
            PrintView(True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cboPaperSize_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboPaperSize.SelectedIndexChanged
        If myInternal = True Then Exit Sub
        Try
            Dim xCntr As Integer = cboPaperSize.SelectedIndex
            ' The same index works for the array because myPapSizes was filled in combo order.
            PrintDocView.DefaultPageSettings.PaperSize = myPapSizes(xCntr)
            PrintView(True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cboPaperSource_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboPaperSource.SelectedIndexChanged
        If myInternal = True Then Exit Sub
        Try
            Dim xCntr As Integer = cboPaperSource.SelectedIndex
            ' Only the page settings change here; unlike a size change, no redraw follows.
            PrintDocView.DefaultPageSettings.PaperSource = myPapSources(xCntr)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cboPrinter_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboPrinter.SelectedIndexChanged
        ' Runs before the myInternal check, so during load the printer choice still reaches myPs
        ' and the size and source lists are rebuilt for that printer.
        myPs.PrinterName = cboPrinter.Text
        Call UpdatePaperSizeSource()
        If myInternal = True Then Exit Sub
        Try
            PrintView(True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnStartPrinting_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStartPrinting.Click
        '
        Try
            myEnablePrint = True
            ' The only call in this form that passes False; all other handlers pass True.
            PrintView(False)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Turns the print button and every option frame on or off together; Form_Load disables them
    ''' while it initializes.
    ''' </summary>
    Private Function EnableButtons(ByRef inVal As Boolean)
        btnStartPrinting.Enabled = inVal
        fraPrinter.Enabled = inVal
        fraPaper.Enabled = inVal
        fraOrientation.Enabled = inVal
        fraDrawings.Enabled = inVal
        Frame4.Enabled = inVal
        GroupBox1.Enabled = inVal
    End Function


    ''' <summary>
    ''' Lays out each table of myView on its own report page. Every table is copied, moved to the
    ''' origin, scaled uniformly to fit the printable area, placed alone in a copy of the view and
    ''' centered on a page sized from the chosen paper. Each page is then printed, or for a preview
    ''' shown in turn, so the preview ends on the last table.
    ''' </summary>
    Private Function HandleMultiPageTablePrinting(ByVal inPreviewOnly As Boolean) As FunctionResponse
        Dim viewModel As cReportPage
        Dim localTitle As String = ""
        Dim localMargins As sMargins2D
        Dim Word As Boolean

        '
        localMargins.Left = CDbl(txtLeft.Text) * myUnitFactor
        localMargins.Right = CDbl(txtRight.Text) * myUnitFactor
        localMargins.Top = CDbl(txtTop.Text) * myUnitFactor
        localMargins.Bottom = CDbl(txtBot.Text) * myUnitFactor
        localMargins.Absolute = True


        Dim viewPaperWidth As Double
        ' PaperSize dimensions are in hundredths of an inch, so Letter's 850 by 1100 becomes 8.5
        ' by 11.
        viewPaperWidth = PrintDocView.DefaultPageSettings.PaperSize.Width / 100

        Dim viewPaperHeight As Double
        viewPaperHeight = PrintDocView.DefaultPageSettings.PaperSize.Height / 100

        Dim view2D As sView2D = myView.View2D.Duplicate

        Dim Tables As sTextTables = view2D.Tables

        Dim xCntr As Integer = Tables.Count


        If xCntr > 1 Then
            lblTables.Text = "(Table will be printed on " & xCntr.ToString & " pages.)"
            lblTables.Visible = True

        Else
            lblTables.Visible = False
        End If
        ' myPage must already be set. Its client area, shrunk by small fixed margins, is the space
        ' every table is fitted into.
        Dim printableArea As sRectangle2D = myPage.ClientArea
        printableArea.AdjustByMargins(New sMargins2D(0.05, 0.05, 0.1, 0.05, False))    ' leave inches at each side

        Word = chkAspectRatio.Checked


        ' Tables are indexed from 1 here, which matches the array built below with slot 0 left as
        ' Nothing.
        For x As Integer = 1 To xCntr


            Dim table As sTextTable = Tables.Tables(x).Duplicate
            ' Moves the copy so its border corner sits at the origin and clears both translations,
            ' so the table starts at the origin before it is scaled.
            table.Move(-table.Border.X1, -table.Border.Y1)
            table.TransGlobal.Dx = 0
            table.TransGlobal.Dy = 0
            table.TransLocal.Dx = 0
            table.TransLocal.Dy = 0

            Dim etableBorder As sRectangle2D = table.Border
            Dim pageAsp As Double = printableArea.Width / printableArea.Height

            Dim scale, scaleX, scaleY As Double

            ' A uniform scale keeps the table's proportions. With a printable area of 8 by 10
            ' (aspect 0.8), a 16 by 4 table (aspect 4) is fitted by width: scale 16 / 8 = 2,
            ' giving 8 by 2. A 4 by 20 table is fitted by height: scale 20 / 10 = 2, giving 2 by
            ' 10.
            If etableBorder.Width / etableBorder.Height > pageAsp Then
                ' Ent is wider than the target region
                Dim W2 As Double = printableArea.Width / pageAsp
                scale = printableArea.Width / W2
                scale = etableBorder.Width / printableArea.Width
                scaleX = scale
                scaleY = scale
            Else
                scale = etableBorder.Height / printableArea.Height
                scaleX = scale
                scaleY = scale
            End If


            table.Scale(1 / scaleX, 1 / scaleY)


            ' The copy's table list is replaced by just this table, so each page shows one table.
            view2D.Tables.Tables = New sTextTable() {Nothing, table}

            view2D.UpdateEntitiesList()
            Dim getView As New cGrView2D
            getView.IsCurrent = True

            getView.View2D = view2D
            getView.ComputeBounds()

            If PrintDocView.DefaultPageSettings.Landscape Then
                ' Landscape swaps the paper dimensions, making the page wider than it is tall.
                viewModel = New cReportPage(viewPaperHeight, viewPaperWidth, localMargins, StdReportPageStyles.SingleView)
            Else
                viewModel = New cReportPage(viewPaperWidth, viewPaperHeight, localMargins, StdReportPageStyles.SingleView)
            End If


            viewModel.GrObjects.Add(getView, "")
            viewModel.CenterObjects()
            ' Every page gets the header page number 1 and an empty title.
            viewModel.HeaderText("PageNo") = "1"
            viewModel.HeaderText("Title") = localTitle

            getView.Move(0, 0.5, 0)


            ' When printing, Print runs once for each table, and its result is not acted on.
            If Not inPreviewOnly Then
                myViewPrinter.PrinterDocument = PrintDocView
                myViewPrinter.GraphicModel = viewModel
                If myViewPrinter.Print() = FunctionResponse.OK Then
                End If
            Else

                ' Each preview pass replaces the viewer's model, so only the last table stays on
                ' screen.
                myViewer.GraphicModel = viewModel
                myViewer.ResetView(True)
                myViewer.RefreshDisplay()
                Me.Refresh()
            End If
        Next
    End Function

    ''' <summary>
    ''' Same page layout as the multi-table routine, except that the whole view's outline is fitted
    ''' as one piece onto a single page and the label about table pages is hidden.
    ''' </summary>
    Private Function HandleSinglePageTablePrinting(ByVal inPreviewOnly As Boolean) As FunctionResponse
        Dim viewModel As cReportPage
        Dim localTitle As String = ""
        Dim localMargins As sMargins2D
        Dim Word As Boolean

        lblTables.Visible = False
        '
        localMargins.Left = CDbl(txtLeft.Text) * myUnitFactor
        localMargins.Right = CDbl(txtRight.Text) * myUnitFactor
        localMargins.Top = CDbl(txtTop.Text) * myUnitFactor
        localMargins.Bottom = CDbl(txtBot.Text) * myUnitFactor
        localMargins.Absolute = True


        Dim viewPaperWidth As Double
        viewPaperWidth = PrintDocView.DefaultPageSettings.PaperSize.Width / 100

        Dim viewPaperHeight As Double
        viewPaperHeight = PrintDocView.DefaultPageSettings.PaperSize.Height / 100

        Dim view2D As sView2D = myView.View2D.Duplicate
        ' The outline of the entire view, not of one table, sets the scale.
        Dim etableBorder As sRectangle2D = view2D.Outline

        Dim printableArea As sRectangle2D = myPage.ClientArea
        Word = chkAspectRatio.Checked

        printableArea.AdjustByMargins(New sMargins2D(0.05, 0.05, 0.1, 0.05, False))    ' leave inches at each side


        Dim pageAsp As Double = printableArea.Width / printableArea.Height

        Dim scale, scaleX, scaleY As Double

        If etableBorder.Width / etableBorder.Height > pageAsp Then
            ' Ent is wider than the target region
            Dim W2 As Double = printableArea.Width / pageAsp
            scale = printableArea.Width / W2
            scale = etableBorder.Width / printableArea.Width
            scaleX = scale
            scaleY = scale
        Else
            scale = etableBorder.Height / printableArea.Height
            scaleX = scale
            scaleY = scale
        End If


        ' Scales the whole copied view by the reciprocal, so its limiting side exactly spans the
        ' printable area.
        view2D.Scale(1 / scaleX, 1 / scaleY)


        Dim getView As New cGrView2D
        getView.IsCurrent = True

        getView.View2D = view2D
        getView.ComputeBounds()

        If PrintDocView.DefaultPageSettings.Landscape Then
            viewModel = New cReportPage(viewPaperHeight, viewPaperWidth, localMargins, StdReportPageStyles.SingleView)
        Else
            viewModel = New cReportPage(viewPaperWidth, viewPaperHeight, localMargins, StdReportPageStyles.SingleView)
        End If


        viewModel.GrObjects.Add(getView, "")
        viewModel.CenterObjects()
        viewModel.HeaderText("PageNo") = "1"
        viewModel.HeaderText("Title") = localTitle

        getView.Move(0, 0.5, 0)


        If Not inPreviewOnly Then
            myViewPrinter.PrinterDocument = PrintDocView
            myViewPrinter.GraphicModel = viewModel
            If myViewPrinter.Print() = FunctionResponse.OK Then
            End If
        Else

            myViewer.GraphicModel = viewModel
            myViewer.ResetView(True)
            myViewer.RefreshDisplay()
            Me.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Picks the number of inches per drawing unit and the display digits from the units of the
    ''' current drawing size; any other unit is treated as inches. Example: cm gives 0.3937 inches
    ''' per unit, so a 0.5 inch margin shows as 1.3 with one digit.
    ''' </summary>
    Private Sub ComputeUnitFactor()
        Try
            Dim drgUnits As String
            '
            drgUnits = cAppDet.DrgSizes(currDrgSizesID + 1).Units
            If drgUnits = "mm" Then
                myNDigit = 1
                myUnitFactor = 1 / 25.4
                myApproxUnitFact = 0.04
            ElseIf drgUnits = "m" Then
                myNDigit = 2
                myUnitFactor = 39.37
                myApproxUnitFact = 0.025
            ElseIf drgUnits = "in" Then
                myNDigit = 2
                myUnitFactor = 1
                myApproxUnitFact = 1
            ElseIf drgUnits = "ft" Then
                myNDigit = 2
                myUnitFactor = 12
                myApproxUnitFact = 12
            ElseIf drgUnits = "cm" Then
                myNDigit = 1
                myUnitFactor = 0.3937007874015748
                myApproxUnitFact = 0.4
            Else
                myNDigit = 2
                myUnitFactor = 1
                myApproxUnitFact = 1
            End If
        Catch e1 As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The print document is shared, so a closed dialog's printer lets go of it and does not
    ''' print its page again with the next dialog's.
    ''' </summary>
    Private Sub fCDFilePrintView_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If myViewPrinter IsNot Nothing Then myViewPrinter.PrinterDocument = Nothing
    End Sub

    Private Sub btnDone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDone.Click
        '
        Me.Close()
    End Sub

    Private Sub optUseScale_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optUseScale.CheckedChanged
        '
        If myInternal = True Then Exit Sub
        ' The scale list is usable only while the fixed-scale option is checked.
        cboScale.Enabled = optUseScale.Checked
        Try
            PrintView(True)

        Catch e1 As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows myPage itself in the viewer and refits the view to it.
    ''' </summary>
    Private Function UpdatePreview() As FunctionResponse
        myViewer.GraphicModel = myPage
        myViewer.ResetView(True)
        myViewer.RefreshDisplay()
    End Function

    Private Sub cboScale_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScale.SelectedIndexChanged
        If myInternal = True Then Exit Sub
        ' Keeps the chosen index, which UpdateCurrentDrawingScales uses as the selection if it
        ' runs again.
        currDrgScale = cboScale.SelectedIndex
        Try
            PrintView(True)
        Catch e1 As Exception

        End Try
    End Sub


    Private Sub chkAspectRatio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAspectRatio.CheckedChanged
        If myInternal = True Then Exit Sub
        Try
            PrintView(True)
        Catch e1 As Exception

        End Try
    End Sub

    Private Sub optScaleToFit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optScaleToFit.CheckedChanged
        If myInternal = True Then Exit Sub
        Try
            PrintView(True)
        Catch e1 As Exception

        End Try
    End Sub


    ''' <summary>
    ''' One handler serves all four margin boxes, so each keystroke triggers a redraw. Any exception
    ''' from it is ignored, so partly typed text does not stop editing.
    ''' </summary>
    Private Sub txtTop_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged, txtBot.TextChanged, txtLeft.TextChanged, txtTop.TextChanged
        If myInternal = True Then Exit Sub
        Try
            PrintView(True)
        Catch e1 As Exception

        End Try

    End Sub
End Class
