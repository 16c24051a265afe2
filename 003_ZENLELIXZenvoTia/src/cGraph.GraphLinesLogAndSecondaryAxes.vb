' Draws the graph's overlays and special axes: graph lines clipped to the plot rectangle, the
' snapped-point dot, logarithmic axes with decade tics and exponent labels, secondary axis labels,
' and borders. Line and dot drawing depend on m_SavedPlotRectangle having been saved earlier in
' the draw pass, and a zero width makes them skip. For log axes, DrawAxisLog first calls
' ScaleAxisLog, which writes the starting decade exponent, the decade count and an increment of 1
' through ByRef parameters. DrawSecondaryAxis takes the same start, count and increment triple
' and, for a log axis, raises 10 to them to get data values back. Dynamic lines and the dot are
' suppressed while the zoom-rectangle or annotation-drag flags are set.
Option Strict Off
Option Explicit On

Imports System.Drawing


Partial Public Class cGraph
    Inherits cModelBase

#Region " Declarations "

    'The following are for the SnapToDataPoints which inherits the cMouseModes


    'These variables are used so I don't have to pass rectangles to the events
    'They are set during MyBase.Draw and used in MyBase.MouseMove


    'This variable is set to true in MyBase.MouseMove when it detects a right
    'mouse drag within the plot area.  This lets the Draw subroutine know if
    'it should draw a zoom rectangle or not

    'This variable is set to true in cGraphModeAnnotationSelect.MouseMove when
    ' it detects a drag has begun with the mouse ndown in an annotation.  This  
    ' lets the Draw subroutine draw the lines without the annotation.  i.e.
    ' It just draws a box

#End Region ' Declarations_

