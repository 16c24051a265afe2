' Turns an analytical mat model into detailing output: plan, section and reinforcement-profile
' views, rebar regions, a bar schedule, an editable plan and a 3D rebar cage. Assigning
' SDSlabObject creates the base views. GenerateRebars builds one detail region per rebar-strip
' segment into myDetRegions, and GenerateNewView then fills each view from the model and those
' regions. Plan polygons are grouped into myZPlanes, one entry per distinct level from the highest
' down, and the plan, section and region code all read that list. Regions are stored in a local
' frame (moved by minus the strip start, rotated by its angle), and each drawing routine applies
' the inverse before output.
Option Compare Text

Imports CSDocumentDetDll
Imports CSDocumentDll
Imports CSDocumentSDDll
Imports CSDocumentRCDll
Imports CSDocumentDetDll.SectionDetailing
Imports CSBaseLib
Imports CSGraphicsDll
Imports CSNALib
Imports CSSectionLib

''' <summary>
''' Detailed object for a mat that overrides the slab base hooks for view generation, rebar
''' generation, editing and XML persistence. The parameterless constructor, GenerateNewView,
''' GenerateRebarPlanForEditing and XML reading all set MemberType to Mat.
''' </summary>
Public Class cDetObjMatRC
    Inherits cDetObjectSlab

    ''' <summary>
    ''' Every geometry routine reads slabs, waffles, beams, columns, walls, openings and rebar
    ''' strips from this model. It must therefore be assigned through SDSlabObject before any view
    ''' or rebar call.
    ''' </summary>
    Protected mySDObj As sSDSlabObject 'The analytical model

    '***********************************
    Private myZPlanes() As sObjectsAtZPlane
    ''' <summary>
    ''' Mid-plane outline of the slab with the largest absolute area, set by GenerateRebars through
    ''' GetLargestSlab. GenerateRebarPlanView clips strip centrelines to it when drawing strip
    ''' widths.
    ''' </summary>
    Private myBigPG As sPolygon2D
    ''' <summary>
    ''' 1-based index of that slab in mySDObj.Slabs, or 0 when none was chosen. GenerateRebars
    ''' copies that slab's material properties only when the index is positive.
    ''' </summary>
    Private myBigOLID As Integer
    ''' <summary>
    ''' Graphic view built by GenerateRebarPlanForEditing. Draw2D draws it and SelectAtPoint
    ''' searches its areas, so it must exist before either is called.
    ''' </summary>
    Private myEditingView As cGrView2D
    ''' <summary>
    ''' Wrapper around the strip region picked by SelectAtPoint; it is Nothing when no strip is
    ''' picked.
    ''' </summary>
    Private myCurrDetRegion As cDetRegionMat
    ''' <summary>
    ''' Copy of the picked strip outline, used as the highlight. Draw2D paints it only while its
    ''' DispTag is "OK".
    ''' </summary>
    Private myCurrDetRegOL As sPolygon2D
    ''' <summary>
    ''' One detail region per rebar-strip segment, 1-based, filled by GenerateRebars. Every rebar
    ''' view, the schedule, editing and the 3D code read it.
    ''' </summary>
    Private myDetRegions As sDetailRegionsMat
    ''' <summary>
    ''' Cached plan geometry. GeneratePlanView builds it once and hands it to every later plan-type
    ''' view until ResetBaseViewsForUpdating clears myHasPlanView.
    ''' </summary>
    Private myPlanView As sView2D
    ''' <summary>
    ''' True once myPlanView holds a finished plan. GenerateAstProfileView rescales the cached grids
    ''' only when this is set.
    ''' </summary>
    Private myHasPlanView As Boolean = False

    '***********************************
    Protected myRefPoint As sPoint2D
    ''' <summary>
    ''' Bar extents captured per region by GenerateRebarPlanForEditing, indexed like myDetRegions
    ''' with slot 0 unused. They are restored on cancel and cleared once edits are accepted.
    ''' </summary>
    Private myBackUpExts() As sRebarExtents

    ''' <summary>
    ''' Sets only the XML tag and member type; the model and material properties are assigned later.
    ''' </summary>
    Public Sub New()
        '**********************
        XMLTag = "DetObjMatRC"
        MemberType = MemberTypes.Mat
    End Sub

    ''' <summary>
    ''' Keeps the caller's member type instead of forcing Mat, and starts the material properties
    ''' from a fresh sMatPropRC.
    ''' </summary>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        '**************************************************************
        IDName = inIDName
        MemberType = inType
        XMLTag = "DetObjMatRC"
        myMatProps = New sMatPropRC(0)

    End Sub

    Public Overrides Property SDSlabObject() As sSDSlabObject
        '******************************************************
        Get
            Return mySDObj
        End Get
        Set(ByVal value As sSDSlabObject)
            ' Assigning the model also switches the detailing preferences to the slab set and at
            ' once regenerates the default base views from the new model's bounds. The model must
            ' therefore be complete when it is assigned.
            mySDObj = value
            myDetPref = cAppDet.PrefMain.Memb.Slab 'Assign the correct main preference
            DefineDefaultViews()
        End Set
    End Property

    ''' <summary>
    ''' Lower-left corner of the model's plan bounds, set in DefineDefaultViews.
    ''' </summary>
    ReadOnly Property RefPoint() As sPoint2D
        '****************************************
        Get
            Return myRefPoint
        End Get
    End Property


    ''' <summary>
    ''' Creates the default base views in a fixed order: six plan variants, NoOfXS cuts in each
    ''' direction, then two reinforcement-profile views, and finally binds them all to this object.
    ''' Only definitions are made here; GenerateNewView produces the geometry later.
    ''' </summary>
    Private Sub DefineDefaultViews()
        '**********************************
        Dim Bnds3D As sBounds3D
        Dim Bnds2D As sBounds2D
        Dim CLine As sLine3D
        Dim StartPoint As sPoint3D

        '^Set the reference point
        Bnds2D = mySDObj.ComputeBounds
        myRefPoint = New sPoint2D(Bnds2D.MinX, Bnds2D.MinY)
        '^Generate a plan
        Bnds3D = New sBounds3D(0, 0, 0, 0, 0, 0) 'Empty bounds

        ' All plan views share the plan scale, with equal X and Z scale. CLine and StartPoint are
        ' not assigned yet at this point.
        Dim Scale As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        Dim ScaleZ As Double = Scale
        Dim Cap As String = ""

        ' A non-empty model caption prefixes every view name; for example, caption Mat gives
        ' "Mat:Rebar Plan".
        If mySDObj.Caption <> "" Then Cap = mySDObj.Caption & ":"

        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Rebar Plan", MemberDetViewTypes.Plan, Scale, ScaleZ, Bnds3D, CLine, StartPoint)
        '^Generate a plan for top rebars
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Top Rebar Plan", MemberDetViewTypes.PlanTop, Scale, ScaleZ, Bnds3D, CLine, StartPoint)
        '^Generate a plan for bottom rebars
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Bottom Rebar Plan", MemberDetViewTypes.PlanBot, Scale, ScaleZ, Bnds3D, CLine, StartPoint)
        '^Generate a plan for all bars
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Rebar Plan - All Bars", MemberDetViewTypes.PlanAllBars, Scale, ScaleZ, Bnds3D, CLine, StartPoint)
        '^Generate a plan for top rebars
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Top Rebar Plan - All Bars", MemberDetViewTypes.PlanAllBarsTop, Scale, ScaleZ, Bnds3D, CLine, StartPoint)
        '^Generate a plan for bottom rebars
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Bottom Rebar Plan - All Bars", MemberDetViewTypes.PlanAllBarsBot, Scale, ScaleZ, Bnds3D, CLine, StartPoint)

        '^Generate the XSX sections
        Scale = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleXsX
        ScaleZ = Scale
        Dim SectionCount As Integer = cAppDet.PrefMain.Memb.Slab.DefScales.NoOfXS
        Dim SectionWidth As Double = 100
        Dim DElevMin As Double = -1
        Dim SectionX1 As Double
        Dim SectionY1 As Double
        Dim SectionX2 As Double
        Dim SectionY2 As Double
        Dim SectionZ1 As Double
        Dim SectionZ2 As Double
        Dim CapXS As String

        '**Generate Section in X-Direction
        SectionZ1 = Bnds2D.Far - 36
        ' The section depth window runs from Far - 36 to Near + 36 of the plan bounds. X-direction
        ' cuts extend 10% of the width past each side; for example, MinX 0 and width 500 give a
        ' cut from -50 to 550.
        SectionZ2 = Bnds2D.Near + 36
        SectionX1 = Bnds2D.MinX - Bnds2D.Width * 0.1
        SectionX2 = Bnds2D.MaxX + Bnds2D.Width * 0.1
        Dim SectionNo As Integer = 0
        ' Cuts are spread at Height*i/(N+1) and nudged up by 100, and a nudge that leaves the slab
        ' is dropped. With MinY 0, height 600 and N 3 the cuts sit at 250, 400 and 550. With
        ' height 300 they sit at 175 and 250; the third would be 325, which exceeds 300, so it
        ' falls back to 225.
        For i = 1 To SectionCount
            SectionNo += 1
            SectionY1 = Bnds2D.MinY + Bnds2D.Height * i / (SectionCount + 1) + 100 '****
            If SectionY1 > Bnds2D.MinY + Bnds2D.Height Then
                SectionY1 = Bnds2D.MinY + Bnds2D.Height * i / (SectionCount + 1)
            End If
            SectionY2 = SectionY1
            CLine = New sLine3D(SectionX1, SectionY1, 0, SectionX2, SectionY2, 0)
            ' The view bounds width is the cut length plus 2.
            Bnds3D = New sBounds3D(-1, SectionZ1, DElevMin, SectionX2 - SectionX1 + 2, SectionZ2, SectionWidth)
            CapXS = Cap + cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionCaption(SectionNo)
            ' IDTag stores the running section number. GeneratePlanView later turns it back into a
            ' number with CInt to look up the section name.
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), CapXS, MemberDetViewTypes.Section, Scale, ScaleZ, Bnds3D, CLine, StartPoint).IDTag = SectionNo
        Next
        '**Generate Section in Y-Direction
        SectionY1 = Bnds2D.MinY - Bnds2D.Height * 0.1
        ' Y-direction cuts overshoot by 10% of the height at each end, mirroring the X cuts.
        SectionY2 = Bnds2D.MaxY + Bnds2D.Height * 0.1
        ' SectionNo keeps counting from the X loop, so with N 3 the Y cuts are numbered 4 to 6.
        ' Their X positions are nudged right by 40, with the same fallback when the nudge passes
        ' MaxX. Bnds3D is not recomputed here, so these views take the bounds left by the last X
        ' cut, or the empty bounds if N is 0.
        For i = 1 To SectionCount
            SectionNo += 1
            SectionX1 = Bnds2D.MinX + Bnds2D.Width * i / (SectionCount + 1) + 40 '****
            If SectionX1 > Bnds2D.MinX + Bnds2D.Width Then
                SectionX1 = Bnds2D.MinX + Bnds2D.Width * i / (SectionCount + 1)
            End If
            SectionX2 = SectionX1
            CLine = New sLine3D(SectionX1, SectionY1, 0, SectionX2, SectionY2, 0)
            CapXS = Cap + cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionCaption(SectionNo)
            ' IDTag is given a string here but an integer for the X cuts; the CInt in
            ' GeneratePlanView accepts both forms.
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), CapXS, MemberDetViewTypes.Section, Scale, ScaleZ, Bnds3D, CLine, StartPoint).IDTag = SectionNo.ToString
        Next
        '^Generate rebar profile views

        Scale = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        ' The profile views receive whatever line and bounds the loops left.
        ' GenerateAstProfileView reads only the scale and caption of these views.
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Reinforcement Profile: Layer-A", MemberDetViewTypes.AstProfileA, Scale, Scale, Bnds3D, CLine, StartPoint)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Cap + "Reinforcement Profile: Layer-B", MemberDetViewTypes.AstProfileB, Scale, Scale, Bnds3D, CLine, StartPoint)

        myBaseViews.SetDetObject(Me)  'Assign the detailed object to the views
    End Sub

    ''' <summary>
    ''' Besides the base reset, this forces the next plan-type view to rebuild the cached plan
    ''' geometry instead of reusing it.
    ''' </summary>
    Public Overrides Sub ResetBaseViewsForUpdating()
        '****************************************
        MyBase.ResetBaseViewsForUpdating()
        myHasPlanView = False
    End Sub

    ''' <summary>
    ''' Dispatches on the view type. Plan-type views share the cached outline geometry and differ
    ''' only in the bars overlaid; the Boolean arguments to AddRebarsToPlanView are (all bars, top,
    ''' bottom). AllowLayerIDInBarCall is turned on for the combined plan and off for the top-only
    ''' and bottom-only plans. The all-bars cases leave it as the previous view set it. Schedule,
    ''' table and BOQ views copy an existing parent view. The result is always OK.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        '***********************************************************************************************************************
        MemberType = MemberTypes.Mat
        ' Other rebar routines read the current object from cAppDet, so it is set before
        ' dispatching.
        cAppDet.CurrentDetObj = Me
        Select Case inView.ViewType
            Case MemberDetViewTypes.Plan
                cAppDet.AllowLayerIDInBarCall = True
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, False, True, True)
            Case MemberDetViewTypes.PlanTop
                cAppDet.AllowLayerIDInBarCall = False
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, False, True, False)

            Case MemberDetViewTypes.PlanBot
                cAppDet.AllowLayerIDInBarCall = False
                GeneratePlanView(inView)
                AddRebarsToPlanView(inView, False, False, True)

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
            Case MemberDetViewTypes.Section
                GenerateSectionView(inView, True)
            Case MemberDetViewTypes.SectionNoBars
                GenerateSectionView(inView, False)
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
    ''' Creates the view bound to this object and appends it to myBaseViews with an empty key. The
    ''' view is returned so that callers can set IDTag at once.
    ''' </summary>
    Public Overrides Function AddNewBaseView(ByVal inID As String, ByVal inCap As String, ByVal inType As MemberDetViewTypes, ByVal inScaleX As Double, ByVal inScaleY As Double, ByVal inViewBound As sBounds3D, _
                                                                    ByVal inViewLine As sLine3D, ByVal inViewDir As sPoint3D, Optional ByVal inSubType As String = "") As cDetBaseView
        '******************************************************************************************************************************************************************************************

        Dim Temp As New cDetBaseView(inID, inCap, inType, inScaleX, inScaleY, inViewBound, Me, inViewLine, inViewDir, inSubType)

        myBaseViews.Add(Temp, "")
        Return Temp
    End Function

    ''' <summary>
    ''' 3D bounds built from the plan bounds, with zero extent in Z.
    ''' </summary>
    Public Overrides Function Bounds() As sBounds3D
        '*******************************************
        Dim Bnds As sBounds2D = mySDObj.ComputeBounds
        Return New sBounds3D(Bnds.MinX, Bnds.MinY, 0, Bnds.MaxX, Bnds.MaxY, 0)
    End Function
    Public Overrides Function PlaneBounds() As sBounds2D
        '************************************************
        Return mySDObj.ComputeBounds
    End Function
    ''' <summary>
    ''' Governing properties over the whole mat: the highest concrete strength of any slab, the
    ''' highest steel yield of any strip, and the smallest top and bottom covers of any strip.
    ''' Covers start at 1e9 as a sentinel, so with no strips they stay 1e9. For example, strip
    ''' bottom covers of 1.5 and 0.75 give CoverB 0.75.
    ''' </summary>
    Public Overrides Function GetMatProps() As sMatPropRC
        '*********************************
        Dim MatProps As New sMatPropRC
        With MatProps
            .ConcFc = 0
            .CoverB = 1000000000.0
            .CoverT = 1000000000.0
            For i = 1 To mySDObj.Slabs.Count
                .ConcFc = Math.Max(.ConcFc, mySDObj.Slabs(i).MatProps.ConcFc)
            Next
            For i = 1 To mySDObj.RebarStrips.Count
                .RebarFy = Math.Max(.RebarFy, mySDObj.RebarStrips(i).RebarFy)
                .CoverB = Math.Min(.CoverB, mySDObj.RebarStrips(i).CoverBot)
                .CoverT = Math.Min(.CoverT, mySDObj.RebarStrips(i).CoverTop)
            Next
        End With
        Return MatProps
    End Function

    ''' <summary>
    ''' Builds the plan outline view once and caches it in myPlanView; later calls only relabel the
    ''' caption and hand back the cached view. The build order is: collect slab and waffle faces,
    ''' split them into myZPlanes by level, add openings as holes, tidy each level, extract and
    ''' clean the edges, then overlay opening marks, beams and ribs, walls and columns below and
    ''' above, section cut marks and the caption.
    ''' </summary>
    Private Function GeneratePlanView(ByVal inView As cDetBaseView) As FunctionResponse
        '********************
        Dim XSCount As Integer
        Dim XSIndex As Integer
        Dim JJ As Integer
        Dim pgID As Integer
        Dim OL As sLines2D
        Dim plID As Integer


        If myHasPlanView = True Then
            myPlanView.Caption.MainText = inView.Caption
            inView.View2D = myPlanView
            Return FunctionResponse.OK
        Else
            '!Generate a new plan view
            Dim V2D As New sView2D("Test")  'The new plan view
            Dim PGs As sPolygons2D
            Dim PGOffSet As sPolygons2D
            ' FaceView is the full mode. When quick detailing is on, same-level polygons are
            ' merged (MergeOneByOneNew runs only when FaceView is False), and the hidden-line and
            ' edge clean-up passes below are skipped.
            Dim FaceView As Boolean = Not cAppDet.Detailer.UseQuickDetailing
            V2D.GridSystems = mySDObj.GridSystems
            ' Grid systems come from the model and are rescaled to the view's X scale.
            For i = 1 To V2D.GridSystems.Count
                V2D.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
            Next


            '!Deal with a matt
            '^Deal with the slab elements
            Dim OLs As sLines2D
            Dim AddOutlineForZOffset As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset
            PGs = GetPlanPolygons(AddOutlineForZOffset)
            OLs = New sLines2D(0)

            ReDim myZPlanes(0)
            Dim Bnds As New sBounds2D(0)
            PGs.UpdateBounds(Bnds)
            ' The point-merge tolerance follows the plan size as AverageSize/10000, clamped to the
            ' range 0.01 to 0.1. Average sizes of 5000, 500 and 50 give 0.1, 0.05 and 0.01. The
            ' value stays set on cApp.Tol for the geometry calls that follow.
            Dim Toler As Double = Bnds.AverageSize / 10000
            If Toler > 0.1 Then Toler = 0.1
            If Toler < 0.01 Then Toler = 0.01
            cApp.Tol.SetPointMerge(Toler)

            '^Seperate the Slab openings
            If PGs.Count > 0 Then
                ' Fills myZPlanes with slot 0 unused and entries ordered from the highest level
                ' down.
                SeperatePolygonsByZOffset(PGs)
                '!Add the slab openings
                Dim SlabPgCount As Integer = mySDObj.Openings.Count
                XSCount = myZPlanes.GetUpperBound(0)

                ' Each opening outline becomes a hole polygon appended to every level, whether or
                ' not that level lies under the opening. Each level's array grows by one per
                ' opening.
                For pID = 1 To SlabPgCount
                    Dim SDOpening As sSDOpeningOutline = mySDObj.Openings(pID)
                    Dim SlabPG As sPolygon2D = SDOpening.MidPlane.Duplicate
                    SlabPG.CheckAndFix()
                    SlabPG.IsHole = True
                    For XSIndex = 1 To XSCount
                        JJ = myZPlanes(XSIndex).Pgs.Count + 1
                        ReDim Preserve myZPlanes(XSIndex).Pgs.Polygons(JJ)
                        myZPlanes(XSIndex).Pgs(JJ) = SlabPG
                    Next
                    SDOpening = Nothing
                Next

                ' Each level's polygons are tidied in place and given the level of that level's
                ' first polygon, so merged polygons carry a consistent LevelZ.
                XSCount = myZPlanes.GetUpperBound(0)
                For XSIndex = 1 To XSCount
                    With myZPlanes(XSIndex)
                        PGOffSet = .Pgs
                        pgID = PGOffSet.Count
                        If pgID > 0 Then
                            Dim OLLevelZ As Double = PGOffSet.Polygons(1).LevelZ
                            If FaceView = False Then PGOffSet.MergeOneByOneNew()
                            pgID = PGOffSet.Count
                            For JJ = 1 To pgID
                                PGOffSet.Polygons(JJ).ClosePolygon()
                                PGOffSet.Polygons(JJ).RemoveIntermediatePoints()
                                PGOffSet.Polygons(JJ).LevelZ = OLLevelZ
                            Next
                        End If
                    End With
                Next
                'Obtain the final lines

                For XSIndex = 1 To XSCount
                    Dim CurOL As sLines2D
                    ' Edges of all levels are pooled into OLs. OLs is also used later to split
                    ' beam and wall lines where they cross slab edges.
                    CurOL = myZPlanes(XSIndex).Pgs.GetLines
                    OLs.Add(CurOL)
                Next

                Dim SavePGOffSet As sLines2D
                OLs.MergeWithinLine = True

                ' The work happens on a copy, so OLs keeps the unsplit edges for the later passes.
                ' The copy is split at every crossing, and of two coincident edges only the one at
                ' the higher level is kept.
                SavePGOffSet = OLs.Duplicate()
                SavePGOffSet.DevideForSelfIntersections()
                '!Sort all lines first
                RemoveLinesHidenByOthers(SavePGOffSet)

                ' Edges lying under a higher level's polygon are flagged Hidden rather than
                ' deleted, and edges inside openings are unflagged again.
                If FaceView = True Then
                    MarkLinesHidenByPolygons(myZPlanes, SavePGOffSet)
                End If

                pgID = SavePGOffSet.Count
                For plID = 1 To pgID
                    SavePGOffSet.Lines(plID).DispTag = RCDetViewItems.SlabOL.ToString
                Next

                V2D.Lines.Add(SavePGOffSet)

                '*&* Generate Opening Outlines
                Dim OPGOffSet As sLines2D

                ' The negated ObjShrink tolerance is the offset used for the opening mark lines.
                Dim OPenSet As Double = -cAppDet.PrefMain.Tol.Gen.ObjShrink


                OPGOffSet = mySDObj.Openings.GetMarkLines(OPenSet)

                XSCount = myZPlanes.GetUpperBound(0)

                ' An opening mark line survives only if its midpoint lies inside a solid
                ' (non-hole) polygon of some level, so opening parts outside the slab footprint
                ' draw nothing. Alive starts False for each line, and Purge drops those that never
                ' matched.
                pgID = OPGOffSet.Count
                For LineID = 1 To pgID
                    OPGOffSet.Lines(LineID).Alive = False

                    Dim MidPoint As sPoint2D = OPGOffSet.Lines(LineID).GetMidPoint()
                    For XSIndex = 1 To XSCount
                        With myZPlanes(XSIndex)
                            plID = .Pgs.Count
                            For JJ = 1 To plID
                                If .Pgs.Polygons(JJ).IsHole = False Then
                                    If .Pgs.Polygons(JJ).CheckPointInside(MidPoint) Then
                                        OPGOffSet.Lines(LineID).Alive = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If OPGOffSet.Lines(LineID).Alive Then Exit For
                        End With
                    Next
                Next
                OPGOffSet.Purge()

                OPGOffSet.AssignDispTag(RCDetViewItems.SlabOL.ToString)
                V2D.Lines.Add(OPGOffSet)
            End If


            '^Generate the beams, waffles and ribs below the plan
            OL = GenerateBeamRibLinesInPlan()

            ' In full mode, beam and rib lines are split where they cross slab edges, flagged
            ' where a higher level covers them, and dropped where they coincide with level polygon
            ' edges.
            If FaceView = True Then
                OL.DevideForLineIntersections(OLs)
                MarkLinesHidenByPolygons(myZPlanes, OL)
                RemoveLinesOnPolygonEdges(myZPlanes, OL)
            End If


            pgID = OL.Count
            For plID = 1 To pgID
                OL.Lines(plID).DispTag = RCDetViewItems.BeamOL.ToString
            Next
            '^Add the beam captions to the outline
            V2D.Lines.Add(OL)
            ' Beam captions sit at the midpoint of each beam centreline and are rotated to match
            ' it.
            V2D.Annotations.Add(GenerateBeamCaptionsInPlan)

            '^Generate the columns and walls below the plan
            OL = GenerateWallColumnLinesBelowPlan()

            ' Walls and columns below get the same splitting, hiding and edge clean-up as the
            ' beams.
            If FaceView = True Then
                OL.DevideForLineIntersections(OLs)
                MarkLinesHidenByPolygons(myZPlanes, OL)
                RemoveLinesOnPolygonEdges(myZPlanes, OL)
            End If

            pgID = OL.Count
            For plID = 1 To pgID
                OL.Lines(plID).DispTag = RCDetViewItems.WallOL.ToString
            Next
            V2D.Lines.Add(OL)

            '^Generate the columns, walls and beams above the plan

            OL = GenerateWallColumnLinesAbovePlan(PGOffSet)

            ' PGOffSet is passed ByRef to GenerateWallColumnLinesAbovePlan and replaced by the
            ' column and wall polygons above the plan. The filled areas added here are therefore
            ' those elements, not the slab levels.
            PGOffSet.AssignDispTag(RCDetViewItems.WallFill.ToString)
            OL.AssignDispTag(RCDetViewItems.WallXS.ToString)

            V2D.Lines.Add(OL)
            V2D.Areas.Add(PGOffSet)

            '^Add the section canvas to the view
            OL = New sLines2D(0)

            Dim XSMark As New sAnnotations2D(0)

            ' Adds one cut line and one section mark for each live section view of this object,
            ' whether with or without bars. Each mark is named from the running number stored in
            ' IDTag.
            For ii = 0 To myBaseViews.Count - 1
                Dim XSView As cDetBaseView = myBaseViews(ii)
                If (XSView.ViewType = MemberDetViewTypes.Section Or XSView.ViewType = MemberDetViewTypes.SectionNoBars) _
                                                                                                                     AndAlso XSView.Alive Then
                    Dim XSLine As New sLine2D(XSView.ViewLine.Pt1.X, XSView.ViewLine.Pt1.Y, XSView.ViewLine.Pt2.X, XSView.ViewLine.Pt2.Y)
                    OL.Add(XSLine)

                    Dim XSName As String = cAppDet.PrefMain.Memb.Slab.DefScales.GetSectionName(CInt(XSView.IDTag))

                    Dim XSMk As New sSectionCut2D(XSName, DetModelTypes.Slabs, myBaseViews(ii).IDName, XSLine)
                    XSMk.DisplayTag = RCDetViewItems.SectionMarkSlab.ToString
                    XSMark.Add(XSMk)
                End If

                XSView = Nothing
            Next

            XSMark.AssignDispTag(RCDetViewItems.SectionMarkSlab.ToString)
            V2D.Annotations.Add(XSMark)

            '&+ Maintain the refrence between the planview and sections
            V2D.Caption.MainText = inView.Caption
            V2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
            V2D.FinalizeView()
            ' Records the finished plan extents, caches the view and sets myHasPlanView so that
            ' later plan-type views reuse it.
            myPlanViewBounds = V2D.Bounds
            inView.View2D = V2D
            myPlanView = V2D
            myHasPlanView = True
        End If
    End Function

    ''' <summary>
    ''' Overlays bars on a plan already built by GeneratePlanView. Detailed callouts come from
    ''' GenerateRebarPlanView. The all-bars variant draws every bar line from GenerateAllRebarView,
    ''' but only when the run option GenAllBarsInPlan is on; otherwise the view keeps just its
    ''' outlines.
    ''' </summary>
    Private Function AddRebarsToPlanView(ByVal inView As cDetBaseView, ByVal inShowAllBars As Boolean, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As FunctionResponse
        '*********************************************************************************************************************************************************************
        Dim BarView As sView2D

        If inShowAllBars Then
            If cAppDet.DetRunOptions.GenAllBarsInPlan = True Then
                '!Show the rebar Envelopes
                BarView = GenerateAllRebarView(inView, inAddTopBars, inAddBotBars)

                inView.AddToView2D(BarView)
            End If
        Else
            BarView = GenerateRebarPlanView(inView, inAddTopBars, inAddBotBars)
            inView.AddToView2D(BarView)
        End If
    End Function


    ''' <summary>
    ''' Builds a cross-section along the view line. Slab, waffle, beam and wall cuts become filled
    ''' areas, and columns, walls, beams and slabs seen beyond the cut become elevation lines. Grid
    ''' lines, level dimensions and, optionally, bar callouts are then added, and the finished view
    ''' is placed on inView.
    ''' </summary>
    Private Function GenerateSectionView(ByRef inView As cDetBaseView, ByVal inAddRebars As Boolean) As sView2D
        '**********************************************************************************************************************
        Dim RebarView As sView2D
        Dim V2D As New sView2D("Section")
        Dim PGs As sPolygons2D
        Dim OLs As sLines2D
        Dim OLsFromPgs As sLines2D
        Dim ELevs As sPolygons2D
        Dim DBarWidth As Double
        Dim YMin As Double
        Dim YMax As Double
        Dim Info As String
        Dim Grids As sGridLines2D
        Dim Dims As sDimLines2D

        Dim Dtag As String

        With inView.ViewLine
            Dim SectionLine As New sLine2D(.Pt1.X, .Pt1.Y, .Pt2.X, .Pt2.Y)
            Dim Scale = inView.ScaleX
            Dim ScaleY As Double = inView.ScaleY


            Dim FaceView As Boolean = Not cAppDet.Detailer.UseQuickDetailing

            ' The cut takes slabs, beams and walls; ribs are excluded.
            PGs = GetSectionPolygons(SectionLine, True, False, True, True)

            ' Merging uses the point-merge tolerance for line intersections. The global
            ' intersection tolerance is set to 0 right afterwards so that later geometry is
            ' unaffected.
            cApp.Tol.LineIntersect = cApp.Tol.PointMerge
            PGs.MergeByParts(4)
            cApp.Tol.LineIntersect = 0

            For ii = 1 To PGs.Count
                PGs.Polygons(ii).DispTag = RCDetViewItems.SlabXS.ToString
            Next
            V2D.Areas.Add(PGs)

            'Add the beams, Steps and Boundary Ribs
            ELevs = GetElevationPolygons(SectionLine, inView.ViewBounds.MaxZ)
            ' Each elevation polygon is tagged with its index, so that after splitting its own
            ' edges can be told apart from the others'.
            For JJ = 1 To ELevs.Count
                ELevs.Polygons(JJ).Tag = JJ.ToString
            Next
            '^Get the lines
            OLsFromPgs = ELevs.GetLines
            '~ Remove the lines hidden by the elevation polygons
            '^Devide the lines by themselves

            If FaceView Then
                ' In full mode, an edge from one polygon is removed when its midpoint lies
                ' strictly inside another polygon at the same level, within five point-merge
                ' tolerances. A midpoint on the other polygon's boundary keeps the edge, so shared
                ' outlines survive. MarkHiddenLines then marks the remaining hidden edges.
                OLsFromPgs.DevideForSelfIntersections(True)
                Dim PGCount = ELevs.Count
                Dim PCount = OLsFromPgs.Count
                For PP = 1 To PGCount
                    For JJ = 1 To PCount
                        If CInt(OLsFromPgs(JJ).Tag) <> PP Then
                            If Math.Abs(ELevs(PP).LevelZ - OLsFromPgs(JJ).LevelZ) <= cApp.Tol.PointMerge * 5 Then
                                Dim MidPoint As sPoint2D = OLsFromPgs(JJ).GetMidPoint
                                If Not ELevs(PP).CheckPointOnBoundary(MidPoint) Then
                                    If ELevs(PP).CheckPointInside(MidPoint) Then
                                        OLsFromPgs.Lines(JJ).Alive = False


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                OLsFromPgs.Purge()
                OLsFromPgs = ELevs.MarkHiddenLines(OLsFromPgs, True)
            End If

            'Add the slab cross section
            OLs = PGs.GetLinesOutside(OLsFromPgs)
            ' The elevation lines are masked by the cut areas, and the surviving lines take the
            ' column outline tag.
            Dim OLsCount As Integer = OLs.Count
            For i = 1 To OLsCount
                OLs.Lines(i).DispTag = RCDetViewItems.ColumnOL.ToString
            Next
            V2D.Lines.Add(OLs)

            '*^ the cover dimension lines
            DBarWidth = 6
            ' Guide grid lines at the view's MinY and MaxY are added to the plan grids that cross
            ' the cut, so the grid system spans the full view height.
            YMax = inView.ViewBounds.MaxY
            YMin = inView.ViewBounds.MinY

            Grids = cAppDet.DetModel.GetPlanGridLinesAccrossLine(SectionLine) 'GridsToModelLines

            Dim GL As sGridLine2D

            GL = New sGridLine2D("", GridLineDirections.Y, YMax, GridLineTypes.Guide)
            Grids.Add(GL)

            GL = New sGridLine2D("", GridLineDirections.Y, YMin, GridLineTypes.Guide)
            Grids.Add(GL)

            V2D.GridSystems = New sGridSystems2D(1)
            V2D.GridSystems.GridSys(1) = New sGridSystem2D(Grids, New sMargins2D(0, 0, 0, 0, True), GridSystemTypes.Ortho, Scale)
            ' Level dimensions need myZPlanes, which exist only after a plan view or a rebar run.
            ' Without them the section gets no level dimensions.
            If Not myZPlanes Is Nothing Then
                Dim ELev As Double
                Dim minX As Double
                Dim offX As Double
                For PGIndex = 1 To myZPlanes.GetUpperBound(0)
                    ELev = myZPlanes(PGIndex).ZLevel
                    ' Levels within 4 of zero get no dimension. For the others, the leftmost cut
                    ' point at that level is found, and a dimension from 0 to the level is placed
                    ' 9 to its left, or 9 to its right when that spot falls inside a cut polygon.
                    ' For example, a leftmost X of 120 is tested at 111 and moved to 129 if 111 is
                    ' inside.
                    If Math.Abs(ELev) > 4 Then
                        'Find the left most point for this elevation
                        minX = 1000000.0
                        For JJ = 1 To PGs.Count
                            For pp = 1 To PGs(JJ).Points.Count
                                If cApp.IsEqual(PGs(JJ).Points(pp).Y, ELev) = True Then
                                    minX = Math.Min(minX, PGs(JJ).Points(pp).X)
                                End If
                            Next
                        Next
                        If minX < 1000000 Then
                            offX = 9
                            minX -= offX
                            Dim TstPt As sPoint2D
                            TstPt = New sPoint2D(minX, ELev)
                            For JJ = 1 To PGs.Count
                                If PGs(JJ).CheckPointInside(TstPt) Then
                                    minX += (offX * 2)
                                    Exit For
                                End If
                            Next
                            ' The label uses the absolute level in working units, so levels of -6
                            ' and 6 read the same.
                            Info = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(ELev), DataTypes.XSSize)
                            Dtag = RCDetViewItems.SlabXSDim.ToString
                            Dims.Add(New sDimLine2D(Info, minX, 0, minX, ELev) With {.DispTag = Dtag})
                        End If
                    End If
                Next

                V2D.DimLines.Add(Dims)
            End If


            ' Bar callouts come from the detail regions, so rebars must already have been
            ' generated.
            If inAddRebars Then
                RebarView = GenerateRebarSectionView(inView, SectionLine)
                V2D.Add(RebarView)



            End If

            V2D.Caption.MainText = inView.Caption
            V2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString

            inView.View2D = V2D


        End With

    End Function

    ''' <summary>
    ''' Draws the required and provided steel-area profiles of every detail region in one strip
    ''' layer. They go on top of a copy of the cached plan, which is duplicated unconditionally, so
    ''' a plan view must have been generated first.
    ''' </summary>
    Private Function GenerateAstProfileView(ByVal inView As cDetBaseView, ByVal inLayerID As RebarStripLayerTypes) As FunctionResponse
        '********************************************************************************************************************************
        Dim V2D As sView2D
        Dim XSView As sView2D
        Dim SYDefault As Double
        Dim DRCount As Integer
        Dim DRIndex As Integer
        Dim TopAstBnd As sBounds1D
        Dim BotAstBnd As sBounds1D

        '^Copy the scales
        If myHasPlanView Then
            ' The cached plan's grid systems are rescaled in place to this view's scale before the
            ' copy is made.
            For i = 1 To myPlanView.GridSystems.Count
                myPlanView.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
            Next
        End If

        V2D = myPlanView.Duplicate()
        XSView = Nothing

        SYDefault = 10

        '^Determine the SY
        DRCount = myDetRegions.Count
        TopAstBnd = New sBounds1D(0)
        BotAstBnd = New sBounds1D(0)
        For DRIndex = 1 To DRCount
            ' Each region's provided profile is refreshed first, so the scale reflects the current
            ' bars.
            myDetRegions(DRIndex).UpdateProvidedProfile()
            TopAstBnd.Update(myDetRegions(DRIndex).TopProf.GetMaxMinAst(AstProfileTypes.Provided))
            BotAstBnd.Update(myDetRegions(DRIndex).BotProf.GetMaxMinAst(AstProfileTypes.Provided))
        Next

        ' The vertical scale makes the largest top peak plus the largest bottom peak span 60
        ' drawing units. Maxima of 2 and 1 give 60/3 = 20, so a peak of 2 is drawn 40 high.
        ' Regions of both layers feed this scale, so the A and B views share it.
        SYDefault = 60 / (TopAstBnd.Max + BotAstBnd.Max)

        '^Determine the top and bottom profile for each
        For DRIndex = 1 To DRCount
            ' Only regions in the requested layer are drawn. They all go into XSView, which is
            ' then merged into the plan copy.
            If myDetRegions(DRIndex).LayerID = inLayerID Then AddAstProfileToView(XSView, DRIndex, SYDefault)
        Next

        V2D.Add(XSView)

        '&+ Maintain the refrence between the planview and sections
        V2D.Caption.MainText = inView.Caption
        V2D.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString

        inView.View2D = V2D
    End Function

    ''' <summary>
    ''' Draws one region's top profile above its centreline and its bottom profile below. Profiles
    ''' are built along the local X axis with +inSY for the top and -inSY for the bottom. They are
    ''' moved 6 off the axis, rotated by minus the region angle and moved to the centreline start,
    ''' which is the inverse of the frame set up in GenDetailRegion.
    ''' </summary>
    Private Sub AddAstProfileToView(ByRef inView As sView2D, ByVal inDrID As Integer, ByVal inSY As Double)
        '******************************************************************************************************
        Dim EleCL As sLine2D
        EleCL = myDetRegions(inDrID).CLOrginal
        Dim DrAngle As Double = EleCL.AngleDeg
        Dim ReqProfile As sPolygon2D
        Dim ProvProfile As sPolygon2D
        Dim Anns As sAnnotations2D

        Dim ReqProfileBot As sPolygon2D
        Dim ProvProfileBot As sPolygon2D
        Dim AnnsBot As sAnnotations2D

        '^The top profile
        With myDetRegions(inDrID)
            ReqProfile = .TopProf.ToPolygon(inSY, AstProfileTypes.Required)
            ProvProfile = .TopProf.ToPolygon(inSY, AstProfileTypes.Provided)
            '&+ Provide the percentage difference between the required and provided
            Anns = New sAnnotations2D(0)
            ' Each peak with a positive required area gets a label giving the over- or
            ' under-provision as a percentage of the requirement at that peak's distance. Required
            ' 2.0 and provided 2.3 give "Provided = 15 % (Over)"; provided 1.8 gives "-10 %
            ' (Under)".
            For ii = 1 To .TopProf.Peaks.Count
                With .TopProf
                    Dim Acomp As Double = .Peaks(ii).High.Req
                    If Acomp > 0 Then
                        Dim XLoc As Double = .Peaks(ii).High.Dist
                        Dim TxtLoc As New sPoint2D(XLoc, Acomp * inSY + 6)
                        Dim ReqProv As sSDAstPoint = .GetAstPointForDist(XLoc)
                        If ReqProv.Req > 0 Then
                            Dim Diff As Double = ReqProv.Prov - ReqProv.Req
                            Dim Txt As String = "Provided = "
                            If Diff > 0 Then
                                Txt &= Math.Round(Diff / ReqProv.Req * 100, 1) & " % (Over)"
                            Else
                                Txt &= Math.Round(Diff / ReqProv.Req * 100, 1) & " % (Under)"
                            End If
                            Anns.Add(New sTextBox(Txt, TxtLoc, 0) With {.DispTag = RCDetViewItems.TendonEleCordy.ToString})
                        End If
                    End If
                End With
            Next
            ' Labels get a further 6 beyond the 6 already in TxtLoc. Each text box then turns by
            ' the angle while its reference point turns the other way, matching the polygons'
            ' -angle rotation, before the shift to the centreline start.
            Anns.Move(0, 6)
            If DrAngle <> 0 Then
                For ii = 1 To Anns.Count
                    Dim anT As sTextBox = Anns.Items(ii)
                    anT.Rotate(EleCL.AngleDeg)
                    anT.RefPoint.Rotate(-EleCL.AngleDeg)
                    Anns.Items(ii) = anT
                Next
            End If

            Anns.Move(EleCL.Pt1.X, EleCL.Pt1.Y)

            '*&*******************************
            ReqProfile.Move(0, 6)
            ReqProfile.Rotate(-DrAngle)
            ReqProfile.Move(EleCL.Pt1.X, EleCL.Pt1.Y)
            ReqProfile.DispTag = RCDetViewItems.AstProfileReq.ToString
            '*****************************
            ProvProfile.Move(0, 6)
            ProvProfile.Rotate(-DrAngle)
            ProvProfile.Move(EleCL.Pt1.X, EleCL.Pt1.Y)
            ProvProfile.DispTag = RCDetViewItems.AstProfileAct.ToString
            inView.Areas.Add(ProvProfile)
            inView.Areas.Add(ReqProfile)
            inView.Annotations.Add(Anns)
            '&--------------------
            '^The bot profile
            ReqProfileBot = .BotProf.ToPolygon(-inSY, AstProfileTypes.Required)
            ' The bottom profile mirrors the top one: a negative scale, labels below the peak at
            ' -Acomp*inSY - 6, and offsets of -6.
            ProvProfileBot = .BotProf.ToPolygon(-inSY, AstProfileTypes.Provided)
            '&+ Provide the percentage difference between the required and provided
            AnnsBot = New sAnnotations2D(0)
            For ii = 1 To .BotProf.Peaks.Count
                With .BotProf
                    Dim Acomp As Double = .Peaks(ii).High.Req
                    If Acomp > 0 Then
                        Dim XLoc As Double = .Peaks(ii).High.Dist
                        Dim TxtLoc As New sPoint2D(XLoc, -Acomp * inSY - 6)
                        Dim ReqProv As sSDAstPoint = .GetAstPointForDist(XLoc)
                        If ReqProv.Req > 0 Then
                            Dim Diff As Double = ReqProv.Prov - ReqProv.Req
                            Dim Txt As String = "Provided = "
                            If Diff > 0 Then
                                Txt &= Math.Round(Diff / ReqProv.Req * 100, 1) & " % (Over)"
                            Else
                                Txt &= Math.Round(Diff / ReqProv.Req * 100, 1) & " % (Under)"
                            End If
                            AnnsBot.Add(New sTextBox(Txt, TxtLoc, 0) With {.DispTag = RCDetViewItems.TendonEleCordy.ToString})
                        End If
                    End If
                End With
            Next

            AnnsBot.Move(0, -6)
            If DrAngle <> 0 Then
                For ii = 1 To AnnsBot.Count
                    Dim anT As sTextBox = AnnsBot.Items(ii)
                    anT.Rotate(EleCL.AngleDeg)
                    anT.RefPoint.Rotate(-EleCL.AngleDeg)
                    AnnsBot.Items(ii) = anT
                Next
            End If
            AnnsBot.Move(EleCL.Pt1.X, EleCL.Pt1.Y)

            '*&*******************************
            ReqProfileBot.Move(0, -6)
            ReqProfileBot.Rotate(-DrAngle)
            ReqProfileBot.Move(EleCL.Pt1.X, EleCL.Pt1.Y)
            ReqProfileBot.DispTag = RCDetViewItems.AstProfileReq.ToString
            '*****************************
            ProvProfileBot.Move(0, -6)
            ProvProfileBot.Rotate(-DrAngle)
            ProvProfileBot.Move(EleCL.Pt1.X, EleCL.Pt1.Y)
            ProvProfileBot.DispTag = RCDetViewItems.AstProfileAct.ToString
            inView.Areas.Add(ProvProfileBot)
            inView.Areas.Add(ReqProfileBot)
            inView.Annotations.Add(AnnsBot)
        End With
    End Sub

    ''' <summary>
    ''' Returns a copy of the mid-plane of the slab with the largest absolute area and records its
    ''' index in myBigOLID. Using the absolute value makes outline orientation irrelevant, and the
    ''' strict comparison lets the first of several equal-area slabs win.
    ''' </summary>
    Private Function GetLargestSlab() As sPolygon2D
        '*******************************************
        Dim bigPGID As Integer = 1
        Dim bigPGArea As Double
        Dim pgArea As Double
        For iSlab = 1 To mySDObj.Slabs.Count
            With mySDObj.Slabs(iSlab)
                bigPGArea = .MidPlane.ComputeArea
                bigPGArea = Math.Abs(bigPGArea)
                If bigPGArea > pgArea Then
                    pgArea = bigPGArea
                    bigPGID = iSlab
                End If
            End With
        Next

        If bigPGID > 0 Then
            myBigOLID = bigPGID
            With mySDObj.Slabs(bigPGID)
                Return .MidPlane.Duplicate
            End With
        Else
            myBigOLID = 0
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Collects plan faces: every slab's plan polygons at their own levels, plus each waffle's
    ''' mid-plane twice, at its offset and at offset minus depth (offset 0 and depth 12 give 0 and
    ''' -12). The list grows through AddPolygonFace and is trimmed to the count j at the end.
    ''' </summary>
    Private Function GetPlanPolygons(Optional ByVal inAddOutlineForOffset As Boolean = True) As sPolygons2D
        '*********************************************************************************************************
        '!Get the slab outlines for the plan within a section
        Dim PGs As New sPolygons2D(100)
        Dim XSType As String
        Dim j As Integer = 0
        For ID = 1 To mySDObj.Slabs.Count
            With mySDObj.Slabs(ID)
                Dim NewPG As sPolygons2D = .GetPolygonsInPlan(inAddOutlineForOffset)
                For ii = 1 To NewPG.Count
                    XSType = .SectionType.ToString
                    AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, XSType)
                Next
            End With
        Next

        For ID = 1 To mySDObj.Waffles.Count
            With mySDObj.Waffles(ID)
                AddPolygonFace(PGs, j, .MidPlane, .OffsetZ, .SectionType.ToString)
                AddPolygonFace(PGs, j, .MidPlane, .OffsetZ - .Depth, .SectionType.ToString)
            End With
        Next
        ReDim Preserve PGs.Polygons(j)
        Return PGs
    End Function

    ''' <summary>
    ''' Cuts the model along inLine. A band around the line is extracted and cleaned of overlaps,
    ''' and slab and waffle cut polygons come from that portion, while beams and walls are cut from
    ''' the whole model. Beams and walls are both labelled "Beam", and inRibs is passed only to the
    ''' waffles.
    ''' </summary>
    Private Function GetSectionPolygons(ByVal inLine As sLine2D, ByVal inSlabs As Boolean, ByVal inRibs As Boolean, ByVal inBeams As Boolean, ByVal inWalls As Boolean) As sPolygons2D
        '*****************************************************************************************************************************************************************
        Dim PGs As New sPolygons2D(100)
        Dim SectionType As String
        Dim Portian As sSDSlabPortion
        Dim j As Integer = 0
        'Extract the portian of the slab that is

        Dim SlabPolygon As sPolygon2D

        SlabPolygon = New sPolygon2D
        Dim XSThick As Double = cAppDet.PrefMain.Tol.Gen.SlabWidthForXS / 2
        ' The band reaches half of SlabWidthForXS to each side; for example, a width of 10 gives 5
        ' on either side of the line.
        SlabPolygon.MakeFromLine(inLine, -XSThick, XSThick, False) 'Minimum slab width
        Portian = mySDObj.ExtractPortion(SlabPolygon, inLine)


        Portian.CleanForOverlaps()


        '*^*****************************************************
        If inSlabs Then
            For ID = 1 To Portian.Slabs.Count

                With Portian.Slabs(ID)
                    Dim NewPG As sPolygons2D = .GetPolygonsInSection(inLine, Portian.Slabs)
                    For ii = 1 To NewPG.Count
                        SectionType = .SectionType.ToString
                        AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, SectionType)
                    Next
                End With
            Next
        End If
        If inSlabs Then
            For ID = 1 To Portian.Waffles.Count
                With Portian.Waffles(ID)
                    Dim NewPG As sPolygons2D = .GetPolygonsInSection(inLine, inRibs)


                    For ii = 1 To NewPG.Count
                        SectionType = .SectionType.ToString
                        AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, SectionType)
                    Next
                End With
            Next
        End If

        '^Add the beams
        If inBeams Then
            For ID = 1 To mySDObj.ContBeams.Count
                With mySDObj.ContBeams(ID)
                    Dim NewPG As sPolygons2D = .GetPolygonsInSection(inLine, mySDObj.Slabs)
                    For ii = 1 To NewPG.Count
                        SectionType = "Beam"
                        AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, SectionType)
                    Next
                End With
            Next
        End If

        '^Add the walls - 29-Aug-11 
        If inWalls Then 'Add the walls - 29-Aug-11 
            For ID = 1 To mySDObj.Walls.Count
                With mySDObj.Walls(ID)
                    Dim Newpg As sPolygons2D = .GetPolygonsInSection(inLine)

                    For ii = 1 To Newpg.Count
                        SectionType = "Beam"
                        AddPolygonFace(PGs, j, Newpg(ii), Newpg(ii).LevelZ, SectionType)
                    Next
                End With
            Next
        End If
        ReDim Preserve PGs.Polygons(j)
        Return PGs
    End Function

    ''' <summary>
    ''' Collects the outlines of columns, walls, beams and slabs seen along inLine up to depth
    ''' inZFar (200 unless given), in that order. Beams are labelled "Slabs", the same as slabs.
    ''' </summary>
    Private Function GetElevationPolygons(ByVal inLine As sLine2D, Optional ByVal inZFar As Double = 200) As sPolygons2D
        '*************************************************************************************************************
        Dim ELevs As New sPolygons2D(100)
        Dim ELevType As String
        Dim j As Integer = 0
        '=================================================================================
        'Add the columns
        For ColID = 1 To mySDObj.Columns.Count
            With mySDObj.Columns(ColID)
                Dim NewPG As sPolygons2D = .GetPolygonsInElevation(inLine, inZFar)
                For ii = 1 To NewPG.Count
                    ELevType = "Columns"
                    AddPolygonFace(ELevs, j, NewPG(ii), NewPG(ii).LevelZ, ELevType)
                Next
            End With
        Next
        '=================================================================================
        'Add the walls
        For WallID = 1 To mySDObj.Walls.Count
            With mySDObj.Walls(WallID)
                Dim NewPG As sPolygons2D = .GetPolygonsInElevation(inLine, inZFar)
                For ii = 1 To NewPG.Count
                    ELevType = "Walls"
                    AddPolygonFace(ELevs, j, NewPG(ii), NewPG(ii).LevelZ, ELevType)
                Next
            End With
        Next
        '=================================================================================
        'Add the beams
        For BeamID = 1 To mySDObj.ContBeams.Count
            With mySDObj.ContBeams(BeamID)
                Dim NewPG As sPolygons2D = .GetPolygonsInElevation(inLine, inZFar)
                For ii = 1 To NewPG.Count
                    ELevType = "Slabs"
                    AddPolygonFace(ELevs, j, NewPG(ii), NewPG(ii).LevelZ, ELevType)
                Next
            End With
        Next
        '=================================================================================
        'Add the slabs

        For BeamID = 1 To mySDObj.Slabs.Count
            With mySDObj.Slabs(BeamID)
                Dim NewPG As sPolygons2D = .GetPolygonsInElevation(inLine, inZFar)
                For ii = 1 To NewPG.Count
                    ELevType = "Slabs"
                    AddPolygonFace(ELevs, j, NewPG(ii), NewPG(ii).LevelZ, ELevType)
                Next
            End With
        Next

        '==============================================================================
        ReDim Preserve ELevs.Polygons(j)

        Return ELevs
    End Function

    ''' <summary>
    ''' Appends one polygon at position inK1 + 1, growing the array by 100 spare slots whenever it
    ''' is full; callers trim it with ReDim Preserve to the final count. For example, with 100
    ''' slots, item 101 resizes the array to 201. The level is written to LevelZ and to every
    ''' point's W, and the type string goes into ParentID.
    ''' </summary>
    Private Sub AddPolygonFace(ByRef inPgs As sPolygons2D, ByRef inK1 As Integer, ByVal inPg As sPolygon2D, ByVal inZ As Double, ByVal inXSType As String)
        '***************************************************************************************************************************************************
        inK1 += 1
        If inK1 > inPgs.Count Then ReDim Preserve inPgs.Polygons(inK1 + 100)
        inPgs.Polygons(inK1) = inPg
        inPgs.Polygons(inK1).LevelZ = inZ
        inPgs.Polygons(inK1).ParentID = inXSType
        '~ Set the polygon levels
        inPgs.Polygons(inK1).Points.AssignW(inZ)
    End Sub


    ''' <summary>
    ''' Merges each level of myZPlanes in place, then tidies and relevels its polygons. Their edges
    ''' are pooled and split at crossings; of coincident edges the higher is kept, and edges covered
    ''' by higher levels are flagged. The result is returned tagged as slab outlines.
    ''' </summary>
    Private Function CombinePlanPolygons(ByVal inPgs As sPolygons2D) As sLines2D
        '************************************************************************


        '&+ Merge the polygons Elevationwise

        Dim YCount As Integer = myZPlanes.GetUpperBound(0)


        Dim LXS As Integer
        Dim ZLevel As Double
        Dim OrgOLs As sLines2D
        Dim nG As Integer


        '^Classic
        For XSIndex = 1 To YCount
            With myZPlanes(XSIndex)
                '^Get the pgs belonging to this XS
                If .Pgs.Count > 0 Then
                    ZLevel = .Pgs.Polygons(1).LevelZ
                    '^Combine Pg
                    .Pgs.MergeOneByOne()
                    LXS = .Pgs.Count
                    '^Assign common level to the polygons
                    For iii = 1 To LXS
                        .Pgs.Polygons(iii).ClosePolygon()
                        .Pgs.Polygons(iii).RemoveIntermediatePoints()
                        .Pgs.Polygons(iii).LevelZ = ZLevel
                    Next
                End If

            End With
        Next
        For XSIndex = 1 To YCount
            Dim CalcOLs As sLines2D = myZPlanes(XSIndex).Pgs.GetLines
            OrgOLs.Add(CalcOLs)
        Next

        '^Deal with overlaped polygons fur multiple slabs

        OrgOLs.DevideForSelfIntersections(False)
        RemoveLinesHidenByOthers(OrgOLs)

        MarkLinesHidenByPolygons(myZPlanes, OrgOLs)

        nG = OrgOLs.Count
        For GG = 1 To nG
            OrgOLs.Lines(GG).DispTag = RCDetViewItems.SlabOL.ToString
        Next
        Return OrgOLs
    End Function

    ''' <summary>
    ''' Groups polygons into myZPlanes by level. Distinct levels are collected with cApp.IsEqual and
    ''' sorted in descending order, and each level receives copies of its polygons. Levels 0, -6, 0
    ''' and 4 give the planes 4, 0 and -6. With no polygons, myZPlanes holds only the unused slot 0.
    ''' </summary>
    Private Function SeperatePolygonsByZOffset(ByVal inPgs As sPolygons2D) As Boolean
        '****************************************************************************************************************************************************
        '!Seperate the polygons for Z-offset

        '!Classic
        Dim YCount As Integer = inPgs.Count

        Dim ZCount As Integer = 0
        ReDim myZPlanes(ZCount)
        Dim ZLevels(ZCount) As Double

        '^Start obtaining the Z-Plansdeep as a simple sort
        If YCount > 0 Then
            '^Seperate the offset polygons from the polygon
            Dim PGCok As Boolean
            Dim ZL As Double

            For ii = 1 To YCount
                PGCok = False
                ZL = inPgs(ii).LevelZ
                For JJ = 1 To ZCount
                    ' Levels within the cApp.IsEqual tolerance count as the same level.
                    If cApp.IsEqual(ZL, ZLevels(JJ)) = True Then
                        PGCok = True
                        Exit For
                    End If
                Next
                If PGCok = False Then
                    ZCount += 1
                    ReDim Preserve ZLevels(ZCount)
                    ZLevels(ZCount) = ZL
                End If
            Next
            ' Sorting and then reversing over slots 1 to ZCount gives descending order and leaves
            ' slot 0 untouched.
            Array.Sort(ZLevels, 1, ZCount)
            Array.Reverse(ZLevels, 1, ZCount)

            Dim PGsDepth(ZCount) As sPolygons2D
            ReDim myZPlanes(ZCount)
            For k = 1 To ZCount
                myZPlanes(k).ZLevel = ZLevels(k)
                For ii = 1 To YCount
                    If cApp.IsEqual(ZLevels(k), inPgs(ii).LevelZ) = True Then
                        PGsDepth(k).Add(inPgs(ii).Duplicate)
                        myZPlanes(k).Pgs.Add(inPgs(ii).Duplicate)

                    End If
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' For each pair of live coincident lines (within the point-merge tolerance), keeps the one at
    ''' the higher level; on equal levels the later line is dropped. The cost grows with the square
    ''' of the line count, and dropped lines are purged at the end.
    ''' </summary>
    Private Sub RemoveLinesHidenByOthers(ByRef inLines As sLines2D)
        '**********************************************************
        Dim LinesCount As Integer = inLines.Count

        For ii = 1 To LinesCount
            If inLines(ii).Alive Then
                For jj = ii + 1 To LinesCount
                    If inLines(jj).Alive Then
                        'Perform the procedure only if the XS lines match
                        If inLines(ii).IsSameAsLine(inLines(jj), cApp.Tol.PointMerge) Then
                            '^the least elevation line is not visible
                            If inLines(jj).LevelZ <= inLines(ii).LevelZ Then
                                inLines.Lines(jj).Alive = False
                            Else
                                inLines.Lines(ii).Alive = False
                            End If
                        End If
                    End If
                Next
            End If
        Next
        inLines.Purge()
    End Sub

    ''' <summary>
    ''' Flags a line Hidden when it lies below a level and its midpoint falls inside any polygon of
    ''' that level, then clears the flag for lines whose midpoint falls inside an opening. With
    ''' inSplitLines, lines are first split at every crossing with level edges so that each piece is
    ''' judged on its own. Lines are only flagged, never removed.
    ''' </summary>
    Private Sub MarkLinesHidenByPolygons(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D, Optional ByVal inSplitLines As Boolean = False)
        '**************************************************************************************************************************************************************************************
        Dim PGCount As Integer = inList.GetUpperBound(0)
        Dim LinesCount As Integer = inLines.Count
        Dim LineID As Integer
        Dim PlID As Integer
        Dim PlCount As Integer

        If inSplitLines Then
            Dim AllSLines As sLines2D
            For ii = 1 To PGCount
                AllSLines.Add(inList(ii).Pgs.GetLines)
            Next
            inLines.DevideForLineIntersections(AllSLines, False)
        End If
        LinesCount = inLines.Count

        For ii = 1 To PGCount
            PlCount = inList(ii).Pgs.Count
            If PlCount > 0 Then
                ' A level's height is read from its first polygon.
                Dim LevelZ As Double = inList(ii).Pgs(1).LevelZ
                'Mark the lines hidden by polygons
                For LineID = 1 To LinesCount
                    If inLines(LineID).LevelZ < LevelZ Then
                        Dim MidPoint As sPoint2D = inLines(LineID).GetMidPoint
                        For PlID = 1 To PlCount
                            If inList(ii).Pgs(PlID).CheckPointInside(MidPoint) Then
                                inLines.Lines(LineID).Hidden = True

                            End If
                        Next
                    End If
                Next
            End If
        Next

        PlCount = mySDObj.Openings.Count
        If PlCount > 0 Then
            For PlID = 1 To PlCount
                Dim SDOpening As sSDOpeningOutline = mySDObj.Openings(PlID)
                Dim SlabPG As sPolygon2D = SDOpening.MidPlane.Duplicate
                'Mark the lines hidden by polygons
                For LineID = 1 To LinesCount
                    Dim MidPoint As sPoint2D = inLines(LineID).GetMidPoint
                    If SlabPG.CheckPointInside(MidPoint) Then
                        If inLines.Lines(LineID).Hidden Then inLines.Lines(LineID).Hidden = False
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes lines lying on a level's surface, meaning lines at the same level (per IsEqual)
    ''' whose midpoint is inside any of that level's polygons. The optional splitting works as in
    ''' MarkLinesHidenByPolygons.
    ''' </summary>
    Private Sub RemoveLinesOnThePolygons(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D, Optional ByVal inSplitLines As Boolean = False)
        '**************************************************************************************************************************************************
        Dim PGCount As Integer = inList.GetUpperBound(0)
        Dim LinesCount As Integer = inLines.Count
        Dim LineID As Integer
        Dim PlID As Integer
        Dim PlCount As Integer

        If inSplitLines Then
            Dim AllSLines As sLines2D
            For ii = 1 To PGCount
                AllSLines.Add(inList(ii).Pgs.GetLines)
            Next
            inLines.DevideForLineIntersections(AllSLines, False)
        End If
        LinesCount = inLines.Count

        For ii = 1 To PGCount
            PlCount = inList(ii).Pgs.Count
            If PlCount > 0 Then
                Dim LevelZ As Double = inList(ii).Pgs(1).LevelZ
                'Mark the lines on polygons
                For LineID = 1 To LinesCount
                    If cApp.IsEqual(inLines(LineID).LevelZ, LevelZ) Then
                        Dim MidPoint As sPoint2D = inLines(LineID).GetMidPoint
                        For PlID = 1 To PlCount
                            If inList(ii).Pgs(PlID).CheckPointInside(MidPoint) Then
                                inLines.Lines(LineID).Alive = False

                            End If
                        Next
                    End If
                Next
            End If
        Next
        inLines.Purge()
    End Sub

    ''' <summary>
    ''' Removes the parts of inLines that run along any level polygon edge. Input lines are tagged
    ''' "In", polygon edges are pooled with them, and everything is split at crossings. An "In"
    ''' piece that coincides with a piece of a different tag is killed, and only the surviving "In"
    ''' pieces are written back to inLines, which is resized to fit.
    ''' </summary>
    Private Function RemoveLinesOnPolygonEdges(ByVal inList() As sObjectsAtZPlane, ByRef inLines As sLines2D) As Boolean
        '****************************************************************************************************************
        '&- Removes the lines on the polygon edges
        Dim PGCount As Integer = inList.GetUpperBound(0)
        Dim ID As Integer
        Dim PlID As Integer
        Dim V2ID As Integer
        Dim TempLines As sLines2D

        TempLines = inLines.Duplicate

        Dim LinesCount As Integer = TempLines.Count

        For PlID = 1 To LinesCount
            TempLines.Lines(PlID).Tag = "In"
        Next

        '===========================================================
        '^Devide with self
        For ID = 1 To PGCount
            TempLines.Add(inList(ID).Pgs.GetLines)
        Next
        TempLines.DevideForSelfIntersections(False)
        '*^*****************

        LinesCount = TempLines.Count


        For PlID = 1 To LinesCount
            If TempLines(PlID).Alive Then
                For V2ID = PlID + 1 To LinesCount
                    ' Only pairs with different tags are compared, so two overlapping input lines
                    ' never remove each other.
                    If TempLines.Lines(PlID).Tag <> TempLines.Lines(V2ID).Tag Then
                        If TempLines(PlID).IsSameAsLine(TempLines(V2ID), cApp.Tol.PointMerge) Then
                            If TempLines.Lines(PlID).Tag = "In" Then
                                TempLines.Lines(PlID).Alive = False

                            End If
                            If TempLines.Lines(V2ID).Tag = "In" Then
                                TempLines.Lines(V2ID).Alive = False

                            End If
                        End If
                    End If

                Next
            End If
        Next
        TempLines.Purge()

        Dim NewKount As Integer = 0

        LinesCount = TempLines.Count
        ReDim inLines.Lines(LinesCount)

        For PlID = 1 To LinesCount
            If TempLines(PlID).Tag = "In" Then
                NewKount = NewKount + 1
                inLines(NewKount) = TempLines(PlID)
            End If
        Next

        ReDim Preserve inLines.Lines(NewKount)


    End Function

    ''' <summary>
    ''' Produces plan lines for downstand beams and waffle ribs. Beam plan polygons are tagged by
    ''' index and their edges split; an edge lying inside another beam polygon at the same level is
    ''' dropped, so overlapping beams show one outline. Edges on same-level slab surfaces are then
    ''' removed and those under higher levels flagged. Each waffle's rib segments are masked by the
    ''' beam polygons. Results accumulate in the function's return variable.
    ''' </summary>
    Private Function GenerateBeamRibLinesInPlan() As sLines2D
        '******************************************************
        Dim OL As sLines2D
        Dim ID As Integer
        Dim k1 As Integer
        Dim PGs As New sPolygons2D(100)
        Dim prPGs As sLines2D
        Dim prID As Integer

        '=========================================================================================
        '^Generate the beams outout below the plan
        For ID = 1 To mySDObj.ContBeams.Count
            Dim NewPG As sPolygons2D
            With mySDObj.ContBeams(ID)

                NewPG = .GetPolygonsInPlan(mySDObj.Slabs)
                For prID = 1 To NewPG.Count
                    AddPolygonFace(PGs, k1, NewPG(prID), NewPG(prID).LevelZ, "Beams")
                Next

            End With
        Next

        ReDim Preserve PGs.Polygons(k1)

        '*^* the following block woulb largely simplify for beam/rib overlaps =================

        For J = 1 To k1
            PGs.Polygons(J).Tag = J.ToString
        Next
        OL = PGs.GetLines
        OL.DevideForSelfIntersections(True)

        Dim LineCount As Integer = OL.Count

        For I = 1 To k1
            For iII = 1 To LineCount
                If OL(iII).Tag <> PGs(I).Tag Then
                    If cApp.IsEqual(OL(iII).LevelZ, PGs(I).LevelZ) Then
                        Dim MidPoint As sPoint2D = OL(iII).GetMidPoint
                        If PGs(I).CheckPointInside(MidPoint) Then
                            OL.Lines(iII).Alive = False

                        End If
                    End If
                End If
            Next
        Next

        OL.Purge()

        ' Both passes first split the lines against the level edges (inSplitLines True).
        RemoveLinesOnThePolygons(myZPlanes, OL, True)
        MarkLinesHidenByPolygons(myZPlanes, OL, True)

        For JJ = 1 To OL.Count
            OL.Lines(JJ).DispTag = RCDetViewItems.BeamOL.ToString
        Next


        GenerateBeamRibLinesInPlan.Add(OL)
        prPGs = PGs.GetLines


        '*^*****************************************************

        '^Generate the Waffles outout below the plan
        For ID = 1 To mySDObj.Waffles.Count

            OL = mySDObj.Waffles(ID).GenerateRibOutLineSegmentsInPlan
            'Add masking
            OL = PGs.GetLinesOutside(OL)

            For ii = 1 To OL.Count
                OL.Lines(ii).DispTag = RCDetViewItems.RibOL.ToString
            Next

            GenerateBeamRibLinesInPlan.Add(OL)
        Next

    End Function

    ''' <summary>
    ''' Creates one caption per beam, 1-based, placed at the midpoint of the beam's centreline and
    ''' rotated to its angle.
    ''' </summary>
    Private Function GenerateBeamCaptionsInPlan() As sAnnotations2D
        '***********************************************************
        Dim CaptionCount As Integer = mySDObj.ContBeams.Count
        Dim Captions As New sAnnotations2D(CaptionCount)
        For ID = 1 To CaptionCount
            With mySDObj.ContBeams(ID)
                Dim NewCaption As New sTextBox(.Caption)
                NewCaption.DispTag = RCDetViewItems.BeamNo.ToString
                NewCaption.RefPoint = New sPoint2D(.CLine.GetMidPoint.X, .CLine.GetMidPoint.Y)
                NewCaption.Angle = .CLine.AngleDeg
                Captions.Items(ID) = NewCaption
            End With
        Next
        Return Captions
    End Function

    ''' <summary>
    ''' Lines for supports below the mat. Columns whose Location is 0 are added at minus their
    ''' height. Wall outlines below are masked by those columns, column edges are then masked by the
    ''' combined wall polygons, and both sets are hidden-marked against the slab levels and carry
    ''' the column outline tag.
    ''' </summary>
    Private Function GenerateWallColumnLinesBelowPlan() As sLines2D
        '***********************************************************
        'Add the columns first only if they are below the slab
        '~ To add the columns below the slab
        Dim PGs As New sPolygons2D(100)
        Dim prID As Integer
        Dim ColPGs As sPolygons2D
        Dim k As Integer
        Dim ColID As Integer
        Dim ColPPG As sLines2D
        For ColID = 1 To mySDObj.Columns.Count
            With mySDObj.Columns(ColID)
                If .Location = 0 Then
                    Dim NewPG As sPolygons2D = .GetPolygonsInPlan()
                    For prID = 1 To NewPG.Count
                        AddPolygonFace(PGs, k, NewPG(prID), -.Height, "Column")
                    Next
                End If
            End With
        Next
        ReDim Preserve PGs.Polygons(k)

        '^Generate the Walls below plan - use the Section and Plan values
        Dim WallColLines As sLines2D = mySDObj.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Below)

        WallColLines = PGs.GetLinesOutside(WallColLines)

        MarkLinesHidenByPolygons(myZPlanes, WallColLines, True)

        WallColLines.AssignDispTag(RCDetViewItems.ColumnOL.ToString)

        GenerateWallColumnLinesBelowPlan.Add(WallColLines)

        ColPPG = PGs.GetLines()

        '^Generate the Walls below plan - use the Section and Plan values
        ColPGs = mySDObj.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Below)

        'Add masking
        WallColLines = ColPGs.GetLinesOutside(ColPPG)
        '^+======================================================================
        MarkLinesHidenByPolygons(myZPlanes, WallColLines, True)

        WallColLines.AssignDispTag(RCDetViewItems.ColumnOL.ToString)
        GenerateWallColumnLinesBelowPlan.Add(WallColLines)


    End Function


    ''' <summary>
    ''' Lines for columns and walls rising above the mat. Columns located Above are placed at plus
    ''' their height; wall outlines are masked by the columns, and column edges by the wall
    ''' polygons. The column and wall polygons together are returned through outPgs, for use as
    ''' filled areas.
    ''' </summary>
    Private Function GenerateWallColumnLinesAbovePlan(ByRef outPgs As sPolygons2D) As sLines2D
        '*****************************************************************************************
        'Add the columns first only if they are above the slab
        '~ To add the columns above the slab
        Dim PGs As New sPolygons2D(100)
        Dim prID As Integer
        Dim ColPGs As sPolygons2D
        Dim ColID As Integer
        Dim k As Integer
        For ColID = 1 To mySDObj.Columns.Count
            With mySDObj.Columns(ColID)
                If .Location = WallColLocationTypes.Above Then
                    Dim NewPG As sPolygons2D = .GetPolygonsInPlan()
                    For prID = 1 To NewPG.Count
                        AddPolygonFace(PGs, k, NewPG(prID), .Height, "Column")
                    Next
                End If
            End With
        Next
        ReDim Preserve PGs.Polygons(k)
        Dim OLines As sLines2D = PGs.GetLines

        '*^*****************************************************************
        '^Generate the Walls above plan - use the Section and Plan values
        ColPGs = mySDObj.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Above)
        Dim WallColLines As sLines2D = mySDObj.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Above)
        'Add masking
        WallColLines = PGs.GetLinesOutside(WallColLines)
        OLines = ColPGs.GetLinesOutside(OLines)
        For prID = 1 To ColPGs.Count
            AddPolygonFace(PGs, k, ColPGs(prID), ColPGs(prID).LevelZ, "Wall")
        Next
        ReDim Preserve PGs.Polygons(k)

        '&+ Add the deap beam lines above the plan
        GenerateWallColumnLinesAbovePlan.Add(OLines)
        GenerateWallColumnLinesAbovePlan.Add(WallColLines)

        outPgs = PGs


    End Function

    ''' <summary>
    ''' Main rebar run. It takes material properties from the largest slab, loads code and
    ''' bar-selection limits into the shared cApp settings, sizes myDetRegions to the total segment
    ''' count, and builds one detail region per segment, strip by strip. A cancel request, checked
    ''' after each strip, ends the run with IsRebarGenerated False. Otherwise the schedule is built,
    ''' the object is marked detailed and the 3D view is invalidated.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        '***********************************************************

        cAppDet.CurrentDetObj = Me
        myDetPref = cAppDet.PrefMain.Memb.Slab

        '^Get the outline with the biggest area
        myBigPG = GetLargestSlab()
        If myBigOLID > 0 Then
            myMatProps = mySDObj.Slabs(myBigOLID).MatProps
        End If

        '^Set the rebar selection parameters  & code parameters
        cApp.DesignCodeRC.ConcFc = myMatProps.ConcFc
        ' The design code and rebar set are application-wide, so these limits stay in force for
        ' later bar selection until another object changes them.
        cApp.DesignCodeRC.RebarFy = myMatProps.RebarFy
        With cApp.RebarSet
            .MaxBarSize = .ItemForSize(myDetPref.BarSelect.MaxSizeM)
            .MinBarSize = .ItemForSize(myDetPref.BarSelect.MinSizeM)
            .MaxSlabBarSpacing = myDetPref.BarSelect.MaxSpacing
            .MinSlabBarSpacing = myDetPref.BarSelect.MinSpacing
            .MinNoBars = myDetPref.BarSelect.MinBarNo
            .MaxNoBars = myDetPref.BarSelect.MaxBarNo
            .PercentExs = myDetPref.BarSelect.ExcessAst
        End With

        Dim ActSt As cActivity
        Dim TotStrps As Integer
        Dim StrpIndex As Integer
        Dim RegionsResp As FunctionResponse

        Dim SegCnt As Integer

        TotStrps = mySDObj.RebarStrips.Count
        ActSt = cApp.ActivityLog.AddToCurrent(" ")
        RegionsResp = FunctionResponse.OK

        ' Counting first lets myDetRegions be sized once; strips with 2 and 3 segments give 5
        ' regions, filled in strip order.
        SegCnt = 0
        For StrpIndex = 1 To TotStrps
            SegCnt += mySDObj.RebarStrips(StrpIndex).Segments.Count

        Next

        ReDim myDetRegions.Items(SegCnt)
        SegCnt = 0

        For StrpIndex = 1 To TotStrps
            ActSt.Caption = " Region " & StrpIndex & " of " & TotStrps
            ActSt.ChangeStatus(FunctionResponse.None)
            mySDObj.RebarStrips.Items(StrpIndex).GenerateSegmentsOutline(mySDObj.Slabs)
            ' DoEvents lets the UI repaint the progress caption and register a cancel request
            ' between strips.
            System.Windows.Forms.Application.DoEvents()
            With mySDObj.RebarStrips(StrpIndex)
                Dim DRIDNoStr As String
                For ISeg = 1 To .Segments.Count
                    SegCnt += 1
                    ' A single-segment strip uses the strip name; a multi-segment strip adds "
                    ' (Seg-n)", so segment 2 of strip X becomes "X (Seg-2)".
                    If .Segments.Count = 1 Then
                        DRIDNoStr = mySDObj.RebarStrips(StrpIndex).IDName
                    Else
                        DRIDNoStr = mySDObj.RebarStrips(StrpIndex).IDName & " (Seg-" & ISeg.ToString & ")"
                    End If
                    myDetRegions(SegCnt) = GenDetailRegion(.Segments(ISeg), .DesignType, .LayerID, .CoverTop, .CoverBot, DRIDNoStr)
                Next
            End With

            If cApp.UserAction = UserResponseTypes.Cancel Then
                RegionsResp = FunctionResponse.Cancelled
                ActSt.ChangeStatus(FunctionResponse.Cancelled)
                Exit For
            End If
        Next

        If RegionsResp = FunctionResponse.OK Then
            ActSt.Caption = " Rebar Schedule "
            ActSt.ChangeStatus(FunctionResponse.None)
            GenerateRebarSchedule()
            IsRebarGenerated = True
            ActSt.ChangeStatus(FunctionResponse.OK)
            IsDetailed = True
            myHas3DView = False
            Return FunctionResponse.OK
        Else
            IsRebarGenerated = False
            Return FunctionResponse.Cancelled
        End If
        '-------------------------------------------------------------------

    End Function

    ''' <summary>
    ''' Accepting edits rebuilds the bar marks, forces the 3D view to regenerate and discards the
    ''' editing backup.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditing() As FunctionResponse
        '*******************************************************************
        GenerateRebarSchedule()
        myHas3DView = False
        ReDim myBackUpExts(0)
    End Function

    ''' <summary>
    ''' Restores the bar extents saved by GenerateRebarPlanForEditing. The restore runs only if the
    ''' backup covers as many regions as exist now, and the backup is cleared whenever one exists.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
        '************************************************************************
        Dim DRUB As Integer

        If Not myBackUpExts Is Nothing Then
            DRUB = myBackUpExts.GetUpperBound(0)
            If DRUB = myDetRegions.Count Then
                For i = 1 To DRUB
                    For j = 1 To myBackUpExts(i).Count
                        Dim PName As String
                        PName = myBackUpExts(i).Items(j).ParentTag
                        ' Each saved extent's ParentTag encodes where it belongs. Characters 0–2
                        ' give the face ("Top", compared case-insensitively under Option Compare
                        ' Text; anything else means bottom), 3–5 the quad index, 10–12 the peak
                        ' index and 17–19 the bar index. Tags of 21 characters or fewer are
                        ' skipped.
                        If PName <> "" AndAlso PName.Length > 21 Then
                            Dim RSTTop As String = PName.Substring(0, 3)
                            Dim RSeg As Integer = CInt(PName.Substring(3, 3))
                            Dim PeakID As Integer = CInt(PName.Substring(10, 3))
                            Dim BarNoID As Integer = CInt(PName.Substring(17, 3))
                            If RSTTop = "Top" Then
                                myDetRegions.Items(i).TopQuads.Items(RSeg).AstProf.Peaks.Items(PeakID).BarExts.Items(BarNoID) = myBackUpExts(i).Items(j)
                            Else
                                myDetRegions.Items(i).BotQuads.Items(RSeg).AstProf.Peaks.Items(PeakID).BarExts.Items(BarNoID) = myBackUpExts(i).Items(j)
                            End If
                        End If
                    Next
                Next
            End If

            ReDim myBackUpExts(0)
        End If

    End Function


    ''' <summary>
    ''' Builds bar callouts for the plan. Each region's peak bar extents are copied, rotated by
    ''' minus the region angle and moved to the centreline start, then turned into callouts. Opening
    ''' callouts, strip edge lines with width dimensions and, in test mode, quad outlines follow.
    ''' </summary>
    Private Function GenerateRebarPlanView(ByVal inView As cDetBaseView, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As sView2D
        '***************************************************************************************************************************************

        Dim SegID As Integer

        cAppDet.CurrentDetObj = Me

        Dim V2D As New sView2D("Test")
        '!Get the orientation of the strip
        Dim X As Double
        Dim Y As Double
        Dim Angle As Double
        Dim BarCalls As sLineDotCalls
        Dim BarExts As sRebarExtents
        Dim SegCount As Integer
        Dim SegCount2 As Integer
        Dim DetRgMt As sDetailRegionMat
        Dim DrCount As Integer
        Dim LngTxt As Integer


        DrCount = myDetRegions.Count

        For DRIndex = 1 To DrCount
            DetRgMt = myDetRegions(DRIndex)
            X = DetRgMt.CLOrginal.Pt1.X
            Y = DetRgMt.CLOrginal.Pt1.Y
            Angle = -DetRgMt.CLOrginal.AngleDeg
            '!Plot the top bars
            If inAddTopBars Then
                SegCount = DetRgMt.TopQuads.Count
                For SegID = 1 To SegCount
                    SegCount2 = DetRgMt.TopQuads(SegID).AstProf.Peaks.Count
                    For SegCnt2 = 1 To SegCount2
                        ' Callouts are computed once on the stored extents in the local frame and
                        ' again on the transformed copy; only the second result is drawn.
                        DetRgMt.TopQuads(SegID).AstProf.Peaks(SegCnt2).BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Top, DetRgMt.TopQuads(SegID).LayerID)
                        BarExts = DetRgMt.TopQuads(SegID).AstProf.Peaks(SegCnt2).BarExts.Duplicate
                        BarExts.RotateZ(Angle)
                        BarExts.Move(X, Y, 0)
                        BarCalls = BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Top, DetRgMt.TopQuads(SegID).LayerID)


                        ' When both faces are drawn, top bars take the top layer tag; in a
                        ' top-only plan they take the bottom layer tag.
                        If inAddBotBars Then
                            LngTxt = BarCalls.Count
                            For i = 1 To LngTxt
                                BarCalls.Items(i).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                                BarCalls.Items(i).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                            Next

                        Else
                            LngTxt = BarCalls.Count
                            For i = 1 To LngTxt
                                BarCalls.Items(i).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                                BarCalls.Items(i).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                            Next
                        End If
                        V2D.RebarCalls.Add(BarCalls)
                    Next
                Next
            End If
            '!Plot the bottom bars
            If inAddBotBars Then
                SegCount = DetRgMt.BotQuads.Count

                For SegID = 1 To SegCount
                    ' A failure in one bottom segment silently skips the rest of that segment's
                    ' peaks, and the loop moves on to the next segment.
                    Try
                        SegCount2 = DetRgMt.BotQuads(SegID).AstProf.Peaks.Count
                        For SegCnt2 = 1 To SegCount2
                            DetRgMt.BotQuads(SegID).AstProf.Peaks(SegCnt2).BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Bottom, DetRgMt.BotQuads(SegID).LayerID)
                            BarExts = DetRgMt.BotQuads(SegID).AstProf.Peaks(SegCnt2).BarExts.Duplicate


                            BarExts.RotateZ(Angle)
                            BarExts.Move(X, Y, 0)
                            BarCalls = BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Bottom, DetRgMt.BotQuads(SegID).LayerID)



                            LngTxt = BarCalls.Count
                            For i = 1 To LngTxt
                                BarCalls.Items(i).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                                BarCalls.Items(i).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                            Next
                            V2D.RebarCalls.Add(BarCalls)
                        Next
                    Catch ex As Exception

                    End Try

                Next


            End If
        Next
        'Add the openings
        Dim OpenLines As sLines2D
        Dim line As sLineDotCall
        Dim YCount As Integer = mySDObj.Openings.Count
        ' Each opening contributes perimeter lines, and every line gets the fixed callout text
        ' "2-#4" at its midpoint, aligned with the line.
        For ii = 1 To YCount
            OpenLines.Add(mySDObj.Openings(ii).GetPerimeterLines(2, 24))
        Next
        LngTxt = OpenLines.Count
        If LngTxt > 0 Then
            For ii = 1 To LngTxt
                Dim Intpt = OpenLines(ii).GetMidPoint
                Dim Angl = OpenLines(ii).AngleDeg
                line.CallOut = New sCallOut2D("2-#4", Intpt.X, Intpt.Y, 6, 6, Angl)
                line.Lines.Add(New sPolyLine2D(OpenLines(ii)))

                line.Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                line.CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                V2D.RebarCalls.Add(line)
            Next
        End If

        Dim Dist As Double
        Dim NewDim As sDimLine2D
        Dim WidthC As String

        ' Strip edges: the segment centreline is clipped to the largest slab and the first clipped
        ' piece is used. Edge lines at WLeft above and WRight below a local axis of that length
        ' are rotated and moved to the piece's start. Segments whose centreline misses the slab
        ' get no edges.
        For i = 1 To mySDObj.RebarStrips.Count
            Dim StRp As sSDRebarStrip = mySDObj.RebarStrips(i)
            SegCount = StRp.Segments.Count
            For ID = 1 To SegCount
                Dim DrSeg As sSDRebarStripSegment = StRp.Segments(ID)
                Dim DrCL As sLine2D = DrSeg.GetCLine
                Angle = DrCL.AngleDeg
                Dim MPs As sLines2D = myBigPG.GetLinesInside(DrCL)
                LngTxt = MPs.Count
                If LngTxt > 0 Then
                    DrCL = MPs(1)
                    Dist = DrCL.Length

                    Dim DrBL As New sLine2D(0, 0, Dist, 0)
                    Dim DrTL As New sLine2D(0, 0, Dist, 0)

                    DrTL.Pt1.Y = DrSeg.Pt1.WLeft
                    DrTL.Pt2.Y = DrSeg.Pt2.WLeft

                    DrBL.Pt1.Y = -DrSeg.Pt1.WRight
                    DrBL.Pt2.Y = -DrSeg.Pt2.WRight

                    DrTL.DisplayTag = RCDetViewItems.RebarStripOL.ToString
                    DrBL.DisplayTag = RCDetViewItems.RebarStripOL.ToString

                    DrTL.Rotate(-Angle)
                    DrBL.Rotate(-Angle)

                    DrTL.Move(DrCL.Pt1.X, DrCL.Pt1.Y)
                    DrBL.Move(DrCL.Pt1.X, DrCL.Pt1.Y)

                    V2D.Lines.Add(DrTL)
                    V2D.Lines.Add(DrBL)

                    Dim YDisp As Double = 18
                    ' Column strips get two dimensions, one per half width; other strips get one
                    ' dimension for the total. With WLeft 60 and WRight 40, a column strip shows
                    ' 40 and 60 and any other strip shows 100. Dimensions sit 18 off the axis at
                    ' the clipped line's end and use the first point's widths.
                    If mySDObj.RebarStrips(i).DesignType = SlabRegionTypes.ColStrip Then
                        WidthC = cApp.WorkUnits.ConvertUnitAndFormatNumber(DrSeg.Pt1.WRight, DataTypes.Length)
                        NewDim = New sDimLine2D(WidthC, YDisp, -DrSeg.Pt1.WRight, YDisp, 0)
                        NewDim.Rotate(-Angle)
                        NewDim.Move(DrCL.Pt2.X, DrCL.Pt2.Y)
                        NewDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        V2D.DimLines.Add(NewDim)
                        '******************************************************************************************
                        WidthC = cApp.WorkUnits.ConvertUnitAndFormatNumber(DrSeg.Pt1.WLeft, DataTypes.Length)
                        NewDim = New sDimLine2D(WidthC, YDisp, 0, YDisp, DrSeg.Pt1.WLeft)
                        NewDim.Rotate(-Angle)
                        NewDim.Move(DrCL.Pt2.X, DrCL.Pt2.Y)
                        NewDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        V2D.DimLines.Add(NewDim)

                    Else
                        WidthC = cApp.WorkUnits.ConvertUnitAndFormatNumber(DrSeg.Pt1.WRight + DrSeg.Pt1.WLeft, DataTypes.Length)
                        NewDim = New sDimLine2D(WidthC, YDisp, -DrSeg.Pt1.WRight, YDisp, DrSeg.Pt1.WLeft)
                        NewDim.Rotate(-Angle)
                        NewDim.Move(DrCL.Pt2.X, DrCL.Pt2.Y)
                        NewDim.DisplayTag = RCDetViewItems.RebarStripDim.ToString
                        V2D.DimLines.Add(NewDim)
                    End If

                End If
            Next
        Next
        '&+ For testing, mark the rebar trapiziods 
        If cApp.ForTesting Then
            ' Test mode draws each quad shrunk by 6, with a label such as "(Caption-T2)" or
            ' "(Caption-B2)" at its centroid.
            For I = 1 To myDetRegions.Count
                Dim DRCent As sPoint2D
                DRCent = myDetRegions(I).CLOrginal.Pt1


                Dim DrAngle As Double = myDetRegions(I).CLOrginal.AngleDeg
                Dim PtR As sPoint2D
                Dim avPg As sPolygon2D
                Dim AnnTxt As String
                Dim RNo As sTextBox

                If inAddTopBars Then
                    For ii = 1 To myDetRegions(I).TopQuads.Count
                        PtR = myDetRegions(I).TopQuads(ii).CLine.Pt1
                        avPg = myDetRegions(I).TopQuads(ii).Quad.Duplicate
                        avPg.Expand(-6)
                        avPg.Rotate(-DrAngle)
                        avPg.Move(DRCent.X, DRCent.Y)
                        avPg.DisplayTag = RCDetViewItems.RebarStripQuadOL.ToString
                        V2D.Areas.Add(avPg)

                        AnnTxt = "(" & myDetRegions(I).Caption & "-T" & ii.ToString & ")"
                        PtR = avPg.Centroid

                        RNo = New sTextBox(AnnTxt, PtR, DrAngle)
                        RNo.DisplayTag = RCDetViewItems.RebarStripQuadNo.ToString

                        V2D.Annotations.Add(RNo)

                    Next
                End If
                If inAddBotBars Then
                    For ii = 1 To myDetRegions(I).BotQuads.Count
                        PtR = myDetRegions(I).BotQuads(ii).CLine.Pt1
                        avPg = myDetRegions(I).BotQuads(ii).Quad.Duplicate
                        avPg.Expand(-6)
                        avPg.Rotate(-DrAngle)
                        avPg.Move(DRCent.X, DRCent.Y)
                        avPg.DisplayTag = RCDetViewItems.RebarStripQuadOL.ToString
                        V2D.Areas.Add(avPg)
                        AnnTxt = "(" & myDetRegions(I).Caption & "-B" & ii.ToString & ")"
                        PtR = avPg.Centroid
                        RNo = New sTextBox(AnnTxt, PtR, DrAngle)
                        RNo.DisplayTag = RCDetViewItems.RebarStripQuadNo.ToString
                        V2D.Annotations.Add(RNo)


                    Next
                End If

            Next
        End If
        Return V2D

    End Function


    ''' <summary>
    ''' Draws every generated bar centreline instead of callouts: each quad's bar lines are copied,
    ''' rotated and moved into plan position. Top bars take the top layer tag only when bottom bars
    ''' are also drawn.
    ''' </summary>
    Private Function GenerateAllRebarView(ByVal inView As cDetBaseView, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As sView2D
        '***************************************************************************************************************************************

        Dim V2D As New sView2D("Test")
        '!Get the orientation of the strip
        Dim rd As sDetailRegionMat

        For DRID = 1 To myDetRegions.Count
            rd = myDetRegions(DRID)
            Dim X As Double = rd.CLOrginal.Pt1.X
            Dim Y As Double = rd.CLOrginal.Pt1.Y
            Dim Angle As Double = -rd.CLOrginal.AngleDeg

            '^Plot the top bars
            If inAddTopBars Then
                For SegID = 1 To rd.TopQuads.Count
                    Dim BarClines As sRebarShapeClines = rd.TopQuads(SegID).BarLines.Duplicate

                    BarClines.Rotate(Angle)
                    BarClines.Move(X, Y)

                    If inAddBotBars Then
                        BarClines.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                    Else
                        BarClines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    End If
                    V2D.Lines.Add(BarClines.GetLines)
                Next
            End If
            '^Plot the bottom bars
            If inAddBotBars Then
                For SegID = 1 To rd.BotQuads.Count
                    Dim BarClines As sRebarShapeClines = rd.BotQuads(SegID).BarLines.Duplicate

                    BarClines.Rotate(Angle)
                    BarClines.Move(X, Y)

                    BarClines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    V2D.Lines.Add(BarClines.GetLines)
                Next
            End If

        Next

        Return V2D
    End Function

    ''' <summary>
    ''' Adds bar callouts for a section cut. Each quad's bar lines are moved into plan position in
    ''' place and intersected with the cut for elevation callouts, and for cross-section dots when
    ''' ShowXSBarsInSection is on; the lines are then moved back. Positive offsets for the top and
    ''' negative ones for the bottom put the callouts on opposite sides.
    ''' </summary>
    Private Function GenerateRebarSectionView(ByVal inView As cDetBaseView, ByVal inLine As sLine2D) As sView2D
        '******************************************************************************************************
        Dim SegID As Integer
        Dim SegID2 As Integer
        Dim DRID As Integer
        ' Makes only the first zero dimension in the whole section read "(0 - Typ.)". Every later
        ' zero dimension is blanked, across top and bottom and both kinds of callout.
        Dim SlabvInstr As Integer = 0

        cAppDet.CurrentDetObj = Me

        Dim V2D As New sView2D("Test")

        DRID = myDetRegions.Count

        Dim SideReg As sDetailRegionMat

        Dim TwoLayers As Boolean = myDetPref.ShowTwoLayersInXS
        For Jj = 1 To DRID
            SideReg = myDetRegions(Jj)
            Dim X As Double = SideReg.CLOrginal.Pt1.X
            Dim Y As Double = SideReg.CLOrginal.Pt1.Y
            Dim Angle As Double = -SideReg.CLOrginal.AngleDeg

            For SegID = 1 To SideReg.TopQuads.Count
                ' The rotate-then-move here and the move-back-then-rotate-back below must stay
                ' paired in this order. The quads are changed in place, and later routines expect
                ' them in the local frame.
                SideReg.TopQuads(SegID).BarLines.Rotate(Angle)
                SideReg.TopQuads(SegID).BarLines.Move(X, Y)

                Dim BarCallsInEle As sLineDotCalls = SideReg.TopQuads(SegID).GetBarCallsInElevation(inLine, 12, 0.2, 6, 4, SideReg.CLOrginal, TwoLayers)
                For SegID2 = 1 To BarCallsInEle.Count
                    BarCallsInEle.Items(SegID2).Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
                    BarCallsInEle.Items(SegID2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString
                    Dim LDLt As Integer = BarCallsInEle.Items(SegID2).DimLines.Count
                    For lx = 1 To LDLt
                        If BarCallsInEle.Items(SegID2).DimLines(lx).Caption = "0" Then
                            If SlabvInstr = 0 Then
                                SlabvInstr = 1
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).Caption = "(0 - Typ.)"
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).DispTag = RCDetViewItems.SlabXSDim.ToString
                            Else
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).Caption = ""
                            End If
                        End If
                    Next
                Next
                ' Duplicates are removed only after the captions have been adjusted.
                BarCallsInEle.RemoveDuplicates()

                V2D.RebarCalls.Add(BarCallsInEle)
                If cAppDet.PrefMain.Memb.Slab.ShowXSBarsInSection Then
                    Dim BarCallsInCS As sLineDotCalls = SideReg.TopQuads(SegID).GetBarCallsInSection(inLine, 9)

                    For SegID2 = 1 To BarCallsInCS.Count
                        BarCallsInCS.Items(SegID2).Dots.AssignDispTag(RCDetViewItems.RebarSlabXSXs.ToString)
                        BarCallsInCS.Items(SegID2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString
                        Dim LDLt As Integer = BarCallsInCS.Items(SegID2).DimLines.Count
                        For lx = 1 To LDLt
                            If BarCallsInCS.Items(SegID2).DimLines(lx).Caption = "0" Then
                                If SlabvInstr = 0 Then
                                    SlabvInstr = 1
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).Caption = "(0 - Typ.)"
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).DispTag = RCDetViewItems.SlabXSDim.ToString
                                Else
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).Caption = ""
                                End If
                            End If
                        Next
                    Next
                    BarCallsInCS.RemoveDuplicates()
                    V2D.RebarCalls.Add(BarCallsInCS)
                End If

                SideReg.TopQuads(SegID).BarLines.Move(-X, -Y)
                SideReg.TopQuads(SegID).BarLines.Rotate(-Angle)
            Next

            For SegID = 1 To SideReg.BotQuads.Count
                SideReg.BotQuads(SegID).BarLines.Rotate(Angle)
                SideReg.BotQuads(SegID).BarLines.Move(X, Y)

                Dim BarCallsInEle As sLineDotCalls = SideReg.BotQuads(SegID).GetBarCallsInElevation(inLine, 12, 0.2, 6, -4, SideReg.CLOrginal, TwoLayers)
                For SegID2 = 1 To BarCallsInEle.Count
                    BarCallsInEle.Items(SegID2).Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
                    BarCallsInEle.Items(SegID2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString
                    Dim LDLt As Integer = BarCallsInEle.Items(SegID2).DimLines.Count

                    For lx = 1 To LDLt
                        If BarCallsInEle.Items(SegID2).DimLines(lx).Caption = "0" Then

                            If SlabvInstr = 0 Then
                                SlabvInstr = 1
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).Caption = "(0 - Typ.)"
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).DispTag = RCDetViewItems.SlabXSDim.ToString
                            Else
                                BarCallsInEle.Items(SegID2).DimLines.DimLines(lx).Caption = ""
                            End If
                        End If
                    Next

                Next
                BarCallsInEle.RemoveDuplicates()
                V2D.RebarCalls.Add(BarCallsInEle)
                If cAppDet.PrefMain.Memb.Slab.ShowXSBarsInSection Then
                    Dim BarCallsInCS As sLineDotCalls = SideReg.BotQuads(SegID).GetBarCallsInSection(inLine, -9)

                    For SegID2 = 1 To BarCallsInCS.Count
                        BarCallsInCS.Items(SegID2).Dots.AssignDispTag(RCDetViewItems.RebarSlabXSXs.ToString)
                        BarCallsInCS.Items(SegID2).CallOut.DispTag = RCDetViewItems.RebarSlabXSCall.ToString
                        Dim LDLt As Integer = BarCallsInCS.Items(SegID2).DimLines.Count

                        For lx = 1 To LDLt
                            If BarCallsInCS.Items(SegID2).DimLines(lx).Caption = "0" Then
                                If SlabvInstr = 0 Then
                                    SlabvInstr = 1
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).Caption = "(0 - Typ.)"
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).DispTag = RCDetViewItems.SlabXSDim.ToString
                                Else
                                    BarCallsInCS.Items(SegID2).DimLines.DimLines(lx).Caption = ""
                                End If
                            End If
                        Next

                    Next
                    BarCallsInCS.RemoveDuplicates()
                    V2D.RebarCalls.Add(BarCallsInCS)
                End If

                SideReg.BotQuads(SegID).BarLines.Move(-X, -Y)
                SideReg.BotQuads(SegID).BarLines.Rotate(-Angle)
            Next
        Next
        Return V2D
    End Function

    ''' <summary>
    ''' Builds one detail region from a strip segment: outline, centreline, the slab portion under
    ''' the outline, top and bottom steel profiles, and the columns whose centres lie inside. The
    ''' region is then moved by minus the centreline start and rotated by the centreline angle, so
    ''' the centreline runs along the local X axis from the origin. Level planes are copied into the
    ''' same frame before the meshes, quads and bars are generated.
    ''' </summary>
    Private Function GenDetailRegion(ByVal inStrip As sSDRebarStripSegment, ByVal inStrType As SlabRegionTypes, ByVal inLayerID As RebarStripLayerTypes, ByVal inCovT As Double, ByVal inCovB As Double, ByVal inCap As String) As sDetailRegionMat
        '****************************************************************************************************

        Dim rd As New sDetailRegionMat With {.DetObj = Me, .OLine = inStrip.Outline.Duplicate, .RegionType = inStrType, .LayerID = inLayerID,
            .Caption = inCap}

        'Check the direction

        rd.CLOrginal.Pt1 = New sPoint2D(inStrip.Pt1.X, inStrip.Pt1.Y)
        rd.CLOrginal.Pt2 = New sPoint2D(inStrip.Pt2.X, inStrip.Pt2.Y)
        rd.CLine = rd.CLOrginal
        Dim CLLength As Double = rd.CLOrginal.Length
        Dim InvDX As Double = -rd.CLOrginal.Pt1.X
        Dim InvDy As Double = -rd.CLOrginal.Pt1.Y
        Dim Angle As Double = rd.CLOrginal.AngleDeg
        ' The slab portion is extracted while the region is still in plan coordinates.
        rd.SlabPart = mySDObj.ExtractPortion(rd.OLine, rd.CLine)

        rd.TopProf = inStrip.RebarPoints.GetTopAstProfile
        rd.BotProf = inStrip.RebarPoints.GetBotAstProfile

        '^Collect the columns for this detailregions
        For ColID = 1 To mySDObj.Columns.Count
            If rd.OLine.CheckPointInside(mySDObj.Columns(ColID).Center) = True Then rd.Cols.Add(mySDObj.Columns(ColID).Duplicate)
        Next

        Dim AddOutlineForZOffset As Boolean = cAppDet.PrefMain.Memb.Slab.AddOutlineForZOffset
        Dim PPt As sPoint2D = rd.CLOrginal.Pt1
        PPt.Rotate(Angle)
        rd.Move(InvDX, InvDy)
        rd.Rotate(Angle)

        'Seperate the polygons for different elevation
        If myZPlanes Is Nothing Then
            ' Level planes are built here if no plan view has created them yet.
            Dim PGs As sPolygons2D = GetPlanPolygons(AddOutlineForZOffset)
            SeperatePolygonsByZOffset(PGs)
        End If

        Dim PlanCount As Integer = myZPlanes.GetUpperBound(0)

        Dim DrPlanes(PlanCount) As sObjectsAtZPlane
        Dim Elev(PlanCount) As Double

        For k = 1 To PlanCount
            DrPlanes(k) = myZPlanes(k).Duplicate
            DrPlanes(k).Move(InvDX, InvDy)
            DrPlanes(k).Rotate(Angle)
            Elev(k) = DrPlanes(k).ZLevel
        Next

        rd.TopProf.AlignWithOrigin()
        rd.BotProf.AlignWithOrigin()
        ' The mesh spacing is a twentieth of the centreline length and the merge tolerance a
        ' thousandth, so a length of 400 gives 20 and 0.4. The global tolerance is put back after
        ' the bars are made.
        Dim ElePoints As Double = CLLength / 20
        Dim OldToler As Double = cApp.Tol.PointMerge
        cApp.Tol.PointMerge = CLLength / 1000
        rd.TopPgs = rd.SlabPart.GetTopSurfaceStripMesh(ElePoints, Elev)
        rd.BotPgs = rd.SlabPart.GetBotSurfaceStripMesh(ElePoints, Elev)
        ' Quads use the minimum sizes from the detailing tolerances and the strip covers. Bars
        ' need the quads, and bar lines need the bars.
        rd.GenerateDetQuads(myDetTol.MinQuadW, myDetTol.MinQuadH, inCovT, inCovB, DrPlanes)
        rd.GenerateRebars()
        For ID = 1 To rd.TopQuads.Count
            rd.TopQuads.Items(ID).GenerateAllBarsAsLines()
        Next
        For ID = 1 To rd.BotQuads.Count
            rd.BotQuads.Items(ID).GenerateAllBarsAsLines()
        Next

        cApp.Tol.PointMerge = OldToler


        Return rd
    End Function

    ''' <summary>
    ''' Rebuilds bar marks from scratch. After InitializeRebarSchedule, every bar extent in every
    ''' peak of every top quad, then every bottom quad, is marked against the parent object, with
    ''' the group number restarting at 1 for each peak. A failing assignment is ignored and the loop
    ''' continues.
    ''' </summary>
    Private Function GenerateRebarSchedule() As FunctionResponse
        '*******************************************************************************************
        Dim DRCount As Integer
        Dim DrReg As sDetailRegionMat
        Dim DrID As Integer

        Dim Quadid As Integer
        Dim RebarID As Integer
        Dim BarExtEr As sRebarExtents
        Dim RebarID2 As Integer
        Dim GrpNo As Integer
        Dim CurDetObj As cDetailedObject

        DRCount = myDetRegions.Count
        InitializeRebarSchedule()

        For DrID = 1 To DRCount
            DrReg = myDetRegions(DrID)
            CurDetObj = Parent

            '^FInd out the top quads
            Dim dtqd As sDetailTrapezoid
            For Quadid = 1 To DrReg.TopQuads.Count
                dtqd = DrReg.TopQuads(Quadid)
                For RebarID = 1 To dtqd.AstProf.Peaks.Count
                    Dim BarPts As sSDAstPeak = dtqd.AstProf.Peaks(RebarID)
                    BarExtEr = BarPts.BarExts
                    GrpNo = 1
                    For RebarID2 = 1 To BarExtEr.Count
                        Try
                            BarExtEr(RebarID2).AssignBarMark(CurDetObj, GrpNo)
                        Catch ex As Exception
                        End Try
                    Next
                Next
            Next

            For Quadid = 1 To DrReg.BotQuads.Count
                dtqd = DrReg.BotQuads(Quadid)
                For RebarID = 1 To dtqd.AstProf.Peaks.Count
                    Dim BarPts As sSDAstPeak = dtqd.AstProf.Peaks(RebarID)
                    BarExtEr = BarPts.BarExts
                    GrpNo = 1
                    For RebarID2 = 1 To BarExtEr.Count
                        Try
                            BarExtEr(RebarID2).AssignBarMark(CurDetObj, GrpNo)
                        Catch ex As Exception
                        End Try
                    Next
                Next
            Next
        Next

        Return FunctionResponse.OK
    End Function


    ''' <summary>
    ''' Tension development length, computed as the code's basic length times its modification
    ''' factor, for uncoated bars with Light set False.
    ''' </summary>
    Public Function ComputeDevLength(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double, ByVal inLoc As RebarLocations) As Double
        '********************************************************************************************************************************
        Dim Coat As RebarCoatingForLd = RebarCoatingForLd.None
        Dim Light As Boolean = False
        Return cApp.DesignCodeRC.DevelopmentLengthInTensionBasic(inDb, inCC) * cApp.DesignCodeRC.DevLengthInTensionMidfier(inDb, inCov, inCC, inLoc, Coat, Light)
    End Function

    ''' <summary>
    ''' Support minimum steel is B*D/200; for example, 12 by 8 gives 0.48. The support location does
    ''' not change the result.
    ''' </summary>
    Private Function MinAstAtSupport(ByVal inSuppLoc As AstPeakLocationTypes, ByVal inB As Double, ByVal inD As Double) As Double
        '*******************************************************************************************************************************
        Return inB * inD / 200
    End Function

    ''' <summary>
    ''' Pairs current regions with earlier ones whose original centrelines match, and lets each
    ''' current region synchronise with its match. Regions without a match stay as generated.
    ''' </summary>
    Public Function SynchoriseRebarRegions(ByVal inPrevRegs As sDetailRegionsMat) As FunctionResponse
        '*****************************************************************************************************
        Dim RegCount As Integer
        Dim PrevRegCount As Integer

        Dim RegID As Integer
        Dim PrevID As Integer

        RegCount = myDetRegions.Count
        PrevRegCount = inPrevRegs.Count
        For RegID = 1 To RegCount
            For PrevID = 1 To PrevRegCount
                If cApp.CompareObjectsMatch(myDetRegions.Items(RegID).CLOrginal, inPrevRegs.Items(PrevID).CLOrginal, False) Then
                    myDetRegions.Items(RegID).SynchoriseWithPrevious(inPrevRegs.Items(PrevID))

                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Table-type views copy the first parent view of the same type. If no such view exists, inView
    ''' is left unchanged.
    ''' </summary>
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        '******************************************************************************************
        Dim Parent As cDetailedObject
        Dim VsCount As Integer
        Dim VsIndex As Integer
        Dim SchedView As cGrView2D

        Parent = Me.Parent
        VsCount = Parent.BaseViews.Count - 1

        For VsIndex = 0 To VsCount
            If Parent.BaseViews(VsIndex).ViewType = inView.ViewType Then
                With Parent.BaseViews(VsIndex)
                    SchedView = Parent.GetNewViewCopy(.IDName, .Caption)
                End With
                inView.View2D = SchedView.View2D
                GenerateRebarTableView = FunctionResponse.OK
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Uses the same lookup as GenerateRebarTableView.
    ''' </summary>
    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        '********************************************************************************************
        Dim Parent As cDetailedObject
        Dim VsCount As Integer
        Dim VsIndex As Integer
        Dim SchedView As cGrView2D

        Parent = Me.Parent
        VsCount = Parent.BaseViews.Count - 1

        For VsIndex = 0 To VsCount
            If Parent.BaseViews(VsIndex).ViewType = inView.ViewType Then
                With Parent.BaseViews(VsIndex)
                    SchedView = Parent.GetNewViewCopy(.IDName, .Caption)
                End With
                inView.View2D = SchedView.View2D
                GenerateRebarScheduleView = FunctionResponse.OK
                Exit For
            End If
        Next


    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse

        '*****************

    End Function

    ''' <summary>
    ''' Prepares interactive editing. It builds a standalone plan with outlines, bar callouts and
    ''' one selectable outline per region, stores it as myEditingView, and backs up every peak's bar
    ''' extents per region into myBackUpExts in case editing is cancelled. The outlines come from
    ''' the cached plan geometry when it is present.
    ''' </summary>
    Public Overrides Function GenerateRebarPlanForEditing() As FunctionResponse
        '***********************************************************************
        Dim NSchView As sView2D
        Dim Temp As FunctionResponse

        Dim WBLine As sLine3D
        Dim WBDir As sPoint3D
        Dim ScaleY As Double
        Dim Scale As Double
        mySDObj.ComputeBounds()

        MemberType = MemberTypes.Mat

        Dim Bnds As sBounds3D = New sBounds3D(0, 0, 0, 0, 0, 0) 'Empty bounds

        Scale = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        ScaleY = Scale
        Dim EditView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Reinforcement Plan", MemberDetViewTypes.Plan, Scale, ScaleY, Bnds, Me, WBLine, WBDir, "")

        ' Adds the combined top and bottom callouts to the plan.
        Temp = GeneratePlanView(EditView)
        Temp = AddRebarsToPlanView(EditView, False, True, True)

        '************************************************************
        '^Plan View with the strip outlines


        NSchView = AddRebearRegionsToPlanView(EditView)
        EditView.AddToView2D(NSchView)
        EditView.FinalizeView2D()

        myEditingView = New cGrView2D
        myEditingView.IsCurrent = True
        myEditingView.View2D = EditView.View2D
        myEditingView.View2D.AssignDrawPropertiesFromViewOpts()
        myEditingView.View2D.AssignTextPropertiesFromViewOpts()
        ' ProjectedBounds takes the extents of the editing view.
        ProjectedBounds = myEditingView.View2D.Bounds
        '^Fill the back of the values

        Dim DrCount As Integer
        Dim DrIndex As Integer
        Dim DqIndex As Integer
        Dim DQ2D As Integer
        Dim DrReg As sDetailRegionMat
        Dim DQ As sDetailTrapezoid

        DrCount = myDetRegions.Count
        ' The backup holds one list per region, top-quad peaks first and then bottom. The cancel
        ' path finds each extent by its ParentTag rather than by its position.
        ReDim myBackUpExts(DrCount)
        For DrIndex = 1 To DrCount
            DrReg = myDetRegions(DrIndex)
            For DqIndex = 1 To DrReg.TopQuads.Count
                DrReg = myDetRegions(DrIndex)
                DQ = DrReg.TopQuads(DqIndex)
                For DQ2D = 1 To DQ.AstProf.Peaks.Count
                    myBackUpExts(DrIndex).Add(DQ.AstProf.Peaks(DQ2D).BarExts)
                Next

            Next
            DrReg = myDetRegions(DrIndex)
            For DqIndex = 1 To DrReg.BotQuads.Count
                DrReg = myDetRegions(DrIndex)
                DQ = DrReg.BotQuads(DqIndex)
                For DQ2D = 1 To DQ.AstProf.Peaks.Count
                    myBackUpExts(DrIndex).Add(DQ.AstProf.Peaks(DQ2D).BarExts)
                Next
            Next
        Next

        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Creates one selectable area per region: the outline is shrunk by 12, rotated and moved into
    ''' plan position, and named "DR" plus a three-digit index, so region 7 is "DR007". Areas are
    ''' tagged by strip layer, and unknown layers go to layer A. SelectAtPoint relies on this
    ''' naming.
    ''' </summary>
    Private Function AddRebearRegionsToPlanView(ByVal inView As cDetBaseView) As sView2D
        '****************************************************************************************
        Dim DrCount As Integer
        Dim DrIndex As Integer

        Dim V2D As New sView2D("Test")

        DrCount = myDetRegions.Count
        Dim DrReg As sDetailRegionMat
        For DrIndex = 1 To DrCount
            DrReg = myDetRegions(DrIndex)
            Dim NewOLine As sPolygon2D = DrReg.OLine.Duplicate

            Dim DrAngle As Double = DrReg.CLOrginal.AngleDeg
            NewOLine.ClosePolygon()

            NewOLine.Expand(-12)
            NewOLine.Rotate(-DrAngle)
            NewOLine.IDName = "DR" & Format(DrIndex, "00#")
            NewOLine.Move(DrReg.CLOrginal.Pt1.X, DrReg.CLOrginal.Pt1.Y)
            Dim Layer As String
            Select Case DrReg.LayerID
                Case RebarStripLayerTypes.StripA
                    Layer = RCDetViewItems.RebarStripsA.ToString
                Case RebarStripLayerTypes.StripB
                    Layer = RCDetViewItems.RebarStripsB.ToString
                Case Else
                    Layer = RCDetViewItems.RebarStripsA.ToString
            End Select

            NewOLine.DispTag = Layer

            V2D.Areas.Add(NewOLine)
        Next

        '&+ Add the Reforcement region to plan view
        Return V2D
    End Function

    Public Overrides ReadOnly Property CurrentDetRegion() As cDetRegionSlab
        Get
            Return myCurrDetRegion
        End Get
    End Property

    ''' <summary>
    ''' Draws the editing view with the current view options, then the dashed highlight of the
    ''' picked region when there is one.
    ''' </summary>
    Public Overrides Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        '***********************************************************************************************************************************

        myEditingView.AssignViewPropsFromViewOpts()
        myEditingView.Draw2D(inPaper, inViewer)

        If myCurrDetRegOL.DispTag = "OK" Then
            myCurrDetRegOL.Draw2D(inPaper, inViewer)
        End If


    End Function

    ''' <summary>
    ''' Hit-tests the editing view's region outlines in order and picks the first visible one that
    ''' contains the point. Only 5-character names starting "DR" count, so regions up to 999 can be
    ''' selected. A pick stores a highlight copy shrunk by a tenth of its smaller side (200 by 80
    ''' shrinks by 8) and wraps the matching region in myCurrDetRegion. The result is False when
    ''' nothing is hit.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        '******************************************************************************************
        Dim DrID As String
        Dim DrNo As Integer
        Dim ii As Integer

        myCurrDetRegion = Nothing
        myCurrDetRegOL.DispTag = ""
        With myEditingView.View2D
            For ii = 1 To .Areas.Count
                DrID = .Areas(ii).IDName
                If DrID <> "" AndAlso DrID.Length = 5 AndAlso DrID.Substring(0, 2) = "DR" Then
                    DrNo = CInt(DrID.Substring(2, 3))

                    Dim DrAr As sPolygon2D = .Areas(ii)
                    If cApp.GetViewOptionVisible(DrAr.DispTag) Then

                        If DrAr.SelectAtPoint(inX, inY) Then

                            Dim Bnd As New sBounds2D(0)
                            myCurrDetRegOL = DrAr.Duplicate
                            myCurrDetRegOL.DispTag = "OK"
                            myCurrDetRegOL.DrawProps = New sDrawProperties(System.Drawing.Color.Blue, 2)
                            myCurrDetRegOL.DrawProps.LineStyle = System.Drawing.Drawing2D.DashStyle.Dash
                            myCurrDetRegOL.UpdateBounds(Bnd)

                            ' The shrink keeps the dashed highlight inside the drawn outline.
                            Dim Expand As Double = Math.Min(Bnd.Width, Bnd.Height) / 10
                            myCurrDetRegOL.Expand(-Expand)
                            Selected = True
                            myCurrDetRegion = New cDetRegionMat(myDetRegions(DrNo), Me)
                            myCurrDetRegion.Caption = "Strip-" & DrNo.ToString
                            Return True
                        End If
                    End If
                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' Passes the flag on to the picked region and hides the highlight on deselect. When no region
    ''' is picked, the resulting exception is swallowed and only the base flag changes.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Return MyBase.Selected
        End Get
        Set(ByVal value As Boolean)
            Try
                myCurrDetRegion.Selected = value
                If value = False Then
                    myCurrDetRegOL.DispTag = ""
                End If
            Catch ex As Exception

            End Try
            MyBase.Selected = value
        End Set
    End Property
    '|*********************************************************************************************************************

    Protected Overrides Sub WriteLocalObjectsToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        '***************************************************************************************************
        mySDObj.WriteToXML(inFile, inTabs, "SDSlabObject")

        ' The model is written before the regions; the reader matches each block by its tag.
        myDetRegions.XMLTag = "DetailRegionsMat"
        myDetRegions.WriteToXML(inFile, inTabs)

    End Sub

    ''' <summary>
    ''' Reads tagged blocks until the end tag. Loading the regions also fills myOldDetRegions with
    ''' the same items, which is the baseline for ApplyEditedRebarsToCurrent. Reaching the end tag
    ''' resets the member type and preferences and sets IsRebarGenerated to False.
    ''' </summary>
    Protected Overrides Sub ReadLocalObjectsFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        '*******************************************************************************************************
        Dim DRCount As Integer
        Dim CurTag As String
        Dim JJ As Integer

        Do Until inFile.EOF
            inFile.ReadNextLine()
            CurTag = inFile.TagText
            Select Case CurTag
                Case "SDSlabObject"
                    mySDObj.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "DetailRegionsMat"
                    myDetRegions.ReadFromXML(inFile, inFile.TagTextEnd)
                    DRCount = myDetRegions.Count
                    myOldDetRegions = New sDetailRegionsMat(DRCount)
                    For JJ = 1 To DRCount
                        myOldDetRegions.Items(JJ) = myDetRegions.Items(JJ)
                    Next

                Case inEndTag, "/" & XMLTag
                    MemberType = MemberTypes.Mat
                    IsRebarGenerated = False
                    myDetPref = cAppDet.PrefMain.Memb.Slab

                    Exit Sub
            End Select
        Loop

    End Sub


    ''' <summary>
    ''' Regions as read from file; ApplyEditedRebarsToCurrent synchronises the current regions
    ''' against them.
    ''' </summary>
    Private myOldDetRegions As sDetailRegionsMat
    ''' <summary>
    ''' Synchronises with the loaded regions and rebuilds the bar marks; always reports OK.
    ''' </summary>
    Public Overrides Function ApplyEditedRebarsToCurrent() As FunctionResponse
        '***********************************************************************
        Dim Temp As FunctionResponse
        Temp = SynchoriseRebarRegions(myOldDetRegions)
        Temp = GenerateRebarSchedule()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The 3D cage is built once and not again until GenerateRebars or UpdateRebarsAfterEditing
    ''' clears myHas3DView.
    ''' </summary>
    Public Overrides Function GenerateRebarCage() As FunctionResponse
        '*************************************************************
        Dim Temp As FunctionResponse

        If Not myHas3DView Then
            Temp = Generate3DView()
        End If
    End Function

    ''' <summary>
    ''' Returns the rebars of the global mesh filled by Generate3DView, so GenerateRebarCage must
    ''' have run first.
    ''' </summary>
    Public Overrides Function GetRebarCage() As sRebarPlines3D
        '***************************************************************
        Return myMeshGlobal.Rebars
    End Function

    Public Overrides Function GetConcreteSurfaces() As sGMAreas
        '*************************************************************************************************
        Return myMeshGlobal.Quads
    End Function

    ''' <summary>
    ''' Rebuilds the local mesh from every bar polyline, after which Transform adds it to the global
    ''' mesh.
    ''' </summary>
    Private Function Generate3DView() As FunctionResponse
        '*************************************************
        Dim PLS As sRebarPlines3D



        Dim msg As String = RCDetViewItems.RebarSlabPlanTop.ToString
        PLS = GetPlinesFromAllRebars()

        myMeshLocal.Initialize()
        myMeshLocal.AddRebars(PLS.Items)

        Transform() 'Change color and add to Global mesh

        myHas3DView = True
    End Function

    ''' <summary>
    ''' Converts every quad's bar lines into 3D polylines in plan position, tagged as top or bottom
    ''' bars with their strip IDs. Capacity is 200 per region, and PlID counts the entries actually
    ''' written; the array is trimmed to that count and scaled by my3DModelScale when the scale is
    ''' not 1.
    ''' </summary>
    Private Function GetPlinesFromAllRebars() As sRebarPlines3D
        '*******************************************************

        Dim DrID As Integer
        Dim DqID As Integer
        Dim PlCount As Integer

        Dim DrReg As sDetailRegionMat
        Dim AddTopBars As Boolean = True
        Dim AddBotBars As Boolean = True

        Dim LngT As Integer = myDetRegions.Count
        Dim MaxLen As Integer = LngT * 200
        Dim Pls As New sRebarPlines3D(MaxLen)

        Dim DrQuad As sDetailTrapezoid

        Dim PlID As Integer = 0
        For DrID = 1 To LngT
            DrReg = myDetRegions(DrID)
            Dim X As Double = DrReg.CLOrginal.Pt1.X
            Dim Y As Double = DrReg.CLOrginal.Pt1.Y
            Dim Angle As Double = -DrReg.CLOrginal.AngleDeg
            If AddTopBars Then
                'Plot the top bars
                PlCount = DrReg.TopQuads.Count
                For DqID = 1 To PlCount
                    DrQuad = DrReg.TopQuads(DqID)
                    Dim BarClines As sRebarShapeClines = DrQuad.BarLines.Duplicate

                    BarClines.Rotate(Angle)
                    BarClines.Move(X, Y)
                    BarClines.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                    BarClines.AddToRebar3DPlines(Pls, PlID, Rebar3DLocation.TopBar, Rebar3DMemberType.SlabStrip, DrReg.StripID, DrReg.StripModelID)

                Next
            End If
            If AddBotBars Then
                'Plot the bottom bars
                PlCount = DrReg.BotQuads.Count
                For DqID = 1 To PlCount
                    DrQuad = DrReg.BotQuads(DqID)
                    Dim BarClines As sRebarShapeClines = DrQuad.BarLines.Duplicate

                    BarClines.Rotate(Angle)
                    BarClines.Move(X, Y)

                    BarClines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                    BarClines.AddToRebar3DPlines(Pls, PlID, Rebar3DLocation.BotBar, Rebar3DMemberType.SlabStrip, DrReg.StripID, DrReg.StripModelID)

                Next
            End If

        Next

        ReDim Preserve Pls.Items(PlID)

        '^Roate the plines for the correct angle
        Dim iSc As Double = my3DModelScale
        If iSc <> 1 Then
            Pls.Scale(iSc, iSc, iSc)
        End If

        Return Pls
    End Function


    ''' <summary>
    ''' Builds the concrete faces for 3D. Each level's polygons become a net strip mesh of
    ''' horizontal areas at that level. Edges are then kept only where they do not fall inside a
    ''' polygon shrunk by 2, which leaves the free outer and opening edges. Each kept edge becomes a
    ''' vertical face from its level to the nearest other level containing it, or to 0 if there is
    ''' none. Supports below span from -144 up to the nearest level.
    ''' </summary>
    Private Function GenerateConcsurfacesIn3D(ByVal inAddSlabs As Boolean, ByVal inAddBeams As Boolean, ByVal inAddWallColBelow As Boolean, ByVal inAddWallColAbove As Boolean) As sGMAreas
        '************************************************************************************************************************************************************************************
        '&- Generate unique planes
        Dim GMPlanes() As sObjectsAtZPlane
        GMPlanes = GenerateZPlanesFor3DView(inAddSlabs, inAddBeams)
        Dim YCount As Integer = GMPlanes.GetUpperBound(0)
        Dim GlArea As New sGMAreas(0)
        Dim Pgs As sPolygons2D

        If inAddSlabs Then
            For iPls = 1 To YCount
                Pgs = GMPlanes(iPls).Pgs
                ' The mesh is computed from the level's polygons together with the opening holes
                ' added in GenerateZPlanesFor3DView.
                Pgs = Pgs.GetNetStripMesh()

                Dim GAs(Pgs.Count) As sGMArea
                For ii = 1 To Pgs.Count
                    GAs(ii) = Pgs(ii).ToGMArea
                    GAs(ii).Move(0, 0, GMPlanes(iPls).ZLevel)
                Next
                GlArea.AddAreas(GAs)
            Next

            '^Add the openning
            For iPls = 1 To YCount
                '&^
                Pgs = GMPlanes(iPls).Pgs
                For jjj = 1 To Pgs.Count
                    Pgs.Polygons(jjj).ClosePolygon()
                    Pgs.Polygons(jjj).RemoveIntermediatePoints()
                    Pgs.Polygons(jjj).LevelZ = GMPlanes(iPls).ZLevel
                    Pgs.Polygons(jjj).Alive = True
                Next
                Dim ll As sLines2D = Pgs.GetLines

                '*^
                Dim Lcnt As Integer = ll.Count
                For PgId = 1 To Lcnt
                    ll.Lines(PgId).Alive = True
                Next
                '&*
                For ii = 1 To GMPlanes(iPls).Pgs.Count
                    Dim OPG As sPolygon2D = GMPlanes(iPls).Pgs(ii).Duplicate
                    ' Shrinking by 2 keeps a polygon's own boundary edges outside the inside test,
                    ' so only edges that run through a polygon's interior are removed.
                    OPG.Expand(-2)
                    For JJJ = 1 To Lcnt
                        If OPG.CheckPointInside(ll.Lines(JJJ).GetMidPoint) Then
                            ll.Lines(JJJ).Alive = False
                        End If

                    Next
                Next
                ll.Purge()

                '*^*
                Lcnt = ll.Count
                Dim GL(Lcnt) As sGMArea

                For PgId = 1 To Lcnt
                    Dim MP As sPoint2D = ll(PgId).GetMidPoint
                    MP.W = ll(PgId).LevelZ
                    Dim ZLocCur As Double = MP.W

                    Dim ZLocNxt As Double = 0
                    ' GetNearestPlaneIDForPoint ignores levels at exactly the point's height, so
                    ' the face always connects to a different level.
                    Dim NearestPlaneID As Integer = GetNearestPlaneIDForPoint(GMPlanes, MP)
                    If NearestPlaneID > 0 Then
                        ZLocNxt = GMPlanes(NearestPlaneID).ZLevel
                    End If
                    GL(PgId) = New sGMArea(ll(PgId), ZLocCur, ZLocNxt, "", True)
                Next
                GlArea.AddAreas(GL)
            Next
        End If

        If inAddWallColBelow Then
            Dim WallColLines As sLines2D = GenerateWallColumnLinesBelowPlan()

            ' Support faces below start at a fixed -144 (12*12) and rise to the nearest level
            ' containing their midpoint, or to 0.
            Dim ZLocCur As Double = -12 * 12
            Dim ZLocNxt As Double = -8
            Dim LngT As Integer = WallColLines.Count
            Dim GL(LngT) As sGMArea
            For PgId = 1 To LngT
                Dim MP As sPoint2D = WallColLines(PgId).GetMidPoint
                MP.W = ZLocCur
                Dim NearestPlaneID As Integer = GetNearestPlaneIDForPoint(GMPlanes, MP)
                If NearestPlaneID > 0 Then
                    ZLocNxt = GMPlanes(NearestPlaneID).ZLevel
                Else
                    ZLocNxt = 0.0
                End If
                GL(PgId) = New sGMArea(WallColLines(PgId), ZLocCur, ZLocNxt, "", True)
            Next
            GlArea.AddAreas(GL)
        End If

        Return GlArea
    End Function

    ''' <summary>
    ''' Groups levels the same way as SeperatePolygonsByZOffset, but builds them from
    ''' GetPlanPolygonsFor3D and returns them instead of storing them. Openings are added as holes
    ''' to every level. Each beam web polygon becomes a hole in the nearest other level containing
    ''' its centroid, and webs that match no level are dropped.
    ''' </summary>
    Private Function GenerateZPlanesFor3DView(ByVal inAddSlabs As Boolean, ByVal inAddBeams As Boolean) As sObjectsAtZPlane()
        '&- Get all polygons
        Dim Pgs As sPolygons2D = GetPlanPolygonsFor3D(inAddSlabs, False, inAddBeams)
        '&- Split all polygons based on offset
        Dim YCount As Integer = Pgs.Count
        Dim ZCount As Integer = 0
        Dim OneZAryPG() As sObjectsAtZPlane
        ReDim OneZAryPG(ZCount)
        Dim ZLevels() As Double
        ReDim ZLevels(ZCount)

        '&+ Add the polygons
        If YCount > 0 Then
            '^Seperate the offset polygons from the polygon
            Dim PGCok As Boolean

            For ii = 1 To YCount
                PGCok = False
                Dim ZL As Double = Pgs(ii).LevelZ
                For jj = 1 To ZCount
                    If cApp.IsEqual(ZL, ZLevels(jj)) = True Then
                        PGCok = True
                        Exit For
                    End If
                Next
                If PGCok = False Then
                    ZCount += 1
                    ReDim Preserve ZLevels(ZCount)
                    ZLevels(ZCount) = ZL
                End If
            Next
            Array.Sort(ZLevels, 1, ZCount)
            Array.Reverse(ZLevels, 1, ZCount)

            '&+
            Dim PGsDepth(ZCount) As sPolygons2D
            ReDim OneZAryPG(ZCount)
            For k = 1 To ZCount
                OneZAryPG(k).ZLevel = ZLevels(k)
                For ii = 1 To YCount
                    If cApp.IsEqual(ZLevels(k), Pgs(ii).LevelZ) = True Then
                        PGsDepth(k).Add(Pgs(ii).Duplicate)
                        OneZAryPG(k).Pgs.Add(Pgs(ii).Duplicate)
                    End If
                Next
            Next
        End If

        '&+ Add the openings
        YCount = mySDObj.Openings.Count
        ZCount = OneZAryPG.GetUpperBound(0)
        For ii = 1 To YCount
            '&^
            Dim SDOpening As sSDOpeningOutline = mySDObj.Openings(ii)
            Dim SlabPG As sPolygon2D = SDOpening.MidPlane.Duplicate
            SlabPG.CheckAndFix()
            SlabPG.IsHole = True

            '&*
            For JJ = 1 To ZCount
                Dim jjj As Integer = OneZAryPG(JJ).Pgs.Count + 1
                ' Each level's array grows by one slot per opening.
                ReDim Preserve OneZAryPG(JJ).Pgs.Polygons(jjj)
                OneZAryPG(JJ).Pgs(jjj) = SlabPG
            Next

            SDOpening = Nothing
        Next

        '&+ Add the beams
        If inAddBeams Then
            Dim ContBeamCount As Integer = mySDObj.ContBeams.Count
            For ii = 1 To ContBeamCount
                '&^
                Dim ContBeam As sSDRCContBeam = mySDObj.ContBeams(ii)
                Dim BeamPgs As sPolygons2D = ContBeam.GetWebPolygonsInPlan()

                '&*
                For JJ = 1 To BeamPgs.Count
                    ' The centroid carries the web's level in W, so the nearest-level search
                    ' measures height from the web.
                    Dim PGPT As sPoint2D = BeamPgs(JJ).Centroid
                    PGPT.W = BeamPgs(JJ).LevelZ
                    Dim Polid As Integer = GetNearestPlaneIDForPoint(OneZAryPG, PGPT)
                    If Polid > 0 Then 'Add only if greater than 0
                        Dim Poly As sPolygon2D = BeamPgs(JJ).Duplicate
                        Poly.CheckAndFix()
                        Poly.IsHole = True
                        Dim jjj As Integer = OneZAryPG(Polid).Pgs.Count + 1
                        ReDim Preserve OneZAryPG(Polid).Pgs.Polygons(jjj)
                        OneZAryPG(Polid).Pgs(jjj) = Poly
                    End If

                Next
                ContBeam = Nothing
            Next
        End If

        Return OneZAryPG

    End Function

    ''' <summary>
    ''' Finds, among the levels that contain inPt, the one nearest in height to inPt.W, testing each
    ''' polygon grown by 2. A level at zero distance is ignored. For example, W 0 with containing
    ''' levels 0, -8 and 6 gives distances 0, 8 and 6 and returns the level at 6. Returns 0 when no
    ''' other level contains the point.
    ''' </summary>
    Private Function GetNearestPlaneIDForPoint(ByVal inPlanes() As sObjectsAtZPlane, ByVal inPt As sPoint2D) As Integer
        '*******************************************************************************************************
        Dim Elev() As Double
        Dim PlID() As Integer
        Dim ZCount As Integer = 0
        ReDim Elev(ZCount)
        ReDim PlID(ZCount)

        For K = 1 To inPlanes.GetUpperBound(0)
            For iPgs = 1 To inPlanes(K).Pgs.Count
                Dim OPg As sPolygon2D = inPlanes(K).Pgs(iPgs).Duplicate
                OPg.Expand(2)

                If OPg.CheckPointInside(inPt) = True Then
                    ZCount += 1
                    ReDim Preserve Elev(ZCount)
                    ReDim Preserve PlID(ZCount)
                    Elev(ZCount) = Math.Abs(inPt.W - inPlanes(K).ZLevel)
                    PlID(ZCount) = K
                    Exit For
                End If

            Next
        Next

        If ZCount > 0 Then
            Dim NearestPGID As Integer = 0
            Dim MinZ As Double = 100000000
            For k = 1 To ZCount
                If Elev(k) > 0 And Elev(k) < MinZ Then
                    MinZ = Elev(k)
                    NearestPGID = PlID(k)
                End If
            Next
            Return NearestPGID
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Works like GetPlanPolygons, but each group is optional, slabs always include offset
    ''' outlines, and beam plan polygons can be added with the type "Beams".
    ''' </summary>
    Private Function GetPlanPolygonsFor3D(ByVal inAddSlabs As Boolean, ByVal inAddWaffles As Boolean, ByVal inAddBeams As Boolean) As sPolygons2D
        '***********************************************************************************************************************************************
        '!Get the slab outlines for the plan within a section
        Dim PGs As New sPolygons2D(100)
        Dim XSType As String
        Dim j As Integer = 0
        If inAddSlabs Then

            For ID = 1 To mySDObj.Slabs.Count
                With mySDObj.Slabs(ID)
                    Dim NewPG As sPolygons2D = .GetPolygonsInPlan(True)
                    For ii = 1 To NewPG.Count
                        XSType = .SectionType.ToString
                        AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, XSType)
                    Next
                End With
            Next
        End If

        If inAddWaffles Then

            For ID = 1 To mySDObj.Waffles.Count
                With mySDObj.Waffles(ID)
                    AddPolygonFace(PGs, j, .MidPlane, .OffsetZ, .SectionType.ToString)
                    AddPolygonFace(PGs, j, .MidPlane, .OffsetZ - .Depth, .SectionType.ToString)
                End With
            Next
        End If

        '^Add the beams
        If inAddBeams Then
            For ID = 1 To mySDObj.ContBeams.Count
                With mySDObj.ContBeams(ID)
                    Dim NewPG As sPolygons2D = .GetPolygonsInPlan(mySDObj.Slabs)
                    For ii = 1 To NewPG.Count
                        XSType = "Beams"
                        AddPolygonFace(PGs, j, NewPG(ii), NewPG(ii).LevelZ, XSType)
                    Next
                End With
            Next
        End If

        ReDim Preserve PGs.Polygons(j)
        Return PGs
    End Function

End Class
