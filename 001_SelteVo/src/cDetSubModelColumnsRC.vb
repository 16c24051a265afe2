' Reinforced-concrete column submodel that creates framing views for stories where a column stack
' starts, plus rebar table, rebar schedule, bill-of-quantities and column section table views, and
' dispatches view building by type. The section table is a text table with a header row of column
' captions and one row per story. Its cells receive the section views each column stack produces,
' and a table too tall for the sheet is split into parts placed side by side.
' GenerateElevationTable draws a scaled elevation: a ghost grid, story lines with labels, one line
' per qualifying member, and a number-and-length table underneath. Option Compare Text makes
' string comparisons here ignore case.
Option Compare Text
#Region "Columns - Detailed RC"
Public Class cDetSubModelColumnsRC
    Inherits cDetailedSubModel

    Public Sub New()
        'This sub should never be called, introduced to enable XML deserialization
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" + DetModelTypes.ColumnsRC.ToString
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.new(inCap, inType)

    End Sub

#Region "Default Views"
    ''' <summary>
    ''' Stories are walked from the highest number down, so views are added in that order. A story
    ''' gets a view when some stack's LowestStoryID plus 1 equals its number: a stack with
    ''' LowestStoryID 2 yields the view for story 3. Every object must be a cDetObjColumnStackRC or
    ''' the CType throws.
    ''' </summary>
    Public Overrides Sub DefineDefaultViews()
        Dim scaleFraming As Double = cAppDet.PrefMain.Memb.ColumnRC.DefScales.ScaleFraming
        Dim aView As cDetBaseView
        Dim iColStack As Integer
        Dim iStory As Integer
        Dim myCap As String
        Dim IsStoryFound As Boolean
        Dim SageStorys As sEDStorys = cAppDet.DetModel.Storys
        Dim numMem As Integer
        Dim lvlID As Integer
        Dim dwgBounds As sBounds3D
        Dim lnSel As New sLine3D
        Dim ptRef As New sPoint3D
        numMem = myObjs.Count

        'The views that are generated per story
        For iStory = SageStorys.Count To 1 Step -1
            'see if a column stack exists at this story, generate framing view
            IsStoryFound = False
            For iColStack = 0 To numMem - 1
                lvlID = CType(myObjs.Item(iColStack), cDetObjColumnStackRC).SDColumnObject.LowestStoryID
                If iStory = lvlID + 1 Then
                    IsStoryFound = True
                    Exit For
                End If
            Next
            If Not IsStoryFound Then Continue For
            myCap = "Column Layout - " & SageStorys.Item(iStory).IDName & SageStorys.Item(iStory).GetElevationLabel(True)
            aView = New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), myCap, MemberDetViewTypes.Framing, scaleFraming, scaleFraming, Me)
            aView.DetModelType = Me.ModelType
            aView.Tag = iStory.ToString
            myBaseViews.Add(aView, "")
        Next

        'Then the 'generic' views that are generated at submodel level
        dwgBounds = New sBounds3D(0, 0, 0, 0, 0, 0)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Columns Rebar Table", MemberDetViewTypes.RebarTable, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Table")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Columns Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Schedule")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Columns Bill of Quantities", MemberDetViewTypes.BOQ, 1, 1, dwgBounds, lnSel, ptRef, "BOQ")
        ' Only the section table view has its DetModelType set here, through the view that
        ' AddNewBaseView returns.
        aView = AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Column Section Table", MemberDetViewTypes.Table, 1, 1, dwgBounds, lnSel, ptRef, "Section Table")
        aView.DetModelType = Me.ModelType
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

