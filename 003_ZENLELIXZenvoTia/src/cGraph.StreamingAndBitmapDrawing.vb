Imports ZENLELIX.ZenleLixHTMLHelpViewer
Imports ZENLELIX.Units
Imports System.ComponentModel
Imports System.IO

Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Partial Public Class cGraph
    Inherits cModelBase

#Region "Public Properties"
    <Browsable(False)>
    Public Property FormIcon As Icon
        Get
            Return m_FormIcon
        End Get
        Set(value As Icon)
            m_FormIcon = value
        End Set
    End Property

    <Browsable(False)>
    Public Property HidePopupMenuAndPropertyGrids As Boolean
        Get
            HidePopupMenuAndPropertyGrids = m_HidePopupMenuAndPropertyGrids
        End Get
        Set(value As Boolean)
            m_HidePopupMenuAndPropertyGrids = value
        End Set
    End Property

    <Browsable(False)>
    Public Property LblMaxMinDoNotFill As Boolean
        Get
            Return m_LblMaxMinDoNotFill
        End Get
        Set(value As Boolean)
            m_LblMaxMinDoNotFill = value
        End Set
    End Property

    ''' <summary>
    ''' Background image with axes, titles, plotfunctions etc.  drawn
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property GraphImage As Image
        Get
            RedrawBackgroundIfStale()
            ' Returns a copy, so callers may change or dispose the image without touching the
            ' stored background. The background is drawn first if it is out of date.
            GraphImage = m_BackgroundBitmap.Clone
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PicBox As PictureBox
        Get
            PicBox = m_PicBox
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OriginalForm As Form
        Get
            ' While the expanded form is shown, the form the chart was first placed on is the
            ' saved one.
            If m_ExpandedFormShowing Then Return m_SavedForm
            Return m_Form
        End Get
    End Property

#End Region

