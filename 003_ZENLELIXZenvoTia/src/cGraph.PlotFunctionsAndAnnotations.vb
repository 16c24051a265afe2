' Draws the graph's plot functions and text annotations onto a GDI+ Graphics surface by mapping
' data values to pixels inside a plot rectangle, for linear or base-10 log axes. DrawPlotFunctions
' walks each drawable function's points as consecutive segments and projects them to pixels. It
' clips each segment to the rectangle, then either strokes it with optional markers drawn by
' DrawMarker or collects its vertices for a filled polygon. DrawAnnotations places each
' annotation's text box from its anchor and alignment, draws it with an optional border and
' attachment line, and stores the resulting rectangles on the annotation object. It reads the
' saved plot rectangle and saved axis ranges from fields rather than parameters, so those fields
' must be set before it runs. Both drawing functions return False instead of propagating any
' exception.
Imports System.Drawing
Imports ZENLELIX.SAPFire

Partial Public Class cGraph
    Inherits cModelBase

#Region "Local Data"
#Region "Controls"
#End Region
#Region "Plot Region"
#End Region
#Region "Zoom"
#End Region

#Region "Annotations"
#End Region
#End Region

#Region "Plot Functions"
    ''' <summary>
    ''' Draws each function whose index passes OKToDrawPlotFunction. The visible axis range comes
    ''' from StartValue + NumberIncrements * Increment; on a log axis those values are base-10
    ''' exponents. Returns True when every function is processed; on any exception it clears an
    ''' active zoom and returns False.
    ''' </summary>
    Private Function DrawPlotFunctions(ByVal g As Graphics, ByVal PlotRect As Rectangle, ByVal m_XAxis As cGraphAxis, ByVal m_YAxis As cGraphAxis, ByVal StartValueX As Double, ByVal NumberIncrementsX As Integer, ByVal IncrementX As Double, ByVal StartValueY As Double, ByVal NumberIncrementsY As Integer, ByVal IncrementY As Double) As Boolean
        Try

            Dim k As Integer
            Dim p As cGraphPlotFunction

            Dim FunctionStartX As Double
            Dim FunctionEndX As Double
            Dim FunctionStartY As Double
            Dim FunctionEndY As Double

            Dim iFromX As Integer
            Dim iToX As Integer
            Dim FromY As Double
            Dim ToY As Double
            Dim iFromY As Integer
            Dim iToY As Integer

            Dim LastToX As Integer

            Dim LastToY As Integer

            Dim FromX As Double
            Dim ToX As Double
            Dim DrawPointFrom As Boolean
            Dim DrawPointTo As Boolean

            Dim FunctionPen As Pen
            Dim NumPolygonPoints As Integer
            Dim PolygonPoint() As Point
            Dim m As Integer
            Dim PolyLineY As Integer

            FunctionStartX = StartValueX
            ' Example: StartValueX = 0 with 5 increments of 2 gives FunctionEndX = 10. On a log
            ' axis, StartValueX = -1 with 3 increments of 1 gives exponents -1..2, which become
            ' 0.1..100 below.
            FunctionEndX = StartValueX + NumberIncrementsX * IncrementX
            ' Converting the log-axis exponents to data units here lets the segment code take
            ' Log10 of points and limits alike.
            If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                FunctionStartX = 10 ^ FunctionStartX
                FunctionEndX = 10 ^ FunctionEndX
            End If
            FunctionStartY = StartValueY
            FunctionEndY = StartValueY + NumberIncrementsY * IncrementY
            If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                FunctionStartY = 10 ^ FunctionStartY
                FunctionEndY = 10 ^ FunctionEndY
            End If

            For k = 0 To PlotFunction.Count - 1
                If OKToDrawPlotFunction(k) Then
                    p = PlotFunction(k)

                    ' A function with one point passes this test but runs zero loop iterations (m
                    ' from 0 to -1), so no line or marker is drawn for it.
                    If p.Alive And p.Visible And p.PlotPoints.Count > 0 Then
                        If p.FillPlot Then
                            ' The upper bound of Count + 1 holds up to Count vertices from the
                            ' segments plus the two closing vertices added after the loop.
                            ' NumPolygonPoints starts at -1 so the first segment's vertex lands at
                            ' index 0.
                            ReDim PolygonPoint(p.PlotPoints.Count + 1)
                            NumPolygonPoints = -1
                        End If

                        ' The same pen colour is reused for markers and, when FillPlot is set, for
                        ' the fill brush.
                        FunctionPen = p.GetPen
                        ' Each pass handles the segment from point m to m + 1. Only when m = 0 is
                        ' the start pixel computed from data; later passes reuse the previous
                        ' segment's end pixel from LastToX and LastToY.
                        For m = 0 To p.PlotPoints.Count - 2     'note last pt drawn by previous line
                            DrawPointFrom = True
                            DrawPointTo = True

                            If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                                If m = 0 Then
                                    ' Linear mapping is left edge + fraction of range * width, and
                                    ' the Double result is rounded into the Integer. Example:
                                    ' PlotRect.X = 50, Width = 400, range 0..10, point X = 2.5
                                    ' with ScaleFactorX = 1 gives 50 + 0.25 * 400 = 150.
                                    iFromX = PlotRect.X + ((p.PlotPoints(m).X * p.ScaleFactorX - FunctionStartX) / (FunctionEndX - FunctionStartX)) * PlotRect.Width
                                Else
                                    iFromX = LastToX
                                End If
                                iToX = PlotRect.X + ((p.PlotPoints(m + 1).X * p.ScaleFactorX - FunctionStartX) / (FunctionEndX - FunctionStartX)) * PlotRect.Width
                                ' Saved before clipping, so the next segment starts from the true
                                ' projected point even when this segment's end gets moved onto an
                                ' edge.
                                LastToX = iToX
                            ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                                If m = 0 Then
                                    FromX = p.PlotPoints(m).X * p.ScaleFactorX
                                    ' Zero or negative values have no logarithm. The point is
                                    ' pinned to the axis start (left edge) and its marker is
                                    ' suppressed, but the line is still drawn.
                                    If FromX <= 0 Then
                                        DrawPointFrom = False
                                        FromX = FunctionStartX
                                    End If
                                    ' Log mapping uses the fraction of the distance in Log10
                                    ' space. Example: range 0.1..100 with a point at 10 gives (1 -
                                    ' (-1)) / (2 - (-1)) = 2/3 of the width.
                                    iFromX = PlotRect.X + ((Math.Log10(FromX) - Math.Log10(FunctionStartX)) / (Math.Log10(FunctionEndX) - Math.Log10(FunctionStartX))) * PlotRect.Width
                                Else
                                    iFromX = LastToX
                                End If
                                ToX = p.PlotPoints(m + 1).X * p.ScaleFactorX
                                If ToX <= 0 Then
                                    DrawPointTo = False
                                    ToX = FunctionStartX
                                End If
                                iToX = PlotRect.X + ((Math.Log10(ToX) - Math.Log10(FunctionStartX)) / (Math.Log10(FunctionEndX) - Math.Log10(FunctionStartX))) * PlotRect.Width
                                LastToX = iToX
                            End If

                            If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                                If m = 0 Then
                                    ' Pixel Y grows downward, so the fraction is measured up from
                                    ' the bottom edge. Example: PlotRect.Y = 50, Height = 300,
                                    ' range 0..10, value 2.5 gives 50 + 300 - 75 = 275.
                                    iFromY = PlotRect.Y + PlotRect.Height - ((p.PlotPoints(m).Y * p.ScaleFactorY - FunctionStartY) / (FunctionEndY - FunctionStartY)) * PlotRect.Height
                                Else
                                    iFromY = LastToY
                                End If
                                iToY = PlotRect.Y + PlotRect.Height - ((p.PlotPoints(m + 1).Y * p.ScaleFactorY - FunctionStartY) / (FunctionEndY - FunctionStartY)) * PlotRect.Height
                                LastToY = iToY
                            ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                                If m = 0 Then
                                    FromY = p.PlotPoints(m).Y * p.ScaleFactorY
                                    ' Same handling as the X axis: a non-positive value is pinned
                                    ' to the bottom of the axis and its marker is dropped.
                                    If FromY <= 0 Then
                                        DrawPointFrom = False
                                        FromY = FunctionStartY
                                    End If
                                    iFromY = PlotRect.Y + PlotRect.Height - ((Math.Log10(FromY) - Math.Log10(FunctionStartY)) / (Math.Log10(FunctionEndY) - Math.Log10(FunctionStartY))) * PlotRect.Height
                                Else
                                    iFromY = LastToY
                                End If
                                ToY = p.PlotPoints(m + 1).Y * p.ScaleFactorY
                                If ToY <= 0 Then
                                    DrawPointTo = False
                                    ToY = FunctionStartY
                                End If
                                iToY = PlotRect.Y + PlotRect.Height - ((Math.Log10(ToY) - Math.Log10(FunctionStartY)) / (Math.Log10(FunctionEndY) - Math.Log10(FunctionStartY))) * PlotRect.Height
                                LastToY = iToY
                            End If

                            '**********************Check if outside plot limits (clip)*************************************
                            If iFromX < PlotRect.X Then
                                ' Clipping runs in a fixed order: left and right edges for the
                                ' start point, then for the end point, then bottom and top
                                ' likewise. The vertical tests therefore see endpoints already
                                ' moved horizontally. A segment is skipped only when both ends lie
                                ' beyond the same edge.
                                If iToX < PlotRect.X Then
                                    Continue For
                                End If
                                ' The clipped end slides along the segment to the edge. Example:
                                ' from (30, 200) to (130, 100) with the left edge at 50 gives
                                ' fraction (50 - 30) / 100 = 0.2, so iFromY = 200 - 100 * 0.2 =
                                ' 180. The divisor is nonzero because iToX is at or right of the
                                ' edge while iFromX is left of it.
                                iFromY = iFromY + (iToY - iFromY) * ((PlotRect.X - iFromX) / (iToX - iFromX))
                                iFromX = PlotRect.X
                                DrawPointFrom = False
                            End If
                            If iFromX > PlotRect.X + PlotRect.Width Then
                                If iToX > PlotRect.X + PlotRect.Width Then
                                    Continue For
                                End If
                                iFromY = iFromY + (iToY - iFromY) * ((PlotRect.X + PlotRect.Width - iFromX) / (iToX - iFromX))
                                iFromX = PlotRect.X + PlotRect.Width
                                DrawPointFrom = False
                            End If
                            If iToX < PlotRect.X Then
                                ' The start point is already within the horizontal range here, so
                                ' an end point left of the edge lies strictly left of iFromX and
                                ' the divisor cannot be zero.
                                iToY = iFromY + (iToY - iFromY) * ((PlotRect.X - iFromX) / (iToX - iFromX))
                                iToX = PlotRect.X
                                DrawPointTo = False
                            End If
                            If iToX > PlotRect.X + PlotRect.Width Then
                                iToY = iFromY + (iToY - iFromY) * ((PlotRect.X + PlotRect.Width - iFromX) / (iToX - iFromX))
                                iToX = PlotRect.X + PlotRect.Width
                                DrawPointTo = False
                            End If
                            ' Because Y grows downward, a value greater than the bottom edge lies
                            ' below the plot area.
                            If iFromY > PlotRect.Y + PlotRect.Height Then
                                If iToY > PlotRect.Y + PlotRect.Height Then
                                    Continue For
                                End If
                                ' The divisor is nonzero because iFromY is below the bottom edge
                                ' while iToY is at or above it.
                                iFromX = iFromX + (iToX - iFromX) * ((PlotRect.Y + PlotRect.Height - iFromY) / (iToY - iFromY))
                                iFromY = PlotRect.Y + PlotRect.Height
                                DrawPointFrom = False
                            End If
                            If iFromY < PlotRect.Y Then
                                If iToY < PlotRect.Y Then
                                    Continue For
                                End If
                                iFromX = iFromX + (iToX - iFromX) * ((PlotRect.Y - iFromY) / (iToY - iFromY))
                                iFromY = PlotRect.Y
                                DrawPointFrom = False
                            End If
                            If iToY > PlotRect.Y + PlotRect.Height Then
                                iToX = iFromX + (iToX - iFromX) * ((PlotRect.Y + PlotRect.Height - iFromY) / (iToY - iFromY))
                                iToY = PlotRect.Y + PlotRect.Height
                                DrawPointTo = False
                            End If
                            If iToY < PlotRect.Y Then
                                iToX = iFromX + (iToX - iFromX) * ((PlotRect.Y - iFromY) / (iToY - iFromY))
                                iToY = PlotRect.Y
                                DrawPointTo = False
                            End If


                            '**********************DrawPoints*************************************
                            If p.FillPlot Then
                                ' Each segment writes its clipped start at NumPolygonPoints and
                                ' provisionally its end at the next slot. The following segment
                                ' overwrites that slot with its own start, so the final segment's
                                ' end is what remains. Skipped segments add no vertices.
                                NumPolygonPoints = NumPolygonPoints + 1
                                PolygonPoint(NumPolygonPoints).X = iFromX
                                PolygonPoint(NumPolygonPoints).Y = iFromY
                                PolygonPoint(NumPolygonPoints + 1).X = iToX
                                PolygonPoint(NumPolygonPoints + 1).Y = iToY
                            Else
                                ' In fill mode neither the line nor markers are drawn. Here, the
                                ' start marker appears only on the first segment, because every
                                ' later start is the previous segment's end, which was already
                                ' marked. A skipped segment draws neither marker.
                                g.DrawLine(FunctionPen, iFromX, iFromY, iToX, iToY)
                                If p.ShowMarker Then
                                    If m = 0 And DrawPointFrom Then DrawMarker(g, iFromX, iFromY, p.MarkerShape, FunctionPen.Color)
                                    If DrawPointTo Then DrawMarker(g, iToX, iToY, p.MarkerShape, FunctionPen.Color)
                                End If
                            End If
                        Next m

                        If p.FillPlot Then
                            'Make polygon closed along bottom of plot area
                            If SetMousePixelsFromCoordinates(0, 0, FromX, FromY) Then
                                PolyLineY = FromY
                                If PolyLineY > PlotRect.Y + PlotRect.Height Then PolyLineY = PlotRect.Y + PlotRect.Height
                                If PolyLineY < PlotRect.Y Then PolyLineY = PlotRect.Y
                                ' Adding 2 steps past the last segment's end vertex, stored at
                                ' NumPolygonPoints + 1. The first closing vertex sits straight
                                ' below or above it on the baseline; the next one lines up with
                                ' vertex 0. Example: 3 points with no clipping give vertices 0..2
                                ' on the curve, 3 under point 2, and 4 under point 0.
                                NumPolygonPoints = NumPolygonPoints + 2
                                PolygonPoint(NumPolygonPoints).X = PolygonPoint(NumPolygonPoints - 1).X
                                PolygonPoint(NumPolygonPoints).Y = PolyLineY
                                NumPolygonPoints = NumPolygonPoints + 1
                                PolygonPoint(NumPolygonPoints).X = PolygonPoint(0).X
                                PolygonPoint(NumPolygonPoints).Y = PolyLineY
                                ' Trims slots left unused when segments were skipped. FillPolygon
                                ' uses every array element, so leftover default (0, 0) points
                                ' would distort the shape.
                                ReDim Preserve PolygonPoint(NumPolygonPoints)
                                Using FillBrush As New SolidBrush(FunctionPen.Color)
                                    g.FillPolygon(FillBrush, PolygonPoint)
                                End Using
                            End If
                        End If

                    End If
                End If
            Next k

            DrawPlotFunctions = True
        Catch ex As Exception
            ' The zoom reset happens only on the failure path, before returning False.
            If m_IsZoomed Then ClearZoom()
            Return False
        End Try

    End Function
