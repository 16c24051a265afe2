''' <summary>
''' Builds the default drawing views for three detailed sub-models (HRS column stacks, RC wall
''' groups and RC wall stacks) and turns each view into a 2D drawing on request. For each sub-model,
''' DefineDefaultViews first creates a framing base view for each story that holds qualifying
''' members. It stores that story number in the view's Tag, then appends table-type views and sets
''' the defined flag. GenerateNewView later dispatches on the view type and reads the story back
''' from the Tag for plan views. The column elevation table is drawn here, while rebar tables and
''' schedules are delegated to myRebarSched. All three classes draw on the story list and
''' preferences in cAppDet and on the base-class collections myObjs and myBaseViews.
''' </summary>
Public Class cDetSubModelColumnsHRS
    Inherits cDetailedSubModel

    Sub New()
        ' The parameterless constructor sets the XML tag from the enum name, giving
        ' "DetSubModelColumnsHRS". The captioned constructor leaves all setup to the base class.
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.ColumnsHRS.ToString
    End Sub

    Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

    ''' <summary>
    ''' Stories are visited from the last index down to 1, so framing views are added to myBaseViews
    ''' in that order, and the elevation table is added after all of them.
    ''' </summary>
    Public Overrides Sub DefineDefaultViews()
        Dim aDefWidth As Double = cAppDet.PrefMain.Memb.ColumnHRS.DefScales.ScaleFraming
        Dim aDefHeight As Double = aDefWidth
        Dim Storys As sEDStorys = cAppDet.DetModel.Storys

        Dim aStoryCnt As Integer = Storys.Count
        Dim SubModelCnt As Integer = myObjs.Count

        ' RC column stacks from the sibling ColumnsRC sub-model also count, so a story gets a
        ' layout view when either kind of column starts there.
        Dim aColRCCnt As Integer = cAppDet.DetModel(DetModelTypes.ColumnsRC).DetObjects.Count
        For i As Integer = aStoryCnt To 1 Step -1
            Dim CreateDefView As Boolean = False
            For iColCnt As Integer = 0 To SubModelCnt - 1
                Dim aCol As sEDColumnStackHRS = CType(myObjs(iColCnt), cDetObjColumnStackHRS).SDColumnObject
                ' A column qualifies for the story just above its lowest story ID; for example,
                ' LowestStoryID 3 creates a view for story 4.
                If i = aCol.LowestStoryID + 1 Then
                    CreateDefView = True
                    Exit For
                End If
            Next
            ' The RC scan is only needed when no HRS column has already claimed this story.
            If Not CreateDefView Then
                For j As Integer = 0 To aColRCCnt - 1
                    Dim aCol As sEDColumnStack = CType(cAppDet.DetModel(DetModelTypes.ColumnsRC).DetObjects(j), cDetObjColumnStackRC).SDColumnObject
                    If i = aCol.LowestStoryID + 1 Then
                        CreateDefView = True
                        Exit For
                    End If
                Next
            End If
            If CreateDefView Then
                Dim StoryAnnotations As String = Storys(i).GetElevationLabel(True)
                Dim aBaseViewCap As String = "Column Layout - " & Storys(i).IDName & StoryAnnotations
                Dim aBaseView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aBaseViewCap, MemberDetViewTypes.Framing, aDefWidth, aDefHeight, Me)
                aBaseView.DetModelType = ModelType 'If not for editing
                ' The story index is kept as text in Tag; GenerateFramingView and the framing
                ' helpers depend on it to pick the story to draw.
                aBaseView.Tag = i.ToString
                myBaseViews.Add(aBaseView)
            End If
        Next
        'Elevation View
        Dim aBnds As sBounds3D = New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim aLine As New sLine3D
        Dim aPt As New sPoint3D
        ' The table view needs no geometry, so it gets zero bounds, an empty line and a default
        ' point, with a unit scale.
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Column Elevation Table", MemberDetViewTypes.Table, 1, 1, aBnds, aLine, aPt, "Elevation Table")
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

    ''' <summary>
    ''' Framing views go to the shared column framing routine, and Table views go to the elevation
    ''' table. Any other view type returns NotOK and leaves the view untouched.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim aRes As FunctionResponse
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                aRes = GenerateFramingView(inView)
            Case MemberDetViewTypes.Table
                aRes = GenerateElevationTable(inView)
            Case Else
                aRes = FunctionResponse.NotOK
        End Select
        Return aRes
    End Function

#Region "Generate Framing Views"
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Return GenerateColumnFramingView(inView)
    End Function
#End Region

#Region "Generate Tables"
    ''' <summary>
    ''' Draws a schematic elevation in drawing units. Each master column gets a 1-unit-wide slot and
    ''' each story gets 1.5 units of height, with real elevations scaled to fit. A two-row table
    ''' under the drawing gives each column's count of similar members and its length.
    ''' </summary>
    Private Function GenerateElevationTable(ByVal inView As cDetBaseView) As FunctionResponse
        Dim aView As New sView2D("Test")

        Dim objectCount As Integer = myObjs.Count
        Dim Stories As sEDStorys = cAppDet.DetModel.Storys
        Dim StoryCnt As Integer = Stories.Count
        Dim ColCnt As Integer
        ' The first pass counts master objects only to size the grid. The later pass recounts
        ' them.
        For i As Integer = 0 To objectCount - 1
            If myObjs(i).IsMaster Then
                ColCnt += 1
            End If
        Next
        Dim StoryLineColW As Double = 1D
        Dim StoryLineStoryRowH As Double = 1.5
        Dim NotesCol As New sAnnotations2D
        Dim ColStartX As Double = 1D
        ' For example, with 3 master columns ColEndX = 1 + 1*3 = 4, and the vertical guide lines
        ' sit at x = 2, 3 and 4.
        Dim ColEndX As Double = ColStartX + StoryLineColW * ColCnt
        Dim ColStartY As Double = 0D
        Dim ColEndY As Double = ColStartY + StoryLineStoryRowH * StoryCnt
        Dim StoryLine As New sLines2D(ColCnt)

        ColCnt = 0
        For i As Integer = 0 To objectCount - 1
            If myObjs(i).IsMaster Then
                ColCnt += 1
                ' Guide lines are indexed from 1, and column k sits at ColStartX +
                ' k*StoryLineColW.
                StoryLine.Lines(ColCnt) = New sLine2D(ColStartX + StoryLineColW * (ColCnt), ColStartY, ColStartX + StoryLineColW * (ColCnt), ColEndY)
            End If
        Next
        StoryLine.AssignDispTag(RCDetViewItems.Ghost.ToString)
        aView.Lines.Add(StoryLine)

        ' Scale factor from model length to drawing units: the grid height divided by the span
        ' from story 1's elevation down to the bottom of the last story. For example, 4 stories
        ' give 6 units; if story 1 is at 12 and the last story sits at 3 with height 3, the span
        ' is 12 and the factor is 0.5.
        Dim StoryRowH As Double = (ColEndY - ColStartY) / (Stories(1).Elevation - (Stories(StoryCnt).Elevation - Stories(StoryCnt).Height))
        ' One slot more than the story count, because the extra entry holds the bottom of the last
        ' story as a closing line.
        Dim StoryRowYPos(StoryCnt + 1) As Double
        StoryLine = New sLines2D(StoryCnt + 1)
        For i As Integer = 1 To StoryCnt
            ' With the factor 0.5 from the example above, a story at elevation 9 is drawn at y =
            ' 4.5.
            StoryRowYPos(i) = ColStartY + Stories(i).Elevation * StoryRowH
            StoryLine.Lines(i) = New sLine2D(0, StoryRowYPos(i), ColEndX + 0.5 * StoryLineColW, StoryRowYPos(i))
        Next
        StoryRowYPos(StoryCnt + 1) = ColStartY + (Stories(StoryCnt).Elevation - Stories(StoryCnt).Height) * StoryRowH
        StoryLine.Lines(StoryCnt + 1) = New sLine2D(0, StoryRowYPos(StoryCnt + 1), ColEndX + 0.5 * StoryLineColW, StoryRowYPos(StoryCnt + 1))
        StoryLine.AssignDispTag(RCDetViewItems.Ghost.ToString)
        aView.Lines.Add(StoryLine)

        For i As Integer = 1 To StoryCnt
            Dim StoryLevelAnnotations As String
            StoryLevelAnnotations = "Story-" & Stories(i).IDName
            ' Both the story name and its elevation label are placed at x = 0.5 on the story line.
            ' They are told apart only by their display tags.
            NotesCol.Add(New sTextBox(StoryLevelAnnotations, New sPoint2D(0.5, StoryRowYPos(i)), 0) With {.DisplayTag = RCDetViewItems.StoryID.ToString})
            StoryLevelAnnotations = "(EL. " & cApp.WorkUnits.ConvertUnitAndFormatNumber(Stories(i).Elevation, DataTypes.Length) & ")"
            NotesCol.Add(New sTextBox(StoryLevelAnnotations, New sPoint2D(0.5, StoryRowYPos(i)), 0) With {.DisplayTag = RCDetViewItems.StoryLevel.ToString})
        Next

        Dim aEndStory As Integer
        StoryLine = New sLines2D(ColCnt)
        ColCnt = 0
        ' Index 0 of these arrays is never filled, and each counted column grows them by one with
        ' ReDim Preserve, so entry k matches column slot k.
        Dim SectionLengthSum(0) As Double
        Dim SectionCountSum(0) As Integer
        For i As Integer = 0 To objectCount - 1
            If myObjs(i).IsMaster Then
                With CType(myObjs(i), cDetObjColumnStackHRS).SDColumnObject
                    Dim aCLine As sLine3D = .CLine
                    Dim aSectionCount As Integer = .Columns.Count
                    Dim aStartStory As Integer = .Columns(1).StoryID
                    aEndStory = .Columns(aSectionCount).StoryID
                    Dim aDetailCaption As String = myObjs(i).Caption
                    Dim aSectionCap As String = .Columns(1).XSection.IDName
                    Dim aNoOfSimilar As Integer
                    Try
                        ' The similar count is the number of comma-separated entries in
                        ' SimilarList; for example, "C1,C2,C3" gives 3. An empty string still
                        ' gives 1, and any exception (such as a Nothing list) falls back to 1.
                        aNoOfSimilar = .SimilarList.Split(",".ToCharArray).GetUpperBound(0) + 1
                    Catch ex As Exception
                        aNoOfSimilar = 1
                    End Try
                    ' Only stacks whose first section has a story ID above 0 are drawn and
                    ' tabulated. The slot count can therefore end below the first count, while
                    ' ColEndX still uses the first count.
                    If aStartStory > 0 Then
                        ColCnt += 1
                        StoryLine.Lines(ColCnt).Pt1.X = ColStartX + ColCnt * StoryLineColW
                        ' Column lines span the centerline's Z range scaled by StoryRowH, so each
                        ' line covers its real height on the scaled story grid.
                        StoryLine.Lines(ColCnt).Pt1.Y = ColStartY + aCLine.Pt1.Z * StoryRowH
                        StoryLine.Lines(ColCnt).Pt2.X = ColStartX + ColCnt * StoryLineColW
                        StoryLine.Lines(ColCnt).Pt2.Y = ColStartY + aCLine.Pt2.Z * StoryRowH

                        'Add text for beam number
                        AddTextToTexts(NotesCol, aDetailCaption, StoryLine(ColCnt).GetMidPoint, 90, RCDetViewItems.BeamNo.ToString)
                        'Add text for Beam Section
                        AddTextToTexts(NotesCol, aSectionCap, StoryLine(ColCnt).GetMidPoint, 90, RCDetViewItems.MemberDesc.ToString)

                        ' Length and count are stored per drawn column so the table loop below can
                        ' read them by slot index.
                        ReDim Preserve SectionLengthSum(ColCnt)
                        ReDim Preserve SectionCountSum(ColCnt)
                        SectionLengthSum(ColCnt) = aCLine.Length
                        SectionCountSum(ColCnt) = aNoOfSimilar
                    End If
                End With
            End If
        Next
        StoryLine.AssignDispTag(RCDetViewItems.BeamFraming.ToString)
        aView.Lines.Add(StoryLine)

        'SectionCount, SectionLength
        Dim TableRow As Integer = 4
        Dim TableRowYPos(TableRow) As Double
        StoryLine = New sLines2D(TableRow)
        ' The table rows start 0.05 below the grid base and are spaced 0.3 apart: y = -0.05,
        ' -0.35, -0.65 and -0.95. Only the first two bands get text.
        TableRowYPos(1) = ColStartY - 0.05
        For i As Integer = 2 To TableRow
            TableRowYPos(i) = TableRowYPos(i - 1) - 0.3
        Next

        For i As Integer = 1 To TableRow
            StoryLine.Lines(i) = New sLine2D(0, TableRowYPos(i), ColEndX + 0.5, TableRowYPos(i))
        Next
        StoryLine.AssignDispTag(RCDetViewItems.Ghost.ToString)
        aView.Lines.Add(StoryLine)

        StoryLine = New sLines2D(ColCnt + 1)
        For i As Integer = 1 To ColCnt
            ' Cell dividers sit half a slot left of each column line, for example at x = 1.5 for
            ' column 1. This centers the values written at x = ColStartX + i.
            Dim aX As Double = ColStartX + i * StoryLineColW - 0.5 * StoryLineColW
            StoryLine.Lines(i) = New sLine2D(aX, TableRowYPos(TableRow), aX, TableRowYPos(1))
        Next
        ' The closing divider at ColEndX + 0.5 matches the right end of the horizontal table
        ' lines.
        StoryLine.Lines(ColCnt + 1) = New sLine2D(ColEndX + 0.5 * StoryLineColW, TableRowYPos(TableRow), ColEndX + 0.5 * StoryLineColW, TableRowYPos(1))
        StoryLine.AssignDispTag(RCDetViewItems.Ghost.ToString)
        aView.Lines.Add(StoryLine)

        ' Row labels go at x = 0.5, centered vertically between their row lines: "Number" at y =
        ' -0.2 and "Length" at y = -0.5.
        AddTextToTexts(NotesCol, "Number", 0.5, (TableRowYPos(2) + TableRowYPos(1)) / 2, RCDetViewItems.TableText.ToString)
        AddTextToTexts(NotesCol, "Length", 0.5, (TableRowYPos(3) + TableRowYPos(2)) / 2, RCDetViewItems.TableText.ToString)
        For i As Integer = 1 To ColCnt
            Dim aX As Double = ColStartX + i * StoryLineColW
            ' Lengths are converted to the current working units before being formatted as text.
            Dim aLength As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(SectionLengthSum(i), DataTypes.Length)
            AddTextToTexts(NotesCol, SectionCountSum(i).ToString, aX, (TableRowYPos(2) + TableRowYPos(1)) / 2, RCDetViewItems.TableText.ToString)
            AddTextToTexts(NotesCol, aLength, aX, (TableRowYPos(3) + TableRowYPos(2)) / 2, RCDetViewItems.TableText.ToString)
        Next

        aView.Annotations.Add(NotesCol)
        aView.Caption.MainText = inView.Caption
        aView.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        aView.Caption.SubText = "<Skip>"
        inView.View2D = aView
    End Function
    ''' <summary>
    ''' Overload for horizontal text placed by coordinates. The other overload takes a point and an
    ''' angle, and is used for the rotated labels on column lines.
    ''' </summary>
    Private Sub AddTextToTexts(ByRef inTexts As sAnnotations2D, ByVal inCap As String, ByVal X1 As Double, ByVal Y1 As Double, ByVal inTag As String)
        Dim aText As New sTextBox(inCap, New sPoint2D(X1, Y1), 0)
        aText.DisplayTag = inTag
        inTexts.Add(aText)
    End Sub
    Private Sub AddTextToTexts(ByRef inTexts As sAnnotations2D, ByVal inCap As String, ByVal inPt As sPoint2D, ByVal inAng As Double, ByVal inTag As String)
        Dim aText As New sTextBox(inCap, inPt, inAng)
        aText.DisplayTag = inTag
        inTexts.Add(aText)
    End Sub
