' Turns the detail model's post-tensioning tendons into drawing views: two plan views per storey
' that holds tendon objects, plus a quantities table. DefineDefaultViews registers the views, and
' GenerateNewView later builds each view's 2D content by its view type. Both plan builders start
' from the slab framing plan of the first slab object. They then overlay tendon centrelines, end
' symbols and labels; the indicative plan also draws grouped callouts and profile level texts from
' GetLevelTextPoints and GetSlabSurfaceLevel. The quantities view totals 3D tendon lengths per
' section type and end counts from GenerateBOQ. The closing structures hold rebar size sets and
' rebar call text parts.
Imports ZENLELIX.ZENLELIXMaths2D
Imports ZENLELIX.ZENLELIXMaths3D
Imports ZENLELIX.MathUtils
Imports ZENLELIX.ZENLELIXMaths2D.Annotations2D.ExtensionMethods


Public Class cDetSubModelTendons
    Inherits cDetailedSubModel

    ''' <summary>
    ''' Sets the member type and an XML tag built from the Tendons model type, giving the tag
    ''' DetSubModelTendons.
    ''' </summary>
    Public Sub New
        MyBase.New
        MemberType = MemberTypes.SubModel
        XMLTag = $"DetSubModel{DetModelTypes.Tendons.ToString}"
    End Sub

    ''' <summary>
    ''' Passes caption and model type to the base class only; the member type and XML tag set by the
    ''' parameterless constructor are not set here.
    ''' </summary>
    Public Sub New(inCap As String,
                   inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

    ''' <summary>
    ''' Adds two plan views for each storey that has at least one tendon object, then one quantities
    ''' view, and marks the default views as defined so callers can tell they exist.
    ''' </summary>
    Public Overrides Sub DefineDefaultViews()

        ' Both plan axes use the slab framing default scale, so plan views are undistorted.
        Dim uscale As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleFraming
        Dim vscale As Double = uscale

        ''Generate PLan views of T2s here
        Dim sto As sEDStorys = cAppDet.DetModel.Storys
        Dim ns As Int32 = sto.Count

        ' Storeys are numbered 1 to Count here and matched against each object's StoryID; with 3
        ' storeys and objects only on storey 2, only storey 2 gets views.
        For s As Int32 = 1 To ns
            Dim ok As Boolean = False
            For i As Int32 = 0 To myObjs.Count - 1
                If myObjs(i).StoryID = s Then
                    ok = True
                    Exit For
                End If
            Next
            If ok Then
                Dim cap As String = "Tendon Layout Plan "
                Dim vw As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), cap, MemberDetViewTypes.PlanTendons, uscale, vscale, Me)
                vw.DetModelType = ModelType
                ' The storey number is stored as the view tag, since the caption is the same for
                ' every storey.
                vw.Tag = s.ToString
                myBaseViews.Add(vw, "")
                cap = "Tendon Layout Plan - All Tendons"
                vw = New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), cap, MemberDetViewTypes.PlanAllTendons, uscale, vscale, Me)
                vw.DetModelType = ModelType
                vw.Tag = s.ToString
                myBaseViews.Add(vw, "")
            End If
        Next

        ' for now, generate only plan 22062019

        ''Generate elevation views of Tendons has to be done separately on move or Copy


        Dim nulb As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim nullLine As New sLine3D
        Dim mrkpt As New sPoint3D
        ' The quantities view has no model geometry, so it gets empty bounds, a default line and
        ' point, and unit scales.
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Tendon Bill of Quantities", MemberDetViewTypes.BOQ, 1.0, 1.0, nulb, nullLine, mrkpt, "BOQ")
        ' Runs after all views are added so each one, including the quantities view, refers back
        ' to this sub-model.
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True
    End Sub

    ''' <summary>
    ''' Dispatches by view type; a tendon schedule is built as the rebar table view, and any other
    ''' type returns NotOK without touching the view.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Select Case inView.ViewType

            Case MemberDetViewTypes.PlanTendons
                Return AddIndicativeTendonsToPlanView(inView)
            Case MemberDetViewTypes.PlanAllTendons
                Return AddTendonsToPlanView(inView)
            Case MemberDetViewTypes.TendonSchedule
                Return GenerateRebarTableView(inView)
            Case MemberDetViewTypes.BOQ
                Return GenerateBOQView(inView)
            Case Else
                Return FunctionResponse.NotOK
        End Select

    End Function
    Private Function GenerateFramingView(ByRef inView As cDetBaseView) As FunctionResponse

        Return GenerateBeamFramingView(inView)

    End Function

    ''' <summary>
    ''' Builds the all-tendons plan: every tendon in the structural model is drawn with its end
    ''' symbols, force texts at jacking ends and its property type label.
    ''' </summary>
    Private Function AddTendonsToPlanView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim tenLine As New sLine3D()
        Dim mrkpt As New sPoint3D
        Dim nullB As New sBounds3D
        Dim myus As Double = inView.ScaleX
        Dim myvs As Double = inView.ScaleY
        Dim mvw As New cDetBaseView("ID", "Slab Framing Plan", MemberDetViewTypes.PlanNoBars, myus, myvs, nullB, Me, tenLine, mrkpt, "")
        ' The background is the framing plan from the first slab detail object, built into a
        ' scratch view at this view's scales and then copied in.
        CType(CType(cAppDet.DetModel(DetModelTypes.Slabs), cDetSubModelSlabs).DetObjects.Item(0), cDetObjectSlab).GenerateNewView(mvw)
        Dim mv0 As sView2D = mvw.View2D

        Dim ins As New sView2D("")
        ins.Add(mv0)
        '' add tendons to in
        Dim mysd As sSDModel = cAppDet.DetModel.GetSDModel
        Dim ntens As Int32 = mysd.Tendons.Count
        Dim tens As New sPolyLines2D(ntens)
        ' Each tendon adds at most five annotations (two force texts, two end symbols and one
        ' label), so ntens * 5 always fits; the array is trimmed after the loop.
        Dim annsTE As New sAnnotations2D(ntens * 5)
        Dim an As Int32 = 0
        ' Force texts sit 6 * 8 = 48 units beyond the tendon end, measured along the end segment.
        Dim fsize As Double = 6 * 8
        ' Tendons and polylines are indexed from 1; each centreline is duplicated so tagging and
        ' drawing do not change the model's tendon.
        For j As Int32 = 1 To ntens
            With mysd.Tendons(j)
                tens(j) = .CLPlan.Duplicate
            End With
        Next
        tens.AssignDispTag(RCDetViewItems.TendonCLine.ToString)

        For j As Int32 = 1 To ntens
            With tens(j)
                Dim np As Int32 = .Points.Count
                ' Both symbols start as defaults, so an end type that is neither Jack nor Anchor
                ' still yields a symbol object to tag.
                Dim tl, tr As New sSymbol2D
                Dim fce As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(mysd.Tendons(j).JackingForce, DataTypes.Force)
                fce += $" {cApp.WorkUnits.UnitLabel(DataTypes.Force, True)}"
                Select Case mysd.Tendons(j).StartType
                    Case DetTendonEndTypes.Jack
                        tl = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(.Points(1), .Points(2)))
                        Dim tep As New sLine2D(.Points(1), .Points(2))
                        ' Extends the first segment backwards at its start so Pt1 moves outward
                        ' past the tendon end, placing the force text clear of the jack symbol.
                        tep.ExpandShrink(fsize, 0, False)
                        Dim tx As New sTextBox(fce, tep.Pt1, tep.AngleDeg)
                        tx.DisplayTag = RCDetViewItems.TendonForceL.ToString
                        an += 1
                        annsTE.Items(an) = tx
                    Case DetTendonEndTypes.Anchor
                        tl = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(.Points(1), .Points(2)))
                End Select
                Select Case mysd.Tendons(j).EndType
                    Case DetTendonEndTypes.Jack
                        ' The end symbol's line runs from the last point towards the one before,
                        ' so it points back along the tendon like the start symbol does.
                        tr = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(.Points(np), .Points(np - 1)))
                        Dim tep As New sLine2D(.Points(np - 1), .Points(np))
                        ' At the far end only Pt2 is extended, so the text lands beyond the last
                        ' point.
                        tep.ExpandShrink(0, fsize, False)
                        Dim tx As New sTextBox(fce, tep.Pt2, tep.AngleDeg)
                        tx.DisplayTag = RCDetViewItems.TendonForceR.ToString
                        an += 1
                        annsTE.Items(an) = tx
                    Case DetTendonEndTypes.Anchor
                        tr = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(.Points(np), .Points(np - 1)))
                End Select


                tl.DisplayTag = RCDetViewItems.TendonEnds.ToString
                tr.DisplayTag = RCDetViewItems.TendonEnds.ToString
                tl.ScaleY = 1.25
                tr.ScaleY = 1.25


                Dim s As String = mysd.Tendons(j).PropType
                Dim cl As New sLine2D(.Points(1), .Points(2))
                ' The property type label sits at the midpoint of the first segment and follows
                ' that segment's angle.
                Dim tb As New sTextBox(s, cl.GetMidPoint, cl.AngleDeg)
                tb.DisplayTag = RCDetViewItems.BeamNo.ToString

                ' Reserves three slots at once and fills them downwards: label at an, start symbol
                ' at an - 1, end symbol at an - 2.
                an += 3
                annsTE.Items(an) = tb
                annsTE.Items(an - 1) = tl
                annsTE.Items(an - 2) = tr
            End With
        Next

        ' Cuts the annotation array down to the slots actually used.
        ReDim Preserve annsTE.Items(an)
        ins.Annotations.Add(annsTE)
        ins.Plines.Add(tens)

        ''move mark to location
        ins.FinalizeView()
        inView.View2D = ins
    End Function
    ''' <summary>
    ''' Builds the indicative plan: tendons are grouped into calls, each call gets one callout, its
    ''' drawn tendon, end symbols and profile level texts. With no tendons or no call groups the
    ''' view is left unchanged.
    ''' </summary>
    Private Function AddIndicativeTendonsToPlanView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim mysd As sSDModel = cAppDet.DetModel.GetSDModel
        Dim ntens As Int32 = mysd.Tendons.Count
        If ntens > 0 Then
            Dim tenLine As New sLine3D()
            Dim mrkpt As New sPoint3D
            Dim nullB As New sBounds3D
            Dim myus As Double = inView.ScaleX
            Dim myvs As Double = inView.ScaleY
            Dim sdslbs As sSDSlabOutlines = CType(cAppDet.DetModel, cDetModelSAFE).GetSDModel.Slabs
            Dim mvw As New cDetBaseView("ID", "Slab Framing Plan", MemberDetViewTypes.PlanNoBars, myus, myvs, nullB, Me, tenLine, mrkpt, "")
            CType(CType(cAppDet.DetModel(DetModelTypes.Slabs), cDetSubModelSlabs).DetObjects.Item(0), cDetObjectSlab).GenerateNewView(mvw)
            Dim mv0 As sView2D = mvw.View2D
            ' Slab section marks from the framing plan are hidden so they do not clash with tendon
            ' callouts.
            mv0.SetAliveForDispTag(RCDetViewItems.SectionMarkSlab.ToString, False)
            Dim newView As New sView2D("")
            newView.Add(mv0)
            ' Each call adds one callout and two end symbols; the room for ntens * 20 is trimmed
            ' after the loops.
            Dim annsTE As New sAnnotations2D(ntens * 20)
            Dim tPlines As New sPolyLines2D
            Dim an As Int32 = 0
            Dim tcallGrs As sSDTendonCallGroups = mysd.Tendons.GetCallGroups()
            Dim nGroups As Integer = tcallGrs.Count
            If nGroups > 0 Then
                For i = 1 To nGroups
                    Dim tCalls As sSDTendonCallsInPlan = tcallGrs.Items(i).GetTendonCalls(72)
                    For j As Int32 = 1 To tCalls.Count
                        Dim rft As sSDTendon = tCalls(j).RefTendon
                        ' Only the call's reference tendon is drawn and labelled, even when the
                        ' call covers several tendons.
                        Dim tPline As sPolyLine2D = rft.CLPlan.Duplicate
                        Dim cal As String = tCalls.Items(j).GetForceCaption(18)
                        Dim callCL As sLine2D = tCalls.Items(j).CLine
                        Dim tens2Leader As Double = callCL.Length
                        Dim smallArcOffset As Double = 0.2 * tens2Leader
                        Dim co0 As New sCallOut2D(cal)
                        ' A call covering several tendons gets a dotted extent callout. Its points
                        ' run from YLeft - 3 to -YRight + 3 with a midpoint at 0, built in a local
                        ' frame, rotated by the call line angle and moved to the call line start.
                        If tCalls.Items(j).Tendons.Count > 1 Then
                            co0.COType = CallOutTypes.ExtentWithDots
                            co0.PointsGlobal = True
                            co0.Points = New sPoints2D(3)
                            co0.Points.Points(1) = New sPoint2D(smallArcOffset, tCalls.Items(j).YLeft - 3)
                            co0.Points.Points(2) = New sPoint2D(smallArcOffset, -tCalls.Items(j).YRight + 3)
                            co0.Points.Points(3) = New sPoint2D(smallArcOffset, 0)
                            co0.Rotate(-callCL.AngleDeg)
                            co0.Move(callCL.Pt1.X, callCL.Pt1.Y)
                        ElseIf tCalls.Items(j).Tendons.Count = 1 Then
                            ' A single-tendon call gets a plain callout at the call line midpoint,
                            ' sized from the drawing setup for this view's scale.
                            Dim calloutSize As Double = cAppDet.PrefMain.Drg.Setup.CallOutSizeInModelUnits(myus)
                            co0 = New sCallOut2D(cal, callCL.GetMidPoint.X, callCL.GetMidPoint.Y, calloutSize, calloutSize)
                        End If
                        co0.DisplayTag = RCDetViewItems.RebarSlabPlanCall.ToString

                        an += 1
                        annsTE.Items(an) = co0
                        tPlines.Add(tPline)
                        Dim markLines As New sLines2D(0)
                        ' Level texts and their mark lines are added straight to the view;
                        ' markLines is replaced inside GetLevelTextPoints through ByRef.
                        Dim lvlTxtPts As sAnnotations2D = GetLevelTextPoints(rft, callCL, 0, markLines, sdslbs)
                        newView.Annotations.Add(lvlTxtPts)
                        newView.Lines.Add(markLines)

                        Dim npts As Int32 = tPline.Points.Count
                        Dim tl, tr As New sSymbol2D
                        Select Case rft.StartType
                            Case DetTendonEndTypes.Jack
                                tl = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(tPline.Points(1), tPline.Points(2)))
                            Case DetTendonEndTypes.Anchor
                                tl = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(tPline.Points(1), tPline.Points(2)))
                        End Select
                        Select Case rft.EndType
                            Case DetTendonEndTypes.Jack
                                tr = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(tPline.Points(npts), tPline.Points(npts - 1)))
                            Case DetTendonEndTypes.Anchor
                                tr = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(tPline.Points(npts), tPline.Points(npts - 1)))
                        End Select
                        tl.DisplayTag = RCDetViewItems.TendonEnds.ToString
                        tr.DisplayTag = RCDetViewItems.TendonEnds.ToString
                        tl.ScaleY = 1.25
                        tr.ScaleY = 1.25
                        ' The start symbol goes in slot an and the end symbol in an - 1.
                        an += 2
                        annsTE.Items(an) = tl
                        annsTE.Items(an - 1) = tr
                    Next
                Next
                ReDim Preserve annsTE.Items(an)
                tPlines.AssignDispTag(RCDetViewItems.TendonCLine.ToString)
                newView.Annotations.Add(annsTE)
                newView.Plines.Add(tPlines)
                newView.FinalizeView()
                inView.View2D = newView
            End If
        End If
    End Function
    ''' <summary>
    ''' Labels the high and low points of a tendon profile with their distances from the slab
    ''' surfaces. It returns the texts and passes the matching tick lines back through outMarkLins,
    ''' all placed in plan relative to the call line inCL.
    ''' </summary>
    Private Function GetLevelTextPoints(inTen As sSDTendon, inCL As sLine2D, InYOffset As Double, ByRef outMarkLins As sLines2D, inSlabOLs As sSDSlabOutlines) As sAnnotations2D
        Dim tPLineLeft As sPolyLine2D = inTen.GenerateElevationPline(1, 1)
        ' A second copy of the elevation is flipped about the X axis so the peak finder run on it
        ' returns the profile's low points; those points are flipped back afterwards.
        Dim tPLineRight As sPolyLine2D = inTen.GenerateElevationPline(1, 1)
        tPLineRight.FlipAboutAxis(FlipAxisTypes.GlobalX)
        Dim topPoints As sPoints2D = inTen.GetTopPeakYPoints(tPLineLeft, 10, 24)
        Dim botPoints As sPoints2D = inTen.GetTopPeakYPoints(tPLineRight, 10, 24)
        botPoints.FlipAboutAxis(FlipAxisTypes.GlobalX, True)
        Dim countTopP As Int32 = topPoints.Count
        Dim countBotP As Int32 = botPoints.Count
        Dim cnt As Int32
        Dim groutAnns As New sAnnotations2D((countTopP + countBotP) * 2)
        ' Texts are placed on polylines offset 18 units to each side of the centreline: top points
        ' on one side, bottom points on the other.
        Dim groutDist As Double = 18
        Dim angto As Double = inCL.AngleDeg
        Dim tenCL As sPolyLine2D = inTen.CLPlan.Duplicate
        Dim tenLine As sLine2D = inTen.GetCLine2D
        Dim tpangle As Double = tenLine.AngleDeg
        ' Moves the plan centreline to start at the origin and rotates it by the tendon line
        ' angle, so distances along it can be matched to the elevation X values.
        tenCL.Move(-tenLine.Pt1.X, -tenLine.Pt1.Y)
        tenCL.Rotate(tpangle)

        Dim groutLine As sPolyLine2D = tenCL.GetOffsetPLine(groutDist)
        Dim grubLine As sPolyLine2D = tenCL.GetOffsetPLine(-groutDist)
        outMarkLins = New sLines2D(((countTopP + countBotP) * 2))
        Dim markCount As Int32 = 0
        For i As Int32 = 1 To topPoints.Count

            cnt += 1
            Dim xpos As Double = topPoints.Points(i).X
            ' Elevation X is used as a distance along the offset line for the text position and
            ' along the centreline for the slab level lookup.
            Dim pt As sPoint2D = groutLine.GetPointAtDistance(xpos)
            Dim ptb As sPoint2D = tenCL.GetPointAtDistance(xpos)
            Dim tx As Double = pt.X
            Dim ty As Double = pt.Y
            Dim tyb As Double = ptb.Y
            ' The centreline point is mapped back to plan using the call line's angle and start,
            ' so the slab outline test runs in model coordinates.
            ptb.Rotate(-angto)
            ptb.Move(inCL.Pt1.X, inCL.Pt1.Y)
            Dim slbLevel As Double = GetSlabSurfaceLevel(inSlabOLs, ptb, False)
            Dim ntp As New sPoint2D(tx, ty)
            ' A top point reports its depth below the slab top; a top level of 0 and a point at
            ' -50 give 50.
            Dim elev As Double = slbLevel - topPoints.Points(i).Y
            Dim elevTx As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(elev, DataTypes.XSSize)
            Dim text As New sTextBox(elevTx, ntp, 0)
            text.DisplayTag = RCDetViewItems.TendonEleCordy.ToString
            ' The text is rotated with the call line while its reference point is turned back and
            ' moved, following the same mapping as the mark lines.
            text.Rotate(angto)
            text.RefPoint.Rotate(-angto)
            text.Move(inCL.Pt1.X, inCL.Pt1.Y)
            groutAnns.Items(cnt) = text

            ''mark line
            markCount += 1
            Dim nline As New sLine2D(tx, tyb, tx, ty)
            ' The tick runs from the centreline to the offset line, then is shortened by half the
            ' offset (9 units) at its outer end so it stops short of the text.
            nline.ExpandShrink(0, (-groutDist) / 2, False)
            nline.DispTag = RCDetViewItems.SlabOL.ToString
            nline.Rotate(-angto)
            nline.Move(inCL.Pt1.X, inCL.Pt1.Y)
            outMarkLins.Lines(markCount) = nline

        Next
        For i As Int32 = 1 To botPoints.Count

            cnt += 1
            Dim xpos As Double = botPoints.Points(i).X
            Dim pt As sPoint2D = grubLine.GetPointAtDistance(xpos)
            Dim ptb As sPoint2D = tenCL.GetPointAtDistance(xpos)
            Dim tx As Double = pt.X
            Dim ty As Double = pt.Y
            Dim tyb As Double = ptb.Y
            ptb.Rotate(-angto)
            ptb.Move(inCL.Pt1.X, inCL.Pt1.Y)
            Dim slbLevel As Double = GetSlabSurfaceLevel(inSlabOLs, ptb, True)
            Dim ntp As New sPoint2D(tx, ty)
            ' A bottom point reports its height above the slab soffit, so both values are positive
            ' when the tendon is inside the slab.
            Dim elev As Double = botPoints.Points(i).Y - slbLevel
            Dim elevTx As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(elev, DataTypes.XSSize)
            Dim text As New sTextBox(elevTx, ntp, 0)
            text.DisplayTag = RCDetViewItems.TendonEleCordy.ToString
            text.Rotate(angto)
            text.RefPoint.Rotate(-angto)
            text.Move(inCL.Pt1.X, inCL.Pt1.Y)
            groutAnns.Items(cnt) = text

            markCount += 1
            Dim nline As New sLine2D(tx, tyb, tx, ty)
            nline.ExpandShrink(0, (-groutDist) / 2, False)
            nline.DispTag = RCDetViewItems.SlabOL.ToString
            nline.Rotate(-angto)
            nline.Move(inCL.Pt1.X, inCL.Pt1.Y)
            outMarkLins.Lines(markCount) = nline
        Next
        ' Both arrays were sized for two entries per point but get one each, so they are cut to
        ' the counts used.
        ReDim Preserve groutAnns.Items(cnt)
        ReDim Preserve outMarkLins.Lines(markCount)
        Return groutAnns
    End Function
    ''' <summary>
    ''' Returns the level of the first slab outline whose mid-plane contains the point. The top is
    ''' OffsetZ and the bottom is OffsetZ minus Thickness, so OffsetZ 0 with Thickness 200 gives
    ''' -200. If no outline contains the point, the Double default 0 is returned.
    ''' </summary>
    Private Function GetSlabSurfaceLevel(inOls As sSDSlabOutlines, inPt As sPoint2D, inBot As Boolean) As Double
        For i As Int32 = 1 To inOls.Count
            If inOls.Items(i).MidPlane.CheckPointInside(inPt) Then
                Dim zoff As Double = inOls.Items(i).OffsetZ
                If inBot Then
                    zoff -= inOls.Items(i).Thickness
                    Return zoff
                End If
                Return zoff
            End If
        Next

    End Function
    ''' <summary>
    ''' Takes the view content from the rebar schedule's table, titled with the view caption.
    ''' </summary>
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse

        inView.View2D = myRebarSched.RebarTableView(inView.Caption)

    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse

        inView.View2D = myRebarSched.RebarScheduleView(inView.Caption)

    End Function
    ''' <summary>
    ''' Builds the quantities table: one row per section type with its total length, then the sheath
    ''' total and the jacking and anchor end counts. If the table is taller than the sheet's net
    ''' height less 3, it is split into side-by-side tables.
    ''' </summary>
    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim boq As sSDTendonBOQList = GenerateBOQ()
        Dim sllist As sSDTendonBOQList = boq.GetSectionLengthSummary

        ' Rows are one header, one per section type and three summary rows; three section types
        ' give 7 rows and a height of 7 * 0.25 + 0.5 = 2.25.
        Dim nrows As Integer = sllist.Count + 3 + 1

        If nrows = 1 Then nrows = 2

        Dim ncols As Integer = 3
        Dim boqHeight As Double = nrows * 0.25 + 0.5
        Dim titleboxheight As Double = cAppDet.PrefMain.Drg.Setup.GetNetHeight - 3
        Dim titleboxwidth As Double = 3
        ' add a boq table
        Dim ustring As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQLength, True)
        Dim uvol As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQWPerL, True)
        Dim uwei As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQWeight, True)

        Dim tbm As New cGrEntTable(0, 0, titleboxwidth, boqHeight, nrows, ncols, True, True, True, "1111", False)
        tbm.HeaderLines = 1
        Dim rP As Integer = 1
        With tbm
            .UseAllCapText = False
            .Caption = inView.Caption
            .BorderFormat = New sDrawProperties(System.Drawing.Color.Black, 2)
            .DefineColumn(1, 0.7, "Sr. No", HorAlignTypes.Mid)
            .DefineColumn(2, 2.0, "Item", HorAlignTypes.Left)
            .DefineColumn(3, 1.0, "Quantity", HorAlignTypes.Left)
            .DefineRow(rP, 1.25, VerAlignTypes.Mid, "Sr. No.", "Item", "Quantity")
            .SetRowFormat(rP, System.Drawing.Color.Black, System.Drawing.Color.White, 10, True, False, VerAlignTypes.Mid, False, 0)
            Dim ha As sDetAppActivation = cAppDet.DetActivation
            Dim tot As Double = 0
            For i As Int32 = 1 To sllist.Count
                rP += 1
                Dim mylen As Double = sllist(i).Length
                Dim strlen As String = cApp.WorkUnits.ConvertUnitAndFormatBarLengthForBOQ(mylen)
                ' The serial number is the row index minus the header, so numbering starts at 1.
                tbm.DefineRow(rP, 0.5, VerAlignTypes.Mid, (rP - 1).ToString, sllist(i).SectID, strlen)
                tot += mylen
            Next
            rP += 1
            Dim strtot As String = cApp.WorkUnits.ConvertUnitAndFormatBarLengthForBOQ(tot)
            ' The sheath length is the sum of all section lengths, since every tendon needs
            ' sheathing along its full length.
            tbm.DefineRow(rP, 0.5, VerAlignTypes.Mid, (rP - 1).ToString, "Sheeth", strtot)
            rP += 1
            tbm.DefineRow(rP, 0.5, VerAlignTypes.Mid, (rP - 1).ToString, "Jacking Ends", boq.GetAnchorCount(DetTendonEndTypes.Jack).ToString)
            rP += 1
            tbm.DefineRow(rP, 0.5, VerAlignTypes.Mid, (rP - 1).ToString, "Anchor Ends", boq.GetAnchorCount(DetTendonEndTypes.Anchor).ToString)

        End With

        Dim newview As New sView2D("")
        newview.Caption.Visible = False
        If boqHeight > titleboxheight Then
            Dim ttbl As sTextTable = tbm.TextTable
            ' With a height of 10 and an available height of 4, the table splits into Ceiling(2.5)
            ' = 3 parts, each shifted right by its index times the table width plus 0.5, that is
            ' 0, 3.5 and 7.
            Dim nsplit As Integer = CInt(Math.Ceiling(boqHeight / titleboxheight))
            Dim stbls As sTextTables = ttbl.SplitEqually(nsplit)
            For t As Int32 = 1 To stbls.Count
                stbls.Tables(t).TransLocal.Dx = (t - 1) * (titleboxwidth + 0.5)
                stbls.Tables(t).Border.X1 = (t - 1) * (titleboxwidth + 0.5)
                newview.Tables.Add(stbls.Tables(t))
            Next
        Else
            newview.Tables.Add(tbm.TextTable)
        End If
        ' The entity list and bounds are refreshed after the tables are added so the view can be
        ' sized and placed.
        newview.UpdateEntitiesList()
        newview.ComputeBounds()


        inView.View2D = newview
    End Function
    Private Function GenerateBOQ() As sSDTendonBOQList
        ' Reads items 0 to Count - 1. Every item read must be a
        ' cDetObjTendon or the cast throws.
        Dim rfTens As Integer = DetObjects.Count - 1
        ' Each entry uses the object's zero-based position as its ID and measures length along the
        ' tendon's 3D curve, not its plan length.
        Dim boq As New sSDTendonBOQList(0)
        For i As Int32 = 0 To rfTens
            Dim rft As sSDTendon = CType(DetObjects.Item(i), cDetObjTendon).SDTendonObject
            Dim mylen As Double = rft.Curve3D.ComputeLength
            Dim vol As New sSDTendonBOQItem(i.ToString, rft.PropType, mylen, rft.StartType, rft.EndType)
            boq.Add(vol)
        Next
        Return boq
    End Function

