Imports System
Imports System.Xml.Serialization
Imports System.Math
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel.Design
Imports System.Reflection

Partial Public Class cGraph
    Inherits cModelBase

#Region " Class Variable Declarations "
    'Members

    'This is set if mouse events are active.

    'This is set when zoom and pan are allowed

    'Events

    'This is set when the mouse is in or recently moved in the plot area - used to 
    'determine if a leave event has just occurred.

    'Other crosshairs to move simultaneously with this one

    ' The plot screen rectangle

    ' Zoom screen coordinates

    'Pan screen coordinates

    ' Annotation drag

    ' Internal to class 

    'used for drawing to a user-specified graphics area

    'Link to parent coordinates label

    'Only hide these when grids are shown across multiple forms (and therefore equations need to be updated for all forms)

    'The picture box the graph is drawn into and its popup menu

#End Region

#Region " GetPlotMaxMin, ScaleAxisLinear, GetAxisExponent "

    ''' <summary>
    ''' Returns the X and Y ranges to plot, in data units multiplied by each function's ScaleFactorX
    ''' or ScaleFactorY. An axis whose Max is not above its Min is scaled from the data. Otherwise
    ''' its own Min and Max are used and UserX or UserY is set. Returns False, leaving the ByRef
    ''' outputs unassigned, only when some axis needs the data and no alive, visible, non-ignored
    ''' function has a point.
    ''' </summary>
    Private Function GetPlotMaxMin(ByRef UserX As Boolean, ByRef MinX As Double, ByRef MaxX As Double, ByRef UserY As Boolean, ByRef MinY As Double, ByRef MaxY As Double) As Boolean
        ' Get the maximum and minimum data values

        Dim i As Integer
        Dim j As Integer
        Dim PlotPoint As cGraphPlotPoint
        Dim PlotFunc As cGraphPlotFunction
        Dim FirstPointFound As Boolean = False
        Dim MaxXPos As Double
        Dim MaxYPos As Double
        Dim MinXPos As Double
        Dim MinYPos As Double
        Dim MinPosXPos As Double
        Dim NoUserX As Boolean = False
        Dim NoUserY As Boolean = False

        ' Check for no user defined scale information
        If m_XAxis.Max <= m_XAxis.Min Then NoUserX = True
        If m_YAxis.Max <= m_YAxis.Min Then NoUserY = True

        ' Only get max/min from functions if at least one axis is not specified
        If NoUserX Or NoUserY Then

            ' Only functions that are alive, visible and not flagged IgnoreWhenScaling take part
            ' here, and only the axes being auto-scaled are tracked.
            For i = 0 To PlotFunction.Count - 1
                PlotFunc = Me.PlotFunction(i)

                ' If function is alive and visible and is not to be ignored
                If PlotFunc.Alive AndAlso PlotFunc.Visible AndAlso Not PlotFunc.IgnoreWhenScaling Then
                    ' Loop over all the points in the function
                    For j = 0 To PlotFunc.PlotPoints.Count - 1
                        PlotPoint = PlotFunc.PlotPoints.Item(j)
                        If FirstPointFound Then
                            ' Not the first point - is it potentially a new min or max?
                            ' If using default, scale factor for scaling must be one for all data points
                            If NoUserX Then
                                If PlotPoint.X * PlotFunc.ScaleFactorX < MinXPos Then MinXPos = PlotPoint.X * PlotFunc.ScaleFactorX
                                If PlotPoint.X * PlotFunc.ScaleFactorX > MaxXPos Then MaxXPos = PlotPoint.X * PlotFunc.ScaleFactorX
                            End If

                            If NoUserY Then
                                If PlotPoint.Y * PlotFunc.ScaleFactorY < MinYPos Then MinYPos = PlotPoint.Y * PlotFunc.ScaleFactorY
                                If PlotPoint.Y * PlotFunc.ScaleFactorY > MaxYPos Then MaxYPos = PlotPoint.Y * PlotFunc.ScaleFactorY
                            End If

                        Else
                            ' This is the first point
                            FirstPointFound = True
                            ' If using default, scale factor for scaling must be one for all data points
                            If NoUserX Then
                                MinXPos = PlotPoint.X * PlotFunc.ScaleFactorX
                                MaxXPos = MinXPos
                            End If
                            If NoUserY Then
                                MinYPos = PlotPoint.Y * PlotFunc.ScaleFactorY
                                MaxYPos = MinYPos
                            End If
                        End If
                    Next
                End If
            Next

            ' Check we found at least one valid data point
            If Not FirstPointFound Then Return False
        End If

        If NoUserX Then
            MinX = MinXPos
            MaxX = MaxXPos
            UserX = False
        Else
            MinX = m_XAxis.Min
            MaxX = m_XAxis.Max
            UserX = True
        End If

        ' A log axis needs a positive minimum. MinXPos holds data only when X is auto-scaled. For
        ' a user X axis it is still zero here, so a user minimum at or below zero always leads to
        ' the rescan for the smallest positive X.
        If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
            ' If log axis needs a min value >0 since log(0) = -infinity!
            If MinX <= 0 Then
                If MinXPos > 0 Then
                    MinX = MinXPos
                Else
                    ' Scan again looking for a min positive number
                    FirstPointFound = False
                    For i = 0 To PlotFunction.Count - 1
                        PlotFunc = Me.PlotFunction(i)
                        ' If function is alive and visible
                        If PlotFunc.Alive And PlotFunc.Visible Then
                            For j = 0 To PlotFunc.PlotPoints.Count - 1
                                PlotPoint = PlotFunc.PlotPoints(j)
                                If PlotPoint.X * PlotFunc.ScaleFactorX > 0 Then
                                    If FirstPointFound Then
                                        If PlotPoint.X * PlotFunc.ScaleFactorX < MinPosXPos Then MinPosXPos = PlotPoint.X * PlotFunc.ScaleFactorX
                                    Else
                                        FirstPointFound = True
                                        MinPosXPos = PlotPoint.X * PlotFunc.ScaleFactorX
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' Did we find a positive number?
                    If FirstPointFound Then
                        MinX = MinPosXPos
                    Else
                        ' All values are less than or equal to zero?? so set 1-10 log range for minimum
                        MinX = 1
                        ' With no positive X at all, the axis falls back to 1 to 10, which
                        ' replaces any user maximum too.
                        MaxX = 10
                    End If
                End If
            End If
        End If
        ' Raising the minimum for a log axis can leave it above the maximum. The data maximum is
        ' then used if it reaches the new minimum; otherwise the range collapses to the single
        ' value MinX.
        If MaxX < MinX Then
            If MaxXPos >= MinX Then
                MaxX = MaxXPos
            Else
                MaxX = MinX
            End If
        End If

        ' Same for Y
        If NoUserY Then
            MinY = MinYPos
            MaxY = MaxYPos
            UserY = False
        Else
            MinY = m_YAxis.Min
            MaxY = m_YAxis.Max
            UserY = True
        End If

        ' Same log handling as for X. MinPosXPos is reused here to hold the smallest positive Y.
        If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
            If MinY <= 0 Then
                If MinYPos > 0 Then
                    MinY = MinYPos
                Else
                    ' Scan again looking for a min positive number
                    FirstPointFound = False
                    For i = 0 To PlotFunction.Count - 1
                        PlotFunc = Me.PlotFunction(i)
                        ' If function is alive and visible
                        If PlotFunc.Alive And PlotFunc.Visible Then
                            For j = 0 To PlotFunc.PlotPoints.Count - 1
                                PlotPoint = PlotFunc.PlotPoints(j)
                                If PlotPoint.Y * PlotFunc.ScaleFactorY > 0 Then
                                    If FirstPointFound Then
                                        If PlotPoint.Y * PlotFunc.ScaleFactorY < MinPosXPos Then MinPosXPos = PlotPoint.Y * PlotFunc.ScaleFactorY
                                    Else
                                        FirstPointFound = True
                                        MinPosXPos = PlotPoint.Y * PlotFunc.ScaleFactorY
                                    End If
                                End If
                            Next
                        End If
                    Next
                    If FirstPointFound Then
                        MinY = MinPosXPos
                    Else
                        ' All values are less than or equal to zero?? so set 1-10 log range for minimum
                        MinY = 1
                        MaxY = 10
                    End If
                End If
            End If
        End If

        If MaxY < MinY Then
            If MaxYPos >= MinY Then
                MaxY = MaxYPos
            Else
                MaxY = MinY
            End If
        End If
        If m_IsZoomed Then
            'Don't zoom outside the plot range - only larger than the min data
            If m_XAxis.ZoomMin > MinX Then MinX = m_XAxis.ZoomMin
            If m_XAxis.ZoomMax < MaxX Then MaxX = m_XAxis.ZoomMax
            If m_YAxis.ZoomMin > MinY Then MinY = m_YAxis.ZoomMin
            If m_YAxis.ZoomMax < MaxY Then MaxY = m_YAxis.ZoomMax
            ' While zoomed, the returned ranges end up equal to the axis zoom limits, whatever the
            ' data span.
            MinX = m_XAxis.ZoomMin
            MaxX = m_XAxis.ZoomMax
            MinY = m_YAxis.ZoomMin
            MaxY = m_YAxis.ZoomMax
        End If

        Return True
    End Function

    ''' <summary>
    ''' Chooses the tick start, count and step for a linear axis. With User set or while zoomed, the
    ''' given range is divided evenly so the ticks land exactly on both ends. Otherwise the step is
    ''' rounded up to a value from the zeros table times a power of ten, and the start is pulled
    ''' down to a multiple of that step. Always returns True.
    ''' </summary>
    Private Function ScaleAxisLinear(ByVal User As Boolean, ByVal MinValue As Double, ByVal MaxValue As Double, ByVal Axis As cGraphAxis, ByVal g As Graphics, ByVal PlotRect As Rectangle, ByVal IsXAxis As Boolean, ByRef StartValue As Double, ByRef NumberIncrements As Integer, ByRef Increment As Double) As Boolean
        ' Scale an axis linearly
        Dim IndexedMagnitude As Integer
        Dim MinMagnitude As Double
        Dim Multiplier As Double
        ' Entry 0 is never read because the searches run over entries 1 to 11. Entry 11 is 10, so
        ' the search always finds a value at least as large as a positive increment.
        Dim zeros() As Double = {0.0, 1.0, 1.2, 1.5, 2.0, 2.5, 3.0, 4.0, 5.0, 6.0, 8.0, 10.0}
        Dim Counter As Integer
        Dim TestSize As System.Drawing.SizeF
        Dim SizeIncrement As Integer
        Const LabelMargin As Double = 0.5 ' include a percentage between each label - 50% with 1-2-5-10 increments

        ' Set lowest significant magnitude
        MinMagnitude = 0.0000000001

        NumberIncrements = Axis.NumberIncrementsDesired
        If NumberIncrements < 1 Then NumberIncrements = 1

        ' Need to ensure the tickmarks are not too close to read
        TestSize = g.MeasureString("0.00", Axis.AxisScaleFont)
        ' Caps the tick count so labels do not crowd. On X each tick is given one width of "0.00",
        ' and on Y one and a half text heights. A 300-pixel-high plot with 14-pixel text allows at
        ' most 300 / 21, rounded to 14 ticks.
        If IsXAxis Then
            SizeIncrement = CInt(PlotRect.Width / TestSize.Width)
        Else
            SizeIncrement = CInt(PlotRect.Height / ((1 + LabelMargin) * TestSize.Height))
        End If
        If SizeIncrement < 1 Then SizeIncrement = 1
        If NumberIncrements > SizeIncrement Then NumberIncrements = SizeIncrement

        If User Or m_IsZoomed Then
            StartValue = MinValue
            Increment = (MaxValue - MinValue) / NumberIncrements
        Else
            StartValue = MinValue
            Multiplier = 1.0
            ' A range narrower than MinMagnitude keeps Multiplier at 1.0, so flat data gets a unit
            ' step that starts at the integer at or below the value.
            If (MaxValue - MinValue) >= MinMagnitude Then
                Increment = (MaxValue - MinValue) / NumberIncrements
                ' Int floors, so steps below one get a negative power. An increment of 0.146 has a
                ' Log10 of -0.84, giving a power of -1, candidates from 0.12 to 1.0, and a chosen
                ' step of 0.15.
                IndexedMagnitude = Int(Log10(Increment))
                For Counter = 1 To 11
                    Multiplier = zeros(Counter) * 10 ^ IndexedMagnitude
                    If Multiplier >= Increment Then Exit For ' Always use a larger increment to fit within the axis range
                Next Counter
            End If
            Increment = Multiplier
            ' StartValue becomes the largest multiple of the step at or below MinValue. For
            ' example, 3.2 with a step of 1.5 gives 3.0, and -0.4 with a step of 0.5 gives -0.5.
            IndexedMagnitude = Int(CSng(MinValue / Increment))
            StartValue = Increment * IndexedMagnitude

            ' Compute revised increment based on revised start value
            If (MaxValue - MinValue) >= MinMagnitude Then
                ' The step is searched again over the wider span from the new start to MaxValue.
                ' Example with min 3.2, max 9.7 and five increments: 1.3 rounds to 1.5 and the
                ' start becomes 3.0. Then 6.7 / 5 = 1.34 still gives 1.5, so the axis runs from
                ' 3.0 to 10.5.
                Increment = (MaxValue - StartValue) / NumberIncrements
                IndexedMagnitude = Int(Log10(Increment))
                For Counter = 1 To 11
                    Multiplier = zeros(Counter) * 10 ^ IndexedMagnitude
                    ' The tolerance of one millionth of the data range lets a candidate that falls
                    ' short only by rounding noise be taken, instead of jumping to the next larger
                    ' step.
                    If Multiplier >= Increment - 0.000001 * (MaxValue - MinValue) Then Exit For ' Always use a larger increment to fit within the axis range
                Next Counter
            End If
            Increment = Multiplier
            IndexedMagnitude = Int(CSng(MinValue / Increment))
            StartValue = Increment * IndexedMagnitude
        End If
        'Return the starting increment
        Return True
    End Function

    ''' <summary>
    ''' Picks an exponent that is a multiple of 3 for the axis label, plus a format string with the
    ''' matching number of decimals. Positive and negative exponents are both moved down to a
    ''' multiple of 3. Always returns True.
    ''' </summary>
    Private Function GetAxisExponent(ByVal MinValue As Double, ByVal MaxValue As Double, ByVal MaxDigits As Integer, ByRef Exponent As Integer, ByRef NumDecimals As Integer, ByRef FormatString As String) As Boolean
        ' Based on maximum and minimum axis parameters, determine the exponent to display at the end of the axis
        Dim NumDigits As Integer
        Dim AbsMax As Double
        Dim MinMagnitude As Double

        ' Set lowest significant magnitude
        MinMagnitude = 0.00000000000000000001
        ' Default is zero exponent
        Exponent = 0

        ' Need at least 3 digits (extra digit for rounding and 1 for decimal)
        If MaxDigits < 3 Then MaxDigits = 3
        ' Initially assume no decimals will be required
        NumDecimals = MaxDigits - 1
        ' Get largest of max and min
        AbsMax = Abs(MaxValue)
        If AbsMax < Abs(MinValue) Then AbsMax = Abs(MinValue)
        ' Magnitudes below 1e-20, such as an all-zero axis, keep exponent 0 and the full MaxDigits
        ' - 1 decimals.
        If AbsMax < MinMagnitude Then
            'if the axis values are all zeros we don't need to adjust the number of digits
        Else
            ' Get exponent of largest number
            Exponent = Int(Log10(AbsMax))
            ' Test for rounding up of exponent
            Exponent = Int(Log10(AbsMax + 5 * 10 ^ (Exponent - MaxDigits)))

            ' Worked examples with MaxDigits 4. A value of 12345 gives exponent 4, reduced to 3,
            ' with 2 decimals ("0.00", shown as 12.35). A value of 0.042 gives exponent -2, pushed
            ' to -3, with 2 decimals (42.00). The rounding test above moves 999.96 to exponent 3
            ' because 999.96 + 0.05 reaches 1000.
            If Exponent <> 0 Then
                If Exponent > 0 Then
                    ' Get remainder 
                    NumDigits = Exponent Mod 3
                    ' Adjust to nearest 10**3
                    Exponent = Exponent - NumDigits
                End If
                If Exponent < 0 Then
                    ' Get nearest 10**3
                    Exponent = -Exponent
                    ' Get remainder
                    NumDigits = Exponent Mod 3
                    ' For negative exponents the shift is the distance down to the next multiple
                    ' of 3. For example, -2 moves 1 further to -3, and -4 moves 2 further to -6.
                    If NumDigits <> 0 Then NumDigits = 3 - NumDigits
                    ' Adjust to nearest 10**3
                    Exponent = -Exponent - NumDigits
                End If
                ' Adjust number of decimals 
                NumDecimals = NumDecimals - NumDigits
            End If
        End If
        ' Default format
        FormatString = "0."
        ' NumDecimals is at least MaxDigits - 3 and so never negative. With 0 decimals this loop
        ' adds nothing and the format stays "0.".
        For NumDigits = 1 To NumDecimals
            FormatString = FormatString + "0"
        Next

        Return True
    End Function