#End Region

End Class
Public Class cDetSubModelWallGroups
    Inherits cDetailedSubModel

#Region "Constructors"
    ''' <summary>
    ''' Sets the XML tag to "DetSubModel" followed by the WallGroup enum name.
    ''' </summary>
    Sub New()
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.WallGroup.ToString
    End Sub
    Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub
#End Region

#Region "Add Detailed Objects"
    Public Overrides Sub DefineDefaultViews()
        Dim aDefWidth As Double = cAppDet.PrefMain.Memb.WallGroup.DefScales.ScaleFraming
        Dim aDefHeight As Double = aDefWidth
        Dim Storys As sEDStorys = cAppDet.DetModel.Storys
        Dim aStoryCnt As Integer = Storys.Count
        Dim aObjCnt As Integer = myObjs.Count

        ' Only master wall groups are checked. Their lowest story comes from the detailed model,
        ' looked up by sequence ID.
        For i As Integer = aStoryCnt To 1 Step -1
            Dim aOcc As Boolean = False
            For j As Integer = 0 To aObjCnt - 1
                If myObjs(j).IsMaster Then
                    Dim aBaseStoryID As Integer = cAppDet.DetModel.GetLowestStoryID(DetModelTypes.WallGroup, myObjs(j).SequenceID)
                    If i = aBaseStoryID Then
                        aOcc = True
                        Exit For
                    End If
                End If
            Next
            If aOcc Then
                Dim iStory As Integer = i
                ' The caption is taken from the next story index (i + 1) unless i is already the
                ' last story, while Tag keeps i. For example, with 5 stories and a base story of
                ' 2, the caption shows story 3 and the Tag is "2".
                If i < aStoryCnt Then iStory = i + 1

                Dim aBaseViewCap As String = "Wall Group Layout - " & Storys(iStory).IDName & Storys(iStory).GetElevationLabel(True)
                Dim aBaseView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aBaseViewCap, MemberDetViewTypes.Framing, aDefWidth, aDefHeight, Me)
                aBaseView.DetModelType = ModelType 'If not for editing
                aBaseView.Tag = i.ToString
                myBaseViews.Add(aBaseView)
            End If
        Next
        ' Add additional default base view objects
        Dim aBnds As sBounds3D = New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim aLine As New sLine3D
        Dim aPt As New sPoint3D
        ' Three table views follow the plan views in a fixed order: rebar table, rebar schedule,
        ' then bill of quantities.
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Group Rebar Table", MemberDetViewTypes.RebarTable, 1, 1, aBnds, aLine, aPt, "Rebar Table")
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Group Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1, 1, aBnds, aLine, aPt, "Rebar Schedule")
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Group Bill of Quantities", MemberDetViewTypes.BOQ, 1, 1, aBnds, aLine, aPt, "BOQ")
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub
#End Region

#Region "Create Views"
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        ' Framing returns its own result, and the rebar table and schedule always report OK. BOQ
        ' and any other type reach the final NotOK.
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.RebarTable
                GenerateRebarTableView(inView)
                Return FunctionResponse.OK
            Case MemberDetViewTypes.RebarSchedule
                GenerateRebarScheduleView(inView)
                Return FunctionResponse.OK
            Case MemberDetViewTypes.BOQ
                GenerateBOQView(inView)
        End Select
        Return FunctionResponse.NotOK
    End Function

#Region "Generate Plan Views"
    ''' <summary>
    ''' Draws the plan for the story given in the view's Tag. It includes every wall group whose
    ''' StoryID equals that story, each labelled with its caption.
    ''' </summary>
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim aView As New sView2D("Test")
        Dim aObjCnt As Integer = DetObjects.Count
        Dim iView As Integer = CInt(inView.Tag)
        Dim aTitleGap As Double = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits
        Dim WallGroupCnt As Integer = 0
        For i As Integer = 1 To aObjCnt
            ' DetObjects is indexed from 0 here, while the loop counter runs from 1.
            Dim aWG = CType(DetObjects(i - 1), cDetObjWallGroupRC)
            If aWG.StoryID = iView Then
                WallGroupCnt += 1
                Dim aWall As sEDWallGroup = aWG.SDWallObject
                'Add area for each wall
                Dim aWallPlan As sView2D = aWall.GeneratePlanView()
                ' The label is centered under the wall's plan at a fixed offset of 12 model units
                ' below its lowest Y.
                Dim TextCenterPt As New sPoint2D(aWallPlan.Bounds.MidX, aWallPlan.Bounds.MinY - 12)
                Dim aWallNo As New sTextBox(aWG.Caption, TextCenterPt, 0)
                aWallNo.DisplayTag = RCDetViewItems.WallNo.ToString
                aView.Annotations.Add(aWallNo)
                aView.Add(aWallPlan)
            End If
        Next
        ' The plan grid systems are rescaled to the view's X scale so grid annotation sizes follow
        ' the drawing scale.
        aView.GridSystems = cAppDet.DetModel.GetPlanGridSystems
        For i As Integer = 1 To aView.GridSystems.Count
            aView.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
        Next
        aView.Caption.MainText = inView.Caption
        aView.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = aView
        Return (FunctionResponse.OK)
    End Function
#End Region

#Region "Generate Tables"
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        ' The rebar table drawing comes entirely from the shared rebar schedule object, captioned
        ' with the view caption.
        inView.View2D = myRebarSched.RebarTableView(inView.Caption)
    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarScheduleView(inView.Caption)
    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
    End Function
#End Region

#End Region

End Class
Public Class cDetSubModelWallStacks
    Inherits cDetailedSubModel

#Region "Constructors"
    ''' <summary>
    ''' Sets the XML tag to "DetSubModel" followed by the WallStack enum name.
    ''' </summary>
    Sub New()
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.WallStack.ToString
    End Sub
    Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

