Option Strict On
Option Explicit On

Partial Public Class cGraph
    Inherits cModelBase

#Region "Fields"

    ': Store additional parameters for when the form resizes

#End Region

#Region "Private Functions"
#Region "Drawing"
    ''' <summary>
    ''' Scales a linear axis through ScaleAxisLinear, then draws its exponent, tick marks, labels
    ''' and grid lines. StartValue, NumberIncrements and Increment are handed back through the ByRef
    ''' arguments. The m_SpacePixels parameter shadows the field of the same name, so the passed
    ''' value is used throughout. Always returns True.
    ''' </summary>
    Private Function DrawAxisLinear(ByVal User As Boolean, ByVal MinValue As Double, ByVal MaxValue As Double, ByVal Axis As cGraphAxis, ByVal g As Drawing.Graphics, ByVal IsXAxis As Boolean, ByVal AxisExponentRect As Rectangle, ByVal AxisDataRect As Rectangle, ByVal PlotRect As Rectangle, ByVal m_SpacePixels As Integer, ByRef StartValue As Double, ByRef NumberIncrements As Integer, ByRef Increment As Double) As Boolean
        Dim Exponent As Integer
        Dim DecimalDigits As Integer
        Dim AxisText As String
        Dim AxisFormatString As String = ""
        Dim X1 As Double
        Dim Y1 As Double
        Dim sf As New Drawing.StringFormat
        Dim IncrementAxisText As Double
        Dim i As Integer
        Dim Pen As Drawing.Pen
        Dim Brush As Drawing.SolidBrush
        Dim Str As String
        Dim X As Integer
        Dim Y As Integer
        Dim X1D As Integer
        Dim Y1D As Integer
        Dim TextSize As Drawing.SizeF
        Dim ScaleTol As Double
        Dim j As Integer
        Dim AxisData As cGraphSecondaryAxisData

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' ScaleAxisLinear will compute a set of equally spaced 
        ' numbers that can be used to label an axis.
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ScaleAxisLinear(User, MinValue, MaxValue, Axis, g, PlotRect, IsXAxis, StartValue, NumberIncrements, Increment)
        ' Y1 and X1 hold the start and end values of the scaled axis, not pixel coordinates. Every
        ' secondary value is placed by its fraction of this span.
        Y1 = StartValue
        X1 = StartValue + NumberIncrements * Increment
        ' The tolerance is a millionth of the axis span, so secondary values that sit a rounding
        ' error outside the range are still drawn. Example: StartValue 0 and 10 increments of 0.5
        ' give an end of 5 and a tolerance of 0.000005.
        ScaleTol = 0.000001 * (X1 - Y1)

        ' When the secondary axis replaces the primary, only the secondary values are drawn. No
        ' primary ticks, labels or exponent appear, and grid lines fall on the secondary values,
        ' still placed on the span from ScaleAxisLinear. The grid here follows the primary axis's
        ' GridVisible, not whether the secondary axis is visible.
        If Axis.SecondaryAxis.ReplacesPrimaryAxis Then
            'If the secondary axis replaces the primary axis, then display secondary axis and grid.
            If Axis.SecondaryAxis.Visible Then
                '#########################################################################################################
                ' Draw Tick Marks and numerical values for axis spacing.
                '#########################################################################################################
                ' Draw Secondary X Axis data.
                If IsXAxis Then
                    sf.Alignment = Drawing.StringAlignment.Center
                    Y = AxisDataRect.Y
                    Y1D = Y + Axis.SecondaryAxis.TicLength
                    Pen = New Drawing.Pen(Axis.SecondaryAxis.AxisScaleTextColor)
                    Brush = New Drawing.SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor)
                    ' Iterate through the list of secondary axis data and draw a line on the scale and associated text value 
                    ' based on the tick length and fonts provided by the user.  
                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        AxisData = Axis.SecondaryAxis.AxisData(i)
                        If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                            ' The position is the value's fraction of the span times the rectangle
                            ' width. Example: a span of 0 to 5, a value of 2.5 and a width of 400
                            ' put the tick 200 px right of AxisDataRect.X.
                            X = CInt(AxisDataRect.X + ((AxisData.AxisValue - Y1) / (X1 - Y1)) * AxisDataRect.Width)
                            g.DrawLine(Pen, X, Y, X, Y1D)
                            TextSize = g.MeasureString(AxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont)
                            ' Secondary X labels are bottom-aligned in AxisDataRect, below ticks
                            ' that start at its top.
                            g.DrawString(AxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, Brush, CSng(X), CSng(AxisDataRect.Y + AxisDataRect.Height - TextSize.Height), sf)
                        End If
                    Next i
                    Pen.Dispose()
                    Brush.Dispose()
                Else
                    sf.Alignment = Drawing.StringAlignment.Far
                    X = AxisDataRect.X + AxisDataRect.Width
                    ' Ticks run leftward from the strip's right edge, which FillDrawingRectangles
                    ' lines up with PlotRect.X.
                    X1D = X - Axis.SecondaryAxis.TicLength
                    Pen = New Drawing.Pen(Axis.SecondaryAxis.AxisScaleTextColor)
                    Brush = New Drawing.SolidBrush(Axis.SecondaryAxis.AxisScaleTextColor)
                    ' Iterate through the list of secondary axis data and draw a line on the scale and associated text value 
                    ' based on the tick length and font styles provided by the user.  
                    For j = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        AxisData = Axis.SecondaryAxis.AxisData(j)
                        If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                            ' Screen Y grows downward, so the fraction is taken off the
                            ' rectangle's bottom to put larger values higher. Example: Y 50,
                            ' Height 200 and fraction 0.25 give 50 + 200 - 50 = 200.
                            Y = CInt(AxisDataRect.Y + AxisDataRect.Height - ((AxisData.AxisValue - Y1) / (X1 - Y1)) * AxisDataRect.Height)
                            g.DrawLine(Pen, X1D, Y, X, Y)
                            TextSize = g.MeasureString(AxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont)
                            g.DrawString(AxisData.TextValue, Axis.SecondaryAxis.AxisScaleFont, Brush, CSng(CInt(X1D - m_SpacePixels / 2)), CSng(CInt(Y - TextSize.Height / 2)), sf)
                        End If
                    Next j
                    Pen.Dispose()
                    Brush.Dispose()
                End If
            End If
            '#########################################################################################################
            ' Draw the GridLines 
            '#########################################################################################################
            If Axis.GridVisible Then
                Pen = New Drawing.Pen(m_GridLineColor)
                If IsXAxis Then
                    Y = PlotRect.Y
                    Y1D = Y + PlotRect.Height
                    ' Iterate through the list of secondary axis data and draw a vertical line between the top and bottom
                    ' of the plot.
                    For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        AxisData = Axis.SecondaryAxis.AxisData(i)
                        If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                            X = CInt(PlotRect.X + ((AxisData.AxisValue - Y1) / (X1 - Y1)) * PlotRect.Width)
                            g.DrawLine(Pen, X, Y, X, Y1D)
                        End If
                    Next i
                Else
                    ' Iterate through the list of secondary axis data and draw a horizontal line between the left and right 
                    ' of the plot.
                    X = PlotRect.X
                    X1D = X + PlotRect.Width
                    For j = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                        AxisData = Axis.SecondaryAxis.AxisData(j)
                        If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                            Y = CInt(PlotRect.Y + PlotRect.Height - ((AxisData.AxisValue - Y1) / (X1 - Y1)) * PlotRect.Height)
                            g.DrawLine(Pen, X, Y, X1D, Y)
                        End If
                    Next j
                End If
                Pen.Dispose()
            End If
        Else
            ' Draw exponent from linear scale.
            If Axis.Visible Then
                ' The exponent is computed only while the axis is visible, which is also the only
                ' case in which the tick labels below divide by it.
                GetAxisExponent(StartValue, StartValue + NumberIncrements * Increment, 3, Exponent, DecimalDigits, AxisFormatString)
                If Not (Exponent = 0) Then
                    If (Exponent > 0) Then
                        AxisText = "E+" & CStr(Exponent)
                    Else
                        ' CStr of a negative exponent already carries its minus sign, so -3 gives
                        ' E-3. Only positive exponents need the explicit plus.
                        AxisText = "E" & CStr(Exponent)
                    End If
                    sf.Alignment = Drawing.StringAlignment.Near
                    Brush = New Drawing.SolidBrush(Axis.AxisScaleTextColor)
                    g.DrawString(AxisText, Axis.AxisScaleFont, Brush, AxisExponentRect, sf)
                    Brush.Dispose()
                End If
            End If
            '#########################################################################################################
            ' Draw Tick Marks and numerical values for axis spacing.
            '#########################################################################################################
            If Axis.Visible Then
                If IsXAxis Then
                    sf.Alignment = Drawing.StringAlignment.Center
                    ' Starts one increment below StartValue because the loop adds Increment before
                    ' formatting, so the first label reads StartValue. Example: StartValue 0,
                    ' Increment 0.5 and NumberIncrements 4 draw five ticks labelled 0, 0.5, 1, 1.5
                    ' and 2.
                    IncrementAxisText = StartValue - Increment
                    Y = AxisDataRect.Y
                    Y1D = Y + Axis.TicLength
                    Pen = New Drawing.Pen(Axis.AxisScaleTextColor)
                    Brush = New Drawing.SolidBrush(Axis.AxisScaleTextColor)
                    ' Runs NumberIncrements + 1 times so that both ends of the axis get a tick.
                    For i = 0 To NumberIncrements
                        X = CInt(AxisDataRect.X + CDbl(i) / CDbl(NumberIncrements) * AxisDataRect.Width)
                        g.DrawLine(Pen, X, Y, X, Y1D)
                        IncrementAxisText = IncrementAxisText + Increment
                        ' Labels are divided by 10^Exponent, and the power appears once in the
                        ' separate exponent text. With Exponent 3, a value of 2500 becomes 2.5
                        ' before AxisFormatString is applied, with E+3 drawn beside the axis. With
                        ' Exponent 0 the values are unchanged.
                        Str = Format(IncrementAxisText / Math.Pow(10, Exponent), AxisFormatString)
                        ' X labels share the exponent's row. FillDrawingRectangles puts
                        ' AxisExponentRect at the bottom of the X data strip, so each label sits
                        ' under its tick, centred on X.
                        g.DrawString(Str, Axis.AxisScaleFont, Brush, CSng(X), CSng(AxisExponentRect.Y), sf)
                    Next i
                    Pen.Dispose()
                    Brush.Dispose()
                Else
                    sf.Alignment = Drawing.StringAlignment.Far
                    IncrementAxisText = StartValue - Increment
                    X = AxisDataRect.X + AxisDataRect.Width
                    X1D = X - Axis.TicLength
                    Pen = New Drawing.Pen(Axis.AxisScaleTextColor)
                    Brush = New Drawing.SolidBrush(Axis.AxisScaleTextColor)
                    ' Measured once only for its height, which centres each label vertically on
                    ' its tick.
                    TextSize = g.MeasureString("0.00", Axis.AxisScaleFont)
                    For i = 0 To NumberIncrements
                        ' Uses PlotRect.Y with AxisDataRect.Height. This matches the grid only
                        ' while YAxisDataRect shares PlotRect's top and height, as
                        ' FillDrawingRectangles sets it.
                        Y = CInt(PlotRect.Y + AxisDataRect.Height - CDbl(i) / CDbl(NumberIncrements) * AxisDataRect.Height)
                        g.DrawLine(Pen, X1D, Y, X, Y)
                        IncrementAxisText = IncrementAxisText + Increment
                        Str = Format(IncrementAxisText / Math.Pow(10, Exponent), AxisFormatString)
                        ' Far alignment ends the text at this point, half a spacing left of where
                        ' the tick starts.
                        g.DrawString(Str, Axis.AxisScaleFont, Brush, CSng(CInt(X1D - m_SpacePixels / 2)), CSng(CInt(Y - TextSize.Height / 2)), sf)
                    Next i
                    Pen.Dispose()
                    Brush.Dispose()
                End If
            End If
            '#########################################################################################################
            ' Draw the GridLines 
            '#########################################################################################################

            If Axis.GridVisible Then
                Pen = New Drawing.Pen(m_GridLineColor)
                If IsXAxis Then
                    Y = PlotRect.Y
                    Y1D = Y + PlotRect.Height
                    For i = 0 To NumberIncrements
                        X = CInt(PlotRect.X + CDbl(i) / CDbl(NumberIncrements) * PlotRect.Width)
                        g.DrawLine(Pen, X, Y, X, Y1D)
                    Next i
                Else
                    X = PlotRect.X
                    X1D = X + PlotRect.Width
                    For i = 0 To NumberIncrements
                        Y = CInt(PlotRect.Y + PlotRect.Height - CDbl(i) / CDbl(NumberIncrements) * PlotRect.Height)
                        g.DrawLine(Pen, X, Y, X1D, Y)
                    Next i
                End If

                ' If secondary GridLines are desired along with primary GridLines, then draw them.
                If m_ShowSecondaryGridLinesWithPrimary Then
                    If Axis.SecondaryAxis.Visible Then
                        ' This pen has already drawn the primary grid, so changing its dash style
                        ' here affects only the secondary lines drawn after it.
                        Pen.DashStyle = Drawing.Drawing2D.DashStyle.DashDotDot
                        ' Draw X Secondary Axis Gridlines
                        If IsXAxis Then
                            Y = PlotRect.Y
                            Y1D = Y + PlotRect.Height
                            ' Iterate through the list of secondary axis data and draw a vertical line between the top and bottom
                            ' of the plot.
                            For i = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                                AxisData = Axis.SecondaryAxis.AxisData(i)
                                If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                                    X = CInt(PlotRect.X + ((AxisData.AxisValue - Y1) / (X1 - Y1)) * PlotRect.Width)
                                    g.DrawLine(Pen, X, Y, X, Y1D)
                                End If
                            Next i
                        Else
                            ' Iterate through the list of secondary axis data and draw a horizontal line between the left and right 
                            ' of the plot.
                            X = PlotRect.X
                            X1D = X + PlotRect.Width
                            For j = 0 To Axis.SecondaryAxis.AxisData.Count - 1
                                AxisData = Axis.SecondaryAxis.AxisData(j)
                                If (AxisData.AxisValue >= Y1 - ScaleTol) And (AxisData.AxisValue <= X1 + ScaleTol) Then
                                    Y = CInt(PlotRect.Y + PlotRect.Height - ((AxisData.AxisValue - Y1) / (X1 - Y1)) * PlotRect.Height)
                                    g.DrawLine(Pen, X, Y, X1D, Y)
                                End If
                            Next j
                        End If
                    End If
                End If
                Pen.Dispose()
            End If
        End If

        sf.Dispose()
        Return True
    End Function
