Option Compare Text
Public Structure sEDSDXSObject
    Public SectObjID As String
    Public ObjectType As String
    Public ShapeType As RALDARENBeamSectionTypes
    Public DimX, DimY, DimD As Double
    Public NBars As Integer
    Public NBarsX As Integer
    Public NBarsY As Integer
    Public BarTheta As Double
    Public Cover As Double
    Public BarSpacing As Double
    Public RefPoint As sPoint3D
    Public LineBars() As sEDLineBars
    Public PointBars() As sEDPointBar
    Public CornerBarSize As String
    Public EdgeBarSize As String
    Public Area As sPolygon2D
    Public Point As sPoint2D
    Public Line As sLine2D

    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim sm As Integer = 10
        Dim lm As Integer = 10
        ReDim LineBars(sm)
        ReDim PointBars(lm)
        Dim lineBarNum As Integer = 0
        Dim pointBarNum As Integer = 0
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "SectObjID" : SectObjID = inFile.ValString
                Case "ObjectType" : ObjectType = inFile.ValString
                Case "ShapeType" : ShapeType = [Enum].Parse(GetType(RALDARENBeamSectionTypes), inFile.ValString)
                Case "RefPoint" : RefPoint = New sPoint3D(inFile.AttributesDouble(","))
                Case "NBars" : NBars = inFile.ValInteger
                Case "NBarsX" : NBarsX = inFile.ValInteger
                Case "NBarsY" : NBarsY = inFile.ValInteger
                Case "BarTheta" : BarTheta = inFile.ValDouble
                Case "Cover" : Cover = inFile.ValDouble
                Case "BarSpacing" : BarSpacing = inFile.ValDouble
                Case "CornerBarSize" : CornerBarSize = inFile.ValString
                Case "EdgeBarSize" : EdgeBarSize = inFile.ValString
                Case "EdgeBars"
                    lineBarNum += 1
                    If lineBarNum > LineBars.GetUpperBound(0) Then
                        ReDim Preserve LineBars(lineBarNum + 10)
                    End If
                    LineBars(lineBarNum) = New sEDLineBars(inFile.AttributesPairString(","))
                Case "CornerBars"
                    pointBarNum += 1
                    If pointBarNum > PointBars.GetUpperBound(0) Then
                        ReDim Preserve PointBars(pointBarNum + 10)
                    End If
                    PointBars(pointBarNum) = New sEDPointBar(inFile.AttributesPairString(","))
                Case "EDSDArea" : Area = ReadAreaObjectFromXML(inFile, inFile.TagTextEnd)
                Case "EDSDLine" : Line = ReadLineObjectFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve LineBars(lineBarNum)
                    ReDim Preserve PointBars(pointBarNum)
                    GenearteAreasForStdShapes()
                    Exit Do
            End Select
        Loop
    End Function
    Private Function ReadAreaObjectFromXML(inFile As cXMLFile, inEndTag As String) As sPolygon2D
        Dim pointActual As Integer = 10
        Dim pg As New sPolygon2D(pointActual)
        pointActual = 0
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Point3D"
                    pointActual += 1
                    If pointActual > pg.Points.Count Then
                        ReDim Preserve pg.Points.Points(pointActual + 10)
                    End If
                    pg.Points(pointActual) = New sPoint2D(inFile.AttributesDouble(","))
                Case inEndTag
                    ReDim Preserve pg.Points.Points(pointActual)
                    Return pg
            End Select
        Loop
    End Function

    Private Function ReadLineObjectFromXML(inFile As cXMLFile, inEndTag As String) As sLine2D
        Dim pointActual = 0
        Dim ln As sLine2D
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Point3D"
                    pointActual += 1
                    If pointActual = 1 Then ln.Pt1 = New sPoint2D(inFile.AttributesDouble(","))
                    If pointActual = 2 Then ln.Pt2 = New sPoint2D(inFile.AttributesDouble(","))
                Case inEndTag
                    Return ln
            End Select
        Loop
    End Function

    Private Sub GenearteAreasForStdShapes()
        Select Case ShapeType
            Case RALDARENBeamSectionTypes.Rectangular
                Dim r As New sRectangle2D(-DimX / 2, -DimY / 2, DimX, DimY)
                Area = New sPolygon2D(r)
                Const s As Integer = 4
                If EdgeBarSize <> "" Then
                    ReDim LineBars(s)
                    Dim ddx As Double = DimX / (NBarsX + 1)
                    Dim ddy As Double = DimY / (NBarsY + 1)
                    LineBars(1) = New sEDLineBars(EdgeBarSize, ddx, Cover)
                    LineBars(2) = New sEDLineBars(EdgeBarSize, ddy, Cover)
                    LineBars(3) = New sEDLineBars(EdgeBarSize, ddx, Cover)
                    LineBars(4) = New sEDLineBars(EdgeBarSize, ddy, Cover)
                End If
                If CornerBarSize <> "" Then
                    ReDim PointBars(s)
                    For i As Integer = 1 To s
                        PointBars(i) = New sEDPointBar(CornerBarSize)
                    Next
                End If
            Case RALDARENBeamSectionTypes.Circular
        End Select
    End Sub
    Public Function GenerateRebarCallsInPlanWithinPolygon(inPg As sPolygon2D) As sLineDotCalls
        Dim LineDotCalls As sLineDotCalls
        If Me.LineBars Is Nothing = False Then
            Dim pg As sPolygon2D = Me.Area.Duplicate
            pg.ClosePolygon()
            Dim zCallPos As Double = -9
            Dim linesToCall As Integer = Me.LineBars.GetUpperBound(0)
            Dim lines As sLines2D = pg.GetLines
            Dim availableLines As Integer = lines.Count

            Dim bnds As New sBounds2D(0)
            lines.UpdateBounds(bnds)
            Dim callingLines As Integer = Math.Min(availableLines, linesToCall)


            If callingLines > 0 Then
                LineDotCalls = New sLineDotCalls(callingLines)
                Dim callCount As Integer = 0
                For lineNum As Integer = 1 To callingLines
                    'get a line offset from the edge 
                    Dim ln As sLine2D = lines(lineNum)
                    Dim angle As Double = ln.AngleDeg
                    Dim pt1 As sPoint2D = ln.Pt1
                    Dim spg As sPolygon2D = inPg.Duplicate
                    spg.Move(-pt1.X, -pt1.Y)
                    spg.Rotate(angle)

                    ln.Move(-pt1.X, -pt1.Y)
                    ln.Rotate(angle)
                    ln.Move(0, Me.LineBars(lineNum).Cover)
                    Dim clippedLines As sLines2D = spg.ClipLine(ln)
                    If clippedLines.Count > 0 Then
                        ln = clippedLines.Lines(1)

                        Dim pts As New sPoints2D(0)
                        If ln.Length > Me.LineBars(lineNum).Spacing * 2 And Me.LineBars(lineNum).Desig <> "" Then
                            callCount += 1
                            pts = ln.GetPointsAlongLength(Me.LineBars(lineNum).Spacing, True)
                            Dim barDesig As String = Me.LineBars(lineNum).Desig
                            barDesig = cApp.RebarSet.FindMatchingDesig(barDesig)
                            Dim d As Double = cApp.RebarSet.Dia(barDesig)
                            Dim ptCount As Integer = pts.Count
                            For i As Integer = 1 To ptCount
                                pts.Points(i).Dia = d
                            Next
                            Dim extentCall As New sCallOut2D(barDesig) With {.COType = CallOutTypes.TwoDotCall}
                            extentCall.Points = New sPoints2D(4)
                            extentCall.Points.Points(1) = pts.Points(1)
                            extentCall.Points.Points(2) = pts.Points(ptCount)
                            extentCall.Points.Points(3) = pts.Points(1)
                            extentCall.Points.Points(4) = pts.Points(ptCount)
                            extentCall.Points.Points(3).Move(0, zCallPos)
                            extentCall.Points.Points(4).Move(0, zCallPos)
                            extentCall.PointsGlobal = True
                            extentCall.TextPt.RefPoint = New sPoint2D((pts.Points(1).X + pts.Points(ptCount).X) / 2, zCallPos + zCallPos)
                            pts.Rotate(-angle)
                            pts.Move(pt1.X, pt1.Y)
                            extentCall.Rotate(-angle)
                            extentCall.Move(pt1.X, pt1.Y)
                            LineDotCalls.Items(callCount).Dots = pts
                            LineDotCalls.Items(callCount).CallOut = extentCall

                        End If
                    End If
                Next lineNum
                If callCount < callingLines Then
                    ReDim Preserve LineDotCalls.Items(callCount)
                End If

                Dim pt As sPoints2D = pg.Points
                linesToCall = pt.Count - 1
                availableLines = Me.PointBars.GetUpperBound(0)
                callingLines = Math.Min(availableLines, linesToCall)
                If callingLines > 0 Then


                    For pointNum As Integer = 1 To callingLines
                        If Me.PointBars(pointNum).Desig <> "" Then
                            Dim lnPrev As Integer
                            If pointNum = 1 Then
                                lnPrev = lines.Count
                            Else
                                lnPrev = pointNum - 1
                            End If

                            Dim ln As sLine2D = lines(pointNum)
                            Dim lnLast As sLine2D = lines(lnPrev)

                            Dim ptTest As sPoint2D = ln.Pt1
                            Dim aTest As Double = ln.AngleDeg
                            ln.Move(-ptTest.X, -ptTest.Y)
                            ln.Rotate(aTest)
                            lnLast.Move(-ptTest.X, -ptTest.Y)
                            lnLast.Rotate(aTest)
                            Dim expand As Double = Me.LineBars(pointNum).Cover + 0.5
                            ln = ln.GetOffsetLine(expand)
                            expand = Me.LineBars(lnPrev).Cover + 0.5
                            ln = lnLast.GetOffsetLine(expand)
                            Dim offPts As New sPoints2D(1)
                            Dim intPt() As sPoint2D
                            If ln.CheckIntersectionWithLine(lnLast, intPt) <> 0 Then
                                offPts.Points(1) = New sPoint2D(Me.LineBars(pointNum).Cover, Me.LineBars(pointNum).Cover)
                            Else
                                offPts.Points(1) = intPt(1)
                            End If
                            Dim barDesig As String = Me.PointBars(pointNum).Desig
                            barDesig = cApp.RebarSet.FindMatchingDesig(barDesig)
                            Dim d As Double = cApp.RebarSet.Dia(barDesig)
                            offPts.Points(1).Dia = d
                            Dim typCall As New sCallOut2D(barDesig, offPts.Points(1).X, offPts.Points(1).Y, -zCallPos / 2, zCallPos / 2)
                            offPts.Rotate(-aTest)
                            offPts.Move(ptTest.X, ptTest.Y)
                            typCall.Rotate(-aTest)
                            typCall.Move(ptTest.X, ptTest.Y)

                            If inPg.CheckPointInside(offPts.Points(1)) = True Then
                                callCount += 1
                                ReDim Preserve LineDotCalls.Items(callCount)
                                LineDotCalls.Items(callCount).Dots = offPts
                                LineDotCalls.Items(callCount).CallOut = typCall

                            End If
                        End If
                    Next pointNum
                End If
            End If
        End If
        Return LineDotCalls
    End Function

    Public Function GenerateRebarCallsInElevationWithinPlanPolygon(inPg As sPolygon2D, inQuad As sEDWallDetQuad, inYBar As Double) As sLineDotCalls
        Dim LineDotCalls As sLineDotCalls
        If Me.LineBars Is Nothing = False Then
            Dim pg As sPolygon2D = Me.Area.Duplicate
            pg.ClosePolygon()
            Dim linesToCall As Integer = Me.LineBars.GetUpperBound(0)
            Dim lines As sLines2D = pg.GetLines
            Dim availableLines As Integer = lines.Count
            Dim callingLines As Integer = Math.Min(availableLines, linesToCall)

            If callingLines > 0 Then
                LineDotCalls = New sLineDotCalls(0)
                Dim elevLines As New sLines2D(callingLines)
                Dim callCount As Integer = 0
                For lineNum As Integer = 1 To callingLines
                    'get a line offset from the edge 
                    Dim ln As sLine2D = lines(lineNum)
                    Dim angle As Double = ln.AngleDeg
                    Dim pt1 As sPoint2D = ln.Pt1
                    Dim spg As sPolygon2D = inPg.Duplicate
                    spg.Move(-pt1.X, -pt1.Y)
                    spg.Rotate(angle)

                    ln.Move(-pt1.X, -pt1.Y)
                    ln.Rotate(angle)
                    ln.Move(0, Me.LineBars(lineNum).Cover)
                    Dim clippedLines As sLines2D = spg.ClipLine(ln)
                    If clippedLines.Count > 0 Then
                        ln = clippedLines.Lines(1)


                        Dim pts As New sPoints2D(0)
                        If ln.Length > Me.LineBars(lineNum).Spacing * 2 And Me.LineBars(lineNum).Desig <> "" Then
                            callCount += 1
                            pts = ln.GetPointsAlongLength(Me.LineBars(lineNum).Spacing, True)
                            Dim barDesig As String = Me.LineBars(lineNum).Desig
                            barDesig = cApp.RebarSet.FindMatchingDesig(barDesig)
                            Dim d As Double = cApp.RebarSet.Dia(barDesig)
                            Dim ptCount As Integer = pts.Count
                            Dim sp As Double = Me.LineBars(lineNum).Spacing

                            barDesig = barDesig & " @ " & cApp.WorkUnits.ConvertUnitAndFormatNumber(sp, DataTypes.RebarSpacing)
                            Dim nbLn As New sLine2D(pts.Points(1), pts.Points(ptCount))
                            nbLn.IDName = barDesig


                            elevLines.Lines(callCount) = nbLn

                        End If
                    End If
                Next lineNum
                If callCount > 0 Then
                    Const lenTC As Double = 24
                    Const callPos As Double = 0.4
                    Dim zoffset As Double = 0

                    Dim b As New sBounds2D(0)
                    Dim width, height As Double
                    Dim localOrigin As New sPoint2D(0.5, 0)
                    Dim ptA, ptB, ptC As Double
                    Dim eLn As sLine2D
                    Dim zCall As Double
                    Dim typCall As New sCallOut2D("")
                    Dim ticTocLines As New sPolyLines2D(0)
                    inQuad.Quad.UpdateBounds(b)
                    height = b.Height
                    zCall = height * callPos
                    If inQuad.Edges(WallEdgeLocations.Above).EdgeType = WallPanelEdgeTypes.Junction Then zoffset = lenTC
                    Select Case callCount
                        Case 1
                            eLn = elevLines.Lines(1)
                            width = eLn.Length
                            ptA = elevLines.Lines(1).Pt1.X
                            ptB = elevLines.Lines(1).Pt1.X + width * (1 - inYBar)
                            ptC = elevLines.Lines(1).Pt2.X

                            typCall.COType = CallOutTypes.ExtentWithDots
                            typCall.Points = New sPoints2D(3)
                            typCall.Points.Points(1) = New sPoint2D(ptA, zCall)
                            typCall.Points.Points(2) = New sPoint2D(ptC, zCall)
                            typCall.Points.Points(3) = New sPoint2D(ptB, zCall)
                            typCall.PointsGlobal = True
                            typCall.TextOffset = localOrigin
                            ReDim Preserve ticTocLines.PLines(1)
                            ticTocLines.PLines(1) = New sPolyLine2D(New sLine2D(ptB, 3, ptA, height - 3 + zoffset))
                            ticTocLines.PLines(1).Tag = "NF"
                            ReDim LineDotCalls.Items(1)
                            LineDotCalls.Items(1).Lines = ticTocLines
                            LineDotCalls.Items(1).CallOut = typCall

                        Case 2
                            Dim nextLine As String
                            If elevLines.Lines(1).IDName = elevLines.Lines(2).IDName Then

                                nextLine = elevLines.Lines(1).IDName
                            Else
                                nextLine = elevLines.Lines(1).IDName & "," & elevLines.Lines(2).IDName
                            End If
                            width = Math.Max(elevLines.Lines(1).Length, elevLines.Lines(2).Length)
                            ptA = Math.Min(elevLines.Lines(1).Pt1.X, elevLines.Lines(2).Pt1.X)
                            ptB = ptA + width * (1 - inYBar)
                            ptC = ptA + width

                            typCall.TextPt.Text = nextLine
                            typCall.COType = CallOutTypes.ExtentWithDots
                            typCall.Points = New sPoints2D(4)
                            typCall.Points.Points(1) = New sPoint2D(ptA, zCall)
                            typCall.Points.Points(2) = New sPoint2D(ptC, zCall)
                            typCall.Points.Points(3) = New sPoint2D(ptB, zCall)
                            typCall.Points.Points(4) = New sPoint2D(ptB + 6, zCall)
                            typCall.PointsGlobal = True
                            typCall.TextOffset = localOrigin
                            ReDim Preserve ticTocLines.PLines(2)
                            ticTocLines.PLines(1) = New sPolyLine2D(New sLine2D(ptB, 3, ptB, height - 3 + zoffset))
                            ticTocLines.PLines(2) = New sPolyLine2D(New sLine2D(ptB + 6, 3, ptB + 6, height - 3 + zoffset))
                            ticTocLines.PLines(1).Tag = "NF"
                            ticTocLines.PLines(2).Tag = "FF"
                            ReDim LineDotCalls.Items(1)
                            LineDotCalls.Items(1).Lines = ticTocLines
                            LineDotCalls.Items(1).CallOut = typCall
                    End Select
                End If
            End If

        End If
        Return LineDotCalls
    End Function

