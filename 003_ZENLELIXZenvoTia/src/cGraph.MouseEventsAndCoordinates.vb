Partial Public Class cGraph
    Inherits cModelBase

#Region " Declarations "

#End Region

#Region " Form, PictureBox, and Mouse Events "

    ''' <summary>
    ''' Moves the crosshair, snapping it to plot data when enabled, updates the labels and plot-area
    ''' events, and drives annotation drag, box zoom and panning.
    ''' </summary>
    Private Sub picBox_MouseMove(sender As Object, e As MouseEventArgs) Handles m_PicBox.MouseMove
        Dim x As Double
        Dim y As Double
        Dim SnapX As Integer
        Dim SnapY As Integer
        Dim SnapPlotFunctionNumber As Integer
        Dim SnapPlotFunctionPointNumber As Integer
        Dim SecondaryX As String
        Dim SecondaryY As String
        Dim Text As String
        Dim iAnnotationNumber As Integer

        SecondaryX = ""
        SecondaryY = ""

        'Don't try to draw if the plot area coordinates haven't been defined
        If m_SavedPlotRectangle.Width = 0 Then Exit Sub

        'Update the pane's cross hair x and y - Pane and Graph coordinates are measured from their top left corners
        m_GraphCrossHairCollection(0).InParentPlotArea = m_SavedPlotRectangle.Contains(e.X, e.Y)

        'Whether or not to draw snapped_moveable_orange_filled_dot or snapped_yellow_filled_circle when snapped
        m_SnapCoordinatesLabelType = eCoordinatesLabelType.NotSnapped

        'Set the mouse points to the current values - SetMousePixelsFromCoordinates below sets them to 
        'the snap value if snapping
        Dim MouseX As Double = e.X
        Dim MouseY As Double = e.Y

        If DoSnap(e.X, e.Y, SnapX, SnapY, SnapPlotFunctionNumber, SnapPlotFunctionPointNumber) Then       'function returns TRUE if it snaps
            m_SnapCoordinatesLabelType = eCoordinatesLabelType.Snapped

            'Return the mouse and coordinate points to their snap values
            MouseX = SnapX
            MouseY = SnapY

            'Change x coordinates to those of the snapped point in the plot function, NOT the mouse pointer
            x = m_PlotFunction(SnapPlotFunctionNumber).PlotPoints(SnapPlotFunctionPointNumber).X
            y = m_PlotFunction(SnapPlotFunctionNumber).PlotPoints(SnapPlotFunctionPointNumber).Y
        Else
            ' The bounds check is skipped so that coordinates are filled outside the plot area
            ' too. The leave event reports them.
            GetMouseCoordinates(MouseX, MouseY, x, y, SecondaryX, SecondaryY, True)
        End If

        'Whether or not to draw snapped_moveable_orange_filled_dot or yellow_filled_circle when snapped
        m_SnapColoredDotType = m_SnapCoordinatesLabelType

        'If snapping to a plot function line, may have to go along a horizontal portion of the line instead of
        'a vertical portion.  In this case, change the label type and redo the mouse coordinates using the new type
        Select Case m_SnapType

            Case eSnapType.None

            Case eSnapType.ToPoints

            ' Line snapping changes only the dot type and the mouse pixels.
            ' m_SnapCoordinatesLabelType keeps the DoSnap result, so the coordinates label still
            ' shows the point-snap state.
            Case eSnapType.ToPlotFunctionLine
                ' While a zoom box or annotation is being dragged, line snapping is skipped so the
                ' box corner and the dragged item follow the raw pointer.
                If m_DoingZoom Or m_DoingAnnotationDrag Then
                    m_SnapColoredDotType = eCoordinatesLabelType.NotSnapped
                    GoTo ExitFunction
                End If

                If Not m_GraphCrossHairCollection(0).InParentPlotArea Then GoTo ExitFunction

                'Do this to snap ONLY to the horizontal portion of the plot function, so the y coordinate is zero
                Select Case m_SnapToFunctionLineDirection

                    Case eSnapToFunctionLineDirection.Horizontal
                        If GetPlotFunctionXCoordinateFromY(x, y, SnapPlotFunctionNumber) Then
                            m_SnapColoredDotType = eCoordinatesLabelType.Snapped
                            SetMousePixelsFromCoordinates(x, y, MouseX, MouseY)
                        End If
                    Case eSnapToFunctionLineDirection.Vertical
                        'The following checks for a vertical section of the line 
                        'Use y coordinates of the snapped point in the plot function, NOT the mouse pointer
                        'Keeping the x coordinate the same as the mouse pointer allows zooming to be done in the x direction
                        'when the plot function is a flat horizontal line with a number of y data points on it
                        If GetPlotFunctionYCoordinateFromX(x, y, SnapPlotFunctionNumber) Then
                            m_SnapColoredDotType = eCoordinatesLabelType.Snapped
                            SetMousePixelsFromCoordinates(x, y, MouseX, MouseY)
                        End If

                End Select

        End Select

