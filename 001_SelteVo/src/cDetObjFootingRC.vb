Option Compare Text

''' <summary>
''' The cDetObjFootingRC class is to detail footings in RC
''' </summary>
Public Class cDetObjFootingRC
    Inherits cDetObjMatRC

#Region " Constructor methods. "
    ''' <summary>
    ''' Constructor function to setup the new cDetObjFootingRC class
    ''' </summary>
    Public Sub New()
        ' The XML tag is fixed here, while the member type is always Footing for this constructor.
        Me.XMLTag = "DetObjFootingRC"
        Me.MemberType = MemberTypes.Footing
    End Sub
    ''' <summary>
    ''' Constructor function to include the identification as the footing name and its type
    ''' </summary>
    ''' <param name="inIDName">The identification name of the footing</param>
    ''' <param name="inType">The member type for a footing </param>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        Me.IDName = inIDName
        Me.MemberType = inType
        Me.XMLTag = "DetObjFootingRC"
    End Sub
#End Region

#Region " The check and design variables and their associated properties "
    ''' <summary>
    ''' While True, GenerateRebars returns after collecting the Ast envelopes, and the base design
    ''' in MyBase.GenerateRebars is skipped.
    ''' </summary>
    Private myUseSimpleDesign As Boolean = True
    ''' <summary>
    ''' Envelopes of the largest required steel area: layer A holds strip A bars and layer B holds
    ''' every other strip. MaxY feeds the top bar choice and MaxX the bottom bar choice.
    ''' </summary>
    Private myAstLayerA As New sBounds2D(0)
    Private myAstLayerB As New sBounds2D(0)
    Private myRegX As sFootingDetRegion
    Private myRegY As sFootingDetRegion
#End Region

#Region " Define the SlabDetObject and its associated properties. "
    ''' <summary>
    ''' This property defines the current analysis and design object associated with this footing detailing object.
    ''' </summary>
    Public Overrides Property SDSlabObject() As sSDSlabObject
        '---------------------------------------------------------------
        'The Set routine follows the setup for building the default
        'views that are attached with a footing object.
        '---------------------------------------------------------------
        Set(ByVal value As sSDSlabObject)
            ' mySDObj must be set before DefineDefaultViews, which reads its bounds. myDetPref is
            ' read later by GenerateRebars and GetBotBarsInLayer.
            mySDObj = value
            myDetPref = cAppDet.PrefMain.Memb.Slab
            Call DefineDefaultViews()
        End Set
        Get
            Return mySDObj
        End Get
    End Property
    ''' <summary>
    ''' This routine is setting up the default set of detailing views.
    ''' </summary>
    ''' <remarks>This multiple view definition can be written as it is now
    ''' OR it can be written up to use the existing code in the cDetBaseViews.CreateDefaultDetailDefaultBaseViews  
    ''' routine to read the available view options from the preferences and 
    ''' setup each available option here. This approach may be considered 
    ''' at a later date.
    ''' See the header notes for cDetailedObjects.CreateDefaultDetail.
    ''' </remarks>
    Private Sub DefineDefaultViews()
        '---------------------------------------------------------------
        'Add the default views includes: 
        'Plan 
        '  -> this first view is used to include the group of all 
        '     rebar plan views included in this detail - so a 
        '     FootingRC in plan does not have a rebar section 
        '     placement, so defines which rebar is shown in each layer.
        'Section - repeated for each horizontal and vertical cut line.
        'A footing is cut in plan to show the top bars and bottom bars.
        'Sections are horizontal or vertical to show the rebar groups in 
        'the footing.
        'So, first find the line to place the section, then define the 
        'view box around the defined section line.
        '---------------------------------------------------------------
        Dim iBounds As sBounds2D = mySDObj.ComputeBounds
        '-------------------------------------------------------------------
        myRefPoint = New sPoint2D(iBounds.MinX, iBounds.MinY)
        '--------------------------------------------------------------------------
        Dim iViewBounds As New sBounds3D(0, 0, 0, 0, 0, 0)
        ' Left unassigned. iRef stays empty for every view, sections included, and iPLine stays
        ' empty for the four plan views.
        Dim iPLine As sLine3D  'Empty polyline
        Dim iRef As sPoint3D   'Empty reference point.
        '--------------------------------------------------------------------------
        'Note, since footing is small, then set the default scale to 
        'ScaleX instead of scaleXS
        '--------------------------------------------------------------------------
        Dim iScale As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        ' Plan views use the same value for both scales.
        Dim iXSScale As Double = iScale

        Dim iTempStr As String

        '------------------------------------------------------------------
        'First add the default plan view showing all the longitudinal 
        '   bars as solid lines, and the transverse bars as dashed lines.
        '   Do NOT show the long/transverse bars impacting from the other 
        '   layers of bars. That is what the overlaid view is for. 
        'The caption starts with the overall part name.
        '------------------------------------------------------------------
        iTempStr = Me.Caption
        ' The four plan captions differ only by suffix. The overlaid view uses ':' where the
        ' others use '-'.
        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iTempStr & "-Rebar Plan", _
                        MemberDetViewTypes.Plan, _
                        iScale, iXSScale, iViewBounds, iPLine, iRef, "")
        '--------------------------------------------------------------------------
        'Second add the default plan view showing the top mat only of bars
        '   in a similar size and solid/dashed line manner. The 
        '   caption starts with the overall part name.
        '--------------------------------------------------------------------------
        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iTempStr & "-Top Rebar Plan", _
                        MemberDetViewTypes.PlanTop, _
                        iScale, iXSScale, iViewBounds, iPLine, iRef, "")
        '--------------------------------------------------------------------------
        'Third add the default plan view showing the bottom mat only of bars
        '   in a similar size and solid/dashed line manner. The 
        '   caption starts with the overall part name.
        '--------------------------------------------------------------------------
        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iTempStr & "-Bottom Rebar Plan", _
                        MemberDetViewTypes.PlanBot, _
                        iScale, iXSScale, iViewBounds, iPLine, iRef, "")
        '--------------------------------------------------------------------------
        'Last add the overlaid group of all bars in the Plan Section. This
        'Section follows the standard View caption setup.
        '--------------------------------------------------------------------------
        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iTempStr & ":Rebar Plan", _
                        MemberDetViewTypes.PlanAllBars, _
                        iScale, iXSScale, iViewBounds, iPLine, iRef, "")
        '==========================================================================
        'The following views define the SECTIONS through the footing. 
        'This part of the view caption for displaying the name starts 
        'with the overall part name.
        '--------------------------------------------------------------------------
        iScale = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleXsX
        iXSScale = iScale
        ' The number of cuts comes from the footing preferences, while the scales come from the
        ' slab preferences. The count applies to each direction, so 2 gives four sections; zero or
        ' fewer gives none.
        Dim iNoOfXS As Integer = cAppDet.PrefMain.Memb.Footing.DefScales.NoOfXS
        Dim iLineID As Integer
        Dim LayerID As Double = -1
        Dim Layer As Double = 100

        '.. new variables ..
        Dim iY As Double
        Dim iX As Double
        Dim i As Integer
        Dim Xmax As Double
        Dim Ymax As Double
        Dim Ymin As Double
        Dim Xmin As Double

        ' A fixed offset in model units. It pulls the horizontal view box in from the near and far
        ' faces, and shifts each cut off its division point by a third of its value, which is 12.
        Const cOff As Double = 36

        ' These set the depth of the horizontal view box, cOff inside the far and near faces. The
        ' box is 2 wider than the cut line.
        Ymax = iBounds.Far - cOff
        Ymin = iBounds.Near + cOff

        ' The cut line runs 10% of the width past each side. A width of 100 from MinX 0 gives a
        ' line from -10 to 110 and a box width of 122.
        Xmin = iBounds.MinX - iBounds.Width * 0.1
        Xmax = iBounds.MaxX + iBounds.Width * 0.1

        '--------------------------------------------------------------------------
        '01) Define the horizontal cuts in the footing.
        '--------------------------------------------------------------------------
        Dim iCaption As String
        ' The line ID keeps counting through both loops. With 2 cuts per direction, the horizontal
        ' ones get 1 and 2 and the vertical ones 3 and 4. The ID sets both the caption and the
        ' view's IDTag.
        iLineID = 0

        For i = 1 To iNoOfXS
            iLineID += 1
            ' Cuts split the height into iNoOfXS + 1 equal parts, then shift down by cOff / 3.
            ' With MinY 0, Height 120 and 2 cuts: 40 - 12 = 28 and 80 - 12 = 68.
            iY = iBounds.MinY + iBounds.Height * i / (iNoOfXS + 1) - cOff / 3
            '.. the section 2D cutline ..
            iPLine = New sLine3D(Xmin, iY, 0, Xmax, iY, 0)
            '.. the view box size ..
            iViewBounds = _
            New sBounds3D(-1, Ymax, LayerID, Xmax - Xmin + 2, Ymin, Layer)
            iCaption = iTempStr & "-" & cAppDet.PrefMain.Memb.Footing.DefScales.GetSectionCaption(iLineID)
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), _
            iCaption, MemberDetViewTypes.Section, iScale, iXSScale, iViewBounds, iPLine, iRef, "").IDTag = CStr(iLineID)

        Next i

        '---------------------------------------------------------------
        '02) Define the vertical cuts in the footing.
        '---------------------------------------------------------------
        Ymin = iBounds.MinY - iBounds.Height * 0.1
        ' Vertical cut lines use the same 10% overrun on the height. They get their own view box,
        ' sized along Y to match the vertical cut line.
        Ymax = iBounds.MaxY + iBounds.Height * 0.1
        iViewBounds = _
        New sBounds3D(-1, iBounds.Far - cOff, LayerID, Ymax - Ymin + 2, iBounds.Near + cOff, Layer)
        For i = 1 To iNoOfXS
            iLineID += 1
            ' Vertical cuts shift the other way, by +cOff / 3. With MinX 0, Width 90 and 2 cuts:
            ' 30 + 12 = 42 and 60 + 12 = 72.
            iX = iBounds.MinX + iBounds.Width * i / (iNoOfXS + 1) + cOff / 3
            '------------------------------------------------------------------
            'define the Section line
            '-------------------------------------------------------------------
            iPLine = New sLine3D(iX, Ymin, 0, iX, Ymax, 0)
            '-------------------------------------------------------------------
            'now draw out the default views on the underlying reinforcement in
            'the footing.
            '-------------------------------------------------------------------
            iCaption = iTempStr & "-" & cAppDet.PrefMain.Memb.Footing.DefScales.GetSectionCaption(iLineID)
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iCaption, MemberDetViewTypes.Section, iScale, iXSScale, _
                                iViewBounds, iPLine, iRef, "").IDTag = CStr(iLineID)

        Next i
        '==========================================================================
        myBaseViews.SetDetObject(Me)
    End Sub
