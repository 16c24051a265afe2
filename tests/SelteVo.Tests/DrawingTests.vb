Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

''' <summary>
''' The tests that read or change application-wide state (cAppDet preferences, cApp.UndoList) call
''' StartWithPreferences first; the table tests build their objects alone and skip it.
''' </summary>
Public Class DrawingTests

    ''' <summary>
    ''' Brings up a session: initializes the application, reads an activation record from a
    ''' throwaway XML file, installs it with its preferences, and gives the application an empty
    ''' undo list.
    ''' </summary>
    Private Shared Sub StartWithPreferences()
        ' Later steps read preferences and the drawing setup through cAppDet, so a failed
        ' initialization stops the test here instead of in an unrelated assertion.
        Assert.Equal(FunctionResponse.OK, mDetailing.InitializeApplication())
        ' A new GUID in the name keeps repeated or parallel runs from writing the same temporary
        ' file.
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_drw_" & Guid.NewGuid().ToString("N") & ".csx")
        File.WriteAllLines(f, {"<ZENLELIXDetAppActivation>", "<ProgName>Detailer</ProgName>", "<DataBaseUnits>3</DataBaseUnits>",
                               "<DesignCodes>ACI 318-05</DesignCodes>", "</ZENLELIXDetAppActivation>"})
        Dim x As New cXMLFile(f, OpenMode.Input)
        Dim act As New sDetAppActivation(0)
        ' The path given to ReadFromXML is the root element written on the file's first line.
        act.ReadFromXML(x, "/ZENLELIXDetAppActivation")
        ' The reader is closed before File.Delete so the file is no longer held open when it is
        ' removed.
        x.CloseFile()
        File.Delete(f)
        cAppDet.DetActivation = act
        cAppDet.DetActivation.InitialzePreferences()
        ' A fresh undo list lets the undo test expect its count to return to zero.
        cApp.UndoList = New cOperations
    End Sub

    ' An ISO sheet is sized in inches at 25.4 mm to the inch: A1, 841 x 594 mm, is 33.11 x 23.39.
    <Fact>
    Public Sub MetricSheetIsSizedInInches()
        Dim S As New sDODrawingSizesList(0.0)
        ' 841 / 25.4 = 33.110 and 594 / 25.4 = 23.386, which match the asserted values to two
        ' decimals.
        Assert.Equal(33.11, S.GetDrawingWidth(2, 4), 2)
        Assert.Equal(23.39, S.GetDrawingHeight(2, 4), 2)
    End Sub

    ' A plan view in drawing units: a w x h rectangle at the origin, a dimension line under it
    ' and a text in it.
    Private Shared Function PlanView(ByVal w As Double, ByVal h As Double, ByVal cap As String) As cGrView2D
        Dim V As New sView2D(cap)
        ' The four lines run round the rectangle from the origin and close back on it.
        V.Lines.Add(New sLine2D(0, 0, w, 0))
        V.Lines.Add(New sLine2D(w, 0, w, h))
        V.Lines.Add(New sLine2D(w, h, 0, h))
        V.Lines.Add(New sLine2D(0, h, 0, 0))
        ' The caption is fixed text, not measured from w; the line runs from (0, -1) to (w, -1),
        ' one unit below the bottom edge.
        V.DimLines.Add(New sDimLine2D("10'-0""", New sPoint2D(0, -1), New sPoint2D(w, -1), New sPoint2D(0, -1)))
        Dim T As New sTextBox("PLAN A", New sPoint2D(2, 2), 0)
        T.TextProps = New sTextProperties(Color.Blue, "Arial", 10)
        V.Annotations.Add(T)
        V.ScaleX = 48 : V.ScaleY = 48
        ' The entity list and bounds are rebuilt only after every entity is added, so layout and
        ' ProjectedBounds see the whole view.
        V.UpdateEntitiesList()
        V.ComputeBounds()
        Return New cGrView2D With {.View2D = V, .Caption = cap, .ViewType = MemberDetViewTypes.Plan, .IsCurrent = True}
    End Function

    ' True when some pixel within 1 of (x, y) is dark.
    Private Shared Function Inked(ByVal img As Bitmap, ByVal x As Single, ByVal y As Single) As Boolean
        ' A 3 x 3 block around the rounded point is searched, so a line drawn a pixel off still
        ' counts; GetPixel throws for a point within one pixel of the image edge.
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                Dim c As Color = img.GetPixel(CInt(x) + dx, CInt(y) + dy)
                ' Only red and green are tested, so blue text (0, 0, 255) counts as dark like
                ' black lines, while white paper (255) never does.
                If c.R < 160 And c.G < 160 Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub SheetLaidOutForViewsIsDrawnZoomedPannedAndPicked()
        StartWithPreferences()
        Dim Vs As New cGrViews2D
        Vs.Add(PlanView(10, 5, "Plan A"), "")
        Vs.Add(PlanView(6, 4, "Plan B"), "")
        ' Both views are expected to fit on a single sheet built on the given template drawing and
        ' its setup.
        Dim Drgs As cDrawings = cDetailer.GetDrawingsForViews(Vs, DrawingTypes.SlabPlan, New cDrawing("Temp", cAppDet.PrefMain.Drg.Setup))
        Assert.Equal(1, Drgs.Count)
        Dim D As cDrawing = Drgs(0)
        Assert.Equal(2, D.GrViews.Count)
        ' Both views sit in the net area, side by side.
        Dim N As sRectangle2D = D.GetNetArea()
        Dim B0 As sBounds2D = D.GrViews(0).ProjectedBounds, B1 As sBounds2D = D.GrViews(1).ProjectedBounds
        For Each B As sBounds2D In {B0, B1}
            Assert.InRange(B.MinX, N.X1, N.GetX2)
            Assert.InRange(B.MaxY, N.Y1, N.GetY2)
        Next
        ' Side by side: the second view starts to the right of where the first ends.
        Assert.True(B1.MinX > B0.MaxX)

        Using Pic As New PictureBox With {.Size = New Size(600, 400)}
            Dim Vw As New cGrViewerDrawing(Pic)
            Vw.GraphicModel = D
            ' After ResetView both corners of the sheet, (0, 0) and (width, height), must map
            ' inside the 600 x 400 picture.
            Vw.ResetView()
            ' The whole sheet is on screen and the view's left edge is drawn.
            Assert.InRange(Vw.ProjectedToDeviceX(0), 0, 600)
            Assert.InRange(Vw.ProjectedToDeviceX(cAppDet.PrefMain.Drg.Setup.GetWidth), 0, 600)
            Assert.InRange(Vw.ProjectedToDeviceY(0), 0, 400)
            Assert.InRange(Vw.ProjectedToDeviceY(cAppDet.PrefMain.Drg.Setup.GetHeight), 0, 400)
            ' A point on Plan B's left edge, two units above its bottom, read from the bitmap the
            ' viewer draws into.
            Dim P As PointF = Vw.ProjectedToDevice(New sPoint2D(B1.MinX, B1.MinY + 2))
            Assert.True(Inked(CType(Pic.Image, Bitmap), P.X, P.Y))

            Dim S As Double = Vw.ZoomScale
            Vw.ZoomIn()
            ' One ZoomIn multiplies the scale by 1.25 and ZoomPrevious restores the earlier scale.
            Assert.Equal(S * 1.25, Vw.ZoomScale, 6)
            Vw.ZoomPrevious()
            Assert.Equal(S, Vw.ZoomScale, 6)

            Vw.DrawMode = GrViewerModes.MovePan
            Dim X0 As Single = Vw.ProjectedToDeviceX(0)
            ' A pan drag of 40 pixels right and 20 down must move the sheet origin 40 pixels
            ' right; the vertical shift is not checked.
            Mouse(Pic, "OnMouseDown", 100, 100)
            Mouse(Pic, "OnMouseMove", 140, 120)
            Mouse(Pic, "OnMouseUp", 140, 120)
            Assert.Equal(X0 + 40, Vw.ProjectedToDeviceX(0), 3)

            ' A click on the second view's edge picks that view alone.
            Vw.DrawMode = GrViewerModes.SelectGen
            Dim Picked As cGraphicObjects = Nothing
            ' The handler keeps the list raised by the selection so the pick can be checked after
            ' the click.
            AddHandler Vw.ObjectsSelected, Sub(sender, l) Picked = l
            P = Vw.ProjectedToDevice(New sPoint2D(B1.MinX, B1.MinY + 2))
            Mouse(Pic, "OnMouseDown", P.X, P.Y)
            Mouse(Pic, "OnMouseUp", P.X, P.Y)
            Assert.Equal(1, Picked.Count)
            ' The picked object is the second view object itself, not the drawing holding it.
            Assert.Same(D.GrViews(1), Picked(0))
        End Using
    End Sub

    <Fact>
    Public Sub ViewWrittenToGraphicFileReadsBackTheSameEntities()
        StartWithPreferences()
        Dim V As cGrView2D = PlanView(10, 5, "Plan A")
        Dim F As String = Path.Combine(Path.GetTempPath(), "sv_" & Guid.NewGuid().ToString("N") & ".grf")
        Dim W As New cGraphicFileWriter(F)
        V.WriteToGraphicFile(W)
        W.Close()
        Dim R As New cGraphicFileReader(F)
        ' The file is deleted right after the reader is made, so every record checked below must
        ' already be in the reader.
        File.Delete(F)

        Assert.Equal(W.Count, R.Records.Count)
        Dim Ls As sLines2D = V.View2D.Lines
        ' The view's lines are numbered from 1, the reader's from 0; they must come back in the
        ' order they were added.
        For I As Integer = 1 To 4
            Assert.Equal(Ls(I).Pt1.X, R.Lines(I - 1).Pt1.X)
            Assert.Equal(Ls(I).Pt1.Y, R.Lines(I - 1).Pt1.Y)
            Assert.Equal(Ls(I).Pt2.X, R.Lines(I - 1).Pt2.X)
            Assert.Equal(Ls(I).Pt2.Y, R.Lines(I - 1).Pt2.Y)
        Next
        Dim Dm As sDimLine2D = R.DimLines.Single
        Assert.Equal("10'-0""", Dm.Caption)
        ' Pt2 is (w, -1) of PlanView's dimension line with w = 10.
        Assert.Equal(10.0, Dm.Pt2.X)
        Assert.Equal(-1.0, Dm.Pt2.Y)
        Dim T As sTextBox = R.TextBoxes.First(Function(b) b.Text = "PLAN A")
        Assert.Equal(2.0, T.RefPoint.X)
        ' Colours are compared as ARGB values because Color equality also compares names, so
        ' Color.Blue and an equal colour read from a file could differ.
        Assert.Equal(Color.Blue.ToArgb, T.TextProps.Color.ToArgb)
    End Sub

    <Fact>
    Public Sub PageSentToAPrintDocumentDrawsItsView()
        StartWithPreferences()
        Dim Pg As New cReportPage(8.5, 11, New sMargins2D(0.5, 0.5, 0.5, 0.5, True), StdReportPageStyles.SingleView)
        Dim V As cGrView2D = PlanView(10, 5, "Plan A")
        ' Fitting to the page's client area, then centring, sets the ProjectedBounds read below in
        ' page inches.
        V.ScaleToFitRectangle(Pg.ClientArea, True)
        Pg.GrObjects.Add(V)
        Pg.CenterObjects()
        Dim B As sBounds2D = V.ProjectedBounds
        Dim Doc As New PrintDocument
        Dim Prn As New cGrPrinterDrawing(Doc) With {.GraphicModel = Pg}
        ' The page the printer would print, in hundredths of an inch: 8.5 x 11 in fills it at
        ' 100 units per inch.
        Using Bmp As New Bitmap(850, 1100)
            Bmp.SetResolution(100, 100)
            Using G As Graphics = Graphics.FromImage(Bmp)
                G.Clear(Color.White)
                ' The margin rectangle is the half-inch margins at 100 units per inch: 0.5 in is
                ' 50, leaving 750 x 1000.
                Dim Args As New PrintPageEventArgs(G, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), New PageSettings)
                ' OnPrintPage is protected, so it is invoked through reflection to raise the print
                ' handler without a printer.
                GetType(PrintDocument).GetMethod("OnPrintPage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Doc, New Object() {Args})
                ' A single view fits on one page, so no further page is asked for.
                Assert.False(Args.HasMorePages)
            End Using
            ' The view's left edge (plan line x = 0) lands at its inch position on paper.
            Dim Y As Single = CSng(1100 - (B.MinY + B.MaxY) / 2 * 100)
            Assert.True(Inked(Bmp, CSng(B.MinX * 100), Y))
            ' 20 pixels, 0.2 in, left of the edge the paper must still be blank.
            Assert.False(Inked(Bmp, CSng(B.MinX * 100) - 20, Y))
        End Using
    End Sub

    <Fact>
    Public Sub TextEditAndDragAreUndoneThroughTheUndoList()
        StartWithPreferences()
        Dim M As New cGraphicModel
        Dim T As New cGrEntTextInRect(3, 3, 0.1, 0.1, "Old")
        M.GrObjects.Add(T)
        Using Pic As New PictureBox With {.Size = New Size(400, 300)}, Box As New TextBox
            Dim Vw As New cGraphicViewerGDI(Pic) With {.GraphicModel = M, .TextBox = Box}
            Vw.ResetView()
            ' In-place edit: Enter keeps the typed text and records the old one.
            Vw.ActivateTextBoxEditing(T)
            Box.Text = "New"
            ' OnKeyDown is protected; Enter is sent through reflection to end the in-place edit.
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Box, New Object() {New KeyEventArgs(Keys.Enter)})
            Assert.Equal("New", T.Text)
            Assert.Equal("Edit Text", cApp.UndoList.Item(cApp.UndoList.Count - 1).IDName)
            Vw.UndoOperation()
            Assert.Equal("Old", T.Text)
            ' Undoing removes the only entry, so the fresh list is empty again.
            Assert.Equal(0, cApp.UndoList.Count)

            ' Click selects, a drag then moves the selection; the model undoes the move.
            Dim Tb As sBounds2D = T.GetBounds()
            Dim P As PointF = Vw.ProjectedToDevice(New sPoint2D(Tb.MidX, Tb.MidY))
            Mouse(Pic, "OnMouseDown", P.X, P.Y)
            Mouse(Pic, "OnMouseUp", P.X, P.Y)
            Assert.True(T.Selected)
            ' The press on the already selected text starts a drag of the selection rather than a
            ' new pick.
            Mouse(Pic, "OnMouseDown", P.X, P.Y)
            Mouse(Pic, "OnMouseMove", P.X + 40, P.Y)
            Mouse(Pic, "OnMouseUp", P.X + 40, P.Y)
            ' The 40 pixel move becomes DeviceToProjectedW(40) drawing units added to the starting
            ' x of 3.
            Assert.Equal(3 + Vw.DeviceToProjectedW(40), T.TextBox.RefPoint.X, 6)
            ' The move is undone through the model with the last entry on the undo list.
            Assert.Equal(FunctionResponse.OK, M.UndoEnitityOperation(cApp.UndoList.Item(cApp.UndoList.Count - 1)))
            Assert.Equal(3.0, T.TextBox.RefPoint.X, 6)
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleTableIsWrittenAsSeparatedText()
        Dim T As New sTextTable(0, 0, 4, 2, 2, 2)
        T.Caption = "Bar Schedule"
        T.DefineRow(1, 0.5, VerAlignTypes.Mid, "Mark", "Bars")
        T.DefineRow(2, 0.5, VerAlignTypes.Mid, "B1", "7-#5")
        Dim F As String = Path.Combine(Path.GetTempPath(), "sv_" & Guid.NewGuid().ToString("N") & ".txt")
        ' The file holds the caption on its first line, then one line per row with the cells
        ' joined by the given separator.
        T.WriteToTextFile(F, ";")
        Dim Lines() As String = File.ReadAllLines(F)
        File.Delete(F)
        Assert.Equal({"Bar Schedule", "Mark;Bars", "B1;7-#5"}, Lines)
    End Sub

    ' A table with text down to its last row keeps every row when trimmed to its content.
    <Fact>
    Public Sub TableFilledToItsLastRowKeepsItsRowsWhenTrimmed()
        Dim T As New sTextTable(0, 0, 4, 2, 2, 2)
        T.DefineRow(1, 0.5, VerAlignTypes.Mid, "Mark", "Bars")
        T.DefineRow(2, 0.5, VerAlignTypes.Mid, "B1", "7-#5")
        ' Both rows hold text, so trimming must keep NRows at 2 and the last cell intact.
        T.TrimRowsWrapContent()
        Assert.Equal(2, T.NRows)
        Assert.Equal("7-#5", T.CellText(2, 2))
    End Sub

    ' A filled row and a filled column saved with the table keep their fill colour and transparency.
    <Fact>
    Public Sub TableFillColourAndTransparencyComeBackFromTheFile()
        Dim T As New sTextTable(0, 0, 4, 2, 2, 2)
        ' The row's fill colour has alpha 100, so the round trip must keep alpha as well as RGB;
        ' its transparency of 40 is a separate value.
        T.SetRowFormat(1, Color.Black, Color.FromArgb(100, 200, 200, 200), 9.0, True, False, VerAlignTypes.Mid, True, 40)
        T.SetColumnFormat(2, Color.Black, Color.Yellow, 8.0, False, False, HorAlignTypes.Left, True, 60)
        Dim F As String = Path.Combine(Path.GetTempPath(), "sv_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim X As New cXMLFile(F, OpenMode.Output)
        T.WriteToXML(X, 0)
        X.CloseFile()
        X = New cXMLFile(F, OpenMode.Input)
        ' The first line is read before ReadFromXML is given the root path.
        X.ReadNextLine()
        Dim R As sTextTable
        R.ReadFromXML(X, "/TextTable")
        X.CloseFile()
        File.Delete(F)
        Assert.Equal({Color.FromArgb(100, 200, 200, 200).ToArgb, Color.Yellow.ToArgb}, {R.Rows(1).FillColor.ToArgb, R.Cols(2).FillColor.ToArgb})
        Assert.Equal({40, 60}, {R.Rows(1).Transparancy, R.Cols(2).Transparancy})
        Assert.True(R.Rows(1).Filled And R.Cols(2).Filled)
    End Sub

    ' A symbol and a section cut saved with a view's notes come back with their pen and text, so
    ' they are drawn again.
    <Fact>
    Public Sub SymbolAndSectionCutKeepPenAndTextThroughTheFile()
        Dim Dp As New sDrawProperties(Color.Red, 2.0)
        Dim Tp As New sTextProperties(Color.Blue, "Arial", 12)
        Dim A As New sAnnotations2D(0)
        ' The symbol and the section cut share one pen and one text style, so a single set of
        ' expected values checks both.
        A.Add(New sSymbol2D(Symbol2DTypes.SectionLine, "A", New sLine2D(0, 0, 10, 0)) With {.DrawProps = Dp, .TextProps = Tp})
        A.Add(New sSectionCut2D(SectionMarkTypes.Simple, SectionMarkTypes.Simple, "B", New sLine2D(0, 5, 10, 5)) With {.DrawProps = Dp, .TextProps = Tp})
        Dim F As String = Path.Combine(Path.GetTempPath(), "sv_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim X As New cXMLFile(F, OpenMode.Output)
        A.WriteToXML(X, 0)
        X.CloseFile()
        X = New cXMLFile(F, OpenMode.Input)
        X.ReadNextLine()
        Dim R As New sAnnotations2D(0)
        R.ReadFromXML(X, "/Annotations2D")
        X.CloseFile()
        File.Delete(F)
        Assert.Equal(2, R.Count)
        For Each E As iGraphicEntity2D In {R(1), R(2)}
            Assert.True(E.DrawProperties.Visible)
            Assert.Equal({Color.Red.ToArgb, Color.Blue.ToArgb}, {E.DrawProperties.LineColor.ToArgb, E.TextProperties.Color.ToArgb})
            Assert.Equal({2.0, 12.0}, {E.DrawProperties.LineWidth, E.TextProperties.Size})
        Next
    End Sub

End Class