#End Region


#Region "Annotations"
    ''' <summary>
    ''' Draws every alive, visible annotation with non-empty text using the saved plot rectangle and
    ''' saved axis range. With DrawDraggedAnnotationOnly set, only the annotation at
    ''' m_AnnotationIndex is drawn. Returns True on completion and False on any exception.
    ''' </summary>
    Private Function DrawAnnotations(ByVal g As Graphics, Optional ByVal DrawDraggedAnnotationOnly As Boolean = False) As Boolean
        Try
            Dim r As Rectangle, pr As Rectangle, iOutline As Integer
            Dim NoTextRect As Rectangle
            Dim i As Integer, W As cGraphAnnotation
            Dim Draw As Boolean
            Dim StartX As Double, EndX As Double
            Dim StartY As Double, EndY As Double
            Dim X As Integer, Y As Integer
            Dim sf As StringFormat
            Dim s As SizeF

            Dim EndCoord_X As Integer, EndCoord_Y As Integer
            Dim CornerX As Integer, CornerY As Integer
            Dim AttachmentPointSize As Integer


            'Y values in graph coordinates are reversed in sense from pixel printing coordinates
            pr = m_SavedPlotRectangle

            NoTextRect = New Rectangle
            r = New Rectangle
            sf = New StringFormat

            ' On log axes the saved start and end values are exponents and are converted to data
            ' units below, as in DrawPlotFunctions.
            StartX = m_SavedStartX
            EndX = m_SavedEndX
            If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                StartX = 10 ^ StartX
                EndX = 10 ^ EndX
            End If
            StartY = m_SavedStartY
            EndY = m_SavedEndY
            If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                StartY = 10 ^ StartY
                EndY = 10 ^ EndY
            End If
            'Indicate that no annotation text rectangle has been saved
            NoTextRect.X = -100
            NoTextRect.Y = -100
            NoTextRect.Width = 1
            NoTextRect.Height = 1
            For i = 0 To m_Annotation.Count - 1
                W = m_Annotation(i)

                If W.Alive Then
                    ' Both saved rectangles are reset before any skip test. A hidden, empty,
                    ' filtered or off-range annotation therefore keeps only the sentinel, never a
                    ' rectangle from an earlier draw.
                    W.SavedTextRectangle = NoTextRect
                    W.SavedAttachmentLineFreeEndRectangle = NoTextRect

                    Draw = True
                    If Not W.Visible Then Draw = False
                    If W.Text = "" Then Draw = False
                    ' While m_SavingBitmapForAnnotationDrag is set, the annotation at
                    ' m_AnnotationIndex is left out. The DrawDraggedAnnotationOnly test below does
                    ' the reverse and keeps only that one.
                    If m_SavingBitmapForAnnotationDrag And i = m_AnnotationIndex Then
                        Draw = False
                    End If
                    If DrawDraggedAnnotationOnly And Not (i = m_AnnotationIndex) Then
                        Draw = False
                    End If
                    If Draw Then

                        If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                            X = pr.X + ((W.TextAnchorHorizontalCoordinate - StartX) / (EndX - StartX)) * pr.Width
                        ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                            ' On a log axis, a non-positive anchor skips the annotation entirely,
                            ' leaving its saved rectangles at the sentinel.
                            If W.TextAnchorHorizontalCoordinate <= 0 Then
                                'out of axis range
                                Continue For
                            End If
                            X = pr.X + ((Math.Log10(W.TextAnchorHorizontalCoordinate) - Math.Log10(StartX)) / (Math.Log10(EndX) - Math.Log10(StartX))) * pr.Width
                        End If

                        If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                            Y = pr.Y + pr.Height - ((W.TextAnchorVerticalCoordinate - StartY) / (EndY - StartY)) * pr.Height
                        ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                            If W.TextAnchorVerticalCoordinate <= 0 Then
                                'out of axis range
                                Continue For
                            End If
                            Y = pr.Y + pr.Height - ((Math.Log10(W.TextAnchorVerticalCoordinate) - Math.Log10(StartY)) / (Math.Log10(EndY) - Math.Log10(StartY))) * pr.Height
                        End If

                        ' MeasureString wraps the text at TextMaxWidth, so s is the size of the
                        ' wrapped block. The Select then shifts the anchor so it becomes the named
                        ' corner or edge midpoint of that block. Example: TopRight with a
                        ' 80-pixel-wide block moves X left by 80.
                        s = g.MeasureString(W.Text, W.Font, W.TextMaxWidth)
                        Select Case W.TextAnchorLocation
                            Case System.Drawing.ContentAlignment.TopLeft
                                'No adjustment, X and Y are the upper left corner
                            Case System.Drawing.ContentAlignment.TopCenter
                                X = X - s.Width / 2
                            Case System.Drawing.ContentAlignment.TopRight
                                X = X - s.Width
                            Case System.Drawing.ContentAlignment.MiddleLeft
                                Y = Y - s.Height / 2
                            Case System.Drawing.ContentAlignment.MiddleCenter
                                X = X - s.Width / 2
                                Y = Y - s.Height / 2
                            Case System.Drawing.ContentAlignment.MiddleRight
                                X = X - s.Width
                                Y = Y - s.Height / 2
                            Case System.Drawing.ContentAlignment.BottomLeft
                                Y = Y - s.Height
                            Case System.Drawing.ContentAlignment.BottomCenter
                                X = X - s.Width / 2
                                Y = Y - s.Height
                            Case System.Drawing.ContentAlignment.BottomRight
                                X = X - s.Width
                                Y = Y - s.Height
                        End Select

                        r.X = X
                        r.Y = Y
                        ' The width is the rounded measured width plus one pixel; the height is
                        ' rounded by the implicit conversion.
                        r.Width = CInt(s.Width) + 1
                        r.Height = s.Height

                        Using BackBrush As New SolidBrush(W.BackColor)
                            g.FillRectangle(BackBrush, r)
                        End Using

                        sf.Alignment = W.Alignment
                        Using TextBrush As New SolidBrush(W.TextColor)
                            g.DrawString(W.Text, W.Font, TextBrush, r, sf)
                        End Using

                        If W.BorderLineVisible And W.BorderLineWidth > 1 Then
                            ' -Int(-v) rounds v up. Example: BorderLineWidth 4 gives Ceiling(3 /
                            ' 2) = 2, so the rectangle grows 2 pixels on every side. Since the
                            ' GDI+ pen stroke is centred on the outline, this keeps it off the
                            ' filled text area. A width of 1 causes no growth.
                            iOutline = -Int(-(W.BorderLineWidth - 1) / 2)
                            r.X = r.X - iOutline 'out of old
                            r.Y = r.Y - iOutline 'out of old
                            r.Width = r.Width + 2 * iOutline
                            r.Height = r.Height + 2 * iOutline
                        End If
                        If W.BorderLineVisible Then
                            Using BorderPen As New Pen(W.BorderLineColor, W.BorderLineWidth)
                                g.DrawRectangle(BorderPen, r)
                            End Using
                        End If

                        'Save affected rectangle
                        W.SavedTextRectangle = r

                        If W.AttachLineVisible Then
                            ' The attachment point is taken on the possibly enlarged rectangle r,
                            ' then shifted by the annotation's pixel offsets.
                            Select Case W.AttachLineAnchorLocation
                                Case System.Drawing.ContentAlignment.TopLeft
                                    CornerX = r.X
                                    CornerY = r.Y
                                Case System.Drawing.ContentAlignment.TopCenter
                                    CornerX = r.X + r.Width / 2
                                    CornerY = r.Y
                                Case System.Drawing.ContentAlignment.TopRight
                                    CornerX = r.X + r.Width
                                    CornerY = r.Y
                                Case System.Drawing.ContentAlignment.MiddleLeft
                                    CornerX = r.X
                                    CornerY = r.Y + r.Height / 2
                                Case System.Drawing.ContentAlignment.MiddleCenter
                                    CornerX = r.X + r.Width / 2
                                    CornerY = r.Y + r.Height / 2
                                Case System.Drawing.ContentAlignment.MiddleRight
                                    CornerX = r.X + r.Width
                                    CornerY = r.Y + r.Height / 2
                                Case System.Drawing.ContentAlignment.BottomLeft
                                    CornerX = r.X
                                    CornerY = r.Y + r.Height
                                Case System.Drawing.ContentAlignment.BottomCenter
                                    CornerX = r.X + r.Width / 2
                                    CornerY = r.Y + r.Height
                                Case System.Drawing.ContentAlignment.BottomRight
                                    CornerX = r.X + r.Width
                                    CornerY = r.Y + r.Height
                            End Select

                            'Apply any offset desired by user.
                            CornerX = CornerX + W.AttachLineAnchorHorizontalOffset
                            CornerY = CornerY + W.AttachLineAnchorVerticalOffset

                            If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                                ' The free end of the attachment line uses the same data-to-pixel
                                ' mapping as the text anchor.
                                EndCoord_X = pr.X + ((W.AttachLineFreeEndHorizontalCoordinate - StartX) / (EndX - StartX)) * pr.Width
                            ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                                ' A non-positive free end on a log axis skips the rest of this
                                ' annotation. The text box is already drawn and saved, but the
                                ' line is not drawn and its free-end rectangle stays at the
                                ' sentinel.
                                If W.AttachLineFreeEndHorizontalCoordinate <= 0 Then
                                    'out of axis range
                                    Continue For
                                End If
                                EndCoord_X = pr.X + ((Math.Log10(W.AttachLineFreeEndHorizontalCoordinate) - Math.Log10(StartX)) / (Math.Log10(EndX) - Math.Log10(StartX))) * pr.Width
                            End If

                            If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                                EndCoord_Y = pr.Y + pr.Height - ((W.AttachLineFreeEndVerticalCoordinate - StartY) / (EndY - StartY)) * pr.Height
                            ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                                If W.AttachLineFreeEndVerticalCoordinate <= 0 Then
                                    'out of axis range
                                    Continue For
                                End If
                                EndCoord_Y = pr.Y + pr.Height - ((Math.Log10(W.AttachLineFreeEndVerticalCoordinate) - Math.Log10(StartY)) / (Math.Log10(EndY) - Math.Log10(StartY))) * pr.Height
                            End If

                            Using AttachPen As New Pen(W.AttachLineColor, W.AttachLineWidth)
                                g.DrawLine(AttachPen, CornerX, CornerY, EndCoord_X, EndCoord_Y)
                            End Using
                        End If

                        'Save AttachmentLineFreeEndRectangle
                        If W.AttachLineVisible Then
                            ' r is reused here; the text rectangle was already stored. The saved
                            ' free-end rectangle is an 8 by 8 pixel square centred on the line's
                            ' free end.
                            AttachmentPointSize = 4
                            r.X = EndCoord_X - AttachmentPointSize
                            r.Y = EndCoord_Y - AttachmentPointSize
                            r.Width = 2 * AttachmentPointSize
                            r.Height = 2 * AttachmentPointSize
                            W.SavedAttachmentLineFreeEndRectangle = r
                        End If

                    End If
                End If
            Next i

            sf.Dispose()
            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Draws a small marker centred on (x, y) in the given colour. Circle and square span 6 pixels,
    ''' diamond and triangle reach 4 pixels from the centre, and X and cross use 2-pixel-wide
    ''' strokes. Each brush or pen is disposed after use. A shape value not listed draws nothing.
    ''' Returns True in every case.
    ''' </summary>
    Private Function DrawMarker(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal MarkerShape As eMarkerShapeType, ByVal MarkerColor As System.Drawing.Color) As Boolean
        Dim BorderPen As Pen
        Dim BackBrush As SolidBrush
        Dim r As Integer
        Dim rec As Rectangle
        Dim s As Integer
        Dim BackBrush1 As SolidBrush
        Dim rec1 As Rectangle

        Select Case MarkerShape
            Case eMarkerShapeType.Circle
                ' The circle is filled and then outlined in the same colour. The outline adds a
                ' thin edge beyond the 6-pixel fill, since DrawEllipse strokes the rectangle's
                ' boundary.
                BackBrush = New SolidBrush(MarkerColor)
                BorderPen = New Pen(MarkerColor)
                r = 3
                rec.X = x - r
                rec.Y = y - r
                rec.Width = 2 * r
                rec.Height = rec.Width
                g.FillEllipse(BackBrush, rec)
                g.DrawEllipse(BorderPen, rec)
                BackBrush.Dispose()
                BorderPen.Dispose()
            Case eMarkerShapeType.Square
                BackBrush1 = New SolidBrush(MarkerColor)
                s = 3
                rec1.X = x - s
                rec1.Y = y - s
                rec1.Width = 2 * s
                rec1.Height = rec1.Width
                g.FillRectangle(BackBrush1, rec1)
                BackBrush1.Dispose()
            Case eMarkerShapeType.Diamond
                Dim BackBrush3 As New SolidBrush(MarkerColor)
                Dim shMarkerSize As Integer = 4
                ' The points run left, top, right, bottom, giving a diamond 8 pixels across in
                ' both directions.
                Dim PolyLine(3) As Point
                PolyLine(0).X = x - shMarkerSize
                PolyLine(0).Y = y
                PolyLine(1).X = x
                PolyLine(1).Y = y - shMarkerSize
                PolyLine(2).X = x + shMarkerSize
                PolyLine(2).Y = y
                PolyLine(3).X = x
                PolyLine(3).Y = y + shMarkerSize
                g.FillPolygon(BackBrush3, PolyLine)
                BackBrush3.Dispose()
            Case eMarkerShapeType.Triangle
                Dim BackBrush2 As New SolidBrush(MarkerColor)
                Dim shMarkerSize As Integer = 4
                ' The points give an apex above the centre and a base 4 pixels below it, spanning
                ' 8 pixels.
                Dim PolyLine(2) As Point
                PolyLine(0).X = x
                PolyLine(0).Y = y - shMarkerSize
                PolyLine(1).X = x + shMarkerSize
                PolyLine(1).Y = y + shMarkerSize
                PolyLine(2).X = x - shMarkerSize
                PolyLine(2).Y = y + shMarkerSize
                g.FillPolygon(BackBrush2, PolyLine)
                BackBrush2.Dispose()

            Case eMarkerShapeType.X
                Dim BorderPen3 As New Pen(MarkerColor, 2) 'Linewidth 2
                Dim r3 As Integer = 3
                ' Two diagonals through the centre, each spanning 6 pixels in both directions.
                g.DrawLine(BorderPen3, x - r3, y - r3, x + r3, y + r3)
                g.DrawLine(BorderPen3, x - r3, y + r3, x + r3, y - r3)
                BorderPen3.Dispose()

            Case eMarkerShapeType.Cross
                Dim BorderPen4 As New Pen(MarkerColor, 2) 'Linewidth 2
                Dim r4 As Integer = 4
                ' A horizontal and a vertical stroke, each 8 pixels long, crossing at the centre.
                g.DrawLine(BorderPen4, x - r4, y, x + r4, y)
                g.DrawLine(BorderPen4, x, y + r4, x, y - r4)
                BorderPen4.Dispose()

        End Select

        Return True
    End Function

#End Region

End Class