#End Region

#Region "Add Detailed Objects"

    Public Overrides Sub DefineDefaultViews()
        Dim aDefWidth As Double = cAppDet.PrefMain.Memb.WallStack.DefScales.ScaleFraming
        Dim aDefHeight As Double = aDefWidth
        Dim Storys As sEDStorys = cAppDet.DetModel.Storys
        Dim aStoryCnt As Integer = Storys.Count
        Dim aObjCnt As Integer = myObjs.Count
        ' Stories are visited in ascending order here. Every stack counts, with no master check,
        ' and a story gets a view when some stack's BaseStoryID equals it.
        For i As Integer = 1 To aStoryCnt
            Dim aOcc As Boolean = False
            For j As Integer = 0 To aObjCnt - 1
                Dim aWS As sEDWallPanelStack = CType(myObjs(j), cDetObjWallStackRC).SDWallObject
                If i = aWS.BaseStoryID Then aOcc = True : Exit For
            Next
            If aOcc Then
                Dim aBaseViewCap As String = "Wall Stack Layout - " & Storys(i).IDName & Storys(i).GetElevationLabel(True)
                Dim aBaseView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aBaseViewCap, MemberDetViewTypes.Framing, aDefWidth, aDefHeight, Me)
                aBaseView.DetModelType = ModelType  'If not for editing
                ' Caption and Tag both use the same story index i.
                aBaseView.Tag = i.ToString
                myBaseViews.Add(aBaseView)
            End If
        Next
        Dim aBnds As sBounds3D = New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim aLine As New sLine3D
        Dim aPt As New sPoint3D
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Stack Rebar Table", MemberDetViewTypes.RebarTable, 1, 1, aBnds, aLine, aPt, "Rebar Table")
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Stack Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1, 1, aBnds, aLine, aPt, "Rebar Schedule")
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Wall Stack Bill of Quantities", MemberDetViewTypes.BOQ, 1, 1, aBnds, aLine, aPt, "BOQ")
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