End Class

''' <summary>
''' Holds a set of rebar sizes; BarSizes is used from index 1 to NumberBarSizes.
''' </summary>
Public Structure sRebarSetZENLELIX
    Dim BarSizes() As sRebarZENLELIX
    Dim NumberBarSizes As Int32
    Dim NumberBarTypes As Int32
    Dim BarSizeTypes() As String
    Dim BarSamples() As String
    Dim BarSizeTypeUnit() As Int32
    Dim TotalBarSizes As Int32
    ''' <summary>
    ''' Bubble sort by area over items 1 to NumberBarSizes. next_swap keeps the last swapped
    ''' position, so each pass stops where the previous pass last swapped, and sorting ends after a
    ''' pass with no swaps.
    ''' </summary>
    Public Sub SortByArea(Optional ByRef Descending As Boolean = False)
        Dim lbound As Int32 = 1
        Dim ubound As Int32 = NumberBarSizes
        Dim tbub As Int32
        Dim next_swap As Int32
        Dim temp As sRebarZENLELIX
        Dim a As Double
        next_swap = ubound
        Do While next_swap <> 0
            tbub = next_swap - 1
            next_swap = 0

            For j As Int32 = lbound To tbub
                temp = BarSizes(j).Duplicate
                a = BarSizes(j + 1).Area
                ' Xor with Descending flips the swap test, so the default order is ascending and a
                ' true flag gives descending.
                If (temp.Area > a) Xor Descending Then
                    BarSizes(j) = BarSizes(j + 1).Duplicate
                    BarSizes(j + 1) = temp.Duplicate
                    next_swap = j
                End If
            Next j
        Loop
    End Sub
    ''' <summary>
    ''' A zero-based result puts names at 0 to N - 1. Otherwise the array has N + 1 slots, names sit
    ''' at 1 to N and slot 0 stays Nothing; for N = 3 that is a size-4 array with names at 1, 2 and
    ''' 3.
    ''' </summary>
    Public Function GetBarNames(inZeroBAsed As Boolean) As String()
        Dim ansAS() As String
        Dim zbdrv As Int32 = 0
        If inZeroBAsed Then zbdrv = 1
        ReDim ansAS(NumberBarSizes - zbdrv)
        For i As Int32 = 1 To NumberBarSizes

            ansAS(i - zbdrv) = BarSizes(i).Name

        Next
        Return ansAS
    End Function

End Structure

Public Structure sRebarZENLELIX
    Dim Name As String
    Dim Alive As Boolean
    Dim Area As Double
    Dim Diameter As Double
    Dim UnitType As Int32 ' used in the STAAD table
    Dim RType As RebarSetTypesZENLELIX

    ''' <summary>
    ''' Copies the fields one by one into a new value.
    ''' </summary>
    Public Function Duplicate() As sRebarZENLELIX
        Return New sRebarZENLELIX With {
            .Name = Me.Name,
            .Alive = Me.Alive,
            .Area = Me.Area,
            .Diameter = Me.Diameter,
            .UnitType = Me.UnitType,
            .RType = Me.RType
            }

    End Function
End Structure

Public Structure sRebarCallParts
    Dim Barcall As String
    Dim BarSize As String
    Dim Nbars As String
    Dim Spacing As String
    Dim Mark As String
    Dim Sufix As String
    Dim Prefix As String
    ''' <summary>
    ''' Stores a clone of the given call text; the other parts stay Nothing until set.
    ''' </summary>
    Sub New(inBarCall As String)
        Barcall = inBarCall.Clone
    End Sub

    Public Sub Parse()

    End Sub

End Structure