#Region " Draw "

    ''' <summary>
    ''' Draws only the lines assigned to the static layer; unlike the dynamic variant it ignores the
    ''' zoom and annotation-drag flags.
    ''' </summary>
    Private Sub DrawStaticGraphLines(ByVal g As Graphics)
        DrawGraphLines(g, eLineLayer.StaticLayer)
    End Sub

    ''' <summary>
    ''' Draws dynamic-layer lines unless a zoom rectangle or an annotation drag is in progress, so
    ''' the box being dragged is shown without these lines over it.
    ''' </summary>
    Private Sub DrawDynamicGraphLines(ByVal g As Graphics)

        If m_DoingZoom = True Then Exit Sub
        If m_DoingAnnotationDrag = True Then Exit Sub
        DrawGraphLines(g, eLineLayer.DynamicLayer)
    End Sub

    ''' <summary>
    ''' Draws every alive, visible graph line of the given layer, converting it from data
    ''' coordinates to pixels and keeping it inside m_SavedPlotRectangle. Horizontal and vertical
    ''' lines span the whole plot rectangle and are dropped if their one coordinate falls outside
    ''' it; user lines are rejected when both ends lie beyond the same edge, otherwise each end is
    ''' slid along the line to the edge it crosses.
    ''' </summary>
    Private Sub DrawGraphLines(ByVal g As Graphics, ByVal LineLayer As cGraph.eLineLayer)

        ' A zero width means no plot rectangle has been saved yet, so there is nothing to map
        ' coordinates into.
        If m_SavedPlotRectangle.Width = 0 Then Exit Sub

        Dim i As Integer
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim x_Pixels As Integer
        Dim x1_Pixels As Integer
        Dim y_Pixels As Integer
        Dim y1_Pixels As Integer
        Dim go As Boolean
        Dim P As Pen

        For i = 0 To m_GraphLine.Count - 1
            With m_GraphLine(i)
                If .Alive = True And .Visible = True Then
                    If .LineLayer = LineLayer Then

                        P = .GetPen


                        'I suppose I should put these in the loop so I don't get it its got going out of bounds
                        'wouldn't hurt.  Note: I took out the ELSE statement on the Horizontal
                        Select Case .LineType
                            Case eLineType.HorizontalAtY1Coord
                                ' Only the Y coordinate matters here; the 0 passed for X only
                                ' fills X1, which is ignored. Pixel Y grows downward, so Bottom is
                                ' the larger bound.
                                SetMousePixelsFromCoordinates(0, .Y1, X1, Y1)
                                If Y1 > m_SavedPlotRectangle.Bottom Then Exit Select
                                If Y1 < m_SavedPlotRectangle.Top Then Exit Select
                                g.DrawLine(P, m_SavedPlotRectangle.Left, CInt(Y1), m_SavedPlotRectangle.Right, CInt(Y1))
                            Case eLineType.VerticalAtX1Coord
                                ' Mirror case: only .X1 is used, and the line runs the full plot
                                ' height.
                                SetMousePixelsFromCoordinates(.X1, 0, X1, Y1)
                                If X1 > m_SavedPlotRectangle.Right Then Exit Select
                                If X1 < m_SavedPlotRectangle.Left Then Exit Select
                                g.DrawLine(P, CInt(X1), m_SavedPlotRectangle.Top, CInt(X1), m_SavedPlotRectangle.Bottom)

                            Case eLineType.User
                                ' Both endpoints are converted to pixels first; all clipping below
                                ' is done in pixel space, not in data coordinates.
                                SetMousePixelsFromCoordinates(.X1, .Y1, X1, Y1)
                                SetMousePixelsFromCoordinates(.X2, .Y2, X2, Y2)
                                go = True
                                'First Reject based on Y    Logic is a bit tricky
                                If Y1 > m_SavedPlotRectangle.Bottom And Y2 > m_SavedPlotRectangle.Bottom Then
                                    go = False
                                ElseIf Y1 < m_SavedPlotRectangle.Top And Y2 < m_SavedPlotRectangle.Top Then
                                    go = False
                                ElseIf X1 > m_SavedPlotRectangle.Right And X2 > m_SavedPlotRectangle.Right Then
                                    go = False
                                ElseIf X1 < m_SavedPlotRectangle.Left And X2 < m_SavedPlotRectangle.Left Then
                                    go = False
                                End If
                                If go = True Then
                                    'Then see if we need to clip the ends
                                    If X1 < m_SavedPlotRectangle.Left Then
                                        Y1 = Y1 + (m_SavedPlotRectangle.Left - X1) * ((Y2 - Y1) / (X2 - X1))
                                        X1 = m_SavedPlotRectangle.Left

                                    End If
                                    If X1 > m_SavedPlotRectangle.Right Then
                                        Y1 = Y1 + (m_SavedPlotRectangle.Right - X1) * ((Y2 - Y1) / (X2 - X1))
                                        X1 = m_SavedPlotRectangle.Right
                                    End If
                                    ' End 2 is clipped the same way, with the slope taken from end
                                    ' 2 toward end 1, which is the same value with the differences
                                    ' reversed.
                                    If X2 < m_SavedPlotRectangle.Left Then
                                        Y2 = Y2 + (m_SavedPlotRectangle.Left - X2) * ((Y1 - Y2) / (X1 - X2))
                                        X2 = m_SavedPlotRectangle.Left

                                    End If
                                    If X2 > m_SavedPlotRectangle.Right Then
                                        Y2 = Y2 + (m_SavedPlotRectangle.Right - X2) * ((Y1 - Y2) / (X1 - X2))
                                        X2 = m_SavedPlotRectangle.Right
                                    End If

                                    ' Top and bottom clipping runs after the left/right pass and
                                    ' uses the already moved ends, so an end clipped on X can be
                                    ' moved again along the same line if it is still above or
                                    ' below the plot.
                                    If Y1 < m_SavedPlotRectangle.Top Then
                                        X1 = X1 + (m_SavedPlotRectangle.Top - Y1) * ((X2 - X1) / (Y2 - Y1))
                                        Y1 = m_SavedPlotRectangle.Top
                                    End If
                                    If Y1 > m_SavedPlotRectangle.Bottom Then
                                        X1 = X1 + (m_SavedPlotRectangle.Bottom - Y1) * ((X2 - X1) / (Y2 - Y1))
                                        Y1 = m_SavedPlotRectangle.Bottom
                                    End If

                                    If Y2 < m_SavedPlotRectangle.Top Then
                                        X2 = X2 + (m_SavedPlotRectangle.Top - Y2) * ((X1 - X2) / (Y1 - Y2))
                                        Y2 = m_SavedPlotRectangle.Top
                                    End If
                                    If Y2 > m_SavedPlotRectangle.Bottom Then
                                        X2 = X2 + (m_SavedPlotRectangle.Bottom - Y2) * ((X1 - X2) / (Y1 - Y2))
                                        Y2 = m_SavedPlotRectangle.Bottom
                                    End If

                                    ' Values are rounded to Integer only here, so the clipping
                                    ' above keeps full Double precision.
                                    x1_Pixels = CInt(X1)
                                    y1_Pixels = CInt(Y1)
                                    x_Pixels = CInt(X2)
                                    y_Pixels = CInt(Y2)
                                    g.DrawLine(P, x1_Pixels, y1_Pixels, x_Pixels, y_Pixels)
                                End If
                        End Select
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Fills a circle of m_SnapColoredDotRadiusPixels around the first crosshair's snapped data
    ''' point. Every guard must pass: a plot rectangle saved, no zoom or annotation drag, snapping
    ''' on, the colored dot enabled with the Snapped label type, and the crosshair inside its parent
    ''' plot area.
    ''' </summary>
    Private Sub DrawRedDot(ByVal g As Graphics)

        Dim X As Double
        Dim Y As Double
        Dim RadiusPixels As Integer = Me.m_SnapColoredDotRadiusPixels

        If m_SavedPlotRectangle.Width = 0 Then Exit Sub
        If m_DoingZoom = True Then Exit Sub
        If m_DoingAnnotationDrag = True Then Exit Sub
        If Me.m_SnapType = eSnapType.None Then Exit Sub
        If m_SnapColoredDot = False Then Exit Sub
        If Me.m_SnapColoredDotType <> eCoordinatesLabelType.Snapped Then Exit Sub
        If Me.m_GraphCrossHairCollection(0).InParentPlotArea = False Then Exit Sub

        With Me.m_GraphCrossHairCollection(0)
            ' The dot is drawn only when the conversion returns True. Its box is centered on the
            ' point: radius 4 at (100,50) gives a box at (96,46), 8 by 8.
            If SetMousePixelsFromCoordinates(.CoordinateX, .CoordinateY, X, Y) = True Then
                ' The Using block disposes the brush after the single fill.
                Using b As New SolidBrush(Me.m_SnapColoredDotColor)
                    g.FillEllipse(b, CInt(X - RadiusPixels), CInt(Y - RadiusPixels), 2 * RadiusPixels, 2 * RadiusPixels)
                End Using
            End If
        End With

    End Sub

#Region " Draw Axis Log "

    ''' <summary>
    ''' Draws a logarithmic axis and, if enabled, its grid, and always returns True. When the
    ''' secondary axis replaces the primary one, tics, labels and grid lines go at the secondary
    ''' data values over the true MinValue..MaxValue log range; otherwise tics are evenly spaced per
    ''' decade with 1E±nn labels, and the grid gets ten lines per decade. The ByRef range values
    ''' filled by ScaleAxisLog go back to the caller.
    ''' </summary>
    Private Function DrawAxisLog(ByVal MinValue As Double, _
                                 ByVal MaxValue As Double, _
                                 ByVal Axis As cGraphAxis, _
                                 ByVal g As Graphics, _
                                 ByVal IsXAxis As Boolean, _
                                 ByVal AxisExponentRect As Rectangle, _
                                 ByVal AxisDataRect As Rectangle, _
                                 ByVal PlotRect As Rectangle, _
                                 ByVal m_SpacePixels As Integer, _
                                 ByRef StartValue As Double, _
                                 ByRef NumberIncrements As Integer, _
                                 ByRef Increment As Double) As Boolean


        Dim StopValue As Double
        Dim ex As Double

        Dim sf As New StringFormat

        ' Must run first: every later branch reads the decade start, count and increment it
        ' writes.
        ScaleAxisLog(MinValue, _
                                MaxValue, _
                                Axis, _
                                g, _
                                PlotRect, _
                                IsXAxis, _
                                StartValue, _
                                NumberIncrements, _
                                Increment)

        Dim i As Integer
        Dim v As Double
        Dim DecadeValue As Double
        Dim DecadeInc As Double
        Dim s As String
        Dim x_Pixels As Integer
        Dim x1_Pixels As Integer
        Dim y_Pixels As Integer
        Dim y1_Pixels As Integer
        Dim P As Pen
        Dim sz As SizeF
        Dim j As Integer
        ' Draw SecondaryAxis In Log might be difficult...
        Dim SecondaryAxisData As cGraphSecondaryAxisData
        Dim TestOffset As Double

        If Axis.SecondaryAxis.ReplacesPrimaryAxis = True Then
            If Axis.SecondaryAxis.Visible = True Then
                ' Tolerance of one millionth of the value range, so secondary values sitting on
                ' the ends survive floating-point roundoff; values further outside are skipped.
                TestOffset = 0.000001 * (MaxValue - MinValue)
                If IsXAxis = True Then
                    sf.Alignment = StringAlignment.Center
                    ' X axis: tics hang down from the top of the data rectangle, and each label is
                    ' centered on its tic and bottom-aligned to the rectangle using its measured
                    ' height.
                    y_Pixels = AxisDataRect.Y
                    y1_Pixels = y_Pixels + Axis.SecondaryAxis.TicLength
                    P = New Pen(Axis.SecondaryAxis.AxisScaleTextColor)

                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                        If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                        If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                        ' The position along the axis is (log10 v - log10 Min)/(log10 Max - log10
                        ' Min) of the width. Example: Min 1, Max 1000, v 10 gives one third.
                        ' MinValue and MaxValue must be positive for Log10 to be finite.
                        x_Pixels = CInt(AxisDataRect.X + ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * AxisDataRect.Width)
                        g.DrawLine(P, x_Pixels, y_Pixels, x_Pixels, y1_Pixels)
                        sz = g.MeasureString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont)
                        g.DrawString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, New SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor), x_Pixels, AxisDataRect.Y + AxisDataRect.Height - sz.Height, sf)
                    Next
                Else
                    ' Y axis: tics run left from the right edge of the data rectangle, and
                    ' right-aligned labels sit half a space gap left of the tic, vertically
                    ' centered on it.
                    sf.Alignment = StringAlignment.Far
                    x1_Pixels = AxisDataRect.X + AxisDataRect.Width
                    x_Pixels = x1_Pixels - Axis.SecondaryAxis.TicLength
                    P = New Pen(Axis.SecondaryAxis.AxisScaleTextColor)
                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                        If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                        If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                        ' Same log fraction as the X case, measured upward from the bottom because
                        ' pixel Y grows downward.
                        y_Pixels = CInt(AxisDataRect.Y + AxisDataRect.Height - ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * AxisDataRect.Height)
                        g.DrawLine(P, x_Pixels, y_Pixels, x1_Pixels, y_Pixels)
                        sz = g.MeasureString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont)
                        g.DrawString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, New SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor), CInt(x_Pixels - m_SpacePixels / 2), CInt(y_Pixels - sz.Height / 2), sf)
                    Next
                End If
            End If
            ' Grid lines for the replacing secondary axis use the same data values and tolerance,
            ' spanning the full plot rectangle.
            If Axis.GridVisible = True Then
                P = New Pen(m_GridLineColor)
                If IsXAxis = True Then
                    y_Pixels = PlotRect.Y
                    y1_Pixels = y_Pixels + PlotRect.Height
                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                        If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                        If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                        x_Pixels = CInt(PlotRect.X + ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * PlotRect.Width)
                        g.DrawLine(P, x_Pixels, y_Pixels, x_Pixels, y1_Pixels)
                    Next
                Else
                    x_Pixels = PlotRect.X
                    x1_Pixels = x_Pixels + PlotRect.Width
                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                        If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                        If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                        y_Pixels = CInt(PlotRect.Y + AxisDataRect.Height - ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * PlotRect.Height)
                        g.DrawLine(P, x_Pixels, y_Pixels, x1_Pixels, y_Pixels)
                    Next
                End If
            End If
        Else ' must be .ReplacesPrimaryAxis = False
            If Axis.Visible = True Then
                If IsXAxis = True Then

                    sf.Alignment = StringAlignment.Center
                    ' v starts one increment below StartValue because it is increased before each
                    ' label, so the first label is StartValue itself.
                    v = StartValue - Increment
                    '   Try to position and display the exponential text here:
                    y_Pixels = AxisDataRect.Y
                    y1_Pixels = y_Pixels + Axis.TicLength

                    P = New Pen(Axis.AxisScaleTextColor)
                    Dim XLabelBrush As New SolidBrush(Axis.AxisScaleTextColor)
                    ' Runs NumberIncrements + 1 times so both ends of the axis get a tic; tic i
                    ' sits i/NumberIncrements of the width from the left. ScaleAxisLog leaves
                    ' NumberIncrements at 1 or more, so the division is defined.
                    For i = 0 To NumberIncrements
                        x_Pixels = CInt(AxisDataRect.X + ((i / NumberIncrements) * AxisDataRect.Width))
                        g.DrawLine(P, x_Pixels, y_Pixels, x_Pixels, y1_Pixels)
                        v = v + Increment

                        ' Format with "00" pads the exponent to two digits: v = 2 gives "1E+02",
                        ' and for v = -3 the minus sign comes from Format, giving "1E-03".
                        If v < 0.0# Then
                            s = "1E" & Format(v, "00")
                        Else
                            s = "1E+" & Format(v, "00")
                        End If
                        ' Exponent labels are drawn from the top of AxisExponentRect, centered on
                        ' the tic.
                        g.DrawString(s, Axis.AxisScaleFont, XLabelBrush, x_Pixels, AxisExponentRect.Y, sf)
                    Next
                    XLabelBrush.Dispose()
                    P.Dispose()
                Else
                    sf.Alignment = StringAlignment.Far
                    v = StartValue - Increment
                    x1_Pixels = AxisDataRect.X + AxisDataRect.Width
                    x_Pixels = x1_Pixels - Axis.TicLength
                    P = New Pen(Axis.AxisScaleTextColor)
                    Dim YLabelBrush As New SolidBrush(Axis.AxisScaleTextColor)

                    ' Each label is centered vertically using the height of a sample "1E+99", the
                    ' same string ScaleAxisLog measures, rather than measuring each label.
                    sz = g.MeasureString("1E+99", Axis.AxisScaleFont)
                    For i = 0 To NumberIncrements
                        ' Tic i is measured up from the bottom edge, so StartValue is at the
                        ' bottom and the highest decade at the top.
                        y_Pixels = CInt(AxisDataRect.Y + AxisDataRect.Height - ((i / NumberIncrements) * AxisDataRect.Height))
                        g.DrawLine(P, x_Pixels, y_Pixels, x1_Pixels, y_Pixels)
                        v = v + Increment
                        If v < 0.0# Then
                            s = "1E" & Format(v, "00")
                        Else
                            s = "1E+" & Format(v, "00")
                        End If
                        g.DrawString(s, Axis.AxisScaleFont, YLabelBrush, CInt(x_Pixels - m_SpacePixels / 2), CInt(y_Pixels - sz.Height / 2), sf)

                    Next
                    YLabelBrush.Dispose()
                    P.Dispose()
                End If
            End If
            If Axis.GridVisible = True Then
                P = New Pen(m_GridLineColor)
                If IsXAxis = True Then
                    StopValue = StartValue + NumberIncrements * Increment
                    y_Pixels = PlotRect.Y
                    y1_Pixels = y_Pixels + PlotRect.Height
                    ' For each decade i, lines go at 10, 9, ..., 1 times 10^(StartValue+i-1): v
                    ' starts at the top of the decade and drops by one ninth of its span ten
                    ' times. Example: StartValue 0 and i 1 give DecadeValue 10 and DecadeInc 1, so
                    ' lines at 10 down to 1, each placed (log10 v - StartValue)/NumberIncrements
                    ' of the width along. One decade per increment is assumed, which is what
                    ' ScaleAxisLog sets.
                    For i = 1 To NumberIncrements
                        DecadeValue = (System.Math.Pow(10.0#, StartValue + i))
                        DecadeInc = ((System.Math.Pow(10.0#, StartValue + i)) - (System.Math.Pow(10.0#, StartValue + i - 1))) / 9.0#
                        v = DecadeValue
                        For j = 1 To 10
                            ex = System.Math.Log10(v)
                            x_Pixels = CInt(PlotRect.X + ((ex - StartValue) / NumberIncrements) * PlotRect.Width)
                            g.DrawLine(P, x_Pixels, y_Pixels, x_Pixels, y1_Pixels)
                            v = v - DecadeInc
                        Next
                    Next
                Else
                    StopValue = StartValue + NumberIncrements * Increment
                    x_Pixels = PlotRect.X
                    x1_Pixels = x_Pixels + PlotRect.Width
                    ' Same subdivision as the X case, measured up from the plot bottom;
                    ' neighbouring decades both draw the line they share.
                    For i = 1 To NumberIncrements
                        DecadeValue = (System.Math.Pow(10.0#, StartValue + i))
                        DecadeInc = ((System.Math.Pow(10.0#, StartValue + i)) - (System.Math.Pow(10.0#, StartValue + i - 1))) / 9.0#
                        v = DecadeValue
                        For j = 1 To 10
                            ex = System.Math.Log10(v)
                            y_Pixels = CInt(PlotRect.Y + PlotRect.Height - ((ex - StartValue) / NumberIncrements) * PlotRect.Height)
                            g.DrawLine(P, x_Pixels, y_Pixels, x1_Pixels, y_Pixels)
                            v = v - DecadeInc
                        Next
                    Next
                End If
                P.Dispose()
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Chooses the decade range for a log axis from MinValue and MaxValue, limited by how many
    ''' labels fit, and always returns True. Results go out through the ByRef parameters as
    ''' exponents: StartValue is the lowest decade exponent, NumberIncrements the number of decades,
    ''' and Increment is always 1.
    ''' </summary>
    Private Function ScaleAxisLog(ByVal MinValue As Double, _
                                  ByVal MaxValue As Double, _
                                  ByVal Axis As cGraphAxis, _
                                  ByVal g As Graphics, _
                                  ByVal PlotRect As Rectangle, _
                                  ByVal IsXAxis As Boolean, _
                                  ByRef StartValue As Double, _
                                  ByRef NumberIncrements As Integer, _
                                  ByRef Increment As Double) As Boolean
        Dim NumberTics As Integer
        Dim NumberOfPixels As Double
        Dim NumberOfDecades As Integer
        Dim TicSeparationPixels As Integer = 30
        Dim sz As SizeF
        Dim MinPow, MaxPow As Integer
        Dim QuickCount As Double

        ' A log above zero takes the ceiling and one at or below zero the floor; the adjustments
        ' below make MinPow a floor and MaxPow a ceiling, though an exact positive power of ten as
        ' minimum, or an exact negative one as maximum, gets a whole extra decade. Example: Min 5
        ' and Max 500 have logs 0.699 and 2.699, giving MinPow 1 and then 0, and MaxPow 3.
        QuickCount = System.Math.Log10(MinValue)
        If QuickCount <= 0.0 Then
            MinPow = CInt(Int(QuickCount))
        Else
            MinPow = -CInt(Int(-QuickCount))
        End If
        QuickCount = System.Math.Log10(MaxValue)
        If QuickCount <= 0.0 Then
            MaxPow = CInt(Int(QuickCount))
        Else
            MaxPow = -CInt(Int(-QuickCount))
        End If
        If MinPow > 0 Then MinPow = MinPow - 1
        If MaxPow < 0 Then MaxPow = MaxPow + 1
        NumberOfDecades = MaxPow - MinPow
        ' The widest expected label, "1E+99", sets the minimum spacing between decade tics.
        sz = g.MeasureString("1E+99", Axis.AxisScaleFont)
        If IsXAxis Then
            ' X spacing is the larger of 30 pixels and the label width. Example: a plot 320 wide
            ' with labels 40 wide gives 8 tics.
            NumberOfPixels = TicSeparationPixels
            If NumberOfPixels < sz.Width Then NumberOfPixels = sz.Width
            NumberTics = CInt(PlotRect.Width / NumberOfPixels)
        Else
            NumberOfPixels = TicSeparationPixels
            ' Y spacing is the larger of 30 pixels and one and a half label heights.
            If NumberOfPixels < 1.5 * sz.Height Then NumberOfPixels = 1.5 * sz.Height
            NumberTics = CInt(PlotRect.Height / NumberOfPixels)
        End If

        ' When more decades exist than tics fit, the count is cut; since StartValue is computed
        ' down from MaxPow, the lowest decades are the ones dropped.
        If NumberOfDecades > NumberTics Then
            NumberOfDecades = NumberTics
        End If
        ' Keeps at least one decade, so the drawing code's division by NumberIncrements is defined
        ' even when Min and Max round to the same power or no tic fits.
        If NumberOfDecades <= 0 Then
            NumberOfDecades = 1
        End If
        ' Example continued: MaxPow 3 with 3 decades gives StartValue 0, so the axis runs from
        ' 10^0 to 10^3.
        StartValue = MaxPow - NumberOfDecades
        NumberIncrements = NumberOfDecades
        Increment = 1.0#
        Return True

    End Function

#End Region ' Draw Axis Log

#Region " Draw Secondary Axis "

    ''' <summary>
    ''' Draws the secondary axis tics and labels in their own rectangle beside the primary axis,
    ''' over the primary range given by StartValue, NumberIncrements and Increment, which are only
    ''' read here. Returns False without drawing when the secondary axis is hidden or replaces the
    ''' primary one, otherwise True.
    ''' </summary>
    Private Function DrawSecondaryAxis(ByVal Axis As cGraphAxis, _
                                       ByVal g As Graphics, _
                                       ByVal IsXAxis As Boolean, _
                                       ByVal AxisSecondaryDataRect As Rectangle, _
                                       ByVal m_SpacePixels As Integer, _
                                       ByRef StartValue As Double, _
                                       ByRef NumberIncrements As Integer, _
                                       ByRef Increment As Double) As Boolean

        If Axis.SecondaryAxis.Visible = False Then Return False

        Dim sf As New StringFormat
        Dim MinValue As Double
        Dim MaxValue As Double

        Dim i As Integer
        Dim x_Pixels As Integer
        Dim x1_Pixels As Integer
        Dim y_Pixels As Integer
        Dim y1_Pixels As Integer

        If Axis.SecondaryAxis.ReplacesPrimaryAxis = True Then Return False
        ' The range is rebuilt from the triple; for a log axis these are exponents, so both ends
        ' are raised to powers of ten. Example: StartValue -1 with 3 increments of 1 gives 0.1 to
        ' 100.
        MinValue = StartValue
        MaxValue = StartValue + NumberIncrements * Increment
        ' Little roundoff concern here.  If NumberIncrements=2, Chances are that MinValue = -MaxValue, not exactly but 
        ' to the nth decimal place.
        If Axis.AxisType = cGraphAxis.eAxisType.Log Then
            MinValue = (System.Math.Pow(10.0#, MinValue))
            MaxValue = (System.Math.Pow(10.0#, MaxValue))
        End If
        Dim P As Pen
        Dim SecondaryAxisData As cGraphSecondaryAxisData


        Dim sz As SizeF
        Dim TestOffset As Double
        ' Same relative tolerance as in DrawAxisLog, taken after conversion to data values.
        TestOffset = 0.000001 * (MaxValue - MinValue)
        If IsXAxis Then
            sf.Alignment = StringAlignment.Center
            ' X: tics rise from the bottom edge of the secondary rectangle, and labels hang
            ' centered from its top.
            y_Pixels = AxisSecondaryDataRect.Y + AxisSecondaryDataRect.Height
            y1_Pixels = y_Pixels - Axis.SecondaryAxis.TicLength
            P = New Pen(Axis.SecondaryAxis.AxisScaleTextColor)

            For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                ' Linear axes place the value by its straight fraction of the range; log axes use
                ' the log10 fraction, as in DrawAxisLog.
                If Axis.AxisType = cGraphAxis.eAxisType.Linear Then
                    x_Pixels = CInt(AxisSecondaryDataRect.X + ((SecondaryAxisData.AxisValue - MinValue) / (MaxValue - MinValue)) * AxisSecondaryDataRect.Width)
                ElseIf Axis.AxisType = cGraphAxis.eAxisType.Log Then
                    x_Pixels = CInt(AxisSecondaryDataRect.X + ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * AxisSecondaryDataRect.Width)
                End If
                g.DrawLine(P, x_Pixels, y_Pixels, x_Pixels, y1_Pixels)
                g.DrawString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, New SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor), x_Pixels, AxisSecondaryDataRect.Y, sf)
            Next
        Else
            ' Y: tics run right from the left edge, and left-aligned labels sit half a space gap
            ' past the tic end, vertically centered on their measured height.
            sf.Alignment = StringAlignment.Near
            x_Pixels = AxisSecondaryDataRect.X
            x1_Pixels = x_Pixels + Axis.SecondaryAxis.TicLength
            P = New Pen(Axis.SecondaryAxis.AxisScaleTextColor)
            For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                SecondaryAxisData = Axis.SecondaryAxis.AxisData(i)
                If SecondaryAxisData.AxisValue < MinValue - TestOffset Then Continue For
                If SecondaryAxisData.AxisValue > MaxValue + TestOffset Then Continue For
                If Axis.AxisType = cGraphAxis.eAxisType.Linear Then
                    y_Pixels = CInt(AxisSecondaryDataRect.Y + AxisSecondaryDataRect.Height - ((SecondaryAxisData.AxisValue - MinValue) / (MaxValue - MinValue)) * AxisSecondaryDataRect.Height)
                ElseIf Axis.AxisType = cGraphAxis.eAxisType.Log Then
                    y_Pixels = CInt(AxisSecondaryDataRect.Y + AxisSecondaryDataRect.Height - ((System.Math.Log10(SecondaryAxisData.AxisValue) - System.Math.Log10(MinValue)) / (System.Math.Log10(MaxValue) - System.Math.Log10(MinValue))) * AxisSecondaryDataRect.Height)
                End If
                g.DrawLine(P, x_Pixels, y_Pixels, x1_Pixels, y_Pixels)
                sz = g.MeasureString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont)
                g.DrawString(SecondaryAxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, New SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor), CInt(x1_Pixels + m_SpacePixels / 2), CInt(y_Pixels - sz.Height / 2), sf)
            Next
        End If
        Return True

    End Function

    ''' <summary>
    ''' Draws the border outline if visible and always returns True. Only when Rect equals the saved
    ''' full rectangle is it shrunk inward, so a wide pen, which straddles the outline, is not cut
    ''' off at the outer edge.
    ''' </summary>
    Private Function DrawBorder(ByVal g As Graphics, ByVal Border As cGraphBorder, ByVal Rect As Rectangle) As Boolean
        Dim LineWidthOffset As Integer

        With Border

            If .Visible = True Then
                If Rect.Equals(m_SavedFullRectangle) = True Then
                    ' The inset is (LineWidth - 1)/2 rounded up: width 4 gives 1.5, rounded to 2,
                    ' so each side moves in 2 and width and height shrink by 4, while width 1
                    ' gives 0. Rect is a structure passed ByVal, so only the local copy changes.
                    LineWidthOffset = CInt(-Int(-(.LineWidth - 1) / 2))
                    Rect.X = Rect.X + LineWidthOffset
                    Rect.Y = Rect.Y + LineWidthOffset
                    Rect.Width = Rect.Width - 2 * LineWidthOffset
                    Rect.Height = Rect.Height - 2 * LineWidthOffset
                End If
                ' The pen is disposed when the Using block ends.
                Using BorderPen As New Pen(.LineColor, .LineWidth)
                    g.DrawRectangle(BorderPen, Rect)
                End Using
            End If
        End With
        Return True

    End Function

#End Region

#End Region ' Draw

End Class 'cGraph