#End Region

#Region "Create Views"

    ''' <summary>
    ''' Each supported view type returns its generator's result, and unknown types return NotOK.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.BOQ
                Return GenerateBOQView(inView)
            Case MemberDetViewTypes.RebarSchedule
                Return GenerateRebarScheduleView(inView)
            Case MemberDetViewTypes.RebarTable
                Return GenerateRebarTableView(inView)
            Case Else
                Return FunctionResponse.NotOK
        End Select

    End Function

#Region "Generate Framing Views"
    ''' <summary>
    ''' Draws the plan section for the story in the view's Tag. A stack is included when its
    ''' BaseStoryID is at least that story and its TopStoryID is at most that story.
    ''' </summary>
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim aView As New sView2D("Test")

        Dim aObjCnt As Integer = DetObjects.Count
        Dim aTitleGap As Double = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits

        aView.GridSystems = cAppDet.DetModel.GetPlanGridSystems
        For i As Integer = 1 To aView.GridSystems.Count
            aView.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
        Next

        Dim x As Double
        Dim y As Double
        Dim Dist As Double = aTitleGap
        Dim iStory As Integer = CInt(inView.Tag)
        For i As Integer = 0 To aObjCnt - 1
            Dim aPlanPolys As sPolygons2D
            Dim aTextPt As sPoint2D
            Dim aWS As sEDWallPanelStack = CType(myObjs(i), cDetObjWallStackRC).SDWallObject
            If aWS.BaseStoryID >= iStory And aWS.TopStoryID <= iStory Then
                ' The plan polygons are placed in model coordinates by rotating them by the
                ' negative of the base centerline's angle and then moving them to the centerline's
                ' start point. Their bounds are computed only after that placement.
                aPlanPolys = aWS.GeneratePlanPolygons
                Dim aWallCL As sLine2D = aWS.BaseCLine
                Dim aAng As Double = aWallCL.AngleDeg
                aPlanPolys.Rotate(-aAng)
                aPlanPolys.Move(aWallCL.Pt1.X, aWallCL.Pt1.Y)
                aPlanPolys.AssignDispTag(RCDetViewItems.WallXS.ToString)
                Dim aBounds As New sBounds2D(0)
                aPlanPolys.UpdateBounds(aBounds)
                x = aBounds.MidX
                ' The wall number is centered under the placed outline, one text gap from the
                ' preferences below its lowest Y.
                y = aBounds.MinY - Dist
                aTextPt = New sPoint2D(x, y)

                Dim aWallNo As New sTextBox(myObjs(i).Caption, aTextPt, 0)
                aWallNo.DisplayTag = RCDetViewItems.WallNo.ToString
                aView.Annotations.Add(aWallNo)
                aView.Areas.Add(aPlanPolys)
            End If
        Next i

        aView.Caption.MainText = inView.Caption
        aView.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = aView
        Return FunctionResponse.OK
    End Function

#End Region

#Region "Generate Tables"
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarTableView(inView.Caption)
    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarScheduleView(inView.Caption)
    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
        ' The bill of quantities is built from the rebar schedule, the same object that supplies
        ' the table and schedule views.
        inView.View2D = myRebarSched.GenerateRebarBOQ(inView.Caption)
    End Function
#End Region


#End Region

End Class