End Structure

Public Structure sEDSDSection
    Public LocalRefPoint As sPoint3D
    Public XSObjCount As Integer
    Public XSObjects() As sEDSDXSObject
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim lXSO As Integer = 10
        Dim xsoCount As Integer = 0
        ReDim XSObjects(lXSO)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "LocalRefPt" : LocalRefPoint = New sPoint3D(inFile.AttributesDouble(","))
                Case "EDSDXSObject"
                    xsoCount += 1
                    If xsoCount > XSObjects.GetUpperBound(0) Then
                        ReDim Preserve XSObjects(xsoCount + 10)
                    End If
                    XSObjects(xsoCount) = New sEDSDXSObject
                    XSObjects(xsoCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    XSObjCount = xsoCount

                    ReDim Preserve XSObjects(xsoCount)
                    Exit Do
            End Select
        Loop
    End Function
    Public Sub UpdateBounds(ByRef inB As sBounds2D)
    End Sub

    Public Function GenerateRebarCallsInPlanWithinPolygon(inPg As sPolygon2D) As sLineDotCalls
        Dim LineDotCalls As New sLineDotCalls(0)
        For i = 1 To XSObjCount
            LineDotCalls.Add(XSObjects(i).GenerateRebarCallsInPlanWithinPolygon(inPg))
        Next i
        Return LineDotCalls
    End Function

    Public Function GenerateRebarCallsInElevationWithinPlanPolygon(inPg As sPolygon2D, inQuad As sEDWallDetQuad, inYBar As Double) As sLineDotCalls
        Dim LineDotCalls As New sLineDotCalls(0)
        For i = 1 To XSObjCount
            LineDotCalls.Add(XSObjects(i).GenerateRebarCallsInElevationWithinPlanPolygon(inPg, inQuad, inYBar))
        Next
        Return LineDotCalls
    End Function
End Structure