#End Region

#Region " Define the SimilarDetObjIDs of the cDetailedObject "
    ''' <summary>
    ''' This function returns the list of similar slab detailing objects.
    ''' </summary>
    ''' <param name="inZeroBased">If True, then return the array as a zero-based array of items.</param>
    ''' <remarks>Returns the list of similar slab sequence ids to this slab.</remarks>
    Public Overrides Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean, _
                              Optional ByVal inIncludeSelf As Boolean = False) As String()
        ' Only a master footing reports similar objects; any other returns Nothing.
        If mySDObj.IsMaster = False Then Return Nothing
        '-------------------------------------------------------------
        'Now with a specific slab object, we can find all of the
        'similar slabs.
        '-------------------------------------------------------------
        Dim iList As String = mySDObj.SimilarList
        ' SimilarList is a comma separated list of sequence IDs. An empty list returns Nothing.
        If iList = "" Then Return Nothing
        Dim iIDs() As String = iList.Split(",".ToCharArray)
        If iIDs Is Nothing Then Return Nothing
        Dim iMax As Integer = iIDs.GetUpperBound(0)
        '-------------------------------------------------------------
        'Now, if we get to this step, then list all of the
        'similar slabs as an array of strings.
        '-------------------------------------------------------------
        Dim iOffset As Integer
        ' The offset puts the first ID at index 0 for a zero-based result, and at index 1
        ' otherwise, leaving index 0 empty. With "A,B,,C" and self "B" excluded, zero-based gives
        ' A and C at 0 and 1; otherwise they sit at 1 and 2.
        If inZeroBased = True Then
            iOffset = -1
        Else
            iOffset = 0
        End If
        ' Sized for the case where every entry is kept. The ReDim below trims it to the last
        ' written index.
        Dim iReturn(iMax + iOffset + 1) As String
        Dim k As Integer = iOffset
        For i As Integer = 0 To iMax
            ' Empty entries, as from a doubled or trailing comma, are dropped.
            If iIDs(i) <> "" Then
                If inIncludeSelf Then
                    k += 1
                    iReturn(k) = iIDs(i)
                Else
                    ' Option Compare Text makes this match case-insensitive, so "f1" and "F1" both
                    ' count as self.
                    If iIDs(i) <> mySDObj.IDName Then
                        k += 1
                        iReturn(k) = iIDs(i)
                    End If
                End If
            End If
        Next i
        ' If nothing is kept in zero-based mode, k is -1 and this gives an empty array rather than
        ' Nothing.
        ReDim Preserve iReturn(k)
        Return iReturn
    End Function
#End Region

#Region " GenerateRebars routine "
    '------------------------------------------------------------------------------
    'This routine is called to check and design each slab in the model
    'to provide a valid rebar template placement at each selected spacing
    'with the designated rebar.
    'The design results will be found with the new rebar and the 
    'dimensions of the slab. 
    '------------------------------------------------------------------------------
    Public Overloads Overrides Function GenerateRebars() As FunctionResponse
        '----------------------------------------------------------------------
        'Set up the rebar selection limits from the slab preferences.
        '----------------------------------------------------------------------
        Dim iSlabBars As cRebarSetZENLELIX = cApp.RebarSet

        ' These limits are written onto cApp.RebarSet itself, so they also govern the later
        ' selections in GetTopBarsInLayer and GetBotBarsInLayer.
        iSlabBars.MaxBarSize = iSlabBars.BarSizeData(myDetPref.BarSelect.MaxSizeM)
        iSlabBars.MinBarSize = iSlabBars.BarSizeData(myDetPref.BarSelect.MinSizeM)
        iSlabBars.MaxAvSpacing = myDetPref.BarSelect.MaxSpacing
        iSlabBars.MinSlabBarSpacing = myDetPref.BarSelect.MinSpacing
        ' The average and slab bar spacing limits both take the same MaxSpacing preference.
        iSlabBars.MaxSlabBarSpacing = myDetPref.BarSelect.MaxSpacing
        iSlabBars.PercentExs = myDetPref.BarSelect.ExcessAst
        iSlabBars.MaxNoBars = myDetPref.BarSelect.MaxBarNo
        iSlabBars.MinNoBars = myDetPref.BarSelect.MinBarNo
        iSlabBars.PrefBarSize = iSlabBars.BarSizeData(myDetPref.BarSelect.ColStripBotSize)
        ' The preferred size is never left below the minimum size.
        If iSlabBars.PrefBarSize < iSlabBars.MinBarSize Then
            iSlabBars.PrefBarSize = iSlabBars.MinBarSize
        End If
        ' This clears only the local reference; the settings stay on cApp.RebarSet.
        iSlabBars = Nothing

        If myUseSimpleDesign Then
            myAstLayerA = New sBounds2D(0)
            myAstLayerB = New sBounds2D(0)
            If Me.Parent IsNot Nothing Then
                '------------------------------------------------------------------
                'Get all of the similar slabs and work on them.
                '------------------------------------------------------------------
                Dim iSlabs As cDetailedObjects
                ' The list includes this footing. Every object in it must be a cDetObjFootingRC,
                ' or the CType below throws.
                iSlabs = CType(Me.Parent, cDetailedSubModel).GetObjectsForSeqIDList(Me.GetSimilarDetObjIDs(False, True))
                '------------------------------------------------------------------
                'Found them all. For each slab, add the relevant data to this 
                'design process.
                '------------------------------------------------------------------
                For i As Integer = 0 To iSlabs.Count - 1
                    Dim iSlabDetObj As cDetObjFootingRC
                    iSlabDetObj = CType(iSlabs.Item(i), cDetObjFootingRC)
                    Dim iSDSlabObj As sSDSlabObject = iSlabDetObj.SDSlabObject
                    ' Bounds start fresh for each footing, then grow to cover all of its slab
                    ' pieces. These collections are 1-based.
                    Dim iSlabBounds As New sBounds2D(0)
                    '-----------------------------------------------------------
                    'Get the largest boundary of the various slabs
                    'connected together.
                    '-----------------------------------------------------------
                    For [iS] As Integer = 1 To iSDSlabObj.Slabs.Count
                        Call iSDSlabObj.Slabs([iS]).UpdateBounds(iSlabBounds)
                    Next
                    '----------------------------------------------------------
                    'Now find the max ast location at each side of the 
                    'slab.
                    '-----------------------------------------------------------
                    For iRB As Integer = 1 To iSDSlabObj.RebarStrips.Count
                        ' Strip A goes to layer A, and every other layer type goes to layer B.
                        ' Both envelopes are reset at the start of the simple design.
                        If iSDSlabObj.RebarStrips(iRB).LayerID = RebarStripLayerTypes.StripA Then
                            '-----------------------------------------------------------------
                            'add the strip A bars to layer A
                            '-----------------------------------------------------------------
                            Dim iBounds As sBounds2D = iSDSlabObj.RebarStrips(iRB).FindMaxAstBoundsInBounds(iSlabBounds)
                            myAstLayerA.Update(iBounds)
                        Else
                            '-------------------------------------------------------------------
                            'add the other bars to layer B
                            '-------------------------------------------------------------------
                            Dim iBounds As sBounds2D = iSDSlabObj.RebarStrips(iRB).FindMaxAstBoundsInBounds(iSlabBounds)
                            myAstLayerB.Update(iBounds)
                        End If
                    Next iRB
                Next
            End If
            '-------------------------------------------------------------------------------
            'Done
            '-------------------------------------------------------------------------------
            Return FunctionResponse.OK
        End If
        'Now run the general design
        Return MyBase.GenerateRebars
    End Function
#End Region

#Region " Test and Design of the rebar list "

    ''' <summary>
    ''' Returns Nothing when there is no parent. Otherwise it returns the combined slab bounds of
    ''' the first object in the similar list.
    ''' </summary>
    Private Function GetFootingBounds() As sBounds2D
        If Me.Parent Is Nothing Then Return Nothing
        Dim iSlabs As cDetailedObjects
        iSlabs = CType(Me.Parent, cDetailedSubModel).GetObjectsForSeqIDList(Me.GetSimilarDetObjIDs(False, True))
        '-----------------------------------------------------------------------
        'Find the total display bounds of the slab.
        '-----------------------------------------------------------------------
        For i As Integer = 0 To iSlabs.Count - 1
            Dim iSlabDetObj As cDetObjFootingRC
            iSlabDetObj = CType(iSlabs.Item(i), cDetObjFootingRC)
            Dim iSDSlabObj As sSDSlabObject = iSlabDetObj.SDSlabObject
            Dim iSlabBounds As New sBounds2D(0)
            For [iS] As Integer = 1 To iSDSlabObj.Slabs.Count
                Call iSDSlabObj.Slabs([iS]).UpdateBounds(iSlabBounds)
            Next [iS]
            Return iSlabBounds
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' inLayer 1 reads layer A; any other value reads layer B. The top choice uses the MaxY of the
    ''' envelope.
    ''' </summary>
    Public Function GetTopBarsInLayer(ByVal inLayer As Integer) As String
        Dim iTempAst As Double = 0
        Dim iBounds As sBounds2D = Me.GetFootingBounds
        ' Sets the width that bar spacing is worked over on cApp.RebarSet before choosing.
        cApp.RebarSet.SpacingWidth = iBounds.AverageSize
        If inLayer = 1 Then
            iTempAst = myAstLayerA.MaxY
        Else
            iTempAst = myAstLayerB.MaxY
        End If
        Dim iErrCode As RebarAstSelectionChecks
        ' A required area of 0.1 or less gives an empty string, meaning no bars.
        If iTempAst > 0.1 Then
            Return cApp.RebarSet.GetSlabBarChoiceForAst(iTempAst, iErrCode)
        End If
        Return ""
    End Function

    Public Function GetBotBarsInLayer(ByVal inLayer As Integer) As String
        Dim iTempAst As Double = 0
        Dim iBounds As sBounds2D = Me.GetFootingBounds
        cApp.RebarSet.SpacingWidth = iBounds.AverageSize
        If inLayer = 1 Then
            ' The bottom choice uses the MaxX of the envelope.
            iTempAst = myAstLayerA.MaxX
        Else
            iTempAst = myAstLayerB.MaxX
        End If
        Dim iErrCode As RebarAstSelectionChecks
        Dim iSize As Double = iBounds.AverageSize
        ' Slabs is 1-based. With no slabs, no minimum is applied.
        If mySDObj.Slabs.Count > 0 Then
            Dim iThick As Double = mySDObj.Slabs(1).Thickness
            If myDetPref.BarSelect.EnforceMinAst Then
                ' Minimum steel is a percentage of thickness times the average plan size, and it
                ' uses the first slab's thickness only. With 0.18, thickness 12 and size 120: 0.18
                ' * 12 * 120 / 100 = 2.592. Only bottom bars get this floor, and it can produce
                ' bars even when the required area is zero.
                Dim iMinAst As Double = myDetPref.BarSelect.ColStripBotPercent * iThick * iSize / 100
                If iTempAst < iMinAst Then iTempAst = iMinAst
            End If
        End If
        If iTempAst > 0.1 Then
            Return cApp.RebarSet.GetSlabBarChoiceForAst(iTempAst, iErrCode)
        End If

        Return ""
    End Function

#End Region


End Class
