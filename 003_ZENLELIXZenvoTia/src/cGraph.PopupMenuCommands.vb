Imports ZENLELIX.MathUtility

Partial Public Class cGraph
    Inherits cModelBase

#Region " Member Variables "

#End Region 'Member Variables

    ''' <summary>
    ''' Finds the first segment of the curve, in point order, whose scaled Y range contains y and
    ''' interpolates X within it, on a log scale for log axes. x is left unchanged when False is
    ''' returned.
    ''' </summary>
    Private Function GetPlotFunctionXCoordinateFromY(ByRef x As Double, ByVal y As Double, ByVal PFNumber As Integer) As Boolean

        ' Returns True With the calculated X For the given Y on plot function PFNumber OK, 
        ' Returns False if no X can be calculated

        Dim CurvePoint1 As Double
        Dim CurvePoint2 As Double
        Dim DeltaY As Double
        Dim accuracy As Double
        Dim FractionalIndex As Double
        Dim Index As Integer
        Dim LowYCoordinate As Double
        Dim HighYCoordinate As Double

        With PlotFunction(PFNumber)

            ' The tolerance is 1e-8 of the larger magnitude of the saved Y limits. For example,
            ' limits -50 and 200 give 2e-6. When both limits are 0 the tolerance is 0 and the span
            ' test below becomes inclusive.
            accuracy = Math.Abs(m_SavedStartY)
            If Math.Abs(m_SavedEndY) > accuracy Then accuracy = Math.Abs(m_SavedEndY)
            accuracy = 0.00000001 * accuracy

            For Index = 0 To .PlotPoints.Count - 2

                ' Order the segment ends so Low is not above High. The same comparison on the
                ' unscaled Y values is repeated for X below, so each X stays paired with its own Y
                ' end.
                If .PlotPoints(Index).Y <= .PlotPoints(Index + 1).Y Then
                    LowYCoordinate = .PlotPoints(Index).Y * .ScaleFactorY
                    HighYCoordinate = .PlotPoints(Index + 1).Y * .ScaleFactorY
                Else
                    LowYCoordinate = .PlotPoints(Index + 1).Y * .ScaleFactorY
                    HighYCoordinate = .PlotPoints(Index).Y * .ScaleFactorY
                End If

                ' y must lie inside the segment by more than the tolerance at both ends. With a
                ' non-zero tolerance a flat segment can never match.
                If LowYCoordinate <= y - accuracy And HighYCoordinate >= y + accuracy Then

                    ' Have found X between Index and Index + 1

                    If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                        ' On a log Y axis a zero end is replaced by the saved start Y. If that is
                        ' also zero no logarithm exists, so the search gives up rather than
                        ' continuing.
                        If LowYCoordinate = 0 Then
                            LowYCoordinate = m_SavedStartY
                        End If
                        If LowYCoordinate = 0 Then Return False
                        LowYCoordinate = Math.Log10(LowYCoordinate)
                        If HighYCoordinate = 0 Then
                            HighYCoordinate = m_SavedStartY
                        End If
                        If HighYCoordinate = 0 Then Return False
                        HighYCoordinate = Math.Log10(HighYCoordinate)
                    End If

                    DeltaY = HighYCoordinate - LowYCoordinate
                    ' A segment with essentially no Y change takes its first end, which avoids
                    ' dividing by zero.
                    If Math.Abs(DeltaY) <= 1.0E-30 * accuracy Then
                        FractionalIndex = 0
                    Else
                        If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                            FractionalIndex = (y - LowYCoordinate) / DeltaY
                        ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                            ' Fraction in log space. For example, ends at 10 and 1000 give Low 1
                            ' and High 3, so y = 100 gives (2 - 1) / 2 = 0.5.
                            FractionalIndex = (Math.Log10(y) - LowYCoordinate) / DeltaY
                        End If
                    End If

                    If .PlotPoints(Index).Y <= .PlotPoints(Index + 1).Y Then
                        CurvePoint1 = .PlotPoints(Index).X * .ScaleFactorX
                        CurvePoint2 = .PlotPoints(Index + 1).X * .ScaleFactorX
                    Else
                        CurvePoint1 = .PlotPoints(Index + 1).X * .ScaleFactorX
                        CurvePoint2 = .PlotPoints(Index).X * .ScaleFactorX
                    End If

                    If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                        ' For example, ends at X 2 and 6 with fraction 0.25 give x = 3.
                        x = CurvePoint1 + FractionalIndex * (CurvePoint2 - CurvePoint1)
                    ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                        If CurvePoint1 = 0 Then CurvePoint1 = m_SavedStartX
                        If CurvePoint1 = 0 Then Return False
                        CurvePoint1 = Math.Log10(CurvePoint1)
                        If CurvePoint2 = 0 Then CurvePoint2 = m_SavedStartX
                        If CurvePoint2 = 0 Then Return False
                        CurvePoint2 = Math.Log10(CurvePoint2)
                        ' Interpolate the exponents, then convert back. For example, X ends 10 and
                        ' 1000 with fraction 0.5 give exponent 2, so x = 100.
                        x = CurvePoint1 + FractionalIndex * (CurvePoint2 - CurvePoint1)
                        x = 10 ^ x
                    End If

                    Return True

                End If

            Next

        End With

        ' Also reached when the curve has fewer than two points, because the loop then does not
        ' run.
        Return False

    End Function


    Private Function MouseInAnnotationFreeEndRectangle(ByVal MouseX As Integer, ByVal MouseY As Integer, ByRef AnnotationIndex As Integer) As Boolean

        ' Given the coordinates of the mouse pointer, set the index Of an annotation whose attachment line free end rectangle contains the mouse pointer
        ' Or return False if none Of the annotations contains the mouse pointer

        Dim R As Rectangle
        Dim n As Integer

        For n = 0 To m_Annotation.Count - 1

            With m_Annotation(n)
                If .Visible And .AttachLineVisible Then
                    R = .SavedAttachmentLineFreeEndRectangle
                    ' Bounds are inclusive on all four sides, unlike Rectangle.Contains. The
                    ' lowest index that matches wins, and AnnotationIndex is left unchanged when
                    ' none match.
                    If MouseX >= R.X And MouseX <= R.X + R.Width AndAlso MouseY >= R.Y And MouseY <= R.Y + R.Height Then
                        AnnotationIndex = n
                        Return True
                    End If
                End If
            End With

        Next

        Return False

    End Function


    Private Function MouseInAnnotationTextRectangle(ByVal MouseX As Integer, ByVal MouseY As Integer, ByRef AnnotationIndex As Integer) As Boolean

        ' Given the coordinates of the mouse pointer, set the index Of an annotation whose text rectangle contains the mouse pointer
        ' Or return False if none Of the annotations contains the mouse pointer

        Dim R As Rectangle
        Dim n As Integer

        For n = 0 To m_Annotation.Count - 1

            With m_Annotation(n)
                ' Annotations marked not alive by the delete button are skipped, so their text can
                ' no longer be picked.
                If .Visible And .Alive Then
                    R = .SavedTextRectangle
                    If MouseX >= R.X And MouseX <= R.X + R.Width AndAlso MouseY >= R.Y And MouseY <= R.Y + R.Height Then
                        AnnotationIndex = n
                        Return True
                    End If
                End If
            End With

        Next

        Return False

    End Function

    ''' <summary>
    ''' A Max or Min of 0 means automatic, so any non-zero value offers Clear Max/Min.
    ''' </summary>
    Private Sub PopupMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles m_PopupMenu.Opening

        ' Set enabled status Of menu items before menu Is displayed

        ' Show or hide Clear Zoom menu item depending on zoom status
        m_MenuClearZoom.Visible = m_IsZoomed

        ' Show or hide Clear Max/Min menu item With associated separator line depending on status Of Max/Min values
        If (m_XAxis.Max <> 0) Or (m_XAxis.Min <> 0) Or (m_YAxis.Max <> 0) Or (m_YAxis.Min <> 0) Then
            m_MenuClearMaxMin.Visible = True
        Else
            m_MenuClearMaxMin.Visible = False
        End If
        ' The separator is shown whenever either the Clear Zoom or the Clear Max/Min item above it
        ' is visible.
        m_MenuSeparator6.Visible = m_IsZoomed Or (m_XAxis.Max <> 0) Or (m_XAxis.Min <> 0) Or (m_YAxis.Max <> 0) Or (m_YAxis.Min <> 0)

        ' Set the text of the Resizable Graph form menu item depending on Expanded status
        If m_ExpandedFormShowing Then
            m_MenuResizableGraph.Text = "Close Resizeable Graph"
        Else
            m_MenuResizableGraph.Text = "Display As Resizable &Graph..."
        End If

        If m_PropertyGridOKToShow = True Then
            m_MenuSeparator1.Visible = True
            m_MenuPropertyGrid.Visible = True
            ' Set checked status Of menu item according to the visibility Of the property grid
            Dim mp As ToolStripMenuItem
            mp = m_MenuPropertyGrid
            If m_PropertyGridForm IsNot Nothing Then
                If m_PropertyGridForm.Visible Then
                    mp.Checked = True
                Else
                    mp.Checked = False
                End If
            Else
                mp.Checked = False
            End If
        Else
            m_MenuSeparator1.Visible = False
            m_MenuPropertyGrid.Visible = False
        End If

    End Sub

    Private Sub PopupMenu_Click(sender As Object, e As System.EventArgs) Handles m_MenuPropertyGrid.Click, m_MenuResizableGraph.Click, m_MenuAnnotate.Click, m_MenuPrintSetup.Click, m_MenuPrint.Click, m_MenuCaptureBitmap.Click, m_MenuClearZoom.Click, m_MenuClearMaxMin.Click, m_MenuRefresh.Click

        ' Hide the popup menu
        m_PopupMenu.Hide()

        Dim n As Integer

        'Process selection from the popup menu
        If sender.Equals(m_MenuPropertyGrid) Then
            ' Show or hide the property grid
            If m_PropertyGridForm IsNot Nothing Then
                If m_PropertyGridForm.Visible Then
                    ClosePropertyGrid()
                Else
                    OpenPropertyGrid()
                End If
            Else
                OpenPropertyGrid()
            End If
        ElseIf sender.Equals(m_MenuResizableGraph) Then
            ' Display or close resizable form
            If m_ExpandedFormShowing Then
                m_Form.Close()
            Else
                ExpandMe()
            End If
        ElseIf sender.Equals(m_MenuAnnotate) Then
            ' Add an annotation to the graph
            AddAnnotation(n)
        ElseIf sender.Equals(m_MenuPrintSetup) Then
            PrintSetup()
        ElseIf sender.Equals(m_MenuPrint) Then
            ' Print the current graph
            Me.Print()
        ElseIf sender.Equals(m_MenuCaptureBitmap) Then
            CaptureBitMap()
        ElseIf sender.Equals(m_MenuClearZoom) Then
            ClearZoom()
        ElseIf sender.Equals(m_MenuClearMaxMin) Then
            ClearMaxMin()
        ElseIf sender.Equals(m_MenuRefresh) Then
            ' Cleared together with DrawNow after every change that alters what is drawn; keep the
            ' pair together.
            m_BackgroundImageSet = False
            DrawNow(False, False)
        End If


    End Sub

    ''' <summary>
    ''' Hide the label extent properties when their labels do not exist. This must happen before the
    ''' grid reads the object at SelectedObject.
    ''' </summary>
    Private Sub OpenPropertyGrid()
        If m_LblCoordinates Is Nothing Then ModifyAttributeBrowsable(Function(obj As cGraph) obj.CoordinatesLabelTextExtent, False)
        If m_LblMaxMin Is Nothing Then ModifyAttributeBrowsable(Function(obj As cGraph) obj.MaxMinLabelTextExtent, False)
        ' Create a form holding a property grid
        m_PropertyGridForm = New fGraphPropGrid(Me)
        m_PropertyGridForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Inherit
        m_PropertyGridForm.Icon = Me.m_FormIcon
        If m_FormIcon Is Nothing Then m_PropertyGridForm.ShowIcon = False
        m_PropertyGridForm.ShowInTaskbar = False ' Form won't have own icon In taskbar
        m_PropertyGridForm.Width = 400
        m_PropertyGridForm.Height = 650
        If Trim(m_PropertyGridHeaderCaption) = "" Then
            m_PropertyGridForm.Text = "Graph Properties"
        Else
            m_PropertyGridForm.Text = m_PropertyGridHeaderCaption
        End If
        m_PropertyGrid = New PropertyGrid()
        m_PropertyGridForm.Controls.Add(m_PropertyGrid)
        m_PropertyGrid.ToolbarVisible = False
        m_PropertyGrid.Dock = DockStyle.Fill
        SetAttributes("", eSetAttributesFor.PropertyGrid)
        m_PropertyGrid.SelectedObject = Me
        ' Shown owned by the current form, so it stays above it and closes with it.
        m_PropertyGridForm.Show(m_Form)
    End Sub

    Private Sub ClosePropertyGrid()
        m_PropertyGridForm.Close()
        m_PropertyGridForm.Dispose()
    End Sub

    Private Sub PropertyGrid_PropertyValueChanged(sender As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles m_PropertyGrid.PropertyValueChanged
        PropertyValueChanged(sender, e)
    End Sub

    Private Sub PrintSetup()

        m_PageSetupDialog.ShowDialog()

    End Sub

    ''' <summary>
    ''' Print the graph by way of the print preview dialog.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Print()

        ' Set the source document for the Print Preview dialog and display it
        Try
            m_PrintPreviewDialog.Document = m_PrintDocument
            m_PrintPreviewDialog.Icon = xApplication.MDIIcon    'Using MDI form icon for the preview dialog form icon
            m_PrintPreviewDialog.ShowDialog()
            ' Reset on both paths so later draws go to the screen.
            m_IsPrinting = False
        Catch ex As Exception
            m_IsPrinting = False
            m_PrintBitmap = Nothing
            MessageBox.Show(ex.Message, "Print", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Rebuild the screen background after the preview has drawn pages.
        DrawBackgroundBitmap()
        DrawNow(False, False)

    End Sub

    ''' <summary>
    ''' Keep the on-screen aspect ratio inside the margins. For example, a 600 x 400 picture box
    ''' gives 1.5; with margins 650 x 900 the height becomes 433, which fits, so the width stays
    ''' 650.
    ''' </summary>
    Private Sub PrintDocument_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles m_PrintDocument.PrintPage

        ' Draw the image in the print area
        Dim PrintFrame As RectangleF = e.MarginBounds
        Dim AspectRatio As Double
        Dim SafetyHeight As Double

        ' Calculate the image size to be printed such that its aspect ratio remains the same as the picture box on screen
        AspectRatio = m_PicBox.Width / m_PicBox.Height
        SafetyHeight = e.MarginBounds.Width / AspectRatio
        If SafetyHeight <= e.MarginBounds.Height Then
            PrintFrame.Height = SafetyHeight
        Else
            PrintFrame.Width = PrintFrame.Height * AspectRatio
        End If

        ' Draw the background image consisting of the graph grid, tick marks, axes, ticks Label, axes Labels, title And legend

        m_PrintBitmap = New Bitmap(CInt(PrintFrame.Width), CInt(PrintFrame.Height))

        ' m_IsPrinting is True only while the background is drawn. The page then receives
        ' m_PrintBitmap at the top-left of the margins.
        m_IsPrinting = True
        DrawBackgroundBitmap()
        m_IsPrinting = False

        ' Draw the bitmap In the print area
        e.Graphics.DrawImage(m_PrintBitmap, e.MarginBounds.X, e.MarginBounds.Y)

        'Set to nothing to save memory
        m_PrintBitmap = Nothing

    End Sub


    ''' <summary>
    ''' Saves m_BackgroundBitmap. Returns False only when the dialog is cancelled.
    ''' </summary>
    Private Function CaptureBitMap() As Boolean

        Dim FileName As String = ""
        Dim Extension As String
        Dim ImageFormat As System.Drawing.Imaging.ImageFormat

        ' Get file name under which the bitmap will be saved on disk
        If Not BitMapDialog(FileName) Then
            Return False
        End If

        ' Get format of bitmap
        Extension = System.IO.Path.GetExtension(FileName)
        ' GetExtension returns an empty string for a name without an extension, and that compares
        ' equal to Nothing here, so such files are saved as JPEG.
        If Extension = Nothing Then

            ImageFormat = Imaging.ImageFormat.Jpeg

        Else

            Select Case UCASEX(Extension)

                Case ".BMP", ".DIB"
                    ImageFormat = Imaging.ImageFormat.Bmp
                Case ".JPG", ".JPEG", ".JPE", ".JFIF"
                    ImageFormat = Imaging.ImageFormat.Jpeg
                Case ".GIF"
                    ImageFormat = Imaging.ImageFormat.Gif
                Case ".TIF", ".TIFF"
                    ImageFormat = Imaging.ImageFormat.Tiff
                Case ".PNG"
                    ImageFormat = Imaging.ImageFormat.Png
                ' Unknown extensions are saved as BMP whatever the name says.
                Case Else
                    ImageFormat = Imaging.ImageFormat.Bmp

            End Select

        End If

        ' Save the image to disk
        m_BackgroundBitmap.Save(FileName, ImageFormat)

        Return True

    End Function

    Private Function BitMapDialog(ByRef FileName As String) As Boolean

        ' Return True if user selects a file to export to, False if cancel

        Dim Dialog As New SaveFileDialog

        ' Always starts from the default name; no previous choice is kept.
        FileName = ""

        If FileName = "" Then FileName = "MyBitmap.bmp"

        With Dialog

            .DefaultExt = "bmp"
            .Title = "Bitmap File"

            .FileName = FileName
            .Filter = "Bitmap Files (*.bmp,*.dib)|*.bmp;*.dib"

            .Filter = .Filter & "|JPEG (*.jpg,*.jpeg,*.jpe,*.jfif)|*.jpg;*.jpeg;*.jpe;*.jfif"
            .Filter = .Filter & "|GIF (*.gif)|*.gif"
            .Filter = .Filter & "|TIFF (*.tif,*.tiff)|*.tif;*.tiff"
            .Filter = .Filter & "|PNG (*.png)|*.png"
            .Filter = .Filter & "|All Picture Files|*.bmp;*.dib;*.jpg;*.jpeg;*.jpe;*.jfif;*.gif;*.tif;*.tiff;*.png"
            .Filter = .Filter & "|All Files (*.*)|*.*"

            ' FilterIndex is one-based, so 6 selects All Picture Files.
            .FilterIndex = 6

            If .ShowDialog = DialogResult.OK Then
                FileName = .FileName
                Return True
            End If

        End With

        Return False

    End Function

    ''' <summary>
    ''' Unzoom all zoomed axes.
    ''' </summary>
    ''' <remarks>This action is also available on the graph pop-up menu by a user.</remarks>
    Public Sub ClearZoom()

        ' Status and its event come first. Zoom limits of 0 are then set for both axes.
        SetZoomStatus(False)

        m_XAxis.ZoomMin = 0
        m_XAxis.ZoomMax = 0
        m_YAxis.ZoomMin = 0
        m_YAxis.ZoomMax = 0

        m_DoingZoom = False

        m_BackgroundImageSet = False
        DrawNow(False, False)

    End Sub

    ''' <summary>
    ''' Restore the Min and Max values of all axes to automatic.
    ''' </summary>
    ''' <remarks>The Min and Max properties of all axes are set to a value of 0. This causes the axes to scale 
    ''' automatically to enclose the graph data plus the value of the MarginFactor. This action is also available on the 
    ''' graph pop-up menu by a user.</remarks>
    Private Sub ClearMaxMin()
        SetZoomStatus(False)

        m_XAxis.Min = 0
        m_XAxis.Max = 0
        m_YAxis.Min = 0
        m_YAxis.Max = 0

        ' Refresh so the grid shows the zeroed limits.
        If m_PropertyGridForm IsNot Nothing Then
            If m_PropertyGridForm.Visible Then
                m_PropertyGrid.Refresh()
            End If
        End If

        m_BackgroundImageSet = False
        DrawNow(False, False)
    End Sub

    ''' <summary>
    ''' Inclusive at both edges, like the annotation hit tests.
    ''' </summary>
    Private Function MousePixelsXInGraphPlotArea(ByVal MousePixelsX As Double) As Boolean
        Return (MousePixelsX >= m_SavedPlotRectangle.Left And MousePixelsX <= m_SavedPlotRectangle.Right)
    End Function

    Private Function MousePixelsYInGraphPlotArea(ByVal MousePixelsY As Double) As Boolean
        Return (MousePixelsY >= m_SavedPlotRectangle.Top And MousePixelsY <= m_SavedPlotRectangle.Bottom)
    End Function

    ''' <summary>
    ''' Adds the crosshairs of the graph to a collection of crosshairs to which when shown, will change, the one shown automatically for this graph.
    ''' </summary>
    ''' <param name="MyGraph">The graph that contains the crosshairs to which this graph's crosshairs will be added to the collection.</param>
    ''' <returns>The index of the crosshair collection after it has been added to a collection.</returns>
    ''' <remarks></remarks>
    Public Function AddDelegateCrossHairs(ByRef MyGraph As cGraph) As Integer

        ' Add the crosshairs of the graph to a collection of crosshairs to which when shown, will change, the one shown automatically for this graph
        ' Also add this graph's crosshairs to the other graph's collection, so we will have a 2-way relationship between the two graphs. None of this is shown, it is only for responding to crosshair changes
        ' Return the index of the crosshairs collection after it has been added to a collection

        If m_GraphsWithDelegateCrossHairs Is Nothing Then m_GraphsWithDelegateCrossHairs = New cGraphsWithDelegateCrossHairsCollection

        ' The returned index is this graph's collection index, not the other graph's.
        Dim CrossHairsIndex As Integer = m_GraphsWithDelegateCrossHairs.Add(MyGraph)
        ' Two-way link. This graph's first crosshair set is added to the other graph, so
        ' m_GraphCrossHairCollection must already hold at least one entry.
        MyGraph.m_GraphCrossHairCollection.Add(Me.m_GraphCrossHairCollection(0))
        Return CrossHairsIndex

    End Function

    Private Sub EditPlotFunctionAppearance(ByVal PFNumber As Integer)

        ' PFNumber = the index of the plot function to be edited

        Dim ParentContainer As cModelBase
        Dim OriginalPlotFunction As cModelBase
        Dim PlotFunctionDataForm As fGraphPlotFunctionData

        ' Save the current values of the plot function fields for the previous plot function, to be restored later if CANCEL is pressed
        ParentContainer = PlotFunction(PFNumber).Container
        ' Clone before the dialog and keep the container separately, because the object rebuilt
        ' from the clone on cancel needs its container set again.
        OriginalPlotFunction = PlotFunction(PFNumber).Clone

        ' Temporarily disallow changes to the points collection when viewed in the grid
        PlotFunction(PFNumber).SetPointsBrowsable(False)

        ' Activate the plot function data form
        PlotFunctionDataForm = New fGraphPlotFunctionData(Me, PlotFunction(PFNumber))
        ' Kept so event handlers can reach the open dialog while ShowDialog blocks.
        m_TemporaryForm = PlotFunctionDataForm
        PlotFunctionDataForm.ShowDialog()
        PlotFunctionDataForm.Dispose()

        ' Allow changes to the points collection when viewed in the grid
        PlotFunction(PFNumber).SetPointsBrowsable(True)

        ' If the form was cancelled, restore the fields from the original data
        If fFormBaseZero.FormCancelled = True Then
            ' Cancel replaces the entry with a new object. A reference taken to the edited plot
            ' function before this point no longer points at the graph's entry.
            PlotFunction(PFNumber) = New cGraphPlotFunction(DirectCast(OriginalPlotFunction, cGraphPlotFunction))
            PlotFunction(PFNumber).Container = ParentContainer
        End If

        m_BackgroundImageSet = False
        DrawNow(False, False)

    End Sub

    Public Function CheckRightClickInRectangles(ByVal x As Integer, ByVal y As Integer) As Boolean

        ' Returns True if x, y is in either the legend rectangle Or title rectangle Or one of the x axis rectangles Or one of the y axis rectangles
        Dim Found As Boolean = False

        ' When popups and property grids are hidden, no dialog opens and False is returned.
        If m_HidePopupMenuAndPropertyGrids Then Return False

        Dim r As cModelBase
        Dim d As cModelBase

        ' Checked in this order: legend, title, horizontal axis, vertical axis. Only the first hit
        ' opens a dialog. Rectangle.Contains excludes the right and bottom edges.
        If m_SavedLegendRectangle.Contains(x, y) Then

            Found = True

            ' Ignore a click below the legend text when the legend overlaps the graph
            If m_Legend.Visible AndAlso m_Legend.IsOverlappingGraph AndAlso y > m_BottomOfLegendText Then Found = False


            If Found Then

                r = Me.Legend.Container
                d = Me.Legend.Clone

                ' Show the data form for the legend
                Dim LegendDataForm As New fGraphLegendData(Me)
                m_TemporaryForm = LegendDataForm  ' In order to access in event handling
                LegendDataForm.ShowDialog()
                LegendDataForm.Dispose()

                ' If we cancel the form, restore the old properties
                If fFormBaseZero.FormCancelled Then
                    Me.Legend = New cGraphLegend(DirectCast(d, cGraphLegend))
                    Me.Legend.Container = r

                End If

            End If

        End If

        If Not Found Then

            If m_SavedTitleRect.Contains(x, y) Then
                Found = True

                r = Me.Title.Container
                d = Me.Title.Clone
                Dim TitleDataForm As New fGraphLabelData(Me, Title, cI18N.GT("Graph Title Data", "cGraph"))
                m_TemporaryForm = TitleDataForm  ' In order to access in event handling
                TitleDataForm.ShowDialog()
                TitleDataForm.Dispose()

                ' If we cancel the form, restore the old properties
                If fFormBaseZero.FormCancelled Then
                    Me.Title = New cGraphLabel(DirectCast(d, cGraphLabel))
                    Me.Title.Container = r
                End If
            Else

                Dim HorizontalBoundaryFound As Boolean = False

                If m_SavedXAxisLabelRect.Contains(x, y) Then HorizontalBoundaryFound = True
                If m_SavedXAxisDataRect.Contains(x, y) Then HorizontalBoundaryFound = True
                If m_SavedXAxisSecondaryLabelRect.Contains(x, y) Then HorizontalBoundaryFound = True
                If m_SavedXAxisSecondaryDataRect.Contains(x, y) Then HorizontalBoundaryFound = True
                If m_SavedXAxisExponentRect.Contains(x, y) Then HorizontalBoundaryFound = True

                ' Check if the mouse pointer is in one of the horizontal axis rectangles
                If HorizontalBoundaryFound Then

                    Found = True

                    r = XAxis.Container
                    d = XAxis.Clone

                    Dim AxisDataForm As New fGraphAxisData(Me, XAxis, cI18N.GT("Graph Horizontal Axis Data", "cGraph"))
                    m_TemporaryForm = AxisDataForm  ' In order to access in event handling
                    AxisDataForm.ShowDialog()
                    AxisDataForm.Dispose()

                    ' If we cancel the form, restore the old properties
                    If fFormBaseZero.FormCancelled Then
                        XAxis = New cGraphAxis(DirectCast(d, cGraphAxis))
                        XAxis.Container = r
                    End If

                Else

                    Dim VerticalBoundaryFound As Boolean = False

                    ' Same As for the Horizontal
                    If m_SavedYAxisLabelRect.Contains(x, y) Then VerticalBoundaryFound = True
                    If m_SavedYAxisDataRect.Contains(x, y) Then VerticalBoundaryFound = True
                    If m_SavedYAxisSecondaryLabelRect.Contains(x, y) Then VerticalBoundaryFound = True
                    If m_SavedYAxisSecondaryDataRect.Contains(x, y) Then VerticalBoundaryFound = True
                    If m_SavedYAxisExponentRect.Contains(x, y) Then VerticalBoundaryFound = True

                    ' Check if the mouse pointer is in one of the vertical axis rectangles
                    If VerticalBoundaryFound Then

                        Found = True

                        r = YAxis.Container
                        d = YAxis.Clone

                        Dim AxisDataForm As New fGraphAxisData(Me, YAxis, cI18N.GT("Graph Vertical Axis Data", "cGraph"))
                        m_TemporaryForm = AxisDataForm
                        ' Now activate the input form
                        AxisDataForm.ShowDialog()
                        AxisDataForm.Dispose()

                        ' If we cancel the form, restore the old properties
                        If fFormBaseZero.FormCancelled Then
                            YAxis = New cGraphAxis(DirectCast(d, cGraphAxis))
                            YAxis.Container = r
                        End If

                    End If

                End If

            End If

        End If

        ' Redraw whenever a dialog was shown, even after cancel, because cancel replaces the
        ' edited object.
        If Found Then

            m_BackgroundImageSet = False
            DrawNow(False, False)

        End If

        Return Found

    End Function

    Private Sub SetZoomStatus(ByVal IsZoomed As Boolean)

        m_IsZoomed = IsZoomed
        ' The zoom state is always stored, but the event is raised only while zoom events are
        ' active.
        If m_ZoomEventsActive Then
            RaiseEvent PlotArea_ZoomStatusChanged(IsZoomed)
        End If

    End Sub

    Private Sub ExpandMe()

        If Not m_PropertyGrid Is Nothing Then
            m_PropertyGridForm.Close()
            m_PropertyGridForm.Dispose()
        End If

        ' Keep the current form, picture box and labels so FormClosing can swap them back. Until
        ' then the graph draws into the new controls created below.
        m_SavedForm = m_Form
        m_SavedPicBox = m_PicBox
        m_SavedLblCoordinates = m_LblCoordinates
        m_SavedLblMaxMin = m_LblMaxMin

        m_Form = New System.Windows.Forms.Form
        m_Form.AutoScaleMode = Windows.Forms.AutoScaleMode.Inherit
        m_Form.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        m_Form.Icon = Me.m_FormIcon
        If m_FormIcon Is Nothing Then m_Form.ShowIcon = False
        m_Form.ShowInTaskbar = False
        ' Base size 860 x 635, scaled by the form DPI factors.
        m_Form.Width = 860 * fFormBaseZero.dpi_ScaleX
        m_Form.Height = 635 * fFormBaseZero.dpi_ScaleY
        m_Form.Text = m_SavedForm.Text & Space(1) & "- Graph"

        m_PicBox = New PictureBox
        m_PicBox.Dock = System.Windows.Forms.DockStyle.Top
        m_Form.Controls.Add(m_PicBox)

        m_LblCoordinates = New Label
        m_Form.Controls.Add(m_LblCoordinates)
        m_LblCoordinates.AutoSize = True

        Dim pd As Padding = New Padding(0, 0, 0, 2)
        m_LblCoordinates.Padding = pd
        m_LblCoordinates.Dock = System.Windows.Forms.DockStyle.Bottom

        m_LblMaxMin = New Label
        m_Form.Controls.Add(m_LblMaxMin)
        m_LblMaxMin.AutoSize = True
        m_LblMaxMin.Padding = pd
        ' Stacks the max/min label just above the coordinates label with a one-pixel scaled gap.
        ' The picture box then ends five scaled pixels above it, for example CInt(5 * 1.25) = 6 at
        ' 125% scaling.
        m_LblMaxMin.Top = m_LblCoordinates.Top - CInt(1 * fFormBaseZero.dpi_ScaleY) - m_LblMaxMin.Height

        m_PicBox.Height = m_LblMaxMin.Top - CInt(5 * fFormBaseZero.dpi_ScaleY)

        ModifyAttributeBrowsable(Function(obj As cGraph) obj.CoordinatesLabelTextExtent, True)
        ModifyAttributeBrowsable(Function(obj As cGraph) obj.MaxMinLabelTextExtent, True)

        m_BackgroundImageSet = False
        DrawNow(False, False)

        ' Set after the first draw and just before ShowDialog. The resize events raised while
        ' Width, Height and the docked controls were being set up are therefore ignored by
        ' ExpandedForm_Resize.
        m_ExpandedFormShowing = True

        ' ShowDialog blocks until the resizable form closes. By the time it returns, FormClosing
        ' has restored the original controls, so the next draw goes to the original picture box.
        Dim ExpandedForm As System.Windows.Forms.Form = m_Form
        ExpandedForm.ShowDialog(m_SavedForm)
        ExpandedForm.Dispose()
        m_BackgroundImageSet = False
        DrawNow(False, False)

    End Sub

    ''' <summary>
    ''' m_Form is a WithEvents field, so these Handles follow whatever form it holds. After ExpandMe
    ''' it is the resizable form, and after the restore in FormClosing it is the original form
    ''' again. The m_ExpandedFormShowing test is what stops resize events from the original form, or
    ''' from the new form before it is shown, from moving controls.
    ''' </summary>
    Private Sub ExpandedForm_Resize(sender As Object, e As System.EventArgs) Handles m_Form.Resize

        If m_ExpandedFormShowing Then

            ' The 72 and 65 pixel offsets are scaled by DPI like the initial layout.
            m_PicBox.Height = m_Form.Height - 72 * fFormBaseZero.dpi_ScaleY

            m_LblMaxMin.Top = m_Form.Height - 65 * fFormBaseZero.dpi_ScaleY

            m_BackgroundImageSet = False
            DrawNow(False, False)

        End If

    End Sub

    ''' <summary>
    ''' This handler is also reached when the original form closes after a restore, because it is
    ''' then held in m_Form. The m_ExpandedFormShowing and m_SavedForm checks make that call do
    ''' nothing.
    ''' </summary>
    Private Sub ExpandedForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles m_Form.FormClosing

        If m_ExpandedFormShowing And (m_SavedForm IsNot Nothing) Then

            m_SavedPicBox.BackgroundImage = Nothing

            If m_PropertyGrid IsNot Nothing Then
                m_PropertyGridForm.Close()
                m_PropertyGridForm.Dispose()
            End If

            ' Put back the fields saved by ExpandMe, so drawing and the WithEvents handlers return
            ' to the original form, picture box and labels.
            m_Form = m_SavedForm
            m_PicBox = m_SavedPicBox
            m_LblCoordinates = m_SavedLblCoordinates
            m_LblMaxMin = m_SavedLblMaxMin

            ' Hide the label extent properties again when the restored labels do not exist.
            If m_LblCoordinates Is Nothing Then ModifyAttributeBrowsable(Function(obj As cGraph) obj.CoordinatesLabelTextExtent, False)
            If m_LblMaxMin Is Nothing Then ModifyAttributeBrowsable(Function(obj As cGraph) obj.MaxMinLabelTextExtent, False)

            m_ExpandedFormShowing = False

            m_BackgroundImageSet = False
            DrawNow(False, False)

        End If

    End Sub

    Private Function AddAnnotation(ByRef n As Integer) As Boolean

        ' Add n-th annotation

        Dim AttachHorizontalCoordinate As Double
        Dim AttachVerticalCoordinate As Double
        Dim HorizontalLabel As String = ""
        Dim VerticalLabel As String = ""

        Dim AttachPixelX As Integer
        Dim AttachPixelY As Integer
        Dim FreeEndHorizontalCoordinate As Double
        Dim FreeEndVerticalCoordinate As Double
        Dim FreeEndPixelX As Integer
        Dim FreeEndPixelY As Integer

        Dim Annotation As cGraphAnnotation

        ' First clean the collection
        If m_Annotation.Count > 0 Then m_Annotation.Clean()

        ' Add the new annotation
        Annotation = New cGraphAnnotation()
        ' Cleaning runs first, so the index returned here, which also goes into the default text,
        ' is the index after cleaning.
        n = m_Annotation.Add(Annotation)

        With m_Annotation(n)

            ' Set it to be alive
            .Alive = True

            ' Set its text to the default value
            .Text = "Annotation" & CStr(n)

            ' Get the horizontal and vertical attach point coordinates
            AttachPixelX = m_SavedPlotRectangle.X + (m_SavedPlotRectangle.Width / 2)
            ' Integer plus Double half-width is rounded back to Integer. For example, X 10 and
            ' Width 5 give 12.5, which becomes 12 under banker's rounding.
            AttachPixelY = m_SavedPlotRectangle.Y + (m_SavedPlotRectangle.Height / 2)
            GetMouseCoordinates(AttachPixelX, AttachPixelY, AttachHorizontalCoordinate, AttachVerticalCoordinate, _
                                HorizontalLabel, VerticalLabel, False)

            ' Assign the annotation's text attach point coordinates
            .TextAnchorHorizontalCoordinate = AttachHorizontalCoordinate
            .TextAnchorVerticalCoordinate = AttachVerticalCoordinate

            ' Get the horizontal and vertical free end coordinates
            FreeEndPixelX = AttachPixelX - 30
            ' The free end sits 30 pixels left of and 20 pixels below the plot centre, clamped to
            ' the plot's left and bottom edges. For example, a plot at X 50 and Width 40 gives
            ' centre 70 and free end 40, which is clamped to 50.
            If FreeEndPixelX < m_SavedPlotRectangle.X Then FreeEndPixelX = m_SavedPlotRectangle.X
            FreeEndPixelY = AttachPixelY + 20
            If FreeEndPixelY > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then FreeEndPixelY = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height
            GetMouseCoordinates(FreeEndPixelX, FreeEndPixelY, FreeEndHorizontalCoordinate, FreeEndVerticalCoordinate, _
                                  HorizontalLabel, VerticalLabel, False)

            ' Assign the annotation's free end coordinates
            .AttachLineFreeEndHorizontalCoordinate = FreeEndHorizontalCoordinate
            .AttachLineFreeEndVerticalCoordinate = FreeEndVerticalCoordinate

        End With ' m_Annotation(n)

        m_BackgroundImageSet = False
        DrawNow(False, False)

        If m_PropertyGridForm IsNot Nothing Then
            If m_PropertyGridForm.Visible Then m_PropertyGrid.Refresh()
        End If

        Return True

    End Function

    Private Sub EditAnnotationText()

        ' Edit the text and line weight of the annotation with the specified index

        Dim ParentContainer As cModelBase
        Dim OriginalAnnotation As cModelBase
        Dim AnnotationDataForm As fGraphAnnotationData

        ' AnnotationIndex = the index of the annotation whose data are to be edited

        m_AnnotationWasDeleted = False

        ' Save the current values of the annotation fields so that we can restore them later if CANCEL instead of OK is pressed
        ParentContainer = m_Annotation(m_AnnotationIndex).Container
        OriginalAnnotation = m_Annotation(m_AnnotationIndex).Clone

        ' Display the form
        AnnotationDataForm = New fGraphAnnotationData(Me, m_Annotation(m_AnnotationIndex))
        m_TemporaryForm = AnnotationDataForm
        AnnotationDataForm.ShowDialog()
        AnnotationDataForm.Dispose()

        ' Was the annotation deleted by virtue of its DeleteAnnotationButton being clicked
        If Not m_AnnotationWasDeleted Then

            ' If the form was cancelled, restore the fields from the original data
            If fFormBaseZero.FormCancelled Then
                m_Annotation(m_AnnotationIndex) = New cGraphAnnotation(DirectCast(OriginalAnnotation, cGraphAnnotation))
                m_Annotation(m_AnnotationIndex).Container = ParentContainer
            End If

            m_BackgroundImageSet = False
            DrawNow(False, False)

        End If

        ' Reset so a later edit does not see a delete from this one.
        m_AnnotationWasDeleted = False

    End Sub

    Public Sub DeleteAnnotationButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Set before closing the dialog, so EditAnnotationText skips its cancel restore whatever
        ' FormCancelled holds. The restore would otherwise bring back the deleted annotation.
        m_AnnotationWasDeleted = True
        ' The annotation is only marked not alive, so m_AnnotationIndex still refers to it while
        ' the dialog closes. AddAnnotation cleans the collection before adding.
        m_Annotation(m_AnnotationIndex).Alive = False
        m_TemporaryForm.Close()
        m_BackgroundImageSet = False
        DrawNow(False, False)
        If m_PropertyGrid IsNot Nothing Then
            m_PropertyGrid.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Redraw only; unlike PropertyValueChanged, no attributes are reset here.
    ''' </summary>
    Public Sub TemporaryPropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

        'Update graph after paste
        m_BackgroundImageSet = False
        DrawNow(False, False)

    End Sub

    ''' <summary>
    ''' The base handler runs first. The grid is refreshed after SetAttributes, because attributes
    ''' may have changed what it shows.
    ''' </summary>
    Public Overrides Sub PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        MyBase.PropertyValueChanged(sender, e)
        CheckSnapFunction()
        SetAttributes(sender, e)
        m_PropertyGrid.Refresh()
        m_BackgroundImageSet = False
        DrawNow(False, False)
    End Sub

End Class
