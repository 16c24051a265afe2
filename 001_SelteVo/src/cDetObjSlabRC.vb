' Details the reinforcement of a concrete slab model. It turns the model's slabs, waffles,
' openings, beams, walls, columns, rebar strips and tendons into detail regions with reinforcement
' quads and bars, then draws them as plan, section, Ast profile, table and 3D views. Assigning
' SDSlabObject removes nested duplicate slabs and creates the default view set. GenerateRebars
' then builds myDetRegions (one per strip segment, plus extra top regions at segment ends) and
' myDetWaffles, which every later rebar view, schedule, edit and 3D routine reads. Plan geometry
' is cached in myPlanView and in myZPlanes (plan polygons grouped by level, highest first), and
' region and section code rebuilds myZPlanes while it is still Nothing. Region geometry lives in a
' local frame with CLOrginal.Pt1 at the origin and the line along +X, so consumers rotate by the
' negative line angle and move to Pt1 to get back to plan.
Option Compare Text
Option Strict Off
Option Explicit On


''' <summary>
''' Option Compare Text and Option Strict Off are in force. String tests such as "Top", "DR" and
''' "Opening" ignore case, and narrowing or late-bound conversions compile without casts, such as
''' assigning a line Tag to a rib Direction.
''' </summary>
Public Class cDetObjSlabRC
    Inherits cDetObjectSlab

    ''' <summary>
    ''' The slab model being detailed. Every geometry query reads from it, and CleanUpSlabAreas and
    ''' the region builders change its slab list and opening flags in place.
    ''' </summary>
    Private mySDObj As sSDSlabObject
    ''' <summary>
    ''' Plan polygons grouped by level. Slot 0 is unused and the slots run from the highest ZLevel
    ''' down. GeneratePlanView also appends every opening as a hole polygon to every plane.
    ''' </summary>
    Private myZPlanes() As sObjectsAtZPlane

    ''' <summary>
    ''' Copy of the largest midplane found by GetLargestSlab, waffles included. Its bounds set the
    ''' point-merge tolerance in GenerateRebars, and GenerateRebarPlanView clips strip centrelines
    ''' to it.
    ''' </summary>
    Private myBigPG As sPolygon2D
    ''' <summary>
    ''' This is the 1-based index of the largest slab midplane (waffles left out), set by GetLargestSlab.
    ''' </summary>
    Private myBigOLID As Integer
    ''' <summary>
    ''' Plan shown while editing, created by GenerateRebarPlanForEditing. SetDetRegion,
    ''' SelectAtPoint and Draw2D dereference it, so that method must run before any of them.
    ''' </summary>
    Private myEditingView As cGrView2D
    ''' <summary>
    ''' Wrapper for the region picked by SetDetRegion or SelectAtPoint. Both reset it to Nothing
    ''' before searching, so a failed pick leaves no current region.
    ''' </summary>
    Private myCurrDetRegion As cDetRegionSlab
    ''' <summary>
    ''' Highlight outline of the current region. A DispTag of "OK" tells Draw2D to draw it, and an
    ''' empty tag hides it.
    ''' </summary>
    Private myCurrDetRegOL As sPolygon2D

    ''' <summary>
    ''' Detail regions, 1-based. GenerateRebars adds one per rebar strip segment, followed by the
    ''' top-only regions from AddAddtionalDetQuadsAtSegmentEnds.
    ''' </summary>
    Private myDetRegions As sDetailRegions
    ''' <summary>
    ''' One detailed waffle per model waffle, filled by GenerateRebarsForWaffles only when the model
    ''' has waffles.
    ''' </summary>
    Private myDetWaffles As sDetailRegionsWaffle
    ''' <summary>
    ''' Cached plan geometry. myHasPlanView marks it valid until ResetBaseViewsForUpdating clears
    ''' the flag.
    ''' </summary>
    Private myPlanView As sView2D
    Private myHasPlanView As Boolean = False

    ''' <summary>
    ''' Bar extent backup taken when editing starts. Slot k holds the extents of every peak in
    ''' region k's top quads, then its bottom quads; slot 0 is unused.
    ''' </summary>
    Private myBackUpExts() As sRebarExtents
    ''' <summary>
    ''' Copy of the regions read from XML. ApplyEditedRebarsToCurrent synchronises the current
    ''' regions against this set.
    ''' </summary>
    Private myOldDetRegions As sDetailRegions

    ''' <summary>
    ''' The XMLTag set here forms the closing tag that ReadLocalObjectsFromXML watches for. Material
    ''' properties start from a zero-valued set until GenerateRebars reads the largest slab's.
    ''' </summary>
    Public Sub New()
        Caption = "Slab"
        XMLTag = "DetObjSlabRC"
        MemberType = MemberTypes.Slab
        myMatProps = New sMatPropRC(0.0#)
    End Sub

    ''' <summary>
    ''' Same as the default constructor, but with the given ID name and member type.
    ''' </summary>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        Caption = "Slab"
        IDName = inIDName
        MemberType = inType
        XMLTag = "DetObjSlabRC"
        myMatProps = New sMatPropRC(0.0#)
    End Sub

    ''' <summary>
    ''' The setter order matters. CleanUpSlabAreas sorts and purges the new model's slabs before
    ''' DefineDefaultViews reads the bounds, and the slab preferences are read again each time a
    ''' model is assigned.
    ''' </summary>
    Public Overrides Property SDSlabObject() As sSDSlabObject
        Get
            SDSlabObject = mySDObj
        End Get
        Set(ByVal Value As sSDSlabObject)
            mySDObj = Value
            MyBase.Caption = mySDObj.Caption
            CleanUpSlabAreas()
            myDetPref = cAppDet.PrefMain.Memb.Slab
            DefineDefaultViews()
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inherited myDetPref under the slab-specific preference type, hiding the base
    ''' property.
    ''' </summary>
    Public Shadows ReadOnly Property DetPref() As sDOPrefSlab
        Get
            DetPref = myDetPref
        End Get
    End Property

    ''' <summary>
    ''' Adds the default base views: six plan variants, a tendon layout only when tendons exist,
    ''' NoOfXS cuts across Y, then NoOfXS cuts across X, and the two Ast profile views. One running
    ''' counter, k1, numbers the sections from 1 to 2·NoOfXS. It picks their captions and is stored
    ''' in IDTag for the section marks.
    ''' </summary>
    Private Sub DefineDefaultViews()
        Dim tBounds2D As sBounds2D = mySDObj.ComputeBounds
        ' Plan views get zero bounds and the default, unassigned tViewLine and tViewDir, because
        ' only section views use a cut line.
        Dim tBounds3D As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim tViewLine As sLine3D
        Dim tViewDir As sPoint3D
        Dim tDefSx As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        Dim tDefSy As Double = tDefSx
        Dim tCName As String = ""

        If mySDObj.Caption <> "" Then
            tCName = mySDObj.Caption & ":"
        End If

        '--------------------------------------------------------------------------------------------------
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Rebar Plan"), MemberDetViewTypes.Plan, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Top Rebar Plan"), MemberDetViewTypes.PlanTop, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Bottom Rebar Plan"), MemberDetViewTypes.PlanBot, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")

        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Rebar Plan - All Bars"), MemberDetViewTypes.PlanAllBars, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Top Rebar Plan - All Bars"), MemberDetViewTypes.PlanAllBarsTop, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Bottom Rebar Plan - All Bars"), MemberDetViewTypes.PlanAllBarsBot, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")

        ' Without tendons no tendon layout view is created, so no empty tendon drawing appears.
        If mySDObj.Tendons.Count > 0 Then
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Tendon Layout"), MemberDetViewTypes.PlanTendons, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "")
        End If

        '--------------------------------------------------------------------------------------------------
        Dim tNoOfSec As Integer

        ' Section scales: the vertical scale is half the horizontal one, so a ScaleXsX of 48 gives
        ' 24 for Y.
        tDefSx = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleXsX
        tDefSy = tDefSx / 2.0#
        tNoOfSec = cAppDet.PrefMain.Memb.Slab.DefScales.NoOfXS

        Dim tY1 As Double, tY2 As Double, tX1 As Double, tX2 As Double
        Dim tZ1 As Double = -1.0#, tZ2 As Double = 100.0#
        Dim tSp As Double

        ' Far and Near values beyond ±10000 are treated as unset and replaced by 0, so the 36-unit
        ' margins below fall around zero instead of around a huge value.
        If Math.Abs(tBounds2D.Far) > 10000 Then
            tBounds2D.Far = 0
        End If
        If Math.Abs(tBounds2D.Near) > 10000 Then
            tBounds2D.Near = 0
        End If

        ' Section vertical range runs from 36 below Far to 36 above Near. GenerateSectionView
        ' clips section and elevation polygons to these MinY and MaxY values.
        tY1 = tBounds2D.Far - 36.0#
        tY2 = tBounds2D.Near + 36.0#
        ' Cut lines overhang the slab by 10% of its width on each side.
        tX1 = tBounds2D.MinX - tBounds2D.Width * 0.1
        tX2 = tBounds2D.MaxX + tBounds2D.Width * 0.1

        Dim tSName As String
        Dim k1 As Integer = 0
        ' First loop: horizontal cuts at constant Y, spread over the height.
        For k As Integer = 1 To tNoOfSec
            k1 += 1
            ' Cut k sits at k/(N+1) of the height plus 100, falling back to the plain fraction
            ' when that passes the top. With MinY 0, height 600 and N 2 the cuts are 300 and 500.
            ' With height 200 the second would be 233.3, so it reverts to 133.3.
            tSp = tBounds2D.MinY + tBounds2D.Height * k / (tNoOfSec + 1)
            tSp += 100.0#
            If tSp > (tBounds2D.MinY + tBounds2D.Height) Then
                tSp = tBounds2D.MinY + tBounds2D.Height * k / (tNoOfSec + 1)
            End If
            tViewLine = New sLine3D(tX1, tSp, 0, tX2, tSp, 0)
            ' Section bounds: X from -1 to the cut length plus 2, Y as above, Z from -1 to 100.
            ' GenerateSectionView uses MaxZ as the depth of the elevation view behind the cut.
            tBounds3D = New sBounds3D(-1, tY1, tZ1, ((tX2 - tX1) + 2.0#), tY2, tZ2)

            tSName = tCName & cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionCaption(k1)
            ' IDTag keeps the running number so GeneratePlanView can print the matching section
            ' name at the cut mark.
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), tSName, MemberDetViewTypes.Section, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "").IDTag = k1
        Next k

        ' Second loop: vertical cuts at constant X, placed by the same rule along the width. These
        ' views reuse the tBounds3D last built in the first loop, which is still all zeros when
        ' NoOfXS is 0.
        tY1 = tBounds2D.MinY - tBounds2D.Height * 0.1
        tY2 = tBounds2D.MaxY + tBounds2D.Height * 0.1

        For k As Integer = 1 To tNoOfSec
            k1 += 1
            tSp = tBounds2D.MinX + tBounds2D.Width * k / (tNoOfSec + 1)
            tSp += 100.0#
            If tSp > (tBounds2D.MinX + tBounds2D.Width) Then
                tSp = tBounds2D.MinX + tBounds2D.Width * k / (tNoOfSec + 1)
            End If
            tViewLine = New sLine3D(tSp, tY1, 0, tSp, tY2, 0)
            tSName = tCName & cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionCaption(k1)
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), tSName, MemberDetViewTypes.Section, tDefSx, tDefSy, tBounds3D, tViewLine, tViewDir, "").IDTag = k1
        Next k

        tDefSx = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        ' Ast profile views use ScaleX on both axes. The view line passed is the last section's,
        ' and GenerateAstProfileView does not read it.
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Reinforcement Profile: Layer-A"), MemberDetViewTypes.AstProfileA, tDefSx, tDefSx, tBounds3D, tViewLine, tViewDir, "")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), (tCName & "Reinforcement Profile: Layer-B"), MemberDetViewTypes.AstProfileB, tDefSx, tDefSx, tBounds3D, tViewLine, tViewDir, "")

        ' Points the base view collection back at this object.
        myBaseViews.SetDetObject(Me)

    End Sub

    ''' <summary>
    ''' Builds the drawing for one base view by its type and leaves it in inView.View2D. It
    ''' registers this object as cAppDet.CurrentDetObj before any generation and returns OK
    ''' whichever branch ran.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse

        ' MemberType is forced back to Slab on every call.
        MemberType = MemberTypes.Slab
        cAppDet.CurrentDetObj = Me

        Select Case inView.ViewType
            Case MemberDetViewTypes.Plan
                ' Layer IDs appear in bar callouts only on the combined plan. The top-only and
                ' bottom-only plans switch them off, and the all-bars plans leave the flag as it
                ' was.
                cAppDet.AllowLayerIDInBarCall = True
                GeneratePlanView(inView)
                ' Arguments after the view are: all bars off, then the top flag, then the bottom
                ' flag. The combined plan shows both layers as callouts.
                AddRebarsToPlanView(inView, False, True, True)

            Case MemberDetViewTypes.PlanTop
                cAppDet.AllowLayerIDInBarCall = False
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, False, True, False)

            Case MemberDetViewTypes.PlanBot
                cAppDet.AllowLayerIDInBarCall = False
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, False, False, True)

            ' All-bar plans add bars only when DetRunOptions.GenAllBarsInPlan is on; otherwise
            ' only the outline plan is drawn.
            Case MemberDetViewTypes.PlanAllBars
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, True, True, True)

            Case MemberDetViewTypes.PlanAllBarsTop
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, True, True, False)

            Case MemberDetViewTypes.PlanAllBarsBot
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, True, False, True)

            Case MemberDetViewTypes.PlanNoBars
                GeneratePlanView(inView)

            Case MemberDetViewTypes.PlanTendons
                GeneratePlanView(inView)
                ' Every tendon is drawn, whatever layer is named.
                AddTendonsToPlanView(inView, "ALL")
            Case MemberDetViewTypes.Section
                GenerateSectionView(inView, True)
            Case MemberDetViewTypes.SectionNoBars
                GenerateSectionView(inView, False)
            ' Bill of quantities, schedule and table views all copy the first view of the same
            ' type from the parent object.
            Case MemberDetViewTypes.BOQ
                GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarSchedule
                GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarTable
                GenerateRebarTableView(inView)
            Case MemberDetViewTypes.AstProfileA
                GenerateAstProfileView(inView, RebarStripLayerTypes.StripA)
            Case MemberDetViewTypes.AstProfileB
                GenerateAstProfileView(inView, RebarStripLayerTypes.StripB)
        End Select

        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Clearing myHasPlanView makes the next plan or profile view rebuild the plan geometry instead
    ''' of reusing the cache.
    ''' </summary>
    Public Overrides Sub ResetBaseViewsForUpdating()
        MyBase.ResetBaseViewsForUpdating()
        myHasPlanView = False
    End Sub

    ''' <summary>
    ''' Creates a base view owned by this object and adds it to myBaseViews with an empty key. It
    ''' returns the view so callers can set IDTag.
    ''' </summary>
    Public Overrides Function AddNewBaseView(ByVal inID As String, ByVal inCap As String, ByVal inType As MemberDetViewTypes, ByVal inScaleX As Double, ByVal inScaleY As Double, ByVal inViewBound As sBounds3D, ByVal inViewLine As sLine3D, ByVal inViewDir As sPoint3D, Optional ByVal inSubType As String = "") As cDetBaseView

        Dim tNewBaseView As New cDetBaseView(inID, inCap, inType, inScaleX, inScaleY, inViewBound, Me, inViewLine, inViewDir, inSubType)
        myBaseViews.Add(tNewBaseView, "")

        Return tNewBaseView
    End Function


    ''' <summary>
    ''' Plan bounds of the model, flattened to Z = 0 at both ends.
    ''' </summary>
    Public Overrides Function Bounds() As sBounds3D
        Dim tB As sBounds2D = mySDObj.ComputeBounds
        Dim tB3 As New sBounds3D(tB.MinX, tB.MinY, 0, tB.MaxX, tB.MaxY, 0)
        Bounds = tB3
    End Function

    ''' <summary>
    ''' Combined material values: the highest concrete strength over slabs, and the highest rebar
    ''' yield and smallest top and bottom covers over rebar strips. Covers start at 1E+09 and stay
    ''' there when there are no strips. Strips with bottom covers 0.75 and 1.0 give CoverB 0.75.
    ''' </summary>
    Public Overrides Function GetMatProps() As sMatPropRC
        Dim tMatProp As sMatPropRC
        tMatProp.ConcFc = 0
        tMatProp.CoverB = 1.0E+09
        tMatProp.CoverT = 1.0E+09

        For k As Integer = 1 To mySDObj.Slabs.Count
            tMatProp.ConcFc = Math.Max(tMatProp.ConcFc, mySDObj.Slabs(k).MatProps.ConcFc)
        Next k

        For k As Integer = 1 To mySDObj.RebarStrips.Count
            tMatProp.RebarFy = Math.Max(tMatProp.RebarFy, mySDObj.RebarStrips(k).RebarFy)
            tMatProp.CoverB = Math.Min(tMatProp.CoverB, mySDObj.RebarStrips(k).CoverBot)
            tMatProp.CoverT = Math.Min(tMatProp.CoverT, mySDObj.RebarStrips(k).CoverTop)
        Next k
        GetMatProps = tMatProp
    End Function

    ''' <summary>
    ''' Plan bounds taken straight from the model.
    ''' </summary>
    Public Overrides Function PlaneBounds() As sBounds2D
        PlaneBounds = mySDObj.ComputeBounds
    End Function

    ''' <summary>
    ''' Builds the slab outline plan shared by the plan-type views: slab and waffle polygons grouped
    ''' by level, openings, beam and rib outlines, walls and columns below and above, section cut
    ''' marks and a caption. With full detailing (quick detailing off), polygons on one level are
    ''' merged and lines under higher levels are marked hidden; quick mode skips those steps.
    ''' </summary>
    Private Function GeneratePlanView(ByVal inView As cDetBaseView) As FunctionResponse
        ' The plan geometry is built once and reused until ResetBaseViewsForUpdating. Later calls
        ' only rescale the grids to the requesting view and take its caption.
        If myHasPlanView = True Then
            ' The point-merge tolerance is left alone on this path because no geometry is rebuilt.
            For k As Integer = 1 To myPlanView.GridSystems.Count
                myPlanView.GridSystems.GridSys(k).SetScaleFactor(inView.ScaleX)
            Next k
            myPlanView.Caption.MainText = inView.Caption
            inView.View2D = myPlanView
            Return FunctionResponse.OK
        End If

        Dim tView2D As New sView2D("")
        Dim i As Integer
        ' Full detailing (quick detailing off) turns on polygon merging and hidden-line marking
        ' below.
        Dim tAddOffsetOutline As Boolean = Not cAppDet.Detailer.UseQuickDetailing
        Dim j As Integer
        Dim tStart As Integer

        ' Grid systems come from the model and are rescaled to the requesting view's horizontal
        ' scale.
        tView2D.GridSystems = mySDObj.GridSystems
        For k As Integer = 1 To tView2D.GridSystems.Count
            tView2D.GridSystems.GridSys(k).SetScaleFactor(inView.ScaleX)
        Next k

        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset
        Dim tBounds As New sBounds2D(0)
        Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
        Dim tPlines As sLines2D = New sLines2D(0)
        Dim tLines As sLines2D

        ' Resets to a single unused slot. GetUpperBound(0) is then 0, so the plane loops below do
        ' nothing when the slab has no polygons.
        ReDim myZPlanes(0)
        tPolygons.UpdateBounds(tBounds)

        ' The point-merge tolerance scales with the slab: AverageSize / 10000, clamped to
        ' 0.01..0.2. An average size of 600 gives 0.06; 5000 would give 0.5 and is cut to 0.2; 50
        ' gives 0.005 and is raised to 0.01. ReSetPointMerge restores it at the end.
        Dim rMerge As Double = tBounds.AverageSize / 10000.0#
        If rMerge > 0.2 Then rMerge = 0.2
        If rMerge < 0.01 Then rMerge = 0.01
        cApp.Tol.SetPointMerge(rMerge)

        ' Everything up to the beam step needs at least one slab or waffle polygon.
        If tPolygons.Count > 0 Then
            Dim k As Integer, n As Integer
            ' Fills myZPlanes from the plan polygons, highest level first.
            SeperatePolygonsByZOffset(tPolygons)

            ' Every opening is added as a hole to every level, so an opening cuts all slab levels
            ' in plan.
            j = mySDObj.Openings.Count
            k = myZPlanes.GetUpperBound(0)
            Dim tOffsetLines As sLines2D
            Dim tOffset As Double


            For i = 1 To j

                Dim tOpenings As sSDOpeningOutline

                tOpenings = mySDObj.Openings(i)

                ' The opening outline is duplicated before CheckAndFix and IsHole are applied, so
                ' these changes stay off the model.
                Dim OpeningMidPlane As sPolygon2D = tOpenings.MidPlane.Duplicate()

                OpeningMidPlane.CheckAndFix()

                OpeningMidPlane.IsHole = True

                For m As Integer = 1 To k
                    ' Appends at index Count + 1 by growing Polygons by one slot.
                    n = myZPlanes(m).Pgs.Count + 1
                    ReDim Preserve myZPlanes(m).Pgs.Polygons(n)
                    myZPlanes(m).Pgs.Polygons(n) = OpeningMidPlane
                Next

            Next

            ' For each level: take the level of the first polygon, merge overlapping polygons in
            ' full mode, then close, simplify and reassign that level to every resulting polygon.
            j = myZPlanes.GetUpperBound(0)
            For i = 1 To j
                With myZPlanes(i)
                    n = .Pgs.Count

                    If n > 0 Then
                        Dim ptZ As Double = .Pgs.Polygons(1).LevelZ

                        If tAddOffsetOutline Then
                            .Pgs.MergeOneByOneNew()

                        End If

                        For m As Integer = 1 To .Pgs.Count
                            .Pgs.Polygons(m).ClosePolygon()
                            .Pgs.Polygons(m).RemoveIntermediatePoints()
                            .Pgs.Polygons(m).LevelZ = ptZ
                        Next m
                    End If

                End With

            Next i


            ' tPlines keeps every level's outline lines unsplit. Beam and wall lines are later
            ' split against it.
            For i = 1 To j
                tOffsetLines = myZPlanes(i).Pgs.GetLines
                tPlines.Add(tOffsetLines)
            Next

            ' Works on a duplicate of the outline lines. They are split where they cross and
            ' coincident copies are dropped, keeping the higher one. In full mode they are then
            ' split at level outlines, and those covered by a higher level are marked hidden.
            tLines = tPlines.Duplicate
            tLines.DevideForSelfIntersections()
            RemoveLinesHidenByOthers(tLines)
            If tAddOffsetOutline Then
                MarkLinesHidenByPolygons(myZPlanes, tLines, True)
            End If

            n = tLines.Count
            For i = 1 To n
                tLines.Lines(i).DispTag = RCDetViewItems.SlabOL.ToString
            Next i

            tView2D.Lines.Add(tLines)


            'Check Openings
            tOffset = -cAppDet.PrefMain.Tol.Gen.ObjShrink
            tLines = mySDObj.Openings.GetMarkLines(tOffset)

            tLines.Add(mySDObj.Openings.GetOutLines)

            j = myZPlanes.GetUpperBound(0)
            tStart = tLines.Count
            ' tStart fixes the count so that only the lines gathered above are tested.
            For i = 1 To tStart
                tLines.Lines(i).Alive = False
                Dim tPt As sPoint2D = tLines.Item(i).GetMidPoint()
                For m = 1 To j
                    With myZPlanes(m)
                        n = .Pgs.Count
                        For p = 1 To n
                            If .Pgs(p).IsHole = False Then
                                If .Pgs(p).CheckPointInside(tPt) = True Then
                                    tLines.Lines(i).Alive = True
                                    Exit For
                                End If
                            End If
                        Next p
                    End With
                    ' Stops at the first level that contains the midpoint.
                    If tLines.Lines(i).Alive = True Then Exit For
                Next
            Next
            tLines.Purge()

            tLines.AssignDispTag(RCDetViewItems.SlabOL.ToString)
            tView2D.Lines.Add(tLines)

        End If

        '--------------------------------------------------------------------------------------------------
        ' Add Beams
        tLines = GenerateBeamRibLinesInPlan()
        ' Beam, drop and rib lines. In full mode they are split at the unsplit slab outlines,
        ' hidden under higher levels, and removed where they coincide with level polygon edges.
        If tAddOffsetOutline = True Then
            tLines.DevideForLineIntersections(tPlines, False)
            MarkLinesHidenByPolygons(myZPlanes, tLines)
            RemoveLinesOnPolygonEdges(myZPlanes, tLines)
        End If

        tLines.AssignDispTag(RCDetViewItems.BeamOL.ToString)
        tView2D.Lines.Add(tLines)

        '--------------------------------------------------------------------------------------------------
        ' Add Walls and Columns that runs below the section cut
        tLines = GenerateWallColumnLinesBelowPlan()

        ' Walls and columns below the slab are handled like beams. The hidden-line step does not
        ' split them again, since they were just split against the slab outlines.
        If tAddOffsetOutline = True Then
            tLines.DevideForLineIntersections(tPlines, False)
            MarkLinesHidenByPolygons(myZPlanes, tLines, False)
            RemoveLinesOnPolygonEdges(myZPlanes, tLines)
        End If

        tLines.AssignDispTag(RCDetViewItems.WallOL.ToString)
        tView2D.Lines.Add(tLines)

        '--------------------------------------------------------------------------------------------------
        ' Add Wall Columns that runs Above the section cut
        Dim WallColPolygons As sPolygons2D
        ' Walls and columns above the slab: their outlines are drawn as cut edges, and their
        ' polygons, returned through WallColPolygons, are drawn as filled areas.
        tLines = GenerateWallColumnLinesAbovePlan(WallColPolygons)

        WallColPolygons.AssignDispTag(RCDetViewItems.WallFill.ToString)
        tLines.AssignDispTag(RCDetViewItems.WallXS.ToString)

        tView2D.Lines.Add(tLines)
        tView2D.Areas.Add(WallColPolygons)
        '--------------------------------------------------------------------------------------------------

        tLines = New sLines2D(0)
        Dim tAnnos As New sAnnotations2D(0)

        ' Base views are zero-based here. Each live section view adds its cut line and a section
        ' mark, named from its IDTag and linked to the view's IDName.
        For i = 0 To myBaseViews.Count - 1

            ' Both section types count, with or without bars, and a view must be alive.
            If (myBaseViews.Item(i).ViewType = MemberDetViewTypes.Section Or myBaseViews.Item(i).ViewType = MemberDetViewTypes.SectionNoBars) And myBaseViews.Item(i).Alive = True Then
                Dim tSL As New sLine2D(myBaseViews.Item(i).ViewLine.Pt1.X, myBaseViews.Item(i).ViewLine.Pt1.Y, myBaseViews.Item(i).ViewLine.Pt2.X, myBaseViews.Item(i).ViewLine.Pt2.Y)
                tLines.Add(tSL)
                Dim tSecCapX As String
                tSecCapX = cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionName(CInt(myBaseViews.Item(i).IDTag))
                tAnnos.Add(New sSectionCut2D(tSecCapX, DetModelTypes.Slabs, myBaseViews.Item(i).IDName, tSL) With {.DisplayTag = RCDetViewItems.SectionMarkSlab.ToString})
            End If

        Next

        tAnnos.AssignDispTag(RCDetViewItems.SectionMarkSlab.ToString)
        tView2D.Annotations.Add(tAnnos)

        ' When the model has a caption, a sub-caption with the object caption is placed at the
        ' centre of the slab polygon bounds.
        If mySDObj.Caption <> "" Then
            Dim tTBox As New sTextBox("(" & Caption & ")", tBounds.GetMidPoint(), 0)
            tTBox.DisplayTag = RCDetViewItems.ViewCaptionSub.ToString
            tView2D.Annotations.Add(tTBox)
        End If

        tView2D.Caption.MainText = inView.Caption
        tView2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString

        ' The finished view becomes the plan cache and its bounds are kept in myPlanViewBounds
        ' before the tolerance is restored.
        tView2D.FinalizeView()
        myPlanViewBounds = tView2D.Bounds
        inView.View2D = tView2D
        myPlanView = tView2D
        myHasPlanView = True
        ' Restores the tolerance that was raised or lowered for this slab above.
        cApp.Tol.ReSetPointMerge()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Adds rebar graphics over an existing plan for the requested top and bottom layers. It draws
    ''' either every bar as lines (only when the run option allows) or bar callouts per peak.
    ''' </summary>
    Private Function AddRebarsToPlanView(ByVal inView As cDetBaseView, ByVal inShowAllBars As Boolean, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As FunctionResponse
        Dim tView2D As sView2D

        If inShowAllBars = True Then
            If cAppDet.DetRunOptions.GenAllBarsInPlan Then
                tView2D = GenerateAllRebarView(inView, inAddTopBars, inAddBotBars)
                inView.AddToView2D(tView2D)
            End If
        Else
            tView2D = GenerateRebarPlanView(inView, inAddTopBars, inAddBotBars)
            inView.AddToView2D(tView2D)
        End If

    End Function

    ''' <summary>
    ''' Draws tendons. Each plan centreline becomes a polyline, with a symbol at each end by end
    ''' type (circle for an anchor, jack symbol for a jack), the jacking force beside each jacking
    ''' end, and the tendon type text along the first segment. Annotation slots are reserved five
    ''' per tendon and trimmed to the number used.
    ''' </summary>
    Private Function AddTendonsToPlanView(ByVal inView As cDetBaseView, ByVal inLayer As String) As FunctionResponse

        Dim tView2D As New sView2D("")
        Dim tSize As Integer = mySDObj.Tendons.Count
        Dim tPlines As sPolyLines2D = New sPolyLines2D(tSize)
        Dim tAnno As sAnnotations2D = New sAnnotations2D(tSize * 5) 'five entry per Tendon
        Dim i As Integer
        Dim tTextCount As Integer = 0
        Dim tTG As sSDTendon
        ' Force text is placed 48 units beyond the tendon end by extending the end segment before
        ' taking its endpoint.
        Dim tEndOffset As Double = 48.0#

        ' Centrelines are duplicated so the drawing does not share points with the model's
        ' tendons.
        For i = 1 To tSize
            tTG = mySDObj.Tendons(i)
            tPlines.Item(i) = tTG.CLPlan.Duplicate()
        Next
        tPlines.AssignDispTag(RCDetViewItems.TendonCLine.ToString)

        For i = 1 To tSize
            Dim tCounts As Integer
            Dim tPline As sPolyLine2D = tPlines.Item(i)
            tCounts = tPline.Points.Count
            Dim LeftEnd As New sSymbol2D
            Dim RightEnd As New sSymbol2D
            Dim st As sTextBox
            Dim tFText As String
            Dim tLine As sLine2D
            Dim tTBox As sTextBox

            '-----------------------------------------------------------------------
            ' Add left end annotation (either Anchor or Jackend
            tFText = cApp.WorkUnits.ConvertUnitAndFormatNumber(mySDObj.Tendons(i).JackingForce, DataTypes.Force)

            ' The same force text, with its unit label, serves both ends.
            tFText = tFText & " " & cApp.WorkUnits.UnitLabel(DataTypes.Force, True)
            Select Case mySDObj.Tendons(i).StartType
                Case DetTendonEndTypes.Anchor
                    ' Symbols are oriented along the first segment (points 1 to 2), so each tendon
                    ' needs at least two points.
                    LeftEnd = New sSymbol2D(Symbol2DTypes.Circle, "", New sLine2D(tPlines.Item(i).Points(1), tPlines.Item(i).Points(2)))

                Case DetTendonEndTypes.Jack
                    LeftEnd = New sSymbol2D(Symbol2DTypes.Jack, "", New sLine2D(tPlines.Item(i).Points(1), tPlines.Item(i).Points(2)))
                    tLine = New sLine2D(tPlines.Item(i).Points(1), tPlines.Item(i).Points(2))
                    tLine.ExpandShrink(tEndOffset, 0, False)
                    st = New sTextBox(tFText, tLine.Pt1, tLine.AngleDeg())
                    st.DisplayTag = RCDetViewItems.TendonForceL.ToString
                    tTextCount += 1
                    tAnno.Items(tTextCount) = st
                Case Else
            End Select

            '-----------------------------------------------------------------------
            ' Add Right End annotation (either Anchor or Jackend
            Select Case mySDObj.Tendons(i).EndType
                Case DetTendonEndTypes.Anchor
                    ' The right end uses the last segment, from the last point back to the one
                    ' before it.
                    RightEnd = New sSymbol2D(Symbol2DTypes.Circle, "", New sLine2D(tPlines.Item(i).Points(tCounts), tPlines.Item(i).Points(tCounts - 1)))
                Case DetTendonEndTypes.Jack
                    RightEnd = New sSymbol2D(Symbol2DTypes.Jack, "", New sLine2D(tPlines.Item(i).Points(tCounts), tPlines.Item(i).Points(tCounts - 1)))
                    tLine = New sLine2D(tPlines.Item(i).Points(tCounts - 1), tPlines.Item(i).Points(tCounts))
                    tLine.ExpandShrink(0, tEndOffset, False)
                    st = New sTextBox(tFText, tLine.Pt2, tLine.AngleDeg())
                    st.DisplayTag = RCDetViewItems.TendonForceR.ToString
                    tTextCount += 1
                    tAnno.Items(tTextCount) = st
                Case Else
            End Select

            LeftEnd.DisplayTag = RCDetViewItems.TendonEnds.ToString
            RightEnd.DisplayTag = RCDetViewItems.TendonEnds.ToString
            LeftEnd.ScaleY = 1.25
            RightEnd.ScaleY = 1.25
            '-----------------------------------------------------------------------
            ' Add the tendon type text
            tLine = New sLine2D(tPlines.Item(i).Points(1), tPlines.Item(i).Points(2))
            tFText = mySDObj.Tendons(i).PropType
            tTBox = New sTextBox(tFText, tLine.GetMidPoint(), tLine.AngleDeg())
            tTBox.DisplayTag = RCDetViewItems.BeamNo.ToString
            ' Three slots are filled per tendon after any force texts: the type text at
            ' tTextCount, the left symbol at tTextCount-1 and the right symbol at tTextCount-2. A
            ' jack start and anchor end put the force at slot 1, then type, left and right at 4, 3
            ' and 2. Ends of any other type still add a default symbol.
            tTextCount += 3
            tAnno.Items(tTextCount) = tTBox
            tAnno.Items(tTextCount - 1) = LeftEnd
            tAnno.Items(tTextCount - 2) = RightEnd
        Next
        ' Trims the array of five slots per tendon to the slots actually filled.
        ReDim Preserve tAnno.Items(tTextCount)
        tView2D.Annotations.Add(tAnno)
        tView2D.Plines.Add(tPlines)
        tView2D.FinalizeView()
        inView.AddToView2D(tView2D)

    End Function

    ''' <summary>
    ''' Builds a section along the view's cut line. Only the slab portion within SlabWidthForXS of
    ''' the line is extracted. Slab, opening, beam and wall sections are clipped to the view's Y
    ''' limits, merged in full mode, and waffle rib sections are added. Columns, walls, beams and
    ''' slabs seen behind the cut, within ViewBounds.MaxZ, are drawn as elevation lines, followed by
    ''' grid lines, thickness dimensions and, when asked, rebar callouts.
    ''' </summary>
    Private Function GenerateSectionView(ByRef inView As cDetBaseView, ByVal inAddRebars As Boolean) As sView2D
        Dim tView2D As New sView2D("Section")

        Dim j1 As Integer

        Dim tViewLn As sLine3D = inView.ViewLine
        Dim tL As New sLine2D(tViewLn.Pt1.X, tViewLn.Pt1.Y, tViewLn.Pt2.X, tViewLn.Pt2.Y)
        Dim tSx As Double = inView.ScaleX, tSy As Double = inView.ScaleY
        Dim tAddRiseOutline As Boolean = Not cAppDet.Detailer.UseQuickDetailing
        ' Two tolerances change for the cut. The point merge comes from preferences and is
        ' restored near the end. The line-intersection tolerance is set equal to it until the rib
        ' sections are added, then set to 0.
        cApp.Tol.SetPointMerge(cAppDet.PrefMain.Tol.Gen.PointMerge)
        Dim tSlabLimitPoly As New sPolygon2D
        Dim tHlfWidth As Double = cAppDet.PrefMain.Tol.Gen.SlabWidthForXS / 2.0#
        ' The extraction strip spans half of SlabWidthForXS on each side of the cut line.
        tSlabLimitPoly.MakeFromLine(tL, -tHlfWidth, tHlfWidth, False)
        Dim tPart As sSDSlabPortion = mySDObj.ExtractPortion(tSlabLimitPoly, tL)
        cApp.Tol.LineIntersect = cApp.Tol.PointMerge
        ' Section polygons use distance along the cut line as X and elevation as Y. Ribs are left
        ' out here and added from the detailed waffles after merging.
        Dim tPgs As sPolygons2D = GetSectionPolygons(tL, tPart, True, False, True, True, inView.ViewBounds.MinY, inView.ViewBounds.MaxY)

        '-----------------------------------------------------------
        If tPgs.Count > 1 Then
            If tAddRiseOutline Then
                tPgs.MergeByParts(10.0#)
            End If
        End If

        ' Rib sections are added after the merge, so they stay separate polygons.
        tPgs = AddRibSectionsToSection(tL, tPart, tPgs)

        ' Later line operations in this method run with a zero intersection tolerance.
        cApp.Tol.LineIntersect = 0

        Dim tElePgs As sPolygons2D

        Dim tLines As sLines2D
        Dim j As Integer, t1 As Integer

        j1 = tPgs.Count
        For j = 1 To j1
            tPgs.Polygons(j).DispTag = RCDetViewItems.SlabXS.ToString
        Next j
        tView2D.Areas.Add(tPgs)

        ' Each elevation polygon's index is stored in its Tag. The clean-up below compares it with
        ' each line's Tag so a polygon never removes its own edges.
        tElePgs = GetElevationPolygons(tL, inView.ViewBounds.MaxZ, inView.ViewBounds.MinY, inView.ViewBounds.MaxY)

        j1 = tElePgs.Count
        For j = 1 To j1
            tElePgs.Polygons(j).Tag = CStr(j)
        Next j

        tLines = tElePgs.GetLines

        ' Waffle elevation lines from the detailed waffles are added to the polygon edges.
        Dim tLines2 As sLines2D = GetElevationLinesForSecetion(tL, inView.ViewBounds.MaxZ, inView.ViewBounds.MinY, inView.ViewBounds.MaxY)
        tLines.Add(tLines2)

        Dim tCounts As Integer
        Dim tPgh As sPolygon2D
        Dim tPoint As sPoint2D
        If tAddRiseOutline Then
            ' Full mode only. After splitting, a line is removed when another elevation polygon
            ' lies at the same level (within 5 × PointMerge, 0.25 for a merge of 0.05) and the
            ' line's midpoint is strictly inside it rather than on its boundary. The remaining
            ' lines then go through the polygons' hidden-line marking.
            tLines.DevideForSelfIntersections(True)
            tCounts = tLines.Count
            t1 = tElePgs.Count
            For j = 1 To t1
                For k As Integer = 1 To tCounts
                    If CInt(tLines.Item(k).Tag) <> j Then
                        If Math.Abs(tElePgs.Item(j).LevelZ - tLines.Item(k).LevelZ) <= cApp.Tol.PointMerge * 5.0# Then
                            tPoint = tLines.Item(k).GetMidPoint
                            tPgh = tElePgs.Item(j)
                            If tPgh.CheckPointOnBoundary(tPoint) = False Then
                                tPgh = tElePgs.Item(j)
                                If tPgh.CheckPointInside(tPoint) = True Then
                                    tLines.Lines(k).Alive = False
                                End If
                            End If
                        End If
                    End If
                Next k

            Next
            ' Drops the lines switched off above before hidden-line marking.
            tLines.Purge()

            tLines = tElePgs.MarkHiddenLines(tLines, True)

        End If


        ' Only elevation lines outside the cut section polygons are kept, so nothing is drawn over
        ' the cut concrete.
        tLines = tPgs.GetLinesOutside(tLines)
        Dim k1 As Integer


        k1 = tLines.Count
        For k = 1 To k1
            tLines.Lines(k).DispTag = RCDetViewItems.ColumnOL.ToString
        Next k
        tView2D.Lines.Add(tLines)


        ' h1 and h2 start as the view's top and bottom limits. h2 is reused later for plane
        ' levels.
        Dim h1 As Double = inView.ViewBounds.MaxY
        Dim h2 As Double = inView.ViewBounds.MinY
        Dim tGrd As sGridLines2D
        ' Grid lines crossing the cut come from the model's own grid systems, or from the
        ' detailing model's grids when the model has none.
        If mySDObj.GridSystems.Count > 0 Then
            tGrd = mySDObj.GridSystems.GetPlanGridLinesAccrossLine(tL)
        Else
            tGrd = cAppDet.DetModel.GetPlanGridLinesAccrossLine(tL)
        End If


        ' When any grid crosses the cut, two horizontal guide lines at the view limits are added
        ' so the vertical grid lines have a range to span. One orthogonal grid system at the
        ' view's X scale is then built from them.
        If tGrd.Count > 0 Then
            Dim tGLn As New sGridLine2D("", GridLineDirections.Y, h1, GridLineTypes.Guide)
            tGrd.Add(tGLn)
            tGLn = New sGridLine2D("", GridLineDirections.Y, h2, GridLineTypes.Guide)
            tGrd.Add(tGLn)
            ' Replaces any grid systems on the section view with this single system.
            tView2D.GridSystems = New sGridSystems2D(1)
            tView2D.GridSystems.GridSys(1) = New sGridSystem2D(tGrd, New sMargins2D(0, 0, 0, 0, True), GridSystemTypes.Ortho, tSx)
            tView2D.GridSystems.GridSys(1).GenerateLinesForGridLines()
        End If

        '--------------------------------------------------------------------------------------------
        ' Add Slab thickness and Dimensions
        Dim tSTDim As New sDimLines2D
        Dim tRd As Double
        Dim tText As String
        Dim tPg As sPolygon2D
        ' Thickness dimensions, one per plan level whose |Z| exceeds 4. myZPlanes comes from the
        ' plan view; while it is Nothing, no dimensions are added.
        If Not myZPlanes Is Nothing Then
            For k = 1 To myZPlanes.GetUpperBound(0)
                h2 = myZPlanes(k).ZLevel
                If Math.Abs(h2) > 4.0# Then
                    ' Looks for the smallest X among section vertices lying at that level; 1000000
                    ' means none was found.
                    tRd = 1000000.0#
                    For i = 1 To tPgs.Count
                        tPg = tPgs.Item(i)
                        For j = 1 To tPg.Points.Count
                            tPg = tPgs.Item(i)
                            If cApp.IsEqual(tPg.Points.Item(j).Y, h2) Then
                                tRd = Math.Min(tRd, tPg.Points.Item(j).X)
                            End If
                        Next
                    Next
                    If tRd < 1000000.0 Then
                        ' The dimension sits 9 to the left of that vertex, or 9 to the right (+18
                        ' from the left spot) when the left spot falls inside a section polygon. A
                        ' vertex at X 120 and level -8 puts the dimension at 111, or at 129 if
                        ' (111, -8) is inside concrete. It runs from 0 to the level and shows |Z|.
                        tRd = tRd - 9.0#
                        Dim tPt = New sPoint2D(tRd, h2)
                        For i = 1 To tPgs.Count
                            tPg = tPgs.Item(i)
                            If tPg.CheckPointInside(tPt) Then
                                tRd = tRd + 18.0#
                                Exit For
                            End If
                        Next
                        tText = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(h2), DataTypes.XSSize)
                        tSTDim.Add(New sDimLine2D(tText, tRd, 0, tRd, h2) With {.DispTag = RCDetViewItems.SlabXSDim.ToString})
                    End If
                End If
            Next
            ' The dimension set is added even when it is empty.
            tView2D.DimLines.Add(tSTDim)
        End If


        '--------------------------------------------------------------------------------------------
        ' Add Rebars
        If inAddRebars = True Then
            ' Rebar callouts for the cut. In full mode they are clipped to the inside of each
            ' section polygon in turn and invalid ones are removed, so bar lines stay inside the
            ' drawn concrete.
            Dim tView2DR As sView2D = GenerateRebarSectionView(inView, tL)

            If tAddRiseOutline Then
                Dim tCalls As sLineDotCalls = tView2DR.RebarCalls
                k1 = tPgs.Count
                For k = 1 To k1
                    tCalls.Clip(tPgs.Item(k), ClipReturnTypes.Inside)
                Next k
                tCalls.RemoveInvalid()
                tView2DR.RebarCalls = tCalls
            End If

            tView2D.Add(tView2DR)
        End If


        ' Restores the point-merge tolerance changed at the start.
        cApp.Tol.ReSetPointMerge()
        tView2D.Caption.MainText = inView.Caption
        tView2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        tView2D.FinalizeView()
        inView.View2D = tView2D
    End Function
    ''' <summary>
    ''' Draws the Ast profile of one strip layer over the plan. Provided profiles of every region
    ''' are refreshed from its quads and from each detailed waffle. One vertical scale is chosen for
    ''' all regions of both layers, so that the largest top plus largest bottom Ast spans 72 drawing
    ''' units. Only regions of inLayerID are then drawn.
    ''' </summary>
    Private Function GenerateAstProfileView(ByVal inView As cDetBaseView, ByVal inLayerID As RebarStripLayerTypes) As FunctionResponse

        '----------------------------------------------------------------------------------
        ' Build Profiles
        If myHasPlanView Then
            For k As Integer = 1 To myPlanView.GridSystems.Count
                myPlanView.GridSystems.GridSys(k).SetScaleFactor(inView.ScaleX)
            Next k
        Else
            GeneratePlanView(inView)
        End If

        ' Drawing on a duplicate keeps the profile graphics out of the cached plan.
        Dim tView2D As sView2D = myPlanView.Duplicate()
        Dim tView2Da As New sView2D
        Dim tRegionCount As Integer = myDetRegions.Count
        Dim tWaffleCount As Integer = myDetWaffles.Count
        Dim i As Integer, j As Integer
        Dim tDetR As sDetailRegionSlab

        Dim tTopAstProf As New sBounds1D(0)
        Dim tBotAstProf As New sBounds1D(0)

        For i = 1 To tRegionCount
            tDetR = myDetRegions.Item(i)
            ' Refreshes each region's provided profile from its own bars before the waffle
            ' contributions are added.
            tDetR.UpdateProvidedProfile()
            For j = 1 To tWaffleCount
                tDetR = myDetRegions.Item(i)
                tDetR.UpdateProvidedProfileFromWaffles(myDetWaffles.Item(j))
            Next
            tDetR = myDetRegions.Item(i)
            tTopAstProf.Update(tDetR.TopProf.GetMaxMinAst(AstProfileTypes.Provided))
            tDetR = myDetRegions.Item(i)
            tBotAstProf.Update(tDetR.BotProf.GetMaxMinAst(AstProfileTypes.Provided))
        Next


        ' Top maximum 3 and bottom maximum 1 give tsy = 72 / 4 = 18, so a top peak of 3 plots 54
        ' units above its line. A zero sum is replaced by 1 to avoid dividing by zero.
        Dim tScl As Double = tTopAstProf.Max + tBotAstProf.Max
        If tScl = 0 Then
            tScl = 1
        End If
        Dim tsy As Double = 72.0# / tScl


        ' The scale was found over all regions, but only regions of the requested layer are drawn.
        For i = 1 To tRegionCount
            If myDetRegions.Item(i).LayerID = inLayerID Then
                AddAstProfileToView(tView2Da, i, tsy)
            End If
        Next
        tView2D.Add(tView2Da)

        tView2D.Caption.MainText = inView.Caption
        tView2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = tView2D

    End Function

    ''' <summary>
    ''' Draws one region's profiles in its local frame, where X is distance along CLOrginal and Y is
    ''' Ast × inSY (upward for top, downward for bottom). The graphics are then rotated by the
    ''' negative line angle and moved to the line start. Required and provided Ast are separate
    ''' polygons, and each peak with positive required Ast gets a text giving the excess or
    ''' shortfall of provided over required as a percentage.
    ''' </summary>
    Private Sub AddAstProfileToView(ByRef inView As sView2D, ByVal inDrID As Integer, ByVal inSY As Double)


        ' The original centreline is the frame: its start is the origin, and its angle turns the
        ' local X axis into plan.
        Dim tBasePln As sLine2D = myDetRegions(inDrID).CLOrginal
        Dim tAngle As Double = tBasePln.AngleDeg()

        '-------------------------------------------------------------------------------------------------------
        ' Add Top Break To Outside Area
        Dim topReqArea As sPolygon2D = myDetRegions.Item(inDrID).TopProf.ToPolygon(inSY, AstProfileTypes.Required)
        Dim topProvArea As sPolygon2D = myDetRegions.Item(inDrID).TopProf.ToPolygon(inSY, AstProfileTypes.Provided)
        Dim textAnno As New sAnnotations2D(0)


        For i As Integer = 1 To myDetRegions(inDrID).TopProf.Peaks.Count
            With myDetRegions(inDrID).TopProf
                Dim tAreaAst As Double = .Peaks(i).High.Req
                If tAreaAst > 0 Then

                    ' Add text at Peak Location
                    Dim tDist As Double = .Peaks.Item(i).High.Dist
                    ' Texts start 6 above the peak height and are moved 6 more below, 12 in all,
                    ' keeping them above the curves that sit 6 above the line.
                    Dim tPt As New sPoint2D(tDist, tAreaAst * inSY + 6.0#)
                    Dim myAstPt As sSDAstPoint = .GetAstPointForDist(tDist)
                    ' For top peaks, the required value is raised to the largest required Ast
                    ' within 18 units either side of the peak. Bottom peaks use the point value
                    ' only.
                    Dim tnew As Double = .GetMaxReqAstForDistRange(tDist - 18.0, tDist + 18.0)
                    If tnew > myAstPt.Req Then myAstPt.Req = tnew

                    ' The percentage is (Prov - Req) / Req × 100, rounded to one decimal. Req 2.0
                    ' and Prov 2.5 give "Provided = 25 % (Over)", and Prov 1.8 gives "-10 %
                    ' (Under)". Required values of 0.1 or less get no text, which also keeps the
                    ' division away from zero.
                    If myAstPt.Req > 0.1 Then
                        Dim tD As Double = myAstPt.Prov - myAstPt.Req
                        Dim tText As String = "Provided = "
                        If (tD > 0) Then
                            tText = tText & Math.Round(((tD / (myAstPt.Req)) * 100.0), 1) & " % (Over)"
                        Else
                            tText = tText & Math.Round(((tD / (myAstPt.Req)) * 100.0), 1) & " % (Under)"
                        End If

                        Dim tTB As New sTextBox(tText, tPt, 0.0)
                        tTB.DispTag = RCDetViewItems.TendonEleCordy.ToString
                        textAnno.Add(tTB)

                    End If
                End If
            End With
        Next
        textAnno.Move(0.0, 6.0)

        ' Text reference points are rotated into plan only when the line is not horizontal. The
        ' move to the line start follows in every case.
        If tAngle <> 0.0 Then
            For i As Integer = 1 To textAnno.Count
                Dim tTB As sTextBox = CType(textAnno.Items(i), sTextBox)
                tTB.Angle = tBasePln.AngleDeg()
                tTB.RefPoint.Rotate(-tBasePln.AngleDeg())
                textAnno.Items(i) = tTB
            Next
        End If
        textAnno.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)

        ' Area transform order: offset 6 away from the line, rotate by the negative angle, then
        ' move to the line start.
        topReqArea.Move(0.0, 6.0)
        topReqArea.Rotate(-tAngle)
        topReqArea.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)
        topReqArea.DispTag = RCDetViewItems.AstProfileReq.ToString

        topProvArea.Move(0.0, 6.0)
        topProvArea.Rotate(-tAngle)
        topProvArea.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)
        topProvArea.DispTag = RCDetViewItems.AstProfileAct.ToString

        inView.Areas.Add(topProvArea)
        inView.Areas.Add(topReqArea)
        inView.Annotations.Add(textAnno)

        '-------------------------------------------------------------------------------------------------------
        ' Add Bottom Break To Outside Area
        Dim botReqArea As sPolygon2D = myDetRegions.Item(inDrID).BotProf.ToPolygon(-inSY, AstProfileTypes.Required)
        ' Bottom profiles are built with -inSY, so the curves and texts hang below the line, with
        ' the same 6 and 12 unit offsets mirrored.
        Dim botProvArea As sPolygon2D = myDetRegions.Item(inDrID).BotProf.ToPolygon(-inSY, AstProfileTypes.Provided)
        Dim BextAnno As New sAnnotations2D(0)

        For i As Integer = 1 To myDetRegions(inDrID).BotProf.Peaks.Count
            With myDetRegions(inDrID).BotProf
                Dim tAreaAst As Double = .Peaks(i).High.Req
                If tAreaAst > 0.0# Then
                    ' Add text at Peak Location
                    Dim tDist As Double = .Peaks.Item(i).High.Dist
                    Dim tPt As New sPoint2D(tDist, -tAreaAst * inSY - 6.0#)
                    Dim myAstPt As sSDAstPoint = .GetAstPointForDist(tDist)
                    If myAstPt.Req > 0.1 Then
                        Dim tD As Double = myAstPt.Prov - myAstPt.Req
                        Dim tText As String = "Provided = "
                        If (tD > 0) Then
                            tText = tText & Math.Round(((tD / (myAstPt.Req)) * 100.0), 1) & " % (Over)"
                        Else
                            tText = tText & Math.Round(((tD / (myAstPt.Req)) * 100.0), 1) & " % (Under)"
                        End If

                        Dim tTB As New sTextBox(tText, tPt, 0.0)
                        tTB.DispTag = RCDetViewItems.TendonEleCordy.ToString
                        BextAnno.Add(tTB)
                    End If
                End If
            End With
        Next
        BextAnno.Move(0.0, -6.0)

        If tAngle <> 0.0 Then
            For i As Integer = 1 To BextAnno.Count
                Dim tTB As sTextBox = CType(BextAnno.Items(i), sTextBox)
                tTB.Angle = tBasePln.AngleDeg()
                tTB.RefPoint.Rotate(-tBasePln.AngleDeg())
                BextAnno.Items(i) = tTB
            Next

        End If
        BextAnno.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)

        botReqArea.Move(0.0, -6.0)
        botReqArea.Rotate(-tAngle)
        botReqArea.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)
        botReqArea.DispTag = RCDetViewItems.AstProfileReq.ToString

        botProvArea.Move(0.0, -6.0)
        botProvArea.Rotate(-tAngle)
        botProvArea.Move(tBasePln.Pt1.X, tBasePln.Pt1.Y)
        botProvArea.DispTag = RCDetViewItems.AstProfileAct.ToString


        inView.Areas.Add(botProvArea)
        inView.Areas.Add(botReqArea)
        inView.Annotations.Add(BextAnno)

    End Sub

    ''' <summary>
    ''' Copies the first view of the same type from the parent object. GetNewViewCopy makes a copy
    ''' of that view, and its View2D becomes this view's. When the parent has no such view, inView
    ''' is left unchanged.
    ''' </summary>
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim tObj As cDetailedObject = Parent
        Dim k As Integer

        For k = 0 To tObj.BaseViews.Count - 1
            If tObj.BaseViews.Item(k).ViewType = inView.ViewType Then
                Dim GV As cGrView2D, BV As cDetBaseView

                BV = tObj.BaseViews.Item(k)
                GV = tObj.GetNewViewCopy(BV.IDName, BV.Caption)

                inView.View2D = GV.View2D
                Return FunctionResponse.OK
            End If
        Next
    End Function

    ''' <summary>
    ''' Same lookup and copy as GenerateRebarTableView.
    ''' </summary>
    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim tObj As cDetailedObject = Parent
        Dim k As Integer

        For k = 0 To tObj.BaseViews.Count - 1
            If tObj.BaseViews.Item(k).ViewType = inView.ViewType Then
                Dim GV As cGrView2D, BV As cDetBaseView

                BV = tObj.BaseViews.Item(k)
                GV = tObj.GetNewViewCopy(BV.IDName, BV.Caption)

                inView.View2D = GV.View2D

                Return FunctionResponse.OK
            End If
        Next
    End Function

    ''' <summary>
    ''' Takes the table view generated by the bill-of-quantities object.
    ''' </summary>
    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myBOQRC.GenerateTableView()
    End Function

    ''' <summary>
    ''' Returns a duplicate of the largest midplane by absolute area, counting slabs and waffles
    ''' together, and records in myBigOLID the largest among slabs alone. Slab areas 100 and 300
    ''' with a waffle of 500 return the waffle's outline and set myBigOLID to 2.
    ''' </summary>
    Private Function GetLargestSlab() As sPolygon2D
        Dim tSize As Integer
        tSize = mySDObj.Slabs.Count
        Dim tWaffleCount As Integer = mySDObj.Waffles.Count

        Dim tPgCount As Integer
        Dim tPgs As New sPolygons2D(0)
        Dim tTempPg As sPolygon2D

        For i As Integer = 1 To tSize
            tPgs.Add(mySDObj.Slabs.Item(i).MidPlane)
        Next

        For i As Integer = 1 To tWaffleCount
            tPgs.Add(mySDObj.Waffles.Item(i).MidPlane)
        Next

        ' Slabs fill the first entries and waffles the rest.
        tPgCount = tPgs.Count

        Dim tID As Integer
        tID = 1
        Dim tA, tA1, tA2 As Double
        ' The material is read from Slabs, so myBigOLID is the largest slab proper; waffles carry
        ' no material.
        myBigOLID = Math.Min(1, tSize)
        For i As Integer = 1 To tPgCount
            tA = tPgs.Item(i).ComputeArea
            tA = Math.Abs(tA)
            If tA > tA1 Then
                tA1 = tA
                tID = i
            End If
            ' Only the first tSize entries are slabs, since slabs were added before waffles.
            If i <= tSize AndAlso tA > tA2 Then
                tA2 = tA
                myBigOLID = i
            End If
        Next i

        If tID > 0 Then
            tTempPg = tPgs.Item(tID).Duplicate
        End If

        GetLargestSlab = tTempPg
    End Function

    ''' <summary>
    ''' Removes slabs nested inside another slab of the same Z offset and thickness. After sorting
    ''' by area, each live slab i kills any later live slab j whose midplane, shrunk by 0.1, lies
    ''' inside slab i's midplane. The shrink lets a slab that shares edges with i still count as
    ''' inside. Only later slabs in the sorted order can be removed, and Purge drops them.
    ''' </summary>
    Private Sub CleanUpSlabAreas()
        Dim i As Integer
        Dim j As Integer
        Dim tSize As Integer

        mySDObj.Slabs.SortByArea(False)
        tSize = mySDObj.Slabs.Count
        For i = 1 To tSize
            ' All slabs are marked alive first, so Purge drops only those killed below.
            mySDObj.Slabs.Items(i).Alive = True
        Next

        tSize = mySDObj.Slabs.Count
        For i = 1 To tSize
            With mySDObj.Slabs.Items(i)
                If .Alive = True Then

                    For j = (i + 1) To tSize
                        If mySDObj.Slabs.Items(j).Alive = True Then
                            ' Offsets and thicknesses must match exactly; values differing by any
                            ' amount count as different slabs.
                            If .OffsetZ = mySDObj.Slabs.Items(j).OffsetZ Then
                                If .Thickness = mySDObj.Slabs.Items(j).Thickness Then
                                    Dim tExpOLn As sPolygon2D = mySDObj.Slabs.Items(j).MidPlane.Duplicate
                                    Dim tVal As Double = -0.1
                                    tExpOLn.Expand(tVal)
                                    ' Slab i must contain the shrunk copy of slab j; partial
                                    ' overlap keeps both.
                                    If .MidPlane.CheckInside(tExpOLn) = True Then
                                        mySDObj.Slabs.Items(j).Alive = False
                                    End If
                                End If
                            End If
                        End If
                    Next j
                End If
            End With
        Next i

        mySDObj.Slabs.Purge()

    End Sub

    ''' <summary>
    ''' Collects plan polygons of all slabs, with extra outlines for Z offsets when asked, and of
    ''' all waffles. AddPolygonFace stamps each with its level and section type, and the array is
    ''' trimmed to the k polygons added.
    ''' </summary>
    Private Function GetPlanPolygons(Optional ByVal inAddOutlineForOffset As Boolean = True) As sPolygons2D
        Dim i As Integer, j As Integer
        Dim tPgs As New sPolygons2D(100)
        Dim k As Integer = 0
        Dim tSlbOL As sSDSlabOutline
        Dim tSlbPgs As sPolygons2D
        Dim tSize As Integer
        Dim k1 As Integer

        tSize = mySDObj.Slabs.Count
        For i = 1 To tSize
            tSlbOL = mySDObj.Slabs.Item(i)
            tSlbPgs = tSlbOL.GetPolygonsInPlan(inAddOutlineForOffset)
            k1 = tSlbPgs.Count
            For j = 1 To k1
                tSlbPgs.Item(j).ComputeArea()
                AddPolygonFace(tPgs, k, tSlbPgs.Item(j), tSlbPgs.Item(j).LevelZ, tSlbOL.SectionType.ToString)
            Next
        Next i

        tSize = mySDObj.Waffles.Count
        For i = 1 To tSize
            Dim mWaffleOL As sSDWaffleOutline = mySDObj.Waffles.Item(i)
            Dim tWaffPg As sPolygons2D = mWaffleOL.GetPolygonsInPlan()
            k1 = tWaffPg.Count
            For j = 1 To k1
                AddPolygonFace(tPgs, k, tWaffPg.Item(j), tWaffPg.Item(j).LevelZ, mWaffleOL.SectionType.ToString)
            Next j
        Next i

        ' Trims the spare slots that AddPolygonFace reserved.
        ReDim Preserve tPgs.Polygons(k)

        Return tPgs
    End Function

    ''' <summary>
    ''' Collects section polygons along inLine into one array: slabs (when inSlabs), openings as
    ''' holes, waffle sections (when inSlabs, with ribs when inRibs), beams and walls. Slabs and
    ''' openings are merged by parts before the rest are added. The whole set is clipped to a box
    ''' from X 0 to the line length and from inZBelow to inZAbove.
    ''' </summary>
    Private Function GetSectionPolygons(ByVal inLine As sLine2D, ByVal inSp As sSDSlabPortion, ByVal inSlabs As Boolean, ByVal inRibs As Boolean, ByVal inBeams As Boolean, ByVal inWalls As Boolean, ByVal inZBelow As Double, ByVal inZAbove As Double) As sPolygons2D
        Dim i As Integer, j As Integer
        Dim tPgs As New sPolygons2D(100)
        Dim k As Integer = 0
        ' Slabs
        Dim tPgLim As sPolygon2D
        Dim tSlbOL As sSDSlabOutline
        Dim tSlbPgs As sPolygons2D
        Dim tSize As Integer
        Dim k1 As Integer

        If inSlabs = True Then
            tSize = inSp.Slabs.Count
            For i = 1 To tSize
                tSlbOL = inSp.Slabs.Item(i)
                tSlbPgs = tSlbOL.GetPolygonsInSection(inLine, inSp.Slabs)
                k1 = tSlbPgs.Count
                For j = 1 To k1
                    AddPolygonFace(tPgs, k, tSlbPgs.Item(j), tSlbPgs.Item(j).LevelZ, tSlbOL.SectionType.ToString)
                Next j
            Next i

        End If

        ' Openings
        tSize = inSp.Openings.Count
        For i = 1 To tSize
            Dim mOpeningOL As sSDOpeningOutline = inSp.Openings.Item(i)
            Dim tOpeinngPg As sPolygons2D = mOpeningOL.GetPolygonsInSection(inLine)
            k1 = tOpeinngPg.Count
            For j = 1 To k1
                ' Tagging with the Opening type name makes AddPolygonFace flag these polygons as
                ' holes.
                AddPolygonFace(tPgs, k, tOpeinngPg.Item(j), tOpeinngPg.Item(j).LevelZ, RALDARENSlabSectionTypes.Opening.ToString)
            Next j

        Next i
        ' Merging happens here, before waffles, beams and walls are added, so only slab and
        ' opening sections are combined.
        tPgs.MergeByParts(10.0#)

        ' Add Ribs
        If inSlabs = True Then
            tSize = inSp.Waffles.Count
            For i = 1 To tSize
                Dim mWaffleOL As sSDWaffleOutline = inSp.Waffles.Item(i)
                Dim tWaffPg As sPolygons2D = mWaffleOL.GetPolygonsInSection(inLine, inRibs)
                k1 = tWaffPg.Count
                For j = 1 To k1
                    AddPolygonFace(tPgs, k, tWaffPg.Item(j), tWaffPg.Item(j).LevelZ, mWaffleOL.SectionType.ToString)
                Next j
            Next i
        End If

        ' Beams
        If inBeams = True Then
            tSize = mySDObj.ContBeams.Count
            For i = 1 To tSize
                Dim tBeamOL As sSDRCContBeam = mySDObj.ContBeams.Item(i)
                Dim tBPgs As sPolygons2D = tBeamOL.GetPolygonsInSection(inLine, mySDObj.Slabs)
                k1 = tBPgs.Count
                For j = 1 To k1
                    AddPolygonFace(tPgs, k, tBPgs.Item(j), tBPgs.Item(j).LevelZ, "Beam")
                Next
            Next i

        End If

        If inWalls = True Then
            tSize = mySDObj.Walls.Count
            For i = 1 To tSize
                Dim tWallOL As sSDRCWall = mySDObj.Walls.Item(i)
                Dim tBPgs As sPolygons2D = tWallOL.GetPolygonsInSection(inLine)
                k1 = tBPgs.Count
                For j = 1 To k1
                    ' Wall sections are stamped with the "Beam" type name as well.
                    AddPolygonFace(tPgs, k, tBPgs.Item(j), tBPgs.Item(j).LevelZ, "Beam")
                Next
            Next i

        End If

        ReDim Preserve tPgs.Polygons(k)

        ' The clip box is built from a base line along X of the section's length, spanning
        ' inZBelow to inZAbove.
        tPgLim = New sPolygon2D()
        tPgLim.MakeFromLine(New sLine2D(0, 0, inLine.Length, 0), inZBelow, inZAbove, False)

        ' Only the parts of the polygons inside the box are kept.
        tPgs.Clip(tPgLim, ClipReturnTypes.Inside)

        Return tPgs

    End Function

    ''' <summary>
    ''' Lets each detailed waffle add its rib sections to inPgs, then returns that collection. With
    ''' no detailed waffles it is returned as given.
    ''' </summary>
    Private Function AddRibSectionsToSection(ByVal inLine As sLine2D, ByVal inSp As sSDSlabPortion, ByVal inPgs As sPolygons2D) As sPolygons2D
        If (myDetWaffles.Count > 0) Then
            For i = 1 To myDetWaffles.Count
                myDetWaffles.Items(i).AddRibSectionsToSection(inLine, inPgs)
            Next


            Return inPgs
        End If


        Return inPgs

    End Function

    ''' <summary>
    ''' Collects elevation polygons of columns, walls, beams and slabs seen from inLine within
    ''' inVeiewDepth, each stamped with its level. They are clipped to the same X and elevation box
    ''' as in GetSectionPolygons.
    ''' </summary>
    Private Function GetElevationPolygons(ByVal inLine As sLine2D, ByVal inVeiewDepth As Double, ByVal inZBelow As Double, ByVal inZAbove As Double) As sPolygons2D
        Dim i As Integer, j As Integer
        Dim tPgs As New sPolygons2D(100)
        Dim k As Integer = 0
        ' Slabs
        Dim tPgLim As sPolygon2D
        ' Columns
        Dim mColO As sSDRCColumn
        Dim tColPgs As sPolygons2D
        Dim tSize As Integer
        Dim k1 As Integer

        tSize = mySDObj.Columns.Count
        For i = 1 To tSize
            mColO = mySDObj.Columns.Item(i)
            tColPgs = mColO.GetPolygonsInElevation(inLine, inVeiewDepth)
            k1 = tColPgs.Count
            For j = 1 To k1
                AddPolygonFace(tPgs, k, tColPgs.Item(j), tColPgs.Item(j).LevelZ, "Columns")
            Next j
        Next i

        ' Walls
        Dim mWall As sSDRCWall, tWPgs As sPolygons2D
        tSize = mySDObj.Walls.Count
        For i = 1 To tSize
            mWall = mySDObj.Walls.Item(i)
            tWPgs = mWall.GetPolygonsInElevation(inLine, inVeiewDepth)
            k1 = tWPgs.Count
            For j = 1 To k1
                AddPolygonFace(tPgs, k, tWPgs.Item(j), tWPgs.Item(j).LevelZ, "Walls")
            Next j
        Next i

        ' Beams
        Dim mBeam As sSDRCContBeam, tBPgs As sPolygons2D
        tSize = mySDObj.ContBeams.Count
        For i = 1 To tSize
            mBeam = mySDObj.ContBeams.Item(i)
            tBPgs = mBeam.GetPolygonsInElevation(inLine, inVeiewDepth)
            k1 = tBPgs.Count
            For j = 1 To k1
                AddPolygonFace(tPgs, k, tBPgs.Item(j), tBPgs.Item(j).LevelZ, "Slabs")
            Next j
        Next i

        Dim tSectionPgs As sPolygons2D, tSlbOL As sSDSlabOutline
        tSize = mySDObj.Slabs.Count
        For i = 1 To tSize
            tSlbOL = mySDObj.Slabs.Item(i)
            tSectionPgs = tSlbOL.GetPolygonsInElevation(inLine, inVeiewDepth)
            k1 = tSectionPgs.Count
            For j = 1 To k1
                AddPolygonFace(tPgs, k, tSectionPgs.Item(j), tSectionPgs.Item(j).LevelZ, "Slabs")
            Next j
        Next i

        ReDim Preserve tPgs.Polygons(k)

        tPgLim = New sPolygon2D()
        tPgLim.MakeFromLine(New sLine2D(0, 0, inLine.Length, 0), inZBelow, inZAbove, False)

        tPgs.Clip(tPgLim, ClipReturnTypes.Inside)

        Return tPgs

    End Function

    ''' <summary>
    ''' Gathers elevation lines from every detailed waffle for the cut and removes duplicates. With
    ''' no waffles the result is empty.
    ''' </summary>
    Private Function GetElevationLinesForSecetion(ByVal inLine As sLine2D, ByVal inVeiewDepth As Double, ByVal inZBelow As Double, ByVal inZAbove As Double) As sLines2D
        Dim tLns As New sLines2D(0)

        Dim tLns1 As sLines2D
        Dim tSize = myDetWaffles.Count
        For i As Integer = 1 To tSize

            tLns1 = myDetWaffles.Items(i).GenerateElevationLinesForSection(inLine, inVeiewDepth)
            If tLns1.Count > 0 Then
                tLns.Add(tLns1)
            End If
        Next i

        tLns.RemoveDuplicate()
        Return tLns

    End Function

    ''' <summary>
    ''' Appends inPg at slot inK1 + 1 and stamps it with level inZ (also as every point's W) and
    ''' with the type name in ParentID. When the slot passes Count, the array grows with 100 spare
    ''' slots, for example from 100 to 201. Callers therefore keep inK1 as the true count and trim
    ''' with ReDim Preserve when done.
    ''' </summary>
    Private Sub AddPolygonFace(ByRef inPgs As sPolygons2D, ByRef inK1 As Integer, ByVal inPg As sPolygon2D, ByVal inZ As Double, ByVal inXSType As String)

        inK1 += 1
        If inK1 > inPgs.Count Then
            ' Grows the array well past the new index, so a long run of appends does not resize
            ' every time.
            ReDim Preserve inPgs.Polygons(inK1 + 100)
        End If

        inPgs.Polygons(inK1) = inPg
        inPgs.Polygons(inK1).LevelZ = inZ
        inPgs.Polygons(inK1).ParentID = inXSType
        inPgs.Polygons(inK1).Points.AssignW(inZ)

        ' This matches RALDARENSlabSectionTypes.Opening.ToString, so openings always become holes.
        If inXSType = "Opening" Then
            inPgs.Polygons(inK1).IsHole = True
        End If

    End Sub

    ''' <summary>
    ''' Merges each level's polygons in myZPlanes one by one and reassigns the level. It then turns
    ''' all level outlines into lines that are split at crossings, cleared of coincident copies,
    ''' marked hidden under higher levels and tagged as slab outline.
    ''' </summary>
    Private Function CombinePlanPolygons(ByVal inPgs As sPolygons2D) As sLines2D
        ' Merge the Polygon at the same level 
        Dim tZcnt As Integer = myZPlanes.GetUpperBound(0)
        Dim i As Integer
        Dim j As Integer
        Dim k1 As Integer

        For i = 1 To tZcnt
            With myZPlanes(i)
                k1 = .Pgs.Count
                If k1 > 0 Then
                    Dim tZZ As Double
                    tZZ = .Pgs.Polygons(1).LevelZ

                    ' This uses MergeOneByOne, where GeneratePlanView uses MergeOneByOneNew, and
                    ' it merges whatever the detailing mode.
                    .Pgs.MergeOneByOne()

                    For j = 1 To .Pgs.Count
                        .Pgs.Polygons(j).ClosePolygon()
                        .Pgs.Polygons(j).RemoveIntermediatePoints()
                        .Pgs.Polygons(j).LevelZ = tZZ
                    Next
                End If
            End With

        Next i

        '---------------------------------------------------------------------------------------
        ' Deal with Overlaping Polygons that are on the same plane
        Dim tPlines As sLines2D
        Dim tCombinedPlines As sLines2D
        For i = 1 To tZcnt
            tCombinedPlines = myZPlanes(i).Pgs.GetLines
            tPlines.Add(tCombinedPlines)
        Next i


        tPlines.DevideForSelfIntersections()

        RemoveLinesHidenByOthers(tPlines)
        MarkLinesHidenByPolygons(myZPlanes, tPlines)

        k1 = tPlines.Count
        For j = 1 To k1
            tPlines.Lines(j).DispTag = RCDetViewItems.SlabOL.ToString
        Next j

        Return tPlines
    End Function

    ''' <summary>
    ''' Groups polygons into myZPlanes by level. Distinct levels are collected with cApp.IsEqual,
    ''' the first value seen standing for its group, then sorted in descending order. Each plane
    ''' receives duplicates of the polygons matching its level. Levels 0, -4, 0, 2 give planes at 2,
    ''' 0 and -4, with both level-0 polygons in plane 2. With no polygons, myZPlanes keeps only its
    ''' unused slot 0.
    ''' </summary>
    Private Function SeperatePolygonsByZOffset(ByVal inPgs As sPolygons2D) As Boolean
        ' This function takes a series of polygons and sorts them by their Z level
        Dim tTotalPgNo As Integer = inPgs.Count
        Dim tNewPgNo As Integer = 0
        ReDim myZPlanes(tNewPgNo)

        ' Get ZLevel list from all polygons
        Dim tZList(tNewPgNo) As Double
        Dim j As Integer
        Dim k As Integer
        Dim tFound As Boolean
        Dim tZ As Double

        If tTotalPgNo > 0 Then
            For j = 1 To tTotalPgNo
                tFound = False
                tZ = inPgs(j).LevelZ
                For k = 1 To tNewPgNo
                    ' Levels within the application's equality tolerance count as the same plane.
                    If cApp.IsEqual(tZ, tZList(k)) Then
                        tFound = True
                        Exit For
                    End If
                Next k
                If tFound = False Then
                    tNewPgNo += 1
                    ReDim Preserve tZList(tNewPgNo)
                    tZList(tNewPgNo) = tZ
                End If
            Next j

            ' Sorting then reversing over indices 1..n leaves slot 0 untouched and puts the
            ' highest level first.
            Array.Sort(tZList, 1, tNewPgNo)
            Array.Reverse(tZList, 1, tNewPgNo)

            Dim tPgs() As sPolygons2D

            ReDim tPgs(tNewPgNo)
            ReDim myZPlanes(tNewPgNo)
            For k1 = 1 To tNewPgNo
                myZPlanes(k1).ZLevel = tZList(k1)
                For j = 1 To tTotalPgNo
                    If cApp.IsEqual(tZList(k1), inPgs(j).LevelZ) Then
                        tPgs(k1).Add(inPgs(j).Duplicate())
                        myZPlanes(k1).Pgs.Add(inPgs(j).Duplicate())
                    End If
                Next j

            Next
        End If


    End Function

    ''' <summary>
    ''' Among coincident lines (the same within the point-merge tolerance), keeps the one with the
    ''' higher LevelZ. When the levels are equal, the earlier line wins. Dead lines are then purged.
    ''' </summary>
    Private Sub RemoveLinesHidenByOthers(ByRef inLines As sLines2D)
        ' Identify Hidden Lines by other hidden Lines

        Dim i As Integer, j As Integer, tSize As Integer
        Dim k1 As Integer

        k1 = inLines.Count
        For i = 1 To k1
            If inLines(i).Alive = True Then
                tSize = inLines.Count
                For j = (i + 1) To tSize
                    If inLines(j).Alive = True Then
                        If inLines(i).IsSameAsLine(inLines(j), cApp.Tol.PointMerge) Then
                            ' A later line at an equal or lower level dies; otherwise the earlier
                            ' line dies and stops matching further lines.
                            If (inLines(j).LevelZ <= inLines(i).LevelZ) Then
                                inLines.Lines(j).Alive = False
                            Else
                                inLines.Lines(i).Alive = False
                            End If

                        End If
                    End If
                Next
            End If

        Next



        inLines.Purge()

    End Sub


    ''' <summary>
    ''' Marks as hidden any line lying below a level whose polygons contain its midpoint; the level
    ''' is taken from that plane's first polygon. When inSplitLines is set, lines are first split at
    ''' every plane's outlines so each piece lies wholly inside or outside. Lines whose midpoint
    ''' falls in an opening are then unhidden, because nothing covers them there.
    ''' </summary>
    Private Sub MarkLinesHidenByPolygons(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D, Optional ByVal inSplitLines As Boolean = False)
        Dim tNo As Integer = inList.GetUpperBound(0)
        Dim i As Integer, j As Integer, tSize As Integer
        Dim k As Integer, k1 As Integer
        tSize = inLines.Count

        Dim tPgLayer As sLines2D
        If inSplitLines = True Then
            For i = 1 To tNo
                tPgLayer.Add(inList(i).Pgs.GetLines)
            Next i

            inLines.DevideForLineIntersections(tPgLayer, False)

        End If

        ' tSize is read after splitting, so every split piece is tested, and the opening pass
        ' below uses the same count.
        tSize = inLines.Count
        For i = 1 To tNo
            j = inList(i).Pgs.Count
            If j > 0 Then
                Dim tPgZ As Double = inList(i).Pgs(1).LevelZ
                k1 = tSize
                For k = 1 To k1
                    ' Only lines strictly below the level can be hidden; lines on the level itself
                    ' stay visible.
                    If inLines.Item(k).LevelZ < tPgZ Then
                        Dim tPt As sPoint2D = inLines.Item(k).GetMidPoint
                        Dim m1 As Integer = j
                        For m = 1 To m1
                            If (inList(i).Pgs.Polygons(m).CheckPointInside(tPt)) Then
                                inLines.Lines(k).Hidden = True
                            End If
                        Next m
                    End If
                Next k
            End If

        Next i

        'Tested this on 01022012
        ' Turn off Hide State only if Line is inside Openings
        j = mySDObj.Openings.Count
        If j > 0 Then
            For i = 1 To j
                Dim tOpenings As sSDOpeningOutline
                Dim tOpenMidPg As sPolygon2D

                tOpenings = mySDObj.Openings(i)
                tOpenMidPg = tOpenings.MidPlane.Duplicate

                Dim m As Integer
                m = tSize
                For k = 1 To m
                    Dim tPt As sPoint2D = inLines.Item(k).GetMidPoint

                    ' The opening check uses the model's opening midplanes directly, not the hole
                    ' copies in the planes.
                    If tOpenMidPg.CheckPointInside(tPt) = True Then
                        If inLines.Lines(k).Hidden = True Then inLines.Lines(k).Hidden = False
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same hidden-line rule against a flat polygon list, where each polygon carries its own level.
    ''' There is no opening pass in this version.
    ''' </summary>
    Private Sub MarkLinesHidenByPolygons(ByVal inPgs As sPolygons2D, ByRef inLines As sLines2D, Optional ByVal inSplitLines As Boolean = False)
        Dim tNo As Integer = inPgs.Count
        Dim i As Integer, j As Integer, tSize As Integer
        Dim k1 As Integer
        tSize = inLines.Count

        Dim tPgLayer As sLines2D
        If inSplitLines = True Then

            For i = 1 To tNo
                tPgLayer.Add(inPgs.Item(i).GetLines())
            Next

            inLines.DevideForLineIntersections(tPgLayer, False)
        End If

        tSize = inLines.Count
        For i = 1 To tNo
            Dim tPgZ As Double
            tPgZ = inPgs.Item(i).LevelZ
            k1 = tSize
            For j = 1 To k1
                If inLines.Item(j).LevelZ < tPgZ Then
                    Dim tPt As sPoint2D = inLines.Item(j).GetMidPoint
                    If inPgs.Item(i).CheckPointInside(tPt) Then
                        inLines.Lines(j).Hidden = True
                    End If
                End If
            Next
        Next i

    End Sub

    ''' <summary>
    ''' Removes lines lying on a level (LevelZ equal by cApp.IsEqual) whose midpoint is inside one
    ''' of that level's polygons, after optional splitting at the plane outlines.
    ''' </summary>
    Private Sub RemoveLinesOnThePolygons(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D, Optional ByVal inSplitLines As Boolean = False)
        Dim tNo As Integer = inList.GetUpperBound(0)
        Dim i As Integer, j As Integer, tSize As Integer
        Dim k As Integer, k1 As Integer
        tSize = inLines.Count

        Dim tPgLayer As sLines2D
        If inSplitLines = True Then

            For i = 1 To tNo
                tPgLayer.Add(inList(i).Pgs.GetLines)
            Next

            inLines.DevideForLineIntersections(tPgLayer, False)

        End If

        tSize = inLines.Count
        For i = 1 To tNo
            j = inList(i).Pgs.Count
            If j > 0 Then
                Dim tPgZ As Double
                tPgZ = inList(i).Pgs.Polygons(1).LevelZ
                k1 = tSize
                For k = 1 To k1
                    If cApp.IsEqual(inLines.Item(k).LevelZ, tPgZ) Then
                        Dim tPt As sPoint2D = inLines.Item(k).GetMidPoint
                        Dim m1 As Integer = j
                        For m = 1 To m1
                            If (inList(i).Pgs.Polygons(m).CheckPointInside(tPt)) Then
                                inLines.Lines(k).Alive = False
                            End If
                        Next m
                    End If
                Next k
            End If
        Next i
        inLines.Purge()

    End Sub

    ''' <summary>
    ''' Removes input lines that coincide with any plane polygon edge. Input lines are tagged "In"
    ''' and mixed with the plane outlines, and everything is split at crossings. For each coincident
    ''' pair with different tags, the "In" member dies. inLines is then rebuilt from the surviving
    ''' "In" pieces, so the returned lines are split pieces rather than the originals.
    ''' </summary>
    Private Function RemoveLinesOnPolygonEdges(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D) As Boolean
        Dim tNo As Integer = inList.GetUpperBound(0)
        Dim i As Integer, j As Integer, tSize As Integer

        Dim tLn As sLines2D = inLines.Duplicate
        Dim k As Integer, k1 As Integer

        tSize = tLn.Count
        For k = 1 To tSize
            ' The "In" tag is how input pieces are told apart from plane edges after everything is
            ' merged and split.
            tLn.Lines(k).Tag = "In"
        Next
        For i = 1 To tNo

            tLn.Add(inList(i).Pgs.GetLines)
        Next i

        tLn.DevideForSelfIntersections()


        k1 = tLn.Count
        For i = 1 To k1
            If tLn.Item(i).Alive = True Then
                For j = (i + 1) To k1
                    ' Pairs with the same tag are never compared, so two coincident input lines
                    ' both survive.
                    If tLn.Lines(i).Tag <> tLn.Lines(j).Tag Then
                        If tLn.Item(i).IsSameAsLine(tLn.Item(j), cApp.Tol.PointMerge) Then

                            ' Lines that are parallel and at the same location are removed even if they are separate entities

                            If tLn.Lines(i).Tag = "In" Then
                                tLn.Lines(i).Alive = False
                            End If
                            If tLn.Lines(j).Tag = "In" Then
                                tLn.Lines(j).Alive = False
                            End If

                        End If
                    End If
                Next
            End If

        Next

        tLn.Purge()

        Dim tSlbPlineTempCnt As Integer = 0
        k1 = tLn.Count
        ' inLines is resized to the full count, filled with the "In" pieces, then trimmed.
        ReDim inLines.Lines(k1)
        For k = 1 To k1
            If tLn.Item(k).Tag = "In" Then
                tSlbPlineTempCnt += 1
                inLines.Item(tSlbPlineTempCnt) = tLn.Item(k)
            End If
        Next k

        ReDim Preserve inLines.Lines(tSlbPlineTempCnt)

    End Function

    ''' <summary>
    ''' Builds plan outlines of beams and drop panels, then adds waffle rib outlines outside them.
    ''' Each beam or drop polygon is numbered in Tag. After splitting, a line is removed when it
    ''' lies at the same level as a different polygon and its midpoint is inside that polygon, which
    ''' erases edges buried in overlapping beams and drops. In full mode, lines lying within a slab
    ''' level are also removed, and those under higher levels or under the beam and drop polygons
    ''' are hidden.
    ''' </summary>
    Private Function GenerateBeamRibLinesInPlan() As sLines2D

        ' Generate Beam Web Polygons and Add to Polygons

        Dim tSize As Integer
        Dim k As Integer, k1 As Integer
        Dim i As Integer, j As Integer

        Dim tPgList2D As New sPolygons2D(100)
        Dim tCount As Integer

        tSize = mySDObj.ContBeams.Count
        For i = 1 To tSize
            Dim mBeamOL As sSDRCContBeam = mySDObj.ContBeams.Item(i)
            Dim tBPgs As sPolygons2D = mBeamOL.GetPolygonsInPlan(mySDObj.Slabs)
            k1 = tBPgs.Count
            For k = 1 To k1
                AddPolygonFace(tPgList2D, tCount, tBPgs.Item(k), tBPgs.Item(k).LevelZ, "Beams")
            Next

        Next

        tSize = mySDObj.Slabs.Count
        For i = 1 To tSize
            Dim mSlbOL As sSDSlabOutline = mySDObj.Slabs.Item(i)
            ' Only drop sections are taken from the slab list, using their plan polygons with
            ' offset outlines.
            If mSlbOL.SectionType = RALDARENSlabSectionTypes.Drop Then
                Dim tDrop As sPolygons2D = mSlbOL.GetPolygonsInPlan(True)
                k1 = tDrop.Count
                For k = 1 To k1
                    AddPolygonFace(tPgList2D, tCount, tDrop.Item(k), tDrop.Item(k).LevelZ, "Drops")
                Next
            End If

        Next i

        ReDim Preserve tPgList2D.Polygons(tCount)

        k1 = tCount
        For i = 1 To k1
            tPgList2D.Polygons(i).Tag = CStr(i)
        Next

        ' Outline lines are expected to keep their polygon's Tag and level for the overlap test
        ' below.
        Dim tLines As sLines2D = tPgList2D.GetLines

        ' Split pieces are needed so that a crossing edge can be removed only where it lies inside
        ' another polygon.
        tLines.DevideForSelfIntersections(True)
        tSize = tLines.Count
        For k = 1 To k1
            For j = 1 To tSize
                If tLines(j).Tag <> tPgList2D(k).Tag Then
                    If cApp.IsEqual(tLines(j).LevelZ, tPgList2D(k).LevelZ) Then
                        Dim tPt As sPoint2D = tLines(j).GetMidPoint()
                        With tPgList2D(k)
                            If .CheckPointInside(tLines(j).GetMidPoint()) Then
                                tLines.Lines(j).Alive = False
                            End If
                        End With
                    End If
                End If
            Next
        Next

        tLines.Purge()

        ' The extra clean-up runs only in full detailing mode.
        If cAppDet.Detailer.UseQuickDetailing = False Then
            RemoveLinesOnThePolygons(myZPlanes, tLines, True)
            MarkLinesHidenByPolygons(myZPlanes, tLines, True)
            MarkLinesHidenByPolygons(tPgList2D, tLines, True)
        End If
        tSize = tLines.Count
        For k = 1 To tSize
            tLines.Lines(k).DispTag = RCDetViewItems.BeamOL.ToString
        Next k


        Dim tOutLines As sLines2D
        tOutLines.Add(tLines)

        tPgList2D.GetLines()


        ' Add Rib offset lines
        tSize = mySDObj.Waffles.Count
        For i = 1 To tSize

            tLines = mySDObj.Waffles.Item(i).GenerateRibOutLineSegmentsInPlan()
            ' Rib outline pieces inside a beam or drop polygon are dropped.
            tLines = tPgList2D.GetLinesOutside(tLines)
            k1 = tLines.Count
            For j = 1 To k1
                tLines.Lines(j).DispTag = RCDetViewItems.RibOL.ToString
            Next
            tOutLines.Add(tLines)

        Next i

        Return tOutLines

    End Function

    ''' <summary>
    ''' Places each beam's caption at the midpoint of its centreline, turned to the centreline
    ''' angle.
    ''' </summary>
    Private Function GenerateBeamCaptionsInPlan() As sAnnotations2D
        Dim tSize As Integer = mySDObj.ContBeams.Count
        Dim tAnno As New sAnnotations2D(tSize)

        For i As Integer = 1 To tSize
            Dim tBeamOL As sSDRCContBeam = mySDObj.ContBeams.Item(i)
            Dim tTextAnno As New sTextBox(tBeamOL.Caption)
            tTextAnno.DispTag = RCDetViewItems.BeamNo.ToString
            tTextAnno.RefPoint = New sPoint2D(tBeamOL.CLine.GetMidPoint.X, tBeamOL.CLine.GetMidPoint.Y)
            tTextAnno.Angle = tBeamOL.CLine.AngleDeg()
            tAnno.Items(i) = tTextAnno
        Next

        Return tAnno
    End Function

    ''' <summary>
    ''' Outlines of walls and columns below the slab. Columns below are stamped at level -Height so
    ''' they sit under the slab planes. Wall outlines are kept only outside column polygons, and
    ''' column outlines only outside wall polygons, so shared edges are not drawn twice. Both sets
    ''' are split and marked hidden where a slab level covers them.
    ''' </summary>
    Private Function GenerateWallColumnLinesBelowPlan() As sLines2D

        Dim i As Integer, j As Integer
        Dim tSize As Integer
        Dim tPgList2D As New sPolygons2D(100)

        ' Add Columns lines 
        Dim tColPgCount As Integer
        tSize = mySDObj.Columns.Count
        For i = 1 To tSize
            Dim mCol As sSDRCColumn = mySDObj.Columns.Item(i)
            If (mCol.Location) = WallColLocationTypes.Below Then
                Dim k As Integer
                Dim tPgs As sPolygons2D = mCol.GetPolygonsInPlan
                k = tPgs.Count
                For j = 1 To k
                    ' The negative height places the column under every slab plane for the
                    ' hidden-line test.
                    AddPolygonFace(tPgList2D, tColPgCount, tPgs.Item(j), -mCol.Height, "Column")
                Next j
            End If
        Next i

        ReDim Preserve tPgList2D.Polygons(tColPgCount)

        Dim tWallLines As sLines2D
        Dim tAllLines As sLines2D
        ' Combined wall outlines merge adjoining walls before the column clipping.
        tWallLines = mySDObj.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Below)
        tWallLines = tPgList2D.GetLinesOutside(tWallLines)

        MarkLinesHidenByPolygons(myZPlanes, tWallLines, True)
        tWallLines.AssignDispTag(RCDetViewItems.ColumnOL.ToString)
        tAllLines.Add(tWallLines)

        Dim tLines2 As sLines2D = tPgList2D.GetLines
        Dim tPgs2 As sPolygons2D = mySDObj.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Below)

        tLines2 = tPgs2.GetLinesOutside(tLines2)

        MarkLinesHidenByPolygons(myZPlanes, tLines2, True)
        tLines2.AssignDispTag(RCDetViewItems.ColumnOL.ToString)

        tAllLines.Add(tLines2)

        Return tAllLines

    End Function

    ''' <summary>
    ''' Outlines and fill polygons of walls and columns above the slab, with columns stamped at
    ''' +Height. Wall outlines outside columns and column outlines outside walls are returned as
    ''' lines. outPgs receives the column polygons followed by the combined wall polygons.
    ''' </summary>
    Private Function GenerateWallColumnLinesAbovePlan(ByRef outPgs As sPolygons2D) As sLines2D

        Dim i As Integer, j As Integer
        Dim tSize As Integer, m As Integer
        Dim tPgList2D As New sPolygons2D(100)
        Dim tPgs As sPolygons2D
        Dim tColPgCount As Integer

        ' Add Columns lines 
        tSize = mySDObj.Columns.Count
        For i = 1 To tSize
            Dim mCol As sSDRCColumn = mySDObj.Columns.Item(i)
            If (mCol.Location) = WallColLocationTypes.Above Then
                tPgs = mCol.GetPolygonsInPlan

                m = tPgs.Count
                For j = 1 To m
                    ' The positive height stamps columns above the slab plane.
                    AddPolygonFace(tPgList2D, tColPgCount, tPgs.Item(j), mCol.Height, "Column")
                Next j

            End If
        Next i

        ReDim Preserve tPgList2D.Polygons(tColPgCount)


        Dim tLines As sLines2D = tPgList2D.GetLines
        Dim tColLines As sLines2D
        Dim tLinesWalls As sLines2D

        ' Combined wall polygons clip the column lines and are appended to the fill set after the
        ' columns.
        tPgs = mySDObj.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Above)
        tLinesWalls = mySDObj.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Above)

        tLinesWalls = tPgList2D.GetLinesOutside(tLinesWalls)
        tLines = tPgs.GetLinesOutside(tLines)
        m = tPgs.Count
        For j = 1 To m
            AddPolygonFace(tPgList2D, tColPgCount, tPgs.Item(j), tPgs.Item(j).LevelZ, "Wall")
        Next

        ReDim Preserve tPgList2D.Polygons(tColPgCount)


        tColLines.Add(tLines)
        tColLines.Add(tLinesWalls)
        outPgs = tPgList2D

        Return tColLines

    End Function

    ''' <summary>
    ''' Generates all reinforcement. Materials come from the largest proper slab and are pushed into
    ''' the shared design code, and bar selection limits from the slab preferences are written into
    ''' the shared rebar set. GenDetailRegion turns each rebar strip segment into a detail region,
    ''' extra top regions are added at segment ends, and waffles and the bar schedule follow.
    ''' Cancelling between strips returns Cancelled and leaves IsRebarGenerated False.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse

        cAppDet.CurrentDetObj = Me

        ' Must run first, because it sets myBigPG and myBigOLID, which the material and tolerance
        ' steps read.
        myBigPG = GetLargestSlab()
        If myBigOLID > 0 Then
            ' Materials come only from the largest slab proper and are then checked with a 0.5
            ' argument.
            myMatProps = mySDObj.Slabs(myBigOLID).MatProps
            myMatProps.CheckAndFix(0.5)
        End If

        ' Design code strengths are global settings, so they are set before any region computes
        ' bars.
        cApp.DesignCodeRC.ConcFc = myMatProps.ConcFc
        cApp.DesignCodeRC.RebarFy = myMatProps.RebarFy

        myDetPref = cAppDet.PrefMain.Memb.Slab

        Dim tRebarSet As cRebarSetZENLELIX = cApp.RebarSet
        ' Bar size limits are looked up from the preference keys in the same rebar set.
        tRebarSet.MaxBarSize = tRebarSet.Item(myDetPref.BarSelect.MaxSizeM)
        tRebarSet.MinBarSize = tRebarSet.Item(myDetPref.BarSelect.MinSizeM)
        tRebarSet.MaxSlabBarSpacing = myDetPref.BarSelect.MaxSpacing
        tRebarSet.MinSlabBarSpacing = myDetPref.BarSelect.MinSpacing
        tRebarSet.MinNoBars = myDetPref.BarSelect.MinBarNo
        tRebarSet.MaxNoBars = myDetPref.BarSelect.MaxBarNo
        tRebarSet.PercentExs = myDetPref.BarSelect.ExcessAst

        '------------------------------------------------------------------------------------
        Dim k1 As Integer = mySDObj.RebarStrips.Count
        Dim tBounds As New sBounds2D(0)
        myBigPG.UpdateBounds(tBounds)
        ' Point merge is AverageSize / 10000 of the largest polygon, here without clamping, so an
        ' average size of 600 gives 0.06. The line-intersection merge is 0 while regions are
        ' built, and both are reset after the strip loop.
        Dim rMerge As Double = tBounds.AverageSize / 10000.0#
        cApp.Tol.SetPointMerge(rMerge)
        cApp.Tol.SetLineIntersectionMerge(0.0)

        Dim tTask As cActivity, i As Integer

        tTask = cApp.ActivityLog.AddToCurrent(" ")

        Dim tFR As FunctionResponse = FunctionResponse.OK

        ' Regions are preallocated for all segments of all strips, and slot 0 stays unused.
        Dim tCount As Integer = 0
        For i = 1 To k1
            tCount += (mySDObj.RebarStrips(i).Segments.Count)
        Next i
        myDetRegions.Items = New sDetailRegionSlab(tCount) {}

        tCount = 0
        For i = 1 To k1
            tTask.Caption = " Region " & i & " of " & k1
            tTask.ChangeStatus(FunctionResponse.None)
            ' DoEvents keeps the progress caption and the cancel request responsive between
            ' strips.
            System.Windows.Forms.Application.DoEvents()
            ' Segment outlines are generated against the slabs before the strip is read into
            ' tStripa.
            mySDObj.RebarStrips.Items(i).GenerateSegmentsOutline(mySDObj.Slabs)

            Dim tStripa As sSDRebarStrip = mySDObj.RebarStrips(i)

            Dim ii As Integer
            Dim j1 As Integer = tStripa.Segments.Count
            For ii = 1 To j1
                Dim tCap As String

                tCount += 1

                ' A single-segment strip keeps its plain name; otherwise "(Seg-n)" is added, as in
                ' "S1 (Seg-2)".
                If tStripa.Segments.Count = 1 Then
                    tCap = mySDObj.RebarStrips(i).IDName
                Else
                    tCap = mySDObj.RebarStrips(i).IDName & " (Seg-" & ii.ToString & ")"
                End If

                ' Regions carry the strip's design type, layer and both covers; the caption was
                ' chosen above.
                myDetRegions.Item(tCount) = GenDetailRegion(i, ii, tStripa.Segments.Item(ii), tStripa.DesignType, tStripa.LayerID, tStripa.CoverTop, (tStripa.CoverBot), tCap)
                ' Model IDs of strip and segment let later lookups and 3D output map a region back
                ' to the model.
                myDetRegions.Items(tCount).StripModelID = mySDObj.RebarStrips(i).ModelID
                myDetRegions.Items(tCount).SegmentID = tStripa.Segments(ii).ModelID
            Next ii

            ' The cancel check runs after each whole strip, so a strip is never left half
            ' processed.
            If cApp.UserAction = UserResponseTypes.Cancel Then
                tFR = FunctionResponse.Cancelled
                tTask.ChangeStatus(FunctionResponse.Cancelled)
                Exit For
            End If

        Next

        ' Runs before tFR is examined; both tolerances are restored afterwards.
        AddAddtionalDetQuadsAtSegmentEnds()
        cApp.Tol.ReSetLineIntersectionMerge()
        cApp.Tol.ReSetPointMerge()

        If tFR = FunctionResponse.OK Then

            tTask.Caption = " Rebar Schedule "
            tTask.ChangeStatus(FunctionResponse.None)

            If (mySDObj.Waffles.Count() > 0) Then
                GenerateRebarsForWaffles()
            End If

            GenerateRebarSchedule()

            ' Success marks the object as generated and detailed, and marks the 3D view stale so
            ' it is rebuilt on request.
            IsRebarGenerated = True
            tTask.ChangeStatus(FunctionResponse.OK)
            IsDetailed = True
            myHas3DView = False
            Return FunctionResponse.OK
        Else
            IsRebarGenerated = False
            Return FunctionResponse.Cancelled
        End If
    End Function

    ''' <summary>
    ''' Creates one detailed waffle per model waffle and one detailed rib per rib centreline. The
    ''' centreline's Tag gives the rib direction. Direction 1 uses covers of 1.0 top and bottom with
    ''' RibSpacing1; any other direction uses 1.5 with RibSpacing2; both use side cover 0.75. Each
    ''' rib takes its Ast profile from the rebar strips before generating bars.
    ''' </summary>
    Private Sub GenerateRebarsForWaffles()
        Dim k2 As Integer = mySDObj.Waffles.Count
        myDetWaffles.Items = New sDetailRegionWaffle(k2) {}
        Dim j As Integer

        For j = 1 To k2
            Dim tOutLines As sLines2D = mySDObj.Waffles(j).GenerateRibCenterLinesInPlan
            Dim tRibCount As Integer = tOutLines.Count
            With myDetWaffles.Items(j)
                .Caption = mySDObj.Waffles(j).Caption
                .Ribs = New sDetailedRibs(tRibCount)
                .Waffle = mySDObj.Waffles.Item(j)

                For m As Integer = 1 To tRibCount


                    ' Ribs are initialised in place inside the waffle's array.
                    With .Ribs.Items(m)    ' Initialize
                        .CLine = tOutLines(m)
                        .Depth = mySDObj.Waffles.Items(j).Depth
                        .TopW = mySDObj.Waffles.Items(j).RibTopB
                        .BotW = mySDObj.Waffles.Items(j).RibBotB
                        ' Direction is assigned from the line Tag, so rib centrelines must carry
                        ' their direction there.
                        .Direction = .CLine.Tag
                        .DetObj = Me
                        If .Direction = 1 Then
                            .CoverBot = 1.0
                            .CoverTop = 1.0
                            .CoverSide = 0.75
                        Else
                            .CoverBot = 1.5
                            .CoverTop = 1.5
                            .CoverSide = 0.75
                        End If


                        If .Direction = 1 Then
                            .Spacing = mySDObj.Waffles.Item(j).RibSpacing1
                        Else
                            .Spacing = mySDObj.Waffles.Item(j).RibSpacing2
                        End If

                        ' The profile must be extracted before GenerateRebars, which builds bars
                        ' from it.
                        .ExtractProfileFromStrips(mySDObj.RebarStrips)

                        .GenerateRebars()
                    End With

                Next
            End With

        Next

    End Sub

    ''' <summary>
    ''' For each strip with more than one segment, builds top-only regions: one at the strip start,
    ''' one centred on each joint between segments, one in the middle of each inner segment long
    ''' enough for it, and one at the strip end. Each takes its top profile from the segment rebar
    ''' points, gets an empty bottom profile, and builds top quads using CoverTop for both covers.
    ''' The strip's original regions then lose their top quads and top profile, and the new regions
    ''' are appended.
    ''' </summary>
    Private Function AddAddtionalDetQuadsAtSegmentEnds() As Boolean

        ' These are needed to show Top Bars at the end of segments.  If you have a strip that
        ' has one end support and change to extend the strip all the way, the end of the original
        ' strip will stag unless these additional quads are generated at segment ends


        Dim tNewRs As New sDetailRegions(0)
        ' Limits the start, end and joint regions to 45% of the adjoining segment length.
        Dim tPercOfSpan As Double = 0.45

        For j As Integer = 1 To mySDObj.RebarStrips.Count

            If mySDObj.RebarStrips(j).Segments.Count > 1 Then
                Dim tStrID As Integer = 0   ' Count the Extra Quads

                Dim tSegCount As Integer = mySDObj.RebarStrips(j).Segments.Count
                With mySDObj.RebarStrips(j)

                    If tSegCount > 0 Then

                        tStrID += 1
                        Dim tDevLine As sLine2D = mySDObj.RebarStrips(j).Segments(1).GetCLine()
                        Dim tSpaceS As Double = mySDObj.RebarStrips(j).Segments(1).Pt1.WRight + mySDObj.RebarStrips(j).Segments(1).Pt1.WLeft
                        ' The start region runs from the segment start to Length - min(0.45 ×
                        ' Length, WRight + WLeft). A length of 300 with widths 30 + 30 gives
                        ' tStart 60 and a region from 0 to 240.
                        Dim tStart As Double = tDevLine.Length * tPercOfSpan
                        If tStart > tSpaceS Then tStart = tSpaceS
                        Dim tPo1X As Double = 0.0
                        Dim tPo1Y As Double = tDevLine.Length - tStart

                        '----------------------- Top Region
                        Dim tPWidth1 As Double = mySDObj.RebarStrips(j).Segments(1).Pt1.WRight
                        Dim tPWidth2 As Double = mySDObj.RebarStrips(j).Segments(1).Pt1.WLeft

                        Dim tAngle As Double = tDevLine.AngleDeg

                        ' Outline corners in the local frame, slots 1 to 4: X along the segment,
                        ' from -WRight to +WLeft across it.
                        Dim mTempPgArr(4) As sPoint2D
                        mTempPgArr(1) = New sPoint2D(tPo1X, -tPWidth1)
                        mTempPgArr(2) = New sPoint2D(tPo1X, tPWidth2)
                        mTempPgArr(3) = New sPoint2D(tPo1Y, tPWidth2)
                        mTempPgArr(4) = New sPoint2D(tPo1Y, -tPWidth1)

                        Dim tDetR As New sDetailRegionSlab(j.ToString, mySDObj.RebarStrips.Item(j).DesignType, mySDObj.RebarStrips.Item(j).LayerID)
                        tDetR.DetObj = Me
                        ' The outline polygon is built from the four corners above in local
                        ' coordinates.
                        tDetR.OLine = New sPolygon2D(mTempPgArr)
                        tDetR.StripID = j
                        tDetR.SegmentID = 1

                        tDetR.CLOrginal.Pt1 = New sPoint2D(-tPo1X, 0.0)
                        tDetR.CLOrginal.Pt2 = New sPoint2D(tPo1Y, 0.0)

                        ' The centreline and outline are rotated by the negative segment angle and
                        ' moved to the segment start, placing them in plan.
                        tDetR.CLOrginal.Rotate(-tAngle)
                        tDetR.CLOrginal.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

                        tDetR.OLine.Rotate(-tAngle)
                        tDetR.OLine.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

                        tDetR.CLine = tDetR.CLOrginal

                        tDetR.Caption = mySDObj.RebarStrips(j).IDName & " (Seg-T" & tStrID.ToString & ")"

                        Dim k7 As Double = tDetR.CLOrginal.Length
                        Dim k8 As Double = -tDetR.CLOrginal.Pt1.X
                        Dim k9 As Double = -tDetR.CLOrginal.Pt1.Y
                        Dim ta As Double = tDetR.CLOrginal.AngleDeg()
                        Dim tx As Double, ty As Double

                        Dim tTopProf As New sSDAstProfile
                        ' Profile window in strip distance: from the segment start distance to
                        ' that value plus the region length.
                        tx = mySDObj.RebarStrips(j).Segments(1).Pt1.Dist
                        ty = mySDObj.RebarStrips(j).Segments(1).Pt1.Dist + (tPo1Y)


                        tTopProf.Points = mySDObj.RebarStrips(j).Segments(1).RebarPoints.GetTopAstProfile().ExtractProfilePoints(tx, ty)
                        ' An empty or one-slot result is replaced by a two-slot array so Points(1)
                        ' exists. The profile is then shifted so its first point sits at distance
                        ' 0.
                        If tTopProf.Points Is Nothing Then
                            ReDim tTopProf.Points(1)
                        End If
                        If tTopProf.Points.GetUpperBound(0) = 0 Then
                            ReDim tTopProf.Points(1)
                        End If


                        tx = tTopProf.Points(1).Dist
                        tTopProf.Move(-tx)
                        tDetR.TopProf = tTopProf

                        ' The bottom profile gets a single default point, so the region has no
                        ' bottom demand.
                        tDetR.BotProf.Points = New sSDAstPoint(1) {}
                        tDetR.SlabPart = mySDObj.ExtractPortion(tDetR.OLine, tDetR.CLine)

                        Dim k5 As Integer, k6 As Integer

                        ' Columns below whose centre falls inside the outline are attached as
                        ' supports.
                        For k5 = 1 To mySDObj.Columns.Count
                            If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                                If tDetR.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                                    tDetR.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                                End If
                            End If
                        Next k5

                        ' Moves and turns the region into its local frame: start at the origin,
                        ' centreline along +X.
                        tDetR.Move(k8, k9)
                        tDetR.Rotate(ta)
                        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset

                        ' Builds the level planes from the plan polygons when no plan view has
                        ' produced them yet.
                        If myZPlanes Is Nothing Then
                            Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
                            SeperatePolygonsByZOffset(tPolygons)
                        End If

                        k6 = myZPlanes.GetUpperBound(0)
                        Dim tObjectsAtZPlanes() As sObjectsAtZPlane
                        ReDim tObjectsAtZPlanes(k6)
                        Dim tZPlanes() As Double
                        ReDim tZPlanes(k6)

                        ' Each region gets its own copies of the planes, with every opening
                        ' midplane added as a hole, moved and turned into the region frame like
                        ' the region itself. The model's opening midplanes are flagged as holes as
                        ' well.
                        For k5 = 1 To k6
                            tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
                            For k1 = 1 To mySDObj.Openings.Count
                                mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                                tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
                            Next

                            tObjectsAtZPlanes(k5).Move(k8, k9)
                            tObjectsAtZPlanes(k5).Rotate(ta)
                            tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

                        Next

                        ' The mesh step is a twentieth of the region length, 12 for a region 240
                        ' long.
                        Dim dx As Double = k7 / 20.0
                        ' The top surface mesh is cut at every plane level so quads follow steps
                        ' in the slab.
                        tDetR.TopPgs = tDetR.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
                        ' Both cover arguments take CoverTop, since these regions carry top bars
                        ' only.
                        tDetR.GenerateDetQuads(j, 1, myDetTol.MinQuadW, myDetTol.MinQuadH, .CoverTop, .CoverTop, tObjectsAtZPlanes)
                        tDetR.GenerateRebars()
                        For z As Integer = 1 To tDetR.TopQuads.Count
                            tDetR.TopQuads.Items(z).GenerateAllBarsAsLines()
                        Next

                        tNewRs.Add(tDetR)

                    End If


                    ' Joint regions between segment m and segment m + 1.
                    For m As Integer = 1 To tSegCount - 1

                        tStrID += 1
                        Dim tDevLine As sLine2D = mySDObj.RebarStrips(j).Segments(m).GetCLine()
                        Dim tNxDevLine As sLine2D = mySDObj.RebarStrips(j).Segments(m + 1).GetCLine()

                        ' Get the largest width of the two adacent strips

                        Dim tPiW As Double = Math.Max(mySDObj.RebarStrips(j).Segments(m).Pt2.WRight, mySDObj.RebarStrips(j).Segments(m + 1).Pt1.WRight)
                        Dim tPiE As Double = Math.Max(mySDObj.RebarStrips(j).Segments(m).Pt2.WLeft, mySDObj.RebarStrips(j).Segments(m + 1).Pt1.WLeft)

                        ' At a joint, each side takes the larger of the two segments' widths. The
                        ' half-length on each side is min(0.45 × segment length, 2 × average
                        ' width). Widths 40 and 40 with segments of 400 and 300 give 80 to the
                        ' left and 80 to the right of the joint.
                        Dim tWidth As Double = (tPiW + tPiE) / 2
                        Dim tlenL As Double = Math.Min(tDevLine.Length * tPercOfSpan, (2.0 * tWidth))
                        Dim tlenR As Double = Math.Min(tNxDevLine.Length * tPercOfSpan, (2.0 * tWidth))
                        Dim TAngL As Double = tDevLine.AngleDeg()
                        Dim tAngR As Double = tNxDevLine.AngleDeg()

                        Dim tPoX As Double = -tlenL
                        Dim tPoY As Double = tlenR

                        '----------------------- Top Region
                        Dim tPW1 As Double = -tPiW
                        Dim tPw2 As Double = tPiE
                        Dim mTPgArrT(4) As sPoint2D
                        mTPgArrT(1) = New sPoint2D(tPoX, tPW1)
                        mTPgArrT(2) = New sPoint2D(tPoX, tPw2)
                        mTPgArrT(3) = New sPoint2D(tPoY, tPw2)
                        mTPgArrT(4) = New sPoint2D(tPoY, tPW1)

                        Dim tDetR1 As New sDetailRegionSlab(j.ToString, mySDObj.RebarStrips.Item(j).DesignType, mySDObj.RebarStrips.Item(j).LayerID)
                        tDetR1.DetObj = Me
                        tDetR1.OLine = New sPolygon2D(mTPgArrT)
                        tDetR1.StripID = j
                        tDetR1.SegmentID = m

                        tDetR1.CLOrginal.Pt1 = New sPoint2D(tPoX, 0.0)
                        tDetR1.CLOrginal.Pt2 = New sPoint2D(tPoY, 0.0)


                        ' tDevLine2 is segment m extended beyond its end and restarted at the
                        ' joint, so its far point lies ahead along segment m. The bisector between
                        ' that point and the next segment's end orients the joint region.
                        Dim tDevLine2 As sLine2D

                        tDevLine2 = tDevLine

                        ' The extension is needed so the restarted line has length beyond the
                        ' joint.
                        tDevLine2.ExpandShrink(0, 0.5, True)
                        tDevLine2.Pt1 = tDevLine.Pt2

                        Dim tBisectLine As sLine2D = mVectors.GetBisectorRay(tDevLine2.Pt2, tDevLine.Pt2, tNxDevLine.Pt2)
                        Dim tAngBi As Double = tBisectLine.AngleDeg()

                        tDetR1.CLOrginal.Rotate(-tAngBi)
                        tDetR1.CLOrginal.Move(tDevLine.Pt2.X, tDevLine.Pt2.Y)

                        tDetR1.OLine.Rotate(-tAngBi)
                        tDetR1.OLine.Move(tDevLine.Pt2.X, tDevLine.Pt2.Y)

                        tDetR1.CLine = tDetR1.CLOrginal
                        tDetR1.Caption = mySDObj.RebarStrips(j).IDName & " (Seg-T" & tStrID.ToString & ")"

                        Dim k7 As Double = tDetR1.CLOrginal.Length
                        Dim k8 As Double = -tDetR1.CLOrginal.Pt1.X
                        Dim k9 As Double = -tDetR1.CLOrginal.Pt1.Y
                        Dim ta As Double = tDetR1.CLOrginal.AngleDeg()
                        Dim tx As Double, ty As Double

                        Dim tTopProf As New sSDAstProfile
                        Dim tBotProf As New sSDAstProfile

                        ' The top profile joins the last tlenL of segment m (distances relative to
                        ' its start) with the first tlenR of segment m + 1.
                        tx = mySDObj.RebarStrips(j).Segments(m).Pt2.Dist - (mySDObj.RebarStrips(j).Segments(m).Pt1.Dist) - tlenL
                        ty = mySDObj.RebarStrips(j).Segments(m).Pt2.Dist - (mySDObj.RebarStrips(j).Segments(m).Pt1.Dist)
                        tTopProf.Points = mySDObj.RebarStrips(j).Segments(m).RebarPoints.GetTopAstProfile().ExtractProfilePoints(tx, ty)


                        Dim tz As Double = tlenR
                        ' The next segment's part is read from its start, 0 to tlenR.
                        tBotProf.Points = mySDObj.RebarStrips(j).Segments(m + 1).RebarPoints.GetTopAstProfile().ExtractProfilePoints(0, tz)
                        tBotProf.Move(ty)

                        ' Shifted by the length of segment m, the second part continues after the
                        ' first in one profile.
                        tTopProf.AddPointsAtEnd(tBotProf.Points)

                        If tTopProf.Points Is Nothing Then
                            ReDim tTopProf.Points(1)
                        End If
                        If tTopProf.Points.GetUpperBound(0) = 0 Then
                            ReDim tTopProf.Points(1)
                        End If

                        tx = tTopProf.Points(1).Dist
                        tTopProf.Move(-tx)

                        tDetR1.TopProf = tTopProf

                        tDetR1.BotProf.Points = New sSDAstPoint(1) {}
                        tDetR1.SlabPart = mySDObj.ExtractPortion(tDetR1.OLine, tDetR1.CLine)

                        Dim k5 As Integer, k6 As Integer
                        For k5 = 1 To mySDObj.Columns.Count
                            If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                                If tDetR1.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                                    tDetR1.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                                End If
                            End If
                        Next k5

                        Dim tPt = tDetR1.CLOrginal.Pt1
                        tPt.Rotate(tAngBi)
                        tDetR1.Move(k8, k9)
                        tDetR1.Rotate(ta)
                        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset

                        If myZPlanes Is Nothing Then
                            Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
                            SeperatePolygonsByZOffset(tPolygons)
                        End If

                        k6 = myZPlanes.GetUpperBound(0)
                        Dim tObjectsAtZPlanes() As sObjectsAtZPlane
                        ReDim tObjectsAtZPlanes(k6)
                        Dim tZPlanes() As Double
                        ReDim tZPlanes(k6)

                        For k5 = 1 To k6
                            tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
                            For k1 = 1 To mySDObj.Openings.Count
                                mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                                tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
                            Next

                            tObjectsAtZPlanes(k5).Move(k8, k9)
                            tObjectsAtZPlanes(k5).Rotate(tAngBi)
                            tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

                        Next

                        Dim dx As Double = k7 / 20.0
                        tDetR1.TopPgs = tDetR1.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
                        tDetR1.GenerateDetQuads(j, m, myDetTol.MinQuadW, myDetTol.MinQuadH, .CoverTop, .CoverTop, tObjectsAtZPlanes)
                        tDetR1.GenerateRebars()

                        For z As Integer = 1 To tDetR1.TopQuads.Count
                            tDetR1.TopQuads.Items(z).GenerateAllBarsAsLines()
                        Next

                        tNewRs.Add(tDetR1)

                    Next m

                    ' Middle regions for inner segments. tWidth averages the total widths at the
                    ' joint before and tWidth1 at the joint after. The region runs from tWidth to
                    ' Length - tWidth1, but only when Length exceeds 1.1 × their sum. A length of
                    ' 400 with both averages at 60 gives a region from 60 to 340.
                    If tSegCount > 2 Then
                        For m As Integer = 2 To tSegCount - 1

                            tStrID += 1
                            Dim tDevLine As sLine2D = mySDObj.RebarStrips(j).Segments(m).GetCLine()
                            Dim tWidth As Double = (mySDObj.RebarStrips(j).Segments(m - 1).Pt2.WRight + mySDObj.RebarStrips(j).Segments(m - 1).Pt2.WLeft + mySDObj.RebarStrips(j).Segments(m).Pt1.WRight + mySDObj.RebarStrips(j).Segments(m).Pt1.WLeft) / 2.0
                            Dim tWidth1 As Double = ((mySDObj.RebarStrips(j).Segments(m).Pt2.WRight + mySDObj.RebarStrips(j).Segments(m).Pt2.WLeft) + (mySDObj.RebarStrips(j).Segments(m + 1).Pt1.WRight + mySDObj.RebarStrips(j).Segments(m + 1).Pt1.WLeft)) / 2.0

                            ' Short inner segments get no middle region, since the joint regions
                            ' already cover them.
                            If tDevLine.Length > (tWidth + tWidth1) * 1.1 Then
                                Dim tStart As Double = tWidth
                                Dim tEnd1 As Double = tDevLine.Length - tWidth1
                                Dim tPWidth1 As Double = mySDObj.RebarStrips(j).Segments(m).Pt1.WRight
                                Dim tPWidth2 As Double = mySDObj.RebarStrips(j).Segments(m).Pt1.WLeft

                                Dim tAngle As Double = tDevLine.AngleDeg

                                Dim mTempPgArr(4) As sPoint2D
                                mTempPgArr(1) = New sPoint2D(tStart, -tPWidth1)
                                mTempPgArr(2) = New sPoint2D(tStart, tPWidth2)
                                mTempPgArr(3) = New sPoint2D(tEnd1, tPWidth2)
                                mTempPgArr(4) = New sPoint2D(tEnd1, -tPWidth1)

                                Dim tDetR As New sDetailRegionSlab(j.ToString, mySDObj.RebarStrips.Item(j).DesignType, mySDObj.RebarStrips.Item(j).LayerID)
                                tDetR.DetObj = Me
                                tDetR.OLine = New sPolygon2D(mTempPgArr)
                                tDetR.StripID = j
                                tDetR.SegmentID = m

                                tDetR.CLOrginal.Pt1 = New sPoint2D(tStart, 0.0)
                                tDetR.CLOrginal.Pt2 = New sPoint2D(tEnd1, 0.0)

                                tDetR.CLOrginal.Rotate(-tAngle)
                                tDetR.CLOrginal.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

                                tDetR.OLine.Rotate(-tAngle)
                                tDetR.OLine.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

                                tDetR.CLine = tDetR.CLOrginal

                                tDetR.Caption = mySDObj.RebarStrips(j).IDName & " (Seg-T" & tStrID.ToString & ")"

                                Dim k7 As Double = tDetR.CLOrginal.Length
                                Dim k8 As Double = -tDetR.CLOrginal.Pt1.X
                                Dim k9 As Double = -tDetR.CLOrginal.Pt1.Y
                                Dim ta As Double = tDetR.CLOrginal.AngleDeg()
                                Dim tx As Double, ty As Double

                                Dim tTopProf As New sSDAstProfile


                                tx = tStart
                                ty = tEnd1
                                tTopProf.Points = mySDObj.RebarStrips(j).Segments(m).RebarPoints.GetTopAstProfile().ExtractProfilePoints(tx, ty)
                                If tTopProf.Points Is Nothing Then
                                    ReDim tTopProf.Points(1)
                                End If
                                If tTopProf.Points.GetUpperBound(0) = 0 Then
                                    ReDim tTopProf.Points(1)
                                End If

                                tx = tTopProf.Points(1).Dist
                                tTopProf.Move(-tx)
                                tDetR.TopProf = tTopProf

                                tDetR.BotProf.Points = New sSDAstPoint(1) {}
                                tDetR.SlabPart = mySDObj.ExtractPortion(tDetR.OLine, tDetR.CLine)

                                Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset
                                Dim k5 As Integer, k6 As Integer
                                For k5 = 1 To mySDObj.Columns.Count
                                    If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                                        If tDetR.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                                            tDetR.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                                        End If
                                    End If
                                Next k5
                                tDetR.Move(k8, k9)
                                tDetR.Rotate(ta)

                                If myZPlanes Is Nothing Then
                                    Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
                                    SeperatePolygonsByZOffset(tPolygons)
                                End If

                                k6 = myZPlanes.GetUpperBound(0)
                                Dim tObjectsAtZPlanes() As sObjectsAtZPlane
                                ReDim tObjectsAtZPlanes(k6)
                                Dim tZPlanes() As Double
                                ReDim tZPlanes(k6)

                                For k5 = 1 To k6
                                    tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
                                    For k1 = 1 To mySDObj.Openings.Count
                                        mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                                        tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
                                    Next

                                    tObjectsAtZPlanes(k5).Move(k8, k9)
                                    tObjectsAtZPlanes(k5).Rotate(ta)
                                    tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

                                Next

                                Dim dx As Double = k7 / 20.0
                                tDetR.TopPgs = tDetR.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
                                tDetR.GenerateDetQuads(j, m, myDetTol.MinQuadW, myDetTol.MinQuadH, .CoverTop, .CoverTop, tObjectsAtZPlanes)
                                tDetR.GenerateRebars()
                                For z As Integer = 1 To tDetR.TopQuads.Count
                                    tDetR.TopQuads.Items(z).GenerateAllBarsAsLines()
                                Next

                                tNewRs.Add(tDetR)
                            End If

                        Next m
                    End If


                    ' End region on the last segment, measured backwards from its end point.
                    ' tStart is Length - min(0.45 × Length, WRight + WLeft), so a length of 300
                    ' with widths 30 + 30 gives tStart 240 and an outline from -240 to 0.
                    If tSegCount > 0 Then

                        tStrID += 1
                        Dim tDevLine As sLine2D = mySDObj.RebarStrips(j).Segments(tSegCount).GetCLine()
                        Dim tSpaceS As Double = mySDObj.RebarStrips(j).Segments(tSegCount).Pt1.WRight
                        Dim tSpaceE As Double = mySDObj.RebarStrips(j).Segments(tSegCount).Pt1.WLeft
                        Dim tWidth As Double = tSpaceS + tSpaceE

                        Dim tStart As Double = tDevLine.Length - System.Math.Min(tDevLine.Length * tPercOfSpan, tWidth)

                        Dim tEnd2 As Double = 0.0

                        Dim tPWidth1 As Double = mySDObj.RebarStrips(j).Segments(tSegCount).Pt1.WRight
                        Dim tPWidth2 As Double = mySDObj.RebarStrips(j).Segments(tSegCount).Pt1.WLeft

                        Dim tAngle As Double = tDevLine.AngleDeg

                        Dim mTempPgArr(4) As sPoint2D
                        mTempPgArr(1) = New sPoint2D(-tStart, -tPWidth1)
                        mTempPgArr(2) = New sPoint2D(-tStart, tPWidth2)
                        mTempPgArr(3) = New sPoint2D(tEnd2, tPWidth2)
                        mTempPgArr(4) = New sPoint2D(tEnd2, -tPWidth1)

                        Dim tDetR As New sDetailRegionSlab(j.ToString, mySDObj.RebarStrips.Item(j).DesignType, mySDObj.RebarStrips.Item(j).LayerID)
                        tDetR.DetObj = Me
                        tDetR.OLine = New sPolygon2D(mTempPgArr)
                        tDetR.StripID = j
                        tDetR.SegmentID = tSegCount

                        tDetR.CLOrginal.Pt1 = New sPoint2D(-tStart, 0.0)
                        tDetR.CLOrginal.Pt2 = New sPoint2D(tEnd2, 0.0)

                        tDetR.CLOrginal.Rotate(-tAngle)
                        tDetR.CLOrginal.Move(tDevLine.Pt2.X, tDevLine.Pt2.Y)

                        tDetR.OLine.Rotate(-tAngle)
                        tDetR.OLine.Move(tDevLine.Pt2.X, tDevLine.Pt2.Y)

                        tDetR.CLine = tDetR.CLOrginal
                        tDetR.Caption = mySDObj.RebarStrips(j).IDName & " (Seg-T" & tStrID.ToString & ")"

                        Dim k7 As Double = tDetR.CLOrginal.Length
                        Dim k8 As Double = -tDetR.CLOrginal.Pt1.X
                        Dim k9 As Double = -tDetR.CLOrginal.Pt1.Y
                        Dim ta As Double = tDetR.CLOrginal.AngleDeg()
                        Dim x2 As Double = tDevLine.Length()
                        Dim tx As Double, ty As Double
                        Dim tTopProf As New sSDAstProfile

                        ' Profile window from the last segment's length minus tStart up to its
                        ' end: 60 to 300 in the example above.
                        tx = x2 - tStart
                        ty = x2

                        tTopProf.Points = mySDObj.RebarStrips(j).Segments(tSegCount).RebarPoints.GetTopAstProfile().ExtractProfilePoints(tx, ty)

                        If tTopProf.Points Is Nothing Then
                            ReDim tTopProf.Points(1)
                        End If
                        If tTopProf.Points.GetUpperBound(0) = 0 Then
                            ReDim tTopProf.Points(1)
                        End If
                        tx = tTopProf.Points(1).Dist
                        tTopProf.Move(-tx)
                        tDetR.TopProf = tTopProf

                        tDetR.BotProf.Points = New sSDAstPoint(1) {}

                        tDetR.SlabPart = mySDObj.ExtractPortion(tDetR.OLine, tDetR.CLine)

                        Dim k5 As Integer, k6 As Integer
                        For k5 = 1 To mySDObj.Columns.Count
                            If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                                If tDetR.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                                    tDetR.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                                End If
                            End If
                        Next k5
                        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset

                        tDetR.Move(k8, k9)
                        tDetR.Rotate(ta)


                        If myZPlanes Is Nothing Then
                            Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
                            SeperatePolygonsByZOffset(tPolygons)
                        End If

                        Dim tObjectsAtZPlanes() As sObjectsAtZPlane
                        k6 = myZPlanes.GetUpperBound(0)
                        ReDim tObjectsAtZPlanes(k6)
                        Dim tZPlanes() As Double
                        ReDim tZPlanes(k6)


                        For k5 = 1 To k6
                            tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
                            For k1 = 1 To mySDObj.Openings.Count
                                mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                                tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
                            Next

                            tObjectsAtZPlanes(k5).Move(k8, k9)
                            tObjectsAtZPlanes(k5).Rotate(ta)
                            tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

                        Next

                        Dim dx As Double = k7 / 20.0
                        tDetR.TopPgs = tDetR.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
                        tDetR.GenerateDetQuads(j, tSegCount, myDetTol.MinQuadW, myDetTol.MinQuadH, .CoverTop, .CoverTop, tObjectsAtZPlanes)
                        tDetR.GenerateRebars()
                        For z As Integer = 1 To tDetR.TopQuads.Count
                            tDetR.TopQuads.Items(z).GenerateAllBarsAsLines()
                        Next
                        tNewRs.Add(tDetR)
                    End If
                End With


            End If
        Next j


        '-----------------------------------------------------------------------------------------------
        ' Do Not Add Additional Top Bars to original Quads 
        If myDetRegions.Count > 0 Then
            Dim i As Integer, tStr As sSDRebarStrip

            ' Original regions of multi-segment strips lose their top quads and top profile
            ' because the new regions carry those bars. This runs before the new regions are
            ' appended, so the new ones keep theirs.
            For k As Integer = 1 To myDetRegions.Count
                i = myDetRegions(k).StripID
                tStr = mySDObj.RebarStrips(i)
                If tStr.Segments.Count > 1 Then
                    ' A one-slot array leaves the quad collection empty.
                    myDetRegions.Items(k).TopQuads.Items = New sDetailTrapezoid(0) {}

                    myDetRegions.Items(k).TopProf.Points = New sSDAstPoint(1) {}
                End If
            Next k
        End If

        '-----------------------------------------------------------------------------------------------
        ' Add Detailed Region 
        myDetRegions.Add(tNewRs)

    End Function

    ''' <summary>
    ''' Builds one top-only column-strip region on segment inSegID, captioned "(Seg-T1)". It spans
    ''' local X from tX1 to tX2 and is tY1 wide to the right and tY2 to the left. It uses the same
    ''' profile, support, frame and quad steps as the segment-end regions and adds the result to
    ''' tDetRs.
    ''' </summary>
    Private Sub AddAdditionalTopSegment(ByVal inStrID As Integer, ByVal inStr As sSDRebarStrip, ByVal inSegID As Integer, ByVal tX1 As Double, ByVal tX2 As Double, ByVal tY1 As Double, ByVal tY2 As Double, ByRef tDetRs As sDetailRegions)

        ' The outline is placed from the segment's start point along its angle.
        Dim tDevLine As sLine2D = inStr.Segments(inSegID).GetCLine()
        Dim tAngle As Double = tDevLine.AngleDeg

        Dim mTempPgArr(4) As sPoint2D

        mTempPgArr(1) = New sPoint2D(tX1, -tY1)
        mTempPgArr(2) = New sPoint2D(tX1, tY2)
        mTempPgArr(3) = New sPoint2D(tX2, tY2)
        mTempPgArr(4) = New sPoint2D(tX2, -tY1)

        Dim tDetR As New sDetailRegionSlab(inStrID.ToString, SlabRegionTypes.ColStrip, inStr.LayerID)
        tDetR.DetObj = Me
        tDetR.OLine = New sPolygon2D(mTempPgArr)
        tDetR.StripID = inStrID
        tDetR.SegmentID = inSegID

        tDetR.CLOrginal.Pt1 = New sPoint2D(-tX1, 0.0)
        tDetR.CLOrginal.Pt2 = New sPoint2D(tX2, 0.0)

        tDetR.CLOrginal.Rotate(-tAngle)
        tDetR.CLOrginal.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

        tDetR.OLine.Rotate(-tAngle)
        tDetR.OLine.Move(tDevLine.Pt1.X, tDevLine.Pt1.Y)

        tDetR.CLine = tDetR.CLOrginal

        tDetR.Caption = inStr.IDName & " (Seg-T1)"

        Dim k7 As Double = tDetR.CLOrginal.Length
        Dim k8 As Double = -tDetR.CLOrginal.Pt1.X
        Dim k9 As Double = -tDetR.CLOrginal.Pt1.Y
        Dim ta As Double = tDetR.CLOrginal.AngleDeg()
        Dim tx As Double, ty As Double

        Dim tTopProf As New sSDAstProfile
        tx = inStr.Segments(inSegID).Pt1.Dist
        ty = inStr.Segments(inSegID).Pt1.Dist + (tX2)


        tTopProf.Points = inStr.Segments(1).RebarPoints.GetTopAstProfile().ExtractProfilePoints(tx, ty)
        If tTopProf.Points Is Nothing Then
            ReDim tTopProf.Points(1)
        End If
        If tTopProf.Points.GetUpperBound(0) = 0 Then
            ReDim tTopProf.Points(1)
        End If


        tx = tTopProf.Points(1).Dist
        tTopProf.Move(-tx)
        tDetR.TopProf = tTopProf

        tDetR.BotProf.Points = New sSDAstPoint(1) {}
        tDetR.SlabPart = mySDObj.ExtractPortion(tDetR.OLine, tDetR.CLine)

        Dim k5 As Integer, k6 As Integer

        For k5 = 1 To mySDObj.Columns.Count
            If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                If tDetR.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                    tDetR.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                End If
            End If
        Next k5

        tDetR.Move(k8, k9)
        tDetR.Rotate(ta)
        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset

        If myZPlanes Is Nothing Then
            Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
            SeperatePolygonsByZOffset(tPolygons)
        End If

        k6 = myZPlanes.GetUpperBound(0)
        Dim tObjectsAtZPlanes() As sObjectsAtZPlane
        ReDim tObjectsAtZPlanes(k6)
        Dim tZPlanes() As Double
        ReDim tZPlanes(k6)

        For k5 = 1 To k6
            tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
            For k1 = 1 To mySDObj.Openings.Count
                mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
            Next

            tObjectsAtZPlanes(k5).Move(k8, k9)
            tObjectsAtZPlanes(k5).Rotate(ta)
            tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

        Next

        Dim dx As Double = k7 / 20.0
        tDetR.TopPgs = tDetR.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
        tDetR.GenerateDetQuads(inStrID, inSegID, myDetTol.MinQuadW, myDetTol.MinQuadH, inStr.CoverTop, inStr.CoverTop, tObjectsAtZPlanes)
        tDetR.GenerateRebars()
        For z As Integer = 1 To tDetR.TopQuads.Count
            tDetR.TopQuads.Items(z).GenerateAllBarsAsLines()
        Next
        tDetRs.Add(tDetR)

    End Sub

    ''' <summary>
    ''' Walks each multi-segment strip. For every pair of its regions where the second lies on the
    ''' next segment, it calls ChecAndReallignAdjacantTopQuadBars.
    ''' </summary>
    Private Function RealignTopBarsAtSegmentEnds() As Boolean

        For j As Integer = 1 To mySDObj.RebarStrips.Count

            Dim tStr As sSDRebarStrip = mySDObj.RebarStrips(j)

            If tStr.Segments.Count > 1 Then
                Dim Regcount As Integer = myDetRegions.Count

                For i As Integer = 1 To Regcount
                    If myDetRegions(i).StripID = j Then
                        Dim tDetR As sDetailRegionSlab = myDetRegions(i)
                        For k As Integer = 1 To Regcount
                            If myDetRegions(k).StripID = j Then
                                If myDetRegions(k).SegmentID = (tDetR.SegmentID + 1) Then
                                    ChecAndReallignAdjacantTopQuadBars(i, k)
                                End If
                            End If
                        Next
                    End If

                Next

            End If

        Next
    End Function

    ''' <summary>
    ''' Maps each top quad of the left region into that region's frame, and each right-region top
    ''' quad through plan into the same frame. It computes their bounds, inflated by 0.1, and
    ''' returns FixStatus.
    ''' </summary>
    Private Function ChecAndReallignAdjacantTopQuadBars(ByVal inRegLID As Integer, ByVal inRegRID As Integer) As Boolean
        Dim DetRL As sDetailRegionSlab = myDetRegions(inRegLID)
        Dim DetRR As sDetailRegionSlab = myDetRegions(inRegRID)

        Dim a1 As Double = DetRL.CLOrginal.AngleDeg()
        Dim a2 As Double = DetRR.CLOrginal.AngleDeg()

        Dim tPtC1 As sPoint2D = DetRL.CLOrginal.Pt1
        Dim tPtC2 As sPoint2D = DetRR.CLOrginal.Pt2

        Dim FixStatus As Boolean = False

        Dim j1 As Integer = DetRL.TopQuads.Count
        For j As Integer = 1 To j1
            Dim pgL As sPolygon2D = DetRL.TopQuads(j).Quad.Duplicate
            With DetRL.TopQuads(j)
                pgL.Move(-tPtC1.X, -tPtC1.Y)
                pgL.Rotate(a1)

                Dim tbc As New sBounds2D(0)
                .Quad.UpdateBounds(tbc)
                tbc.Inflate(0.1, 0.1)

                Dim t1 As Integer = DetRR.TopQuads.Count
                For i As Integer = 1 To t1
                    Dim pgR As sPolygon2D = DetRR.TopQuads(i).Quad.Duplicate
                    With DetRR.TopQuads(j)

                        Dim tLn As sLine2D = DetRR.TopQuads(j).CLine

                        pgR.Move(-tLn.Pt1.X, -tLn.Pt1.Y)
                        pgR.Rotate(tLn.AngleDeg)
                        pgR.Rotate(-a2)

                        pgR.Move(tPtC2.X, tPtC2.Y)
                        pgR.Move(-tPtC1.X, -tPtC1.Y)
                        pgR.Rotate(a1)

                        Dim tbcr As New sBounds2D(0)
                        pgR.UpdateBounds(tbcr)
                        tbcr.Inflate(0.1, 0.1)


                    End With
                Next

            End With
        Next

        Return FixStatus

    End Function

    ''' <summary>
    ''' Finishing an edit rebuilds the schedule, marks the 3D view stale and discards the backup.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditing() As FunctionResponse

        '----------------------------------------------------------------------

        GenerateRebarSchedule()
        myHas3DView = False
        ' A one-slot array has upper bound 0, so a later cancel matches the region count only when
        ' there are no regions.
        ReDim myBackUpExts(0)

        Return FunctionResponse.OK

    End Function

    ''' <summary>
    ''' Restores backed-up bar extents after a cancelled edit, but only when the backup has one slot
    ''' per region. Each extent's IDName encodes where it belongs. Its first three characters are
    ''' "Top" for a top quad (anything else means bottom), and characters 3-5, 10-12 and 17-19 give
    ''' the quad, peak and extent indices. A failure in one region abandons that region's remaining
    ''' extents and moves on.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
        If Not myBackUpExts Is Nothing Then
            Dim k1 As Integer = myBackUpExts.GetUpperBound(0)
            ' The count check ties backup slot k to region k; a mismatch skips the restore.
            If k1 = myDetRegions.Count Then
                '------------------------------------------------------------------------
                ' Now Copy the Information back onto myDetRegions
                For k As Integer = 1 To k1
                    Try
                        For k2 As Integer = 1 To myBackUpExts(k).Count
                            Dim sID As String
                            Dim sLayer As String
                            Dim pID As Integer
                            Dim bID As Integer
                            Dim xID As Integer
                            sID = myBackUpExts(k).Items(k2).IDName
                            If sID <> "" Then
                                ' IDs of 17 characters or fewer are skipped.
                                If sID.Length > 17 Then
                                    sLayer = sID.Substring(0, 3)
                                    pID = CInt(sID.Substring(3, 3))
                                    bID = CInt(sID.Substring(10, 3))
                                    xID = CInt(sID.Substring(17, 3))
                                    If sLayer = "Top" Then
                                        myDetRegions.Items(k).TopQuads.Items(pID).AstProf.Peaks.Items(bID).BarExts.Items(xID) = myBackUpExts(k).Items(k2)
                                    Else
                                        myDetRegions.Items(k).BotQuads.Items(pID).AstProf.Peaks.Items(bID).BarExts.Items(xID) = myBackUpExts(k).Items(k2)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                Next

            End If

            ' The backup is discarded whether or not it was applied.
            ReDim myBackUpExts(0)
        End If

    End Function

    ''' <summary>
    ''' Builds bar callouts for the plan. Each quad peak's bar extents are duplicated, turned by the
    ''' negative centreline angle and moved to the centreline start, which takes them from the
    ''' region frame to plan; they are then turned into callouts. Waffle rib calls, opening edge
    ''' bars, rebar strip outlines with width dimensions and, in test builds, labelled quad outlines
    ''' follow.
    ''' </summary>
    Private Function GenerateRebarPlanView(ByVal inView As cDetBaseView, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As sView2D

        Dim tView2D As New sView2D("Test")
        Dim i As Integer, j As Integer, k As Integer, k1 As Integer, k2 As Integer, tk As Integer


        k2 = myDetRegions.Count

        Dim tDetR As sDetailRegionSlab
        Dim CallOuts As sLineDotCalls
        Dim x As Double
        Dim y As Double
        Dim ro As Double

        Try
            For k = 1 To k2

                ' x, y and ro take the region frame to plan: rotate by the negative centreline
                ' angle, then move to its start.
                tDetR = myDetRegions(k)
                x = tDetR.CLOrginal.Pt1.X
                y = tDetR.CLOrginal.Pt1.Y
                ro = -tDetR.CLOrginal.AngleDeg()

                If inAddTopBars Then
                    i = tDetR.TopQuads.Count
                    For j = 1 To i

                        Dim tDTRZ As sDetailTrapezoid, tRBarExt As sRebarExtents
                        Dim tPk As sSDAstPeak
                        tDTRZ = tDetR.TopQuads.Item(j)

                        k1 = tDTRZ.AstProf.Peaks.Count

                        For tk = 1 To k1

                            tDTRZ = tDetR.TopQuads.Item(j)
                            tPk = tDTRZ.AstProf.Peaks.Item(tk)
                            tRBarExt = tPk.BarExts.Duplicate

                            ' Duplicates are transformed, so the stored extents stay in the region
                            ' frame.
                            tRBarExt.RotateZ(ro)
                            tRBarExt.Move(x, y, 0)

                            CallOuts = tRBarExt.GetCalloutsInPlan(, , , SurfaceLocations.Top, tDetR.TopQuads.Item(j).LayerID)

                            ' When both layers are shown, top bars take the top style; on a
                            ' top-only plan they take the bottom style.
                            If inAddBotBars = True Then
                                Dim k3 As Integer
                                Dim k4 As Integer = CallOuts.Count
                                For k3 = 1 To k4
                                    CallOuts.Items(k3).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                                    CallOuts.Items(k3).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                                Next k3
                            Else
                                Dim k3 As Integer
                                Dim k4 As Integer = CallOuts.Count
                                For k3 = 1 To k4
                                    CallOuts.Items(k3).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                                    CallOuts.Items(k3).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                                Next k3
                            End If

                            tView2D.RebarCalls.Add(CallOuts)

                        Next tk
                    Next j
                End If

                If inAddBotBars Then
                    Dim tDTRB As sDetailTrapezoid, tBRBarExt As sRebarExtents

                    Dim tBPk As sSDAstPeak
                    i = tDetR.BotQuads.Count
                    For j = 1 To i

                        ' An error in one bottom quad skips only that quad, while the outer Try
                        ' ends the whole region loop at the first other error.
                        Try
                            tDTRB = tDetR.BotQuads.Item(j)
                            k1 = tDTRB.AstProf.Peaks.Count
                            For tk = 1 To k1
                                tDTRB = tDetR.BotQuads.Item(j)
                                tBPk = tDTRB.AstProf.Peaks.Item(tk)
                                tBRBarExt = tBPk.BarExts.Duplicate

                                tBRBarExt.RotateZ(ro)
                                tBRBarExt.Move(x, y, 0)

                                CallOuts = tBRBarExt.GetCalloutsInPlan(, , , SurfaceLocations.Bottom, tDTRB.LayerID)
                                Dim k5 As Integer = CallOuts.Count

                                For k3 = 1 To k5
                                    CallOuts.Items(k3).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                                    CallOuts.Items(k3).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                                Next k3

                                tView2D.RebarCalls.Add(CallOuts)

                            Next tk
                        Catch ex As Exception

                        End Try
                    Next j

                End If

            Next k
        Catch ex As Exception
        End Try

        ' With waffles, CallOuts is reset to empty and filled with indicative rib bar calls,
        ' bottom first. When both layers are shown, the layer name switches to the top style
        ' before the top calls.
        If mySDObj.Waffles.Count > 0 Then
            CallOuts.Items = New sLineDotCall(0) {}
            Dim tLayerBot As String = RCDetViewItems.RebarSlabPlanBot.ToString
            k2 = myDetWaffles.Count
            For j = 1 To k2
                If inAddBotBars Then
                    Dim tWaffleRebars As sLineDotCalls
                    tWaffleRebars = myDetWaffles.Items(j).GenerateIndicativeBarCalls(RebarLocations.Bottom, tLayerBot)
                    CallOuts.Add(tWaffleRebars)
                End If


                If inAddTopBars Then
                    If inAddBotBars Then
                        tLayerBot = RCDetViewItems.RebarSlabPlanTop.ToString
                    End If
                    Dim tWaffleRebars As sLineDotCalls
                    tWaffleRebars = myDetWaffles.Items(j).GenerateIndicativeBarCalls(RebarLocations.Top, tLayerBot)
                    CallOuts.Add(tWaffleRebars)
                End If

            Next j

            tView2D.RebarCalls.Add(CallOuts)

        End If

        '-----------------------------------------------------------------------------------------------
        ' Add the edge bars around openings
        Dim tOpenLns As sLines2D
        Dim tOpenCall As sLineDotCall
        ' Opening edge bars are added only when more than one callout already exists.
        If tView2D.RebarCalls.Count > 1 Then
            Dim tBarSize As String = myDetPref.BarSelect.OpeningsBarSize
            Dim tBarNo As Integer = myDetPref.BarSelect.OpeningsEdgeBarNo
            Dim tExt As Double = myDetPref.BarSelect.OpeningsBarExtension

            For j = 1 To mySDObj.Openings.Count
                Dim tOpenOL As sSDOpeningOutline = mySDObj.Openings(j)
                ' Perimeter lines at offset 2 around each opening, extended by
                ' OpeningsBarExtension.
                tOpenLns.Add(tOpenOL.GetPerimeterLines(2.0, tExt))
            Next j

            Dim tOpenCount As Integer = tOpenLns.Count
            If tOpenCount > 0 Then
                For k = 1 To tOpenCount
                    Dim tMidPt As sPoint2D = tOpenLns(k).GetMidPoint
                    ' A perimeter line is kept when its midpoint is outside every opening and
                    ' inside some slab. It is then clipped to the parts outside openings, and each
                    ' part gets a callout made of OpeningsEdgeBarNo, a dash and OpeningsBarSize at
                    ' its midpoint, along its angle.
                    Dim tPass As Boolean = True
                    For j = 1 To mySDObj.Openings.Count
                        Dim tOl As sSDOpeningOutline = mySDObj.Openings(j)
                        If tOl.MidPlane.CheckPointInside(tMidPt) Then
                            tPass = False
                            Exit For
                        End If
                    Next j
                    If tPass Then
                        tPass = False
                        For j = 1 To mySDObj.Slabs.Count
                            Dim tSlab As sSDSlabOutline = mySDObj.Slabs(j)
                            If tSlab.MidPlane.CheckPointInside(tMidPt) Then
                                tPass = True
                                Exit For
                            End If
                        Next j
                        If tPass Then
                            Dim tClipLns As sLines2D = mySDObj.Openings.ClipAndGetLinesOutside(tOpenLns(k))
                            For j = 1 To tClipLns.Count
                                tMidPt = tClipLns(j).GetMidPoint
                                Dim tClipAng As Double = tClipLns(j).AngleDeg()
                                tOpenCall = New sLineDotCall
                                tOpenCall.CallOut = New sCallOut2D(CStr(tBarNo) & "-" & tBarSize, tMidPt.X, tMidPt.Y, 6.0, 6.0, tClipAng)
                                tOpenCall.Lines.Add(New sPolyLine2D(tClipLns(j)))
                                tOpenCall.Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                                tOpenCall.CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                                tView2D.RebarCalls.Add(tOpenCall)
                            Next j
                        End If
                    End If
                Next k
            End If
        End If

        '-----------------------------------------------------------------------------------------------
        ' Add the rebar strip outlines and widths
        For j = 1 To mySDObj.RebarStrips.Count
            ' Strip outlines: each segment centreline is clipped to the largest midplane. If no
            ' part lies inside, slabs with at least a quarter of that area are tried in turn, and
            ' the first inside piece is used.
            Dim tStrip As sSDRebarStrip = mySDObj.RebarStrips(j)
            For k = 1 To tStrip.Segments.Count
                tStrip = mySDObj.RebarStrips(j)
                Dim tSeg As sSDRebarStripSegment = tStrip.Segments(k)
                Dim tSegLn As sLine2D = tSeg.GetCLine()
                Dim tSegAng As Double = tSegLn.AngleDeg()
                ' GetLinesInside returns the parts of the centreline inside the polygon; only the
                ' first part is drawn.
                Dim tInLns As sLines2D = myBigPG.GetLinesInside(tSegLn)
                If tInLns.Count = 0 Then
                    Dim tBigArea As Double = myBigPG.ComputeArea()
                    For i = 1 To mySDObj.Slabs.Count
                        Dim tSlb As sSDSlabOutline = mySDObj.Slabs(i)
                        ' The quarter-area threshold keeps small slab pieces from claiming a
                        ' strip.
                        If tSlb.MidPlane.ComputeArea() >= 0.25 * tBigArea Then
                            tInLns = tSlb.MidPlane.GetLinesInside(tSegLn)
                            If tInLns.Count > 0 Then
                                Exit For
                            End If
                        End If
                    Next i
                End If

                If tInLns.Count > 0 Then
                    tSegLn = tInLns(1)
                    Dim tLen As Double = tSegLn.Length()
                    Dim tLnR As New sLine2D(0, 0, tLen, 0)
                    Dim tLnL As New sLine2D(0, 0, tLen, 0)
                    ' Edge lines sit at +WLeft and -WRight across the clipped centreline, each end
                    ' taking its own segment-end width.
                    tLnL.Pt1.Y = tSeg.Pt1.WLeft
                    tLnL.Pt2.Y = tSeg.Pt2.WLeft
                    tLnR.Pt1.Y = -tSeg.Pt1.WRight
                    tLnR.Pt2.Y = -tSeg.Pt2.WRight
                    tLnL.DisplayTag = RCDetViewItems.RebarStripOL.ToString
                    tLnR.DisplayTag = RCDetViewItems.RebarStripOL.ToString
                    tLnL.Rotate(-tSegAng)
                    tLnR.Rotate(-tSegAng)
                    tLnL.Move(tSegLn.Pt1.X, tSegLn.Pt1.Y)
                    tLnR.Move(tSegLn.Pt1.X, tSegLn.Pt1.Y)
                    tView2D.Lines.Add(tLnL)
                    tView2D.Lines.Add(tLnR)

                    ' Width dimensions stand 18 along the line past the clipped end. Column strips
                    ' show the right and left half widths separately; other strips show the total.
                    ' WRight 30 and WLeft 30 give two dimensions of 30 or one of 60, in work
                    ' units.
                    Dim tDimOff As Double = 18.0
                    If mySDObj.RebarStrips(j).DesignType = SlabRegionTypes.ColStrip Then
                        Dim tDimTxt As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(tSeg.Pt1.WRight, DataTypes.Length)
                        Dim tDim As New sDimLine2D(tDimTxt, tDimOff, -tSeg.Pt1.WRight, tDimOff, 0)
                        tDim.Rotate(-tSegAng)
                        tDim.Move(tSegLn.Pt2.X, tSegLn.Pt2.Y)
                        tDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        tView2D.DimLines.Add(tDim)

                        tDimTxt = cApp.WorkUnits.ConvertUnitAndFormatNumber(tSeg.Pt1.WLeft, DataTypes.Length)
                        tDim = New sDimLine2D(tDimTxt, tDimOff, 0, tDimOff, tSeg.Pt1.WLeft)
                        tDim.Rotate(-tSegAng)
                        tDim.Move(tSegLn.Pt2.X, tSegLn.Pt2.Y)
                        tDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        tView2D.DimLines.Add(tDim)
                    Else
                        Dim tDimTxt As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(tSeg.Pt1.WRight + tSeg.Pt1.WLeft, DataTypes.Length)
                        Dim tDim As New sDimLine2D(tDimTxt, tDimOff, -tSeg.Pt1.WRight, tDimOff, tSeg.Pt1.WLeft)
                        tDim.Rotate(-tSegAng)
                        tDim.Move(tSegLn.Pt2.X, tSegLn.Pt2.Y)
                        tDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        tView2D.DimLines.Add(tDim)
                    End If
                End If
            Next k
        Next j


        Dim j1 As Integer
        ' Test builds also draw each quad outline shrunk by 6, labelled for example "(caption-T2)"
        ' for the second top quad.
        If cApp.ForTesting Then
            k1 = myDetRegions.Count

            Dim tPtO As sPoint2D, tPt As sPoint2D
            Dim tAngR As Double
            Dim tPgn As sPolygon2D
            Dim msID As String
            Dim tTex As sTextBox

            For j = 1 To k1
                tPtO = myDetRegions(j).CLOrginal.Pt1
                tAngR = myDetRegions(j).CLOrginal.AngleDeg()
                If inAddTopBars Then
                    j1 = myDetRegions(j).TopQuads.Count
                    For k = 1 To j1
                        ' Add Polygons
                        tPt = myDetRegions(j).TopQuads.Item(k).CLine.Pt1
                        tPgn = myDetRegions(j).TopQuads.Item(k).Quad.Duplicate()
                        tPgn.Expand(-6.0)
                        tPgn.Rotate(-tAngR)
                        tPgn.Move(tPtO.X, tPtO.Y)
                        tPgn.DisplayTag = RCDetViewItems.RebarStripQuadOL.ToString
                        tView2D.Areas.Add(tPgn)
                        msID = "(" & myDetRegions(j).Caption & "-T" & k.ToString & ")"
                        tPt = tPgn.Centroid()
                        tTex = New sTextBox(msID, tPt, tAngR)
                        tTex.DisplayTag = RCDetViewItems.RebarStripQuadNo.ToString
                        tView2D.Annotations.Add(tTex)
                    Next k
                End If
                If inAddBotBars Then
                    j1 = myDetRegions(j).BotQuads.Count
                    For k = 1 To j1
                        ' Add Polygons
                        tPt = myDetRegions(j).BotQuads.Item(k).CLine.Pt1
                        tPgn = myDetRegions(j).BotQuads.Item(k).Quad.Duplicate()
                        tPgn.Expand(-6.0)
                        tPgn.Rotate(-tAngR)
                        tPgn.Move(tPtO.X, tPtO.Y)
                        tPgn.DisplayTag = RCDetViewItems.RebarStripQuadOL.ToString
                        tView2D.Areas.Add(tPgn)

                        msID = "(" & myDetRegions(j).Caption & "-B" & k.ToString & ")"
                        tPt = tPgn.Centroid()
                        tTex = New sTextBox(msID, tPt, tAngR)
                        tTex.DisplayTag = RCDetViewItems.RebarStripQuadNo.ToString
                        tView2D.Annotations.Add(tTex)
                    Next k
                End If
            Next j

        End If

        Return tView2D
    End Function

    ''' <summary>
    ''' Draws every bar as lines in plan. Each quad's bar lines are duplicated and carried from the
    ''' region frame into plan. All rib bars of the detailed waffles follow, plus the bars around
    ''' openings when bottom bars are shown.
    ''' </summary>
    Private Function GenerateAllRebarView(ByVal inView As cDetBaseView, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As sView2D
        Dim tView2D As New sView2D("Test")
        Dim i As Integer, j As Integer, k As Integer


        Dim tDetR As sDetailRegionSlab
        Dim tRebarShapeCLns As sRebarShapeClines
        Dim tQd As sDetailTrapezoid
        ' Move Top Bars
        k = myDetRegions.Count
        ' k is read once as the For bound, so reusing it as the quad counter inside does not
        ' change how many regions are visited.
        For j = 1 To k
            tDetR = myDetRegions.Item(j)

            Dim tX As Double = tDetR.CLOrginal.Pt1.X
            Dim tY As Double = tDetR.CLOrginal.Pt1.Y
            Dim tA As Double = -tDetR.CLOrginal.AngleDeg()

            If inAddTopBars Then
                i = tDetR.TopQuads.Count
                For k = 1 To i
                    tQd = tDetR.TopQuads.Item(k)
                    ' Bar lines are duplicated so the stored quads stay in their region frame.
                    tRebarShapeCLns = tQd.BarLines.Duplicate()
                    ' As in the callout plan, top bars take the bottom style on a top-only plan.
                    If inAddBotBars = True Then

                        tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                    Else

                        tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    End If
                    tRebarShapeCLns.Rotate(tA)
                    tRebarShapeCLns.Move(tX, tY)
                    tView2D.Lines.Add(tRebarShapeCLns.GetLines())
                Next k
            End If
            If inAddBotBars Then
                i = tDetR.BotQuads.Count
                For k = 1 To i
                    tQd = tDetR.BotQuads.Item(k)
                    tRebarShapeCLns = tQd.BarLines.Duplicate()
                    tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)

                    tRebarShapeCLns.Rotate(tA)
                    tRebarShapeCLns.Move(tX, tY)
                    tView2D.Lines.Add(tRebarShapeCLns.GetLines())
                Next k
            End If
        Next

        '-----------------------------------------------------------------------------------------------------------------
        ' Add Rebars to all Waffles
        Dim tDR As sDetailRegionWaffle

        i = myDetWaffles.Count
        For j = 1 To i
            tDR = myDetWaffles.Item(j)
            Dim tRibsCount = tDR.Ribs.Count
            For k = 1 To tRibsCount
                If inAddTopBars Then
                    tDR = myDetWaffles.Item(j)
                    Dim tRib As sDetailedRib = tDR.Ribs.Item(k)
                    Dim tTopBars As sRebarShapeClines
                    tTopBars = tRib.GetAllTopBars()
                    ' Rib bars take the bottom style on both layers.
                    tTopBars.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    tView2D.Lines.Add(tTopBars.GetLines())
                End If
                If inAddBotBars Then
                    tDR = myDetWaffles.Item(j)
                    Dim tRib As sDetailedRib = tDR.Ribs.Item(k)
                    Dim tBotBars As sRebarShapeClines
                    tBotBars = tRib.GetAllBotBars()
                    tBotBars.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    tView2D.Lines.Add(tBotBars.GetLines())
                End If
            Next k
        Next j

        If inAddBotBars Then
            Dim tODots As sLines2D
            tODots = GetBarLinesAroundOpenings()
            tView2D.Lines.Add(tODots)
        End If

        Return tView2D
    End Function

    ''' <summary>
    ''' Lines for the edge bars around openings: OpeningsEdgeBarNo rings per opening, each extended
    ''' by OpeningsBarExtension. A ring line is kept when its midpoint lies in a slab and in no
    ''' opening; it is then clipped to the parts outside openings.
    ''' </summary>
    Private Function GetBarLinesAroundOpenings() As sLines2D
        With myDetPref
            Dim tTmp As Integer = myDetPref.BarSelect.OpeningsEdgeBarNo
            Dim tExt As Double = .BarSelect.OpeningsBarExtension
            Dim i As Integer, j As Integer, k As Integer

            Dim tOpenPgs As sLines2D = New sLines2D(0)
            Dim tDotLns As sLines2D = New sLines2D(0)

            Dim tSze As Integer = mySDObj.Openings.Count
            Dim tOffset As Double
            For i = 1 To tSze
                For j = 1 To tTmp
                    ' Ring offsets are 2, 4, 6 and so on, so three edge bars give offsets 2, 4 and
                    ' 6.
                    tOffset = (2 + (j - 1) * 2)
                    Dim tOpenOL As sSDOpeningOutline = (mySDObj.Openings.Item(i))
                    tOpenPgs.Add(tOpenOL.GetPerimeterLines(tOffset, tExt))
                Next j
            Next i

            Dim tCount As Integer = tOpenPgs.Count()

            If tCount > 0 Then
                For k = 1 To tCount
                    Dim tPt As sPoint2D = tOpenPgs.Items(k).GetMidPoint
                    Dim tPass As Boolean = False
                    For i = 1 To mySDObj.Slabs.Count
                        Dim tSlab As sSDSlabOutline = mySDObj.Slabs.Item(i)
                        If (tSlab.MidPlane.CheckPointInside(tPt)) Then
                            tPass = True
                            Exit For
                        End If
                    Next i
                    For i = 1 To mySDObj.Openings.Count
                        Dim tOl As sSDOpeningOutline = mySDObj.Openings.Item(i)
                        If tOl.MidPlane.CheckPointInside(tPt) Then
                            tPass = False
                            Exit For
                        End If
                    Next
                    If tPass Then
                        Dim tOpenLn As sLines2D = mySDObj.Openings.ClipAndGetLinesOutside(tOpenPgs.Items(k))
                        tDotLns.Add(tOpenLn)
                    End If
                Next k
            End If

            tDotLns.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)

            Return tDotLns
        End With
    End Function

    ''' <summary>
    ''' Builds rebar callouts for a section along inLine. For each region quad, the bar lines are
    ''' carried into plan, elevation callouts and, optionally, cross-section dots are taken, and the
    ''' bar lines are returned to the region frame. Waffle rib calls follow, and overlapping type-0
    ''' callouts are thinned at the end.
    ''' </summary>
    Private Function GenerateRebarSectionView(ByVal inView As cDetBaseView, ByVal inLine As sLine2D) As sView2D
        Dim tView2D As New sView2D("Test")
        Dim j1 As Integer
        Dim i As Integer, j As Integer, k As Integer
        Dim k2 As Integer
        Dim tFirstCOCount As Integer = 0
        Dim tRatio As Double = 24.0
        Dim tVerticalGap As Double = 6.0
        Dim tHorizontalGap As Double = 4.0
        Dim tTol As Double = 0.2


        Dim tDetRg As sDetailRegionSlab
        Dim tAddSecondLayerName As Boolean = myDetPref.ShowTwoLayersInXS
        ' The second layer name is always off here, whatever ShowTwoLayersInXS says.
        tAddSecondLayerName = False

        j = myDetRegions.Count
        For k = 1 To j

            tDetRg = myDetRegions(k)
            Dim tx As Double = tDetRg.CLOrginal.Pt1.X
            Dim ty As Double = tDetRg.CLOrginal.Pt1.Y
            Dim ro As Double = -tDetRg.CLOrginal.AngleDeg()

            i = tDetRg.TopQuads.Count
            ' BarLines is changed in place: rotate then move into plan, and after the calls move
            ' back then rotate back, the reverse order, so the quad returns to its region frame.
            For j1 = 1 To i

                Dim tRBarCo As sLineDotCalls
                ' Step back and produce a general solution that uses Points more efficiently
                tDetRg.TopQuads.Items(j1).BarLines.Rotate(ro)
                tDetRg.TopQuads.Items(j1).BarLines.Move(tx, ty)
                ' Elevation callouts use a ratio of 24, a tolerance of 0.2 and gaps of 6 vertical
                ' and 4 horizontal.
                tRBarCo = tDetRg.TopQuads.Items(j1).GetBarCallsInElevation(inLine, tRatio, tTol, tVerticalGap, tHorizontalGap, tDetRg.CLOrginal, tAddSecondLayerName)
                Dim i1 As Integer = tRBarCo.Count
                For i2 = 1 To i1
                    tRBarCo.Items(i2).Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
                    tRBarCo.Items(i2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString

                    For p As Integer = 1 To tRBarCo.Items(i2).DimLines.Count


                        ' The first dimension captioned "0" in the whole section becomes "(0 -
                        ' Typ.)" in the slab dimension style, and later ones are blanked.
                        ' tFirstCOCount is shared by all regions and layers.
                        If tRBarCo.Items(i2).DimLines(p).Caption = "0" Then
                            If tFirstCOCount = 0 Then
                                tFirstCOCount = 1
                                tRBarCo.Items(i2).DimLines.DimLines(p).Caption = "(0 - Typ.)"
                                tRBarCo.Items(i2).DimLines.DimLines(p).DispTag = RCDetViewItems.SlabXSDim.ToString()
                            Else
                                tRBarCo.Items(i2).DimLines.DimLines(p).Caption = ""
                            End If
                        End If

                    Next


                Next

                ' Duplicate callouts from this quad are removed before they join the view.
                tRBarCo.RemoveDuplicates()

                tView2D.RebarCalls.Add(tRBarCo)


                ' Cross-section dots are added only when ShowXSBarsInSection is set, offset 9 for
                ' top bars and -9 for bottom bars.
                If cAppDet.PrefMain.Memb.Slab.ShowXSBarsInSection Then
                    ' Setting the MinOffset to  to 3.0 to offset the quads 
                    ' due to intersection issues.
                    tRBarCo = tDetRg.TopQuads.Items(j1).GetBarCallsInSection(inLine, 9.0)
                    i1 = tRBarCo.Count
                    For i2 = 1 To i1
                        tRBarCo.Items(i2).Dots.AssignDispTag(RCDetViewItems.RebarSlabXSXs.ToString)
                        tRBarCo.Items(i2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString

                        For p As Integer = 1 To tRBarCo.Items(i2).DimLines.Count
                            If tRBarCo.Items(i2).DimLines(p).Caption = "0" Then
                                If tFirstCOCount = 0 Then
                                    tFirstCOCount = 1
                                    tRBarCo.Items(i2).DimLines.DimLines(p).Caption = "(0 - Typ.)"
                                    tRBarCo.Items(i2).DimLines.DimLines(p).DispTag = RCDetViewItems.SlabXSDim.ToString()
                                Else
                                    tRBarCo.Items(i2).DimLines.DimLines(p).Caption = ""
                                End If

                            End If

                        Next

                    Next
                    tRBarCo.RemoveDuplicates()

                    tView2D.RebarCalls.Add(tRBarCo)

                End If

                ' Undoes the transform applied before the calls, in reverse order.
                tDetRg.TopQuads.Items(j1).BarLines.Move(-tx, -ty)
                tDetRg.TopQuads.Items(j1).BarLines.Rotate(-ro)

            Next j1
            i = tDetRg.BotQuads.Count
            For j1 = 1 To i

                ' Step back and produce a general solution that uses Points more efficiently
                tDetRg.BotQuads.Items(j1).BarLines.Rotate(ro)
                tDetRg.BotQuads.Items(j1).BarLines.Move(tx, ty)

                Dim tRBarCo As sLineDotCalls
                ' Bottom callouts use a negative horizontal gap, mirroring the top ones.
                tRBarCo = tDetRg.BotQuads.Items(j1).GetBarCallsInElevation(inLine, tRatio, tTol, tVerticalGap, -tHorizontalGap, tDetRg.CLOrginal, tAddSecondLayerName)
                k2 = tRBarCo.Count
                For i1 = 1 To k2
                    tRBarCo.Items(i1).Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
                    tRBarCo.Items(i1).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString

                    For p As Integer = 1 To tRBarCo.Items(i1).DimLines.Count

                        If tRBarCo.Items(i1).DimLines(p).Caption = "0" Then
                            If tFirstCOCount = 0 Then
                                tFirstCOCount = 1
                                tRBarCo.Items(i1).DimLines.DimLines(p).Caption = "(0 - Typ.)"
                                tRBarCo.Items(i1).DimLines.DimLines(p).DispTag = RCDetViewItems.SlabXSDim.ToString()
                            Else
                                tRBarCo.Items(i1).DimLines.DimLines(p).Caption = ""
                            End If

                        End If

                    Next

                Next
                tRBarCo.RemoveDuplicates()

                tView2D.RebarCalls.Add(tRBarCo)

                If cAppDet.PrefMain.Memb.Slab.ShowXSBarsInSection Then
                    ' Setting the MinOffset to  to 3.0 to offset the quads 
                    ' due to intersection issues.

                    tRBarCo = tDetRg.BotQuads.Items(j1).GetBarCallsInSection(inLine, -9.0)
                    k2 = tRBarCo.Count
                    For i1 = 1 To k2
                        tRBarCo.Items(i1).Dots.AssignDispTag(RCDetViewItems.RebarSlabXSXs.ToString)
                        tRBarCo.Items(i1).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString

                        For p As Integer = 1 To tRBarCo.Items(i1).DimLines.Count

                            If tRBarCo.Items(i1).DimLines(p).Caption = "0" Then
                                If tFirstCOCount = 0 Then
                                    tFirstCOCount = 1
                                    tRBarCo.Items(i1).DimLines.DimLines(p).Caption = "(0 - Typ.)"
                                    tRBarCo.Items(i1).DimLines.DimLines(p).DispTag = RCDetViewItems.SlabXSDim.ToString()
                                Else
                                    tRBarCo.Items(i1).DimLines.DimLines(p).Caption = ""
                                End If

                            End If

                        Next

                    Next
                    tRBarCo.RemoveDuplicates()

                    tView2D.RebarCalls.Add(tRBarCo)

                End If

                tDetRg.BotQuads.Items(j1).BarLines.Move(-tx, -ty)
                tDetRg.BotQuads.Items(j1).BarLines.Rotate(-ro)

            Next j1

        Next k

        ' Rib calls are added only when the model has waffles.
        If mySDObj.Waffles.Count > 0 Then
            Dim WaffleRebarCalls As sLineDotCalls
            WaffleRebarCalls = New sLineDotCalls(0)


            If cAppDet.PrefMain.Memb.Slab.ShowXSBarsInSection Then
                Dim tRibCount As Integer
                j1 = myDetWaffles.Count
                For j = 1 To j1

                    Dim pRib As sDetailedRib
                    tRibCount = myDetWaffles(j).Ribs.Count
                    For i = 1 To tRibCount

                        pRib = myDetWaffles(j).Ribs(i)
                        ' Rib section calls are taken only for ribs whose centreline check against
                        ' the cut returns 0.
                        If pRib.CLine.CheckIntersectionWithLine(inLine) = 0 Then
                            WaffleRebarCalls.Add(pRib.GetRebarCallOutsInSection(inLine, RCDetViewItems.RebarSlabXSCall.ToString))
                        End If
                    Next
                Next j
                tView2D.RebarCalls.Add(WaffleRebarCalls)

            End If

            Dim tRibCounts As Integer
            WaffleRebarCalls = New sLineDotCalls(0)

            k2 = myDetWaffles.Count
            For j = 1 To k2
                tRibCounts = myDetWaffles(j).Ribs.Count
                For i = 1 To tRibCounts

                    Dim pRib As sDetailedRib, tNoOfBalCalls As Integer
                    pRib = myDetWaffles(j).Ribs(i)
                    ' Every rib adds elevation callouts at its own spacing.
                    Dim k1 As sLineDotCalls = pRib.GetRebarCallOutsInElevation(inLine, pRib.Spacing, RCDetViewItems.RebarSlabXSEle.ToString, 0.25, 6.0, 6.0)
                    tNoOfBalCalls = k1.Count
                    For k = 1 To tNoOfBalCalls
                        k1.Items(k).Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
                        k1.Items(k).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString

                    Next k

                    WaffleRebarCalls.Add(k1)

                Next i
            Next j

            tView2D.RebarCalls.Add(WaffleRebarCalls)

        End If

        Dim h2 As Double
        Dim j2 As Integer
        ' Callout thinning: each type-0 callout in turn is set alive and kills every other type-0
        ' callout within 2 vertically and SuppDistTol / 2 horizontally. A callout is revived on
        ' its own turn, so in a cluster of mutually close callouts only the last survives; three
        ' close callouts leave the third.
        h2 = DetailingTol.SuppDistTol / 2.0
        Dim tCalls As sLineDotCalls
        tCalls = tView2D.RebarCalls
        j2 = tCalls.Count
        For k = 1 To j2
            tCalls.Items(k).Alive = True
            Dim tCO As sCallOut2D = tCalls.Items(k).CallOut
            If tCO.COType = 0 Then
                For j = 1 To tCalls.Count
                    If k <> j Then
                        Dim tCO2 As sCallOut2D = tCalls.Items(j).CallOut
                        ' Only callouts of the same type are compared.
                        If tCO.COType = tCO2.COType AndAlso Math.Abs(tCO.MarkPt.Y - tCO2.MarkPt.Y) <= 2.0 AndAlso Math.Abs(tCO.MarkPt.X - tCO2.MarkPt.X) <= h2 Then
                            tCalls.Items(j).Alive = False
                        End If
                    End If
                Next j
            End If
        Next k

        ' Purge removes the killed callouts before the set is returned.
        tCalls.Purge()
        tView2D.RebarCalls = tCalls

        Return tView2D
    End Function

    ''' <summary>
    ''' Builds the detail region for one strip segment. It sets the outline and centreline in plan,
    ''' takes top and bottom Ast profiles from the segment's rebar points, and adds supports from
    ''' columns and walls below and support distances. It then builds the top and bottom surface
    ''' meshes, quads and bars in the region's local frame.
    ''' </summary>
    Private Function GenDetailRegion(ByVal inStripID As Integer, ByVal inSegID As Integer, ByVal inStrip As sSDRebarStripSegment, ByVal inStrType As SlabRegionTypes, ByVal inLayerID As RebarStripLayerTypes, ByVal inCovT As Double, ByVal inCovB As Double, ByVal inCap As String) As sDetailRegionSlab
        Dim tDetR As New sDetailRegionSlab
        tDetR.DetObj = Me
        tDetR.OLine = inStrip.Outline.Duplicate()
        tDetR.StripID = inStripID
        tDetR.SegmentID = inSegID
        tDetR.CLOrginal.Pt1 = New sPoint2D(inStrip.Pt1.X, inStrip.Pt1.Y)
        tDetR.CLOrginal.Pt2 = New sPoint2D(inStrip.Pt2.X, inStrip.Pt2.Y)
        ' CLine starts equal to CLOrginal, which stays fixed as the frame used to carry the region
        ' back to plan.
        tDetR.CLine = tDetR.CLOrginal ' Do not Add Shrinkage up Front



        tDetR.LayerID = inLayerID
        tDetR.RegionType = inStrType
        tDetR.Caption = inCap

        Dim x As Double = tDetR.CLOrginal.Length
        Dim px1 As Double = -tDetR.CLOrginal.Pt1.X
        Dim py1 As Double = -tDetR.CLOrginal.Pt1.Y
        Dim ang1 As Double = tDetR.CLOrginal.AngleDeg()

        tDetR.SlabPart = mySDObj.ExtractPortion(tDetR.OLine, tDetR.CLine)

        ' Both profiles come straight from the segment, unlike the top-only regions.
        tDetR.TopProf = inStrip.RebarPoints.GetTopAstProfile()
        tDetR.BotProf = inStrip.RebarPoints.GetBotAstProfile()

        Dim k5 As Integer, k6 As Integer

        For k5 = 1 To mySDObj.Columns.Count
            If mySDObj.Columns.Item(k5).Location = WallColLocationTypes.Below Then
                ' Only columns below whose centre is inside the outline become supports.
                If tDetR.OLine.CheckPointInside(mySDObj.Columns.Item(k5).Center) Then
                    tDetR.Cols.Add(mySDObj.Columns.Item(k5).Duplicate)
                End If
            End If
        Next k5

        Dim tPts() As sPoint2D
        ' A wall below that crosses the centreline becomes a pseudo column at the crossing point.
        ' It is rectangular, with depth and width equal to the wall thickness, and has the wall's
        ' height.
        For k5 = 1 To mySDObj.Walls.Count
            If mySDObj.Walls.Item(k5).Location = WallColLocationTypes.Below Then
                ReDim tPts(0)
                ' tPts(1) receives the crossing point when the lines intersect.
                If tDetR.CLOrginal.CheckIntersectionWithLine(mySDObj.Walls.Item(k5).CLine, tPts) = LineLineChecks.Intersect Then
                    Dim tcol As New sSDRCColumn
                    tcol.IDName = mySDObj.Walls.Item(k5).IDName
                    tcol.Location = WallColLocationTypes.Below
                    tcol.Height = mySDObj.Walls.Item(k5).Height
                    tcol.Center = tPts(1)

                    tcol.XSection.SectionType = RALDARENBeamSectionTypes.Rectangular
                    tcol.XSection.Depth = mySDObj.Walls.Item(k5).Thickness
                    tcol.XSection.TopB = mySDObj.Walls.Item(k5).Thickness

                    tDetR.Cols.Add(tcol)
                End If
            End If

        Next k5

        ' Support distances come from the segment. When it has none, the array becomes one unused
        ' slot and mid strips derive the distances from crossings with column strip centrelines.
        tDetR.SupDistModel = inStrip.SupportsDist

        If tDetR.SupDistModel Is Nothing Then
            ReDim tDetR.SupDistModel(0)
            If tDetR.RegionType = SlabRegionTypes.MidStrip Then

                Dim tClln As sLines2D = New sLines2D(0)

                For k5 = 1 To mySDObj.RebarStrips.Count
                    ' Only column strip centrelines are used to find supports for a mid strip.
                    If mySDObj.RebarStrips(k5).DesignType = SlabRegionTypes.ColStrip Then
                        tClln.Add(mySDObj.RebarStrips(k5).GetCLPline.GetLines)
                    End If
                Next

                ' Column strip centrelines and a copy of this centreline are moved and turned into
                ' the local frame, so the X of each crossing is a distance along this strip.
                Dim tCrvOrgLn As sLine2D = tDetR.CLine.Duplicate
                Dim tAng As Double = tCrvOrgLn.AngleDeg()
                'Moving colstrips to the CrvOrgLn
                For i As Integer = 1 To tClln.Count

                    tClln.Lines(i).Move(-tCrvOrgLn.Pt1.X, -tCrvOrgLn.Pt1.Y)
                    tClln.Lines(i).Rotate(ang1)

                Next

                tCrvOrgLn.Move(-tCrvOrgLn.Pt1.X, -tCrvOrgLn.Pt1.Y)
                tCrvOrgLn.Rotate(ang1)


                Dim tPts1 As sPoints2D = New sPoints2D(0)
                Dim tPts01() As sPoint2D

                For i As Integer = 1 To tClln.Count
                    ' Crossing points are kept only where the lines actually intersect.
                    If tCrvOrgLn.CheckIntersectionWithLine(tClln.Item(i), tPts01) = LineLineChecks.Intersect Then
                        tPts1.Add(tPts01(1))
                    End If
                Next

                tPts1.SortByCordinate("X", False)


                ' Distances fill slots 1..n in sorted order; with no crossings the one-slot array
                ' stays.
                If tPts1.Count > 0 Then

                    ReDim tDetR.SupDistModel(tPts1.Count)

                    For i As Integer = 1 To tPts1.Count
                        tDetR.SupDistModel(i) = tPts1.Item(i).X
                    Next i

                End If


            End If
        End If

        Dim k1 As Integer

        Dim tAddRiseOutline As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset

        Dim tPoint = tDetR.CLOrginal.Pt1
        tPoint.Rotate(ang1)

        ' Moves the region to its local frame: start at the origin, centreline along +X.
        tDetR.Move(px1, py1)
        tDetR.Rotate(ang1)

        ' Builds the level planes from the plan polygons when no plan view has produced them yet.
        If myZPlanes Is Nothing Then
            Dim tPolygons As sPolygons2D = GetPlanPolygons(tAddRiseOutline)
            SeperatePolygonsByZOffset(tPolygons)
        End If

        k6 = myZPlanes.GetUpperBound(0)
        Dim tObjectsAtZPlanes() As sObjectsAtZPlane
        ReDim tObjectsAtZPlanes(k6)
        Dim tZPlanes() As Double
        ReDim tZPlanes(k6)

        ' As for the segment-end regions, each plane is copied with all openings as holes and
        ' moved into the frame.
        For k5 = 1 To k6

            tObjectsAtZPlanes(k5) = myZPlanes(k5).Duplicate
            For k1 = 1 To mySDObj.Openings.Count
                mySDObj.Openings.Items(k1).MidPlane.IsHole = True
                tObjectsAtZPlanes(k5).Pgs.Add(mySDObj.Openings.Item(k1).MidPlane.Duplicate)
            Next

            tObjectsAtZPlanes(k5).Move(px1, py1)
            tObjectsAtZPlanes(k5).Rotate(ang1)
            tZPlanes(k5) = tObjectsAtZPlanes(k5).ZLevel

        Next

        ' While meshing and quads are built, the mesh step is a thirtieth of the length and the
        ' point merge a thousandth, capped at 0.9. A length of 600 gives step 20 and merge 0.6;
        ' 1200 gives merge 0.9. The previous tolerance is restored before bars are generated.
        Dim dx As Double = x / 30.0
        Dim tTol1 As Double = cApp.Tol.PointMerge
        cApp.Tol.PointMerge = x / 1000.0
        If cApp.Tol.PointMerge > 0.9 Then
            cApp.Tol.PointMerge = 0.9
        End If
        ' Top and bottom meshes are cut at every plane level.
        tDetR.TopPgs = tDetR.SlabPart.GetTopSurfaceStripMesh(dx, tZPlanes)
        tDetR.BotPgs = tDetR.SlabPart.GetBotSurfaceStripMesh(dx, tZPlanes)
        ' Quads get the strip's own top and bottom covers.
        tDetR.GenerateDetQuads(inStripID, inSegID, myDetTol.MinQuadW, myDetTol.MinQuadH, inCovT, inCovB, tObjectsAtZPlanes)
        cApp.Tol.PointMerge = tTol1
        ' Bars are generated after the point merge is restored.
        tDetR.GenerateRebars()

        ' Bar lines are built for every quad so plan, section and 3D output can read them.
        For z As Integer = 1 To tDetR.TopQuads.Count
            tDetR.TopQuads.Items(z).GenerateAllBarsAsLines()
        Next

        For z As Integer = 1 To tDetR.BotQuads.Count
            tDetR.BotQuads.Items(z).GenerateAllBarsAsLines()
        Next

        Return tDetR


    End Function

    'this is a placeholder for functions that correct
    ' the quads on separate regions that have been broken by 
    ' openings -
    '
    Public Overridable Shadows Function CheckAndGetDetQuadsOnRight(ByVal inDetQuad As sDetailTrapezoid, ByVal outDetQuad As sDetailTrapezoids) As Boolean

        Dim tAns As Boolean = False
        Dim j As Integer


        ' Only regions of the same strip on the next segment are examined, and only for top quads.
        For j = 1 To myDetRegions.Count
            If myDetRegions.Items(j).StripID = inDetQuad.StripID Then
                If myDetRegions.Items(j).SegmentID = inDetQuad.SegID + 1 Then
                    If inDetQuad.Location = SurfaceLocations.Top Then
                        Dim k As Integer, k1 As Integer
                        Dim tDetR As sDetailRegionSlab = myDetRegions(j)
                        Dim tBoundsT As New sBounds2D(0)
                        inDetQuad.Quad.UpdateBounds(tBoundsT)

                        k = tDetR.TopQuads.Count
                        For k1 = 1 To k
                            Dim tBoundsB As New sBounds2D(0)
                            inDetQuad.Quad.UpdateBounds(tBoundsB)
                        Next k1
                    End If
                End If
            End If
        Next j

        Return tAns
    End Function

    Public Overridable Shadows Function CheckAndGetDetQuadsOnLeft(ByVal inDetQuad As sDetailTrapezoid, ByVal outDetQuad As sDetailTrapezoids) As Boolean

    End Function

    ''' <summary>
    ''' Rebuilds the bar schedule. After InitializeRebarSchedule, every bar extent of every peak in
    ''' each region's top quads, then bottom quads, gets a bar mark with a count of 1. Then the
    ''' first extent of each waffle rib peak is marked with its BarsTotal. A failure on one extent
    ''' skips only that extent.
    ''' </summary>
    Private Function GenerateRebarSchedule() As FunctionResponse

        Dim tSize As Integer

        tSize = myDetRegions.Count
        InitializeRebarSchedule()

        Dim k1 As Integer
        Dim tDetReg As sDetailRegionSlab = Nothing

        Dim tCoSlab As cDetailedObject = Parent

        Dim i As Integer, j As Integer, k As Integer

        '------------------------------------------------------------------------------------------------

        ' Slab and Foundation Mat Rebars

        For k1 = 1 To tSize
            ' Regions are visited in order, top quads before bottom quads.
            tDetReg = myDetRegions.Item(k1)
            Dim tD1 As Integer = tDetReg.TopQuads.Count
            Dim tD2 As Integer

            For i = 1 To tD1

                Dim tSQd As sDetailTrapezoid = tDetReg.TopQuads.Item(i)
                tD2 = tSQd.AstProf.Peaks.Count

                For j = 1 To tD2

                    Dim tk1 As sSDAstPeak

                    tSQd = tDetReg.TopQuads.Item(i)
                    tk1 = tSQd.AstProf.Peaks.Item(j)

                    Dim tK3 As Integer = tk1.BarExts.Count
                    For k = 1 To tK3
                        Try
                            tSQd = tDetReg.TopQuads.Item(i)
                            tk1 = tSQd.AstProf.Peaks.Item(j)
                            ' The quad and peak are read again before each mark is assigned.
                            tk1.BarExts.Item(k).AssignBarMark(tCoSlab, 1)

                        Catch ex As Exception

                        End Try

                    Next k
                Next j
            Next i


            tD1 = tDetReg.BotQuads.Count
            For i = 1 To tD1
                Dim tSQd As sDetailTrapezoid = tDetReg.BotQuads.Item(i)
                tD2 = tSQd.AstProf.Peaks.Count
                For j = 1 To tD2
                    Dim tk1 As sSDAstPeak
                    tSQd = tDetReg.BotQuads.Item(i)
                    tk1 = tSQd.AstProf.Peaks.Item(j)
                    Dim tK2 As Integer = tk1.BarExts.Count
                    For k = 1 To tK2
                        Try
                            tSQd = tDetReg.BotQuads.Item(i)
                            tk1 = tSQd.AstProf.Peaks.Item(j)
                            tk1.BarExts.Item(k).AssignBarMark(tCoSlab, 1)

                        Catch ex As Exception

                        End Try

                    Next k
                Next j
            Next i
        Next

        '------------------------------------------------------------------------------------------------
        ' Do the waffle Slab Longitudinal Bars and Ribs
        Dim kl As Integer

        If mySDObj.Waffles.Count() > 0 Then
            kl = myDetWaffles.Count
            For k1 = 1 To kl

                Dim k2 As Integer = myDetWaffles.Items(k1).Ribs.Count
                For j = 1 To k2
                    Dim Rib As sDetailedRib
                    Rib = myDetWaffles.Items(k1).Ribs(j)

                    Dim tBarCount As Integer = Rib.BotAstProf.Peaks.Count
                    For i = 1 To tBarCount
                        Try
                            ' Rib peaks carry their bar count in the first extent's BarsTotal.
                            Dim tExt As sRebarExtentRib = myDetWaffles.Items(k1).Ribs.Items(j).BotAstProf.Peaks.Items(i).BarExts.Items(1)
                            myDetWaffles.Items(k1).Ribs.Items(j).BotAstProf.Peaks.Items(i).BarExts.Items(1).AssignBarMark(tCoSlab, tExt.BarsTotal)

                        Catch ex As Exception

                        End Try
                    Next i

                    Rib = myDetWaffles.Items(k1).Ribs(j)
                    tBarCount = Rib.TopAstProf.Peaks.Count

                    For i = 1 To tBarCount
                        Try
                            Dim tExt As sRebarExtentRib = myDetWaffles.Items(k1).Ribs.Items(j).TopAstProf.Peaks.Items(i).BarExts.Items(1)
                            myDetWaffles.Items(k1).Ribs.Items(j).TopAstProf.Peaks.Items(i).BarExts.Items(1).AssignBarMark(tCoSlab, tExt.BarsTotal)

                        Catch ex As Exception

                        End Try
                    Next i


                Next j


            Next k1
        End If

        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Development length in tension: the design code's basic length times its modifier, for
    ''' uncoated bars without epoxy.
    ''' </summary>
    Public Function ComputeDevLength(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double, ByVal inLoc As RebarLocations) As Double
        Dim tCoatingFld As RebarCoatingForLd = RebarCoatingForLd.None
        Dim tEpoxySealBars As Boolean = False
        Dim tLdb As Double = cApp.DesignCodeRC.DevelopmentLengthInTensionBasic(inDb, inCC)
        Dim tMod As Double = cApp.DesignCodeRC.DevLengthInTensionMidfier(inDb, inCov, inCC, inLoc, tCoatingFld, tEpoxySealBars)

        ' Basic length times the combined modifier.
        ComputeDevLength = tLdb * tMod

    End Function


    ''' <summary>
    ''' Minimum Ast as b·d / 200, which is 0.5%; b 12 and d 6 give 0.36.
    ''' </summary>
    Private Function MinAstAtSupport(ByVal inSuppLoc As AstPeakLocationTypes, ByVal inB As Double, ByVal inD As Double) As Double
        Return (inB * inD) / 200.0
    End Function

    ''' <summary>
    ''' Prepares interactive editing. It generates rebars if they are not yet generated, then builds
    ''' a plan with callouts and selectable region outlines into myEditingView. Every region's bar
    ''' extents are backed up in myBackUpExts so a cancel can restore them.
    ''' </summary>
    Public Overrides Function GenerateRebarPlanForEditing() As FunctionResponse

        cAppDet.CurrentDetObj.MemberType = MemberTypes.Slab

        mySDObj.ComputeBounds()

        Dim tbound3D As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim tviewLine As sLine3D
        Dim tviewDir As sPoint3D

        Dim tSx As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        Dim tSy As Double = tSx

        ' After loading from XML, IsRebarGenerated is False, so regions are regenerated here.
        If IsRebarGenerated = False Then GenerateRebars()

        Dim tView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Reinforcement Plan", MemberDetViewTypes.Plan, tSx, tSy, tbound3D, Me, tviewLine, tviewDir, "")

        GeneratePlanView(tView)
        AddRebarsToPlanView(tView, False, True, True)
        ' Region outlines are added as selectable areas named "DR" plus the index.
        Dim tView2D As sView2D = AddRebearRegionsToPlanView(tView)

        tView.AddToView2D(tView2D)
        tView.FinalizeView2D()

        myEditingView = New cGrView2D()
        ' The editing view is marked current, and its bounds become the projected bounds.
        myEditingView.IsCurrent = True
        myEditingView.View2D = tView.View2D

        myEditingView.View2D.AssignDrawPropertiesFromViewOpts()
        myEditingView.View2D.AssignTextPropertiesFromViewOpts()
        ProjectedBounds = myEditingView.View2D.Bounds

        Dim tDTC As Integer = myDetRegions.Count
        Dim tTopC As Integer
        Dim tBotC As Integer
        ' Backup slot k mirrors region k, with top quad peaks first, then bottom quad peaks.
        ReDim myBackUpExts(tDTC)
        For k As Integer = 1 To tDTC
            With myDetRegions(k)
                tTopC = .TopQuads.Count
                Dim tDT As sDetailTrapezoid
                Dim tPk As sSDAstPeak
                For m As Integer = 1 To tTopC
                    Dim k1 As Integer, k2 As Integer
                    With myDetRegions(k)

                        tDT = .TopQuads.Item(m)
                        k1 = tDT.AstProf.Peaks.Count
                        For k2 = 1 To k1
                            With myBackUpExts(k)
                                tDT = myDetRegions(k).TopQuads.Item(m)
                                tPk = tDT.AstProf.Peaks.Items(k2)
                                .Add(tPk.BarExts)
                            End With
                        Next
                    End With
                Next
                tBotC = .BotQuads.Count
                For m As Integer = 1 To tBotC
                    With myDetRegions(k)

                        tDT = .BotQuads.Item(m)
                        Dim k1 As Integer = tDT.AstProf.Peaks.Count
                        For k2 = 1 To k1
                            With myBackUpExts(k)
                                tDT = myDetRegions(k).BotQuads.Item(m)
                                tPk = tDT.AstProf.Peaks.Items(k2)
                                .Add(tPk.BarExts)
                            End With
                        Next
                    End With
                Next
            End With
        Next

        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Returns each region's outline as a selectable area: shrunk by 12, carried into plan, named
    ''' "DR" plus the zero-padded index ("DR007" for region 7) and styled by strip layer (A for
    ''' anything but B). SetDetRegion and SelectAtPoint parse these names back and accept only five
    ''' characters, so regions above 999 cannot be picked.
    ''' </summary>
    Private Function AddRebearRegionsToPlanView(ByVal inView As cDetBaseView) As sView2D

        Dim tView2D As New sView2D("Test")
        Dim i As Integer, k2 As Integer

        k2 = myDetRegions.Count

        For i = 1 To k2

            Dim tDetg As sDetailRegionSlab
            tDetg = myDetRegions(i)

            Dim tPgn As sPolygon2D = tDetg.OLine.Duplicate()
            Dim tRo As Double = tDetg.CLOrginal.AngleDeg()

            tPgn.XMLTag = "Polygon2D"
            tPgn.ClosePolygon()
            ' Shrinking by 12 keeps neighbouring outlines apart, so a click picks one region.
            tPgn.Expand(-12.0#)
            tPgn.Rotate(-tRo)

            ' The name carries the 1-based region index that selection uses to find the region.
            tPgn.IDName = "DR" & Format(i, "00#")
            tPgn.Move(tDetg.CLOrginal.Pt1.X, tDetg.CLOrginal.Pt1.Y)
            Dim tDispStr As String
            Select Case tDetg.LayerID
                Case RebarStripLayerTypes.StripA
                    tDispStr = RCDetViewItems.RebarStripsA.ToString
                Case RebarStripLayerTypes.StripB
                    tDispStr = RCDetViewItems.RebarStripsB.ToString
                Case Else
                    tDispStr = RCDetViewItems.RebarStripsA.ToString
            End Select
            tPgn.DispTag = tDispStr
            tView2D.Areas.Add(tPgn)

        Next

        Return tView2D
    End Function

    Public Overrides ReadOnly Property CurrentDetRegion() As cDetRegionSlab
        Get
            Return myCurrDetRegion
        End Get

    End Property
    ''' <summary>
    ''' Lists the regions of one layer, with the caption as value and the region index as tag.
    ''' Zero-based lists start at slot 0 and one-based lists at slot 1, and the list is trimmed to
    ''' the last slot used. Three matching regions fill slots 0 to 2 or 1 to 3.
    ''' </summary>
    Public Overrides Function GetDetRegionList(ByVal inZeroBased As Boolean, ByVal inLayer As RebarStripLayerTypes) As sSelectableList

        Dim tCount As Integer = myDetRegions.Count

        Dim tIJDX As Integer = -1

        Dim tSelectList As New sSelectableList(tCount)

        ' The counter starts one below the first slot, because it is incremented before each use.
        If inZeroBased = True Then
            tIJDX = -1
        Else
            tIJDX = 0
        End If

        For i As Integer = 1 To tCount
            If myDetRegions(i).LayerID = inLayer Then
                tIJDX += 1

                tSelectList.Items(tIJDX).Value = myDetRegions(i).Caption
                tSelectList.Items(tIJDX).Tag = CStr(i)

            End If
        Next i

        ' With no match in a zero-based list this trims to upper bound -1, an empty array.
        ReDim Preserve tSelectList.Items(tIJDX)

        Return tSelectList
    End Function

    ''' <summary>
    ''' Makes region inIndex current when its "DR" area in the editing view is visible. The
    ''' highlight is a blue dashed copy with a translucent fill, shrunk by a tenth of its smaller
    ''' side, which is 4 for a 100 by 40 outline.
    ''' </summary>
    Public Overrides Sub SetDetRegion(ByVal inIndex As Integer)
        myCurrDetRegion = Nothing
        myCurrDetRegOL.DispTag = ""

        Dim tDec As sView2D = myEditingView.View2D
        Dim tCount As Integer = tDec.Areas.Count

        For i As Integer = 1 To tCount

            Dim tIDName As String
            tIDName = tDec.Areas(i).IDName
            If tIDName <> "" Then
                If tIDName.Length = 5 Then
                    If tIDName.Substring(0, 2) = "DR" Then
                        ' Characters 2 to 4 of the name are the region index.
                        Dim m As Integer = CInt(tIDName.Substring(2, 3))
                        Dim tPgn As sPolygon2D = tDec.Areas(i)

                        ' Areas on hidden display layers cannot be selected.
                        If cApp.GetViewOptionVisible(tPgn.DispTag) = True Then
                            If m = inIndex Then
                                Dim tBounds As New sBounds2D(0)
                                myCurrDetRegOL = tPgn.Duplicate
                                myCurrDetRegOL.DispTag = "OK" 'DrawIt
                                myCurrDetRegOL.DrawProps = New sDrawProperties(System.Drawing.Color.Blue, 2.0)
                                myCurrDetRegOL.DrawProps.LineStyle = System.Drawing.Drawing2D.DashStyle.Dash
                                myCurrDetRegOL.DrawProps.FillColor1 = System.Drawing.Color.FromArgb(100, 200, 100, 100)
                                myCurrDetRegOL.DrawProps.Filled = True
                                myCurrDetRegOL.UpdateBounds(tBounds)
                                Dim tVal As Double = Math.Min(tBounds.Width(), tBounds.Height()) / 10.0
                                myCurrDetRegOL.Expand(-tVal)
                                Selected = True
                                ' The current region wraps the stored region together with this
                                ' object.
                                myCurrDetRegion = New cDetRegionSlab(myDetRegions.Item(m), Me)
                                myCurrDetRegion.Caption = myDetRegions.Item(m).Caption
                                Exit For
                            End If
                        End If

                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Needs myEditingView from GenerateRebarPlanForEditing. The highlight is drawn after the view
    ''' so it lies on top.
    ''' </summary>
    Public Overrides Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        myEditingView.AssignViewPropsFromViewOpts()
        myEditingView.Draw2D(inPaper, inViewer)

        If myCurrDetRegOL.DispTag = "OK" Then
            myCurrDetRegOL.Draw2D(inPaper, inViewer)
        End If


    End Function

    ''' <summary>
    ''' Picks the first visible "DR" area under the point and makes its region current, with the
    ''' same highlight as SetDetRegion. Returns True when an area was found.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        myCurrDetRegion = Nothing
        myCurrDetRegOL.DispTag = ""

        ' Check the Lines  and mark the one you get the
        Dim tFound As Boolean
        Dim tDec As sView2D = myEditingView.View2D
        Dim tCount As Integer = tDec.Areas.Count

        For i As Integer = 1 To tCount
            Dim tIDName As String
            tIDName = tDec.Areas(i).IDName
            If tIDName <> "" Then
                If tIDName.Length = 5 Then
                    If tIDName.Substring(0, 2) = "DR" Then
                        Dim m As Integer
                        m = CInt(tIDName.Substring(2, 3))
                        Dim tPgn As sPolygon2D = tDec.Areas(i)


                        If cApp.GetViewOptionVisible(tPgn.DispTag) = True Then

                            ' The hit test uses the shrunk outline, so points in the gap between
                            ' regions select nothing.
                            If tPgn.SelectAtPoint(inX, inY) Then

                                Dim tBounds As New sBounds2D(0)
                                myCurrDetRegOL = tPgn.Duplicate
                                myCurrDetRegOL.DispTag = "OK" 'DrawIt
                                myCurrDetRegOL.DrawProps = New sDrawProperties(System.Drawing.Color.Blue, 2.0)
                                myCurrDetRegOL.DrawProps.LineStyle = System.Drawing.Drawing2D.DashStyle.Dash
                                myCurrDetRegOL.DrawProps.FillColor1 = System.Drawing.Color.FromArgb(100, 200, 100, 100)
                                myCurrDetRegOL.DrawProps.Filled = True


                                myCurrDetRegOL.UpdateBounds(tBounds)

                                Dim tVal As Double = Math.Min(tBounds.Width(), tBounds.Height()) / 10.0
                                myCurrDetRegOL.Expand(-tVal)

                                Selected = True
                                myCurrDetRegion = New cDetRegionSlab(myDetRegions.Item(m), Me)
                                myCurrDetRegion.Caption = myDetRegions.Item(m).Caption
                                tFound = True
                                Exit For

                            End If

                        End If

                    End If
                End If
            End If
        Next
        Return tFound
    End Function

    ''' <summary>
    ''' The setter forwards to the current region. When none is current, the access throws, the
    ''' error is swallowed, and only the base flag changes.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Selected = MyBase.Selected
        End Get
        Set(ByVal Value As Boolean)
            Try
                myCurrDetRegion.Selected = Value
                If Value = False Then
                    myCurrDetRegOL.DispTag = ""
                End If
            Catch ex As Exception

            End Try

            MyBase.Selected = Value
        End Set
    End Property

    ''' <summary>
    ''' Beam design points are cleared in the model before writing, so they are not saved. Regions
    ''' are written under the DetailRegionsSlab tag.
    ''' </summary>
    Protected Overrides Sub WriteLocalObjectsToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

        ' Save to XML file

        For i As Integer = 1 To mySDObj.ContBeams.Count
            ' Clears design points both on each continuous beam and on each of its beams.
            mySDObj.ContBeams.Items(i).DesignPts.Clear()
            For j As Integer = 1 To mySDObj.ContBeams.Items(i).Beams.Count
                mySDObj.ContBeams.Items(i).Beams.Items(j).DesignPts.Clear()
            Next
        Next i
        mySDObj.WriteToXML(inFile, inTabs, "SDSlabObject")

        myDetRegions.XMLTag = "DetailRegionsSlab"
        myDetRegions.WriteToXML(inFile, inTabs)

    End Sub

    ''' <summary>
    ''' Reads until the closing tag. Both region tags are accepted, and a copy of the loaded regions
    ''' is kept in myOldDetRegions for ApplyEditedRebarsToCurrent. At the end IsRebarGenerated is
    ''' reset, so editing regenerates the rebars before use.
    ''' </summary>
    Protected Overrides Sub ReadLocalObjectsFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)

        Dim tTag As String
        ' Read from XML file
        Do Until inFile.EOF
            inFile.ReadNextLine()
            tTag = inFile.TagText
            Select Case tTag
                Case "SDSlabObject"
                    mySDObj.ReadFromXML(inFile, inFile.TagTextEnd)

                Case "DetailRegions", "DetailRegionsSlab"
                    myDetRegions.ReadFromXML(inFile, inFile.TagTextEnd, "DetailRegionSlab")
                    Dim tCount1 As Integer = myDetRegions.Count
                    ' The copy is sized to the loaded count and filled item by item.
                    myOldDetRegions = New sDetailRegions(tCount1)

                    For j As Integer = 1 To tCount1
                        myOldDetRegions.Items(j) = myDetRegions.Items(j)
                    Next j


                ' Either the caller's end tag or this object's own closing tag ends the read.
                Case inEndTag, "/" & XMLTag
                    MemberType = MemberTypes.Slab
                    myDetPref = cAppDet.PrefMain.Memb.Slab
                    IsRebarGenerated = False

                    Exit Do
            End Select

        Loop

    End Sub

    '----------------------------------------------------------------------------------------------
    '  2012.11 Generate RebarCage Actual and Simplified - 3D View
    Public Overrides Function GenerateRebarCage() As FunctionResponse
        ' The 3D cage is rebuilt only after GenerateRebars or an edit has marked it stale.
        If myHas3DView = False Then
            Generate3DView()
        End If
    End Function

    Public Overrides Function GetRebarCage() As sRebarPlines3D
        Return myMeshGlobal.Rebars
    End Function

    Public Overrides Function GetConcreteSurfaces() As sGMAreas
        Return myMeshGlobal.Quads
    End Function
    ''' <summary>
    ''' Gathers all bars as 3D polylines, loads them into the local mesh, calls Transform, and marks
    ''' the 3D view as current.
    ''' </summary>
    Private Function Generate3DView() As FunctionResponse

        '-----------------------------------------------------------------------------------------
        ' Generate the Actual Rebar View

        ' Create the Rebar Cage output

        Dim tPlineDTA As sRebarPlines3D = GetPlinesFromAllRebars()
        ' The local mesh is reinitialised, so earlier bars do not remain.
        myMeshLocal.Initialize()
        myMeshLocal.AddRebars(tPlineDTA.Items)

        Transform()

        myHas3DView = True

    End Function

    ''' <summary>
    ''' Converts all quad bar lines into plan and then into GM lines scaled by my3DModelScale.
    ''' </summary>
    Private Function GetLinesFromAllRebars() As sGMLines

        '-------------------------------
        ' Rebar Layer to be added to the Cage
        Dim Toprebar As Boolean = True
        Dim Botrebar As Boolean = True


        Dim k1 As Integer

        Dim tDetR As sDetailRegionSlab
        Dim tGMlns As sLines2D
        Dim i As Integer, j As Integer, k As Integer

        k1 = myDetRegions.Count
        For k = 1 To k1

            tDetR = myDetRegions(k)

            Dim tx As Double = tDetR.CLOrginal.Pt1.X
            Dim ty As Double = tDetR.CLOrginal.Pt1.Y
            Dim ta As Double = -tDetR.CLOrginal.AngleDeg()

            If Toprebar Then
                i = tDetR.TopQuads.Count
                For j = 1 To i
                    Dim tQd As sDetailTrapezoid
                    tQd = tDetR.TopQuads.Item(j)

                    Dim tRebarShapeCLns As sRebarShapeClines
                    tRebarShapeCLns = tQd.BarLines.Duplicate
                    tRebarShapeCLns.Rotate(ta)
                    tRebarShapeCLns.Move(tx, ty)
                    tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                    tGMlns.Add(tRebarShapeCLns.GetLines)
                Next
            End If
            If Botrebar Then

                i = tDetR.BotQuads.Count
                For j = 1 To i
                    Dim tQd As sDetailTrapezoid
                    tQd = tDetR.BotQuads.Item(j)
                    Dim tRebarShapeCLns As sRebarShapeClines
                    tRebarShapeCLns = tQd.BarLines.Duplicate
                    tRebarShapeCLns.Rotate(ta)
                    tRebarShapeCLns.Move(tx, ty)
                    tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    tGMlns.Add(tRebarShapeCLns.GetLines)
                Next
            End If
        Next

        Dim tCounts As Integer = tGMlns.Count
        Dim tGMLines3D As New sGMLines(tCounts)

        For j = 1 To tCounts
            tGMLines3D.Lines(j) = New sGMLine(tGMlns(j))
        Next
        ' One scale factor applies to all three axes.
        Dim tSc As Double = my3DModelScale
        tGMLines3D.Scale(tSc, tSc, tSc)

        Return tGMLines3D

    End Function

    ''' <summary>
    ''' Collects every bar as a 3D polyline, tagged top or bottom and by member type and strip. Quad
    ''' bars are carried from the region frame to plan first, then the top and bottom bars of every
    ''' waffle rib are added. Scaling applies only when the model scale differs from 1.
    ''' </summary>
    Private Function GetPlinesFromAllRebars() As sRebarPlines3D

        ' This function will collect Plines from Rebar , Quads and Waffle Ribrs
        ' All Plines are processed the same way and as they are rebars this simplifies the Process
        ' of generating rebar lndrawings as well as rebar shape Schedules


        '-------------------------------
        ' Rebar Layer to be added to the Cage
        Dim bTopRebar As Boolean = True
        Dim bBotRebar As Boolean = True
        Dim k1 As Integer
        Dim tDetR As sDetailRegionSlab

        Dim i As Integer, j As Integer, k As Integer
        k1 = myDetRegions.Count
        ' Capacity is 200 bars per region. AddToRebar3DPlines advances tBarCounter, and the array
        ' is trimmed to it at the end.
        Dim tBarCount As Integer = ((k1 * 200))
        Dim tBarCounter As Integer = 0
        Dim tPline3DA As New sRebarPlines3D(tBarCount)

        Dim x As Double
        Dim y As Double
        Dim r As Double

        For k = 1 To k1
            tDetR = myDetRegions(k)
            Dim tDetS As sDetailTrapezoid

            x = tDetR.CLOrginal.Pt1.X
            y = tDetR.CLOrginal.Pt1.Y
            r = -tDetR.CLOrginal.AngleDeg()

            If bTopRebar Then
                i = tDetR.TopQuads.Count
                For j = 1 To i
                    tDetS = tDetR.TopQuads.Item(j)
                    Dim tShape As sRebarShapeClines = tDetS.BarLines.Duplicate
                    tShape.Rotate(r)
                    tShape.Move(x, y)
                    tShape.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                    ' Top quad bars are tagged as slab strip bars with the region's strip index
                    ' and model ID.
                    tShape.AddToRebar3DPlines(tPline3DA, tBarCounter, Rebar3DLocation.TopBar, _
                                              Rebar3DMemberType.SlabStrip, tDetR.StripID, tDetR.StripModelID)
                Next
            End If
            If bBotRebar Then

                i = tDetR.BotQuads.Count
                For j = 1 To i
                    tDetS = tDetR.BotQuads.Item(j)
                    Dim tRebarShapeCLns As sRebarShapeClines = tDetS.BarLines.Duplicate

                    tRebarShapeCLns.Rotate(r)
                    tRebarShapeCLns.Move(x, y)
                    tRebarShapeCLns.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)

                    tRebarShapeCLns.AddToRebar3DPlines(tPline3DA, tBarCounter, Rebar3DLocation.BotBar, _
                                          Rebar3DMemberType.SlabStrip, tDetR.StripID, tDetR.StripModelID)
                Next
            End If
        Next

        Dim tDetW As sDetailRegionWaffle


        k1 = myDetWaffles.Count
        For j = 1 To k1
            tDetW = myDetWaffles.Item(j)
            Dim tRibsCount As Integer = tDetW.Ribs.Count
            For k = 1 To tRibsCount
                If bTopRebar Then
                    tDetW = myDetWaffles.Item(j)
                    Dim tRib As sDetailedRib = tDetW.Ribs.Item(k)
                    Dim tTopBars As sRebarShapeClines
                    tTopBars = tRib.GetAllTopBars

                    tTopBars.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    tTopBars.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)

                    tTopBars.AddToRebar3DPlines(tPline3DA, tBarCounter, Rebar3DLocation.TopBar, _
                                          Rebar3DMemberType.WaffleRib, j, tDetR.StripModelID)

                End If
                If bBotRebar Then
                    tDetW = myDetWaffles.Item(j)
                    Dim tRib As sDetailedRib = tDetW.Ribs.Item(k)
                    Dim tBotBars As sRebarShapeClines
                    tBotBars = tRib.GetAllBotBars

                    tBotBars.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    tBotBars.AddToRebar3DPlines(tPline3DA, tBarCounter, Rebar3DLocation.BotBar, _
                                          Rebar3DMemberType.WaffleRib, j, tDetR.StripModelID)

                End If
            Next k
        Next j

        ReDim Preserve tPline3DA.Items(tBarCounter)

        Dim tScal As Double = my3DModelScale
        If tScal <> 1.0 Then tPline3DA.Scale(tScal, tScal, tScal)
        Return tPline3DA
    End Function

    ''' <summary>
    ''' Builds concrete faces for 3D. Each level's net strip mesh is lifted to its Z. Each perimeter
    ''' line of a level becomes a vertical face from its own level to the nearest other level
    ''' containing it, or to 0. With walls and columns below, their outlines become faces from -144
    ''' to the nearest level.
    ''' </summary>
    Private Function GenerateConcsurfacesIn3D(ByVal inAddSlabs As Boolean, ByVal inAddBeams As Boolean, ByVal inAddWallColBelow As Boolean, ByVal inAddWallColAbove As Boolean) As sGMAreas
        Dim i As Integer
        Dim tPlanes() As sObjectsAtZPlane
        Dim tCount As Integer

        tPlanes = GenerateZPlanesFor3DView(inAddSlabs, inAddBeams)

        tCount = tPlanes.GetUpperBound(0)

        Dim tGAs As New sGMAreas(0)
        Dim j As Integer
        Dim rZ As Double
        Dim rZRef As Double

        If inAddSlabs Then
            For i = 1 To tCount
                Dim tPgs As sPolygons2D = tPlanes(i).Pgs
                Dim tPg As sPolygon2D
                ' The net strip mesh is formed from the level's polygons, with holes taken out.
                tPgs = tPgs.GetNetStripMesh()
                Dim tCounts As Integer = tPgs.Count
                Dim tgA(tCounts) As sGMArea
                For j = 1 To tCounts
                    tPg = tPgs.Polygons(j)
                    tgA(j) = tPg.ToGMArea
                    tgA(j).Move(0, 0, tPlanes(i).ZLevel)
                Next
                tGAs.AddAreas(tgA)
            Next

            Dim tLns As sLines2D
            Dim tCount2 As Integer
            Dim tPlgs As sPolygons2D

            For i = 1 To tCount
                tPlgs = tPlanes(i).Pgs
                For j = 1 To tPlgs.Count
                    tPlgs.Polygons(j).ClosePolygon()
                    tPlgs.Polygons(j).RemoveIntermediatePoints()
                    tPlgs.Polygons(j).LevelZ = tPlanes(i).ZLevel
                    tPlgs.Polygons(j).Alive = True
                Next
                tLns = tPlgs.GetLines()
                tCount2 = tLns.Count
                For j = 1 To tCount2
                    tLns.Lines(j).Alive = True
                Next
                ' A line is interior when its midpoint lies inside some polygon shrunk by 2.
                ' Interior lines are dropped, so only perimeters get faces.
                For j = 1 To tPlanes(i).Pgs.Count
                    Dim tPg As sPolygon2D = tPlanes(i).Pgs.Item(j).Duplicate()
                    Dim tVal As Double = -2.0
                    tPg.Expand(tVal)
                    For k As Integer = 1 To tCount2
                        If tPg.CheckPointInside(tLns.Lines(k).GetMidPoint()) = True Then
                            tLns.Lines(k).Alive = False
                        End If
                    Next k
                Next j
                tLns.Purge()

                Dim tCount3 As Integer = tLns.Count
                Dim tGAs2(tCount3) As sGMArea
                For j = 1 To tCount3
                    Dim tPt As sPoint2D = tLns(j).GetMidPoint
                    tPt.W = tLns(j).LevelZ
                    rZ = tPt.W
                    rZRef = 0

                    ' The face runs from the line's level to the nearest other plane under its
                    ' midpoint, or to 0 when there is none.
                    Dim k As Integer = GetNearestPlaneIDForPoint(tPlanes, tPt)
                    If k > 0 Then
                        rZRef = tPlanes(k).ZLevel
                    End If
                    tGAs2(j) = New sGMArea(tLns.Item(j), rZ, rZRef, "", True)
                Next

                tGAs.AddAreas(tGAs2)
            Next i


        End If

        If inAddWallColBelow Then
            Dim tLns As sLines2D = GenerateWallColumnLinesBelowPlan()

            ' Faces below start at -144, and the reference level is replaced by the nearest plane
            ' level or 0.
            rZ = -12.0 * 12.0
            rZRef = -8.0
            Dim tCount4 As Integer = tLns.Count
            Dim tGAs3(tCount4) As sGMArea
            For j = 1 To tCount4

                Dim tPt As sPoint2D = tLns.Item(j).GetMidPoint
                tPt.W = rZ
                Dim k As Integer = GetNearestPlaneIDForPoint(tPlanes, tPt)
                If k > 0 Then
                    rZRef = tPlanes(k).ZLevel
                Else
                    rZRef = 0.0
                End If

                tGAs3(j) = New sGMArea(tLns.Item(j), rZ, rZRef, "", True)

            Next

            tGAs.AddAreas(tGAs3)

        End If

        Return tGAs
    End Function

    ''' <summary>
    ''' Groups plan polygons for 3D by level, highest first, as SeperatePolygonsByZOffset does, but
    ''' into a returned array. Openings are added as holes to every level and, when asked, beam web
    ''' polygons as holes to the level nearest each web's centroid.
    ''' </summary>
    Private Function GenerateZPlanesFor3DView(ByVal inAddSlabs As Boolean, ByVal inAddBeams As Boolean) As sObjectsAtZPlane()
        '----------------------------------------------------------------------
        ' Generate Planes
        Dim tPgsT As sPolygons2D = GetPlanPolygonsFor3D(inAddSlabs, False, inAddBeams)
        Dim k1 As Integer = tPgsT.Count
        Dim k2 As Integer = 0
        Dim i As Integer
        Dim j As Integer

        Dim tZlevels() As Double
        Dim tPlanes() As sObjectsAtZPlane
        ReDim tPlanes(k2)
        ReDim tZlevels(k2)
        If k1 > 0 Then
            Dim k As Integer
            Dim tFound As Boolean
            Dim tZ As Double
            For j = 1 To k1
                tFound = False
                tZ = tPgsT(j).LevelZ
                For k = 1 To k2
                    If cApp.IsEqual(tZ, tZlevels(k)) Then
                        tFound = True
                        Exit For
                    End If
                Next k
                If tFound = False Then
                    k2 += 1
                    ReDim Preserve tZlevels(k2)
                    tZlevels(k2) = tZ
                End If
            Next j
            ' Sorting then reversing over indices 1..n puts the highest level first and leaves
            ' slot 0 unused.
            Array.Sort(tZlevels, 1, k2)
            Array.Reverse(tZlevels, 1, k2)
            Dim tPgs() As sPolygons2D
            ReDim tPgs(k2)
            ReDim tPlanes(k2)
            For i = 1 To k2
                tPlanes(i).ZLevel = tZlevels(i)
                For j = 1 To k1
                    If cApp.IsEqual(tZlevels(i), tPgsT(j).LevelZ) Then
                        tPgs(i).Add(tPgsT(j).Duplicate())
                        tPlanes(i).Pgs.Add(tPgsT(j).Duplicate())
                    End If
                Next
            Next
        End If
        '--------------------------------------------------------------------------
        ' Then Add openings as voids
        k1 = mySDObj.Openings.Count
        k2 = tPlanes.GetUpperBound(0)
        For i = 1 To k1
            Dim tOpeningsO As sSDOpeningOutline
            Dim tOpeningsP As sPolygon2D

            tOpeningsO = mySDObj.Openings(i)
            tOpeningsP = tOpeningsO.MidPlane.Duplicate
            tOpeningsP.CheckAndFix()
            tOpeningsP.IsHole = True

            For j = 1 To k2
                Dim n5 As Integer = tPlanes(j).Pgs.Count + 1
                ReDim Preserve tPlanes(j).Pgs.Polygons(n5)
                tPlanes(j).Pgs.Polygons(n5) = tOpeningsP
            Next
        Next

        ' 2016.09.30 Add Slab Beams to Voids
        If inAddBeams Then
            k1 = mySDObj.ContBeams.Count
            For i = 1 To k1
                Dim tbmO As sSDRCContBeam = mySDObj.ContBeams(i)
                Dim tBMPg As sPolygons2D = tbmO.GetWebPolygonsInPlan
                Dim k3 As Integer = tBMPg.Count
                For j = 1 To k3
                    ' get the nearest plane to center of this polygon
                    Dim tPt As sPoint2D = tBMPg(j).Centroid()
                    tPt.W = tBMPg(j).LevelZ
                    ' The web's own level, stored in W, decides which plane it is cut from.
                    Dim k As Integer = GetNearestPlaneIDForPoint(tPlanes, tPt)
                    If k > 0 Then
                        Dim tPgo As sPolygon2D = tBMPg(j).Duplicate()
                        tPgo.CheckAndFix()
                        tPgo.IsHole = True
                        Dim n5 As Integer = tPlanes(k).Pgs.Count + 1
                        ReDim Preserve tPlanes(k).Pgs.Polygons(n5)
                        tPlanes(k).Pgs.Polygons(n5) = tPgo
                    End If
                Next
            Next
        End If
        Return tPlanes

    End Function

    ''' <summary>
    ''' Among the planes with a polygon, grown by 2, that contains the point, finds the one nearest
    ''' in level to inPt.W. Distances of 0 are skipped, so a point exactly on a plane's level never
    ''' picks that plane. W -8 inside planes at 0 and -8 gives distances 8 and 0 and returns the
    ''' level-0 plane. Returns 0 when no plane qualifies.
    ''' </summary>
    Private Function GetNearestPlaneIDForPoint(ByVal inPlanes() As sObjectsAtZPlane, ByVal inPt As sPoint2D) As Integer
        Dim k3 As Integer = 0
        Dim tDistA As Double() = New Double(k3) {}
        Dim tIDA As Integer() = New Integer(k3) {}

        For i As Integer = 1 To inPlanes.GetUpperBound(0)
            For j As Integer = 1 To inPlanes(i).Pgs.Count
                Dim tPg As sPolygon2D = inPlanes(i).Pgs(j).Duplicate()
                tPg.Expand(2.0)
                If tPg.CheckPointInside(inPt) Then
                    k3 += 1
                    ReDim Preserve tDistA(k3)
                    ReDim Preserve tIDA(k3)
                    tDistA(k3) = Math.Abs(inPt.W - inPlanes(i).ZLevel)
                    tIDA(k3) = i
                    Exit For
                End If
            Next
        Next
        If k3 > 0 Then
            Dim kMin As Integer = 0
            Dim dMin As Double = 100000000.0
            For l As Integer = 1 To k3
                ' Only positive distances are candidates.
                If tDistA(l) > 0.0 And tDistA(l) < dMin Then
                    dMin = tDistA(l)
                    kMin = tIDA(l)
                End If
            Next
            Return kMin
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Plan polygons for 3D: slabs with offset outlines, waffles as two faces at OffsetZ and
    ''' OffsetZ - Depth, and beams. The array is trimmed to the number added.
    ''' </summary>
    Private Function GetPlanPolygonsFor3D(ByVal inAddSlabs As Boolean, ByVal inAddWaffles As Boolean, ByVal inAddBeams As Boolean) As sPolygons2D
        Dim i As Integer, j As Integer
        Dim k1 As Integer
        Dim tPgs As New sPolygons2D(100)
        Dim k As Integer = 0
        Dim tSlbOL As sSDSlabOutline
        Dim tSlbPgs As sPolygons2D

        If inAddSlabs Then
            k1 = mySDObj.Slabs.Count
            For i = 1 To k1
                tSlbOL = mySDObj.Slabs.Item(i)
                tSlbPgs = tSlbOL.GetPolygonsInPlan(True)
                Dim tPgCount As Integer = tSlbPgs.Count
                For j = 1 To tPgCount
                    AddPolygonFace(tPgs, k, tSlbPgs.Item(j), tSlbPgs.Item(j).LevelZ, tSlbOL.SectionType.ToString)
                Next
            Next i
        End If

        If inAddWaffles Then
            k1 = mySDObj.Waffles.Count
            For i = 1 To k1
                Dim mWaffleOL As sSDWaffleOutline = mySDObj.Waffles.Item(i)
                ' A waffle gives a top face at OffsetZ and a bottom face one Depth lower.
                AddPolygonFace(tPgs, k, mWaffleOL.MidPlane, mWaffleOL.OffsetZ, mWaffleOL.SectionType.ToString)
                AddPolygonFace(tPgs, k, mWaffleOL.MidPlane, mWaffleOL.OffsetZ - mWaffleOL.Depth, mWaffleOL.SectionType.ToString)
            Next i
        End If

        If inAddBeams Then
            k1 = mySDObj.ContBeams.Count
            For i = 1 To k1
                Dim tBOutLn As sSDRCContBeam = mySDObj.ContBeams.Item(i)
                Dim tBPgs As sPolygons2D = tBOutLn.GetPolygonsInPlan(mySDObj.Slabs)
                Dim tBPgsCount As Integer = tBPgs.Count
                For j = 1 To tBPgsCount
                    AddPolygonFace(tPgs, k, tBPgs.Item(j), tBPgs.Item(j).LevelZ, "Beams")
                Next
            Next i
        End If

        ReDim Preserve tPgs.Polygons(k)

        Return tPgs

    End Function

    ''' <summary>
    ''' Reports top and bottom required and provided Ast at the given distances for the first region
    ''' whose StripModelID matches; that region's provided profile is refreshed first. Results fill
    ''' slots 1 to the upper bound of inDist. With no match the default structure is returned, and
    ''' with no distances an empty set.
    ''' </summary>
    Public Overrides Function GetRebarStripAstPoints(ByVal inStripID As Integer, ByVal inDist() As Double) As sSDAstPointsTB
        Dim tResult As sSDAstPointsTB
        If Not inDist Is Nothing Then
            Dim i As Integer, j As Integer


            Dim tSize As Integer = myDetRegions.Count
            Dim k1 As Integer
            k1 = inDist.GetUpperBound(0)

            Dim tSDpts As New sSDAstPointsTB(k1)

            For i = 1 To tSize
                ' Matching is by the strip's model ID, not its index in the strip list.
                If inStripID = myDetRegions(i).StripModelID Then
                    Dim tDetSOM As sDetailRegionSlab = myDetRegions(i)
                    Dim tTPt As sSDAstPoint
                    Dim tBPt As sSDAstPoint

                    ' Provided values come from the profile refreshed from the current bars.
                    tDetSOM.UpdateProvidedProfile()
                    For j = 1 To k1
                        tDetSOM = myDetRegions(i)
                        tTPt = tDetSOM.TopProf.GetAstPointForDist(inDist(j))
                        tDetSOM = myDetRegions(i)
                        tBPt = tDetSOM.BotProf.GetAstPointForDist(inDist(j))
                        tSDpts.Items(j).Dist = inDist(j)
                        tSDpts.Items(j).TopProv = tTPt.Prov
                        tSDpts.Items(j).TopReq = tTPt.Req
                        tSDpts.Items(j).BotProv = tBPt.Prov
                        tSDpts.Items(j).BotReq = tBPt.Req
                    Next
                    tResult = tSDpts
                    Exit For
                End If
            Next

        Else
            tResult = New sSDAstPointsTB(0)
        End If

        Return tResult


    End Function

    ''' <summary>
    ''' Same report, but positions are plan points, converted to distances along the strip's
    ''' centreline polyline. The region is used only when the first point's distance exceeds
    ''' Single.MinValue. Mismatched X and Y lengths, or no match, return an empty set.
    ''' </summary>
    Public Overrides Function GetRebarStripAstPoints(ByVal inStripID As Integer, ByVal inX() As Double, ByVal inY() As Double) As sSDAstPointsTB
        If (Not inX Is Nothing) And (Not inY Is Nothing) Then
            Dim k1 As Integer = myDetRegions.Count
            Dim k2 As Integer = inX.GetUpperBound(0)
            Dim k3 As Integer = inY.GetUpperBound(0)
            If k2 = k3 Then
                Dim tSDpts As New sSDAstPointsTB(k2)

                For i = 1 To k1
                    If inStripID = myDetRegions.Item(i).StripModelID Then
                        Dim tSDRS As sSDRebarStrip = mySDObj.RebarStrips(myDetRegions.Item(i).StripID)

                        Dim tPltn As sPolyLine2D = tSDRS.GetCLPline

                        ' Min(1, k2) picks index 1, or index 0 for a one-element array.
                        Dim tDist As Double = tPltn.GetDistAtPoint(New sPoint2D(inX(Math.Min(1, k2)), inY(Math.Min(1, k2))))

                        ' A first-point distance of Single.MinValue or less moves on to the next
                        ' matching region.
                        If tDist > System.Single.MinValue Then

                            Dim tDetReg As sDetailRegionSlab = myDetRegions(i)
                            Dim tTPt As sSDAstPoint
                            Dim tBPt As sSDAstPoint

                            tDetReg.UpdateProvidedProfile()

                            For j = 1 To k2
                                tDist = tPltn.GetDistAtPoint(New sPoint2D(inX(j), inY(j)))
                                tDetReg = myDetRegions(i)
                                tTPt = tDetReg.TopProf.GetAstPointForDist(tDist)
                                tDetReg = myDetRegions(i)
                                tBPt = tDetReg.BotProf.GetAstPointForDist(tDist)
                                tSDpts.Items(j).Dist = tDist
                                tSDpts.Items(j).TopProv = tTPt.Prov
                                tSDpts.Items(j).TopReq = tTPt.Req
                                tSDpts.Items(j).BotProv = tBPt.Prov
                                tSDpts.Items(j).BotReq = tBPt.Req
                            Next

                            Return tSDpts
                        End If
                    End If
                Next

            End If
        End If

        Return New sSDAstPointsTB(0)

    End Function

    Public Overrides Function GetDetRegions() As sDetailRegions
        Return myDetRegions
    End Function
    ''' <summary>
    ''' Copies edits from a previous object's regions onto regions whose CLOrginal matches, then
    ''' rebuilds their bar lines. Every matching pair is applied, in order.
    ''' </summary>
    Public Overrides Function SynchronizeWithPrevious(ByVal inObj As cDetObjectSlab) As FunctionResponse

        Dim tDRegPrev As sDetailRegions = inObj.GetDetRegions
        Dim j1 As Integer = myDetRegions.Count
        Dim j2 As Integer = tDRegPrev.Count
        For j As Integer = 1 To j1
            For i As Integer = 1 To j2
                ' Regions are matched only by their original centreline.
                If cApp.CompareObjectsMatch(myDetRegions.Items(j).CLOrginal, tDRegPrev.Items(i).CLOrginal, False) Then
                    myDetRegions.Items(j).SynchoriseWithPrevious(tDRegPrev.Items(i))

                    For k As Integer = 1 To myDetRegions.Items(j).TopQuads.Count
                        myDetRegions.Items(j).TopQuads.Items(k).GenerateAllBarsAsLines()
                    Next
                    For k As Integer = 1 To myDetRegions.Items(j).BotQuads.Count
                        myDetRegions.Items(j).BotQuads.Items(k).GenerateAllBarsAsLines()
                    Next

                End If
            Next i
        Next j

        Return FunctionResponse.OK

    End Function

    ''' <summary>
    ''' Same matching and rebuilding as SynchronizeWithPrevious, against a given set of regions.
    ''' </summary>
    Public Function SynchoriseRebarRegions(ByVal inPrevRegs As sDetailRegions) As FunctionResponse
        Dim j1 As Integer = myDetRegions.Count
        Dim j2 As Integer = inPrevRegs.Count
        For j As Integer = 1 To j1
            For i As Integer = 1 To j2
                If cApp.CompareObjectsMatch(myDetRegions.Items(j).CLOrginal, inPrevRegs.Items(i).CLOrginal, False) Then
                    myDetRegions.Items(j).SynchoriseWithPrevious(inPrevRegs.Items(i))

                    For k As Integer = 1 To myDetRegions.Items(j).TopQuads.Count
                        myDetRegions.Items(j).TopQuads.Items(k).GenerateAllBarsAsLines()
                    Next
                    For k As Integer = 1 To myDetRegions.Items(j).BotQuads.Count
                        myDetRegions.Items(j).BotQuads.Items(k).GenerateAllBarsAsLines()
                    Next

                End If
            Next i
        Next j
    End Function

    ''' <summary>
    ''' Re-applies the regions loaded from file onto the current ones, then rebuilds the schedule
    ''' and marks the 3D view stale.
    ''' </summary>
    Public Overrides Function ApplyEditedRebarsToCurrent() As FunctionResponse

        SynchoriseRebarRegions(myOldDetRegions)
        GenerateRebarSchedule()
        myHas3DView = False

        Return FunctionResponse.OK
    End Function


    Public Overrides Sub UpdatedComputedAstProfile()
        Dim k As Integer
        For k = 1 To myDetRegions.Count
            myDetRegions(k).UpdateProvidedProfile()
        Next
    End Sub

    ''' <summary>
    ''' Finds the provided reinforcement at a plan point. The point is moved and turned into each
    ''' region's frame, and the first top quad and first bottom quad containing it give the provided
    ''' Ast at its distance along the line. Top values are divided by the quad's bounding height
    ''' (3.6 over 60 gives 0.06); bottom values are stored as they are. Strip layer A fills the
    ''' first slots and layer B the second. The first region with a hit is returned; otherwise the
    ''' default structure.
    ''' </summary>
    Public Overrides Function GetProvidedReinforcement(ByVal inX As Double, ByVal inY As Double) As sSlabProvidedReinf

        Dim tResult As sSlabProvidedReinf
        Dim tReinf As sSlabProvidedReinf

        For i As Integer = 1 To myDetRegions.Count

            ' Move the Points into CLOrginal Coordinates
            Dim tCheckPt As New sPoint2D(inX, inY)
            Dim tCLine As sLine2D
            Dim tAngle As Double

            tCLine = myDetRegions(i).CLOrginal
            tAngle = tCLine.AngleDeg()

            ' Moving by -Pt1 and rotating by the line angle puts the point in the same frame as
            ' the quads.
            tCheckPt.Move(-tCLine.Pt1.X, -tCLine.Pt1.Y)
            tCheckPt.Rotate(tAngle)

            Dim tFound As Boolean = False
            For j As Integer = 1 To myDetRegions(i).TopQuads.Count

                ' Check the Top First Layer
                If myDetRegions(i).TopQuads(j).Quad.CheckPointInside(tCheckPt) Then

                    Dim tValues As sSDAstPoint = myDetRegions(i).TopQuads(j).AstProf.GetAstPointForDist(tCheckPt.X)

                    Dim tBounds As New sBounds2D(0)
                    myDetRegions(i).TopQuads(j).Quad.UpdateBounds(tBounds)

                    ' Quads with zero height give no values but still count as found.
                    If tBounds.Height > 0 Then
                        Select Case myDetRegions(i).LayerID
                            Case RebarStripLayerTypes.StripA
                                tReinf.T1 = tValues.Prov / tBounds.Height
                                tReinf.T1ang = tAngle
                                tReinf.T1Cover = myDetRegions(i).TopQuads(j).CoverTop
                            Case RebarStripLayerTypes.StripB
                                tReinf.T2 = tValues.Prov / tBounds.Height
                                tReinf.T2ang = tAngle
                                tReinf.T2Cover = myDetRegions(i).TopQuads(j).CoverTop
                        End Select
                    End If
                    tFound = True
                    Exit For

                End If

            Next j

            ' Check the Bottom First Layer
            For j As Integer = 1 To myDetRegions(i).BotQuads.Count

                If myDetRegions(i).BotQuads(j).Quad.CheckPointInside(tCheckPt) Then

                    Dim tValues As sSDAstPoint = myDetRegions(i).BotQuads(j).AstProf.GetAstPointForDist(tCheckPt.X)

                    Dim tBounds As New sBounds2D(0)
                    myDetRegions(i).BotQuads(j).Quad.UpdateBounds(tBounds)

                    If tBounds.Height > 0 Then
                        Select Case myDetRegions(i).LayerID
                            Case RebarStripLayerTypes.StripA
                                tReinf.B1 = tValues.Prov
                                tReinf.B1ang = tAngle
                                tReinf.B1Cover = myDetRegions(i).BotQuads(j).CoverBot
                            Case RebarStripLayerTypes.StripB
                                tReinf.B2 = tValues.Prov
                                tReinf.B2ang = tAngle
                                tReinf.B2Cover = myDetRegions(i).BotQuads(j).CoverBot
                        End Select
                    End If

                    tFound = True
                    Exit For

                End If

            Next j


            If tFound Then
                tReinf.Found = True
                tResult = tReinf
                Exit For
            End If


        Next i
        Return tResult

    End Function

End Class