ExitFunction:
        'Draw the cross hairs for the X and Y axes and plot functions
        'The pane's cross hairs will no longer be visible when the graph's are turned on
        m_GraphCrossHairCollection(0).CoordinateX = x
        m_GraphCrossHairCollection(0).CoordinateY = y

        If m_SnapColoredDot Then
            ' CInt throws OverflowException on NaN or infinity, and both CInt calls below use
            ' these values. A move that exits here leaves the labels, events and drawing
            ' un-updated.
            If Double.IsNaN(MouseX) Then Return
            If Double.IsNaN(MouseY) Then Exit Sub
            If Double.IsInfinity(MouseX) Then Return
            If Double.IsInfinity(MouseY) Then Exit Sub
            If m_SnapColoredDotType = eCoordinatesLabelType.Snapped Then
                ' The dot is shown as snapped only while the snapped pixel lies inside the plot
                ' rectangle.
                If Not m_SavedPlotRectangle.Contains(CInt(MouseX), CInt(MouseY)) Then m_SnapColoredDotType = eCoordinatesLabelType.NotSnapped
            End If
        End If

        If m_LblCoordinates IsNot Nothing Then
            If m_GraphCrossHairCollection(0).InParentPlotArea Then
                Text = GetCoordinatesLabel(m_SnapCoordinatesLabelType, x, y, SecondaryX, SecondaryY, SnapPlotFunctionNumber, SnapPlotFunctionPointNumber)
                m_LblCoordinates.Text = Text
                m_LblCoordinates.Visible = True
            Else
                ' Outside the plot area the text is cleared, but the label stays visible.
                m_LblCoordinates.Text = ""
            End If
        End If
        'Do mouse-in and mouse-out crosshair stuff
        If m_GraphCrossHairCollection(0).InParentPlotArea Then
            ' The first move inside raises only PlotArea_MouseEnter. Later moves raise
            ' PlotArea_MouseMove.
            If Not m_MouseInPlotArea Then
                m_MouseInPlotArea = True
                'Cannot send nulls in an event
                If m_MouseEventsActive Then RaiseEvent PlotArea_MouseEnter(Me, x, y, SecondaryX, SecondaryY)
            Else
                If m_MouseEventsActive Then RaiseEvent PlotArea_MouseMove(Me, x, y, SecondaryX, SecondaryY)
            End If
        Else
            If m_MouseInPlotArea Then
                m_MouseInPlotArea = False
                If m_MouseEventsActive Then RaiseEvent PlotArea_MouseLeave(Me, x, y, SecondaryX, SecondaryY)
                If m_GraphCrossHairCollection(0).VisibleWhenMouseLeavesPlotArea Then
                    ' Clamp to the plot rectangle so the crosshair left behind sits on its border.
                    ' Example: Right = 450 and MouseX = 470 give 450.
                    Dim xx As Integer = CInt(MouseX)
                    Dim yy As Integer = CInt(MouseY)
                    If xx > m_SavedPlotRectangle.Right Then xx = m_SavedPlotRectangle.Right
                    If xx < m_SavedPlotRectangle.Left Then xx = m_SavedPlotRectangle.Left
                    If yy > m_SavedPlotRectangle.Bottom Then yy = m_SavedPlotRectangle.Bottom
                    If yy < m_SavedPlotRectangle.Top Then yy = m_SavedPlotRectangle.Top
                    'save where the mouse left the picbox so the last crosshair location can be drawn when the mouse is moved off the screen.
                    With m_GraphCrossHairCollection(0)
                        ' Visual Basic writes the ByRef property arguments back to the crosshair
                        ' after the call returns.
                        GetMouseCoordinates(xx, yy, .CoordinateWhereMouseLeftPicBoxX, .CoordinateWhereMouseLeftPicBoxY, SecondaryX, SecondaryY, True)
                    End With
                End If
            End If
        End If

        ' An annotation drag takes precedence over a zoom, and a zoom takes precedence over
        ' panning and hover testing.
        If m_DoingAnnotationDrag Then
            xGlobal.SetScreenMousePointer(Cursors.SizeAll)
            m_AnnotationDragX2 = x
            m_AnnotationDragY2 = y
        Else
            If m_DoingZoom Then
                ' ZoomMax follows the pointer while the box is dragged. MouseUp recomputes it from
                ' the release point and orders both ends.
                m_XAxis.ZoomMax = x
                m_YAxis.ZoomMax = y
            Else
                If m_DoingPan Then
                    xGlobal.SetScreenMousePointer(m_PanCursor)
                    m_PanX2 = e.X
                    m_PanY2 = e.Y
                    HandlePan()
                    ' Pan positions are pixels. Carrying the current point forward makes each move
                    ' pan only by the distance since the previous move.
                    m_PanX1 = m_PanX2
                    m_PanY1 = m_PanY2
                End If
                ' The free end is tested before the text, so it wins where both rectangles
                ' overlap.
                If MouseInAnnotationFreeEndRectangle(e.X, e.Y, iAnnotationNumber) Then
                    m_AnnotationIndex = iAnnotationNumber
                    m_AnnotationItemType = eAnnotationDragItemType.FreeEnd
                    xGlobal.SetScreenMousePointer(Cursors.SizeAll)
                Else
                    If MouseInAnnotationTextRectangle(e.X, e.Y, iAnnotationNumber) Then
                        m_AnnotationIndex = iAnnotationNumber
                        m_AnnotationItemType = eAnnotationDragItemType.Text
                        xGlobal.SetScreenMousePointer(Cursors.SizeAll)
                    Else
                        ' While panning, the pan cursor is kept instead of the default.
                        If Not m_DoingPan Then
                            m_AnnotationIndex = -1
                            m_AnnotationItemType = eAnnotationDragItemType.None
                            xGlobal.SetScreenMousePointer(Cursors.Default)
                        End If
                    End If
                End If
            End If
        End If

        ' Any exception from drawing is discarded here, so this handler does not throw.
        Try
            DrawForegroundBitmap()
            DrawNow(False, False)
            If m_LblCoordinates IsNot Nothing Then m_LblCoordinates.Refresh()
            If m_LblMaxMin IsNot Nothing Then
                If Not m_LblMaxMinDoNotFill Then m_LblMaxMin.Refresh()
            End If
            ' Graphs sharing this graph's crosshairs are redrawn on every move so their crosshairs
            ' follow the pointer here.
            If m_GraphsWithDelegateCrossHairs IsNot Nothing Then            'for non-real-time cal
                For i As Integer = 0 To m_GraphsWithDelegateCrossHairs.Count - 1     'for real-time DCR
                    m_GraphsWithDelegateCrossHairs(i).DrawForegroundBitmap()
                    m_GraphsWithDelegateCrossHairs(i).DrawNow(False, False)
                Next
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()       'when doing large paste from Excel, this allows some cleanup between drawings
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Ends whichever drag is active. Only the zoom path raises PlotArea_MouseUp.
    ''' </summary>
    Private Sub picBox_MouseUp(sender As Object, e As MouseEventArgs) Handles m_PicBox.MouseUp
        Dim DidZoom As Boolean
        Dim SecondaryX As String = ""
        Dim SecondaryY As String = ""
        Dim Temp As Double
        Dim x As Double
        Dim y As Double

        If m_DoingAnnotationDrag Then
            m_DoingAnnotationDrag = False
            m_AnnotationIndex = -1
            m_AnnotationItemType = eAnnotationDragItemType.None
            m_BackgroundImageSet = False
            Me.DrawNow(False, False)
        ElseIf m_DoingZoom Then
            'Save the zoom values - Do NOT use membersX and Y, which already have their "ZooMax" set to the current mouse values
            GetMouseCoordinates(e.X, e.Y, x, y, SecondaryX, SecondaryY, True)
            m_XAxis.ZoomMax = x
            m_YAxis.ZoomMax = y

            'Check to see if the zoom resulted in a minimum axis range change - the check is 1% of
            ' the total axis range
            DidZoom = True
            ' If either axis spans less than 1% of its saved range, the zoom is cancelled, so a
            ' click without a real drag restores the previous view. Example: a saved X range of 0
            ' to 200 needs a box at least 2 units wide.
            If Math.Abs(m_XAxis.ZoomMax - m_XAxis.ZoomMin) < 0.01 * Math.Abs(m_SavedEndX - m_SavedStartX) Then DidZoom = False
            If Math.Abs(m_YAxis.ZoomMax - m_YAxis.ZoomMin) < 0.01 * Math.Abs(m_SavedEndY - m_SavedStartY) Then DidZoom = False

            If Not DidZoom Then

                ' Put back the saved zoom range, discarding the box.
                m_XAxis.ZoomMin = m_XAxisSavedZoomMin
                m_XAxis.ZoomMax = m_XAxisSavedZoomMax
                m_YAxis.ZoomMin = m_YAxisSavedZoomMin
                m_YAxis.ZoomMax = m_YAxisSavedZoomMax
            Else
                'Set a flag that says a zoom has occurred. MyGraph_RequestZoom needs this flag to be set
                ' to do any resetting of zoom values
                SetZoomStatus(True)

                'Swap max and min if needed
                If m_XAxis.ZoomMax < m_XAxis.ZoomMin Then
                    ' The box can be dragged in any direction, so each axis's ends are swapped
                    ' here when reversed.
                    Temp = m_XAxis.ZoomMax
                    m_XAxis.ZoomMax = m_XAxis.ZoomMin
                    m_XAxis.ZoomMin = Temp
                End If
                If m_YAxis.ZoomMax < m_YAxis.ZoomMin Then
                    Temp = m_YAxis.ZoomMax
                    m_YAxis.ZoomMax = m_YAxis.ZoomMin
                    m_YAxis.ZoomMin = Temp
                End If
            End If

            m_DoingZoom = False
            m_BackgroundImageSet = False

            Me.DrawNow(False, False)

            'Fire event for mouse up on plot area
            'This has to be out of the Zoom routine to fire at each cGraph instance when using a non-real-time graph
            'or multiple delegate graphs
            If m_MouseEventsActive Then
                Dim InPlotArea As Boolean
                InPlotArea = m_SavedPlotRectangle.Contains(e.X, e.Y)
                If InPlotArea Then
                    GetMouseCoordinates(e.X, e.Y, x, y, SecondaryX, SecondaryY, True)
                    RaiseEvent PlotArea_MouseUp(Me, x, y, SecondaryX, SecondaryY)
                End If
            End If

        Else
            If m_DoingPan Then
                ' There is no redraw here because the last MouseMove already applied the pan.
                m_DoingPan = False
                m_PanX2 = e.X
                m_PanY2 = e.Y
            End If
        End If

        m_PicBox.Focus()

    End Sub

    ''' <summary>
    ''' Shifts the zoom range by the data distance between the last two pan pixel positions.
    ''' </summary>
    Private Sub HandlePan()
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim PanX1 As Double
        Dim PanX2 As Double
        Dim PanY1 As Double
        Dim PanY2 As Double
        Dim SecondaryX As String = ""
        Dim SecondaryY As String = ""
        Dim rectPlot As System.Drawing.Rectangle

        ' The top-left pixel gives the x minimum and y maximum, and the bottom-right pixel gives
        ' the x maximum and y minimum, because pixel Y grows downward.
        rectPlot = m_SavedPlotRectangle

        'Update the Zoom coordinates according to the dragging action
        GetMouseCoordinates(rectPlot.X, rectPlot.Y, x1, y2, SecondaryX, SecondaryY, True)
        GetMouseCoordinates(rectPlot.X + rectPlot.Width, rectPlot.Y + rectPlot.Height, x2, y1, SecondaryX, SecondaryY, True)

        GetMouseCoordinates(m_PanX1, m_PanY1, PanX1, PanY1, SecondaryX, SecondaryY, True)
        GetMouseCoordinates(m_PanX2, m_PanY2, PanX2, PanY2, SecondaryX, SecondaryY, True)

        ' A pan is recorded as a zoom, so a double-click in the plot area clears it too.
        SetZoomStatus(True)

        ' Shifting by the data distance from the previous pointer position to the current one
        ' moves the content with the pointer. Example: a view of 0 to 100 with the pointer moved
        ' from data x 40 to 50 gives -10 to 90.
        m_XAxis.ZoomMin = x1 - PanX2 + PanX1
        m_YAxis.ZoomMin = y1 - PanY2 + PanY1
        m_XAxis.ZoomMax = x2 - PanX2 + PanX1
        m_YAxis.ZoomMax = y2 - PanY2 + PanY1

        m_BackgroundImageSet = False

        DrawNow(False, False)

    End Sub

    Private Sub picBox_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles m_PicBox.MouseDoubleClick
        'Clear zoom and pan if inside the plot area
        If m_IsZoomed Then
            ' Unlike Rectangle.Contains, these tests include the right and bottom edges.
            If e.X >= m_SavedPlotRectangle.X AndAlso e.X <= m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width AndAlso
               e.Y >= m_SavedPlotRectangle.Y AndAlso e.Y <= m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then ClearZoom()
        End If
    End Sub

    Private Sub m_PicBox_MouseWheel(sender As Object, e As MouseEventArgs) Handles m_PicBox.MouseWheel
        Dim X1 As Double
        Dim X2 As Double
        Dim Y1 As Double
        Dim Y2 As Double

        If Not m_ZoomAndPanAllowed Then Exit Sub

        ' e.Delta is 120 per wheel notch. With 3 scroll lines, one forward notch gives Delta = -3
        ' and ZoomFactor = 0.94, a range 6% narrower. A backward notch gives 1.06. CInt rounds
        ' partial notches.
        Dim Delta = -CInt(e.Delta * SystemInformation.MouseWheelScrollLines / 120)
        Dim ZoomFactor As Double = 1 + Delta * m_MouseWheelZoomChange
        Dim SecondaryX As String = ""
        Dim SecondaryY As String = ""

        GetMouseCoordinates(m_SavedPlotRectangle.X, m_SavedPlotRectangle.Y, X1, Y2, SecondaryX, SecondaryY, True)
        GetMouseCoordinates(m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width, m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height, X2, Y1, SecondaryX, SecondaryY, True)

        Dim CoordX, CoordY As Double
        GetMouseCoordinates(e.X, e.Y, CoordX, CoordY, SecondaryX, SecondaryY, True)

        ' Scaling each edge about the pointer coordinate keeps the value under the pointer fixed.
        ' Example: edges 0 and 100, pointer 40 and factor 0.94 give 2.4 and 96.4.
        X1 = CoordX + ZoomFactor * (X1 - CoordX)
        Y1 = CoordY + ZoomFactor * (Y1 - CoordY)
        X2 = CoordX + ZoomFactor * (X2 - CoordX)
        Y2 = CoordY + ZoomFactor * (Y2 - CoordY)

        SetZoomStatus(True)

        ' Min and Max keep ZoomMin from exceeding ZoomMax even if the factor turns negative and
        ' the edges cross.
        m_XAxis.ZoomMin = Math.Min(X1, X2)
        m_YAxis.ZoomMin = Math.Min(Y1, Y2)

        m_XAxis.ZoomMax = Math.Max(X1, X2)
        m_YAxis.ZoomMax = Math.Max(Y1, Y2)

        m_BackgroundImageSet = False

        DrawNow(False, False)

    End Sub

    ''' <summary>
    ''' Assigning a WithEvents field detaches the handlers from any previous form and attaches them
    ''' to the new one.
    ''' </summary>
    Public Sub SetForm(ByRef MyForm As Form)
        m_Form = MyForm
    End Sub
    ''' <summary>
    ''' Same for the picture box. Every mouse handler in this class depends on this assignment.
    ''' </summary>
    Public Sub SetPictureBox(ByRef picBox As PictureBox)
        m_PicBox = picBox
    End Sub
    Public Sub SetCoordinatesLabel(ByRef lblCoordinates As Label)
        m_LblCoordinates = lblCoordinates
        If m_LblCoordinates IsNot Nothing Then
            m_LblCoordinates.Text = ""
            ModifyAttributeBrowsable(Of cGraph, eCoordinatesLabelTextExtent)(Function(obj) obj.CoordinatesLabelTextExtent, True)
        End If

    End Sub
    Public Sub SetMaxMinLabel(ByRef lblMaxMin As Label)
        m_LblMaxMin = lblMaxMin
        ModifyAttributeBrowsable(Of cGraph, eCoordinatesLabelTextExtent)(Function(obj) obj.MaxMinLabelTextExtent, True)
    End Sub

#End Region

#Region " Editing Other Plot Functions in Design Mode"


    Public Function AddPlotFunction(ByRef n As Integer) As Boolean
        Dim PlotFunction As New cGraphPlotFunction

        PlotFunction.Alive = True
        ' n receives the index returned by Add. This function always returns True.
        n = m_PlotFunction.Add(PlotFunction)

        ' The counter is Shared, so marker shapes cycle from 1 to 6 across all graphs. The seventh
        ' function added to any graph gets shape 1 again.
        s_MarkerShapeCounter += 1
        If s_MarkerShapeCounter > 6 Then s_MarkerShapeCounter = 1

        m_PlotFunction(n).MarkerShape = s_MarkerShapeCounter
        Return True
    End Function

    ''' <summary>
    ''' Fills the max/min label from every alive and visible plot function, comparing scaled values
    ''' along m_MaxMinAxis. Returns False when there is no label, filling is disabled, or no point
    ''' exists.
    ''' </summary>
    Private Function FillMaxMinLabel() As Boolean
        Dim FoundPoint As Boolean
        Dim i As Integer
        Dim OpenText As String
        Dim j As Integer
        Dim pt As cGraphPlotPoint
        Dim pf As cGraphPlotFunction
        Dim XMax As Double
        Dim YMax As Double
        Dim XMin As Double
        Dim YMin As Double
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer
        Dim n As Integer
        Dim SecondaryX As String = ""
        Dim SecondaryY As String = ""
        Dim SecondaryXMin As String = ""
        Dim SecondaryYMin As String = ""

        FoundPoint = False

        If m_LblMaxMin Is Nothing Then Return False

        If m_LblMaxMinDoNotFill Then Return False

        k = -1
        m = -1
        l = -1
        n = -1

        'Find all currently visible plot functions
        For j = 0 To PlotFunction.Count - 1
            pf = PlotFunction(j)
            With pf
                If .Alive And .Visible Then
                    For i = 0 To .PlotPoints.Count - 1
                        pt = .PlotPoints(i)
                        ' The first point seeds both extremes and all four indices. Strict
                        ' comparisons keep the earliest point on ties.
                        If FoundPoint Then
                            ' The other coordinate stored with each extreme belongs to the same
                            ' point. If m_MaxMinAxis is neither X nor Y, both extremes stay at the
                            ' first point.
                            If m_MaxMinAxis = eMaxMinAxis.X Then
                                'Find max/min of this plotfunction's plot points
                                If pt.X * pf.ScaleFactorX < XMin Then
                                    XMin = pt.X * pf.ScaleFactorX
                                    YMin = pt.Y * pf.ScaleFactorY
                                    l = j
                                    n = i
                                End If
                                If pt.X * pf.ScaleFactorX > XMax Then
                                    XMax = pt.X * pf.ScaleFactorX
                                    YMax = pt.Y * pf.ScaleFactorY
                                    k = j
                                    m = i
                                End If
                            Else
                                If m_MaxMinAxis = eMaxMinAxis.Y Then
                                    'Find max/min of this plotfunction's plot points
                                    If pt.Y * pf.ScaleFactorY < YMin Then
                                        XMin = pt.X * pf.ScaleFactorX
                                        YMin = pt.Y * pf.ScaleFactorY
                                        l = j
                                        n = i
                                    End If
                                    If pt.Y * pf.ScaleFactorY > YMax Then
                                        XMax = pt.X * pf.ScaleFactorX
                                        YMax = pt.Y * pf.ScaleFactorY
                                        k = j
                                        m = i
                                    End If
                                End If
                            End If
                        Else
                            FoundPoint = True
                            XMin = pt.X * pf.ScaleFactorX
                            XMax = XMin
                            YMin = pt.Y * pf.ScaleFactorY
                            YMax = YMin
                            k = j
                            m = i
                            l = j
                            n = i
                        End If
                    Next
                End If
            End With
        Next j

        'Exit function if no plot function found
        If Not FoundPoint Then
            m_LblMaxMin.Text = ""
            Return False
        End If

        GetSecondaryCoordinates(XMax, YMax, SecondaryX, SecondaryY)
        GetSecondaryCoordinates(XMin, YMin, SecondaryXMin, SecondaryYMin)

        'Fill the m_LblMaxMin control
        OpenText = GetCoordinatesLabel(eCoordinatesLabelType.Max, XMax, YMax, SecondaryX, SecondaryY, k, m)
        ' The separator is added only when the max text is not empty.
        If OpenText <> "" Then OpenText = OpenText & ";" & Space(3)
        Dim NewText = GetCoordinatesLabel(eCoordinatesLabelType.Min, XMin, YMin, SecondaryXMin, SecondaryYMin, l, n)
        OpenText = OpenText & NewText
        m_LblMaxMin.Text = OpenText

        Return True

    End Function