#End Region

#Region "Sizing and Location of boxes"
    ''' <summary>
    ''' Lays out every chart region inside FullRect and returns them through the ByRef arguments. A
    ''' rectangle whose position or size is still zero counts as not placed, so the later Y &gt; 0,
    ''' X &lt;&gt; 0 and Width/Height &lt;&gt; 0 tests only hold if rectangles arrive zeroed. Order
    ''' matters: labels are placed before data strips, strips before PlotRect, and PlotRect before
    ''' the exponent, legend and title adjustments, because each step reads the ones before it.
    ''' Always returns True.
    ''' </summary>
    Private Function FillDrawingRectangles(ByVal g As Drawing.Graphics, ByRef FullRect As Rectangle, ByRef PlotRect As Rectangle, ByRef TitleRect As Rectangle, ByRef LegendRect As Rectangle, ByRef XAxisLabelRect As Rectangle, ByRef XAxisDataRect As Rectangle, ByRef YAxisLabelRect As Rectangle, ByRef YAxisDataRect As Rectangle, ByRef XAxisSecondaryLabelRect As Rectangle, ByRef XAxisSecondaryDataRect As Rectangle, ByRef YAxisSecondaryLabelRect As Rectangle, ByRef YAxisSecondaryDataRect As Rectangle, ByRef XAxisExponentRect As Rectangle, ByRef YAxisExponentRect As Rectangle) As Boolean
        Dim TextSize As Drawing.SizeF
        Dim Space As Integer = 30
        Dim Width As Integer
        Dim Height As Integer
        Dim AxisWidth As Integer
        Dim InRangeMax As Integer
        Dim InRangeMin As Integer
        Dim index As Integer
        Dim AxisData As cGraphSecondaryAxisData

        ' Set title rectangle and store it as it will never change.
        If Title.Visible Then
            ' Measured against the full inner width. This height is kept even after the title is
            ' narrowed to the plot's width below.
            TextSize = Title.Measure(g, FullRect.Width - 2 * m_BorderPixelsWithText)
            TitleRect.Width = FullRect.Width - 2 * m_BorderPixelsWithText
            TitleRect.Height = CInt(TextSize.Height)
            TitleRect.X = FullRect.X + m_BorderPixelsWithText
            TitleRect.Y = FullRect.Y + m_BorderPixelsWithText
        End If

        '#########################################################################################################
        ' Fill in the rectangles based on the labels and the axis data that was found for each axis.
        ' This includes placing the FullRect into the container located at (FullRect.X,FullRect.Y)
        ' In a few cases, the sizes of these rectangles may change.  But for the most part, they are static
        '#########################################################################################################

        ' Check for the Legend. 
        If Legend.Visible Then
            ' Determine the width and height of the "Legend" Header
            TextSize = g.MeasureString("Legend", Legend.HeaderFont)
            ' The header alone sets the minimum width. An empty PlotFunction list leaves the
            ' legend at this width.
            Width = CInt(TextSize.Width + 2 * m_BorderPixelsWithText)

            ' Loop through the plot function collection to find the size needed for the legend width
            For index = 0 To PlotFunction.Count - 1
                With PlotFunction(index)
                    TextSize = g.MeasureString(.LegendText, Legend.TextFont)
                    ' Each entry needs the fixed Space of 30 px, two borders and two spacings on
                    ' top of its text. Example: a border of 5, a spacing of 4 and text 80 px wide
                    ' give 30 + 10 + 8 + 80 = 128.
                    InRangeMin = CInt(Space + 2 * m_BorderPixelsWithText + 2 * m_SpacePixels + TextSize.Width)
                    If (InRangeMin > Width) Then
                        Width = InRangeMin
                    End If
                End With
            Next index
            ' Stored even when a fixed width is used, so the width the text would need remains
            ' known.
            m_RequiredLegendWidthToFitTextInPixels = Width

            If Legend.IsFixedWidth Then
                If Legend.FixedWidthInPixels >= 0 Then
                    LegendRect.Width = Legend.FixedWidthInPixels
                Else
                    ' A negative fixed width is treated as zero.
                    LegendRect.Width = 0
                End If
            Else
                LegendRect.Width = Width
            End If

            ' Set Legend Box to upper right hand corner of plot window.
            LegendRect.X = FullRect.X + FullRect.Width - m_BorderPixelsWithoutText - LegendRect.Width
        End If

        ' Determine the height needed for the primary X Axis to "Label"
        With m_XAxis
            If .Label.Visible Then
                ' A visible secondary axis that replaces the primary takes this slot, and its own
                ' label block below sets XAxisLabelRect instead.
                If (Trim(.Label.Text) <> "" And Not (.SecondaryAxis.Visible And .SecondaryAxis.ReplacesPrimaryAxis)) Then
                    'Determine the height of the text
                    TextSize = g.MeasureString(.Label.Text, .Label.Font)
                    XAxisLabelRect.Height = CInt(TextSize.Height)
                    ' Top of Label is located flush with the top of the FullRect
                    XAxisLabelRect.Y = FullRect.Y + FullRect.Height - m_BorderPixelsWithText - XAxisLabelRect.Height
                End If
            End If
        End With

        ' Determine the height needed for secondary X Axis to "Label".  If X Axis label exists, then it should be double sided.
        With m_XAxis.SecondaryAxis
            If .Label.Visible Then
                If (Trim(.Label.Text) <> "") Then
                    ' Determine the height of the text
                    TextSize = g.MeasureString(.Label.Text, .Label.Font)
                    ' If Secondary and Primary axes have the same scale and location, place secondary to the primary.
                    If .ReplacesPrimaryAxis Then
                        ' Runs after the primary block and overwrites whatever it set whenever
                        ' ReplacesPrimaryAxis is on.
                        XAxisLabelRect.Height = CInt(TextSize.Height)

                        ' Top of Label is located flush with the top of the FullRect
                        XAxisLabelRect.Y = FullRect.Y + FullRect.Height - m_BorderPixelsWithText - XAxisLabelRect.Height
                    Else
                        XAxisSecondaryLabelRect.Height = CInt(TextSize.Height)

                        ' Top of Label is located flush with the title rectangle or border depending upon the placement of the Title.
                        If Title.Visible Then
                            ' The secondary X axis sits at the top, under the title when there is
                            ' one.
                            XAxisSecondaryLabelRect.Y = TitleRect.Y + TitleRect.Height + m_SpacePixels
                        Else
                            XAxisSecondaryLabelRect.Y = FullRect.Y + m_BorderPixelsWithText
                        End If
                    End If
                End If
            End If
        End With

        ' Determine the height needed for the primary X Axis scaling to "Data"
        With m_XAxis
            If .Visible Then
                If .SecondaryAxis.Visible And .SecondaryAxis.ReplacesPrimaryAxis Then
                    ' Do not include a height of the primary axis as the secondary axis replaces it.
                Else
                    ' Determine the height of the text securing a space between graph and axis
                    TextSize = g.MeasureString("00.0", .AxisScaleFont)
                    ' The height is one line of sample text plus a spacing, and the tic length is
                    ' added after. Example: text 13 px high, a spacing of 4 and a tic of 5 give a
                    ' strip 22 px tall.
                    Height = CInt(TextSize.Height + m_SpacePixels)

                    ' Add extra height on the top for the Exponent
                    ' Until we draw the exponent, we won't know its true height.  So have this function determine it and pass it to DrawBorders.
                    XAxisDataRect.Height = (Height + .TicLength)

                    'If Label was positioned in a location, then place the Data to the top and adjust the Height needed.  Otherwise, let Label take the bottom.
                    If (XAxisLabelRect.Y > 0) Then
                        ' Stacks the data strip above the label with one spacing between them.
                        XAxisDataRect.Y = XAxisLabelRect.Y - XAxisDataRect.Height - m_SpacePixels
                    Else
                        XAxisDataRect.Y = FullRect.Y + FullRect.Height - m_BorderPixelsWithText - XAxisDataRect.Height
                    End If
                End If
            End If
        End With

        ' Determine the height needed for secondary X Axis scaling to "Data"
        With m_XAxis.SecondaryAxis
            If .Visible Then
                ' Determine the height of the secondary text 
                TextSize = g.MeasureString("00.0", .AxisScaleFont)
                Height = CInt(TextSize.Height + m_SpacePixels)

                'Secondary axes have their own default tic length.
                If (.ReplacesPrimaryAxis) Then
                    ' Overwrites the primary strip sized above, so the secondary scale font and
                    ' tic length decide the height.
                    XAxisDataRect.Height = (Height + .TicLength)

                    'If labels were positioned in a location, place the DataRect above.  Otherwise, place the DataRect to the bottom border.
                    If (XAxisLabelRect.Y > 0) Then
                        XAxisDataRect.Y = XAxisLabelRect.Y - XAxisDataRect.Height - m_SpacePixels
                    Else
                        XAxisDataRect.Y = FullRect.Y + FullRect.Height - m_BorderPixelsWithText - XAxisDataRect.Height
                    End If
                Else
                    XAxisSecondaryDataRect.Height = (Height + .TicLength)

                    'If Label was positioned in a location, place the DataRect below the LabelRect.  Otherwise, Place the DataRect adjacent to the title or the separation border.
                    If (XAxisSecondaryLabelRect.Y > 0) Then
                        XAxisSecondaryDataRect.Y = XAxisSecondaryLabelRect.Y + XAxisSecondaryLabelRect.Height + m_SpacePixels
                    Else
                        If Title.Visible Then
                            XAxisSecondaryDataRect.Y = TitleRect.Top + TitleRect.Height + m_SpacePixels
                        Else
                            XAxisSecondaryDataRect.Y = FullRect.Y + m_BorderPixelsWithText
                        End If
                    End If
                End If
            End If
        End With

        ' Determine the width needed for the primary Y Axis to "Label"
        With m_YAxis
            If .Label.Visible Then
                If (Trim(.Label.Text) <> "" And Not (.SecondaryAxis.Visible And .SecondaryAxis.ReplacesPrimaryAxis)) Then
                    ' Determine the width of the text (its height as a rotated value)
                    TextSize = g.MeasureString(.Label.Text, .Label.Font)
                    ' The Y label is drawn rotated, so its text height becomes the strip's width.
                    YAxisLabelRect.Width = CInt(TextSize.Height)

                    'Left of Label is located farthest left of the FullRect
                    YAxisLabelRect.X = m_BorderPixelsWithText + FullRect.X
                End If
            End If
        End With

        ' Determine the width of the secondary Y Axis "Label".
        With m_YAxis.SecondaryAxis
            If .Label.Visible = True Then
                If (Trim(.Label.Text) <> "") Then
                    ' Determine the width of the text (the text's height as it is rotated).
                    TextSize = g.MeasureString(.Label.Text, .Label.Font)

                    If (.ReplacesPrimaryAxis) Then
                        YAxisLabelRect.Width = CInt(TextSize.Height)

                        'Left of label is located farthest left of the FullRect
                        YAxisLabelRect.X = m_BorderPixelsWithText + FullRect.X
                    Else
                        YAxisSecondaryLabelRect.Width = CInt(TextSize.Height)

                        ' If legend is visible and not overlapping the plot area, then the label will be placed left of the legend.
                        ' Otherwise, it will be on the right hand of the plot window.
                        If (Legend.Visible And Not Legend.IsOverlappingGraph) Then
                            YAxisSecondaryLabelRect.X = LegendRect.X - m_SpacePixels - YAxisSecondaryLabelRect.Width
                        Else
                            YAxisSecondaryLabelRect.X = FullRect.X + FullRect.Width - m_BorderPixelsWithText - YAxisSecondaryLabelRect.Width
                        End If
                    End If
                End If
            End If
        End With

        ' Determine the width needed for the primary Y Axis Scaling to "Data"
        With m_YAxis
            If (.Visible) Then
                If (.SecondaryAxis.Visible And .SecondaryAxis.ReplacesPrimaryAxis) Then
                    ' Primary Axis will be covered by the Secondary Axis.
                    ' Do not include the Y Axis Data Rectangle width for the secondary axis either.
                Else
                    ' Determine the width of the text securing a space between graph and axis
                    If (.AxisType = cGraphAxis.eAxisType.Linear) Then
                        TextSize = g.MeasureString("00.0", .AxisScaleFont)
                    Else
                        ' Axes that are not linear are sized for exponent-style labels, so the
                        ' widest expected text is sampled instead.
                        TextSize = g.MeasureString("1E+99", .AxisScaleFont)
                    End If
                    ' Here / is floating-point division, and CInt rounds the sum to the nearest
                    ' integer, with halves going to even.
                    AxisWidth = CInt(TextSize.Width + m_SpacePixels / 2)

                    ' Set width of data area to axis width plus tic length.
                    YAxisDataRect.Width = (AxisWidth + .TicLength)

                    'If Label was positioned in a location, place the DataRect to the right of the YAxisLabelRect.  Otherwise, Place the DataRect adjacent to the FullRect.
                    If (YAxisLabelRect.X > 0) Then
                        YAxisDataRect.X = YAxisLabelRect.X + YAxisLabelRect.Width + m_SpacePixels
                    Else
                        YAxisDataRect.X = m_BorderPixelsWithText + FullRect.X
                    End If
                End If
            End If
        End With

        ' Determine the width needed for the secondary Y Axis Scaling to "Data"
        With m_YAxis.SecondaryAxis
            If (.Visible) Then
                ' The width comes from the widest actual label rather than sample text. With no
                ' AxisData entries, only the spacing remains.
                AxisWidth = 0
                ' Traverse all the data points and find the largest text width out of those data points.
                For index = 0 To .AxisData.Count - 1
                    AxisData = .AxisData(index)
                    TextSize = g.MeasureString(AxisData.TextValue, .AxisScaleFont)
                    If CInt(TextSize.Width) > AxisWidth Then
                        AxisWidth = CInt(TextSize.Width)
                    End If
                Next index
                AxisWidth = AxisWidth + m_SpacePixels

                'Secondary axes have their own tic length and the axis width calculated from the the data values. 
                ' If the secondary axis replaces the primary axis, then size as such. Otherwise, size as the secondary with an extra
                ' tic space.
                If (.ReplacesPrimaryAxis) Then
                    YAxisDataRect.Width = (AxisWidth + .TicLength)

                    'If label has been positioned in a location, place the DataRect after the LabelRect.  Otherwise, Place the DataRect adjacent to the FullRect.
                    If (YAxisLabelRect.X > 0) Then
                        YAxisDataRect.X = YAxisLabelRect.X + YAxisLabelRect.Width + m_SpacePixels
                    Else
                        YAxisDataRect.X = m_BorderPixelsWithText + FullRect.X
                    End If
                Else
                    YAxisSecondaryDataRect.Width = AxisWidth + .TicLength

                    'If Label was positioned in a location, place the DataRect to the left of the LabelRect.  Otherwise, Place the DataRect adjacent 
                    ' to left of the legend or the right hand border of the plot window.
                    If (YAxisSecondaryLabelRect.X > 0) Then
                        ' Unlike the primary side, no spacing is left between this data strip and
                        ' its label.
                        YAxisSecondaryDataRect.X = YAxisSecondaryLabelRect.X - YAxisSecondaryDataRect.Width
                    Else
                        If (Legend.Visible And Not Legend.IsOverlappingGraph) Then
                            YAxisSecondaryDataRect.X = LegendRect.X - m_SpacePixels - YAxisSecondaryDataRect.Width
                        Else
                            YAxisSecondaryDataRect.X = FullRect.X + FullRect.Width - m_BorderPixelsWithText - YAxisSecondaryDataRect.Width
                        End If
                    End If
                End If
            End If
        End With
        '#########################################################################################################
        ' Expand the Plot Rect as much as possible to use all the remaining space
        '#########################################################################################################

        ' Expand Plot Rectangle to the left.
        If Not (m_YAxis.Visible = False) And Not m_YAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' Line it up with the primary axis data if it is visible and isn't replaced by the secondary axis.
            PlotRect.X = YAxisDataRect.X + YAxisDataRect.Width
        ElseIf m_YAxis.SecondaryAxis.Visible And m_YAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' If the secondary axis replaces the primary axis, specifically if it has the same scaling and values.
            PlotRect.X = YAxisDataRect.X + YAxisDataRect.Width
        ElseIf Not (m_YAxis.Label.Visible = False) And Not m_YAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' Line it up with the primary axis label on the left
            PlotRect.X = YAxisLabelRect.X + YAxisLabelRect.Width + m_SpacePixels
        ElseIf m_YAxis.SecondaryAxis.Label.Visible And m_YAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' If the secondary axis replaces the primary axis, specifically if it has the same label.
            PlotRect.X = YAxisLabelRect.X + YAxisLabelRect.Width + m_SpacePixels
        Else
            ' Line it up with the border.
            PlotRect.X = m_BorderPixelsWithText
        End If

        ' Expand Plot Rectangle to the top.
        If (Not (m_XAxis.SecondaryAxis.Visible = False) And Not (m_XAxis.SecondaryAxis.ReplacesPrimaryAxis = True)) Then
            ' Line it up with the secondary data if it is visible and doesn't replace the primary axis.
            PlotRect.Y = XAxisSecondaryDataRect.Y + XAxisSecondaryDataRect.Height
        ElseIf (Not (m_XAxis.SecondaryAxis.Label.Visible = False) And Not (m_XAxis.SecondaryAxis.ReplacesPrimaryAxis = True)) Then
            ' Line it up with the secondary label
            PlotRect.Y = XAxisSecondaryLabelRect.Y + XAxisSecondaryLabelRect.Height + m_SpacePixels
        ElseIf Title.Visible Then
            ' Line it up with the title
            PlotRect.Y = TitleRect.Y + TitleRect.Height + m_SpacePixels
        Else
            ' Line it up with the border.
            PlotRect.Y = m_BorderPixelsWithText
        End If

        ' Expand Plot Rectangle to the right.
        If Not (m_YAxis.SecondaryAxis.Visible = False) And Not (m_YAxis.SecondaryAxis.ReplacesPrimaryAxis = True) Then
            ' Line it with the secondary axis if it is visible and doesn't replace the primary axis.
            PlotRect.Width = YAxisSecondaryDataRect.X - PlotRect.X
        ElseIf Not (m_YAxis.SecondaryAxis.Label.Visible = False) And Not (m_YAxis.SecondaryAxis.ReplacesPrimaryAxis = True) Then
            ' Line it up with the secondary label
            PlotRect.Width = YAxisSecondaryLabelRect.X - m_SpacePixels - PlotRect.X
        ElseIf (Legend.Visible = True And Legend.IsOverlappingGraph = False) Then
            ' Line it up with the Legend
            PlotRect.Width = LegendRect.X - m_BorderPixelsWithoutText - PlotRect.X
        Else
            ' Line it up with the border.
            PlotRect.Width = FullRect.Width - m_BorderPixelsWithText - PlotRect.X
        End If

        ' Expand Plot Rectangle to the bottom.
        If (Not (m_XAxis.Visible = False)) And Not (m_XAxis.SecondaryAxis.ReplacesPrimaryAxis) Then
            ' Line it up with the primary axis data if it is visible and isn't replaced by the secondary axis.
            PlotRect.Height = XAxisDataRect.Y - PlotRect.Y
        ElseIf Not (m_XAxis.SecondaryAxis.Visible = False) And m_XAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' If the secondary axis replaces the primary axis, specifically if it has the same scaling and values.
            PlotRect.Height = XAxisDataRect.Y - PlotRect.Y
        ElseIf Not (m_XAxis.Label.Visible = False) And Not m_XAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' If primary axis has a label that is visible and isn't replaced by the secondary axis,
            ' then expand to the top of the primary axis label.
            PlotRect.Height = XAxisLabelRect.Y - PlotRect.Y - m_SpacePixels
        ElseIf Not (m_XAxis.SecondaryAxis.Label.Visible = False) And m_XAxis.SecondaryAxis.ReplacesPrimaryAxis Then
            ' If the secondary axis replaces the primary axis, specifically if it has the same label.
            PlotRect.Height = XAxisLabelRect.Y - PlotRect.Y - m_SpacePixels
        Else
            ' Line it up with the border.
            PlotRect.Height = FullRect.Height - m_BorderPixelsWithText - PlotRect.Y
        End If

        ' If they are visible, expand the appropriate axis labels and data boxes
        If (XAxisLabelRect.Y <> 0) Then
            XAxisLabelRect.X = PlotRect.X
            XAxisLabelRect.Width = PlotRect.Width
        End If

        ' XAxisDataRect must span exactly PlotRect's X and Width. DrawAxisLinear places X ticks
        ' across this rectangle but X grid lines across PlotRect, so any difference moves ticks
        ' away from their grid lines.
        If (XAxisDataRect.Y <> 0) Then
            XAxisDataRect.X = PlotRect.X
            XAxisDataRect.Width = PlotRect.Width
        End If

        If (XAxisSecondaryLabelRect.Y <> 0) Then
            XAxisSecondaryLabelRect.X = PlotRect.X
            XAxisSecondaryLabelRect.Width = PlotRect.Width
        End If

        If (XAxisSecondaryDataRect.Y <> 0) Then
            XAxisSecondaryDataRect.X = PlotRect.X
            XAxisSecondaryDataRect.Width = PlotRect.Width
        End If

        If (YAxisLabelRect.X <> 0) Then
            YAxisLabelRect.Y = PlotRect.Y
            YAxisLabelRect.Height = PlotRect.Height
        End If

        ' YAxisDataRect takes PlotRect's top and height so that Y ticks, which DrawAxisLinear
        ' places using this rectangle's height, land on the Y grid lines drawn across PlotRect.
        If (YAxisDataRect.X <> 0) Then
            YAxisDataRect.Y = PlotRect.Y
            YAxisDataRect.Height = PlotRect.Height
        End If

        If (YAxisSecondaryLabelRect.X <> 0) Then
            YAxisSecondaryLabelRect.Y = PlotRect.Y
            YAxisSecondaryLabelRect.Height = PlotRect.Height
        End If

        If (YAxisSecondaryDataRect.X <> 0) Then
            YAxisSecondaryDataRect.Y = PlotRect.Y
            YAxisSecondaryDataRect.Height = PlotRect.Height
        End If

        ' If necessary, backtrack on the expanded plot rectangle.
        ' Exponent which begins at XAxisDataRect location needs to have BorderPixels space between it.
        ' Check to see if Horizontal axis data box runs out of space.
        If (m_XAxis.Visible) Then
            ' Test Rectangle which will give some estimations of the exponent and data point rectangles.
            TextSize = g.MeasureString("E+99", m_XAxis.AxisScaleFont) 'the largest envisioned exponent
            XAxisExponentRect.Width = CInt(TextSize.Width)
            XAxisExponentRect.Height = CInt(TextSize.Height)
            TextSize = g.MeasureString("0.00", m_XAxis.AxisScaleFont)
            ' Starts half a "0.00" width past the plot's right edge, clear of the last X label,
            ' which is centred on that edge.
            XAxisExponentRect.X = PlotRect.X + PlotRect.Width + CInt(0.5 * TextSize.Width)
            XAxisExponentRect.Y = XAxisDataRect.Y + XAxisDataRect.Height - XAxisExponentRect.Height

            ' Verify that the X coordinate+width of the rectangle maintains the border width inside of the graph.
            If (XAxisExponentRect.X + XAxisExponentRect.Width > FullRect.Width - m_BorderPixelsWithText) Then
                ' Calculate the difference between the X+width and FullRect.width-BorderPixels.  Subtract difference from width of PlotRect, ExponentRect's X coordinate
                ' and if they exist, subtract the same from the width of the XAxisLabel and XAxisData coordinates.
                InRangeMax = XAxisExponentRect.X + XAxisExponentRect.Width - (FullRect.Width - m_BorderPixelsWithText)
                ' The overflow is how far the exponent passes the right border. Example: a
                ' FullRect width of 600, a border of 5, an exponent X of 560 and a width of 50
                ' give 610 - 595 = 15, so the plot and each placed horizontal strip lose 15 px.
                PlotRect.Width = PlotRect.Width - InRangeMax
                XAxisExponentRect.X = XAxisExponentRect.X - InRangeMax

                ' All vertical rectangles to the left of the plot will be unchanged. So, don't adjust them.
                ' All horizontal rectangles will need to be coordinated with the plot rectangle for X and Width.
                If (XAxisLabelRect.Width <> 0) Then
                    XAxisLabelRect.Width = XAxisLabelRect.Width - InRangeMax
                End If

                If (XAxisDataRect.Width <> 0) Then
                    XAxisDataRect.Width = XAxisDataRect.Width - InRangeMax
                End If

                If (XAxisSecondaryLabelRect.Width <> 0) Then
                    XAxisSecondaryLabelRect.Width = XAxisSecondaryLabelRect.Width - InRangeMax
                End If

                If (XAxisSecondaryDataRect.Width <> 0) Then
                    XAxisSecondaryDataRect.Width = XAxisSecondaryDataRect.Width - InRangeMax
                End If

            End If
        End If

        ' Check to see if the vertical axis data box runs out of space.
        If (m_YAxis.Visible) Then
            ' Test Rectangle which will give some estimations of the exponent and data point rectangles.
            TextSize = g.MeasureString("E+99", m_YAxis.AxisScaleFont) 'the largest envisioned exponent
            YAxisExponentRect.Width = CInt(TextSize.Width)
            YAxisExponentRect.Height = CInt(TextSize.Height)
            YAxisExponentRect.X = YAxisDataRect.X
            ' The Y exponent sits two spacings above the top of the Y data strip.
            YAxisExponentRect.Y = YAxisDataRect.Y - 2 * m_SpacePixels - YAxisExponentRect.Height

            ' Verify that the Y coordinate of the rectangle maintains the border width inside of the graph.
            If (YAxisExponentRect.Y < m_BorderPixelsWithText) Then
                ' Calculate the difference between the Y and m_BorderPixelsWithText.  Add difference to the Y coordinate of the 
                ' Exponent, the Y and Height of the PlotRect and if necessary, their secondary counterparts.
                InRangeMin = m_BorderPixelsWithText - YAxisExponentRect.Y
                ' Pushes the plot down by the overflow. Example: a border of 5 and an exponent Y
                ' of -3 give 8, so the plot and each placed vertical strip move down 8 px and lose
                ' 8 px of height.
                YAxisExponentRect.Y = YAxisExponentRect.Y + InRangeMin
                PlotRect.Y = PlotRect.Y + InRangeMin
                PlotRect.Height = PlotRect.Height - InRangeMin

                ' Shift the primary and secondary Y labels and data down and reduce their heights by the same amount.
                If (YAxisLabelRect.Height <> 0) Then
                    YAxisLabelRect.Y = YAxisLabelRect.Y + InRangeMin
                End If
                If (YAxisLabelRect.Height <> 0) Then
                    YAxisLabelRect.Height = YAxisLabelRect.Height - InRangeMin
                End If

                If (YAxisDataRect.Height <> 0) Then
                    YAxisDataRect.Y = YAxisDataRect.Y + InRangeMin
                End If
                If (YAxisDataRect.Height <> 0) Then
                    YAxisDataRect.Height = YAxisDataRect.Height - InRangeMin
                End If

                ' Check the secondary y heights for adjustment
                If (YAxisSecondaryLabelRect.Height <> 0) Then
                    YAxisSecondaryLabelRect.Y = YAxisSecondaryLabelRect.Y + InRangeMin
                End If
                If (YAxisSecondaryLabelRect.Height <> 0) Then
                    YAxisSecondaryLabelRect.Height = YAxisSecondaryLabelRect.Height - InRangeMin
                End If

                If (YAxisSecondaryDataRect.Height <> 0) Then
                    YAxisSecondaryDataRect.Y = YAxisSecondaryDataRect.Y + InRangeMin
                End If
                If (YAxisSecondaryDataRect.Height <> 0) Then
                    YAxisSecondaryDataRect.Height = YAxisSecondaryDataRect.Height - InRangeMin
                End If


            End If
        End If

        ' Adjust the Y coordinate (top) and Height of the legend to match the PlotRect's Y and Height.  
        If Legend.Visible Then
            ' Must come after both exponent adjustments so that the legend keeps the plot's final
            ' top and height.
            LegendRect.Y = PlotRect.Y
            LegendRect.Height = PlotRect.Height
        End If

        ' Adjust the X coordinate of the legend if necessary to fit within the plot boundaries.
        If (Legend.Visible And Legend.IsOverlappingGraph) Then
            ' An overlapping legend moves inside the plot, 3 px scaled by fFormBaseZero.dpi_ScaleX
            ' in from the plot's right edge.
            LegendRect.X = PlotRect.X + PlotRect.Width - LegendRect.Width - CInt(3 * fFormBaseZero.dpi_ScaleX)
        End If

        ' Adjust the X coordinate (left) and Width of the title.
        If (Title.Visible) Then
            ' Only X and Width follow the plot, while the height stays as measured above.
            TitleRect.X = PlotRect.X
            TitleRect.Width = PlotRect.Width
        End If


        ' Finally set the saved rectangle to the current rectangle
        m_SavedFullRectangle = FullRect
        ' These saved rectangles are kept for reuse when the form resizes.
        m_SavedPlotRectangle = PlotRect
        m_SavedLegendRectangle = LegendRect

        Return True
    End Function
#End Region
#End Region

End Class
