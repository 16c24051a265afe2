Option Compare Text
''' <summary>
''' group calls are different from the in plan calls
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendonCallGroup
    ''' <summary>
    ''' An array of tendon shapes in a call
    ''' </summary>
    ''' <remarks></remarks>
    Public Tendons As sSDTendons
    ''' <summary>
    ''' Generate the call in plan for the group:
    ''' A new call is produced for each actual group call.  Distances
    ''' between tendons in the same call in plan must be below the maxima given by
    ''' the inMaxDist value.
    ''' </summary>
    ''' <param name="inMaxDist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTendonCalls(ByVal inMaxDist As Double) As sSDTendonCallsInPlan
        Dim numTendons As Integer = Me.Tendons.Count()
        Dim outCalls As New sSDTendonCallsInPlan
        ' Two or more tendons are split by run and spacing, one tendon forms a single call, and
        ' zero tendons return an empty collection.
        If (numTendons > 1) Then
            'angle to local plane if rotated.
            Dim rotationAngle As Double = 0.0

            'first rotate to set up the group into one rough
            'plane.
            'set up the lines:
            Dim CLLines As New sLines2D(numTendons)
            Dim iCount As Integer
            For indT As Integer = 1 To numTendons
                'use the ind as the 'id' for this tendon:
                Dim tmpLine As sLine2D = Me.Tendons.Items(indT).GetCLine2D()
                ' Tag keeps the 1-based index into Me.Tendons so lines can be mapped back after
                ' sorting.
                tmpLine.Tag = indT.ToString
                rotationAngle += tmpLine.AngleDeg()
                CLLines.Lines(indT) = tmpLine
            Next
            'the avg angle of the group:
            rotationAngle = rotationAngle / numTendons

            Dim xLine As sLine2D = Me.Tendons.Items(1).GetCLine2D()
            Dim moveX As Double = xLine.Pt1.X
            Dim moveY As Double = xLine.Pt1.Y

            'unrotate the lines
            CLLines.Move(-moveX, -moveY)
            CLLines.Rotate(rotationAngle)

            ' Tendons whose start X lies within 36 of a run point belong to that run.
            Dim minRunDist As Double = 36.0

            'each tendon line is a point
            Dim CLPt As New sPoints2D(numTendons)
            For i As Integer = 1 To numTendons
                CLPt(i) = New sPoint2D(CLLines(i).Pt1.X, 0.0)
            Next
            'evaluate the points:
            CLPt.RemoveDuplicates(minRunDist)
            CLPt.SortByCordinate("X", False)
            iCount = CLPt.Count
            'build up the call in plan data structure
            Dim ptTdnCount(iCount) As String

            'for each call, assign to the appropriate group shapes.
            For i As Integer = 1 To iCount
                'for each line (tendon), see if the current point is near:
                For j As Integer = 1 To numTendons
                    'if the start point of the line is near this point:
                    If Math.Abs(CLLines(j).Pt1.X - CLPt(i).X) < minRunDist Then
                        ' The leading comma leaves split element 0 empty; the reading loop starts
                        ' at 1.
                        ptTdnCount(i) = ptTdnCount(i) & "," + CLLines(j).Tag
                    End If
                Next

            Next


            'get all of the vertical lines assigned to this call
            'maximum line length differences:
            Dim LengDelta As Double = 60.0

            'set the max dist between a vertical line(not connected to the horizontal system):
            'set the max distance between lines in the same vertical call:
            For i As Integer = 1 To iCount
                'this point is not vacant:
                If (ptTdnCount(i)) <> "" Then
                    'now get the original tendon line numbers.
                    'the original line index is in the 'tag' :
                    Dim sTdn() As String = ptTdnCount(i).Split(",".ToCharArray())
                    Dim tdnCount As Integer = sTdn.GetUpperBound(0)
                    Dim sLVert As New sLines2D(tdnCount)

                    For j As Integer = 1 To sTdn.GetUpperBound(0)
                        Dim tdnIndex As Integer = CInt(sTdn(j))
                        sLVert(j) = CLLines(tdnIndex)
                    Next

                    'sort in the y direction
                    sLVert.SortByMidPOint("Y", False)

                    'line index:
                    Dim copyId As Integer = 1
                    Dim sCopy(copyId) As String
                    Dim startIndex As Integer = 2
                    Dim startY As Double = sLVert(1).GetMidPoint().Y
                    Dim startLeng As Double = sLVert(1).Length()
                    sCopy(copyId) = "1"

                    ' A tendon joins the current call when its midpoint Y is within inMaxDist of
                    ' the previous member and its length is within 60 of the call's first member.
                    ' Because startY follows each member but startLeng does not, Ys 0, 25, 50, 90
                    ' with inMaxDist 30 give {0,25,50} and {90}.
                    For j As Integer = startIndex To sLVert.Count

                        Dim cY As Double = sLVert(j).GetMidPoint().Y
                        Dim cLeng As Double = sLVert(j).Length()

                        'if we need to set a new line:
                        If (Math.Abs(cY - startY) < inMaxDist And
                            Math.Abs(cLeng - startLeng) < LengDelta) Then

                            'add to the old pair:
                            sCopy(copyId) = sCopy(copyId) & "," & j.ToString
                            startY = sLVert(j).GetMidPoint().Y
                        Else
                            'generate a new string:
                            copyId += 1
                            ReDim Preserve sCopy(copyId)
                            sCopy(copyId) = j.ToString
                            startY = sLVert(j).GetMidPoint().Y
                            startLeng = sLVert(j).Length()
                        End If

                    Next

                    'store the values for this line segment:
                    For l As Integer = 1 To copyId
                        'store as a composite line

                        If sCopy(l) <> "" Then
                            ' sCopy entries have no leading comma, so elements start at 0 here.
                            Dim sTdn1() As String = sCopy(l).Split(",".ToCharArray())
                            Dim ind As Integer = sTdn1.GetUpperBound(0)
                            Dim sLVert1 As New sLines2D(ind + 1)
                            For count As Integer = 0 To ind
                                Dim bigIndex As Integer = CInt(sTdn1(count))
                                sLVert1(count + 1) = sLVert(bigIndex)

                            Next
                            'call in plan caption data
                            'bounds of this line:
                            Dim lBound As New sBounds2D(0.0)
                            sLVert1.UpdateBounds(lBound)
                            Dim SingleCall As New sSDTendonCallInPlan()
                            SingleCall.Tendons = New sSDTendons(ind + 1)
                            For count As Integer = 0 To ind
                                Dim ack1 As Integer = CInt(sTdn1(count))
                                ' Tag maps the sorted line back to its Me.Tendons index.
                                Dim ack2 As Integer = CInt(sLVert(ack1).Tag)
                                SingleCall.Tendons.Items(count + 1) = Me.Tendons(ack2)
                            Next

                            ' Picks the entry about 30% along the call; CInt rounds half to even.
                            ' With 5 tendons CInt(1.5) = 2 picks the third, and with 1 tendon it
                            ' picks element 0. The result is always in range.
                            Dim indCLine As Integer = CInt((ind + 1) * 0.3)
                            Dim indCL As Integer = CInt(sTdn1(indCLine))
                            Dim indRight As Integer = CInt(sTdn1(0))
                            Dim indLeft As Integer = CInt(sTdn1(ind))
                            SingleCall.CLine = sLVert(indCL)
                            ' Element 0 is the first line after sorting and element ind the last,
                            ' so YLeft + YRight spans the whole call. For example, Ys 0, 10, 20,
                            ' 30, 40 give 20 + 20.
                            SingleCall.YLeft = Math.Abs(sLVert(indCL).GetMidPoint().Y - sLVert(indLeft).GetMidPoint().Y)
                            SingleCall.YRight = Math.Abs(sLVert(indRight).GetMidPoint().Y - sLVert(indCL).GetMidPoint().Y)
                            'get a reference tendon only needs the centerline position
                            SingleCall.RefTendon = Me.Tendons(CInt(sLVert(indCL).Tag))

                            'move and store the subgroup line back to the original
                            'position:
                            SingleCall.CLine.Rotate(-rotationAngle)
                            SingleCall.CLine.Move(xLine.Pt1.X, xLine.Pt1.Y)
                            'store the call:
                            outCalls.Add(SingleCall)
                        End If
                    Next
                End If
            Next


        ElseIf numTendons = 1 Then
            ' just set out items to this one
            Dim SingleCall As New sSDTendonCallInPlan
            SingleCall.Tendons = New sSDTendons(numTendons)
            SingleCall.Tendons.Items(numTendons) = Me.Tendons(numTendons)
            SingleCall.CLine = Me.Tendons(numTendons).GetCLine2D()
            ' Zero width routes GetForceCaption to its single-tendon branch.
            SingleCall.YLeft = 0.0
            SingleCall.YRight = 0.0
            SingleCall.RefTendon = Me.Tendons(1)
            outCalls.Add(SingleCall)
        End If

        Return outCalls
    End Function

End Structure