#Region "IStreamable Interface and other Read/Write Optioms"
    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        Dim iversion As Integer
        Dim i As Integer

        With stream
            .ReadStart()
            .Read("s_ClassVersion", iversion)
            ' Only class version 1 is readable. A larger number is rejected here, and any
            ' other value falls to the Else below.
            If iversion > 1 Then Throw New cException(cException.eType.UnknownVersion)

            If iversion = 1 Then
                ' Reads follow the order WriteSelf uses: the version, then the base class,
                ' then each field below. Keep the two lists in step when a field is added or
                ' removed.
                MyBase.ReadSelf(stream)
                .Read("m_PropertyGridHeaderCaption", m_PropertyGridHeaderCaption)
                .Read(Of cGraphLabel)("m_Title", m_Title)
                .Read(Of cGraphLegend)("m_Legend", m_Legend)
                .Read(Of cGraphAxis)("m_XAxis", m_XAxis)
                .Read(Of cGraphAxis)("m_YAxis", m_YAxis)
                .Read(Of cGraphPlotFunctionCollection)("m_PlotFunction", m_PlotFunction)
                .Read(Of cGraphBorder)("m_Border", m_Border)
                .Read(Of cGraphBorder)("m_PlotBorder", m_PlotBorder)
                .Read(Of cGraphBorder)("m_LegendBorder", m_LegendBorder)
                .Read(Of cGraphAnnotationCollection)("m_Annotation", m_Annotation)
                .Read(Of cGraphLineCollection)("m_GraphLine", m_GraphLine)

                .Read("m_BackColor", m_BackColor)
                .Read("m_BackColorPlot", m_BackColorPlot)
                .Read("m_GridLineColor", m_GridLineColor)
                .Read("m_ShowSecondaryGridLinesWithPrimary", m_ShowSecondaryGridLinesWithPrimary)

                .Read("m_BorderPixelsWithText", m_BorderPixelsWithText)
                .Read("m_BorderPixelsWithoutText", m_BorderPixelsWithoutText)
                .Read("m_SpacePixels", m_SpacePixels)

                ' Enumerations are stored as Integer, matching the CInt calls in WriteSelf, so
                ' each one is read into i and then assigned to its field.
                .Read("m_SnapType", i) : m_SnapType = i
                .Read("m_SnapToFunctionLineDirection", i) : m_SnapToFunctionLineDirection = i
                .Read("m_SnapToFunctionLineType", i) : m_SnapToFunctionLineType = i
                .Read("m_SnapToFunctionLinePointType", i) : m_SnapToFunctionLinePointType = i
                .Read("m_SnapFunction", m_SnapFunction)

                .Read("m_SnapTolerance", m_SnapTolerance)

                .Read("m_SnapColoredDot", m_SnapColoredDot)
                .Read("m_SnapColoredDotColor", m_SnapColoredDotColor)
                .Read("m_SnapColoredDotRadiusPixels", m_SnapColoredDotRadiusPixels)

                .Read("m_UnitsTypeForXLabels", i) : m_UnitsTypeForXLabels = i
                .Read("m_UnitsTypeForYLabels", i) : m_UnitsTypeForYLabels = i
                .Read("m_CoordinatesLabelTextExtent", i) : m_CoordinatesLabelTextExtent = i
                .Read("m_MaxMinLabelTextExtent", i) : m_MaxMinLabelTextExtent = i
                .Read("m_MaxMinAxis", i) : m_MaxMinAxis = i

                .Read(Of cGraphCrossHairCollection)("m_GraphCrossHairCollection", m_GraphCrossHairCollection)

                .Read("m_PropertyGridOKToShow", m_PropertyGridOKToShow)
                .Read("m_MouseEventsActive", m_MouseEventsActive)
                .Read("m_ZoomEventsActive", m_ZoomEventsActive)
                .Read("m_ZoomAndPanAllowed", m_ZoomAndPanAllowed)

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With


    End Sub

    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        ' Raise this together with the check in ReadSelf when the stored field list changes;
        ' ReadSelf rejects every version it does not know.
        Const s_ClassVersion = 1

        With stream
            .WriteStart(Me.GetType().ToString)
            .Write("s_ClassVersion", s_ClassVersion)

            MyBase.WriteSelf(stream)

            .Write("m_PropertyGridHeaderCaption", m_PropertyGridHeaderCaption)
            .Write("m_Title", m_Title)
            .Write("m_Legend", m_Legend)
            .Write("m_XAxis", m_XAxis)
            .Write("m_YAxis", m_YAxis)
            .Write("m_PlotFunction", m_PlotFunction)


            .Write("m_Border", m_Border)
            .Write("m_PlotBorder", m_PlotBorder)
            .Write("m_LegendBorder", m_LegendBorder)
            .Write("m_Annotation", m_Annotation)
            .Write("m_GraphLine", m_GraphLine)

            .Write("m_BackColor", m_BackColor)
            .Write("m_BackColorPlot", m_BackColorPlot)
            .Write("m_GridLineColor", m_GridLineColor)
            .Write("m_ShowSecondaryGridLinesWithPrimary", m_ShowSecondaryGridLinesWithPrimary)

            .Write("m_BorderPixelsWithText", m_BorderPixelsWithText)
            .Write("m_BorderPixelsWithoutText", m_BorderPixelsWithoutText)
            .Write("m_SpacePixels", m_SpacePixels)

            .Write("m_SnapType", CInt(m_SnapType))
            .Write("m_SnapToFunctionLineDirection", CInt(m_SnapToFunctionLineDirection))
            .Write("m_SnapToFunctionLineType", CInt(m_SnapToFunctionLineType))
            .Write("m_SnapToFunctionLinePointType", CInt(m_SnapToFunctionLinePointType))
            .Write("m_SnapFunction", m_SnapFunction)

            .Write("m_SnapTolerance", m_SnapTolerance)

            .Write("m_SnapColoredDot", m_SnapColoredDot)
            .Write("m_SnapColoredDotColor", m_SnapColoredDotColor)
            .Write("m_SnapColoredDotRadiusPixels", m_SnapColoredDotRadiusPixels)

            .Write("m_UnitsTypeForXLabels", CInt(m_UnitsTypeForXLabels))
            .Write("m_UnitsTypeForYLabels", CInt(m_UnitsTypeForYLabels))
            .Write("m_CoordinatesLabelTextExtent", CInt(m_CoordinatesLabelTextExtent))
            .Write("m_MaxMinLabelTextExtent", CInt(m_MaxMinLabelTextExtent))
            .Write("m_MaxMinAxis", CInt(m_MaxMinAxis))

            .Write("m_GraphCrossHairCollection", m_GraphCrossHairCollection)

            .Write("m_PropertyGridOKToShow", m_PropertyGridOKToShow)
            .Write("m_MouseEventsActive", m_MouseEventsActive)
            .Write("m_ZoomEventsActive", m_ZoomEventsActive)
            .Write("m_ZoomAndPanAllowed", m_ZoomAndPanAllowed)

            .WriteEnd()
        End With
    End Sub

#End Region