#End Region

#Region " External Drawing Functions "

#Region " Export To EMF "

    Public Sub SaveEMF(ByVal filename As String)
        SaveEMF(filename, m_PicBox.Width, m_PicBox.Height)
    End Sub

    ''' <summary>
    ''' Records the chart into an EMF file. The throwaway PictureBox exists only to supply the
    ''' reference device context for the metafile.
    ''' </summary>
    Public Sub SaveEMF(ByVal filename As String, ByVal WidthInPixels As Integer, ByVal HeightInPixels As Integer)
        Dim picBox As New PictureBox() 'dummy picbox to get HDC
        picBox.Width = WidthInPixels
        picBox.Height = HeightInPixels
        Dim g As Graphics = picBox.CreateGraphics()
        Dim hdc As System.IntPtr = g.GetHdc()
        Try

            'Create the metafile.
            Dim emf As New Imaging.Metafile(filename, hdc)

            'Draw to the metafile
            m_CurrentMetaFileGraphics = Drawing.Graphics.FromImage(emf)
            DrawToUserGraphics(m_CurrentMetaFileGraphics, 0, 0, WidthInPixels, HeightInPixels)
            ' The metafile Graphics is disposed before the metafile so the recorded drawing is
            ' complete when the file closes. The HDC is released only after both, because g cannot be
            ' drawn with while it holds the HDC.
            m_CurrentMetaFileGraphics.Dispose()
            emf.Dispose()
        Finally
            g.ReleaseHdc(hdc)
            g.Dispose()
            picBox.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Redirects one DrawBackgroundBitmap pass to the caller's Graphics, using the given box origin
    ''' and size. The flag is set only for that call, but the Graphics reference stays stored in
    ''' m_UserGraphics afterwards.
    ''' </summary>
    Public Sub DrawToUserGraphics(ByRef g As Graphics, ByVal picBoxX As Integer, ByVal picBoxY As Integer, ByVal picBoxWidth As Integer, ByVal picBoxHeight As Integer)

        'save the graphics and picbox variables
        m_UserGraphics = g
        m_UserGraphicsPicBoxX = picBoxX
        m_UserGraphicsPicBoxY = picBoxY
        m_UserGraphicsPicBoxWidth = picBoxWidth
        m_UserGraphicsPicBoxHeight = picBoxHeight

        m_IsDrawingToUserGraphics = True

        DrawBackgroundBitmap()

        m_IsDrawingToUserGraphics = False


    End Sub

    Public Sub DrawBackgroundBitmapDirect()
        ' This is called when the graph background should not be replaced but another graph user line is to be drawn 
        ' This will redraw the background bitmap which may be in MDI form then pass the control's Backgroundimage into the bitmap
        DrawBackgroundBitmap()
        ' The PictureBox is given a clone, so later redraws of m_BackgroundBitmap do not change
        ' the displayed image until this is called again.
        Dim oldImage As Image = m_PicBox.BackgroundImage
        m_PicBox.BackgroundImage = m_BackgroundBitmap.Clone
        If oldImage IsNot Nothing AndAlso oldImage IsNot m_BackgroundBitmap Then oldImage.Dispose()
    End Sub
    ''' <summary>
    ''' The PictureBox gets a clone, so it holds its own copy separate from InPic.
    ''' </summary>
    Public Sub ReplaceBackgroundBitmapDirect(ByVal InPic As Bitmap)
        ' This is called when a new background bitmap is to be used by graph 
        Dim oldImage As Image = m_PicBox.BackgroundImage
        m_PicBox.BackgroundImage = InPic.Clone
        If oldImage IsNot Nothing AndAlso oldImage IsNot m_BackgroundBitmap AndAlso oldImage IsNot InPic Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Sizes are in pixels and only the converted centre is tested. A shape whose centre is inside
    ''' the plot area is drawn whole, even where it runs over the border, and one whose centre is
    ''' outside is not drawn. Nothing is drawn when the coordinates cannot be converted to pixels.
    ''' </summary>
    Public Sub ExternalDrawRectangle(ByVal g As Graphics, ByVal pen As Pen, ByVal xcenter As Double, ByVal ycenter As Double, ByVal width As Integer, ByVal height As Integer)
        'Draw a rectangle with specified (x, y) center and width/height (in pixels)
        Dim xScreen As Double
        Dim yScreen As Double
        If SetMousePixelsFromCoordinates(xcenter, ycenter, xScreen, yScreen) = False Then Exit Sub
        Dim upperLeftX As Integer = CInt(xScreen - width / 2.0)
        Dim upperLeftY As Integer = CInt(yScreen - height / 2.0)

        ' The centre is rebuilt from the rounded corner, so it may differ from xScreen by up to
        ' half a pixel. width / 2 is a Double and is converted implicitly to Integer for this
        ' call.
        If IsPointInPlotRectangle(upperLeftX + width / 2, upperLeftY + height / 2) Then
            g.DrawRectangle(pen, upperLeftX, upperLeftY, width, height)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same centre-only test as ExternalDrawRectangle.
    ''' </summary>
    Public Sub ExternalFillRectangle(ByVal g As Graphics, ByVal brush As Brush, ByVal xcenter As Double, ByVal ycenter As Double, ByVal width As Integer, ByVal height As Integer)
        'Fill a rectangle with specified (x, y) center and width/height (in pixels)
        Dim xScreen As Double
        Dim yScreen As Double
        If SetMousePixelsFromCoordinates(xcenter, ycenter, xScreen, yScreen) = False Then Exit Sub
        Dim upperLeftX As Integer = CInt(xScreen - width / 2.0)
        Dim upperLeftY As Integer = CInt(yScreen - height / 2.0)

        If IsPointInPlotRectangle(upperLeftX + width / 2, upperLeftY + height / 2) Then
            g.FillRectangle(brush, upperLeftX, upperLeftY, width, height)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same centre-only test as ExternalDrawRectangle.
    ''' </summary>
    Public Sub ExternalDrawEllipse(ByVal g As Graphics, ByVal pen As Pen, ByVal xcenter As Double, ByVal ycenter As Double, ByVal width As Integer, ByVal height As Integer)
        'Draw an ellipse with specified (x, y) center and width/height (in pixels)
        Dim xScreen As Double
        Dim yScreen As Double
        If SetMousePixelsFromCoordinates(xcenter, ycenter, xScreen, yScreen) = False Then Exit Sub
        Dim upperLeftX As Integer = CInt(xScreen - width / 2.0)
        Dim upperLeftY As Integer = CInt(yScreen - height / 2.0)

        If IsPointInPlotRectangle(upperLeftX + width / 2, upperLeftY + height / 2) Then
            g.DrawEllipse(pen, upperLeftX, upperLeftY, width, height)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same centre-only test as ExternalDrawRectangle.
    ''' </summary>
    Public Sub ExternalFillEllipse(ByVal g As Graphics, ByVal brush As Brush, ByVal xcenter As Double, ByVal ycenter As Double, ByVal width As Integer, ByVal height As Integer)
        'Fill an ellipse with specified (x, y) center and width/height (in pixels)
        Dim xScreen As Double
        Dim yScreen As Double
        If SetMousePixelsFromCoordinates(xcenter, ycenter, xScreen, yScreen) = False Then Exit Sub
        Dim upperLeftX As Integer = CInt(xScreen - width / 2.0)
        Dim upperLeftY As Integer = CInt(yScreen - height / 2.0)

        If IsPointInPlotRectangle(upperLeftX + width / 2, upperLeftY + height / 2) Then
            g.FillEllipse(brush, upperLeftX, upperLeftY, width, height)
        End If
    End Sub

    ''' <summary>
    ''' Both ends are converted first, and if either conversion fails nothing is drawn. The segment
    ''' is then clipped to the plot rectangle instead of being tested by its centre.
    ''' </summary>
    Public Sub ExternalDrawLine(ByVal g As Graphics, ByVal pen As Pen, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        'Draw a line with specified (x, y) coordinates (clipped outside the plot screen rectangle)
        Dim xScreen1 As Double
        Dim yScreen1 As Double
        Dim xScreen2 As Double
        Dim yScreen2 As Double
        If SetMousePixelsFromCoordinates(x1, y1, xScreen1, yScreen1) = False Then Exit Sub
        If SetMousePixelsFromCoordinates(x2, y2, xScreen2, yScreen2) = False Then Exit Sub
        If ExternalDrawCheckBounds(xScreen1, yScreen1, xScreen2, yScreen2) Then
            g.DrawLine(pen, CInt(xScreen1), CInt(yScreen1), CInt(xScreen2), CInt(yScreen2))
        End If
    End Sub
    ''' <summary>
    ''' Width is the arm length along the head and Height its full spread, both in pixels. Only the
    ''' tip is converted from chart coordinates.
    ''' </summary>
    Public Sub ExternalDrawArrowHead(ByVal g As Graphics, ByVal pen As Pen, ByVal xc As Double, ByVal yc As Double, ByVal angle As Double, ByVal rectSizePixel As Rectangle)
        'Draw an arrowhead with its tip at (xc, yc), rotated by angle (degrees), with the length and height in pixels
        Dim xScreen, yScreen As Double
        If SetMousePixelsFromCoordinates(xc, yc, xScreen, yScreen) = False Then Exit Sub

        Dim tempdub As Double
        tempdub = (rectSizePixel.Y / 2)
        ' The half-height rounds up for odd heights, so a height of 7 puts the arm ends 4 pixels
        ' either side.
        If rectSizePixel.Height Mod 2 = 0 Then
            tempdub = (rectSizePixel.Height / 2)
        Else
            tempdub = (rectSizePixel.Height + 1) / 2
        End If
        Dim dub As Double
        dub = rectSizePixel.Width
        Dim ety1 As Double = tempdub
        Dim etx2 As Double = dub
        Dim ety2 As Double = -tempdub

        Dim y, x, angm, s, c As Double
        Dim dx1, dx2, dy1, dy2, x1f, y1f, x2f, y2f As Double
        Dim x1l, y1l, x2l, y2l As Double

        ' Convert to polar coordinates
        x = Math.Sqrt(dub ^ 2 + ety1 ^ 2)
        y = Math.Atan2(ety1, dub)

        ' Interpret the angle
        angm = angle * Math.PI / 180.0
        s = Math.Sin(angm)
        c = Math.Cos(angm)

        ' Rotate the first line
        dx1 = (dub * c + ety1 * s)
        dy1 = (-dub * s + ety1 * c)

        ' Rotate the second line
        dx2 = (etx2 * c + ety2 * s)
        dy2 = (-etx2 * s + ety2 * c)

        ' Convert back
        dx1 += xScreen
        dy1 += yScreen
        dx2 += xScreen
        dy2 += yScreen

        'draw the two lines

        x1f = xScreen
        y1f = yScreen
        x2f = dx1
        y2f = dy1
        ' Each arm is clipped on its own, so part of the head can still show when the tip lies
        ' outside the plot area.
        If ExternalDrawCheckBounds(x1f, y1f, x2f, y2f) Then g.DrawLine(pen, CInt(x1f), CInt(y1f), CInt(x2f), CInt(y2f))
        x1l = xScreen
        y1l = yScreen
        x2l = dx2
        y2l = dy2
        If ExternalDrawCheckBounds(x1l, y1l, x2l, y2l) Then g.DrawLine(pen, CInt(x1l), CInt(y1l), CInt(x2l), CInt(y2l))

    End Sub
    ''' <summary>
    ''' Edges count as inside, including X + Width and Y + Height. The Rectangle.Contains test in
    ''' the mouse-down handler excludes the right and bottom edges.
    ''' </summary>
    Public Function IsPointInPlotRectangle(ByVal xx As Integer, ByVal yy As Integer) As Boolean
        ' This checks if the supplied point is in the "active" region of the plot
        If xx < m_SavedPlotRectangle.X Then Return False
        If xx > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then Return False
        If yy < m_SavedPlotRectangle.Y Then Return False
        If yy > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Clips the segment to m_SavedPlotRectangle by rewriting its ends, which is why all four
    ''' coordinates are ByRef. It returns False when both ends lie beyond the same edge, and True
    ''' otherwise. The left and right edges are clipped first, so the top and bottom tests work on
    ''' the already shortened segment.
    ''' </summary>
    Private Function ExternalDrawCheckBounds(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Boolean
        'Check if any part of the line (x1, y1) to  (x2, y2) is in the plot area. 
        'If so, update (x1, y1) and (x2, y2) and return true.
        'Otherwise, return false.
        If x1 < m_SavedPlotRectangle.X Then
            If x2 < m_SavedPlotRectangle.X Then
                Return False
            Else
                ' Each of these divisions runs only when the two ends lie on opposite sides of the
                ' edge being tested, so its divisor is never zero. The moved coordinate is rounded
                ' with CInt to a whole pixel.
                y1 = CInt(y1 + (y2 - y1) * ((m_SavedPlotRectangle.X - x1) / (x2 - x1)))
                x1 = m_SavedPlotRectangle.X
            End If
        End If
        If x1 > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then
            If x2 > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then
                Return False
            Else
                y1 = CInt(y1 + (y2 - y1) * ((m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width - x1) / (x2 - x1)))
                x1 = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width
            End If
        End If
        If x2 < m_SavedPlotRectangle.X Then
            y2 = CInt(y1 + (y2 - y1) * ((m_SavedPlotRectangle.X - x1) / (x2 - x1)))
            x2 = m_SavedPlotRectangle.X
        End If
        If x2 > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then
            y2 = CInt(y1 + (y2 - y1) * ((m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width - x1) / (x2 - x1)))
            x2 = m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width
        End If

        If y1 > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then
            If y2 > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then
                Return False
            Else
                x1 = CInt(x1 + (x2 - x1) * ((m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - y1) / (y2 - y1)))
                y1 = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height
            End If
        End If
        If y1 < m_SavedPlotRectangle.Y Then
            If y2 < m_SavedPlotRectangle.Y Then
                Return False
            Else
                x1 = CInt(x1 + (x2 - x1) * ((m_SavedPlotRectangle.Y - y1) / (y2 - y1)))
                y1 = m_SavedPlotRectangle.Y
            End If
        End If
        If y2 > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then
            x2 = CInt(x1 + (x2 - x1) * ((m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height - y1) / (y2 - y1)))
            y2 = m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height
        End If
        If y2 < m_SavedPlotRectangle.Y Then
            x2 = CInt(x1 + (x2 - x1) * ((m_SavedPlotRectangle.Y - y1) / (y2 - y1)))
            y2 = m_SavedPlotRectangle.Y
        End If

        Return True

    End Function

#End Region

#End Region

#Region " MouseEvents "
    'This sub handles MouseDown events in the graph.
    Private Sub picBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_PicBox.MouseDown
        'If the properties grid is not visible, and the mouse is not over 
        'the property grid, hide the property grid
        Dim intIndex As Integer
        Dim XStringCoord As String = ""
        Dim YStringCoord As String = ""
        ' All mouse-down handling is skipped while m_HidePopupMenuAndPropertyGrids is set. The
        ' annotation branches read m_AnnotationItemType and m_AnnotationIndex, where an index
        ' below zero means no annotation is under the mouse.
        If Not m_HidePopupMenuAndPropertyGrids Then

            ' Is it the right mouse button?
            If e.Button = MouseButtons.Right Then
                'For text, right clicking brings up the edit form and not the popup menu - 
                'For all other annotation types, it should update the anchor point.
                If m_AnnotationItemType = eAnnotationDragItemType.Text And m_AnnotationIndex >= 0 Then
                    ' A text annotation opens its editor. Only otherwise are the hit rectangles,
                    ' the function snap and the popup menu tried, in that order.
                    EditAnnotationText()
                Else
                    ' Check first if it is inside an annotation arrow head / tail / text
                    If CheckRightClickInRectangles(e.X, e.Y) Then
                        ' Do nothing - this is handled inside the routine
                    ElseIf DoSnapForRightClick(e.X, e.Y, intIndex) Then
                        ' If snap occurred, then bring up the appearance form for the specific function
                        EditPlotFunctionAppearance(intIndex)
                    Else
                        'The menu can't be shown with the EventArgs from the MouseDown event so 
                        'I set the option parent to the Cursor.Position and 
                        'then display the menu using m_popupmenu.Show 
                        m_PopupMenu.Show(System.Windows.Forms.Cursor.Position)
                    End If
                End If

            ElseIf e.Button = MouseButtons.Left Then
                'If the mouse is over an annotation, start an annotation drag
                'Otherwise, if zoom and pan are enabled, start a zoom

                If m_AnnotationItemType <> eAnnotationDragItemType.None And m_AnnotationIndex >= 0 Then
                    ' Set dragging flag, mouse pointer and make a copy of the annotation
                    m_DoingAnnotationDrag = True
                    SetScreenMousePointer(Cursors.SizeAll)
                    ' The copy is taken before anything is moved, so the annotation as it was at
                    ' the press is kept for the whole drag.
                    m_SavedAnnotation = New cGraphAnnotation(Me.m_Annotation(m_AnnotationIndex))

                    Dim tempx As Double
                    Dim tempy As Double
                    GetMouseCoordinates(e.X, e.Y, tempx, tempy, XStringCoord, YStringCoord, True)

                    m_AnnotationDragX1 = tempx
                    m_AnnotationDragY1 = tempy

                    ' The start and current drag points are equal, so the drag begins at zero
                    ' offset.
                    m_AnnotationDragX2 = m_AnnotationDragX1
                    m_AnnotationDragY2 = m_AnnotationDragY1
                    With Me.m_Annotation(m_AnnotationIndex)
                        ' A free end is tracked from the clicked point, and every other item from
                        ' the annotation's text anchor.
                        If m_AnnotationItemType = eAnnotationDragItemType.FreeEnd Then
                            m_SavedAnnotationHorizontalCoordinate = tempx
                            m_SavedAnnotationVerticalCoordinate = tempy
                        Else
                            m_SavedAnnotationHorizontalCoordinate = .TextAnchorHorizontalCoordinate
                            m_SavedAnnotationVerticalCoordinate = .TextAnchorVerticalCoordinate
                        End If
                    End With
                Else
                    If m_ZoomAndPanAllowed Then
                        'Set zoom flags, mouse pointer and make a copy of the Y coordinate
                        m_DoingZoom = True
                        Dim tempx As Double
                        Dim tempy As Double
                        GetMouseCoordinates(e.X, e.Y, tempx, tempy, XStringCoord, YStringCoord, True)
                        ' Now set axis zoom ranges to a single point
                        m_XAxisSavedZoomMin = m_XAxis.ZoomMin
                        m_XAxisSavedZoomMax = m_XAxis.ZoomMax
                        m_YAxisSavedZoomMin = m_YAxis.ZoomMin
                        m_YAxisSavedZoomMax = m_YAxis.ZoomMax

                        m_XAxis.ZoomMin = tempx
                        m_XAxis.ZoomMax = tempx
                        m_YAxis.ZoomMin = tempy
                        m_YAxis.ZoomMax = tempy
                    End If
                End If

                ' MouseDown on left mouse button, but fire event if the
                ' cursor is within the plot area
                If m_MouseEventsActive Then
                    ' PlotArea_MouseDown is raised only for the left button, after any drag or
                    ' zoom has been started, and only inside the plot rectangle with its right and
                    ' bottom edges excluded.
                    Dim MousePoint As Point
                    Dim MouseIsInPlotRectangle As Boolean
                    Dim xmouse As Double
                    Dim ymouse As Double
                    MousePoint.X = e.X
                    MousePoint.Y = e.Y
                    MouseIsInPlotRectangle = m_SavedPlotRectangle.Contains(MousePoint)
                    If MouseIsInPlotRectangle Then
                        GetMouseCoordinates(e.X, e.Y, xmouse, ymouse, XStringCoord, YStringCoord, True)

                        RaiseEvent PlotArea_MouseDown(Me, xmouse, ymouse, XStringCoord, YStringCoord)
                    End If
                End If

            ElseIf e.Button = MouseButtons.Middle Then
                If m_ZoomAndPanAllowed Then
                    m_DoingPan = True
                    ' The pan cursor is built from the resource once and reused on later presses.
                    If m_PanCursor Is Nothing Then
                        Dim CursorBitmap As Byte() = My.Resources.miPan4
                        Dim MemoryStream As New MemoryStream(CursorBitmap)
                        m_PanCursor = New Cursor(MemoryStream)
                    End If
                    SetScreenMousePointer(m_PanCursor)
                    ' The pan start and end both take the press point, so the pan begins at zero
                    ' offset.
                    m_PanX1 = e.X
                    m_PanY1 = e.Y
                    m_PanX2 = e.X
                    m_PanY2 = e.Y
                End If
            End If
        End If
    End Sub
    'This sub handles the mouse leaving the plot area.
    Private Sub CheckMouseLeave()

        'The live updates where actually moving the mouse just a bit outside the plot area
        'For that show just clear the last coordinate position by using the MouseInPlotRect Boolean
        Dim pt As System.Drawing.Point
        Dim XStringCoord As String = ""
        Dim YStringCoord As String = ""

        ' Crosshair item 0 must exist. It is marked as outside the plot area before the
        ' coordinates and the event are produced.
        m_GraphCrossHairCollection.Item(0).InParentPlotArea = False

        ' Check if the mouse is currently in the plot area (or has just moved out)
        pt = m_PicBox.PointToClient(System.Windows.Forms.Cursor.Position)

        ' Clearing the flag stops picBox_MouseLeave from running this again until the flag is set
        ' once more.
        m_MouseInPlotArea = False


        Dim xmouse As Double
        Dim ymouse As Double
        GetMouseCoordinates(pt.X, pt.Y, xmouse, ymouse, XStringCoord, YStringCoord, True)

        If m_MouseEventsActive Then
            RaiseEvent PlotArea_MouseLeave(Me, xmouse, ymouse, XStringCoord, YStringCoord)
        End If

        'Refresh the graph. This is needed to remove cross-hairs.
        Dim x As Integer
        Dim y As Integer
        If m_GraphCrossHairCollection.Item(0).VisibleWhenMouseLeavesPlotArea Then
            ' The leave point is clamped onto the plot rectangle border, so a crosshair that stays
            ' visible sits at the edge where the mouse left.
            x = pt.X
            y = pt.Y
            'Might want to remove this if we refresh when the mouse is outside the plot area, 
            'but not on the border outside.
            If x > m_SavedPlotRectangle.Right Then x = m_SavedPlotRectangle.Right
            If x < m_SavedPlotRectangle.Left Then x = m_SavedPlotRectangle.Left
            If y > m_SavedPlotRectangle.Bottom Then y = m_SavedPlotRectangle.Bottom
            If y < m_SavedPlotRectangle.Top Then y = m_SavedPlotRectangle.Top

            With m_GraphCrossHairCollection.Item(0)
                GetMouseCoordinates(x, y, .CoordinateWhereMouseLeftPicBoxX, .CoordinateWhereMouseLeftPicBoxY, XStringCoord, YStringCoord, True)
            End With
        End If
        ' Redraws this graph and every graph with delegated crosshairs, so the crosshairs drawn in
        ' all of them are removed.
        DrawForegroundBitmap()
        DrawNow(False, False)

        Dim indx As Integer
        If m_GraphsWithDelegateCrossHairs IsNot Nothing Then
            For indx = 0 To m_GraphsWithDelegateCrossHairs.Count - 1
                m_GraphsWithDelegateCrossHairs.Item(indx).DrawForegroundBitmap()
                m_GraphsWithDelegateCrossHairs.Item(indx).DrawNow(False, False)
            Next
        End If

    End Sub

    'This sub handles MouseLeave events in the graph. 
    Private Sub picBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PicBox.MouseLeave
        ' The coordinate label is cleared on every leave. The plot-area leave handling runs only
        ' if the mouse was last inside the plot area.
        If m_LblCoordinates IsNot Nothing Then
            m_LblCoordinates.Text = ""
        End If
        If m_MouseInPlotArea Then CheckMouseLeave()
    End Sub


#End Region

End Class
