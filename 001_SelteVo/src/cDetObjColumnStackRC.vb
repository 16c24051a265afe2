' Details a stack of reinforced concrete columns: it lays out elevation and section drawing views,
' draws them, generates the column bars and their bar marks, and builds a 3D rebar model.
' Assigning SDColumnObject stores the stack, takes its material properties and defines the default
' views, and every other member reads that stack, so the assignment must come first.
' DefineDefaultViews writes each elevation view's Tag as a space-separated list of 1-based column
' numbers and the section view's IDTag as a column number. GenerateNewView later sends each view
' to a builder that reads those same tags back. GenerateRebars fills the columns' bar extents,
' which the schedule, the 3D view and GetRebarCage then use, and Option Compare Text makes string
' comparisons here, such as the self-ID filter, ignore case.
Option Compare Text

Public Class cDetObjColumnStackRC
    Inherits cDetObjectColumn
    ''' <summary>
    ''' Columns are read from it 1-based, from 1 to Columns.Count, throughout the class.
    ''' </summary>
    Private mySDObj As sEDColumnStack
    Private myPanelCLBounds As sBounds2D
    ''' <summary>
    ''' Filled from the column preferences at the start of GenerateRebars; nothing in this class
    ''' reads it before then.
    ''' </summary>
    Private myDetPref As sDOPrefColumn

    ''' <summary>
    ''' XMLTag and ClassName are both set to the same fixed name here and in the other constructor.
    ''' </summary>
    Sub New()
        XMLTag = "DetObjColumnStackRC"
        ClassName = "DetObjColumnStackRC"
    End Sub

    ''' <summary>
    ''' Also records the identifying name and member type; the column stack itself still has to be
    ''' assigned through SDColumnObject.
    ''' </summary>
    Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        XMLTag = "DetObjColumnStackRC"
        ClassName = "DetObjColumnStackRC"
        IDName = inIDName
        MemberType = inType
    End Sub

    Public Property SDColumnObject() As sEDColumnStack
        Get
            Return mySDObj
        End Get
        Set(ByVal value As sEDColumnStack)
            ' The field is stored first because GetMatProps and DefineDefaultViews both read it;
            ' the object is marked as detailed last, once its views exist.
            mySDObj = value
            myMatProps = mySDObj.GetMatProps()
            DefineDefaultViews()
            IsDetailed = True
        End Set
    End Property
    ''' <summary>
    ''' Splits the stack's columns into elevation views that fit the drawing's net height at the
    ''' elevation scale, then adds one section view for column 1. Heights become sheet lengths by
    ''' dividing by the scale, and 4 is subtracted from the net height before any comparison.
    ''' </summary>
    Private Sub DefineDefaultViews()
        Dim aBounds As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim aCL As New sLine3D
        Dim aRefPt As New sPoint3D
        Dim aScaleX As Double
        Dim aScaleY As Double
        Dim aTitleBlockScaleX As Double
        Dim aTitleBlockScaleY As Double
        Dim aPt As sPoint3D
        Dim aBRCRDetPref As sDOPrefColumn
        Dim aFactor As Double
        Dim aRowCount As Integer
        Dim aBaseViewCaption As String
        Dim aViewText As String
        Dim aColCount As Integer
        Dim aBaseViewNo As Integer
        Dim aEnd1 As Integer
        Dim aNetHeight As Double

        aBRCRDetPref = cAppDet.PrefMain.Memb.ColumnRC
        aScaleX = cAppDet.PrefMain.Memb.ColumnRC.DefScales.ScaleX
        aScaleY = aScaleX
        aFactor = cAppDet.PrefMain.Drg.Setup.GetNetHeight
        aNetHeight = aFactor - 4
        aTitleBlockScaleX = cAppDet.PrefMain.Drg.Setup.GetNetWidth - 4
        aTitleBlockScaleY = aTitleBlockScaleX * aFactor / cAppDet.PrefMain.Drg.Setup.GetNetWidth
        ' With no columns, no elevation view is added, but the section view below is still added.
        aColCount = mySDObj.Columns.Count()
        aBaseViewNo = 0
        If aColCount > 0 Then
            ' The caption depends on the stack's total Height at this scale: above the limit the
            ' first view is captioned Elevation-1, otherwise plain Elevation.
            If mySDObj.Height() / aScaleX > aNetHeight Then ' Need two views
                aViewText = Caption & ":Elevation-1"
            Else
                aViewText = Caption & ":Elevation"
            End If
            aTitleBlockScaleY = aTitleBlockScaleX * aFactor / cAppDet.PrefMain.Drg.Setup.GetNetWidth
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aViewText, MemberDetViewTypes.Elevation, _
                aScaleX, aScaleY, aBounds, aCL, aRefPt, "")
            ' aBaseViewNo indexes BaseViews from 0, so the first view added here is taken to sit
            ' at index 0; its Tag starts as column 1.
            BaseViews(aBaseViewNo).Tag = "1"
            ' aFactor now holds the running height of the current view in sheet units. With
            ' aNetHeight 16, scale 12 and column heights 120, 96, 144: column 1 gives 10; adding 8
            ' makes 18, not below 16, so column 2 opens Elevation-2 at 8; adding 12 makes 20, so
            ' column 3 opens Elevation-3. The tags end as "1", "2" and "3". Three heights of 60
            ' would give 5, 10, 15 and one view tagged "1 2 3".
            aFactor = mySDObj.Columns(1).Height / aScaleX
            For i As Integer = 2 To aColCount
                aFactor += mySDObj.Columns(i).Height / aScaleX
                ' The test is strict, so a total exactly equal to aNetHeight opens a new view; a
                ' single column taller than the limit still gets a view of its own.
                If aFactor < aNetHeight Then
                    BaseViews(aBaseViewNo).Tag = BaseViews(aBaseViewNo).Tag.ToString & " " & i.ToString
                Else
                    ' Later views are numbered from 2 upward, whatever caption the first view
                    ' received.
                    aViewText = Caption & ":Elevation-" & CStr(aBaseViewNo + 2)
                    AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aViewText, MemberDetViewTypes.Elevation, _
                        aScaleX, aScaleY, aBounds, aCL, aRefPt, "")
                    ' The running height restarts at the column that opened the new view.
                    aFactor = mySDObj.Columns(i).Height / aScaleX
                    aBaseViewNo += 1
                    BaseViews(aBaseViewNo).Tag = i.ToString
                End If
            Next i
        End If

        ' And now Sections
        aScaleX = cAppDet.PrefMain.Memb.ColumnRC.DefScales.ScaleXsX
        aScaleY = aScaleX
        ' Section views take their own scale preference, with equal X and Y scale, a fixed
        ' reference point of 500, 600 and empty bounds; aCL is reused unchanged from the elevation
        ' views.
        aRefPt.X = 500.0# : aRefPt.Y = 600.0# : aRefPt.Z = 0#
        aBounds.MinX = 0 : aBounds.MinY = 0 : aBounds.MinZ = 0
        aBounds.MaxX = 0 : aBounds.MaxY = 0 : aBounds.MaxZ = 0
        aPt = mySDObj.CLine.Pt1
        aRowCount = mySDObj.Columns.Count()

        ' aEnd1 picks the column the section shows; it is stored as the text "1" in IDTag and read
        ' back by GenerateSectionView.
        aEnd1 = 1
        aBaseViewCaption = aEnd1
        aViewText = Caption & ":" & cAppDet.PrefMain.Memb.ColumnRC.DefScales.GetSectionCaption(aEnd1)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), aViewText, MemberDetViewTypes.Section, _
            aScaleX, aScaleY, aBounds, aCL, aRefPt, "").IDTag = aBaseViewCaption
        ' Links every base view back to this object once all of them are added.
        BaseViews.SetDetObject(Me)
    End Sub
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        ' Sets this object as the application's current detail object before anything is drawn.
        cAppDet.CurrentDetObj = Me

        Select Case inView.ViewType
            Case MemberDetViewTypes.Elevation
                GenerateElevationView(inView)
            Case MemberDetViewTypes.Section
                GenerateSectionView(inView)
            ' Table views produce nothing here; the function reports OK for every view type.
            Case MemberDetViewTypes.Table
        End Select

        Return FunctionResponse.OK 'Success
    End Function
    ''' <summary>
    ''' Returns the IDs in the master's comma-separated SimilarList, skipping empty entries and,
    ''' unless inIncludeSelf is set, this stack's own ID. With inZeroBased the first ID lands at
    ''' index 0; otherwise index 0 is left empty and IDs start at 1. An empty list gives Nothing,
    ''' and for a non-master the function ends without a Return, so the caller also gets Nothing.
    ''' </summary>
    Public Overrides Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean, Optional ByVal inIncludeSelf As Boolean = False) As String()
        Dim aArray As String()
        Dim aString As String
        Dim aCount As Integer
        Dim i As Integer
        Dim aNewArray As String()
        Dim iArray As Integer
        aArray = Nothing
        If mySDObj.IsMaster Then
            aString = mySDObj.SimilarList
            If aString <> "" Then
                aArray = aString.Split(",".ToCharArray)
                If Not aArray Is Nothing Then
                    aCount = aArray.GetUpperBound(0)
                    If inZeroBased Then
                        ' Starting at -1 makes the first increment store at index 0; starting at 0
                        ' stores from index 1. The array is first sized for every entry and
                        ' trimmed after the loop.
                        iArray = -1
                    Else
                        iArray = 0
                    End If
                    ReDim aNewArray(aCount + iArray + 1)
                    iArray = iArray
                    ' For "A,B,,C" with own ID B, zero-based and self excluded: the upper bound is
                    ' 3, A goes to 0, B and the empty entry are skipped, C goes to 1, and the trim
                    ' leaves {A, C}. One-based, the same list gives {Nothing, A, C}.
                    For i = 0 To aCount
                        If aArray(i) <> "" Then
                            If inIncludeSelf Then
                                iArray += 1
                                aNewArray(iArray) = aArray(i)
                            ElseIf aArray(i) <> mySDObj.IDName Then
                                iArray += 1
                                aNewArray(iArray) = aArray(i)
                            End If
                        End If
                    Next i
                    ' Trims to the last filled index; if every entry was skipped in zero-based
                    ' mode the bound is -1 and the result is an empty array.
                    ReDim Preserve aNewArray(iArray)
                    aArray = aNewArray
                Else
                    aArray = Nothing
                End If
            End If
            Return aArray
        End If

    End Function
    ''' <summary>
    ''' The box is built from the stack centreline's start and end points in that order, not from
    ''' the column outlines.
    ''' </summary>
    Public Overrides Function Bounds() As sBounds3D
        Dim aLine As sLine3D

        aLine = mySDObj.CLine
        Return New sBounds3D(aLine.Pt1.X, aLine.Pt1.Y, aLine.Pt1.Z, aLine.Pt2.X, aLine.Pt2.Y, aLine.Pt2.Z)
    End Function

#Region "Create Views"
    ''' <summary>
    ''' Draws the columns listed in the view's Tag: for each one its outline, a full-height
    ''' dimension, a story level line with name and elevation, vertical bars with splice dimensions,
    ''' a tie callout and a bar callout. Outlines come in column-local coordinates and are moved up
    ''' by each column's ZOffset, so bounds measured before the move are local and ZOffset is added
    ''' to every Y taken from them. Items are gathered in separate lists and added to the view once,
    ''' after the loop.
    ''' </summary>
    Private Function GenerateElevationView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim aView As New sView2D("Test")
        Dim aRow As Integer
        Dim aRowCount As Integer
        Dim aPolys As sPolygons2D
        Dim aScaleX As Double
        Dim aScaleY As Double
        Dim j As Integer
        Dim iView As Integer
        Dim aDimTB As Double
        Dim aViewBounds As sBounds2D
        Dim aDimLines As New sDimLines2D
        Dim aLines As New sLines2D
        Dim aAnnos As New sAnnotations2D
        Dim aDimTexts As New sAnnotations2D
        Dim aLPs As New sPolyLines2D
        Dim aClp As sLine2D
        Dim aPt As sPoint2D
        Dim aZOffset2 As Double
        Dim aWidth As Double
        Dim aDimLine As sDimLine2D
        Dim aXs() As String
        Dim aText1 As String
        Dim aRebarBeamTopBOffset As Double
        Dim aRebarBeamBotBOffset As Double
        Dim aDevLength As Double
        Dim aColPref As sDOPrefColumn
        Dim aColumnSpliceMinH As Double
        Dim aColumnSpliceAtMidHt As Boolean
        Dim aRebarDispTag As String
        Dim aLineDotCall As sLineDotCall
        Dim aStrings As String()
        Dim aCallOut As String
        Dim aCallOut2D As sCallOut2D
        Dim aSectionCut As sSectionCut2D
        Dim aDist As Double
        Dim aDist2 As Double
        Dim aCLn As sLine2D
        Dim aTextBox As sTextBox
        Dim aStoryName As String
        Dim aCount As Integer
        Dim aLP As sPolyLine2D
        Dim aX1 As Double
        Dim aY1 As Double
        Dim aX2 As Double
        Dim aY2 As Double
        Dim aCallOutExt As Double

        aScaleX = inView.ScaleX
        aScaleY = inView.ScaleY
        aRowCount = mySDObj.Columns.Count()
        aColPref = cAppDet.PrefMain.Memb.ColumnRC
        aDimTB = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits
        aZOffset2 = 0
        ' The Tag written by DefineDefaultViews, for example "1 2 3"; every entry must parse as an
        ' integer for the CInt below.
        aXs = CStr(inView.Tag).Split(" ".ToCharArray)
        If aRowCount > 0 Then
            aPt = mySDObj.CLine.Pt1.ToPoint2D
            ' One horizontal line, 200 long and 1 below the stack's start point, is passed for
            ' every column; with no columns it stays unset, but then the loop below does not run.
            aClp = New sLine2D(aPt.X - 100.0#, aPt.Y - 1.0#, aPt.X + 100.0#, aPt.Y - 1.0#)
        End If
        ' aRebarBeamBotBOffset starts as the kicker length; only the multi-column mid-height
        ' splice cases below replace it, column by column.
        aRebarBeamBotBOffset = aColPref.KickerLength
        aColumnSpliceMinH = aColPref.MinSpliceL
        aColumnSpliceAtMidHt = aColPref.SpliceAtMidheight
        aRebarDispTag = RCDetViewItems.RebarColEle.ToString
        ' Rows run over all columns and j over the tag entries, so a column is drawn only when its
        ' number appears in this view's Tag.
        For aRow = 1 To aRowCount
            For j = 0 To aXs.GetUpperBound(0)
                If CInt(aXs(j)) = aRow Then
                    aPolys = mySDObj.Columns(aRow).GetPolygonsInElevation(aClp, 24.0#)
                    aPolys.AssignDispTag(RCDetViewItems.ColumnEle.ToString)
                    aViewBounds = New sBounds2D(0)
                    ' Bounds are measured before the move, so they stay in the column's local
                    ' coordinates.
                    aPolys.UpdateBounds(aViewBounds)
                    aZOffset2 = mySDObj.Columns(aRow).ZOffset()
                    aPolys.Move(0.0#, aZOffset2)
                    aView.Areas.Add(aPolys)
                    ' The height dimension sits one text gap left of the outline and spans the
                    ' moved column from bottom to top.
                    aX1 = aViewBounds.MinX - aDimTB : aY1 = aViewBounds.MinY + aZOffset2
                    aX2 = aViewBounds.MaxX : aY2 = aViewBounds.MaxY + aZOffset2
                    aText1 = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(aY2 - aY1), DataTypes.Length)
                    aDimLine = New sDimLine2D(aText1, aX1, aY1, aX1, aY2)
                    aDimLine.DispTag = RCDetViewItems.ColumnDim.ToString
                    aDimLines.Add(aDimLine)
                    aDist = cApp.CurrentTextSizeInInch
                    ' The level line is drawn at the story's elevation, not at the outline's base.
                    aY1 = cAppDet.DetModel.StoryElevation(mySDObj.Columns(aRow).StoryID)
                    aStoryName = cAppDet.DetModel.StoryName(mySDObj.Columns(aRow).StoryID)
                    ' Line length is text size times view scale times 0.9 per character, for at
                    ' least 8 characters, ending at the height dimension's X. With text size 0.1,
                    ' scale 48 and the name "LEVEL 2" (7 characters, raised to 8), each character
                    ' takes 4.32 and the line is 34.56 long. An empty name keeps the count from
                    ' the previous column.
                    aDist *= inView.ScaleX * 0.9
                    If aStoryName <> "" Then
                        aCount = aStoryName.Length()
                    End If
                    aCount = Math.Max(aCount, 8)
                    aX1 -= (aDist * aCount)
                    aX2 = aX1 + (aDist * aCount)
                    aCLn = New sLine2D(aX1, aY1, aX2, aY1)
                    aCLn.DispTag = RCDetViewItems.WallEle.ToString
                    aLines.Add(aCLn)
                    ' Story name and elevation text are both placed at the middle of the level
                    ' line, under different display tags.
                    aTextBox = New sTextBox(aStoryName, aCLn.GetMidPoint(), 0.0#)
                    aTextBox.DisplayTag = RCDetViewItems.StoryID.ToString
                    aAnnos.Add(aTextBox)
                    aTextBox.Text = "(EL. " & cApp.WorkUnits.ConvertUnitAndFormatNumber(aY1, DataTypes.Length) & ")"
                    aTextBox.RefPoint = aCLn.GetMidPoint()
                    aTextBox.DisplayTag = RCDetViewItems.StoryLevel.ToString
                    aAnnos.Add(aTextBox)
                    aAnnos.Add(New sSymbol2D(Symbol2DTypes.LevelSymbol, "", aCLn) With {.DisplayTag = RCDetViewItems.ColumnDim.ToString})
                    ' Only the first column gets a base line, from the level line's left end to
                    ' one text gap right of the outline, and the section cut mark.
                    If aRow = 1 Then
                        aY1 = aViewBounds.MinY + aZOffset2
                        aLines.Add(New sLine2D(aX1, aY1, aViewBounds.MaxX + aDimTB, aY1) With {.DispTag = RCDetViewItems.WallEle.ToString})
                        aX1 = aViewBounds.MinX - aDimTB / 2
                        ' The cut is drawn at two thirds of the column height, and its callout
                        ' names the first section view found in myBaseViews; if there is none,
                        ' aCallOut keeps its current value.
                        aY1 = aViewBounds.MinY + aZOffset2 + (aViewBounds.Height * 2 / 3)
                        aX2 = aViewBounds.MaxX + aDimTB
                        aY2 = aY1
                        For iView = 0 To myBaseViews.Count - 1
                            If myBaseViews(iView).ViewType = MemberDetViewTypes.Section Then
                                aCallOut = myBaseViews(iView).IDName
                                Exit For
                            End If
                        Next
                        aCLn = New sLine2D(aX1, aY1, aX2, aY2)
                        aSectionCut = New sSectionCut2D(cAppDet.PrefMain.Memb.ColumnRC.DefScales.GetSectionName(1), DetModelTypes.ColumnsRC, aCallOut, aCLn)
                        aSectionCut.DisplayTag = RCDetViewItems.SectionMarkCol.ToString
                        aView.Annotations.Add(aSectionCut)
                    End If
                    ' Bars are drawn only when the column has a bar list; otherwise the tie and
                    ' bar callouts below are skipped as well.
                    aCallOut = mySDObj.Columns(aRow).RebarLayout.TotalBars
                    If aCallOut <> "" Then
                        aStrings = cApp.RebarSet.ExpandBarListToArray(aCallOut)
                        ' When the expanded list has more than one entry, the diameter of the
                        ' entry at index 1 sets the development length; a single entry falls back
                        ' to a diameter of 1.0.
                        If aStrings.GetUpperBound(0) > 0 Then
                            aDist = cApp.RebarSet.Dia(aStrings(1))
                        Else
                            aDist = 1.0#
                        End If
                        aDevLength = cApp.DesignCodeRC.DevelopmentLengthInCompBasic(aDist, 6.0#)
                        ' The splice length is never less than the preferred minimum splice
                        ' length.
                        aDevLength = Math.Max(aDevLength, aColumnSpliceMinH)
                        ' Bars are placed 2 in from each face, and every bar is drawn with a fixed
                        ' #9 shape whatever bars the column holds.
                        Dim aCoverToRebarCL As Double = 2
                        Dim aBar As New sRebarShape("#9", 1.0#)
                        If aColumnSpliceAtMidHt Then
                            ' A single column gets one bar per face from the kicker up past
                            ' mid-height, of length (H + Ld) / 2 - 2 - kicker. With H 144, Ld 30
                            ' and kicker 6 that is 79, starting 6 up; the right-face bar is 1.5
                            ' shorter at 77.5.
                            If aRowCount = 1 Then
                                Dim aLen As Double = (mySDObj.Columns.Items(aRow).Height + aDevLength) / 2 - aCoverToRebarCL - aRebarBeamBotBOffset
                                aBar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Bend90, aLen)
                                aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                aView.Plines.Add(aLP)
                                aBar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Bend90, aLen - 1.5)
                                aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                aView.Plines.Add(aLP)
                            Else
                                Select Case aRow
                                    Case 1
                                        ' The bottom column's lower bar runs from the base to Ld /
                                        ' 2 above mid-height; its upper bar starts Ld / 2 below
                                        ' mid-height and runs to Ld / 2 above the next column's
                                        ' mid-height, so the two lap over Ld centred at
                                        ' mid-height. With H 144, next height 120 and Ld 30: lower
                                        ' bar 0 to 87, upper bar 57 to 219, that is 15 above the
                                        ' next mid-height at 204.
                                        Dim aLen As Double = (mySDObj.Columns.Items(aRow).Height / 2 + aDevLength / 2)
                                        Dim aLen1 As Double = (mySDObj.Columns.Items(aRow).Height + mySDObj.Columns.Items(aRow + 1).Height) / 2 + aDevLength
                                        aRebarBeamBotBOffset = (mySDObj.Columns.Items(aRow).Height - aDevLength) / 2
                                        aBar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Curtail, aLen)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                        aBar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Curtail, aLen)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2, aRebarDispTag)
                                        aView.Plines.Add(aLP)

                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Curtail, aLen1)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Curtail, aLen1)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                    ' Case 1 is tested first, so this branch is the top column of
                                    ' a stack of at least two. Its bar starts at (H - Ld) / 2 and
                                    ' ends 2 below the top with a 90-degree bend: with H 120 and
                                    ' Ld 30 it starts at 45, is 73 long and ends at 118.
                                    Case aRowCount
                                        aDist = mySDObj.Columns.Items(aRow).Height
                                        Dim aLen As Double = (aDist + aDevLength) / 2 - aCoverToRebarCL
                                        aRebarBeamBotBOffset = (aDist - aDevLength) / 2
                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Bend90, aLen)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Bend90, aLen - 1.5)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                    ' Middle columns repeat the bottom column's upper bar: from Ld
                                    ' / 2 below their mid-height to Ld / 2 above the next column's
                                    ' mid-height.
                                    Case Else
                                        aDist = mySDObj.Columns.Items(aRow).Height
                                        aDist2 = mySDObj.Columns.Items(aRow + 1).Height
                                        Dim aLen As Double = (aDist + aDist2) / 2 + aDevLength
                                        aRebarBeamBotBOffset = (aDist - aDevLength) / 2
                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Curtail, aLen)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                        aBar.MakeStraight(RebarEndCodes.Curtail, RebarEndCodes.Curtail, aLen)
                                        aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                                        aView.Plines.Add(aLP)
                                End Select
                                ' Set after every multi-column case, so the lap dimension spans Ld
                                ' from the bar start; in the single-column branch it stays 0 and
                                ' only the kicker dimension is drawn.
                                aRebarBeamTopBOffset = aDevLength
                            End If
                            ' The first dimension runs from the column base to the bar start; the
                            ' second covers the lap above it.
                            If aRebarBeamBotBOffset > 0 Then
                                aX1 = aViewBounds.MinX - aDimTB / 2 : aY1 = aViewBounds.MinY + aZOffset2
                                aX2 = aViewBounds.MinX - aDimTB / 2 : aY2 = aViewBounds.MinY + aZOffset2 + aRebarBeamBotBOffset
                                aText1 = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(aY2 - aY1), DataTypes.Length)
                                aDimLine = New sDimLine2D(aText1, aX1, aY1, aX1, aY2)
                                aDimLine.DispTag = RCDetViewItems.ColumnDim.ToString
                                aDimLines.Add(aDimLine)
                            End If
                            If aRebarBeamTopBOffset > 0 Then
                                aX1 = aViewBounds.MinX - aDimTB / 2 : aY1 = aViewBounds.MinY + aZOffset2 + aRebarBeamBotBOffset
                                aX2 = aViewBounds.MinX - aDimTB / 2 : aY2 = aViewBounds.MinY + aZOffset2 + aRebarBeamTopBOffset + aRebarBeamBotBOffset
                                aText1 = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(aY2 - aY1), DataTypes.Length)
                                aDimLine = New sDimLine2D(aText1, aX1, aY1, aX1, aY2)
                                aDimLine.DispTag = RCDetViewItems.ColumnDim.ToString
                                aDimLines.Add(aDimLine)
                            End If
                        Else
                            ' Without mid-height splicing, each column's bars start at the kicker
                            ' height and run the column height plus an extension: Ld past the top
                            ' for every column below the top one, and -(kicker + 2) for the top
                            ' column, so it stops 2 below the top with a bend. The bottom column's
                            ' bars start with a cut end, the others with a curtailed end.
                            Dim aRebarCurtailCode As RebarEndCodes
                            Dim aRebarBeamBotBOffset2 As Double
                            Dim aRebarEndCode As RebarEndCodes
                            If aRow = 1 Then
                                aRebarCurtailCode = RebarEndCodes.Cut
                            Else
                                aRebarCurtailCode = RebarEndCodes.Curtail
                            End If
                            If aRow = aRowCount Then
                                aRebarBeamBotBOffset2 = -(aRebarBeamBotBOffset + aCoverToRebarCL)
                                aRebarEndCode = RebarEndCodes.Bend90
                            Else
                                ' aDist still holds the bar diameter taken above when these
                                ' lengths are computed.
                                aRebarBeamBotBOffset2 = cApp.DesignCodeRC.DevelopmentLengthInCompBasic(aDist, 6.0#)
                                aRebarBeamBotBOffset2 = Math.Max(aRebarBeamBotBOffset2, aColumnSpliceMinH)
                                aRebarEndCode = RebarEndCodes.Curtail
                            End If
                            If aRow = 1 Then
                                aRebarBeamTopBOffset = 0
                            Else
                                aRebarBeamTopBOffset = cApp.DesignCodeRC.DevelopmentLengthInCompBasic(aDist, 6.0#)
                                aRebarBeamTopBOffset = Math.Max(aRebarBeamTopBOffset, aColumnSpliceMinH)
                            End If

                            ' With H 144, kicker 6 and Ld 30, a lower column's bar is 174 long,
                            ' from 6 to 180, reaching 36 past its top; a top column's bar is 136
                            ' long, from 6 to 142.
                            aDist = mySDObj.Columns.Items(aRow).Height + aRebarBeamBotBOffset2
                            aBar.MakeStraight(aRebarCurtailCode, aRebarEndCode, aDist)
                            aLP = aBar.GetElevationViewPline(FlipAxisTypes.GlobalX, -90, aViewBounds.MinX + aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                            aView.Plines.Add(aLP)
                            ' Only in the top column is the right-face bar 1.5 shorter.
                            If aRow = aRowCount Then
                                aDist = aDist - 1.5
                            End If
                            aBar.MakeStraight(aRebarCurtailCode, aRebarEndCode, aDist)
                            aLP = aBar.GetElevationViewPline(FlipAxisTypes.None, -90, aViewBounds.MaxX - aCoverToRebarCL, aZOffset2 + aRebarBeamBotBOffset, aRebarDispTag)
                            aView.Plines.Add(aLP)
                            ' The lap dimension appears only from the second column up, since the
                            ' first column's lap offset is 0.
                            If aRebarBeamTopBOffset > 0 Then
                                aX1 = aViewBounds.MinX - aDimTB / 2 : aY1 = aViewBounds.MinY + aZOffset2 + aRebarBeamBotBOffset
                                aX2 = aViewBounds.MinX - aDimTB / 2 : aY2 = aViewBounds.MinY + aZOffset2 + aRebarBeamTopBOffset + aRebarBeamBotBOffset
                                aText1 = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(aY2 - aY1), DataTypes.Length)
                                aDimLine = New sDimLine2D(aText1, aX1, aY1, aX1, aY2)
                                aDimLine.DispTag = RCDetViewItems.ColumnDim.ToString
                                aDimLines.Add(aDimLine)
                            End If
                            If aRebarBeamBotBOffset > 0 Then
                                aX1 = aViewBounds.MinX - aDimTB / 2 : aY1 = aViewBounds.MinY + aZOffset2
                                aX2 = aViewBounds.MinX - aDimTB / 2 : aY2 = aViewBounds.MinY + aZOffset2 + aRebarBeamBotBOffset
                                aText1 = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(aY2 - aY1), DataTypes.Length)
                                aDimLine = New sDimLine2D(aText1, aX1, aY1, aX1, aY2)
                                aDimLine.DispTag = RCDetViewItems.ColumnDim.ToString
                                aDimLines.Add(aDimLine)
                            End If
                        End If
                        aX1 = aViewBounds.MinX : aY1 = aViewBounds.MinY + aZOffset2
                        aX2 = aViewBounds.MaxX : aY2 = aViewBounds.MaxY + aZOffset2
                        ' Tie callout: horizontal lines across the column 6 above its base and 6
                        ' below its top, joined by a vertical callout line at 70 percent of the
                        ' width.
                        aCallOut = mySDObj.Columns(aRow).TransBarCapMid
                        aCallOut2D = New sCallOut2D(aCallOut)
                        aLineDotCall = GetTieCalloutInElevation(aX1, aX2, aX1 + aViewBounds.Width * 0.7, aY1 + 6.0#, aY2 - 6.0#, aCallOut)
                        aDimTexts.Add(aLineDotCall.CallOut)
                        aLPs.Add(aLineDotCall.Lines)
                        aCallOut = mySDObj.Columns(aRow).RebarLayout.TotalBars
                        aCallOut = mySDObj.Columns(aRow).GetEleBarCalloutCaption
                        aCallOutExt = 6
                        aX1 = aViewBounds.MinX + aCoverToRebarCL
                        aWidth = aViewBounds.Width
                        aY1 = aZOffset2 + aViewBounds.Height / 3
                        aCallOut2D = New sCallOut2D(aCallOut, aX1, aY1, aWidth + aCallOutExt, 0)
                        aCallOut2D.DisplayTag = RCDetViewItems.RebarColCall.ToString
                        aView.Annotations.Add(aCallOut2D)
                    End If
                End If
            Next
        Next
        ' Collected items are added once after all columns, and the finished drawing then replaces
        ' inView's View2D.
        aView.DimLines.Add(aDimLines)
        aView.Lines.Add(aLines)
        aView.Annotations.Add(aAnnos)
        aView.Annotations.Add(aDimTexts)
        aView.Plines.Add(aLPs)
        aView.Caption.MainText = inView.Caption
        aView.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = aView
    End Function
    ''' <summary>
    ''' Builds an extents callout on a vertical line at inX from inY1 to inY2, with its text at the
    ''' line's middle, plus two horizontal polylines from inX1 to inX2 at those same heights.
    ''' Callout points are stored top first and marked as global coordinates; both collections are
    ''' 1-based with two items.
    ''' </summary>
    Private Function GetTieCalloutInElevation(ByVal inX1 As Double, ByVal inX2 As Double, ByVal inX As Double, ByVal inY1 As Double, ByVal inY2 As Double, ByVal inCap As String) As sLineDotCall
        Dim aCallOut As sCallOut2D
        Dim aCLn As sLine2D
        Dim aLPs As sPolyLines2D
        aCLn = New sLine2D(inX, inY1, inX, inY2)
        aCallOut = New sCallOut2D(inCap)
        aCallOut.COType = CallOutTypes.Extents
        aCallOut.Points = New sPoints2D(2)
        aCallOut.Points.Item(1) = aCLn.Pt2
        aCallOut.Points.Item(2) = aCLn.Pt1
        aCallOut.PointsGlobal = True
        aCallOut.TextPt.RefPoint = aCLn.GetMidPoint
        aCallOut.DispTag = RCDetViewItems.RebarColCall.ToString
        aLPs = New sPolyLines2D(2)
        aLPs.Item(1) = New sPolyLine2D(New sLine2D(inX1, inY1, inX2, inY1))
        aLPs.Item(2) = New sPolyLine2D(New sLine2D(inX1, inY2, inX2, inY2))
        aLPs.AssignDispTag(RCDetViewItems.RebarColEle.ToString)
        Return New sLineDotCall(aCallOut, aLPs)
    End Function
    Private Function AddRebarsToElevationView(ByVal inView As cDetBaseView, ByVal inShowAllBars As Boolean, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As FunctionResponse
    End Function
    ''' <summary>
    ''' Draws the cross section of the column whose number is in the view's IDTag: outline and
    ''' dimensions always, and bars, ties and bar callouts only when the outline's width and height
    ''' both fall within the column size tolerances. With limits of 8 and 60, for example, a 12 by
    ''' 72 section shows its outline and dimensions but no reinforcement.
    ''' </summary>
    Private Function GenerateSectionView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim aView As New sView2D("Test")
        Dim aCount As Integer
        Dim aEnd1 As Integer
        Dim aScaleX As Double
        Dim aScaleY As Double
        Dim aPolys As sPolygons2D
        Dim aDimLines As sDimLines2D
        Dim aGotIt As Boolean
        Dim aBounds As sBounds2D

        aCount = mySDObj.Columns.Count()
        ' IDTag is converted to an integer implicitly, so it must hold a column number such as
        ' "1".
        aEnd1 = inView.IDTag
        aScaleX = inView.ScaleX
        aScaleY = inView.ScaleY
        With mySDObj.Columns.Item(aEnd1)
            aPolys = .XSection.GetPolygons(True)
            aPolys.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
            aView.Areas.Add(aPolys)
            ' Dimensions use offsets of 12 and 12, the same values the table views use.
            aDimLines = .XSection.GetDimLines(12.0#, 12.0#)
            aDimLines.AssignDispTag(RCDetViewItems.ColumnDimXS.ToString)
            aView.DimLines.Add(aDimLines)
        End With
        aGotIt = True
        aBounds = New sBounds2D(0)
        aPolys.UpdateBounds(aBounds)
        If aBounds.Height < cAppDet.PrefMain.Tol.Cols.MinXSSize Then
            aGotIt = False
        End If
        If aBounds.Height > cAppDet.PrefMain.Tol.Cols.MaxXSSize Then
            aGotIt = False
        End If
        If aBounds.Width < cAppDet.PrefMain.Tol.Cols.MinXSSize Then
            aGotIt = False
        End If
        If aBounds.Width > cAppDet.PrefMain.Tol.Cols.MaxXSSize Then
            aGotIt = False
        End If
        If aGotIt Then
            With mySDObj.Columns.Item(aEnd1)
                Dim aPoints As sPoints2D
                aPoints = .RebarLayout.PointBars.GetPoints()
                aPoints.AssignDispTag(RCDetViewItems.RebarColXS.ToString)
                aView.Points.Add(aPoints)
                Dim aPlines As sPolyLines2D
                aPlines = .GetTiePlines()
                aPlines.AssignDispTag(RCDetViewItems.RebarColWeb.ToString)
                aView.Plines.Add(aPlines)
                Dim aLineDotCalls As sLineDotCalls
                aLineDotCalls = .GetRebarCalls()
                ' Every callout is retagged so its display follows the column bar callout setting.
                For iRebarCall As Integer = 1 To aLineDotCalls.Count()
                    aLineDotCalls.Items(iRebarCall).CallOut.DisplayTag = RCDetViewItems.RebarColCall.ToString
                Next
                aView.RebarCalls.Add(aLineDotCalls)
            End With
        End If
        aView.Caption.MainText = inView.Caption
        aView.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString

        inView.View2D = aView
    End Function
    ''' <summary>
    ''' Returns one section view per run of consecutive columns whose rebar layouts match, each
    ''' drawn from the run's first column and tagged "low,high" with the lowest and highest story ID
    ''' in the run.
    ''' </summary>
    Public Function GenerateSectionViewsForTable() As sViews2D
        Dim aView As New sView2D("")
        Dim aCount As Integer
        Dim aListCount As Integer
        Dim aRow As Integer
        Dim aBar As Integer
        Dim iBar As Integer
        Dim aBarList As New sSelectableList
        Dim aPolys As sPolygons2D
        Dim aDimLines As sDimLines2D
        Dim aPoints As sPoints2D
        Dim aPlines As sPolyLines2D
        Dim aLineDotCalls As sLineDotCalls
        Dim aStartStation As Integer
        Dim aEndStation As Integer

        aCount = mySDObj.Columns.Count()
        ' Marks columns already placed in a group; sized 0 to aCount so column numbers index it
        ' directly, leaving index 0 unused.
        Dim aRebars(aCount) As Boolean
        aListCount = 0
        Dim aViews As New sViews2D
        For iBar = 1 To aCount
            If Not aRebars(iBar) Then
                aBarList.Add(iBar.ToString, True, iBar.ToString)
                aRebars(iBar) = True
                aListCount += 1
                ' Each later column is compared with the group's first column and the group stops
                ' at the first mismatch, so only adjacent matches join: layouts A, A, B, A give
                ' the groups "1,2", "3" and "4".
                For aRow = iBar + 1 To aCount
                    If Not cApp.CompareObjectsMatch(mySDObj.Columns(iBar).RebarLayout, mySDObj.Columns(aRow).RebarLayout, False) Then
                        Exit For
                    End If
                    ' The list item's Tag grows into a comma list of column numbers, beginning
                    ' with the group's first column.
                    aBarList.Items(aListCount).Tag &= "," & aRow
                    aRebars(aRow) = True
                Next
            End If
        Next iBar
        For iBar = 1 To aListCount
            Dim aBarString As String = aBarList(iBar).Tag
            If aBarString <> "" Then
                aView = New sView2D("")
                Dim aBarStrings As String() = aBarString.Split(",".ToCharArray)
                aRow = CInt(aBarStrings(0))
                With mySDObj.Columns.Item(aRow)
                    aPolys = .XSection.GetPolygons(True)
                    aPolys.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                    aView.Areas.Add(aPolys)
                    With mySDObj.Columns.Item(aRow)
                        aDimLines = .XSection.GetDimLines(12.0#, 12.0#)
                        aDimLines.AssignDispTag(RCDetViewItems.ColumnDimXS.ToString)
                        aView.DimLines.Add(aDimLines)
                    End With
                    With mySDObj.Columns.Item(aRow)
                        aPoints = .RebarLayout.PointBars.GetPoints()
                        aPoints.AssignDispTag(RCDetViewItems.RebarColXS.ToString)
                        aView.Points.Add(aPoints)
                        aPlines = .GetTiePlines()
                        aPlines.AssignDispTag(RCDetViewItems.RebarColWeb.ToString)
                        aView.Plines.Add(aPlines)
                        aLineDotCalls = .GetRebarCalls()
                        For iBarCall As Integer = 1 To aLineDotCalls.Count()
                            aLineDotCalls.Items(iBarCall).CallOut.DisplayTag = RCDetViewItems.RebarColCall.ToString
                        Next
                        aView.RebarCalls.Add(aLineDotCalls)
                        ' Min and Max over the group's story IDs give the tag; the start value of
                        ' 2000 is lowered by any ID below it.
                        aStartStation = 2000
                        aEndStation = 0
                        For aStr As Integer = 0 To aBarStrings.GetUpperBound(0)
                            aBar = CInt(aBarStrings(aStr))
                            aStartStation = Math.Min(aStartStation, mySDObj.Columns(aBar).StoryID)
                            aEndStation = Math.Max(aEndStation, mySDObj.Columns(aBar).StoryID)
                        Next aStr
                        ' Entity list and bounds are updated on each view before it is added to
                        ' the result.
                        aView.UpdateEntitiesList()
                        aView.ComputeBounds()
                        aView.Tag = CStr(aStartStation) & "," & CStr(aEndStation)
                    End With
                    aViews.Add(aView)
                End With
            End If
        Next iBar
        Return aViews
    End Function
#End Region

#Region "Reinforcing"
    ''' <summary>
    ''' Generates the bars of every column, then assigns bar marks, builds the 3D rebar model, and
    ''' marks the object as having rebars and as detailed.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        Dim aColumnWidth As Double
        Dim aCol As Integer
        Dim aColCount As Integer
        Dim aRCColumn As sEDColumnRC

        cAppDet.CurrentDetObj = Me
        myDetPref = cAppDet.PrefMain.Memb.ColumnRC

        ' Size and spacing limits from the column preferences are written to the shared
        ' cApp.RebarSet before the loop, so they are in place for every column's GenerateBarsInXS
        ' call.
        With cApp.RebarSet
            .MaxBarSize = .Item(myDetPref.BarSelect.LMaxSize)
            .MinBarSize = .Item(myDetPref.BarSelect.LMinSize)
            .MinAvBarSize = .Item(myDetPref.BarSelect.TMinSize)
            .MaxAvBarSize = .Item(myDetPref.BarSelect.TMaxSize)
            .MaxAvSpacing = myDetPref.BarSelect.TMaxSpacing
            .MinAvSpacing = myDetPref.BarSelect.TMinSpacing
        End With
        aColCount = mySDObj.Columns.Count()
        For aCol = 1 To aColCount
            aRCColumn = mySDObj.Columns(aCol)
            ' The second value given to CheckAndFix is a sixth of the column's smallest dimension,
            ' kept between 2 and 4: 18 gives 3, 9 gives 2, and 30 gives 4.
            aColumnWidth = aRCColumn.XSection.MinDimension()
            aColumnWidth = Math.Max(aColumnWidth / 6, 2.0#)
            aColumnWidth = Math.Min(aColumnWidth, 4.0#)
            mySDObj.Columns.Items(aCol).MatProps.CheckAndFix(1.0#, aColumnWidth)
            ' The shared design code takes each column's concrete and steel strengths just before
            ' that column's bars are generated, so each later column overwrites them.
            cApp.DesignCodeRC.ConcFc = mySDObj.Columns.Item(aCol).MatProps.ConcFc
            cApp.DesignCodeRC.RebarFy = mySDObj.Columns.Item(aCol).MatProps.RebarFy
            cApp.DesignCodeRC.RebarFys = mySDObj.Columns.Item(aCol).MatProps.RebarFys
            mySDObj.Columns.Items(aCol).GenerateBarsInXS()
        Next

        ' Order matters: bar marks and the 3D model both read the bar extents just generated.
        GenerateRebarSchedule()
        Generate3DView()
        IsRebarGenerated = True
        IsDetailed = True
    End Function
    ''' <summary>
    ''' Assigns marks to every vertical bar extent and then every tie extent across all columns,
    ''' passing the parent object and the number of identical stacks. For a master that number is
    ''' the count of comma-separated entries in SimilarList, so "A,B,C" gives 3 and an empty string
    ''' gives 1; a non-master or a Nothing list gives 1.
    ''' </summary>
    Private Function GenerateRebarSchedule() As FunctionResponse
        Dim aBar As Integer
        Dim aDetObject As cDetailedObject
        Dim aBarCount As Integer
        Dim aColCount As Integer
        Dim iColumn As Integer
        Dim aCount As Integer
        InitializeRebarSchedule()
        If IsMaster Then
            If mySDObj.SimilarList IsNot Nothing Then
                aCount = mySDObj.SimilarList.Split(",".ToCharArray).GetUpperBound(0) + 1
            Else
                aCount = 1
            End If
        Else
            aCount = 1
        End If
        aDetObject = Parent
        aColCount = mySDObj.Columns.Count()
        For iColumn = 1 To aColCount
            aBarCount = mySDObj.Columns.Items(iColumn).EleBarExts.Count()
            For aBar = 1 To aBarCount
                mySDObj.Columns.Items(iColumn).EleBarExts.Items(aBar).AssignBarMark(aDetObject, aCount)
            Next
        Next
        For iColumn = 1 To aColCount
            aBarCount = mySDObj.Columns.Items(iColumn).TieBarExts.Count()
            For aBar = 1 To aBarCount
                mySDObj.Columns.Items(iColumn).TieBarExts.Items(aBar).AssignBarMark(aDetObject, aCount)
            Next
        Next
        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Returns the rebars of myMeshGlobal; GenerateRebars builds myMeshLocal and then calls
    ''' Transform.
    ''' </summary>
    Public Overrides Function GetRebarCage() As sRebarPlines3D
        Return myMeshGlobal.Rebars
    End Function
    ''' <summary>
    ''' Rebuilds the local mesh from scratch: the stack's own column at its base Z, then, for a
    ''' master, every similar centreline from the second one on, each at its own base Z. Transform
    ''' runs last, once all bars are in the local mesh.
    ''' </summary>
    Private Function Generate3DView() As FunctionResponse
        Dim aZOffset As Double
        myMeshLocal.Initialize()
        aZOffset = mySDObj.CLine.Pt1.Z
        AddColumnTo3DView(mySDObj.CLine, aZOffset, 0)
        Dim i As Integer
        If IsMaster Then
            For i = 2 To mySDObj.SimilarCLines.Count
                aZOffset = mySDObj.SimilarCLines(i).Pt1.Z
                AddColumnTo3DView(mySDObj.SimilarCLines(i), aZOffset, 0)
            Next i
        End If
        Transform()
    End Function
    ''' <summary>
    ''' Each call regenerates the full set of bar polylines, so every similar column gets its own
    ''' copy. Bars are built with X along the column; a quarter turn about Y stands them up, a
    ''' translation moves them to the centreline's start point in plan and to inZOffset, and a
    ''' uniform 0.1 scale follows.
    ''' </summary>
    Private Function AddColumnTo3DView(ByVal inCL As sLine3D, ByVal inZOffset As Double, ByVal inXSAng As Double) As FunctionResponse
        Dim aMatrix As sMatrix
        Dim aPlines As sGMPlines
        aPlines = GetPlinesFromAllRebars()
        Dim i As Single
        Dim j As Single
        Dim k As Single
        Dim aScale As Double
        i = CSng(inCL.Pt1.X)
        j = CSng(inCL.Pt1.Y)
        k = CSng(inZOffset)
        aScale = 0.1
        aMatrix = sMatrix.Identity
        aMatrix.RotateY(Math.PI / 2)
        aPlines.TransformByMatrix(aMatrix)
        aMatrix = sMatrix.Identity
        aMatrix.Translate(i, j, k)
        aPlines.TransformByMatrix(aMatrix)
        ' Scaling comes after translation, so positions shrink too: a point translated to X 1000
        ' ends at X 100.
        aPlines.Scale(aScale, aScale, aScale)
        myMeshLocal.AddPLines(aPlines.Plines)
    End Function
    ''' <summary>
    ''' Collects copies of every vertical bar and every tie as polylines laid out with X as the
    ''' distance along the stack, each column starting at its own base Z. Arrays are 1-based, grow
    ''' in blocks of 100 and are trimmed to the exact count; vertical bars come first and ties are
    ''' appended after them.
    ''' </summary>
    Private Function GetPlinesFromAllRebars() As sGMPlines
        Dim aCol As Integer
        Dim aColCount As Integer
        Dim iBar As Integer
        Dim aBarCount As Integer
        Dim aRebarExtentSingle As sRebarExtentSingle
        Dim aZOffset As Double
        Dim aPline As sGMPline
        Dim iTotalBars As Integer = 100
        Dim aTotalBars As Integer = 0
        Dim aPlines As New sGMPlines(iTotalBars)
        Dim aPlines2 As sGMPlines
        Dim aMatrix As sMatrix
        Dim iRebarExtent As iRebarExtent
        Dim i As Integer
        Dim aRebarExtentStirrup As sRebarExtentStirrup
        Dim aLen As Double
        Dim aLengths As Double
        Dim aOffset As Double
        Dim aFactor As Integer
        Dim aCos As Double
        Dim aSin As Double
        Dim aStation As Double

        aColCount = mySDObj.Columns.Count()
        For aCol = 1 To aColCount
            aBarCount = mySDObj.Columns.Items(aCol).EleBarExts.Count()
            aZOffset = mySDObj.Columns.Items(aCol).CLine.Pt1.Z
            For iBar = 1 To aBarCount
                iRebarExtent = mySDObj.Columns.Items(aCol).EleBarExts.Item(iBar)
                aRebarExtentSingle = CType(iRebarExtent, sRebarExtentSingle)
                ' The bar is duplicated so moving it leaves the stored bar in place; X is shifted
                ' by the column's base Z, and Y and Z by the bar's origin.
                aPline = aRebarExtentSingle.Rebar.Pline.Duplicate()
                aPline.DispTag = RCDetViewItems.RebarBeamBot.ToString
                aPline.Move(aZOffset, aRebarExtentSingle.Origin.Point.Y, aRebarExtentSingle.Origin.Point.Z)
                aTotalBars += 1
                ' When the 101st bar arrives the array grows to 200, and so on; the slot index
                ' equals the running count.
                If aTotalBars > iTotalBars Then
                    iTotalBars = iTotalBars + 100
                    ReDim Preserve aPlines.Plines(iTotalBars)
                End If
                aPlines.Plines(aTotalBars) = aPline
            Next
        Next
        ReDim Preserve aPlines.Plines(aTotalBars)
        aTotalBars = 0
        iTotalBars = 100
        aPlines2 = New sGMPlines(iTotalBars)
        aMatrix = New sMatrix
        aMatrix.RotateY(Math.PI / 2)

        For aCol = 1 To aColCount
            aBarCount = mySDObj.Columns.Items(aCol).TieBarExts.Count()
            aZOffset = mySDObj.Columns.Items(aCol).CLine.Pt1.Z
            For iBar = 1 To aBarCount
                iRebarExtent = mySDObj.Columns.Items(aCol).TieBarExts.Item(iBar)
                aRebarExtentStirrup = CType(iRebarExtent, sRebarExtentStirrup)
                aLen = aRebarExtentStirrup.CLine.Pt1.X
                aLengths = aRebarExtentStirrup.CLine.Pt2.X
                aOffset = aRebarExtentStirrup.Spacing
                ' The tie count is the zone length divided by the spacing, rounded by CInt (a
                ' .5 goes to the even number), and a count of one is raised to two. The spacing is then recomputed so the first tie
                ' sits at the zone start and the last at its end. A zone from 3 to 141 at
                ' spacing 6 gives 23 ties spaced 138/22 ≈ 6.27 apart. Zero or negative spacing
                ' gives one tie at each end.
                If aOffset > 0 Then
                    aFactor = CInt((aLengths - aLen) / aOffset)
                    If aFactor = 1 Then aFactor = 2
                Else
                    aFactor = 2
                End If
                aOffset = ((aLengths - aLen) / (aFactor - 1))
                For i = 1 To aFactor
                    aPline = aRebarExtentStirrup.Rebar.Pline.Duplicate()
                    aPline.DispTag = RCDetViewItems.RebarBeamBot.ToString
                    ' Each tie copy is rotated in plan by the origin's Z rotation in degrees,
                    ' moved to the origin, turned a quarter turn about Y into the stack's X-along
                    ' layout, and then moved along X to its station.
                    aCos = Math.Cos(cApp.DegToRadDouble(aRebarExtentStirrup.Origin.Rot.Z))
                    aSin = Math.Sin(cApp.DegToRadDouble(aRebarExtentStirrup.Origin.Rot.Z))
                    aPline.RotateAboutZ(aCos, aSin)
                    aPline.Move(aRebarExtentStirrup.Origin.Point.X, aRebarExtentStirrup.Origin.Point.Y, aRebarExtentStirrup.Origin.Point.Z)
                    aPline.TransformByMatrix(aMatrix)
                    ' Station = column base Z + zone start + (i - 1) times spacing: with base 120,
                    ' a zone from 3 to 141 and 23 ties, the first tie sits at 123 and the last at
                    ' 261.
                    aStation = aZOffset + aLen + ((i - 1) * aOffset)
                    aPline.Move(aStation, 0, 0)
                    aTotalBars += 1
                    If aTotalBars > iTotalBars Then
                        iTotalBars = iTotalBars + 100
                        ReDim Preserve aPlines2.Plines(iTotalBars)
                    End If
                    aPlines2.Plines(aTotalBars) = aPline
                Next i
            Next
        Next
        ReDim Preserve aPlines2.Plines(aTotalBars)
        ' Ties are appended after the vertical bars in the returned set.
        aPlines.AddPlines(aPlines2.Plines)
        Return aPlines
    End Function
#End Region

    ''' <summary>
    ''' Draws the global mesh on the given OpenGL viewer.
    ''' </summary>
    Public Overrides Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        myMeshGlobal.RenderOnOGL(inViewer)
    End Function
End Class