#End Region

    ''' <summary>
    ''' Framing, the section table, rebar table and rebar schedule return their own result. BOQ
    ''' builds no view and returns NotOK.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse

        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.Table
                Return GenerateColumnSectionTable(inView)
            Case MemberDetViewTypes.RebarTable
                Return GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarSchedule
                Return GenerateRebarScheduleView(inView)
            Case MemberDetViewTypes.BOQ
                GenerateBOQView(inView)
        End Select

        Return FunctionResponse.NotOK

    End Function

#Region "FramingView"
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Return GenerateColumnFramingView(inView)
    End Function
#End Region

#Region "Table Generation"

    ''' <summary>
    ''' Builds an elevation into a new sView2D and stores it in inView.View2D. Member slots are
    ''' scalex = 1 apart, starting one slot right of xpos = 1, one slot per master object. The full
    ''' height is 0.75 per story. With 3 masters the ghost verticals sit at x = 2, 3 and 4, and xEnd
    ''' is 4.
    ''' </summary>
    Private Function GenerateElevationTable(ByVal inView As cDetBaseView) As FunctionResponse
        Dim SageStorys As sEDStorys
        Dim numObjs As Integer
        Dim numMbrs As Integer
        Dim numStorys As Integer
        Dim listString As String
        Dim retResponse As FunctionResponse
        Dim annotList As sAnnotations2D
        Dim workView As sView2D
        Dim mbrbeamID As String
        Dim iMember As Integer
        Dim xpos As Double
        Dim xEnd As Double
        Dim ypos As Double
        Dim yTop As Double
        Dim scalex As Double
        Dim scaley As Double
        Dim MbrLayout As sLines2D
        Dim numLines As Integer
        Dim numConns As Integer
        Dim TmpAnot As sTextBox
        Dim mbrLineAxis As sLine3D
        Dim mbrPos As Integer
        Dim mbrDesString As String
        Dim mbrLens() As Double
        Dim mbrNums() As Integer
        Dim cLLen As Double
        'Initialize variables
        workView = New sView2D("Test")
        numObjs = myObjs.Count
        SageStorys = cAppDet.DetModel().Storys
        numStorys = SageStorys.Count
        'Count number of elements

        numMbrs = 0
        For iMember = 0 To numObjs - 1
            If myObjs.Item(iMember).IsMaster Then numMbrs += 1
        Next

        scalex = 1.0
        scaley = 0.75
        annotList = New sAnnotations2D()
        xpos = 1
        xEnd = xpos + scalex * numMbrs
        ypos = 0.0
        yTop = ypos + scaley * numStorys
        MbrLayout = New sLines2D(numMbrs)
        numMbrs = 0
        For iMember = 0 To numObjs - 1
            If myObjs.Item(iMember).IsMaster Then
                numMbrs += 1
                MbrLayout.Lines(numMbrs) = New sLine2D(xpos + scalex * (numMbrs), ypos, xpos + scalex * (numMbrs), yTop)
            End If
        Next
        MbrLayout.AssignDispTag(RCDetViewItems.Ghost.ToString)
        workView.Lines.Add(MbrLayout)
        Dim slabYFact As Double
        ' Vertical factor: drawing height divided by the span from Storys(1).Elevation down to the
        ' last story's elevation minus its height. Three stories at elevations 9, 6 and 3, each 3
        ' high, give yTop 2.25, a span of 9 and a factor of 0.25. A zero span makes this Double
        ' division give infinity or NaN rather than throw.
        slabYFact = (yTop - ypos) / (SageStorys(1).Elevation - (SageStorys(numStorys).Elevation - SageStorys(numStorys).Height))
        Dim yPts() As Double
        yPts = New Double(numStorys + 1) {}
        MbrLayout = New sLines2D(numStorys + 1)
        For iStorys = 1 To numStorys
            ' Each story line sits at its elevation times the factor, so the example gives y =
            ' 2.25, 1.5 and 0.75. The extra line at index numStorys + 1 marks the base of the last
            ' story, y = 0 in the example.
            yPts(iStorys) = ypos + SageStorys(iStorys).Elevation * slabYFact
            'add elevation labels
            MbrLayout.Lines(iStorys) = New sLine2D(0, yPts(iStorys), xEnd + 0.5 * scalex, yPts(iStorys))
        Next
        yPts(numStorys + 1) = ypos + (SageStorys(numStorys).Elevation - SageStorys(numStorys).Height) * slabYFact
        MbrLayout.Lines(numStorys + 1) = New sLine2D(0, yPts(numStorys + 1), xEnd + 0.5 * scalex, yPts(numStorys + 1))
        MbrLayout.AssignDispTag(RCDetViewItems.Ghost.ToString)
        workView.Lines.Add(MbrLayout)
        'stories
        For iStorys = 1 To numStorys
            listString = "Story-" & SageStorys.Item(iStorys).IDName
            ' The name label and the elevation label share the point (0.5, y). Only their display
            ' tags tell them apart.
            TmpAnot = New sTextBox(listString, New sPoint2D(0.5, yPts(iStorys)), 0)
            TmpAnot.DisplayTag = RCDetViewItems.StoryID.ToString
            annotList.Add(TmpAnot)
            listString = "(EL. " & cApp.WorkUnits.ConvertUnitAndFormatNumber(SageStorys.Item(iStorys).Elevation, DataTypes.Length) & ")"
            TmpAnot = New sTextBox(listString, New sPoint2D(0.5, yPts(iStorys)), 0)
            TmpAnot.DisplayTag = RCDetViewItems.StoryLevel.ToString
            annotList.Add(TmpAnot)
        Next
        MbrLayout = New sLines2D(numMbrs)
        numMbrs = 0
        mbrbeamID = ""
        mbrDesString = ""
        ReDim mbrLens(0)
        ReDim mbrNums(0)
        For iMember = 0 To numObjs - 1
            If myObjs.Item(iMember).IsMaster Then
                ' Only objects whose ClassName is DetObjColumnStackHRS can get an mbrPos above 0.
                ' RC stacks and other classes set 0 and are skipped below, as are HRS stacks whose
                ' first column has a StoryID of 0 or less.
                Select Case myObjs.Item(iMember).ClassName
                    Case "DetObjColumnStackHRS"
                        Dim SDObj As sEDColumnStackHRS
                        SDObj = CType(myObjs.Item(iMember), cDetObjColumnStackHRS).SDColumnObject

                        mbrLineAxis = SDObj.CLine
                        mbrPos = SDObj.Columns(1).StoryID
                        mbrbeamID = myObjs.Item(iMember).Caption
                        mbrDesString = SDObj.Columns(1).XSection.IDName
                        Try

                            ' The upper bound of the comma split equals the number of commas, so
                            ' "C1,C2,C3" gives 2. Any exception, such as one from a Nothing list,
                            ' falls back to 1.
                            numConns = SDObj.SimilarList.Split(",".ToCharArray()).GetUpperBound(0)

                        Catch ex As Exception
                            numConns = 1
                        End Try
                    Case "DetObjColumnStackRC"
                        mbrPos = 0
                    Case Else
                        mbrPos = 0
                End Select
                ' A drawn member takes the x of its place among drawn members. Its ends come from
                ' the Z of the CLine end points times the same vertical factor. Its caption and
                ' section name are written at the midpoint, turned 90 degrees.
                If mbrPos > 0 Then
                    'Coordinates for end of member lines after any offset
                    numMbrs += 1
                    MbrLayout.Lines(numMbrs).Pt1.X = xpos + numMbrs * scalex
                    MbrLayout.Lines(numMbrs).Pt1.Y = ypos + mbrLineAxis.Pt1.Z * slabYFact
                    MbrLayout.Lines(numMbrs).Pt2.X = xpos + numMbrs * scalex
                    MbrLayout.Lines(numMbrs).Pt2.Y = ypos + mbrLineAxis.Pt2.Z * slabYFact
                    AddTextToTexts(annotList, mbrbeamID, MbrLayout(numMbrs).GetMidPoint, 90, RCDetViewItems.BeamNo.ToString)
                    AddTextToTexts(annotList, mbrDesString, MbrLayout(numMbrs).GetMidPoint, 90, RCDetViewItems.MemberDesc.ToString)
                    ' mbrLens and mbrNums grow one slot per drawn member and are read from index
                    ' 1, so slot 0 is never read.
                    ReDim Preserve mbrLens(numMbrs)
                    ReDim Preserve mbrNums(numMbrs)
                    mbrLens(numMbrs) = mbrLineAxis.Length()
                    mbrNums(numMbrs) = numConns
                End If
            End If
        Next
        'Member layout
        MbrLayout.AssignDispTag(RCDetViewItems.BeamFraming.ToString)
        workView.Lines.Add(MbrLayout)

        ' Four row lines below the elevation, 0.3 apart: y = -0.05, -0.35, -0.65 and -0.95.
        numLines = 4
        ReDim yPts(numLines)
        MbrLayout = New sLines2D(numLines)
        yPts(1) = ypos - 0.05
        For iStorys = 2 To numLines
            yPts(iStorys) = yPts(iStorys - 1) - 0.3
        Next
        For iStorys = 1 To numLines
            'add table row lines
            MbrLayout.Lines(iStorys) = New sLine2D(0, yPts(iStorys), xEnd + 0.5, yPts(iStorys))
        Next
        MbrLayout.AssignDispTag(RCDetViewItems.Ghost.ToString)
        workView.Lines.Add(MbrLayout)
        MbrLayout = New sLines2D(numMbrs + 1)
        For iColumns = 1 To numMbrs
            Dim tmpXpt As Double
            ' Column separators sit half a slot before each member line, at x = 1.5, 2.5 and so on
            ' when scalex is 1. A closing line goes at xEnd + 0.5.
            tmpXpt = xpos + iColumns * scalex - 0.5 * scalex
            MbrLayout.Lines(iColumns) = New sLine2D(tmpXpt, yPts(numLines), tmpXpt, yPts(1))
        Next
        MbrLayout.Lines(numMbrs + 1) = New sLine2D(xEnd + 0.5 * scalex, yPts(numLines), xEnd + 0.5 * scalex, yPts(1))
        MbrLayout.AssignDispTag(RCDetViewItems.Ghost.ToString)
        workView.Lines.Add(MbrLayout)
        'No's
        AddTextToTexts(annotList, "Number", 0.5, (yPts(2) + yPts(1)) / 2, RCDetViewItems.TableText.ToString)
        'LENGTH
        AddTextToTexts(annotList, "Length", 0.5, (yPts(3) + yPts(2)) / 2, RCDetViewItems.TableText.ToString)
        ' Values are written straight under each member line, in the same rows as the labels.
        ' Lengths are converted to the working length unit and formatted.
        For iMember = 1 To numMbrs
            cLLen = xpos + iMember * scalex
            listString = cApp.WorkUnits.ConvertUnitAndFormatNumber(mbrLens(iMember), DataTypes.Length)
            AddTextToTexts(annotList, mbrNums(iMember).ToString, cLLen, (yPts(2) + yPts(1)) / 2, RCDetViewItems.TableText.ToString)
            AddTextToTexts(annotList, listString, cLLen, (yPts(3) + yPts(2)) / 2, RCDetViewItems.TableText.ToString)

        Next

        workView.Annotations.Add(annotList)
        workView.Caption.MainText = inView.Caption
        workView.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = workView
        Return retResponse

    End Function
    ''' <summary>
    ''' This overload places unrotated text at (X1, Y1), while the next one takes a point and an
    ''' angle. Both set the display tag before adding the box to the list.
    ''' </summary>
    Private Sub AddTextToTexts(ByRef inTexts As sAnnotations2D, ByVal inCap As String, ByVal X1 As Double, ByVal Y1 As Double, ByVal inTag As String)
        Dim Textbox As sTextBox
        Textbox = New sTextBox(inCap, New sPoint2D(X1, Y1), 0)
        Textbox.DisplayTag = inTag
        inTexts.Add(Textbox)
    End Sub
    Private Sub AddTextToTexts(ByRef inTexts As sAnnotations2D, ByVal inCap As String, ByVal inPt As sPoint2D, ByVal inAng As Double, ByVal inTag As String)
        Dim Textbox As sTextBox
        Textbox = New sTextBox(inCap, inPt, inAng)
        Textbox.DisplayTag = inTag
        inTexts.Add(Textbox)
    End Sub
    ''' <summary>
    ''' Builds the section table into a new view and assigns it to inView.View2D. Captions in
    ''' concColumns are read from index 1 to the upper bound and index 0 is never used, so the
    ''' number of type columns equals that upper bound.
    ''' </summary>
    Private Function GenerateColumnSectionTable(ByRef inView As cDetBaseView) As FunctionResponse
        Dim retResponse As FunctionResponse
        Dim aView As sView2D
        aView = New sView2D("Column Section Table")
        Dim objSheetSetup As sDODrawingSetup = cAppDet.PrefMain.Drg.Setup

        Dim storyList As New sEDStorys
        Dim numStorys As Integer
        Dim concColumns As String()

        Dim blockHt As Double
        Dim blockWd As Double
        Dim iTable As Integer
        Dim mySellTable As sTextTable
        Dim deltaY As Double = 0
        Dim deltaX As Double = 0
        Dim blckMargins As sMargins2D
        Dim numObjs As Integer

        Dim deltaWidth As Double
        Dim secViews As sViews2D
        Dim numSecs2 As Integer

        Dim maxssHeight As Double

        Dim iSec As Integer
        Dim totalColumnTypes As Integer

        storyList = cAppDet.DetModel.Storys
        numStorys = storyList.Count

        numObjs = myObjs.Count

        concColumns = myObjs(True)
        totalColumnTypes = concColumns.GetUpperBound(0)
        ' Each story adds 1.25 to the block height and each column type adds 1.5 to the block
        ' width. The usable height is the sheet's net height less 3.
        blockHt = numStorys * 1.25
        maxssHeight = objSheetSetup.GetNetHeight() - 3.0
        blockWd = totalColumnTypes * 1.5
        deltaWidth = 1.0
        iTable = 0

        ' The table has numStorys + 1 rows, with row 1 as the header, and totalColumnTypes + 1
        ' columns, with column 1 holding the story.
        mySellTable = New sTextTable(deltaX, deltaY, blockWd, blockHt, numStorys + 1, totalColumnTypes + 1, True, True, True, "1111")

        mySellTable.HeaderLines = 1
        iTable += 1
        mySellTable.Caption = "Column Section Table"
        mySellTable.BorderFmt = New sDrawProperties(Drawing.Color.Black, 2.0)

        'Define Column widths
        mySellTable.DefineColumn(1, 0.8 * 1.0, "Story", HorAlignTypes.Mid)

        'Define Row Heights

        mySellTable.DefineRow(1, 0.5, VerAlignTypes.Mid, {"Story"})
        For iSec = 1 To totalColumnTypes
            mySellTable.DefineColumn(iSec + 1, 1.0, concColumns(iSec), HorAlignTypes.Mid)
            mySellTable.Text(1, iSec + 1).Text = concColumns(iSec)
        Next
        ' iTable is 1 at this point, so this call formats the header row.
        mySellTable.SetRowFormat(iTable, Drawing.Color.Black, Drawing.Color.White, 20.0, True, False, VerAlignTypes.Mid, False, 0)
        ' Rows 2 to numStorys + 1 take stories 1 to numStorys.
        For iStory = 1 To numStorys
            mySellTable.DefineRow(iStory + 1, 1.0, VerAlignTypes.Mid, {storyList.Item(iStory).IDName})
            mySellTable.Rows(iStory + 1).NoLine = True
            mySellTable.SetRowFormat(iStory + 1, Drawing.Color.Black, Drawing.Color.White, 14.0, True, False, VerAlignTypes.Top, False, 0)
        Next
        blckMargins = New sMargins2D(0.15, 0.15, 0.15, 0.15, False)

        Dim maxSecRow As Integer
        maxSecRow = numStorys + 1
        For iColType = 1 To totalColumnTypes

            ' The object found by the caption must be a cDetObjColumnStackRC for the CType to
            ' succeed.
            secViews = CType(myObjs.FindByCaption(concColumns(iColType)), cDetObjColumnStackRC).GenerateSectionViewsForTable

            numSecs2 = secViews.Count

            If numSecs2 > 0 Then

                ' Only the first section view sizes the column: its bounds width divided by 25
                ' becomes the column width and is added to deltaWidth, which starts at 1.0. A
                ' width of 30 gives a column 1.2 wide.
                If secViews.Items(1).Bounds.IsValid Then
                    Dim newWidth As Double
                    newWidth = secViews.Items(1).Bounds.Width / 25
                    deltaWidth += newWidth
                    mySellTable.Cols(iColType + 1).Width = newWidth
                End If

                For iSec = 1 To numSecs2
                    Dim rowcolinfo() As String
                    Dim jRow As Integer
                    Dim jColumn As Integer
                    ' Each tag must hold two comma-separated integers, row then column, or CInt or
                    ' the index throws. Tag "2,0" gives jRow 3 and jColumn 2. A view is placed
                    ' only when both values are no more than numStorys + 1.
                    rowcolinfo = secViews.Items(iSec).Tag.Split(",".ToCharArray)
                    jRow = CInt(rowcolinfo(0)) + 1
                    jColumn = CInt(rowcolinfo(1)) + 2
                    If jRow <= maxSecRow And jColumn <= maxSecRow Then
                        mySellTable.AddCellView(jRow, jColumn, iColType + 1, iColType + 2, secViews.Items(iSec), blckMargins)
                    End If
                Next
            End If

        Next
        ' The border width is the summed section widths, capped at the sheet's net width.
        If deltaWidth > objSheetSetup.GetNetWidth Then deltaWidth = objSheetSetup.GetNetWidth
        mySellTable.Border.Width = deltaWidth
        aView.Caption.Visible = False

        ' A table taller than the usable height is split into Ceiling(blockHt / maxssHeight)
        ' parts, each shifted right by blockWd + 0.5. Twenty stories give a blockHt of 25, so a
        ' maxssHeight of 15 gives 2 tables, and with 4 column types the second table starts at x =
        ' 6.5.
        If blockHt > maxssHeight Then
            Dim numTables2 As Integer = Math.Ceiling(blockHt / maxssHeight)
            Dim aTables As sTextTables
            aTables = mySellTable.SplitEqually(numTables2)
            For iTable = 1 To aTables.Count()
                aTables.Tables(iTable).TransLocal.Dx = (iTable - 1) * (blockWd + 0.5)
                aTables.Tables(iTable).TransGlobal.Dx = (iTable - 1) * (blockWd + 0.5)
                aTables.Tables(iTable).Border.X1 = (iTable - 1) * (blockWd + 0.5)
                aView.Tables.Add(aTables.Tables(iTable))
            Next
        Else
            aView.Tables.Add(mySellTable)
        End If

        aView.UpdateEntitiesList()
        aView.ComputeBounds()
        ' Text, symbol and line sizes are half the drawing setup values. The caption text is still
        ' set, although the caption was hidden above.
        aView.BasicTextH = cAppDet.PrefMain.Drg.Setup.BasicTextH * 0.5
        aView.BasicSymbH = cAppDet.PrefMain.Drg.Setup.BasicSymbH * 0.5
        aView.BasicLineTh = cAppDet.PrefMain.Drg.Setup.BasicLineTh * 0.5
        aView.Caption.MainText = inView.Caption
        aView.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = aView

        Return retResponse
    End Function

#End Region

#Region "Rebar Addition - Modification"
    ''' <summary>
    ''' Both views are drawn from the submodel's rebar schedule, with the view caption as title.
    ''' </summary>
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarTableView(inView.Caption)
    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarScheduleView(inView.Caption)
    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
    End Function
#End Region

End Class
#End Region