#End Region

#Region " Getting x, y, and axis values, from pixel location "

    ''' <summary>
    ''' Converts a pixel position to axis values plus secondary axis text. Returns False only when
    ''' the bounds check is on and the point lies outside the plot rectangle.
    ''' </summary>
    Public Function GetMouseCoordinates(MouseX As Double, MouseY As Double, ByRef x As Double, ByRef y As Double, ByRef SecondaryX As String, ByRef SecondaryY As String, Optional SkipBoundsCheck As Boolean = False) As Boolean
        Dim R As Rectangle

        ' Test to see if the coordinates from the MouseDown and Up events are within the plot boundaries
        R = m_SavedPlotRectangle
        ' Y is tested only when X is within range. With SkipBoundsCheck, points outside the plot
        ' area are extrapolated past the axis ends instead of being rejected.
        If MouseX < R.X Or MouseX > R.X + R.Width Then
            If Not SkipBoundsCheck Then Return False
        ElseIf MouseY < R.Y Or MouseY > R.Y + R.Height Then
            If Not SkipBoundsCheck Then Return False
        End If

        SecondaryX = ""
        SecondaryY = ""
        ' Linear map from pixels to axis units. On a log axis the saved start and end are log10
        ' values, so the result is raised to a power of ten. Example: R.X = 50, R.Width = 400,
        ' start 0, end 100 and MouseX 250 give 0 + 100 * 200 / 400 = 50.
        x = m_SavedStartX + (m_SavedEndX - m_SavedStartX) * (MouseX - R.X) / R.Width
        If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then x = 10 ^ x
        ' Pixel Y grows downward, so the top edge (MouseY = R.Y) maps to m_SavedEndY and the
        ' bottom edge maps to m_SavedStartY.
        y = m_SavedEndY - (m_SavedEndY - m_SavedStartY) * (MouseY - R.Y) / R.Height
        If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then y = 10 ^ y

        GetSecondaryCoordinates(x, y, SecondaryX, SecondaryY)
        Return True
    End Function

    ''' <summary>
    ''' Converts axis values to secondary axis text. Always returns True.
    ''' </summary>
    Public Function GetSecondaryCoordinates(x As Double, y As Double, ByRef SecondaryX As String, ByRef SecondaryY As String) As Boolean
        Dim SecondaryAxis As cGraphSecondaryAxis
        Dim AX() As Double
        Dim AY() As String
        Dim MouseTolerance As Double
        Dim i As Integer
        Dim m As Integer
        Dim S As String
        Dim v As Double
        Dim SortClone() As Double
        Dim IArray() As Integer

        SecondaryX = ""
        SecondaryY = ""

        'IF THE SECONDARY X AXIS EXISTS, CONVERT MOUSE X COORDINATE TO SECONDARY AXIS TEXT VALUE
        For m = 1 To 2
            ' Pass 1 handles the X secondary axis and pass 2 handles the Y secondary axis.
            If m = 1 Then
                SecondaryAxis = m_XAxis.SecondaryAxis
                v = x
            Else
                SecondaryAxis = m_YAxis.SecondaryAxis
                v = y
            End If
            MouseTolerance = SecondaryAxis.MouseTolerance

            With SecondaryAxis
                ' A hidden or empty secondary axis leaves its string empty.
                If .Visible AndAlso .AxisData.Count > 0 Then
                    'Copy the axis's array - It will be rearranged on sorting
                    ReDim SortClone(.AxisData.Count - 1)
                    ReDim IArray(.AxisData.Count - 1)
                    For i = 0 To .AxisData.Count - 1
                        SortClone(i) = .AxisData(i).AxisValue
                        IArray(i) = i
                    Next
                    ' Array.Sort reorders IArray in step with the keys, giving the original index
                    ' of each sorted position. AxisData itself keeps its order.
                    Array.Sort(SortClone, IArray)

                    ReDim AX(.AxisData.Count - 1)
                    ReDim AY(.AxisData.Count - 1)
                    For i = 0 To .AxisData.Count - 1
                        AX(i) = .AxisData(IArray(i)).AxisValue
                        AY(i) = .AxisData(IArray(i)).TextValue
                    Next
                    ' Lookup order: first, a value beyond the first or last entry by more than the
                    ' tolerance; then one within tolerance of an entry; then the gap between
                    ' neighbours. Example: values 10 and 20 as A and B with tolerance 1: 5 gives
                    ' "< A", 10.5 gives "A", 15 gives "Between A and B" and 25 gives "> B".
                    S = ""

                    'Axis arrays must be sorted lowest to highest value
                    If v < AX(0) - MouseTolerance Then
                        'First Text Value
                        S = "<" & Space(1) & AY(0)
                    ElseIf v > AX(.AxisData.Count - 1) + MouseTolerance Then
                        'Last Text Value
                        S = ">" & Space(1) & AY(.AxisData.Count - 1)
                    Else
                        For i = 0 To .AxisData.Count - 1
                            If v >= AX(i) - MouseTolerance AndAlso v <= AX(i) + MouseTolerance Then
                                S = AY(i)
                                Exit For
                            End If
                        Next
                    End If
                    If S = "" Then
                        For i = 0 To .AxisData.Count - 2
                            'One of the regions between values. Return the fact that the data point is in between other data points
                            If v > AX(i) AndAlso v < AX(i + 1) Then
                                S = "Between" & Space(1) & AY(i) & Space(1) & "and" & Space(1) & AY(i + 1)
                                Exit For
                            End If
                        Next
                    End If
                    If m = 1 Then
                        SecondaryX = S
                    Else
                        SecondaryY = S
                    End If
                End If
            End With
        Next

        Return True

    End Function

#End Region

End Class