#Region "Drawing Of The cGraph"

    ''' <summary>
    ''' Redraw the cGraph when the form with the PicBox is painted
    ''' </summary>
    Private Sub picBox_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles m_PicBox.Paint

        ' The background bitmap is rebuilt only after the flag has been cleared, so ordinary
        ' repaints reuse the last drawing. The picture box receives a copy, so it never holds
        ' the bitmap that the next DrawBackgroundBitmap call replaces.
        RedrawBackgroundIfStale()

    End Sub

    ''' <summary>
    ''' Rebuilds the background bitmap when its flag has been cleared and gives the picture box a
    ''' copy, disposing the copy it held before.
    ''' </summary>
    Private Sub RedrawBackgroundIfStale()
        If Not m_BackgroundImageSet Then
            DrawBackgroundBitmap()
            Dim oldPicBoxImage As Image = m_PicBox.BackgroundImage
            m_PicBox.BackgroundImage = m_BackgroundBitmap.Clone
            If oldPicBoxImage IsNot Nothing Then oldPicBoxImage.Dispose()
        End If
    End Sub

    Public Sub DrawNow(Optional RedrawBackgroundImage As Boolean = False, Optional RedrawForegroundImage As Boolean = False)
        '-------------------------------------------------------------------
        'Entry: RedrawBackgroundImage - indicates that the background
        '                               image needs to change such as when
        '                               adding the menu item Export picture
        '                               etc.
        '       RedrawForegroundImage - indicates that the foreground image
        '                               needs to change such as when adding
        '                               a crosshair to the cGraph or when adding
        '                               an annotation.  This occurs on mousemove
        '                               or when adding an annotation and clicking
        '                               the mouse

        If RedrawBackgroundImage Then m_BackgroundImageSet = False
        ' The foreground is redrawn at once. A background redraw is only flagged here and
        ' happens in the paint event that Refresh raises.
        If RedrawForegroundImage Then DrawForegroundBitmap()

        ' Refresh forces an immediate repaint, so picBox_Paint runs before this method
        ' returns.
        m_PicBox.Refresh()

    End Sub


    Private Sub DrawBackgroundBitmap()
        '----------------------------------------------------------
        'Draws the entire cGraph onto a background bitmap
        'This occurs on a paint event when the bitmap
        'has been invalidated and the event is triggered
        '----------------------------------------------------------

        Dim plotRectangle As Rectangle
        Dim tickReference As Integer = 30              'Width in pixels of the line drawn for each legend entry
        Dim legendRectangle As Rectangle
        Dim titleRectangle As Rectangle
        Dim xmin2, xmax2, ymin2, ymax2 As Double
        Dim numberOfDigits As Integer
        Dim griddigits As Integer
        Dim tickSpacePixels As Double
        Dim tickSpacePixelsY As Double
        Dim plotStartValue As Double
        Dim tickStartValue As Double
        ' One StringFormat is shared by all the text below, so its alignment is set again
        ' before each group.
        Dim stringFormat As New StringFormat
        Dim g As Graphics
        Dim bBreaDownMaxMin As Boolean
        Dim bBreaDownMaxMinY As Boolean

        ' There are three targets: a print bitmap, graphics supplied by the caller, or a new
        ' bitmap the size of the picture box. Only the last one replaces m_BackgroundBitmap.
        If m_IsPrinting Then
            g = Graphics.FromImage(m_PrintBitmap)
        ElseIf m_IsDrawingToUserGraphics Then
            g = m_UserGraphics
        Else
            If m_BackgroundBitmap IsNot Nothing Then m_BackgroundBitmap.Dispose()
            m_BackgroundBitmap = New Bitmap(m_PicBox.Width, m_PicBox.Height)
            g = Graphics.FromImage(m_BackgroundBitmap)
        End If
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

        Dim legendHeaderSize As System.Drawing.SizeF
        Dim legendY As Integer
        Dim labelY As Integer
        Dim legendX As Integer
        Dim legendLabelX As Integer
        Dim recXTickMax As Rectangle
        Dim recXTickLabelMax As Rectangle
        Dim recXSecondaryTickMax As Rectangle
        Dim recXSecondaryTickLabelMax As Rectangle
        Dim recYTickMax As Rectangle
        Dim recYTickLabelMax As Rectangle
        Dim recYSecondaryTickMax As Rectangle
        Dim recYSecondaryTickLabelMax As Rectangle
        Dim recXExponent As Rectangle
        Dim recYExponent As Rectangle
        Dim recYLabelRotated As Rectangle
        Dim recYSecondaryLabelRotated As Rectangle
        Dim recYPrimaryLabelRotated As Rectangle


        Dim axisClipBounds As Rectangle

        ' For caller graphics, the drawing area comes from the stored picture box position and
        ' size rather than from the clip bounds.
        If m_IsDrawingToUserGraphics Then
            axisClipBounds.X = m_UserGraphicsPicBoxX
            axisClipBounds.Y = m_UserGraphicsPicBoxY
            axisClipBounds.Width = m_UserGraphicsPicBoxWidth
            axisClipBounds.Height = m_UserGraphicsPicBoxHeight
        Else
            axisClipBounds.X = g.VisibleClipBounds.X
            axisClipBounds.Y = g.VisibleClipBounds.Y
            axisClipBounds.Width = g.VisibleClipBounds.Width
            axisClipBounds.Height = g.VisibleClipBounds.Height
        End If

        ' The layout of every region is worked out before anything is painted, since all the
        ' drawing below uses these rectangles.
        FillDrawingRectangles(g, axisClipBounds, plotRectangle, _
                              titleRectangle, legendRectangle, recXTickLabelMax, recXTickMax, recYTickLabelMax, _
                              recYTickMax, recXSecondaryTickLabelMax, recXSecondaryTickMax, _
                              recYSecondaryTickLabelMax, recYSecondaryTickMax, _
                              recXExponent, recYExponent)


        'Color anything that is outside of the cGraph white
        g.Clear(Color.White)

        'Background color
        Using backBrush As New SolidBrush(BackColor)
            g.FillRectangle(backBrush, axisClipBounds)
        End Using

        'Plot background color
        Using plotBrush As New SolidBrush(BackColorPlot)
            g.FillRectangle(plotBrush, plotRectangle)
        End Using

        'Legend background color
        If Legend.Visible And (Not Legend.IsOverlappingGraph) Then
            Using legendBrush As New SolidBrush(BackColorPlot)
                g.FillRectangle(legendBrush, legendRectangle)
            End Using
        End If

        'Draw the cGraph Title
        With Title
            If Title.Visible Then
                stringFormat.Alignment = Title.Alignment
                Using titleBrush As New SolidBrush(.TextColor)
                    g.DrawString(.Text, .Font, _
                                 titleBrush, _
                                 titleRectangle, stringFormat)
                End Using
            End If
        End With


        'Draw the secondary X axis label
        stringFormat.Alignment = StringAlignment.Center
        With m_XAxis.SecondaryAxis
            If .Label.Visible Then
                ' When the secondary axis replaces the primary one, its label takes the
                ' primary label's rectangle and the primary label is not drawn.
                If .ReplacesPrimaryAxis Then
                    g.DrawString(.Label.Text, .Label.Font, _
                       New SolidBrush(.Label.TextColor), _
                       recXTickLabelMax, stringFormat)
                Else
                    g.DrawString(.Label.Text, .Label.Font, _
                       New SolidBrush(.Label.TextColor), _
                       recXSecondaryTickLabelMax, stringFormat)
                End If
            End If
        End With

        'Draw the primary X axis label 
        With m_XAxis
            If (Not .SecondaryAxis.ReplacesPrimaryAxis) Then
                If .Label.Visible Then
                    Dim theLabel As String = .Label.Text
                    ' The current display unit name is appended in parentheses. For example,
                    ' the label "Load" with unit name "kN" becomes "Load (kN)"; an empty unit
                    ' name leaves the label unchanged.
                    With xApplication.ObjectModel.CurrentDisplayUnitSet(.UnitsTypeForLabels)
                        Dim theDisplayUnits As String = cDisplayUnit.Name(m_XAxis.UnitsTypeForLabels, .Length, .Force, _
                              .Temperature, .LengthUnitSpecial, .SpecialUnitName, True)
                        If theDisplayUnits <> "" Then theLabel = theLabel & Space(1) & "(" & theDisplayUnits & ")"
                    End With
                    g.DrawString(theLabel, .Label.Font, _
                                  New SolidBrush(.Label.TextColor), _
                                  recXTickLabelMax, stringFormat)
                End If
            End If
        End With


        stringFormat.Alignment = StringAlignment.Center
        ' Y axis labels are drawn in rotated space so they read bottom to top. The transform
        ' must be reset before the axes are drawn.
        g.RotateTransform(270)

        'Draw the secondary Y axis label
        With m_YAxis.SecondaryAxis
            If .Label.Visible Then
                If .ReplacesPrimaryAxis Then
                    ' Under the 270 degree rotation, a drawing point (x, y) lands on the
                    ' screen at (y, -x). So the screen rectangle is mapped into rotated space
                    ' by swapping width and height, taking X as -(Y + Height) and Y as the old
                    ' X. For a label box at X 10, Y 50, width 20, height 200, this gives X
                    ' -250, Y 10, width 200, height 20, and the text then reads bottom to top
                    ' inside the original box.
                    recYLabelRotated.Height = recYTickLabelMax.Width
                    recYLabelRotated.Width = recYTickLabelMax.Height
                    recYLabelRotated.X = -recYTickLabelMax.Y - recYTickLabelMax.Height
                    recYLabelRotated.Y = recYTickLabelMax.X
                    g.DrawString(.Label.Text, .Label.Font, _
                       New SolidBrush(.Label.TextColor), _
                       recYLabelRotated, stringFormat)
                Else
                    recYSecondaryLabelRotated.Height = recYSecondaryTickLabelMax.Width
                    recYSecondaryLabelRotated.Width = recYSecondaryTickLabelMax.Height
                    recYSecondaryLabelRotated.X = -recYSecondaryTickLabelMax.Y - recYSecondaryTickLabelMax.Height
                    recYSecondaryLabelRotated.Y = recYSecondaryTickLabelMax.X
                    g.DrawString(.Label.Text, .Label.Font, _
                       New SolidBrush(.Label.TextColor), _
                       recYSecondaryLabelRotated, stringFormat)
                End If
            End If
        End With

        'Draw the primary Y axis label 
        With m_YAxis
            If (Not .SecondaryAxis.ReplacesPrimaryAxis) Then
                If .Label.Visible Then

                    recYPrimaryLabelRotated.Height = recYTickLabelMax.Width
                    recYPrimaryLabelRotated.Width = recYTickLabelMax.Height
                    recYPrimaryLabelRotated.X = -recYTickLabelMax.Y - recYTickLabelMax.Height
                    recYPrimaryLabelRotated.Y = recYTickLabelMax.X
                    Dim theLabel As String = .Label.Text
                    With xApplication.ObjectModel.CurrentDisplayUnitSet(.UnitsTypeForLabels)
                        Dim theDisplayUnits As String = cDisplayUnit.Name(m_YAxis.UnitsTypeForLabels, .Length, .Force, _
                              .Temperature, .LengthUnitSpecial, .SpecialUnitName, True)
                        If theDisplayUnits <> "" Then theLabel = theLabel & Space(1) & "(" & theDisplayUnits & ")"
                    End With
                    g.DrawString(theLabel, .Label.Font, _
                                  New SolidBrush(.Label.TextColor), _
                                  recYPrimaryLabelRotated, stringFormat)
                End If
            End If
        End With

        ' Everything after this point is drawn in unrotated screen coordinates.
        g.ResetTransform()


        '------------------------------------------------------------------
        'Get the maximum/minimum values in the data 
        'for each of the plot functions.
        'xmin2 etc. are the actual drawing ranges taking
        'into account if the plot is breaking down the max/min values
        'or not
        '------------------------------------------------------------------
        GetPlotMaxMin(bBreaDownMaxMin, xmin2, xmax2, bBreaDownMaxMinY, ymin2, ymax2)

        With m_XAxis
            ' A log scale cannot show zero or negative values, so a log axis whose drawn
            ' minimum is 0 or below is drawn as linear instead.
            If .AxisType = cGraphAxis.eAxisType.Linear Or xmin2 <= 0 Then
                'Draw the x axis
                DrawAxisLinear(bBreaDownMaxMin, xmin2, xmax2, m_XAxis, g, True, recXExponent, recXTickMax, plotRectangle, m_SpacePixels, _
                                      plotStartValue, numberOfDigits, tickSpacePixels)

            ElseIf .AxisType = cGraphAxis.eAxisType.Log Then
                'Draw the x axis
                DrawAxisLog(xmin2, xmax2, m_XAxis, g, True, recXExponent, recXTickMax, plotRectangle, m_SpacePixels, _
                                      plotStartValue, numberOfDigits, tickSpacePixels)
            End If
        End With

        'Saves where the the cGraph is plotted based on
        'the primary axis values.  This is used to determine
        'where a mouse moves relative in order to provide
        'the x/y coordinates and to provide the zooming feature
        m_SavedStartX = plotStartValue
        ' This is the drawn range in axis units: the start value plus the tick count times the
        ' tick spacing returned by the axis drawing call, for example 0 + 5 × 2 = 10. On a log
        ' axis these values are exponents, which is why DrawZoom takes Log10 of the zoom
        ' limits before using them.
        m_SavedEndX = plotStartValue + numberOfDigits * tickSpacePixels

        With m_YAxis
            ' Same fallback as for X: a log Y axis with a minimum of 0 or below is drawn as
            ' linear.
            If .AxisType = cGraphAxis.eAxisType.Linear Or ymin2 <= 0 Then
                'Draw the y axis
                DrawAxisLinear(bBreaDownMaxMinY, ymin2, ymax2, m_YAxis, g, False, recYExponent, recYTickMax, plotRectangle, m_SpacePixels, _
                                tickStartValue, griddigits, tickSpacePixelsY)
            ElseIf .AxisType = cGraphAxis.eAxisType.Log Then
                'Draw the y axis
                DrawAxisLog(ymin2, ymax2, m_YAxis, g, False, recYExponent, recYTickMax, plotRectangle, m_SpacePixels, _
                                tickStartValue, griddigits, tickSpacePixelsY)
            End If
        End With

        'Saves where the the cGraph is plotted based on
        'the primary axis values.  This is used to determine
        'where a mouse moves relative in order to provide
        'the x/y coordinates and to provide the zooming feature
        m_SavedStartY = tickStartValue
        ' Same rule as for X: start plus tick count times spacing, in exponents on a log axis.
        m_SavedEndY = tickStartValue + griddigits * tickSpacePixelsY
        '------------------------------------------------------------------

        'Draw the Secondary X & Y Axis
        DrawSecondaryAxis(m_XAxis, g, True, recXSecondaryTickMax, m_SpacePixels, plotStartValue, numberOfDigits, tickSpacePixels)
        DrawSecondaryAxis(m_YAxis, g, False, recYSecondaryTickMax, m_SpacePixels, tickStartValue, griddigits, tickSpacePixelsY)

        ' These saved rectangles are only read in this method, never assigned.
        DrawBorder(g, m_Border, m_SavedFullRectangle)
        DrawBorder(g, m_PlotBorder, m_SavedPlotRectangle)
        DrawBorder(g, m_LegendBorder, m_SavedLegendRectangle)

        'Draw the static graph lines
        DrawStaticGraphLines(g)

        'Draw the GridLine stuff
        DrawBackGroundGridLineItemsInInheritedClass(g)

        'Draw plot functions that are not grid lines
        DrawPlotFunctions(g, plotRectangle, m_XAxis, m_YAxis, plotStartValue, numberOfDigits, tickSpacePixels, tickStartValue, griddigits, tickSpacePixelsY)

        'Draw the annotations
        DrawAnnotations(g, False)

        ' Reset so that a hidden legend, or one with no plot functions, reports a bottom of 0.
        m_BottomOfLegendText = 0
        If Legend.Visible Then

            stringFormat.Alignment = StringAlignment.Near

            'Draw the legend header if desired
            If Legend.HeaderVisible Then
                g.DrawString("Legend", Legend.HeaderFont, _
                             New SolidBrush(Legend.HeaderColor), _
                             legendRectangle.X + m_BorderPixelsWithText, legendRectangle.Y + m_BorderPixelsWithText, stringFormat)
            End If

            If PlotFunction.Count > 0 Then
                'Draw the main part of the legend

                legendX = legendRectangle.X + m_BorderPixelsWithText + m_SpacePixels
                legendLabelX = legendX + tickReference + m_SpacePixels

                legendHeaderSize = g.MeasureString("Legend", Legend.HeaderFont)

                If Legend.HeaderVisible Then
                    labelY = legendRectangle.Y + m_BorderPixelsWithText + CInt(legendHeaderSize.Height + m_SpacePixels)
                Else
                    labelY = legendRectangle.Y + m_BorderPixelsWithText
                End If

                Dim tmpT As System.Drawing.SizeF
                tmpT = g.MeasureString("Text", Legend.TextFont)
                ' legendY is the vertical middle of the text row, where the sample line and
                ' marker are drawn. Each row is the text height plus m_SpacePixels, for
                ' example 15 + 5 = 20 pixels.
                legendY = CInt(labelY + tmpT.Height / 2)

                Dim nameHeight As Integer = CInt(tmpT.Height + m_SpacePixels)
                Dim legendEntryDrawn As Boolean = False

                'Draw the legend
                For i = 0 To PlotFunction.Count - 1
                    If PlotFunction(i).Alive And (Not PlotFunction(i).ExcludeFromLegend) Then

                        If legendEntryDrawn Then
                            legendY += nameHeight
                            labelY += nameHeight
                        End If
                        legendEntryDrawn = True
                        g.DrawLine(PlotFunction(i).GetPen, legendX, legendY, legendX + tickReference, legendY)
                        g.DrawString(PlotFunction(i).LegendText, Legend.TextFont, _
                                         New SolidBrush(Legend.TextColor), _
                                         legendLabelX, labelY)

                        If PlotFunction(i).ShowMarker Then
                            DrawMarker(g, CInt(legendX + tickReference / 2), legendY, _
                                 PlotFunction(i).MarkerShape, PlotFunction(i).GetPen.Color)
                        End If
                    End If
                    ' Updated on every pass, including skipped functions, so it ends at the
                    ' bottom of the last row reached.
                    m_BottomOfLegendText = CInt(labelY + tmpT.Height)
                Next

            End If

        End If

        'Fill Max Min Values For Label
        FillMaxMinLabel()

        ' These are updated only when a full background drawing reaches this point.
        m_SavedTitleRect = titleRectangle
        m_SavedXAxisLabelRect = recXTickLabelMax
        m_SavedXAxisDataRect = recXTickMax
        m_SavedYAxisLabelRect = recYTickLabelMax
        m_SavedYAxisDataRect = recYTickMax
        m_SavedXAxisSecondaryLabelRect = recXSecondaryTickLabelMax
        m_SavedXAxisSecondaryDataRect = recXSecondaryTickMax
        m_SavedYAxisSecondaryLabelRect = recYSecondaryTickLabelMax
        m_SavedYAxisSecondaryDataRect = recYSecondaryTickMax
        m_SavedXAxisExponentRect = recXExponent
        m_SavedYAxisExponentRect = recYExponent

        'Draw any objects in the 2D graph
        DrawBackGroundItemsInInheritedClass(g)

        ' Set only after the whole drawing has run. Until then, GraphImage and the paint
        ' handler will draw again.
        m_BackgroundImageSet = True

        stringFormat.Dispose()
        If Not m_IsDrawingToUserGraphics Then g.Dispose()

    End Sub


    ''' <summary>
    ''' Called last, after the saved rectangles are updated, so an override can use them. Empty
    ''' in this class.
    ''' </summary>
    Public Overridable Sub DrawBackGroundItemsInInheritedClass(g As Graphics)
        'Nothing needs to be done here in the 2D cGraph it is provided especially for the 3D cGraph so that the scroll bars can be filled
    End Sub

    ''' <summary>
    ''' Called after the borders and static lines and before the plot functions, so anything an
    ''' override draws lies under the plotted data. Empty in this class.
    ''' </summary>
    Public Overridable Sub DrawBackGroundGridLineItemsInInheritedClass(g As Graphics)
        'Nothing needs to be done here in the 2D cGraph it is provided especially for the 3D cGraph so that the grid lines and any labels next to them can be drawn
    End Sub

    ''' <summary>
    ''' In this class every plot function may be drawn; an override can exclude some by index.
    ''' </summary>
    Public Overridable Function OKToDrawPlotFunction(plotFunctionIndex As Integer) As Boolean
        Return True
    End Function


