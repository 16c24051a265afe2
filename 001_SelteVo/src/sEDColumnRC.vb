Option Compare Text

Imports ZENLELIX.MathUtils

''' <summary>
''' A RC Column in the Framing View
''' </summary>
''' <remarks></remarks>
Public Structure sEDColumnRC
    Implements IComparable

    Public ModelID As Integer
    Public IDName As String 'STable ID

    Public Caption As String
    Public StoryID As Integer 'the bottom story for this COlumn

    Public CLine As sLine3D 'the center line of the column; bottom and top in Z
    Public DesignPts As sEDRCColDesignPoints 'the simplified design forces at elevation common for XS Rebars
    Public RebarLayout As sEDXSRebarLayout 'bar layout for XS
    Public MatProps As sMatPropRC 'concrete and steel properties
    Public XSection As sSDBeamXS

    Public EleBarExts As sRebarExtents 'the Longitudinal bars, in Elevation space, nose at 0 origin to right.
    Public TieBarExts As sRebarExtents 'the ties are along the center line, at right angle.
    Public XSAngle As Double 'the angle of XSection desitn, Rotation about z, 0 ~  +X +

    Private myTiePlines As sPolyLines2D 'dynamic, used to graph tie curves
    Private myPointCalls As sLineDotCalls

    Public TransBarCapMid As String
    Public TransBarCapEnds As String


    Public Function ZOffset() As Double
        Return CLine.Pt1.Z
    End Function

    Public Function Height() As Double
        ' Absolute value, so the height does not depend on which end point is lower.
        Return Math.Abs(CLine.Pt2.Z - CLine.Pt1.Z)
    End Function

    Public Function GetTiePlines() As sPolyLines2D
        Return myTiePlines
    End Function

    Public Function GetRebarCalls() As sLineDotCalls
        Return myPointCalls
    End Function


    Public Function GetEleBarCalloutCaption() As String
        Dim i As Integer
        Dim sDias As String = ""
        Dim sMarks As String = ""
        Dim sLocs As String = ""
        Dim c As Integer = EleBarExts.Count

        ' The three lists run in parallel, one entry per bar, each ending with "|". For example,
        ' two bars give "A|B|". No bars gives empty lists.
        For i = 1 To c
            sDias &= EleBarExts.Items(i).BarDesig & "|"
            sMarks &= EleBarExts.Items(i).BarMark & "|"
            sLocs &= EleBarExts.Items(i).BarPlace.ToString & "|"
        Next
        Return cAppDet.GenerateRebarCall(sMarks, sDias, sLocs, "|")
    End Function

    Public Function ToSDRCColumn() As sSDRCColumn
        ' The plan centre comes from the bottom point, and Location is always Below.
        Return New sSDRCColumn With {.Center = CLine.Pt1.ToPoint2D, .Height = Height, .Location = WallColLocationTypes.Below, _
                                     .XSection = XSection}
    End Function


    Public Function GetPolygonsInPlan() As sPolygons2D
        Dim aPolys As sPolygons2D
        aPolys = XSection.GetPolygons(True)
        ' Section polygons are shifted to the column start in plan.
        aPolys.Move(CLine.Pt1.X, CLine.Pt1.Y)
        Return aPolys
    End Function

    ''' <summary>
    ''' The column start is moved into the line's local frame, then rotated by the line angle. It is
    ''' drawn only when 0 &lt;= X &lt;= line length and -half depth &lt;= Y &lt;= view depth.
    ''' Otherwise the empty set made here is returned.
    ''' </summary>
    Public Function GetPolygonsInElevation(inLine As sLine2D, inViewDepth As Double) As sPolygons2D
        Dim dgX As Double
        Dim pt0 As sPoint2D
        Dim dL As Double
        Dim aPolys As sPolygons2D
        Dim dHY As Double

        aPolys = New sPolygons2D(0)
        dgX = inLine.AngleDeg
        pt0 = CLine.Pt1.ToPoint2D 'the start of the column
        dL = inLine.Length
        'first, see if this column is within the bounds of the line
        pt0.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        pt0.Rotate(dgX)

        dHY = XSection.Depth / 2
        ' The test uses the column centre, so the X range applies to the centre, not to the faces.
        If pt0.X >= 0 And pt0.X <= dL Then
            If pt0.Y >= -dHY And pt0.Y <= inViewDepth Then
                'ok, we have to render it in Elevation space
                Select Case XSection.SectionType
                    Case RALDARENBeamSectionTypes.Circular
                        'use a rectangular paint, not circular
                        Dim sbX As sBounds2D
                        aPolys = GetPolygonsInPlan()
                        sbX = New sBounds2D(0)
                        aPolys.UpdateBounds(sbX)
                        ' Circular sections are drawn as their bounding rectangle. The array is
                        ' used 1-based, so the rectangle goes in slot 1.
                        aPolys.Polygons = New sPolygon2D(1) {}
                        aPolys.Polygons(1) = New sPolygon2D(sbX.ToRectangle)
                    Case Else
                        aPolys = GetPolygonsInPlan()
                End Select
                If aPolys.Count > 0 Then
                    aPolys.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
                    aPolys.Rotate(dgX)
                    'Remove any part of the polygon that is beyond the beam end (line), or beyond the depth
                    Dim aX As sPoints2D = aPolys.Polygons(1).GetVisiblePointsOnXAxis()
                    Dim c As Integer = aX.Count
                    ' c visible points make c - 1 strips, each from 0 to the column height. For
                    ' example, 3 points give 2 strips.
                    If c > 1 Then
                        ReDim aPolys.Polygons(c - 1)
                        'we have beyond two segments
                        Dim j As Integer
                        For j = 1 To c - 1
                            aPolys.Polygons(j).MakeFromLineAlongX(New sLine2D(aX.Points(j), aX.Points(j + 1)), 0, Height, False)
                        Next
                    End If
                End If
            End If
        End If
        Return aPolys
    End Function


    Public Function GenerateBarsInXS() As FunctionResponse
        Dim iCnt As Integer
        Dim iD0 As Double

        Dim dCvr As Double
        dCvr = MatProps.CoverB
        ' A cover under 1 is treated as unset. Both the local value and MatProps.CoverB become
        ' 1.5.
        If dCvr < 1 Then
            dCvr = 1.5 'default
            MatProps.CoverB = 1.5
        End If
        ' The cover default above is written back to MatProps even when this check fails and NotOK
        ' is returned.
        If RebarLayout.XBarList <> "" And RebarLayout.YBarList <> "" Then
            'ok we have the basic inputs for top and bottom bar lists

            Dim dD0 As Double 'first location from center
            Dim d0, dY0 As Double
            Dim sTieRCT As sRectangle2D
            sTieRCT = XSection.GetStirrupRect(dCvr, dCvr, dCvr)
            iCnt = 1 'how many tie curves?
            myTiePlines = New sPolyLines2D(iCnt) 'one layer of ties only
            myPointCalls = New sLineDotCalls
            d0 = 0.5 'the dia
            ' dD0 is the face-to-bar-centre offset. With cover 1.5, dD0 = 2.0, so a 16 by 20
            ' section gives a circular bar diameter of 16 - 4 = 12.
            dD0 = dCvr + d0 'the radius of the Mess

            ' The caption has the form designation@spacing, with spacing converted to working
            ' units.
            RebarLayout.TransBarsMid = GetTransBarDesig("Mid") & "@" & cApp.WorkUnits.ConvertUnitAndFormatNumber(GetTransBarSpacing("Mid"), DataTypes.RebarSpacing)
            RebarLayout.TransBarsEnd = GetTransBarDesig("End") & "@" & cApp.WorkUnits.ConvertUnitAndFormatNumber(GetTransBarSpacing("End"), DataTypes.RebarSpacing)

            Select Case XSection.SectionType
                Case RALDARENBeamSectionTypes.Rectangular
                    dY0 = XSection.BotB 'the width, or dimension only top width is shorter
                    iD0 = XSection.Depth 'always the depth

                    ' Option Compare Text makes this test case-insensitive, so "circular" also
                    ' selects the circular layout. The XML tag cases in ReadFromXML compare the
                    ' same way.
                    If RebarLayout.BarPattern = "Circular" Then  'circular bar layout around center
                        'the bars are circular, xs is rectangual
                        Dim dF As Double
                        dF = Math.Min(dY0, iD0) - (2 * dD0)
                        RebarLayout.PointBars = GenerateCircularRebarLayout(dF, RebarLayout.TotalBars)
                        iD0 = Math.Min(sTieRCT.Height, sTieRCT.Width)
                        TransBarCapMid = RebarLayout.TransBarsMid
                        TransBarCapEnds = RebarLayout.TransBarsEnd
                    Else
                        'rectangular bar layout
                        RebarLayout.PointBars = GenerateRectangularRebarLayout(dY0 - (2 * dD0), iD0 - (2 * dD0), RebarLayout.XBarList, RebarLayout.YBarList)
                        'move the bars to the tie bar edge
                        RebarLayout.PointBars.Move(sTieRCT.X1 + d0, sTieRCT.Y1 + d0)
                        'move the ties to the sketch center
                        myTiePlines.Move(sTieRCT.X1 - d0, sTieRCT.Y1 - d0) 'ties are at their cover
                        myPointCalls.Move(sTieRCT.X1 + d0, sTieRCT.Y1 + d0) 'call is to first bar, not tie line
                        TieBarExts.Move(sTieRCT.X1 + d0, sTieRCT.Y1 + d0, 0) 'correct the location of each bar
                        iCnt = myTiePlines.Count
                        TransBarCapMid = iCnt.ToString & "-Ties " & RebarLayout.TransBarsMid
                        TransBarCapEnds = iCnt.ToString & "-Ties " & RebarLayout.TransBarsEnd

                    End If
                Case RALDARENBeamSectionTypes.Circular
                    'the bars are circular mess inside the tie
                    iD0 = XSection.Depth - (2 * dD0) 'shorter dimension
                    ' A rectangular pattern in a circular section generates nothing. PointBars and
                    ' the captions keep whatever they already held.
                    If RebarLayout.BarPattern <> "Rectangular" Then

                        RebarLayout.PointBars = GenerateCircularRebarLayout(iD0, RebarLayout.TotalBars)
                        iD0 = sTieRCT.Height
                        TransBarCapMid = RebarLayout.TransBarsMid
                        TransBarCapEnds = RebarLayout.TransBarsEnd
                        'means the bars are ok as is...
                    End If

            End Select

            Dim i As Integer
            Dim dD, dPL, dLDev As Double
            Dim dM1, dM2 As RebarEndCodes
            ' EleBarExts is resized to the bar count and used 1-based, with slot 0 left empty.
            iCnt = RebarLayout.PointBars.Count
            ReDim EleBarExts.Items(iCnt)
            dM1 = RebarEndCodes.Cut 'truncate
            dM2 = RebarEndCodes.Curtail 'bar that truncates without continuing back inside
            dD = 4.0#
            dLDev = 36
            ' Every longitudinal bar is straight and 36 longer than the column. For example, a 144
            ' column gives 180 bars running from X = 4 to X = 184.
            dPL = CLine.Length + dLDev
            For i = 1 To iCnt
                Dim sSH As New sRebarShape(RebarLayout.PointBars.Rebars(i).Desig, RebarLayout.PointBars.Rebars(i).Area)
                sSH.MakeStraight(dM1, dM2, dPL)
                Dim sRE As New sRebarExtentSingle(sSH, dD, 0, 0)
                sRE.FlipX = True
                sRE.X1 = dD
                sRE.X2 = dD + dPL
                sRE.Move(dD, RebarLayout.PointBars.Rebars(i).Location.X, RebarLayout.PointBars.Rebars(i).Location.Y)
                EleBarExts.Items(i) = sRE
            Next
            Return FunctionResponse.OK
        Else
            Return FunctionResponse.NotOK
        End If
    End Function

    ''' <summary>
    ''' inLX and inLY are the centre-to-centre distances between corner bars. Bars are numbered 1-4
    ''' for the corners, counter-clockwise from bottom left, then bottom, top, left and right.
    ''' sBarsOut follows the same order.
    ''' </summary>
    Private Function GenerateRectangularRebarLayout(inLX As Double, inLY As Double, inXBars As String, inYBars As String, Optional inCornerBars As String = "") As sEDPointRebars
        Dim sRB As sEDPointRebars
        Dim sXS As String()
        Dim sYS As String()
        Dim sL As String()
        Dim cX, cY, cL As Integer

        'first thing to do is set the corner bars
        Dim sBarsOut As String() 'the listing of all bars in order, 1 - 4 are corner bars in order, ccw from bottom left
        Dim aLDC As sLineDotCall
        Dim aPX As sPoints2D
        Dim aCO As sCallOut2D
        Dim sCOT As String
        Dim dDO, dDL, dY0 As Double
        Dim iC0, iC1, iC2 As Integer
        Dim dDx, dDx2, dDy, dDy2 As Double
        Dim aR2D As sRectangle2D
        Dim dBD3, dTD, dDB3, dUTieMax, dMinSp As Double
        Dim aSH As sRebarShape
        Dim sDesig As String
        Dim dDia As Double
        Dim bIsSq As Boolean

        sRB = New sEDPointRebars
        sXS = cApp.RebarSet.ExpandBarListToArray(inXBars)
        sYS = cApp.RebarSet.ExpandBarListToArray(inYBars)
        iC0 = sXS.GetUpperBound(0)
        iC1 = sYS.GetUpperBound(0)
        ' With no corner list, each face list is taken to include its two corners. For example, an
        ' X list of four bars leaves 2 intermediate bars per face, and the corners use the first X
        ' designation.
        If inCornerBars = "" Then
            'subtract out corner bars
            inCornerBars = "4-" & sXS(1)
            iC0 -= 2
            iC1 -= 2
        End If
        sL = cApp.RebarSet.ExpandBarListToArray(inCornerBars)
        iC2 = sL.GetUpperBound(0)
        ' Any non-empty corner list counts as exactly 4 bars. The loop below reads sL(1) to sL(4),
        ' so the list must expand to at least four entries.
        If iC2 > 0 Then iC2 = 4 'do the corners
        ' For example, 2 intermediates on X and 3 on Y give 2 * (2 + 3) + 4 = 14 bars.
        cL = (2 * (iC0 + iC1)) + iC2
        ReDim sRB.Rebars(cL)
        ReDim sBarsOut(cL)
        aPX = New sPoints2D
        aCO = New sCallOut2D

        dDO = 4.0#
        dDL = 9.0#
        'first we need to set the corner bars, in ccw from bottom left

        '---Start the corner 4 bars
        'make sure the Corner array is equal to these desigs
        For cX = 1 To 4
            sL(cX) = cApp.RebarSet.FindMatchingDesig(sL(cX))
            'ensure match
        Next

        sRB.Rebars(1) = New sEDPointRebar(sL(1), 0, 0) 'bottom left
        sRB.Rebars(2) = New sEDPointRebar(sL(2), inLX, 0) 'bottom Right
        sRB.Rebars(3) = New sEDPointRebar(sL(3), inLX, inLY) 'top right
        sRB.Rebars(4) = New sEDPointRebar(sL(4), 0, inLY) 'top left
        For cL = 1 To 4
            sRB.Rebars(cL).Dia = cApp.RebarSet.Dia(sRB(cL).Desig)
            sRB.Rebars(cL).Area = cApp.RebarSet.Area(sRB(cL).Desig)
        Next
        'call the four corners
        aPX = New sPoints2D(2)
        aPX.Points(1) = sRB.Rebars(1).Location 'bottom left
        aPX.Points(2) = sRB.Rebars(2).Location
        aPX.Points(1).Dia = sRB.Rebars(1).Dia
        aPX.Points(2).Dia = sRB.Rebars(2).Dia

        ' Both corner callouts take their text from sL(1). The bottom pair is called below the
        ' bars and the top pair above.
        sCOT = "2-" & sL(1)
        aCO.MakeTwoDotCall(sCOT, aPX.Points(1), aPX.Points(2), 0, -dDL)
        aLDC = New sLineDotCall(aCO, aPX)
        myPointCalls.Add(aLDC)

        aPX.Points(1) = sRB.Rebars(3).Location 'top right
        aPX.Points(2) = sRB.Rebars(4).Location 'top left
        aPX.Points(1).Dia = sRB.Rebars(3).Dia
        aPX.Points(2).Dia = sRB.Rebars(4).Dia
        sCOT = "2-" & sL(1)
        aCO.MakeTwoDotCall(sCOT, aPX.Points(1), aPX.Points(2), 0, dDL)
        aLDC = New sLineDotCall(aCO, aPX)
        myPointCalls.Add(aLDC)


        '---Stop the corner 4 bars
        cY = 4 '4 corners set

        ' Intermediate bars are evenly spaced between corners. For example, inLX 12 with 2 bars
        ' gives spacing 4 and bars at 4 and 8.
        dDx = inLX / (iC0 + 1)
        'do the bottom
        For cX = 1 To cY 'grab the first ones
            sBarsOut(cX) = sL(cX)
        Next cX
        For cX = 1 To iC0 'bottom
            cY += 1
            'make sure the array is equal to these desigs
            sXS(cX) = cApp.RebarSet.FindMatchingDesig(sXS(cX))
            sRB.Rebars(cY) = New sEDPointRebar(sXS(cX), cX * dDx, 0) '
            sBarsOut(cY) = sXS(cX)
            sRB.Rebars(cY).Dia = cApp.RebarSet.Dia(sRB(cY).Desig)
            sRB.Rebars(cY).Area = cApp.RebarSet.Area(sRB(cY).Desig)
        Next cX
        ' A callout is added only when a face has exactly one intermediate bar. Faces with more
        ' get no callout here.
        If iC0 = 1 Then
            'we have only one bar on bottom, call it
            aPX.Points = New sPoint2D(1) {}
            aPX.Points(1) = sRB.Rebars(cY).Location
            aPX.Points(1).Dia = sRB.Rebars(cY).Dia
            sCOT = sXS(1)
            aCO = New sCallOut2D(sCOT, aPX.Points(1).X, aPX.Points(1).Y, dDO / 2, -dDL / 2)
            aLDC = New sLineDotCall(aCO, aPX)
            myPointCalls.Add(aLDC)
        End If
        For cX = 1 To iC0 'top
            cY += 1
            'make sure the array is equal to these desigs
            sRB.Rebars(cY) = New sEDPointRebar(sXS(cX), cX * dDx, inLY)
            sBarsOut(cY) = sXS(cX)
            sRB.Rebars(cY).Dia = cApp.RebarSet.Dia(sRB(cY).Desig)
            sRB.Rebars(cY).Area = cApp.RebarSet.Area(sRB(cY).Desig)
        Next cX
        If iC0 = 1 Then
            'we have only one bar on top, call it
            aPX.Points = New sPoint2D(1) {}
            aPX.Points(1) = sRB.Rebars(cY).Location
            aPX.Points(1).Dia = sRB.Rebars(cY).Dia
            sCOT = sXS(1)
            aCO = New sCallOut2D(sCOT, aPX.Points(1).X, aPX.Points(1).Y, dDO / 2, dDL / 2)
            aLDC = New sLineDotCall(aCO, aPX)
            myPointCalls.Add(aLDC)
        End If
        'Now the sides bars left column
        dDy = inLY / (iC1 + 1)
        For cX = 1 To iC1
            cY += 1
            sYS(cX) = cApp.RebarSet.FindMatchingDesig(sYS(cX))
            sRB.Rebars(cY) = New sEDPointRebar(sYS(cX), 0, cX * dDy)
            sBarsOut(cY) = sYS(cX)
            sRB.Rebars(cY).Dia = cApp.RebarSet.Dia(sRB(cY).Desig)
            sRB.Rebars(cY).Area = cApp.RebarSet.Area(sRB(cY).Desig)
        Next cX
        'if only one Y bar,  then center it, and call it
        If iC1 = 1 Then
            'we have only one bar on the left side, call it
            aPX.Points = New sPoint2D(1) {}
            aPX.Points(1) = sRB.Rebars(cY).Location
            aPX.Points(1).Dia = sRB.Rebars(cY).Dia
            sCOT = sYS(1)
            aCO = New sCallOut2D(sCOT, aPX.Points(1).X, aPX.Points(1).Y, -dDO, 0)
            aLDC = New sLineDotCall(aCO, aPX)
            myPointCalls.Add(aLDC)
        End If

        'Now the sides bars right column
        For cX = 1 To iC1
            cY += 1
            sRB.Rebars(cY) = New sEDPointRebar(sYS(cX), inLX, cX * dDy)
            sBarsOut(cY) = sYS(cX)
            sRB.Rebars(cY).Dia = cApp.RebarSet.Dia(sRB(cY).Desig)
            sRB.Rebars(cY).Area = cApp.RebarSet.Area(sRB(cY).Desig)
        Next cX
        If iC1 = 1 Then
            'we have only one bar on the right side, call it
            aPX.Points = New sPoint2D(1) {}
            aPX.Points(1) = sRB.Rebars(cY).Location
            aPX.Points(1).Dia = sRB.Rebars(cY).Dia
            sCOT = sYS(1)
            aCO = New sCallOut2D(sCOT, aPX.Points(1).X, aPX.Points(1).Y, dDO, 0)
            aLDC = New sLineDotCall(aCO, aPX)
            myPointCalls.Add(aLDC)
        End If


        For cX = 1 To sRB.Count
            sRB.Rebars(cX).Dia = cApp.RebarSet.Dia(sRB(cX).Desig)
            sRB.Rebars(cX).Area = cApp.RebarSet.Area(sRB(cX).Desig)
        Next cX
        ' TotalBars is replaced by a list rebuilt from the generated bars, including the corners.
        RebarLayout.TotalBars = cApp.RebarSet.BarListForDesigArray(sBarsOut)

        'generate the Ties, basically two rect rings, one hugging the outside edge of the bars,
        'at cvr, and one hugging the inside edge of the bars
        dTD = (0.5) '
        dY0 = MatProps.CoverB - dTD 'the distance to the outer edge of the tie bars
        aR2D = XSection.GetStirrupRect(dY0, dY0, dY0)
        ' Sides within 1% of the width count as square. For example, width 20 and height 20.15
        ' differ by 0.15, which is within 0.2.
        bIsSq = (Math.Abs(aR2D.Width - aR2D.Height) <= (aR2D.Width * 0.01))
        cL = 0 'the count of tie Pline rings
        ' The tie polylines and extents are reset to empty so the first AddTieBar lands at index
        ' 1. The outer ring is always added first, at the origin with no rotation.
        ReDim myTiePlines.PLines(cL)
        ReDim TieBarExts.Items(cL)
        sDesig = GetTransBarDesig("Mid")
        dDia = cApp.RebarSet.Dia(sDesig)

        'generate the outside ring first
        dBD3 = 1.25 'the hook back length
        dDB3 = 2.5
        dUTieMax = 60 'the distance where U tie is used
        dMinSp = 3.0# 'the bar spacing up to which no cross tie is needed
        aSH = New sRebarShape(sDesig, dDia)
        aSH.MakeTieRect45End(aR2D.Width, aR2D.Height, dDB3, dBD3)
        AddTieBar(aSH, 0, 0, 0)
        'Now, consider doing the internal sq ring
        Dim bSingleRing As Boolean = False
        If bIsSq Then
            If iC0 = 1 And iC1 = 1 Then
                'we have only one bar each way, thus we can do a square or round ring if the size is sufficent 
                'for 15db3 offset, thus a straight bar is possible on each leg
                'if the height (or width) is greater than 30db3+Dia large bar), then can we do a single ring in the center instead
                If aR2D.Width > (2 * dMinSp) Then
                    bSingleRing = True
                Else
                    bSingleRing = False
                End If
            ElseIf iC0 = 3 And iC1 = 3 Then
                'if the height (or width) is greater than 30db3+Dia large bar), then can we do a single ring in the center instead
                bSingleRing = True
            End If

            If bSingleRing Then
                'draw the smaller rect ring
                aSH = New sRebarShape(sDesig, dDia)
                ' For example, a tie height of 12 gives an inner ring side of 8.484 + 0.5 = 8.984.
                ' The ring is placed rotated 225 degrees at the right edge, halfway up.
                dDx = aR2D.Height * 0.707 + dTD
                dDy = dDx
                aSH.MakeTieRect45End(dDx, dDy, dDB3, dBD3)
                AddTieBar(aSH, aR2D.Width + 0.5, aR2D.Height / 2, 225)
            End If 'bSingleRing
        End If

        ' Cross ties are added only when no single inner ring was drawn.
        If bSingleRing = False Then
            'do the X legs

            'do the X direction (left-right ties)
            dDx2 = aR2D.Width / (iC0 + 1)
            If dDx2 > dMinSp Then
                Select Case iC0
                    Case 1, 3
                        'create a round lipped vertical leg
                        aSH.MakeLRoundLippedXY(aR2D.Height, 2 * dDB3, dDB3, dBD3)
                        'Do single staple in the center
                        dDx = (0.5 * aR2D.Width) - dBD3
                        AddTieBar(aSH, dDx, aR2D.Height, 90)

                    Case 2
                        'Create U  vertical tie for the second leg line, if the extra center space is > 30d, else do small rectring
                        If aR2D.Height <= dUTieMax Then
                            aSH.MakeTieRect45End(dDx2 + dBD3, aR2D.Height, dDB3, dBD3)
                            AddTieBar(aSH, (2 * dDx2) + (0.5 * dBD3), aR2D.Height, 180)
                        Else
                            'do two verticle lipped U at each vertical leg end
                            aSH.MakeURoundLippedXY(24, dDx2 + dBD3, dDB3, dBD3)
                            'Do single staple in the center
                            AddTieBar(aSH, dDx2 - (0.5 * dBD3), aR2D.Height, 90)
                            AddTieBar(aSH, (2 * dDx2) + (0.5 * dBD3), 0, -90)
                        End If
                    Case 4
                        'Create vertical U for the four bars on each leg
                        If aR2D.Height <= dUTieMax Then
                            aSH.MakeTieRect45End(dDx2 + dBD3, aR2D.Height, dDB3, dBD3)
                            AddTieBar(aSH, (3 * dDx2) + (0.5 * dBD3), aR2D.Height, 180)
                        Else
                            'do two verticle lipped U at each vertical leg end
                            aSH.MakeURoundLippedXY(24, dDx2 + dBD3, dDB3, dBD3)
                            'Do single staple in the center
                            AddTieBar(aSH, (2 * dDx2) - (0.5 * dBD3), aR2D.Height, 90)
                            AddTieBar(aSH, (3 * dDx2) + dBD3, 0, -90)
                        End If
                    Case 5
                        'two vertical Us from each end
                        If aR2D.Height <= dUTieMax Then
                            aSH.MakeTieRect45End((2 * dDx2) + dBD3, aR2D.Height, dDB3, dBD3)
                            AddTieBar(aSH, (4 * dDx2) + (0.5 * dBD3), aR2D.Height, 180)
                        Else
                            'do two verticle lipped U at each vertical leg end
                            aSH.MakeURoundLippedXY(24, (2 * dDx2) + dBD3, dDB3, dBD3)
                            'Do single staple in the center
                            AddTieBar(aSH, (2 * dDx2) - (0.5 * dBD3), aR2D.Height, 90)
                            AddTieBar(aSH, (4 * dDx2) + dBD3, 0, -90)
                        End If
                    Case Else
                        'more than 5 bars with more than 1 on the end leg...
                        If aR2D.Height <= dUTieMax Then
                            ' For example, 7 bars per face place L ties at bars 2 and 6 from one
                            ' face and at bar 4 from the other.
                            For cX = 2 To iC0 Step 4 'do every 4th bar starting at the 2nd
                                aSH.MakeLRoundLippedXY(aR2D.Height, 2 * dDB3, dDB3, dBD3)
                                dDx = (cX * dDx2) - dBD3
                                AddTieBar(aSH, dDx, aR2D.Height, 90)
                            Next
                            For cX = 4 To iC0 Step 4 'do every 4th bar starting at the 4th
                                aSH.MakeLRoundLippedXY(aR2D.Height, 2 * dDB3, dDB3, dBD3)
                                dDx = (cX * dDx2) + dBD3
                                AddTieBar(aSH, dDx, 0, 90 + 180)
                            Next
                        Else
                            'add the two u bar ties for the pairs on outer ends
                            For cX = 2 To (iC0 - 1) Step 3 'do every 3rd bar starting at the 2nd
                                aSH.MakeURoundLippedXY(24, dDx2 + dBD3, dDB3, dBD3)
                                dDx = cX * dDx2
                                AddTieBar(aSH, dDx, aR2D.Height, 90)
                                AddTieBar(aSH, dDx + dDx2, 0, -90)
                            Next
                        End If

                End Select
            End If

            'do the Y direction (top-bottom ties)
            dDy2 = aR2D.Height / (iC1 + 1)
            If dDy2 > dMinSp Then
                Select Case iC1
                    Case 1, 3
                        'Create vertical U for single bar at top, do a special size in the center
                        aSH.MakeLRoundLippedXY(aR2D.Width, 2 * dDB3, dDB3, dBD3)
                        dDy = (0.5 * aR2D.Height) - dBD3
                        AddTieBar(aSH, 0, dDy, 0)
                    Case 2
                        'Create U  vertical tie for the second leg line, if the extra center space is > 30d, else do small rectring
                        If aR2D.Width <= dUTieMax Then
                            'if the ring is bigger than 30db3+largerdia, then use one ring
                            aSH.MakeTieRect45End(aR2D.Width, dDy2 + dBD3, dDB3, dBD3)
                            AddTieBar(aSH, 0, dDy2 - (0.5 * dBD3), 0)
                        Else
                            'do two verticle lipped U at each horiz tie end
                            aSH.MakeURoundLippedXY(24, dDy2 + dBD3, dDB3, dBD3)
                            'Do single staple in the center, up is at bot because U is inverted
                            AddTieBar(aSH, 0, dDy2 - (0.5 * dBD3), 0)
                            'use the other end for the other inverted tie
                            AddTieBar(aSH, aR2D.Width, (2 * dDy2) + dBD3, 180)
                        End If
                    Case 4
                        If aR2D.Width <= dUTieMax Then
                            'if the ring is bigger than 30db3+largerdia, then use one ring
                            aSH.MakeTieRect45End(aR2D.Width, dDy2 + dBD3, dDB3, dBD3)
                            AddTieBar(aSH, 0, (2 * dDy2) - (0.5 * dBD3), 0)
                        Else
                            'do two horiz lipped U at each horiz tie end
                            aSH.MakeURoundLippedXY(24, dDy2 + dBD3, dDB3, dBD3)
                            'Do single staple in the center
                            AddTieBar(aSH, 0, (2 * dDy2) - (0.5 * dBD3), 0)
                            'use the other end for second inverted tie
                            AddTieBar(aSH, aR2D.Width, (3 * dDy2) + dBD3, 180)
                        End If
                    Case 5
                        'two verticle staples from each end
                        If aR2D.Width <= dUTieMax Then
                            'if the ring is bigger than 30db3+largerdia, then use one ring
                            aSH.MakeTieRect45End(aR2D.Width, (2 * dDy2) + dBD3, dDB3, dBD3)
                            AddTieBar(aSH, 0, (2 * dDy2) - (0.5 * dBD3), 0)
                        Else
                            'do two horiz lipped U at each horiz tie end
                            aSH.MakeURoundLippedXY(24, (2 * dDy2) + dBD3, dDB3, dBD3)
                            'Do single staple in the center
                            AddTieBar(aSH, 0, (2 * dDy2) - (0.5 * dBD3), 0)
                            'use the other end for second inverted tie
                            AddTieBar(aSH, aR2D.Width, (4 * dDy2) + dBD3, 180)
                        End If
                    Case Else
                        'more than 5 bars with more than 1 on the end leg...
                        If aR2D.Width <= dUTieMax Then
                            For cX = 2 To iC1 Step 4 'do every 4th bar starting at the 2nd
                                aSH.MakeLRoundLippedXY(aR2D.Width, 2 * dDB3, dDB3, dBD3)
                                dDy = (cX * dDy2) - dBD3
                                AddTieBar(aSH, 0, dDy, 0)
                            Next
                            For cX = 4 To iC1 Step 4 'do every 4th bar starting at the 4th
                                aSH.MakeLRoundLippedXY(aR2D.Width, 2 * dDB3, dDB3, dBD3)
                                dDy = (cX * dDy2) + dBD3
                                AddTieBar(aSH, aR2D.Width, dDy, 180)
                            Next
                        Else
                            'add the two u bar ties for the pairs on outer ends
                            For cX = 2 To (iC1 - 1) Step 3 'do every 3rd bar starting at the 2nd
                                aSH.MakeURoundLippedXY(24, dDy2 + dBD3, dDB3, dBD3)
                                dDy = cX * dDy2
                                AddTieBar(aSH, 0, dDy, 0)
                                AddTieBar(aSH, aR2D.Width, dDy + dDy2, 180)
                            Next
                        End If

                End Select
            End If
        End If

        Return sRB

    End Function

    Private Function GetTransBarDesig(inLoc As String) As String
        Dim sDtl As sDOPrefColumn = cAppDet.PrefMain.Memb.ColumnRC  'we want to have a copy so that we can change it
        Dim s As String = ""

        ' Enforced minimum steel takes its own size. Otherwise the preferred size is used,
        ' normalised by FindMatchingDesig.
        With sDtl.BarSelect
            If .EnforceMinAst Then
                s = .EnfTransBarSize
            Else
                s = .PrefTSize
            End If

        End With
        'size number
        GetTransBarDesig = cApp.RebarSet.FindMatchingDesig(s)
    End Function

    ''' <summary>
    ''' The default of 12 is replaced on both branches. Without enforcement, the spacing is the
    ''' smaller of the section's minimum dimension and TMaxSpacing, but not below TMinSpacing. For
    ''' example, min dimension 16, max 12 and min 3 give 12, while min dimension 10 gives 10.
    ''' </summary>
    Private Function GetTransBarSpacing(inLoc As String) As Double
        Dim sDtl As sDOPrefColumn = cAppDet.PrefMain.Memb.ColumnRC  'we want to have a copy so that we can change it
        Dim s As Double = 12
        With sDtl.BarSelect
            If .EnforceMinAst Then
                s = .EnfTransBarSp
            Else
                'apply the tie bar spacing rules
                s = Math.Min(XSection.MinDimension, .TMaxSpacing)
                s = Math.Max(s, .TMinSpacing)

            End If
        End With
        Return s
    End Function

    ''' <summary>
    ''' Each tie adds a rotated-then-moved plan polyline and an elevation extent that runs the full
    ''' column length.
    ''' </summary>
    Private Function AddTieBar(inTie As sRebarShape, inDx As Double, inDy As Double, inRz As Double) As Boolean
        Dim iCnt As Integer
        iCnt = myTiePlines.Count
        Dim dCs As Double
        Dim dSn As Double
        Dim dLSheared As Double
        Dim dX1 As Double
        Dim aPL As sRebarExtentStirrup 'single bar for shaped loop
        Dim aLn As sLine3D

        ' inRz is in degrees and is converted once for both the polyline rotation and the extent.
        dCs = Math.Cos(cApp.DegToRadDouble(inRz))
        dSn = Math.Sin(cApp.DegToRadDouble(inRz))

        iCnt += 1
        With myTiePlines
            ReDim Preserve .PLines(iCnt)
            .PLines(iCnt) = inTie.GetElevationViewPline 'the tie shape
            .PLines(iCnt).Rotate(dCs, dSn)
            .PLines(iCnt).Move(inDx, inDy)

        End With

        'place the new tie that points up and sits at dy0 
        dLSheared = 12
        dX1 = CLine.Length
        aLn = New sLine3D(0, 0, 0, dX1, 0, 0)
        iCnt = TieBarExts.Count 'the current count (add one, for the new chair)
        iCnt = iCnt + 1
        ReDim Preserve TieBarExts.Items(iCnt)
        aPL = New sRebarExtentStirrup(inTie, dLSheared, aLn)
        aPL.Move(inDx, inDy, 0)
        aPL.RotateZ(inRz)
        TieBarExts.Items(iCnt) = aPL

    End Function

    ''' <summary>
    ''' Bars sit evenly on a circle of diameter inDia, starting on +X and going counter-clockwise.
    ''' For example, 8 bars on diameter 12 are 45 degrees apart, with bar 1 at (6, 0) and bar 2 near
    ''' (4.24, 4.24).
    ''' </summary>
    Private Function GenerateCircularRebarLayout(inDia As Double, inBarList As String) As sEDPointRebars
        Dim sRB As sEDPointRebars
        Dim sBL As String() 'the individual bars in order, as if rectangular ordered at 0....
        Dim sBarsOut As String() 'the listing of all bars in order
        Dim aLDC As sLineDotCall
        Dim aPX As sPoints2D
        Dim aCO As sCallOut2D
        Dim sCOT As String
        Dim dX, dY, dDO, dRad As Double
        Dim iC0, cX As Integer

        Dim dDL As Double

        sRB = New sEDPointRebars
        sBL = cApp.RebarSet.ExpandBarListToArray(inBarList)
        iC0 = sBL.GetUpperBound(0)
        ReDim sBarsOut(iC0)

        dRad = inDia / 2 'want to fit the bars (bar centerline) to inside of circle defined by dia
        ReDim sRB.Rebars(iC0)
        dDL = 2 * Math.PI / iC0 'the angle between bars
        For cX = 1 To iC0
            'this is the bar number
            'find the location by increasing angle
            dX = dRad * Math.Cos(dDL * (cX - 1))
            dY = dRad * Math.Sin(dDL * (cX - 1))
            Dim sB As String = sBL(cX)
            ' An empty designation is kept as empty rather than matched.
            If sB <> "" Then
                'ok, ensure the name of this bar
                sB = cApp.RebarSet.FindMatchingDesig(sB)
            End If
            sRB.Rebars(cX) = New sEDPointRebar(sB, dX, dY)
            sBarsOut(cX) = sB
        Next

        'Exposed rings
        Dim sDesig As String
        Dim dDia As Double
        Dim aSH As sRebarShape

        ' The circular tie is always this designation, whatever the transverse bar preferences
        ' say.
        sDesig = cApp.RebarSet.FindMatchingDesig("#3")

        dDia = cApp.RebarSet.Dia(sDesig)

        ReDim TieBarExts.Items(0)
        'do a ring just outside the circle area at 1" out, so that the ring around the dot is seen
        dRad += 1
        aSH = New sRebarShape(sDesig, dDia)
        aSH.MakeRoundRing(dRad)
        AddTieBar(aSH, 0, 0, 0)

        dDO = 4
        aPX = New sPoints2D(0)
        ' One callout at bar 1 lists every bar. Its point list is empty, so no leader dots are
        ' drawn.
        sCOT = cApp.RebarSet.BarListForDesigArray(sBarsOut)
        aCO = New sCallOut2D(sCOT, sRB.Rebars(1).Location.X, sRB.Rebars(1).Location.Y, dDO, 0)
        aLDC = New sLineDotCall(aCO, aPX)
        myPointCalls.Add(aLDC)

        Return sRB

    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean


        ' Lines are read until the end tag or end of file. Nested blocks go to their own readers,
        ' which consume up to their end tags. Unknown tags are ignored.
        Do Until inFile.EOF
            inFile.ReadNextLine()

            Select Case inFile.TagText
                Case "ModelID", "ObjectID"  'deal with version 5 file
                    Me.ModelID = inFile.ValInteger
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "Caption"
                    Me.Caption = inFile.ValString
                Case "StoryID"
                    Me.StoryID = inFile.ValInteger

                Case "Pt1"
                    Me.CLine.Pt1 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Pt2"
                    Me.CLine.Pt2 = New sPoint3D(inFile.AttributesDouble(","))
                Case "XSAngle"
                    XSAngle = inFile.ValDouble

                Case "RCMaterialProps"
                    MatProps.ReadFromXML(inFile, inFile.TagTextEnd)

                Case "EDFrameXS"
                    XSection.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "EDColDesignPoints"
                    DesignPts.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "EDXSRebarLayout"
                    RebarLayout.ReadFromXML(inFile, inFile.TagTextEnd)

                Case Else
                    ' Only tags not handled above are checked against inEndTag.
                    If inFile.TagText = inEndTag Then Return True 'normal end
            End Select
        Loop

    End Function

    ''' <summary>
    ''' Only None or PartailMatch is ever returned, so this never orders columns. A partial match
    ''' needs equal length and XSAngle, a matching XSection, the same number of design points, and
    ''' every AstLong within tolerance.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim iRes As ObjectCompareResults = ObjectCompareResults.None
        Dim aCheck As sEDColumnRC
        Dim blnMatch As Boolean

        ' Any exception, including obj not being a sEDColumnRC, is swallowed and the result stays
        ' None.
        Try
            aCheck = CType(obj, sEDColumnRC)
            With cApp.Tol
                'check to see if this matches
                If cApp.IsEqual(CLine.Length, aCheck.CLine.Length) And cApp.IsEqual(XSAngle, aCheck.XSAngle) Then
                    blnMatch = True
                    If cApp.CompareObjectsMatch(XSection, aCheck.XSection, False) Then
                        'if the two beam designs match, then check for similair requirement for rebar
                        If Me.DesignPts.Count = aCheck.DesignPts.Count Then
                            Dim i As Integer
                            For i = 1 To Me.DesignPts.Count
                                With aCheck
                                    ' The tolerance is 5% of this column's own AstLong, so it
                                    ' scales with the bar demand. For example, an AstLong of 2.0
                                    ' allows 0.1. Checking A against B can therefore differ from
                                    ' checking B against A.
                                    If cApp.IsEqual(DesignPts.Items(i).AstLong, .DesignPts.Items(i).AstLong, DesignPts.Items(i).AstLong * 0.05) Then
                                        blnMatch = True
                                    Else
                                        blnMatch = False
                                        Exit For
                                    End If
                                End With
                            Next
                        Else
                            blnMatch = False
                        End If
                        If blnMatch Then
                            'ok the rebar is about the same
                            iRes = ObjectCompareResults.PartailMatch
                        End If
                    End If
                End If
            End With
        Catch ex As Exception

        End Try
        Return iRes
    End Function

End Structure
