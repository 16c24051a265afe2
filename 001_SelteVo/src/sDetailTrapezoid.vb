' Turns the required-reinforcement peaks of one slab strip region into rebar extents, and then
' into plan, section and elevation output. GenerateRebars picks the top or bottom routine by
' Location. Each routine sizes bars through the shared cApp.RebarSet and trims bar ends against
' the region bounds and the neighbour edge types. It stores one sRebarExtentStrip in each peak's
' BarExts, may merge neighbouring extents, and drops extents whose call-out lies outside Quad.
' GenerateAllBarsAsLines must run before the section methods, because they read the BarLines it
' caches. Option Compare Text makes string comparisons here case-insensitive, including XML tags
' and IDName.
Option Compare Text

Imports ZENLELIXDetailerAppDet

''' <summary>
''' Value type holding one region's geometry, settings and results. The constructor sets only the
''' geometry, location, layer and covers. AstProf, DetObj, the slab thicknesses, the edge types and
''' CombineCalls are read by the generators, so they have to be filled before GenerateRebars runs.
''' </summary>
Public Structure sDetailTrapezoid


    Public IDName As String
    Public StripID As Integer
    Public SegID As Integer
    Public QuadID As Integer
    ''' <summary>
    ''' Chooses which generator GenerateRebars runs; only Bottom and Top produce bars.
    ''' </summary>
    Public Location As SurfaceLocations
    Public Quad As sPolygon2D
    Public Bounds As sBounds2D
    ''' <summary>
    ''' Horizontal centre line at Bounds.MidY, set by the constructor. Its Pt1.X is the local origin
    ''' for every extent's bar positions, and Pt1 is added back to map call-out points to plan.
    ''' </summary>
    Public CLine As sLine2D
    Public Exts As sRebarExtents
    ''' <summary>
    ''' Holds the peaks that drive generation. The generators write their results into each peak's
    ''' BarExts, so this profile is both input and output.
    ''' </summary>
    Public AstProf As sSDAstProfile
    Public SlabZLevel As Double
    ''' <summary>
    ''' Slab thickness at the start and end of the region. Their average scales the minimum area and
    ''' width thresholds, and each end's value decides whether a 90-degree bend at that end becomes
    ''' a 180.
    ''' </summary>
    Public SlabTStart As Double
    Public SlabTEnd As Double
    ''' <summary>
    ''' Vertical offset added to Quad.LevelZ when placing bar lines, section dots and elevation
    ''' polylines; its sign also sets which way the second bar layer is drawn.
    ''' </summary>
    Public BarOffset As Double
    ''' <summary>
    ''' Cache filled by GenerateAllBarsAsLines and read by GetBarsInSection, GetBarCallsInSection
    ''' and GetBarCallsInElevationOld.
    ''' </summary>
    Public BarLines As sRebarShapeClines
    Public ParentPath As String 'API Path and name
    Public DetObj As cDetObjectSlab
    Public RegionType As SlabRegionTypes
    Public LayerID As RebarStripLayerTypes
    ''' <summary>
    ''' Edge condition at the low-X and high-X sides. When a bar end reaches within CoverSide of
    ''' that edge, it decides whether the bar runs past the edge or stops at cover with a bend.
    ''' </summary>
    Public ContAtStart As DetQuadEdgeTypes
    Public ContAtEnd As DetQuadEdgeTypes
    ''' <summary>
    ''' When set, both generators merge overlapping extents of consecutive peaks through
    ''' CombineOverlapingCalls before culling.
    ''' </summary>
    Public CombineCalls As Boolean
    Public CoverSide As Double
    Public CoverTop As Double
    Public CoverBot As Double
    Public XMLTag As String

    ''' <summary>
    ''' The centre line runs from the mean X of points 1 and 2 to the mean X of points 3 and 4, both
    ''' at Bounds.MidY. Points are read from index 1, so the first four points are taken as the
    ''' pairs forming the two end edges.
    ''' </summary>
    Public Sub New(ByVal inID As String, ByVal inPg As sPolygon2D, inBounds As sBounds2D, ByVal inLoc As SurfaceLocations, ByVal inLayerID As RebarStripLayerTypes, ByVal inCovT As Double, ByVal inCovB As Double)

        IDName = inID
        Quad = inPg
        Bounds = inBounds
        ' With fewer than four points the line falls back to the full X range of Bounds. Example:
        ' points 1 to 4 at X 0, 0, 200 and 210 give a line from X 0 to X 205.
        If inPg.Points.Count >= 4 Then
            Dim Xm As Double = (inPg.Points(1).X + inPg.Points(2).X) / 2
            Dim Xp As Double = (inPg.Points(3).X + inPg.Points(4).X) / 2
            CLine.Pt1 = New sPoint2D(Xm, Bounds.MidY)
            CLine.Pt2 = New sPoint2D(Xp, Bounds.MidY)
        Else
            CLine.Pt1 = New sPoint2D(Bounds.MinX, Bounds.MidY)
            CLine.Pt2 = New sPoint2D(Bounds.MaxX, Bounds.MidY)
        End If
        Location = inLoc
        LayerID = inLayerID
        CoverBot = inCovB
        CoverTop = inCovT
        CoverSide = inCovB
    End Sub

    ''' <summary>
    ''' Dispatches on Location; any other location generates nothing.
    ''' </summary>
    Public Function GenerateRebars() As FunctionResponse

        Select Case Location
            Case SurfaceLocations.Bottom
                Call GenerateBarsForBotAstPeaks()
            Case SurfaceLocations.Top
                Call GenerateBarsForTopAstPeaks()
        End Select
    End Function

    ''' <summary>
    ''' Measures the quad across the strip at X. It clips a vertical line running from Y -10000 to
    ''' 10000 against the quad and returns the length of the first clipped piece. It returns 0 when
    ''' the line misses the quad. If the line crosses the quad in several pieces, only the first
    ''' piece is measured.
    ''' </summary>
    Public Function GetWidthAtDist(ByVal inX As Double) As Double
        Dim mLine As New sLine2D(inX, -10000, inX, 10000)
        Dim mLins As sLines2D = Quad.ClipLine(mLine)
        If mLins.Count > 0 Then
            Return mLins(1).Length
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Top-layer generator. For each peak it computes the area to provide and skips peaks below a
    ''' width-scaled threshold. It then picks bars, widens the bar range, applies rule limits and
    ''' edge conditions, and sets the bar count from spacing and area. It builds one extent, with an
    ''' optional shorter second bar on the same extent. Afterwards it may merge neighbouring
    ''' extents, and it culls extents whose call-out is outside the quad.
    ''' </summary>
    Private Function GenerateBarsForTopAstPeaks() As FunctionResponse

        Dim mCount As Integer = AstProf.Peaks.Count
        Dim i As Integer
        Dim Extent As Integer
        Dim mTBars As sDOTypicalBarRule
        Dim mOffsets As sDOBarCallOffsets
        Dim mBend As RebarEndCodes = RebarEndCodes.Bend90
        Dim mCurt As RebarEndCodes = RebarEndCodes.Curtail
        Dim CurtFact As Double = 6
        Dim CurtFact2 As Double = 1.0#
        Dim CombineX As Double = 9

        ' Preferences supply the typical bar sizes, the call offsets for top bars and the bend and
        ' curtail end codes, replacing the defaults set above.
        With DetObj.DetPref
            mTBars = .BarSelect.GetTypicalBarRules
            mOffsets = .TopCallOffsets
            mBend = .RebarEndCode
            mCurt = .RebarCurtailCode
        End With

        'now sort out the bar sizes for the peaks
        Dim mSize As String
        Select Case RegionType
            Case SlabRegionTypes.ColStrip
                mSize = mTBars.ColStripTopSize
            Case Else
                mSize = mTBars.MidStripTopSize
        End Select

        'sort out the maximum bar spacing
        cApp.RebarSet.SpacingWidth = Bounds.Height
        cApp.RebarSet.PrefBarSize = cApp.RebarSet(mSize)
        Dim mMaxBarSpacing As Double = cApp.RebarSet.MaxSlabBarSpacing

        'now set the current layer transverse bar settings
        Dim mMinBarExtLen As Double = DetObj.DetailingTol.Rebars.MinBarLength
        Dim mMinBarLen As Double = DetObj.DetPref.BarSelect.MinBarLen
        Dim bResize As Boolean = False

        ' Each peak is handled independently. A peak that fails the thresholds below keeps
        ' whatever BarExts it already had.
        For i = 1 To mCount
            With AstProf.Peaks
                Dim mX1 As Double = .Items(i).AtStart.Dist
                Dim mD As Double = .Items(i).High.Dist
                Dim mX2 As Double = .Items(i).AtEnd.Dist
                ' The layer area is the peak requirement plus 5 percent of it, with the extra
                ' capped at 0.4. Example: Req 4 gives 0.2 extra and 4.2 in all. Req 10 would add
                ' 0.5, so the cap makes the total 10.4.
                Dim mLay2Ast As Double = .Items(i).High.Req * 0.05
                If mLay2Ast > 0.4 Then
                    mLay2Ast = 0.4
                End If
                Dim mLay1Ast As Double = .Items(i).High.Req + mLay2Ast
                Dim mX1New As Double = 0
                Dim mX2New As Double = 0

                'do the bar limit check
                'check if using typical
                If .Items(i).RuleLimits.UseTypical Then
                    Dim mDepth As Double = Bounds.Height
                    Dim mAstl As Double = .Items(i).RuleLimits.TypicalAstPerL * mDepth
                    If mLay1Ast > mAstl Then
                        mLay1Ast -= mAstl
                    Else
                        mLay1Ast = 0
                    End If
                Else
                    'check if doing the min slab Asp check
                    If mTBars.EnforceMinAst AndAlso mLay1Ast > 0.1 Then
                        Dim mDepth As Double = Bounds.Height
                        Dim mZ As Double = (SlabTStart + SlabTEnd) / 2
                        Dim mAstMin As Double = .Items(i).RuleLimits.MinAstRatio * mDepth * mZ / 100
                        If mLay1Ast < mAstMin Then
                            mLay1Ast = mAstMin
                        End If
                    End If
                End If


                'do the main bar configuration

                'okay set the standard extent length and number for each peak in each strip
                Dim mWidth As Double = GetWidthAtDist(mD)
                ' Threshold below which a peak gets no bars: 0.0001 times the quad width at the
                ' peak times the mean thickness, never under 0.15. Example: width 1000 with
                ' thicknesses 8 gives 0.8. Width 100 gives 0.08, which is raised to 0.15.
                Dim MinWidth As Double = 0.15
                If mWidth > 0 Then
                    MinWidth = mWidth * 0.0001 * (SlabTEnd + SlabTStart) / 2
                End If
                If MinWidth < 0.15 Then
                    MinWidth = 0.15
                End If
                If mLay1Ast > MinWidth Then
                    Dim ListLay1() As String
                    Dim NoLay1 As Integer = 0


                    Dim Limit As RebarAstSelectionChecks
                    Dim mBars As String = cApp.RebarSet.GetSlabBarChoiceForAst(mLay1Ast, Limit)
                    Select Case Limit
                        Case RebarAstSelectionChecks.None
                        Case RebarAstSelectionChecks.WithinLimits
                        Case RebarAstSelectionChecks.AstTooLarge
                        Case RebarAstSelectionChecks.AstTooSmall
                    End Select
                    ' The bar string is expanded into an array that is read from index 1, and its
                    ' upper bound is used as the bar count.
                    ListLay1 = cApp.RebarSet.ExpandBarListToArray(mBars)
                    NoLay1 = ListLay1.GetUpperBound(0)
                    ' An upper bound above 1 takes the full path with extension, rules and edge
                    ' checks. Otherwise the branch below builds a single cut-ended extent.
                    If NoLay1 > 1 Then
                        Extent = 1
                        .Items(i).BarExts.Items = New iRebarExtent(Extent) {}

                        'set the main bar configuration
                        Dim mDiaBar As Double = cApp.RebarSet.Dia(ListLay1(1))
                        Dim mAreaBar As Double = cApp.RebarSet.Area(ListLay1(1))
                        ' Both ends are first pushed out by 30 bar diameters past where the peak
                        ' starts and ends. Example: diameter 0.5 moves each end out by 15. The
                        ' same length is reused later for runs past continuous edges and to offset
                        ' the rule distances.
                        Dim mX1Ext As Double = mDiaBar * 30
                        mX1 -= mX1Ext
                        mX2 += mX1Ext
                        Extent = 2
                        Dim BendUse1(Extent) As RebarEndCodes
                        Dim BendUse2(Extent) As RebarEndCodes
                        Dim mPlaceCode1 As RebarPlacementCodes = RebarPlacementCodes.None
                        Dim mPlaceCode2 As RebarPlacementCodes = RebarPlacementCodes.None


                        ' Both bars start with the curtail code at each end. The edge checks below
                        ' replace only the ends that reach the region boundary.
                        For j As Integer = 1 To Extent
                            BendUse1(j) = mCurt
                            BendUse2(j) = mCurt
                        Next
                        Dim mRules As sSDAstRuleLimits = .Items(i).RuleLimits
                        With mRules
                            ' With rules on, CheckCurt is set true just before it is tested, so
                            ' the clamps only widen the bar: mX1 moves out to X1L if it lies
                            ' inside it, and mX2 moves out to X1R. Without rules, the left bend
                            ' codes in mRules take the preferred bend.
                            If .UseRules Then
                                .CheckCurt = True
                                ' These are the counts of bars carried on each side, rounded by
                                ' CInt. Example: 10 bars with PercL 50 and PercR 100 give 5 and
                                ' 10. Because one side keeps fewer than all 10, a second, shorter
                                ' bar range is computed.
                                Dim mNoL As Integer = CInt(NoLay1 * .PercL / 100)
                                Dim mNoR As Integer = CInt(NoLay1 * .PercR / 100)
                                If .CheckCurt Then
                                    If mX1 > .X1L Then
                                        mX1 = .X1L
                                    End If
                                Else
                                    mX1 = .X1L
                                End If
                                If .CheckCurt Then
                                    If mX2 < .X1R Then
                                        mX2 = .X1R
                                    End If
                                Else
                                    mX2 = .X1R
                                End If
                                If mNoL < NoLay1 Or mNoR < NoLay1 Then
                                    Dim mAstL As Double = mAreaBar * mNoL
                                    Dim mAstR As Double = mAreaBar * mNoR
                                    ' The second range ends where the profile's required area
                                    ' falls to what the kept bars provide, found by
                                    ' GetDistForReqAst with a tolerance of 10 percent of the layer
                                    ' area. Each end is then pushed out by the 30-diameter
                                    ' extension and kept no further in than mX1 on the left and mD
                                    ' on the right.
                                    Dim mXL As Double = AstProf.GetDistForReqAst(mX1, mD, mAstL, mLay1Ast * 0.1) - mX1Ext
                                    Dim mXR As Double = AstProf.GetDistForReqAst(mD, mX2, mAstR, mLay1Ast * 0.1) + mX1Ext
                                    If mXL < mX1 Then
                                        mXL = mX1
                                    End If
                                    If mXR < mD Then
                                        mXR = mD
                                    End If
                                    ' The second range is widened to at least the rule distances:
                                    ' X1New is the smaller of mXL and X2L, and X2New is the larger
                                    ' of mXR and X2R. bResize records that a second bar is wanted.
                                    If .CheckCurt Then
                                        If mXL > .X2L Then
                                            mX1New = .X2L
                                        Else
                                            mX1New = mXL
                                        End If
                                    Else
                                        mX1New = .X2L
                                    End If
                                    If .CheckCurt Then
                                        If mXR < .X2R Then
                                            mX2New = .X2R
                                        Else
                                            mX2New = mXR
                                        End If
                                    Else
                                        mX2New = .X2R
                                    End If
                                    bResize = True
                                Else
                                    bResize = False
                                End If
                                mPlaceCode1 = .BarPlaceType1
                                mPlaceCode2 = .BarPlaceType2
                            Else
                                .BarBend1L = mBend
                                .BarBend2L = mBend
                            End If

                        End With

                        'accomidate the negative limits
                        If mX1New < mX1 Then
                            mX1New = mX1
                        End If
                        If mX2New > mX2 Then
                            mX2New = mX2
                        End If


                        Dim Ext1 As New sRebarExtentStrip
                        ' Leg length used in the bend tests. When 15 diameters plus bottom cover
                        ' exceed the slab thickness at that end, a 90-degree bend becomes a 180.
                        ' Example: diameter 0.5 gives 7.5. With cover 1 and thickness 8, 8.5 > 8
                        ' selects Bend180.
                        Dim OSCurt As Double = mDiaBar * 15

                        'do Bar1
                        'do Bar1 - Left
                        If mX2 - mX1 > mMinBarExtLen Then
                            If mX2 - mX1 < mMinBarLen Then
                                Dim mAdd9 As Double = mMinBarLen - (mX2 - mX1)
                                mX2 += mAdd9 / 2
                                mX1 -= mAdd9 / 2
                            End If

                            'check for contiunation
                            If mX1 <= Bounds.MinX + CoverSide Then
                                Select Case ContAtStart
                                    Case DetQuadEdgeTypes.QuadSame, DetQuadEdgeTypes.QuadAbove
                                        mX1 = Bounds.MinX - mX1Ext
                                    Case DetQuadEdgeTypes.QuadBelow, DetQuadEdgeTypes.Opening
                                        mX1 = Bounds.MinX + CoverSide
                                        BendUse1(1) = mBend
                                        If mBend = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTStart Then
                                                BendUse1(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                    Case DetQuadEdgeTypes.Expand
                                        mX1 = Bounds.MinX - CurtFact
                                        BendUse1(1) = mBend
                                    Case Else
                                        mX1 = Bounds.MinX + CoverSide
                                        BendUse1(1) = mRules.BarBend1L
                                        If mRules.BarBend1L = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTStart Then
                                                BendUse1(1) = RebarEndCodes.Bend180
                                            End If
                                        End If

                                End Select
                            End If

                            'check for contiunation
                            If mX2 >= Bounds.MaxX - CoverSide Then
                                Select Case ContAtEnd
                                    Case DetQuadEdgeTypes.QuadSame, DetQuadEdgeTypes.QuadAbove
                                        mX2 = Bounds.MaxX + mX1Ext
                                    Case DetQuadEdgeTypes.QuadBelow, DetQuadEdgeTypes.Opening
                                        mX2 = Bounds.MaxX - CoverSide
                                        BendUse2(1) = mBend
                                        If mBend = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTEnd Then
                                                BendUse2(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                    Case DetQuadEdgeTypes.Expand
                                        mX2 = Bounds.MaxX + CurtFact
                                        BendUse2(1) = mBend
                                    Case Else
                                        mX2 = Bounds.MaxX - CoverSide
                                        BendUse2(1) = mRules.BarBend1R
                                        If mRules.BarBend1R = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTEnd Then
                                                BendUse2(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                End Select
                            End If

                            'do end extent checks aS RULES MAY BE TURNED OFF!
                            If Math.Abs(mX1 - mX1New) <= CombineX Then
                                mX1New = mX1
                            End If
                            If Math.Abs(mX2 - mX2New) <= CombineX Then
                                mX2New = mX2
                            End If
                            If (Math.Abs(mX1 - mX1New) <= CombineX) And (Math.Abs(mX2 - mX2New) <= CombineX) Then
                                bResize = False
                            End If

                            'set the orign to be at theest end for ext1
                            mX1 -= CLine.Pt1.X
                            mX2 -= CLine.Pt1.X


                            ' The count is raised to the rebar set's minimum before spacing is
                            ' worked out.
                            If NoLay1 < cApp.RebarSet.MinNoBars Then
                                NoLay1 = cApp.RebarSet.MinNoBars
                            End If
                            Dim mHoH As Double = Bounds.Height / 2

                            'do spacing check on main bars (i.e layer 1)
                            Dim mH1 As Integer = CInt(Math.Ceiling(mHoH * 2 / NoLay1))
                            If Not .Items(i).RuleLimits.UseTypical Then
                                If mH1 > mMaxBarSpacing Then
                                    mH1 = CInt(mMaxBarSpacing)
                                End If
                                NoLay1 = CInt(Math.Ceiling(mHoH * 2 / mH1))
                            End If


                            Dim RebarUse As New sRebarShape(ListLay1(1), mDiaBar)
                            RebarUse.MakeStraight(BendUse1(1), BendUse2(1), mX2 - mX1)
                            RebarUse.PlaceCode = mPlaceCode1


                            ' The call-out position is a fraction along the bar. If that point
                            ' lands before local X 12, the fraction is raised to put it at 12.
                            ' Example: mX1 -20, mX2 100 and CallX 0.2 put the point at 4, so the
                            ' fraction becomes 32/120 = 0.267.
                            Dim mTemp As Double = mOffsets.CallX
                            If mX1 + (mX2 - mX1) * mTemp < 12 Then
                                mTemp = (12 - mX1) / (mX2 - mX1)
                            End If

                            'adjust the number of bars to ensure that the rebar area is not less
                            Dim mLay1Area As Double = NoLay1 * cApp.RebarSet.Area(ListLay1(1))
                            If mLay1Area < mLay1Ast * 1.05 Then
                                NoLay1 = Math.Max(NoLay1 + 1, CInt(NoLay1 * (mLay1Ast * 1.05) / mLay1Area))
                            ElseIf mLay1Area > mLay1Ast * 1.1 Then
                                NoLay1 = Math.Min(NoLay1, CInt((NoLay1 * (mLay1Ast * 1.1)) / mLay1Area))
                            End If

                            ' The ID joins the region name, the peak index as three digits and a
                            ' fixed extent number, so each peak gets one extent.
                            Dim mExtID1 As String = IDName & "|Asp" & Format(i, "00#") & "|Ext001"
                            Ext1 = New sRebarExtentStrip(mExtID1, RebarUse, NoLay1, CLine, mHoH, mHoH, mX1, mX2, mTemp, mOffsets.BarY, mOffsets.BarDy)
                            Ext1.FlipX = True
                            Ext1.Bar1Perc = Math.Min(.Items(i).RuleLimits.PercL, .Items(i).RuleLimits.PercR)

                            'do bar2

                            If bResize Then
                                'goes here as Ext1 must already be defined

                                'do bar 2
                                If mX2New - mX1New > mMinBarExtLen Then
                                    If mX2New - mX1New < mMinBarLen Then
                                        Dim mAdd9 As Double = mMinBarLen - (mX2New - mX1New)
                                        mX2New += mAdd9 / 2
                                        mX1New -= mAdd9 / 2
                                    End If

                                    'check for contiunation
                                    If mX1New <= Bounds.MinX + CoverSide Then
                                        Select Case ContAtStart
                                            Case DetQuadEdgeTypes.QuadSame, DetQuadEdgeTypes.QuadAbove
                                                mX1New = Bounds.MinX - mX1Ext
                                            Case DetQuadEdgeTypes.QuadBelow, DetQuadEdgeTypes.Opening
                                                mX1New = Bounds.MinX + CoverSide * CurtFact2
                                                BendUse1(2) = mBend
                                                If mBend = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTStart Then
                                                        BendUse1(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                            Case DetQuadEdgeTypes.Expand
                                                mX1New = Bounds.MinX - CurtFact
                                                BendUse1(2) = mBend
                                            Case Else
                                                mX1New = Bounds.MinX + CoverSide * CurtFact2
                                                BendUse1(2) = mRules.BarBend2L
                                                If mRules.BarBend2L = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTStart Then
                                                        BendUse1(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                        End Select


                                    End If

                                    'check for contiunation
                                    If mX2New >= Bounds.MaxX - CoverSide Then
                                        Select Case ContAtEnd
                                            Case DetQuadEdgeTypes.QuadSame, DetQuadEdgeTypes.QuadAbove
                                                mX2New = Bounds.MaxX + mX1Ext
                                            Case DetQuadEdgeTypes.QuadBelow, DetQuadEdgeTypes.Opening
                                                mX2New = Bounds.MaxX - CoverSide * CurtFact2
                                                BendUse2(2) = mBend
                                                If mBend = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTEnd Then
                                                        BendUse2(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                            Case DetQuadEdgeTypes.Expand
                                                mX2New = Bounds.MaxX + CurtFact
                                                BendUse2(2) = mBend
                                            Case Else
                                                mX2New = Bounds.MaxX - CoverSide * CurtFact2
                                                BendUse2(2) = mRules.BarBend2R
                                                If mRules.BarBend2R = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTEnd Then
                                                        BendUse2(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                        End Select


                                    End If

                                    'set the orign to be at theest end for ext1
                                    mX1New -= CLine.Pt1.X
                                    mX2New -= CLine.Pt1.X

                                    Dim RebarUse2 As New sRebarShape(ListLay1(1), mDiaBar)
                                    RebarUse2.MakeStraight(BendUse1(2), BendUse2(2), mX2New - mX1New)
                                    RebarUse2.PlaceCode = mPlaceCode2

                                    'create the new extents
                                    Ext1.Bar2X1 = mX1New
                                    Ext1.Bar2X2 = mX2New
                                    Ext1.Rebar2 = RebarUse2
                                End If
                            Else
                                ' Without a second bar, Bar1Perc 100 marks the first bar as
                                ' carrying the whole count.
                                Ext1.Bar1Perc = 100.0#
                            End If

                        End If

                        ' This is stored even when the length check failed; in that case the
                        ' extent is a default sRebarExtentStrip.
                        .Items(i).BarExts.Items(1) = Ext1

                    Else
                        'do for 1 bar
                        If mLay1Ast > 0.1 And mX2 - mX1 > mMinBarExtLen Then

                            Dim mExtID1 As String = IDName & "|Asp" & Format(i, "00#") & "|Ext001"
                            Dim mHoH As Double = Bounds.Height / 2
                            Dim Ext1 As New sRebarExtentStrip

                            'get the bar size
                            Dim mDia As Double = 0
                            Dim RebarUse As sRebarShape
                            If Not ListLay1 Is Nothing Then
                                If ListLay1.Count > 1 Then
                                    mDia = cApp.RebarSet.Dia(ListLay1(1))
                                    RebarUse = New sRebarShape(ListLay1(1), mDia)
                                Else
                                    RebarUse = New sRebarShape("N/A", 1.0)
                                End If
                            Else
                                RebarUse = New sRebarShape("N/A", 1.0)
                            End If

                            RebarUse.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, mX2 - mX1)


                            RebarUse.PlaceCode = RebarPlacementCodes.TE1

                            Select Case Limit
                                Case RebarAstSelectionChecks.None
                                Case RebarAstSelectionChecks.WithinLimits
                                Case RebarAstSelectionChecks.AstTooLarge
                                Case RebarAstSelectionChecks.AstTooSmall
                            End Select
                            If NoLay1 = 1 Then
                                NoLay1 = 2
                            End If


                            Ext1 = New sRebarExtentStrip(mExtID1, RebarUse, NoLay1, CLine, mHoH, mHoH, mX1, mX2, mOffsets.CallX, mOffsets.BarY, mOffsets.BarDy)
                            Ext1.FlipX = True
                            Ext1.Bar1Perc = Math.Min(.Items(i).RuleLimits.PercL, .Items(i).RuleLimits.PercR)
                            Extent = 1
                            .Items(i).BarExts.Items = New iRebarExtent(Extent) {}
                            .Items(i).BarExts.Items(1) = Ext1

                        End If
                    End If

                End If

            End With
        Next
        ' Merging runs before culling, so each merged extent is tested at its final call-out
        ' position.
        If CombineCalls Then
            Call CombineOverlapingCalls()
        End If

        'do the culling of the bars that are not inside the slab
        For i = 1 To mCount
            Try

                With AstProf.Peaks

                    ' The call-out point of each peak's first extent is found in local coordinates
                    ' and moved by CLine.Pt1 to plan. If it lies outside Quad, the peak's extent
                    ' list is replaced by an empty one. Any exception for a peak, such as reading
                    ' Items(1) from an emptied list, skips that peak.
                    Dim mExt As sRebarExtentStrip = CType(.Items(i).BarExts.Items(1), sRebarExtentStrip)
                    Dim mCallP As sPoint2D = mExt.GetCallOutPlanLocationLocal
                    mCallP.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    If Not Quad.CheckPointInside(mCallP) Then
                        .Items(i).BarExts.Items = New iRebarExtent(0) {}
                    End If

                End With


            Catch ex As Exception

            End Try
        Next

    End Function


    ''' <summary>
    ''' Bottom-layer generator. It follows the top routine, but it tests edges against the
    ''' centre-line bounds, starts bar ends with the lap code, and widens ranges by a minimum lap.
    ''' It also alternates call offsets between peaks and uses its own edge rules.
    ''' </summary>
    Private Function GenerateBarsForBotAstPeaks() As FunctionResponse

        Dim X1New As Double
        Dim X2New As Double
        Dim mCount As Integer = AstProf.Peaks.Count
        Dim i As Integer
        Dim Extent As Integer
        Dim mTBars As sDOTypicalBarRule
        Dim mOffsets As sDOBarCallOffsets
        Dim mBend As RebarEndCodes = RebarEndCodes.Bend90
        Dim mJoggle As RebarEndCodes = RebarEndCodes.Joggle
        Dim mCurt As RebarEndCodes = RebarEndCodes.Curtail
        Dim dx As Double


        ' The minimum lap comes from the column-strip bottom curtailment settings, or from the
        ' middle-strip ones for middle strips. Ranges are later widened by it on both sides.
        With DetObj.DetPref
            mTBars = .BarSelect.GetTypicalBarRules
            mOffsets = .BotCallOffsets
            mBend = .RebarEndCode
            mCurt = .RebarCurtailCode
            mJoggle = .RebarLapCode
            dx = .BarCurtail.ColBot.Int1.MinLap
            If RegionType = SlabRegionTypes.MidStrip Then
                dx = .BarCurtail.MidBot.Int1.MinLap
            End If
        End With

        Dim CurtFact As Double = 6
        Dim CurtFact2 As Double = 1.0#
        ' The snap distance for second-bar ends is 12 here, against 9 in the top routine. mMin9 is
        ' the limit-span length below which a tiny demand is zeroed.
        Dim CombineX As Double = 12
        Dim mMin9 As Double = 66

        'now sort out the bar sizes for the peaks
        Dim mSize As String
        Select Case RegionType
            Case SlabRegionTypes.ColStrip
                mSize = mTBars.ColStripBotSize
            Case Else
                mSize = mTBars.MidStripBotSize
        End Select


        'sort out the maximum bar spacing
        cApp.RebarSet.SpacingWidth = Bounds.Height
        cApp.RebarSet.PrefBarSize = cApp.RebarSet(mSize)
        Dim mMaxBarSpacing As Double = cApp.RebarSet.MaxSlabBarSpacing

        'now set the current layer transverse bar settings
        Dim mMinBarExtLen As Double = DetObj.DetailingTol.Rebars.MinBarLength
        Dim mMinBarLen As Double = DetObj.DetPref.BarSelect.MinBarLen
        Dim bResize As Boolean = False

        'do the combination checks on the rules
        Dim mCLBounds As New sBounds2D(0)
        CLine.UpdateBounds(mCLBounds)

        For i = 1 To mCount

            With AstProf.Peaks
                Dim mX1 As Double = .Items(i).AtStart.Dist
                Dim mD As Double = .Items(i).High.Dist
                Dim mX2 As Double = .Items(i).AtEnd.Dist
                Dim mY As Double
                ' Even-numbered peaks get a call Y offset 0.05 larger than odd ones, so the
                ' call-outs of adjacent peaks sit at different offsets.
                If cApp.IsEven(i) Then
                    mY = mOffsets.BarY + 0.05
                Else
                    mY = mOffsets.BarY
                End If
                ' Bottom demand is the peak requirement plus 5 percent with no cap, so Req 4 gives
                ' 4.2. The typical-bar deduction and the minimum-area bump follow the top routine.
                ' Before the bump, a peak whose limit span is under 66 and whose demand is already
                ' under 0.1 is zeroed.
                Dim mLayAst As Double = .Items(i).High.Req * 1.05
                If .Items(i).RuleLimits.UseTypical Then
                    Dim mDepth As Double = Bounds.Height
                    Dim mAstl As Double = .Items(i).RuleLimits.TypicalAstPerL * mDepth
                    If mLayAst > mAstl Then
                        mLayAst -= mAstl
                    Else
                        mLayAst = 0
                    End If
                Else
                    If mTBars.EnforceMinAst Then 'do the minimum ast cooe
                        If .Items(i).LimitP2.Dist - .Items(i).LimitP1.Dist < mMin9 And mLayAst < 0.1 Then
                            mLayAst = 0
                        End If

                        'do the minimum Ast check/bump
                        If mLayAst > 0.1 Then
                            Dim mDepth As Double = Bounds.Height
                            Dim mZ As Double = (SlabTStart + SlabTEnd) / 2
                            Dim mAstMin As Double = .Items(i).RuleLimits.MinAstRatio * mDepth * mZ / 100
                            If mLayAst < mAstMin Then
                                mLayAst = mAstMin
                            End If
                        End If
                    End If
                End If


                If mLayAst > 0.1 Then
                    Dim ArrList() As String
                    Dim Limit As RebarAstSelectionChecks
                    Dim mBars As String = cApp.RebarSet.GetSlabBarChoiceForAst(mLayAst, Limit)
                    ArrList = cApp.RebarSet.ExpandBarListToArray(mBars)
                    Dim mUp As Integer = ArrList.GetUpperBound(0)
                    ' Any upper bound above 0 takes the full path, so a single bar entry is enough
                    ' here, unlike the top routine.
                    If mUp > 0 Then
                        Extent = 1
                        .Items(i).BarExts.Items = New iRebarExtent(Extent) {}

                        'do the extent for the bar after the peak
                        'set the main bar configuration
                        Dim mDiaBar As Double = cApp.RebarSet.Dia(ArrList(1))
                        Dim mAreaBar As Double = cApp.RebarSet.Area(ArrList(1))
                        ' The joggle offset is two diameters and the extension is 30 diameters.
                        ' Example: diameter 0.5 gives 1 and 15.
                        Dim mX1Joggle As Double = 2 * mDiaBar
                        Dim mX1Ext As Double = mDiaBar * 30

                        Extent = 2
                        Dim BendUse1(Extent) As RebarEndCodes
                        Dim BendUse2(Extent) As RebarEndCodes
                        BendUse1(1) = mJoggle
                        BendUse2(1) = mJoggle
                        Dim mPlaceCode1 As RebarPlacementCodes = RebarPlacementCodes.None
                        Dim mPlaceCode2 As RebarPlacementCodes = RebarPlacementCodes.None


                        'see if i need to do the combine with the current peak checks
                        Dim mXA As Double = AstProf.GetDistForReqAst(mX1, mD, 0.2 * mLayAst, mLayAst * 0.05)
                        Dim mXB As Double = AstProf.GetDistForReqAst(mD, mX2, 0.2 * mLayAst, mLayAst * 0.05)
                        If mXA > mX1 And mXA < mD Then
                            mX1 = Math.Min(mX1, mXA - mX1Ext)
                        End If
                        If mXB > mD And mXB < mX2 Then
                            mX2 = Math.Max(mX2, mXB + mX1Ext)
                        End If


                        'set the end condition
                        Select Case .Items(i).Location
                            ' First and single-span peaks start with a cut end instead of the
                            ' joggle when the lap code is Joggle.
                            Case AstPeakLocationTypes.First, AstPeakLocationTypes.SingleSpan
                                If mJoggle = RebarEndCodes.Joggle Then
                                    BendUse1(1) = RebarEndCodes.Cut
                                End If
                        End Select


                        BendUse1(2) = mCurt
                        BendUse2(2) = mCurt


                        'do for me rules stuff but only for 1 layer
                        Dim mRules As sSDAstRuleLimits = .Items(i).RuleLimits
                        With mRules
                            If .UseRules Then
                                'okay change to limits on the x checks
                                .CheckCurt = True
                                ' With rules on, the rule limits are adjusted by peak position.
                                ' First and single-span peaks pull X1L out to the centre line's
                                ' start. Last and single-span peaks push X1R out to its end.
                                ' Intermediate peaks take both from the peak's limit points.
                                Select Case AstProf.Peaks.Items(i).Location
                                    Case AstPeakLocationTypes.First
                                        If mCLBounds.MinX < .X1L Then
                                            .X1L = mCLBounds.MinX
                                        End If
                                    Case AstPeakLocationTypes.SingleSpan
                                        If mCLBounds.MinX < .X1L Then
                                            .X1L = mCLBounds.MinX
                                        End If
                                        If mCLBounds.MaxX > .X1R Then
                                            .X1R = mCLBounds.MaxX
                                        End If
                                    Case AstPeakLocationTypes.Intermediate
                                        .X1L = AstProf.Peaks.Items(i).LimitP1.Dist
                                        .X1R = AstProf.Peaks.Items(i).LimitP2.Dist
                                    Case AstPeakLocationTypes.Last
                                        If mCLBounds.MaxX > .X1R Then
                                            .X1R = mCLBounds.MaxX
                                        End If
                                End Select

                                ' Counting, widening and second-range steps match the top routine,
                                ' with mUp as the bar count and mLayAst as the demand.
                                Dim mNoL As Integer = CInt(mUp * .PercL / 100)
                                Dim mNoR As Integer = CInt(mUp * .PercR / 100)
                                If .CheckCurt Then
                                    If mX1 > .X1L Then
                                        mX1 = .X1L
                                    End If
                                Else
                                    mX1 = .X1L
                                End If
                                If .CheckCurt Then
                                    If mX2 < .X1R Then
                                        mX2 = .X1R
                                    End If
                                Else
                                    mX2 = .X1R
                                End If
                                If mNoL < mUp Or mNoR < mUp Then
                                    Dim mAstL As Double = mAreaBar * mNoL
                                    Dim mAstR As Double = mAreaBar * mNoR
                                    Dim mXL As Double = AstProf.GetDistForReqAst(mX1, mD, mAstL, mLayAst * 0.1) - mX1Ext
                                    Dim mXR As Double = AstProf.GetDistForReqAst(mD, mX2, mAstR, mLayAst * 0.1) + mX1Ext
                                    If mXL < mX1 Then
                                        mXL = mX1
                                    End If
                                    If mXR < mD Then
                                        mXR = mD
                                    End If
                                    If .CheckCurt Then
                                        If mXL > .X2L Then
                                            X1New = .X2L
                                        Else
                                            X1New = mXL
                                        End If
                                    Else
                                        X1New = .X2L
                                    End If
                                    If .CheckCurt Then
                                        If mXR < .X2R Then
                                            X2New = .X2R
                                        Else
                                            X2New = mXR
                                        End If
                                    Else
                                        X2New = .X2R
                                    End If
                                    bResize = True
                                Else
                                    bResize = False
                                End If
                                mPlaceCode1 = .BarPlaceType1
                                mPlaceCode2 = .BarPlaceType2
                            Else
                                .BarBend1L = mBend
                                .BarBend2L = mBend
                            End If
                        End With

                        'move out to allow for the beam face
                        X1New -= dx
                        X2New += dx
                        mX1 -= dx
                        mX2 += dx

                        'accomidate the negative limits
                        If X1New < mX1 Then
                            X1New = mX1
                        End If
                        If X2New > mX2 Then
                            X2New = mX2
                        End If


                        Dim Ext1 As New sRebarExtentStrip

                        'do bar1 -LEFT
                        If mX2 - mX1 > mMinBarExtLen Then
                            If mX2 - mX1 < mMinBarLen Then
                                Dim mAdd9 As Double = mMinBarLen - (mX2 - mX1)
                                mX2 += mAdd9 / 2
                                mX1 -= mAdd9 / 2
                            End If

                            Dim OSCurt As Double = mDiaBar * 15


                            'check for contiunation
                            If mX1 <= mCLBounds.MinX + CoverSide Then
                                Select Case ContAtStart
                                    Case DetQuadEdgeTypes.QuadSame
                                        mX1 = mCLBounds.MinX - mX1Ext
                                    Case DetQuadEdgeTypes.QuadBelow
                                        mX1 = mCLBounds.MinX - mX1Ext
                                        BendUse1(1) = RebarEndCodes.Cut
                                    Case DetQuadEdgeTypes.QuadAbove, DetQuadEdgeTypes.Opening
                                        mX1 = mCLBounds.MinX + CoverSide + mX1Joggle
                                        BendUse1(1) = mBend
                                        If mBend = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTStart Then
                                                BendUse1(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                    Case DetQuadEdgeTypes.Expand
                                        mX1 = mCLBounds.MinX - CurtFact
                                        BendUse1(1) = mBend
                                    Case Else
                                        mX1 = mCLBounds.MinX + CoverSide + mX1Joggle
                                        BendUse1(1) = mRules.BarBend1L
                                        If mRules.BarBend1L = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTStart Then
                                                BendUse1(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                End Select

                            End If

                            'check for contiunation
                            If mX2 >= mCLBounds.MaxX - CoverSide Then
                                Select Case ContAtEnd
                                    Case DetQuadEdgeTypes.QuadSame
                                        mX2 = mCLBounds.MaxX + mX1Ext
                                    Case DetQuadEdgeTypes.QuadBelow
                                        mX2 = mCLBounds.MaxX + mX1Ext
                                        BendUse2(1) = RebarEndCodes.Cut
                                    Case DetQuadEdgeTypes.QuadAbove, DetQuadEdgeTypes.Opening
                                        mX2 = mCLBounds.MaxX - CoverSide - mX1Joggle
                                        BendUse2(1) = mBend
                                        If mBend = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTEnd Then
                                                BendUse2(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                    Case DetQuadEdgeTypes.Expand
                                        mX2 = mCLBounds.MaxX + CurtFact
                                        BendUse2(1) = mBend
                                    Case Else
                                        mX2 = mCLBounds.MaxX - CoverSide - mX1Joggle
                                        BendUse2(1) = mRules.BarBend2R
                                        If mRules.BarBend2R = RebarEndCodes.Bend90 Then
                                            If OSCurt + CoverBot > SlabTEnd Then
                                                BendUse2(1) = RebarEndCodes.Bend180
                                            End If
                                        End If
                                End Select


                            End If

                            'do end extent checks
                            If Math.Abs(mX1 - X1New) <= CombineX Then
                                X1New = mX1
                            End If
                            If Math.Abs(mX2 - X2New) <= CombineX Then
                                X2New = mX2
                            End If
                            If (Math.Abs(mX1 - X1New) <= CombineX) And (Math.Abs(mX2 - X2New) <= CombineX) Then
                                bResize = False
                            End If


                            'set the orign to be at theest end for ext1
                            mX1 -= CLine.Pt1.X
                            mX2 -= CLine.Pt1.X


                            ' Count handling matches the top routine, but the spacing stays a
                            ' Double until the count is rounded up. Example: height 120 with 5
                            ' bars gives 24. With a maximum of 18 the count becomes 7.
                            If mUp < cApp.RebarSet.MinNoBars Then
                                mUp = cApp.RebarSet.MinNoBars
                            End If
                            Dim mHoH As Double = Bounds.Height / 2
                            'see if i need to do the spacing check
                            Dim mSpacing As Double = mHoH * 2 / mUp

                            If Not .Items(i).RuleLimits.UseTypical Then
                                If mSpacing > mMaxBarSpacing Then
                                    mSpacing = mMaxBarSpacing
                                End If
                                mUp = CInt(Math.Ceiling(mHoH * 2 / mSpacing))

                            End If

                            Dim RebarUse As New sRebarShape(ArrList(1), mDiaBar)
                            RebarUse.MakeStraight(BendUse1(1), BendUse2(1), mX2 - mX1)
                            RebarUse.PlaceCode = mPlaceCode1

                            'adjust the number of bars to ensure that the rebar area is not less
                            Dim mLay1Area As Double = mUp * cApp.RebarSet.Area(ArrList(1))
                            If mLay1Area < mLayAst * 1.05 Then
                                mUp = Math.Max(mUp + 1, CInt(mUp * (mLayAst * 1.05) / mLay1Area))
                            ElseIf mLay1Area > mLayAst * 1.1 Then
                                mUp = Math.Min(mUp, CInt((mUp * (mLayAst * 1.1)) / mLay1Area))
                            End If
                            Dim mExtID1 As String = IDName & "|Asp" & Format(i, "00#") & "|Ext001"
                            ' The extent is built with the alternating offset mY and the plain
                            ' CallX fraction, and FlipX is not set here, unlike the top routine.
                            Ext1 = New sRebarExtentStrip(mExtID1, RebarUse, mUp, CLine, mHoH, mHoH, mX1, mX2, mOffsets.CallX, mY, mOffsets.BarDy)


                            Ext1.Bar1Perc = Math.Min(.Items(i).RuleLimits.PercL, .Items(i).RuleLimits.PercR)
                            'okay do Bar2 if i need to
                            If bResize Then
                                ' The second bar goes through the same checks, using the rule's
                                ' BarBend1L and BarBend2R for other edges, and is stored on the
                                ' same extent.
                                If X2New - X1New > mMinBarExtLen Then
                                    If X2New - X1New < mMinBarLen Then
                                        Dim mAdd9 As Double = mMinBarLen - (X2New - X1New)
                                        X2New += mAdd9 / 2
                                        X1New -= mAdd9 / 2
                                    End If

                                    'check for contiunation
                                    If X1New <= mCLBounds.MinX + CoverSide Then
                                        Select Case ContAtStart
                                            Case DetQuadEdgeTypes.QuadSame
                                                X1New = mCLBounds.MinX - mX1Ext
                                            Case DetQuadEdgeTypes.QuadBelow
                                                X1New = mCLBounds.MinX - mX1Ext
                                                BendUse1(2) = RebarEndCodes.Cut
                                            Case DetQuadEdgeTypes.QuadAbove, DetQuadEdgeTypes.Opening
                                                X1New = mCLBounds.MinX + CurtFact2 * CoverSide + mX1Joggle
                                                BendUse1(2) = mBend
                                                If mBend = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTStart Then
                                                        BendUse1(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                            Case DetQuadEdgeTypes.Expand
                                                X1New = mCLBounds.MinX - CurtFact
                                                BendUse1(2) = mBend
                                            Case Else
                                                X1New = mCLBounds.MinX + CurtFact2 * CoverSide + mX1Joggle
                                                BendUse1(2) = mRules.BarBend1L
                                                If mRules.BarBend1L = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTStart Then
                                                        BendUse1(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                        End Select

                                    End If

                                    'check for contiunation
                                    If X2New >= mCLBounds.MaxX - CoverSide Then
                                        Select Case ContAtEnd

                                            Case DetQuadEdgeTypes.QuadSame
                                                X2New = mCLBounds.MaxX + mX1Ext
                                            Case DetQuadEdgeTypes.QuadBelow
                                                X2New = mCLBounds.MaxX + mX1Ext
                                                BendUse2(2) = RebarEndCodes.Cut
                                            Case DetQuadEdgeTypes.QuadAbove, DetQuadEdgeTypes.Opening
                                                X2New = mCLBounds.MaxX - CurtFact2 * CoverSide - mX1Joggle
                                                BendUse2(2) = mBend
                                                If mBend = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTEnd Then
                                                        BendUse2(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                            Case DetQuadEdgeTypes.Expand
                                                X2New = mCLBounds.MaxX + CurtFact
                                                BendUse2(2) = mBend
                                            Case Else
                                                X2New = mCLBounds.MaxX - CurtFact2 * CoverSide - mX1Joggle
                                                BendUse2(2) = mRules.BarBend2R
                                                If mRules.BarBend2R = RebarEndCodes.Bend90 Then
                                                    If OSCurt + CoverBot > SlabTEnd Then
                                                        BendUse2(2) = RebarEndCodes.Bend180
                                                    End If
                                                End If
                                        End Select

                                    End If

                                    'set the orign to be at theest end for ext1
                                    X1New -= CLine.Pt1.X
                                    X2New -= CLine.Pt1.X

                                    Dim RebarUse2 As New sRebarShape(ArrList(1), mDiaBar)
                                    RebarUse2.MakeStraight(BendUse1(2), BendUse2(2), X2New - X1New)
                                    RebarUse2.PlaceCode = mPlaceCode2

                                    'create the new extents
                                    Ext1.Bar2X1 = X1New
                                    Ext1.Bar2X2 = X2New
                                    Ext1.Rebar2 = RebarUse2
                                End If
                            Else
                                Ext1.Bar1Perc = 100.0#
                            End If

                            ' This is stored only when the first bar passed the length check.
                            ' Otherwise the peak keeps the extent list allocated at the start of
                            ' this branch.
                            .Items(i).BarExts.Items(1) = Ext1
                        End If


                    Else
                        'do for 1 bar
                        If mLayAst > 0.1 And mX2 - mX1 > mMinBarExtLen Then

                            Dim mHoH As Double = Bounds.Height / 2
                            Dim Ext1 As New sRebarExtentStrip
                            Dim mExtID1 As String = IDName & "|Asp" & Format(i, "00#") & "|Ext001"

                            ' The fallback uses the rebar set's first designation with diameter
                            ' 1.0, two bars and cut ends, and records the selection check in
                            ' AstLimitCheck.
                            Dim RebarUse As New sRebarShape(cApp.RebarSet.Desig(1), 1.0#)
                            RebarUse.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, mX2 - mX1)
                            RebarUse.PlaceCode = RebarPlacementCodes.None

                            Ext1 = New sRebarExtentStrip(mExtID1, RebarUse, 2, CLine, mHoH, mHoH, mX1, mX2, mOffsets.CallX, mOffsets.BarY, mOffsets.BarDy)
                            Ext1.FlipX = True
                            Ext1.Bar1Perc = Math.Min(.Items(i).RuleLimits.PercL, .Items(i).RuleLimits.PercR)
                            Ext1.AstLimitCheck = Limit
                            Extent = 1
                            .Items(i).BarExts.Items = New iRebarExtent(Extent) {}
                            .Items(i).BarExts.Items(1) = Ext1
                        End If


                    End If
                End If
            End With
        Next
        If CombineCalls Then
            Call CombineOverlapingCalls()
        End If

        'do the culling of the bars that are not inside the slab
        For i = 1 To mCount
            Try
                With AstProf.Peaks

                    Dim mExt As sRebarExtentStrip = CType(.Items(i).BarExts.Items(1), sRebarExtentStrip)
                    Dim mCallP As sPoint2D = mExt.GetCallOutPlanLocationLocal
                    mCallP.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    If Not Quad.CheckPointInside(mCallP) Then
                        .Items(i).BarExts.Items = New iRebarExtent(0) {}
                    End If

                End With


            Catch ex As Exception

            End Try
        Next

    End Function

    ''' <summary>
    ''' Merges the extents of consecutive peaks when the first bar of peak i reaches past, or comes
    ''' within 12 of, the start of peak i+1's first bar, and the joint span is under 400. The
    ''' survivor takes the combined length and the other peak's list is emptied. Because peak i+1
    ''' can absorb peak i and then be compared with peak i+2, merges can chain to the right. Any
    ''' exception, such as an emptied list, skips that pair.
    ''' </summary>
    Private Sub CombineOverlapingCalls()


        Dim mCount As Integer = AstProf.Peaks.Count
        Dim CombineX As Double = 12

        For i As Integer = 1 To mCount - 1
            Try
                Dim mExt1, mExt2 As sRebarExtentStrip
                mExt1 = CType(AstProf.Peaks.Items(i).BarExts.Items(1), sRebarExtentStrip)
                mExt2 = CType(AstProf.Peaks.Items(i + 1).BarExts.Items(1), sRebarExtentStrip)


                ' Example: Bar1X2 150 and the next Bar1X1 160 differ by 10, which is within 12.
                ' With the next Bar1X2 at 300 and this Bar1X1 at 0, the span of 300 is under 400,
                ' so the pair merges.
                If ((mExt1.Bar1X2 > mExt2.Bar1X1) Or (Math.Abs(mExt1.Bar1X2 - mExt2.Bar1X1) <= CombineX)) AndAlso mExt2.Bar1X2 - mExt1.Bar1X1 < 400 Then
                    If mExt2.BarDesig = "" Then
                        mExt2.BarDesig = mExt1.BarDesig
                    End If
                    ' Provided area is the designation's area times the total bar count. A blank
                    ' designation on the second extent is first filled from the first.
                    Dim mA1 As Double = cApp.RebarSet.Area(mExt1.BarDesig) * mExt1.NumbBarsTot
                    Dim mA2 As Double = cApp.RebarSet.Area(mExt2.BarDesig) * mExt2.NumbBarsTot
                    ' For the first pair the second extent always survives. It takes the first's
                    ' bar data when its own area is smaller, and its start moves back to the
                    ' first's start with the first's start code.
                    If i = 1 Then
                        If mA2 < mA1 Then
                            mExt2.BarDesig = mExt1.BarDesig
                            mExt2.NumbBarsTot = mExt1.NumbBarsTot
                            mExt2.Bar1Perc = mExt1.Bar1Perc
                            mExt2.BarPlace = mExt1.BarPlace
                            mExt2.BarPlace2 = mExt1.BarPlace2
                            mExt2.Rebar1.Dia = mExt1.Rebar1.Dia
                            mExt2.Rebar1.Desig = mExt1.Rebar1.Desig
                            mExt2.Rebar2.Dia = mExt1.Rebar2.Dia
                            mExt2.Rebar2.Desig = mExt1.Rebar2.Desig
                        End If
                        mExt2.Bar1X1 = mExt1.Bar1X1
                        mExt2.Rebar1.MakeStraight(mExt1.Rebar1.StartCode, mExt2.Rebar1.EndCode, mExt2.Bar1X2 - mExt2.Bar1X1)
                        ' For second bars, if both extents have one, the survivor's start is
                        ' extended. If only the first has one, it is copied whole.
                        If mExt2.Bar2X2 - mExt2.Bar2X1 > 0 Then
                            If mExt1.Bar2X2 - mExt1.Bar2X1 > 0 Then
                                mExt2.Bar2X1 = mExt1.Bar2X1
                                mExt2.Rebar2.MakeStraight(mExt1.Rebar2.StartCode, mExt2.Rebar2.EndCode, mExt2.Bar2X2 - mExt2.Bar2X1)
                            End If
                        Else
                            If mExt1.Bar2X2 - mExt1.Bar2X1 > 0 Then
                                mExt2.Bar2X1 = mExt1.Bar2X1
                                mExt2.Bar2X2 = mExt1.Bar2X2
                                mExt2.Rebar2.MakeStraight(mExt1.Rebar2.StartCode, mExt1.Rebar2.EndCode, mExt2.Bar2X2 - mExt2.Bar2X1)
                            End If
                        End If
                        AstProf.Peaks.Items(i + 1).BarExts.Items(1) = mExt2
                        mExt1.Alive = False
                        AstProf.Peaks.Items(i).BarExts.Items = New iRebarExtent(0) {}
                    Else
                        'do the length
                        If mA1 > mA2 Then
                            ' The first extent grows right to the second's end and takes its end
                            ' code. Second bars are joined only if both extents have one.
                            mExt1.Bar1X2 = mExt2.Bar1X2
                            mExt1.Rebar1.MakeStraight(mExt1.Rebar1.StartCode, mExt2.Rebar1.EndCode, mExt1.Bar1X2 - mExt1.Bar1X1)
                            'do bar 2
                            If mExt1.Bar2X2 - mExt1.Bar2X1 > 0 AndAlso mExt2.Bar2X2 - mExt2.Bar2X1 > 0 Then
                                mExt1.Bar2X2 = mExt2.Bar2X2
                                mExt1.Rebar2.MakeStraight(mExt1.Rebar2.StartCode, mExt2.Rebar2.EndCode, mExt1.Bar2X2 - mExt1.Bar2X1)
                            End If
                            'expand ext1
                            AstProf.Peaks.Items(i).BarExts.Items(1) = mExt1
                            mExt2.Alive = False
                            AstProf.Peaks.Items(i + 1).BarExts.Items = New iRebarExtent(0) {}
                        Else
                            'expand ext2
                            mExt2.Bar1X1 = mExt1.Bar1X1
                            mExt2.Rebar1.MakeStraight(mExt1.Rebar1.StartCode, mExt2.Rebar1.EndCode, mExt2.Bar1X2 - mExt2.Bar1X1)
                            If mExt2.Bar2X2 - mExt2.Bar2X1 > 0 AndAlso mExt1.Bar2X2 - mExt1.Bar2X1 > 0 Then
                                mExt2.Bar2X1 = mExt1.Bar2X1
                                mExt2.Rebar2.MakeStraight(mExt1.Rebar2.StartCode, mExt2.Rebar2.EndCode, mExt2.Bar2X2 - mExt2.Bar2X1)
                            End If
                            AstProf.Peaks.Items(i + 1).BarExts.Items(1) = mExt2
                            mExt1.Alive = False
                            AstProf.Peaks.Items(i).BarExts.Items = New iRebarExtent(0) {}
                        End If
                    End If


                End If

            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Collects the bar lines of every extent across all peaks and tags each with Peak and Ext plus
    ''' three-digit indices. Each line also gets the slab level plus BarOffset and this region's
    ''' IDName. The result is cached in BarLines. Example tag: Peak002\Ext001, which is 14
    ''' characters and is parsed back by the call methods.
    ''' </summary>
    Public Function GenerateAllBarsAsLines() As sRebarShapeClines
        Dim mLines As sRebarShapeClines

        For i As Integer = 1 To AstProf.Peaks.Count
            Dim mPeak As sSDAstPeak
            mPeak = AstProf.Peaks(i)
            For j As Integer = 1 To mPeak.BarExts.Count
                mPeak = AstProf.Peaks(i)
                Dim mExt As sRebarExtentStrip = CType(mPeak.BarExts(j), sRebarExtentStrip)
                Dim mLins As sRebarShapeClines = mExt.GenerateAllBarsAsLines(Me)
                For k As Integer = 1 To mLins.Count
                    mLins.Items(k).CLine.Tag = "Peak" & Format(i, "00#") & "\Ext" & Format(j, "00#")
                    mLins.Items(k).CLine.LevelZ = Quad.LevelZ + BarOffset
                    mLins.Items(k).CLine.IDName = IDName
                Next
                mLines.Add(mLins)
            Next
        Next
        BarLines = mLines
        Return mLines
    End Function

    ''' <summary>
    ''' Clips a bar line to this quad only if it belongs to this region, matched by IDName. Lines of
    ''' other regions are returned marked alive. The line is split at the quad edges and pieces
    ''' whose midpoint lies inside are kept. Exactly one kept piece replaces the line; no kept piece
    ''' marks it dead.
    ''' </summary>
    Public Function ClipBarLineIfInside(ByVal inLine As sRebarShapeCline) As sRebarShapeCline
        Dim bIn As Boolean = False
        If inLine.CLine.IDName = IDName Then
            bIn = True
        End If

        If bIn Then
            Dim mLins As sLines2D = Quad.GetLines
            Dim mLins2 As sLines2D = inLine.CLine.DevideByLines(mLins)
            If mLins2.Count > 1 Then
                'do the one line in - other all other removed

                For j As Integer = 1 To mLins2.Count
                    mLins2.Lines(j).Alive = False
                Next
                ' All pieces are first marked dead, so only those passing the inside test survive
                ' the Purge.
                For j As Integer = 1 To mLins2.Count
                    Dim mPs As sPoint2D = mLins2(j).GetMidPoint
                    If Quad.CheckPointInside(mPs) Then
                        mLins2.Lines(j).Alive = True
                    End If
                Next


                mLins2.Purge()
                If mLins2.Count = 1 Then
                    inLine.CLine = mLins2(1)
                    inLine.CLine.Alive = True
                    Return inLine
                ElseIf mLins2.Count = 0 Then
                    inLine.CLine.Alive = False
                    Return inLine
                End If
            Else
                inLine.CLine.Alive = True
                Return inLine
            End If
        Else
            inLine.CLine.Alive = True
            Return inLine
        End If
    End Function

    ''' <summary>
    ''' Splits bar lines at the quad edges and keeps the pieces whose midpoint is inside.
    ''' </summary>
    Private Function GetBarLinesInsideQuad(ByVal inLins As sRebarShapeClines) As sRebarShapeClines

        'generate the extent lines if needed
        Dim mLins As sLines2D = Quad.GetLines
        Dim mPs As New sPoint2D
        For i As Integer = 1 To inLins.Count
            ' Each source line's Pt1 tag is set to its index, so the tag on each kept piece can be
            ' turned back into the bar shape of the line it came from.
            inLins.Items(i).CLine.Pt1.Tag = i.ToString
        Next
        Dim mLins2 As sLines2D = inLins.GetLines
        mLins2.DevideForLineIntersections(mLins, False)
        For i As Integer = 1 To mLins2.Count
            mLins2.Lines(i).Alive = False
        Next
        For i As Integer = 1 To mLins2.Count
            mPs = mLins2(i).GetMidPoint
            If Quad.CheckPointInside(mPs) Then
                mLins2.Lines(i).Alive = True
            End If
        Next
        mLins2.Purge()

        'check which is inside the quad
        Dim mLines As New sRebarShapeClines(mLins2.Count)
        For i As Integer = 1 To mLins2.Count
            mLines.Items(i).CLine = mLins2(i)
            ' CInt of the piece's Pt1 tag gives the index of its source line in inLins.
            Dim ID As Integer = CInt(mLins2.Lines(i).Pt1.Tag)
            mLines.Items(i).BarShape = inLins.Items(ID).BarShape
        Next
        Return mLines
    End Function

    ''' <summary>
    ''' Returns the points where a section line crosses the cached BarLines, in section coordinates.
    ''' The points are moved so the section start is the origin, rotated by the section angle, and
    ''' raised to Quad.LevelZ plus BarOffset. Point diameters are capped at 1.
    ''' </summary>
    Public Function GetBarsInSection(ByVal inLine As sLine2D) As sPoints2D


        Dim mCount As Integer = BarLines.Count
        Dim mPs(0) As sPoint2D
        Dim mPoints As New sPoints2D(mCount)
        Dim ip As Integer = 0

        For i As Integer = 1 To mCount
            ' A False result from CheckIntersectionWithLine counts as a hit, and the crossing is
            ' read from mPs(1).
            Dim bOut As Boolean = inLine.CheckIntersectionWithLine(BarLines(i).CLine, mPs)
            If Not bOut Then
                ip += 1
                mPoints(ip) = mPs(1)
                mPoints.Points(ip).Dia = BarLines(i).CLine.Pt1.Dia
                If mPoints.Points(ip).Dia > 1 Then mPoints.Points(ip).Dia = 1
            End If
        Next

        ' The array was sized for every bar line and is trimmed to the hits. With no hits only
        ' index 0 remains and no transform is applied.
        ReDim Preserve mPoints.Points(ip)

        If ip > 0 Then
            Dim mAngle As Double = inLine.AngleDeg
            mPoints.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
            mPoints.Rotate(mAngle)
            Dim mElevation As Double = Quad.LevelZ + BarOffset
            mPoints.Move(0, mElevation)
        End If

        Return mPoints
    End Function


    ''' <summary>
    ''' Builds one two-dot call-out across the bars a section line crosses. The label comes from the
    ''' extent of the last line hit, found by parsing its tag. The dots span the two extreme points
    ''' after sorting by X in descending order, and copies lifted by inDy carry the text.
    ''' </summary>
    Public Function GetBarCallsInSection(ByVal inLine As sLine2D, ByVal inDy As Double) As sLineDotCalls

        Dim mCount As Integer = BarLines.Count
        Dim mPs(0) As sPoint2D
        Dim mPoints As New sPoints2D(mCount)
        Dim ip As Integer = 0
        Dim mLastMark As Integer = 0
        Dim mLin As sLineDotCalls

        For i As Integer = 1 To mCount
            Dim bOut As Boolean = inLine.CheckIntersectionWithLine(BarLines(i).CLine, mPs)
            If Not bOut Then
                ip += 1
                mLastMark = i
                mPoints(ip) = mPs(1)
                mPoints.Points(ip).Dia = BarLines.Items(i).CLine.Pt1.Dia
                mPoints.Points(ip).IDName = BarLines.Items(i).CLine.IDName
                ' Drawn diameters are capped at 2, and a zero diameter becomes 0.5.
                If mPoints.Points(ip).Dia > 2 Then mPoints.Points(ip).Dia = 2
                If mPoints.Points(ip).Dia = 0 Then mPoints.Points(ip).Dia = 0.5
            End If
        Next

        ReDim Preserve mPoints.Points(ip)

        ' A call-out needs at least two hits, and the last line hit must not be the first bar
        ' line.
        If ip > 1 And mLastMark > 1 Then
            Dim mLabelMark As String
            Dim mExt As sRebarExtentStrip
            Dim mTag As String = BarLines.Items(mLastMark).CLine.Tag
            If mTag <> "" Then
                ' Tag layout from GenerateAllBarsAsLines is Peak, three digits, \Ext, three
                ' digits. Characters 4 to 6 therefore give the peak index and characters 11 to 13
                ' the extent index.
                If mTag.Length = 14 Then
                    Dim mPeak As Integer = CInt(mTag.Substring(4, 3))
                    Dim mExtID As Integer = CInt(mTag.Substring(11, 3))
                    Dim mPk As sSDAstPeak = AstProf.Peaks(mPeak)
                    mExt = CType(mPk.BarExts(mExtID), sRebarExtentStrip)
                    mLabelMark = cAppDet.GenerateRebarCall(mExt.BarMark, mExt.BarDesig, mExt.BarPlace)
                End If
            End If
            mLin = New sLineDotCalls(1)

            Dim mAngle As Double = inLine.AngleDeg
            mPoints.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
            mPoints.Rotate(mAngle)
            Dim mElevation As Double = Quad.LevelZ + BarOffset
            mPoints.Move(0, mElevation)

            Dim axis As String = "X"
            Dim bAscending As Boolean = False
            mPoints.SortByCordinate(axis, bAscending)


            Dim mDot1 As New sCallOut2D(mLabelMark)
            mDot1.COType = CallOutTypes.TwoDotCall
            mDot1.Points = New sPoints2D(4)

            ' After sorting, points 1 and ip are the extreme dots. Points 3 and 4 repeat them
            ' lifted by inDy, and the text sits midway between them at the level plus inDy.
            mDot1.Points(1) = mPoints(1)
            mDot1.Points(2) = mPoints(ip)
            mDot1.Points(3) = mPoints(1)
            mDot1.Points(4) = mPoints(ip)
            mDot1.Points.Points(3).Move(0, inDy)
            mDot1.Points.Points(4).Move(0, inDy)
            mDot1.PointsGlobal = True
            mDot1.TextPt.RefPoint = New sPoint2D((mPoints(1).X + mPoints(ip).X) / 2, mElevation + inDy)
            mLin.Items(1).Dots = mPoints
            mLin.Items(1).CallOut = mDot1
        End If

        Return mLin
    End Function

    ''' <summary>
    ''' Draws the first bar of each extent whose plan centre line, moved and rotated into the
    ''' elevation line's frame, is within 10 degrees of that line. The line's offset must also lie
    ''' inside the extent's half-widths. Each drawn bar is rebuilt as a straight shape of its own
    ''' length and placed at its X along the line.
    ''' </summary>
    Public Function GetBarsInElevation(ByVal inLine As sLine2D, ByVal inViewDepth As Double) As sPolyLines2D
        Dim mAngle As Double = inLine.AngleDeg

        Dim mLine2 As sLine2D = inLine.Duplicate
        Dim mRefX As Double = -inLine.Pt1.X
        mLine2.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        If Not cApp.IsEqual(mAngle, 0) Then
            mLine2.Rotate(mAngle)
        End If
        Dim mExt As sRebarExtentStrip
        Dim mLines As New sPolyLines2D
        For i As Integer = 1 To AstProf.Peaks.Count
            Dim mPk As sSDAstPeak = AstProf.Peaks(i)
            For j As Integer = 1 To mPk.BarExts.Count
                mPk = AstProf.Peaks(i)
                mExt = CType(mPk.BarExts(j), sRebarExtentStrip)
                Dim mLine1 As sLine2D = mExt.GetPlanCLine
                mRefX = -inLine.Pt1.X + mLine1.Pt1.X
                mLine1.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
                If Not cApp.IsEqual(mAngle, 0) Then
                    mLine1.Rotate(mAngle)
                End If
                If mLine1.AngleDeg <= 10 Then

                    ' YLeft bounds negative offsets and YRight bounds zero or positive ones.
                    ' Example: Pt1.Y -20 with YLeft 60 passes, while Pt1.Y 70 with YRight 60
                    ' fails.
                    If (mLine1.Pt1.Y < 0 AndAlso Math.Abs(mLine1.Pt1.Y) <= mExt.YLeft) Or (mLine1.Pt1.Y >= 0 AndAlso Math.Abs(mLine1.Pt1.Y) <= mExt.YRight) Then
                        'Line in  Quad
                        Dim mQuad As sPolygon2D = Quad.Duplicate
                        mQuad.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
                        If Not cApp.IsEqual(mAngle, 0) Then
                            mQuad.Rotate(mAngle)
                        End If
                        Dim mLins As sLines2D = mQuad.GetLinesInside(mLine1)
                        Dim mX1 As Double = mLins(1).Pt1.X
                        Dim mX2 As Double = mLins(1).Pt2.X

                        'adjusts x1 and x2 circa 20/07/2017
                        mX1 = mExt.Bar1X1
                        mX2 = mExt.Bar1X2

                        Dim mRebar As New sRebarShape(mExt.Rebar1.Desig, mExt.Rebar1.Dia)
                        mRebar.MakeStraight(mExt.Rebar1.StartCode, mExt.Rebar1.EndCode, mX2 - mX1)
                        Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                        If mExt.FlipX Then
                            mPline.MirrorAboutX()
                        End If
                        If mExt.FlipY Then
                            mPline.MirrorAboutY()
                        End If
                        Dim mY As Double = Quad.LevelZ + BarOffset
                        ' mRefX is the centre line's plan start X relative to the elevation line's
                        ' start X, so adding Bar1X1 places the bar along the elevation.
                        mPline.Move(mRefX + mExt.Bar1X1, mY)

                        mLines.Add(mPline)
                    End If
                End If
            Next
        Next
        Return mLines
    End Function

    ''' <summary>
    ''' Builds elevation call-outs for both bars of each extent. The extent centre line is rotated
    ''' back by inDRCLine's angle, moved to inDRCLine's start, and then taken into the elevation
    ''' line's frame. Only near-parallel lines, with a Y change under 12, whose strip straddles the
    ''' line are drawn. Bars are clipped to the range from 0 to the line length, pieces of 12 or
    ''' less are dropped, and the labels are joined with a plus sign.
    ''' </summary>
    Public Function GetBarCallsInElevation(ByVal inLine As sLine2D, ByVal inViewDepth As Double, ByVal inCallXFact As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inDRCLine As sLine2D, ByVal inShowSecondBarLayer As Boolean) As sLineDotCalls

        Dim mAngle As Double = inLine.AngleDeg

        Dim mLine2 As sLine2D = inLine.Duplicate
        mLine2.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        If Not cApp.IsEqual(mAngle, 0) Then
            mLine2.Rotate(mAngle)
        End If

        Dim mExt As sRebarExtentStrip
        Dim mLines As sPolyLines2D
        Dim mLins As sLineDotCalls
        Dim mMinLen As Double = 12
        Dim mL As Double = mLine2.Length

        Dim denx As Double = 0
        ' Only when inShowSecondBarLayer is set is the second bar drawn one unit further in
        ' BarOffset's sign direction, with a dimension line between the layers. Otherwise both
        ' bars share one level.
        If inShowSecondBarLayer Then denx = 1 'make this an optional thing

        For i As Integer = 1 To AstProf.Peaks.Count
            Dim mPk As sSDAstPeak = AstProf.Peaks(i)
            For j As Integer = 1 To mPk.BarExts.Count
                mPk = AstProf.Peaks(i)
                mExt = CType(mPk.BarExts(j), sRebarExtentStrip)

                Dim mCline As sLine2D
                'okay line was plumb with the C.S.
                mCline = mExt.CLine.ToLine2D
                mCline.Rotate(-inDRCLine.AngleDeg)
                mCline.Move(inDRCLine.Pt1.X, inDRCLine.Pt1.Y)
                mCline.Move(-inLine.Pt1.X, -inLine.Pt1.Y)

                If Not cApp.IsEqual(mAngle, 0) Then
                    mCline.Rotate(mAngle)
                End If


                ' The strip counts as visible when the far side, offset by YRight and BarDy, is
                ' below the line and the near side, offset by YLeft, BarDy and the view depth, is
                ' above it.
                If Math.Abs(mCline.Pt1.Y - mCline.Pt2.Y) < mMinLen Then
                    Dim mY2 As Double = mCline.Pt1.Y - mExt.YRight - mExt.BarDy
                    Dim mY3 As Double = mCline.Pt1.Y + mExt.YLeft + mExt.BarDy + inViewDepth
                    Dim mLabel1 As String = ""
                    Dim mLabel2 As String = ""
                    Dim mLin1 As New sLineDotCall
                    Dim mDimL1 As New sDimLine2D
                    Dim mY6 As Double = 0
                    Dim mY7 As Double = 0

                    ' Example: Pt1.Y 10, YRight 60, YLeft 60, BarDy 5 and view depth 100 give -55
                    ' and 175, so the strip is visible.
                    If (mY2 < 0 And mY3 > 0) Then
                        'goes here can see top bars
                        If mCline.Pt2.X > mCline.Pt1.X Then
                            ' When the line runs forward, each bar X is the extent offset plus the
                            ' centre line's start X. A bar clipped at either end gets a cut code
                            ' at that end.
                            Dim mX1 As Double = mExt.Bar1X1 + mCline.Pt1.X
                            Dim mX2 As Double = mExt.Bar1X2 + mCline.Pt1.X
                            Dim mX3 As Double = mExt.Bar2X1 + mCline.Pt1.X
                            Dim mX4 As Double = mExt.Bar2X2 + mCline.Pt1.X
                            If (mX1 < mL And mX2 > 0) Then
                                If mX1 < 0 Then
                                    mX1 = 0
                                    mExt.Rebar1.StartCode = RebarEndCodes.Cut
                                End If
                                If mX2 > mL Then
                                    mX2 = mL
                                    mExt.Rebar1.EndCode = RebarEndCodes.Cut
                                End If
                                If mX2 - mX1 > mMinLen Then
                                    Dim mRebar As New sRebarShape(mExt.Rebar1.Desig, mExt.Rebar1.Dia)
                                    Dim mR2 As Double = mCline.Length
                                    mRebar.MakeStraight(mExt.Rebar1.StartCode, mExt.Rebar1.EndCode, mX2 - mX1)
                                    Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                    If mExt.FlipX Then
                                        mPline.MirrorAboutX()
                                    End If
                                    If mExt.FlipY Then
                                        mPline.MirrorAboutY()
                                    End If
                                    mY6 = Quad.LevelZ + BarOffset
                                    mPline.Move(mX1, mY6)

                                    mLines.Add(mPline)
                                    mLabel1 = cAppDet.GenerateRebarCall(mExt.Rebar1.Mark, mExt.Rebar1.Desig, mExt.Rebar1.PlaceCode)
                                    mLin1.Lines.Add(mPline)
                                End If
                            End If


                            If (mX3 < mL And mX4 > 0) Then
                                If mX3 < 0 Then
                                    mX3 = 0
                                    mExt.Rebar2.StartCode = RebarEndCodes.Cut
                                End If
                                If mX4 > mL Then
                                    mX4 = mL
                                    mExt.Rebar2.EndCode = RebarEndCodes.Cut
                                End If
                                If mX4 - mX3 > mMinLen Then
                                    Dim mRebar As New sRebarShape(mExt.Rebar2.Desig, mExt.Rebar2.Dia)
                                    Dim mR2 As Double = mX4 - mX3
                                    mRebar.MakeStraight(mExt.Rebar2.StartCode, mExt.Rebar2.EndCode, mR2)
                                    Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                    If mExt.FlipX Then
                                        mPline.MirrorAboutX()
                                    End If
                                    If mExt.FlipY Then
                                        mPline.MirrorAboutY()
                                    End If
                                    ' The second bar's level is offset by denx in BarOffset's
                                    ' direction, so with denx 0 it overlays the first bar.
                                    mY7 = Quad.LevelZ + BarOffset + denx * Math.Sign(BarOffset)
                                    mPline.Move(mX3, mY7)
                                    mLines.Add(mPline)
                                    mLabel2 = cAppDet.GenerateRebarCall(mExt.Rebar2.Mark, mExt.Rebar2.Desig, mExt.Rebar2.PlaceCode)
                                    mLin1.Lines.Add(mPline)

                                    If denx > 0 Then
                                        mDimL1 = New sDimLine2D("0", 0, 0, 0, denx * Math.Sign(BarOffset))
                                        mDimL1.Move(mX3 + (mX4 - mX3) * 0.5, Quad.LevelZ + BarOffset)
                                        mLin1.DimLines.Add(mDimL1)

                                    End If
                                End If
                            End If

                            ' A label for either bar alone is used as it is; two labels become one
                            ' joined call-out.
                            If mLabel1 <> "" Then
                                If mLabel2 <> "" Then
                                    mLabel1 &= "+" & mLabel2
                                End If
                            Else
                                mLabel1 = mLabel2
                            End If
                            If mLabel1 <> "" Then
                                ' The call-out is placed along the first bar at the inCallXFact
                                ' fraction, at the first bar's level.
                                mLin1.CallOut = New sCallOut2D(mLabel1, mX1 + (mX2 - mX1) * inCallXFact, mY6, inDx, inDy)
                                mLins.Add(mLin1)
                            End If
                        Else
                            ' When the line runs backward, positions are measured back from the
                            ' line's end. Example: length 200, Bar1X1 10, Bar1X2 150 and Pt2.X 50
                            ' give mX1 100 and mX2 240.
                            Dim mL5 As Double = mCline.Length
                            Dim mX1 As Double = mL5 - mExt.Bar1X2 + mCline.Pt2.X
                            Dim mX2 As Double = mL5 - mExt.Bar1X1 + mCline.Pt2.X
                            Dim mX3 As Double = mL5 - mExt.Bar2X2 + mCline.Pt2.X
                            Dim mX4 As Double = mL5 - mExt.Bar2X1 + mCline.Pt2.X
                            ' Because the bar is reversed, clipping at X 0 cuts the bar's end code
                            ' and clipping at the line length cuts its start code.
                            If (mX1 < mL And mX2 > 0) Then
                                If mX1 < 0 Then
                                    mX1 = 0
                                    mExt.Rebar1.EndCode = RebarEndCodes.Cut
                                End If
                                If mX2 > mL Then
                                    mX2 = mL
                                    mExt.Rebar1.StartCode = RebarEndCodes.Cut
                                End If
                                If Math.Abs(mX2 - mX1) > mMinLen Then
                                    Dim mRebar As New sRebarShape(mExt.Rebar1.Desig, mExt.Rebar1.Dia)
                                    Dim mR2 As Double = mCline.Length
                                    ' End and start codes are passed in swapped order, so the
                                    ' drawn shape matches the reversed direction.
                                    mRebar.MakeStraight(mExt.Rebar1.EndCode, mExt.Rebar1.StartCode, Math.Abs(mX2 - mX1))
                                    Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                    If mExt.FlipX Then
                                        mPline.MirrorAboutX()
                                    End If
                                    If mExt.FlipY Then
                                        mPline.MirrorAboutY()
                                    End If
                                    mY6 = Quad.LevelZ + BarOffset
                                    mPline.Move(mX1, mY6)
                                    mLines.Add(mPline)

                                    mLabel1 = cAppDet.GenerateRebarCall(mExt.Rebar1.Mark, mExt.Rebar1.Desig, mExt.Rebar1.PlaceCode)
                                    mLin1.Lines.Add(mPline)

                                End If

                            End If
                            If (mX3 < mL And mX4 > 0) Then
                                If mX3 < 0 Then
                                    mX3 = 0
                                    mExt.Rebar2.EndCode = RebarEndCodes.Cut
                                End If
                                If mX4 > mL Then
                                    mX4 = mL
                                    mExt.Rebar2.StartCode = RebarEndCodes.Cut
                                End If
                                If Math.Abs(mX4 - mX3) > mMinLen Then
                                    Dim mRebar As New sRebarShape(mExt.Rebar2.Desig, mExt.Rebar2.Dia)
                                    Dim mR2 As Double = Math.Abs(mX4 - mX3)
                                    mRebar.MakeStraight(mExt.Rebar2.EndCode, mExt.Rebar2.StartCode, mR2)
                                    Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                    If mExt.FlipX Then
                                        mPline.MirrorAboutX()
                                    End If
                                    If mExt.FlipY Then
                                        mPline.MirrorAboutY()
                                    End If
                                    mY7 = Quad.LevelZ + BarOffset + denx * Math.Sign(BarOffset)
                                    mPline.Move(mX3, mY7)
                                    mLines.Add(mPline)
                                    mLabel2 = cAppDet.GenerateRebarCall(mExt.Rebar2.Mark, mExt.Rebar2.Desig, mExt.Rebar2.PlaceCode)
                                    mLin1.Lines.Add(mPline)
                                    If denx > 0 Then
                                        mDimL1 = New sDimLine2D("0", 0, 0, 0, denx * Math.Sign(BarOffset))
                                        mDimL1.Move(mX3 + Math.Abs(mX4 - mX3) * 0.5, Quad.LevelZ + BarOffset)
                                        mLin1.DimLines.Add(mDimL1)

                                    End If
                                End If
                            End If
                            If mLabel1 <> "" Then
                                If mLabel2 <> "" Then
                                    mLabel1 &= "+" & mLabel2
                                End If

                            Else
                                mLabel1 = mLabel2
                            End If
                            If mLabel1 <> "" Then
                                mLin1.CallOut = New sCallOut2D(mLabel1, mX1 + Math.Abs(mX2 - mX1) * inCallXFact, mY6, inDx, inDy)
                                mLins.Add(mLin1)
                            End If
                        End If
                    End If

                End If
            Next
        Next
        Return mLins
    End Function

    ''' <summary>
    ''' Older variant that works from the cached BarLines rather than the extents directly. It draws
    ''' lines lying within the elevation line's X range and between -1 and the view depth in Y. The
    ''' first bar takes the centre line's own length. The second bar is offset by its start
    ''' difference and drawn one unit further in BarOffset's direction, with its call-out at the
    ''' complementary fraction.
    ''' </summary>
    Public Function GetBarCallsInElevationOld(ByVal inLine As sLine2D, ByVal inViewDepth As Double, ByVal inCallXFact As Double, ByVal inDx As Double, ByVal inDy As Double) As sLineDotCalls

        Dim mAngle As Double = inLine.AngleDeg

        Dim mLine2 As sLine2D = inLine.Duplicate
        mLine2.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        If Not cApp.IsEqual(mAngle, 0) Then
            mLine2.Rotate(mAngle)
        End If
        Dim mRefx As Double = 0

        Dim mExt As sRebarExtentStrip
        Dim mLines As sPolyLines2D
        Dim mLins As sLineDotCalls
        Dim mMinLen As Double = 12
        Dim denx As Double = 1

        For i As Integer = 1 To BarLines.Count
            Dim mCline As sLine2D = BarLines(i).Duplicate.CLine
            mCline.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
            If Not cApp.IsEqual(mAngle, 0) Then
                mCline.Rotate(mAngle)
            End If
            ' A line must lie wholly within the elevation line's X range, and both its ends must
            ' lie from -1 up to the view depth in Y.
            If mCline.Pt1.X >= mLine2.Pt1.X And mCline.Pt2.X <= mLine2.Pt2.X Then
                If mCline.Pt1.Y >= -1 And mCline.Pt1.Y < inViewDepth And mCline.Pt2.Y >= -1 And mCline.Pt2.Y < inViewDepth Then


                    Dim mTag As String = BarLines(i).CLine.Tag
                    If mTag <> "" Then
                        ' Only tags in the 14-character layout from GenerateAllBarsAsLines are
                        ' parsed into peak and extent indices.
                        If mTag.Length = 14 Then
                            Dim mPeak As Integer = CInt(mTag.Substring(4, 3))
                            Dim mExtID As Integer = CInt(mTag.Substring(11, 3))
                            Dim mPk As sSDAstPeak = AstProf.Peaks(mPeak)
                            mExt = CType(mPk.BarExts(mExtID), sRebarExtentStrip)
                            Dim mX1, mX2, mX3, mX4 As Double
                            mX1 = mExt.Bar1X1
                            mX2 = mExt.Bar1X2
                            mX3 = mExt.Bar2X1
                            mX4 = mExt.Bar2X2
                            If mX2 - mX1 > mMinLen Then
                                Dim mRebar As New sRebarShape(mExt.Rebar1.Desig, mExt.Rebar1.Dia)
                                Dim mR2 As Double = mCline.Length
                                mRebar.MakeStraight(mExt.Rebar1.StartCode, mExt.Rebar1.EndCode, mR2)
                                Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                If mExt.FlipX Then
                                    mPline.MirrorAboutX()
                                End If
                                If mExt.FlipY Then
                                    mPline.MirrorAboutY()
                                End If
                                Dim mY As Double = Quad.LevelZ + BarOffset
                                mRefx = mCline.Pt1.X
                                mPline.Move(mRefx, mY)

                                mLines.Add(mPline)
                                Dim mLabel As String = cAppDet.GenerateRebarCall(mExt.Rebar1.Mark, mExt.Rebar1.Desig, mExt.Rebar1.PlaceCode)
                                Dim mLin As sLineDotCall
                                mLin.Lines.Add(mPline)
                                mLin.CallOut = New sCallOut2D(mLabel, mRefx + (mX2 - mX1) * inCallXFact, mY, inDx, inDy)
                                mLins.Add(mLin)
                            End If

                            If mX4 - mX3 > mMinLen Then
                                Dim mRebar As New sRebarShape(mExt.Rebar2.Desig, mExt.Rebar2.Dia)
                                Dim mR2 As Double = mX4 - mX3
                                mRebar.MakeStraight(mExt.Rebar2.StartCode, mExt.Rebar2.EndCode, mR2)
                                Dim mPline As sPolyLine2D = mRebar.GetElevationViewPline
                                If mExt.FlipX Then
                                    mPline.MirrorAboutX()
                                End If
                                If mExt.FlipY Then
                                    mPline.MirrorAboutY()
                                End If
                                Dim mY As Double = Quad.LevelZ + BarOffset + denx * Math.Sign(BarOffset)
                                ' The second bar starts at the centre line's start plus the gap
                                ' between the two bars' start offsets.
                                mRefx = mCline.Pt1.X + (mX3 - mX1)
                                mPline.Move(mRefx, mY)
                                mLines.Add(mPline)
                                Dim mLabel As String = cAppDet.GenerateRebarCall(mExt.Rebar2.Mark, mExt.Rebar2.Desig, mExt.Rebar2.PlaceCode)
                                Dim mLin As sLineDotCall
                                mLin.Lines.Add(mPline)
                                mLin.CallOut = New sCallOut2D(mLabel, mRefx + (mX4 - mX3) * (1 - inCallXFact), mY, inDx, inDy)
                                If denx > 0 Then
                                    Dim mDimL As New sDimLine2D("0", 0, 0, 0, denx * Math.Sign(BarOffset))
                                    mDimL.Move(mRefx + (mX4 - mX3) * 0.5, Quad.LevelZ + BarOffset)
                                    mLin.DimLines.Add(mDimL)
                                End If

                                mLins.Add(mLin)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return mLins
    End Function


    ''' <summary>
    ''' Writes only IDName, BarOffset and the nested profile under XMLTag, defaulting the tag to
    ''' DetailTrapezoid. The other fields are not written.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean

        If XMLTag = "" Then XMLTag = "DetailTrapezoid"
        With inFile

            .WriteNodeStart(XMLTag, inTabs)
            .WriteValueLine("IDName", IDName, inTabs + 1)
            .WriteValueLine("BarOffset", cApp.DblToStr(BarOffset), inTabs + 1)
            Call AstProf.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With

    End Function

    ''' <summary>
    ''' Reads lines until EOF or an end tag, filling the same three items. The profile reads its own
    ''' block up to its own end tag.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        With inFile
            Do Until .EOF
                .ReadNextLine()
                ' Tag matching here is case-insensitive under Option Compare Text. Tags not listed
                ' are passed over.
                Select Case .TagText
                    Case "IDName"
                        IDName = .ValString
                    Case "BarOffset"
                        BarOffset = .ValDouble
                    Case "SDAstProfile"
                        AstProf.ReadFromXML(inFile, .TagTextEnd)


                    ' Either the caller's inEndTag or the closing form of XMLTag ends the loop.
                    Case inEndTag, "/" & XMLTag
                        Exit Do
                End Select
            Loop
        End With
    End Function

    ''' <summary>
    ''' Passes the previous region's profile to the profile's own synchronise step; nothing else is
    ''' compared.
    ''' </summary>
    Public Function SynchoriseWithPrevious(ByVal inPrev As sDetailTrapezoid) As FunctionResponse

        'add all the peak changes into here
        Call AstProf.SynchoriseWithPrevious(inPrev.AstProf)


    End Function

End Structure