#End Region

#Region "Draw Foreground Bitmap"


    ''' <summary>
    ''' A new foreground bitmap is built on every call and shown over the background image
    ''' through the picture box Image. Later overlays cover earlier ones: crosshairs, dynamic
    ''' lines, the red dot, the zoom box, then the dragged annotation.
    ''' </summary>
    Friend Sub DrawForegroundBitmap()

        Try
            m_ForegroundBitmap = New Bitmap(m_PicBox.Width, m_PicBox.Height)
            Dim g As Graphics = Graphics.FromImage(m_ForegroundBitmap)

            DrawMouseCrossHairs(g)
            DrawDynamicGraphLines(g)
            DrawRedDot(g)
            DrawZoom(g)
            DrawAnnotationDrag(g)

            'Refresh the cGraph with the items not on the background image
            m_PicBox.Image = m_ForegroundBitmap

            g.Dispose()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub DrawMouseCrossHairs(ByVal g As Graphics)
        '---------------------------------------------------------------------
        'Draws a cross hair along the mouse location that is being recorded
        '---------------------------------------------------------------------
        If m_SavedPlotRectangle.Width = 0 Then Exit Sub

        'If the Zoom rectangle or an annotation are being dragged don't draw the cross hair
        If m_DoingZoom Then Exit Sub
        If m_DoingAnnotationDrag Then Exit Sub

        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim mouseLocationX As Double
        Dim mouseLocationY As Double
        Dim pen As Pen

        For i = 0 To m_GraphCrossHairCollection.Count - 1
            With m_GraphCrossHairCollection(i)
                ' Crosshairs keep graph coordinates and are converted to pixels on each draw,
                ' so they stay on the same data point after a zoom or resize. A line is drawn
                ' only when its pixel falls inside the plot area.
                If .CrossHairType <> eMouseCrossHairType.None Then
                    'Get the mouse pixels based on the Graph Coordinates X and Y
                    If SetMousePixelsFromCoordinates(.CoordinateX, .CoordinateY, mouseLocationX, mouseLocationY) Then
                        pen = New Pen(.LineColor, CSng(.LineWidth))

                        'Draw the cross hair if inside of the plot area
                        If .InParentPlotArea Then
                            If .CrossHairType = eMouseCrossHairType.Horizontal Or .CrossHairType = eMouseCrossHairType.Both Then
                                If MousePixelsYInGraphPlotArea(mouseLocationY) Then
                                    X1 = m_SavedPlotRectangle.Left
                                    Y1 = CInt(mouseLocationY)
                                    X2 = m_SavedPlotRectangle.Right
                                    Y2 = CInt(mouseLocationY)
                                    g.DrawLine(pen, X1, Y1, X2, Y2)
                                End If
                            End If
                            If .CrossHairType = eMouseCrossHairType.Vertical Or .CrossHairType = eMouseCrossHairType.Both Then
                                If MousePixelsXInGraphPlotArea(mouseLocationX) Then


                                    'Draw the vertical cross hair
                                    X1 = CInt(mouseLocationX)
                                    Y1 = m_SavedPlotRectangle.Top
                                    X2 = CInt(mouseLocationX)
                                    Y2 = m_SavedPlotRectangle.Bottom
                                    g.DrawLine(pen, X1, Y1, X2, Y2)

                                End If
                            End If
                        ' Once the mouse is outside, the crosshair stays at the graph
                        ' coordinate where it left the picture box, and only if that crosshair
                        ' asks to remain visible.
                        ElseIf .VisibleWhenMouseLeavesPlotArea Then
                            'The mouse left the area.  Draw this out of the graph region

                            'Get the mouse pixels based on the Graph Coordinates where the mouse left the plot area
                            If SetMousePixelsFromCoordinates(.CoordinateWhereMouseLeftPicBoxX, .CoordinateWhereMouseLeftPicBoxY, mouseLocationX, mouseLocationY) Then
                                If .CrossHairType = eMouseCrossHairType.Horizontal Or .CrossHairType = eMouseCrossHairType.Both Then
                                    If MousePixelsYInGraphPlotArea(mouseLocationY) Then
                                        X1 = m_SavedPlotRectangle.Left
                                        Y1 = CInt(mouseLocationY)
                                        X2 = m_SavedPlotRectangle.Right
                                        Y2 = CInt(mouseLocationY)
                                        g.DrawLine(pen, X1, Y1, X2, Y2)
                                    End If
                                End If
                                If .CrossHairType = eMouseCrossHairType.Vertical Or .CrossHairType = eMouseCrossHairType.Both Then
                                    If MousePixelsXInGraphPlotArea(mouseLocationX) Then
                                        'Draw the vertical cross hair
                                        X1 = CInt(mouseLocationX)
                                        Y1 = m_SavedPlotRectangle.Top
                                        X2 = CInt(mouseLocationX)
                                        Y2 = m_SavedPlotRectangle.Bottom
                                        g.DrawLine(pen, X1, Y1, X2, Y2)
                                    End If
                                End If
                            End If
                        End If
                        pen.Dispose()
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Draws the zoom rectangle used to zoom into an area being dragged
    ''' </summary>
    Private Sub DrawZoom(ByVal g As Graphics)
        '------------------------------------------------------------------------------------
        'Draws a zoom rectangle around a zoom area being set up when the mouse is being dragged
        '--------------------------------------------------------------------------------------
        Dim SavedPen As New Pen(Color.Black)

        '-------------------------------------------------------------------
        'Draw the zoom rectangle if necessary
        '-------------------------------------------------------------------
        If Not m_DoingZoom Then Exit Sub
        ' An empty saved range would make every division below infinite or NaN, so no box is
        ' drawn.
        If (m_SavedEndX - m_SavedStartX) = 0 Then Exit Sub
        If (m_SavedEndY - m_SavedStartY) = 0 Then Exit Sub

        'Determine the X-coordinates the zoom rectangle
        Dim spotStartX As Double                           'Spot to draw zoom box left edge
        Dim spotEndX As Double                             'Spot to draw zoom box right edge

        If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
            ' Linear mapping from axis value to pixel. For example, plot X 50, width 400,
            ' saved range 0 to 10 and ZoomMin 2.5 give 50 + 400 × 0.25 = 150.
            spotStartX = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width * (m_XAxis.ZoomMin - m_SavedStartX) / (m_SavedEndX - m_SavedStartX)
            spotEndX = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width * (m_XAxis.ZoomMax - m_SavedStartX) / (m_SavedEndX - m_SavedStartX)
        ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
            'For a log axis, the zoom min and max is stored in the actual number scale,
            'ie 1e10 to 1e14.  The variables m_SavedStartX etc. are in exponent form
            'so convert the m_XAxis.ZoomMin and m_XAxis.ZoomMax to exponent form
            spotStartX = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width * (Math.Log10(m_XAxis.ZoomMin) - m_SavedStartX) / (m_SavedEndX - m_SavedStartX)
            spotEndX = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width * (Math.Log10(m_XAxis.ZoomMax) - m_SavedStartX) / (m_SavedEndX - m_SavedStartX)
        End If

        Dim spotStartY As Double                           'Spot to draw zoom box top edge
        Dim spotEndY As Double                             'Spot to draw zoom box bottom edge

        If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
            ' Pixel Y grows downward, so the fraction is measured up from the bottom edge. For
            ' example, plot Y 20, height 300, range 0 to 100 and ZoomMin 25 give 20 + 300 - 75
            ' = 245, so ZoomMin lands below ZoomMax on screen.
            spotStartY = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - m_SavedPlotRectangle.Height * (m_YAxis.ZoomMin - m_SavedStartY) / (m_SavedEndY - m_SavedStartY)
            spotEndY = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - m_SavedPlotRectangle.Height * (m_YAxis.ZoomMax - m_SavedStartY) / (m_SavedEndY - m_SavedStartY)
        ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
            'For a log axis, the zoom min and max is stored in the actual number scale,
            'ie 1e10 to 1e14.  The variables m_SavedStartY etc. are in exponent form
            'so convert the m_YAxis.ZoomMin and m_YAxis.ZoomMax to exponent form
            spotStartY = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - m_SavedPlotRectangle.Height * (Math.Log10(m_YAxis.ZoomMin) - m_SavedStartY) / (m_SavedEndY - m_SavedStartY)
            spotEndY = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - m_SavedPlotRectangle.Height * (Math.Log10(m_YAxis.ZoomMax) - m_SavedStartY) / (m_SavedEndY - m_SavedStartY)
        End If


        'Draw the zoom rectangle
        Dim zoomRectangle As Rectangle
        ' The drag can go in any direction, so the smaller edge becomes the corner and the
        ' width and height are taken as absolute values.
        If spotStartX < spotEndX Then
            zoomRectangle.X = CInt(spotStartX)
        Else
            zoomRectangle.X = CInt(spotEndX)
        End If
        zoomRectangle.Width = CInt(Math.Abs(spotEndX - spotStartX))
        If spotStartY < spotEndY Then
            zoomRectangle.Y = CInt(spotStartY)
        Else
            zoomRectangle.Y = CInt(spotEndY)
        End If
        zoomRectangle.Height = CInt(Math.Abs(spotEndY - spotStartY))
        SavedPen.DashStyle = Drawing2D.DashStyle.Dash
        g.DrawRectangle(SavedPen, zoomRectangle)

    End Sub

    Private Sub DrawAnnotationDrag(ByVal g As Graphics)
        '------------------------------------------------------------------------------------
        'Moves the annotation being dragged with the mouse and draws it
        '--------------------------------------------------------------------------------------
        Dim SavedPen As New Pen(Color.Black)

        '-------------------------------------------------------------------
        'Draw the dragged annotation if necessary
        '-------------------------------------------------------------------
        If Not m_DoingAnnotationDrag Then Exit Sub

        Dim xRange As Double
        With m_Annotation(m_AnnotationIndex)

            If m_AnnotationItemType = eAnnotationDragItemType.FreeEnd Then
                ' The free end of the attach line is moved by a plain coordinate difference on
                ' both axis types; only the text anchor below gets log handling.
                .AttachLineFreeEndHorizontalCoordinate = m_SavedAnnotationHorizontalCoordinate + m_AnnotationDragX2 - m_AnnotationDragX1
                .AttachLineFreeEndVerticalCoordinate = m_SavedAnnotationVerticalCoordinate + m_AnnotationDragY2 - m_AnnotationDragY1
            Else
                If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                    ' The new position is always the position saved when the drag started plus
                    ' the whole mouse travel since then, not the last step. This keeps
                    ' repeated foreground redraws during one drag from adding up.
                    .TextAnchorHorizontalCoordinate = m_SavedAnnotationHorizontalCoordinate + m_AnnotationDragX2 - m_AnnotationDragX1
                ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                    ' On a log axis the drag is applied in exponent space, which multiplies
                    ' the saved position by the ratio of the current to the starting mouse
                    ' coordinate. For example, saved 100 dragged from 10 to 20 gives 10 ^ (2 +
                    ' 1.301 - 1) = 200. All three values must be above zero, or Log10 returns
                    ' NaN or negative infinity.
                    xRange = Math.Log10(m_SavedAnnotationHorizontalCoordinate) + Math.Log10(m_AnnotationDragX2) - Math.Log10(m_AnnotationDragX1)
                    .TextAnchorHorizontalCoordinate = 10 ^ xRange
                End If

                If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                    .TextAnchorVerticalCoordinate = m_SavedAnnotationVerticalCoordinate + m_AnnotationDragY2 - m_AnnotationDragY1
                ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                    xRange = Math.Log10(m_SavedAnnotationVerticalCoordinate) + Math.Log10(m_AnnotationDragY2) - Math.Log10(m_AnnotationDragY1)
                    .TextAnchorVerticalCoordinate = 10 ^ xRange
                End If
            End If

        End With

        ' Draws the annotations, including the moved one, onto the foreground in drag mode.
        DrawAnnotations(g, True)

    End Sub


#End Region


End Class
