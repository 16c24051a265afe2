' Builds a stepped colour legend that maps numbers to colours, and draws arrowheads at line ends.
' sColorScaleSet fills a 1-based colour table in its constructor. SetScaleRange must then spread
' reference values over that table before the value lookups give graded results. sArrowHead is
' filled from positional strings, attribute pairs or code, writes itself back as attributes, and
' Draw2D lays the chosen shape around a device point through a temporary transform on the
' Graphics.
Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Drawing2D

Public Structure sColorScaleSet

    ''' <summary>
    ''' Slot 0 is never filled, so the upper bound equals the number of colours.
    ''' </summary>
    Private myColors() As sColorRGB

    ''' <summary>
    ''' Walks magenta, red, orange, yellow, green and cyan, then ends at dark blue, with n =
    ''' inColorSteps interpolated entries in most runs and 2n in the orange-to-yellow and
    ''' cyan-to-blue runs. That gives 7 + 8n entries, which exactly fill the array; for example, n =
    ''' 2 gives 23 entries, and the red run sets B to 170, then 85. gCnt is a Short, so inColorSteps
    ''' must stay below 16384.
    ''' </summary>
    Sub New(inColorSteps As Integer)
        Dim i As Short
        Dim colorCnt As Short
        Dim gCnt As Short
        Dim offCnt As Short = 4

        colorCnt = inColorSteps
        gCnt = inColorSteps * 2
        ReDim myColors(7 + 8 * colorCnt)

        i = 1
        myColors(i).R = 200
        myColors(i).G = 0
        myColors(i).B = 200
        i += 1

        For offCnt = 1 To colorCnt
            myColors(i).R = 255
            myColors(i).G = 0
            ' Dividing by colorCnt + 1 keeps every step strictly between its two anchors, so no
            ' step repeats an anchor colour.
            myColors(i).B = CInt(255 - 255 * offCnt / (colorCnt + 1))
            i += 1
        Next
        myColors(i).R = 255
        myColors(i).G = 0
        myColors(i).B = 0
        i += 1

        For offCnt = 1 To colorCnt
            myColors(i).R = 255
            myColors(i).G = CInt(0 + 127 * offCnt / (colorCnt + 1))
            myColors(i).B = 0
            i += 1
        Next
        myColors(i).R = 255
        myColors(i).G = 127
        myColors(i).B = 0
        i += 1

        For offCnt = 1 To gCnt
            myColors(i).R = 255
            ' With n = 2 this run sets G to 152, 177, 203 and 228; it tops out at 127 + 126, so it
            ' never reaches the yellow anchor's 255.
            myColors(i).G = CInt(127 + 126 * offCnt / (gCnt + 1))
            myColors(i).B = 0
            i += 1
        Next
        myColors(i).R = 255
        myColors(i).G = 255
        myColors(i).B = 0
        i += 1

        For offCnt = 1 To colorCnt
            myColors(i).R = CInt(255 - 255 * offCnt / (colorCnt + 1))
            myColors(i).G = 255
            myColors(i).B = 0
            i += 1
        Next
        myColors(i).R = 0
        myColors(i).G = 255
        myColors(i).B = 0
        i += 1

        For offCnt = 1 To colorCnt
            myColors(i).R = 0
            myColors(i).G = 255
            myColors(i).B = CInt(0 + 255 * offCnt / (colorCnt + 1))
            i += 1
        Next
        myColors(i).R = 0
        myColors(i).G = 255
        myColors(i).B = 255
        i += 1

        For offCnt = 1 To gCnt
            myColors(i).R = 0
            myColors(i).G = CInt(255 - 255 * offCnt / (gCnt + 1))
            myColors(i).B = 255
            i += 1
        Next
        myColors(i).R = 0
        myColors(i).G = 0
        myColors(i).B = 187
    End Sub

    Public Function Count() As Integer
        Count = myColors.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' Each RefVal becomes the lower edge of its band: inc = range / count, and entry i gets min +
    ''' (i - 1) * inc, so the last band starts one step below inMaxVal. For example, 23 colours over
    ''' 0 to 23 give RefVals 0 to 22.
    ''' </summary>
    Public Sub SetScaleRange(inMinVal As Double, inMaxVal As Double)
        Dim cnt As Integer = Count()
        Dim inc As Double = (inMaxVal - inMinVal) / cnt
        For i As Integer = 1 To cnt
            myColors(i).RefVal = inMinVal + (i - 1) * inc
        Next
    End Sub

    ''' <summary>
    ''' An index outside 1 to Count leaves the result at the default, empty Color.
    ''' </summary>
    Public Function GetColor(inIndex As Integer) As Color
        Dim cnt As Integer = Count()
        If inIndex >= 1 And inIndex <= cnt Then
            GetColor = myColors(inIndex).GetColor()
        End If
    End Function

    ''' <summary>
    ''' A value at or below the first RefVal takes the first colour, and a value at or above the
    ''' last takes the last colour. Between them, the first entry whose RefVal exceeds the value
    ''' wins: with RefVals 0, 1, 2, 3 and so on, both 1.5 and exactly 1 return entry 3. Before
    ''' SetScaleRange every RefVal is 0, so any positive value gets the last colour.
    ''' </summary>
    Public Function GetColor(inValue As Double) As Color
        Dim cnt As Integer = Count()

        If inValue <= myColors(1).RefVal Then
            GetColor = myColors(1).GetColor
        ElseIf inValue >= myColors(cnt).RefVal Then
            GetColor = myColors(cnt).GetColor
        Else
            For i As Integer = 1 To cnt
                If myColors(i).RefVal > inValue Then
                    GetColor = myColors(i).GetColor
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Runs the same band search as the value-based GetColor, so the index it returns always
    ''' matches the colour returned for the same value.
    ''' </summary>
    Public Function GetColorIndex(inValue As Double) As Integer
        Dim cnt As Integer = Count()

        If inValue <= myColors(1).RefVal Then
            GetColorIndex = 1
        ElseIf inValue >= myColors(cnt).RefVal Then
            GetColorIndex = cnt
        Else
            For i As Integer = 1 To cnt
                If myColors(i).RefVal > inValue Then
                    GetColorIndex = i
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' An index out of range returns 0.
    ''' </summary>
    Public Function GetRefValue(inIndex As Integer) As Double
        Dim cnt As Integer = Count()
        If inIndex >= 1 And inIndex <= cnt Then
            GetRefValue = myColors(inIndex).RefVal
        End If
    End Function

    ''' <summary>
    ''' Every entry the constructor writes keeps R, G and B within 0 to 255, as Color.FromArgb
    ''' requires.
    ''' </summary>
    Private Structure sColorRGB
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim RefVal As Double

        Public Function GetColor() As Color
            GetColor = Color.FromArgb(R, G, B)
        End Function

    End Structure

End Structure

Public Structure sArrowHead
    Dim HeadType As ArrowHeadTypes
    Dim Filled As Boolean
    Dim ScaleX As Double
    Dim ScaleY As Double
    Dim ShowLeader As Boolean
    Public Alive As Boolean

    Sub New(inType As ArrowHeadTypes)
        HeadType = inType
        Filled = True
        ScaleX = 1
        ScaleY = 1
        ShowLeader = True
        Alive = True
    End Sub

    Sub New(inType As ArrowHeadTypes, inSx As Double, inSy As Double)
        HeadType = inType
        Filled = True
        ScaleX = inSx
        ScaleY = inSy
        ShowLeader = True
        Alive = True
    End Sub

    ''' <summary>
    ''' Reads inVars(1) to inVars(5) by position and ignores slot 0. With a shorter array the later
    ''' fields keep their structure defaults, so ScaleX and ScaleY stay 0 and Filled and ShowLeader
    ''' stay False. HeadType takes a numeric string directly, then an enum name, then falls back to
    ''' Triangle.
    ''' </summary>
    Sub New(inVars() As String)
        Dim count As Double = inVars.GetUpperBound(0)

        Try
            If count > 0 Then HeadType = inVars(1)
        Catch ex As Exception
            Try
                HeadType = CInt([Enum].Parse(GetType(ArrowHeadTypes), inVars(1)))
            Catch ex2 As Exception
                HeadType = ArrowHeadTypes.Triangle
            End Try
        End Try
        If count > 1 Then Filled = inVars(2)
        If count > 2 Then ScaleX = cApp.CorrectForRegionalDecimal(inVars(3))
        If count > 3 Then ScaleY = cApp.CorrectForRegionalDecimal(inVars(4))
        If count > 4 Then ShowLeader = inVars(5)

        Alive = True

    End Sub

    ''' <summary>
    ''' Looks up the same names that WriteToXML writes. A missing or unparsable HeadType becomes
    ''' Triangle, and a missing Filled, Sx, Sy or Leader gives False, 1, 1 or True.
    ''' </summary>
    Public Function FromAttrPairList(inList() As String)
        Try
            Dim ids As String = cXMLFile.FindStrAttrFromPairList(inList, "HeadType", "Arial")
            HeadType = CInt([Enum].Parse(GetType(ArrowHeadTypes), ids))
        Catch ex As Exception
            HeadType = ArrowHeadTypes.Triangle
        End Try
        Filled = cXMLFile.FindBoolAttrFromPairList(inList, "Filled", False)
        ScaleX = cXMLFile.FindDblAttrFromPairList(inList, "Sx", 1)
        ScaleY = cXMLFile.FindDblAttrFromPairList(inList, "Sy", 1)
        ShowLeader = cXMLFile.FindBoolAttrFromPairList(inList, "Leader", True)
        Alive = True
    End Function

    Public Function WriteToXML(inTag As String, ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, New String() {"HeadType", HeadType.ToString, "Filled", Filled.ToString,
                                  "Sx", ScaleX.ToString, "Sy", ScaleY.ToString, "Leader", ShowLeader.ToString})

    End Function

    ''' <summary>
    ''' Builds the head in a local frame with the tip at the origin and the body toward +X, then
    ''' draws it through a translate-and-rotate transform. inAngle is in degrees, as Matrix.Rotate
    ''' expects. The matrix has no scale, so the head keeps one device size at any zoom.
    ''' </summary>
    Public Function Draw2D(ByRef inPaper As Graphics, inViewer As cGraphicViewerGDI, ByRef InPoint As sPoint2D, ByRef isLeftSide As Boolean, ByRef inAngle As Double, ByRef inColor As Color, inPen As Pen, inBrush As Brush)
        Dim cnt As Integer
        Dim i As Integer

        Dim myline As sLines2D
        Dim myPolygon As sPoints2D
        Dim myHeadPts As sPoints2D

        If HeadType = ArrowHeadTypes.None Then Exit Function

        ' With cnt still 0, these arrays have upper bound 0, so the UBound checks below find
        ' nothing for head types that do not fill them.
        ReDim myline.Lines(cnt)
        ReDim myPolygon.Points(cnt)

        Dim heightScale As Double = ScaleY * cApp.GetBasicArrowSize
        Dim widScale As Double = ScaleX * cApp.GetBasicArrowSize


        ' Full-length heads reach 1.5 widScale back from the tip, and the Short variants reach
        ' half that. For example, a basic size of 10 with both scales at 1 puts a Triangle's base
        ' at x = 15, with corners at y = -5 and 5.
        Dim baseAdjustBack As Double = 1.5

        ' Tick, Slash, BackSlash and Square are centred on the point. The half barbs, Simple heads
        ' and triangles start at the tip. Circle has no case here and is drawn after the polygons.
        Select Case HeadType
            Case ArrowHeadTypes.Tick
                cnt = 1
                ReDim myline.Lines(cnt)
                myline.Lines(cnt) = New sLine2D(0, -0.5 * heightScale, 0, 0.5 * heightScale)
            Case ArrowHeadTypes.Slash
                cnt = 1
                ReDim myline.Lines(cnt)
                myline.Lines(cnt) = New sLine2D(0.5 * widScale, -0.5 * heightScale, -0.5 * widScale, 0.5 * heightScale)
            Case ArrowHeadTypes.BackSlash
                cnt = 1
                ReDim myline.Lines(cnt)
                myline.Lines(cnt) = New sLine2D(-0.5 * widScale, -0.5 * heightScale, 0.5 * widScale, 0.5 * heightScale)
            Case ArrowHeadTypes.HalfUp
                cnt = 1
                ReDim myline.Lines(cnt)
                myline.Lines(cnt) = New sLine2D(0, 0, 0.75 * widScale, 0.75 * heightScale)
            Case ArrowHeadTypes.HalfDn
                cnt = 1
                ReDim myline.Lines(cnt)
                myline.Lines(cnt) = New sLine2D(0, 0, 0.75 * widScale, -0.75 * heightScale)
            Case ArrowHeadTypes.Simple
                ' Simple heads are open polylines kept out of myPolygon, so they are stroked and
                ' never filled.
                cnt = 3
                ReDim myHeadPts.Points(cnt)
                myHeadPts.Points(1) = New sPoint2D(widScale * baseAdjustBack, -0.5 * heightScale)
                myHeadPts.Points(2) = New sPoint2D(0, 0)
                myHeadPts.Points(3) = New sPoint2D(widScale * baseAdjustBack, 0.5 * heightScale)
            Case ArrowHeadTypes.SimpleShort
                cnt = 3
                ReDim myHeadPts.Points(cnt)
                myHeadPts.Points(1) = New sPoint2D(0.5 * widScale * baseAdjustBack, -0.5 * heightScale)
                myHeadPts.Points(2) = New sPoint2D(0, 0)
                myHeadPts.Points(3) = New sPoint2D(0.5 * widScale * baseAdjustBack, 0.5 * heightScale)
            Case ArrowHeadTypes.Parallel
                cnt = 2
                ReDim myline.Lines(cnt)
                myline.Lines(1) = New sLine2D(0, -0.5 * heightScale, widScale, -0.5 * heightScale)
                myline.Lines(2) = New sLine2D(0, 0.5 * heightScale, widScale, 0.5 * heightScale)
            Case ArrowHeadTypes.Square
                cnt = 4
                ReDim myPolygon.Points(cnt)
                myPolygon.Points(1) = New sPoint2D(-widScale * 0.5, -0.5 * heightScale)
                myPolygon.Points(2) = New sPoint2D(-widScale * 0.5, 0.5 * heightScale)
                myPolygon.Points(3) = New sPoint2D(widScale * 0.5, 0.5 * heightScale)
                myPolygon.Points(4) = New sPoint2D(widScale * 0.5, -0.5 * heightScale)
            Case ArrowHeadTypes.Triangle
                cnt = 3
                ReDim myPolygon.Points(cnt)
                myPolygon.Points(1) = New sPoint2D(0, 0)
                myPolygon.Points(2) = New sPoint2D(widScale * baseAdjustBack, -0.5 * heightScale)
                myPolygon.Points(3) = New sPoint2D(widScale * baseAdjustBack, 0.5 * heightScale)
            Case ArrowHeadTypes.TriangleShort
                cnt = 3
                ReDim myPolygon.Points(cnt)
                myPolygon.Points(1) = New sPoint2D(0, 0)
                myPolygon.Points(2) = New sPoint2D(0.5 * widScale * baseAdjustBack, -0.5 * heightScale)
                myPolygon.Points(3) = New sPoint2D(0.5 * widScale * baseAdjustBack, 0.5 * heightScale)
        End Select

        ' Setting Transform replaces any transform inPaper already had, and ResetTransform at the
        ' end leaves identity rather than that earlier transform.
        Dim myPt As PointF = inViewer.DevicePointFromPoint2D(InPoint)
        Dim myM As New System.Drawing.Drawing2D.Matrix
        myM.Translate(myPt.X, myPt.Y)
        myM.Rotate(CSng(inAngle))
        inPaper.Transform = myM
        myM.Dispose()

        If isLeftSide = False Then
            myline.Rotate(-1, 0)
            myPolygon.Rotate(-1, 0)
            myHeadPts.Rotate(-1, 0)
        End If

        If myHeadPts.Count > 0 Then
            inPaper.DrawLines(inPen, myHeadPts.PointsF)
        Else
            cnt = UBound(myline.Lines)
            For i = 1 To cnt
                With myline.Lines(i)
                    inPaper.DrawLine(inPen, .Pt1F, .Pt2F)
                End With
            Next
        End If

        If UBound(myPolygon.Points) > 0 Then
            ' The fill goes first so that the outline stays visible over it.
            If Filled Then inPaper.FillPolygon(inBrush, myPolygon.PointsF)
            inPaper.DrawPolygon(inPen, myPolygon.PointsF)
        End If

        ' widScale is the diameter and the circle is centred on the point; ScaleY has no effect on
        ' it.
        If HeadType = ArrowHeadTypes.Circle Then
            Dim diam As Single = CSng(widScale)
            Dim rect As New RectangleF(-diam / 2, -diam / 2, diam, diam)
            If Filled Then inPaper.FillEllipse(inBrush, rect)
            inPaper.DrawEllipse(inPen, rect)
        End If
        inPaper.ResetTransform()

    End Function

End Structure
