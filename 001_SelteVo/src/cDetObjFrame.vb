''' <summary>
''' The cDetObjFrame class is to detail frame members
''' </summary>
Public Class cDetObjFrame
    Inherits cDetailedObject
#Region " Constructor methods. "
    ''' <summary>
    ''' Constructor function to setup the new cDetObjFrame class
    ''' </summary>
    Public Sub New()
        XMLTag = "DetObjFrame"
        ClassName = "DetObjFrame"
    End Sub
    ''' <summary>
    ''' Constructor function to include the identification as the frame name and its type
    ''' </summary>
    ''' <param name="inIDName">The identification name of the frame</param>
    ''' <param name="inType">The member type for a frame </param>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        XMLTag = "DetObjFrame"
        ClassName = "DetObjFrame"
        Me.IDName = inIDName
        Me.MemberType = inType
    End Sub
#End Region

#Region " Define the SDBeamObject and its associated properties. "
    Private mySDObj As sEDFrame

    ''' <summary>
    ''' This property defines the current analysis and design object associated 
    ''' with this frame detailing object.
    ''' </summary>
    Public Property SDFrameObject() As sEDFrame
        Get
            Return mySDObj
        End Get
        Set(ByVal value As sEDFrame)
            ' Assigning a frame marks this object as detailed and then adds the default elevation
            ' view.
            IsDetailed = True
            mySDObj = value
            Call DefineDefaultViews()
        End Set
    End Property
    ''' <summary>
    ''' This routine is setting up the default set of detailing views.
    ''' </summary>
    ''' <remarks>This multiple view definition code is to be replaced with a single routine that goes into the 
    ''' cDetBaseViews and reads from the default data using a dummy cDetailedObject placed in the main cDetailedModel
    ''' where it is a Hidden Detailed Object known as the cDetailedModel.MyDetLibrary that is is saved and can not be deleted.
    ''' This code will need to create the views by adding them directly to the cDetailedModel.MyDetLibrary.MemberDetail.BaseViews.
    ''' </remarks>
    Private Sub DefineDefaultViews()
        '---------------------------------------------------------------
        'Add the default view: Elevation.
        'The caption starts with the overall part name.
        '--------------------------------------------------------------------------
        Dim iViewBounds3D As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim iPLine3D As sLine3D  'Empty polyline
        Dim iRef As sPoint3D   'Empty reference point.
        '--------------------------------------------------------------------------
        'The scale and xs scale are the side of the letter size preference
        'setting or the paper size preference setting. The conversion
        'to the local variables is in cDetBaseView.ComputeSheetViewScale routine
        'which has the ability to adjust the view scales based on the size of the
        'view relative to the sheet. If the view is to big, then it is shrunk 
        'to fit. If it is too small, then it grows in size to better use the 
        'sheet of paper.
        '
        'The generic structural member detail shows only the structural 
        'geometry in the elevation.
        '--------------------------------------------------------------------------
        Dim iScale As Double = cAppDet.PrefMain.Memb.FrameHRS.DefScales.ScaleX
        Dim iXSScale As Double = iScale
        Dim iMarg As Double = cAppDet.PrefMain.Drg.Setup.GetNetHeight
        Dim iTempStr As String
        '------------------------------------------------------------------
        iTempStr = Me.Caption & ":Elevation"
        ' Only the elevation view is defined. Its bounds, cut line and reference point are left
        ' empty.
        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), iTempStr, _
                            MemberDetViewTypes.Elevation, iScale, iXSScale, _
                            iViewBounds3D, iPLine3D, iRef, "")

        '--------------------------------------------------------------------------
        'Tell the detailing object which base view was the first one added.
        'Then when called again, will not keep adding the same views.
        myBaseViews.SetDetObject(Me)
        '--------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Only Elevation views are drawn. Table and any other type are left untouched and still report
    ''' OK.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As SelteVo.cDetBaseView) As SelteVo.FunctionResponse
        Select Case inView.ViewType
            Case MemberDetViewTypes.Elevation
                Call GenerateElevationView(inView)
            Case MemberDetViewTypes.Table
        End Select
        Return FunctionResponse.OK
    End Function
#End Region

    Private Function GenerateElevationView(ByVal inView As cDetBaseView) As FunctionResponse
        '-------------------------------------------------------------------------------------------
        'get a new view object.
        '-------------------------------------------------------------------------------------------
        Dim iTempView2D As New sView2D("Test")
        Dim iScaleX As Double = inView.ScaleX
        Dim iScaleY As Double = inView.ScaleY
        Dim iGap As Double = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits
        Dim iLine As sLine2D
        Dim iPLine As sLines2D
        Dim iTextBox As sTextBox
        Dim iAnnos2D As New sAnnotations2D
        Dim iText As String
        '-------------------------------------------------------------------------------------------
        'get the frame elevation that we want to show.
        '-------------------------------------------------------------------------------------------
        Dim iEDModel As sEDModel = CType(cAppDet.DetModel.GetSDModel, sEDModel)
        '-------------------------------------------------------------------------------------------
        iTempView2D = iEDModel.GenerateFrameElevationView(mySDObj)
        ' The entity list and bounds must be refreshed before Bounds is read below.
        iTempView2D.UpdateEntitiesList()
        iTempView2D.ComputeBounds()
        '-------------------------------------------------------------------------------------------
        'The plan grid lines have been reduced in width
        'to find the frame detail.
        '-------------------------------------------------------------------------------------------
        Dim iMa2, iMi1, iForw1, iBack2 As Double
        Dim iGridLines As sGridLines2D
        Dim bb As Integer
        '
        iPLine = mySDObj.PLine.GetLines()
        ' The view extent is padded by one text gap on each side. With X from 0 to 240 and a gap
        ' of 6, grid lines outside -6 to 246 are dropped.
        iMa2 = iTempView2D.Bounds.MaxY + iGap
        iMi1 = iTempView2D.Bounds.MinY - iGap
        iBack2 = iTempView2D.Bounds.MinX - iGap
        iForw1 = iTempView2D.Bounds.MaxX + iGap

        ' Only the first segment of the frame polyline, which is 1-based, is used to find the grid
        ' lines it crosses.
        iGridLines = cAppDet.DetModel.GetPlanGridLinesAccrossLine(iPLine(1))
        '-------------------------------------------------------------------------------------------
        'now truncate the grid lines outside of the view boundaries.
        '-------------------------------------------------------------------------------------------
        For bb = 1 To iGridLines.Count
            If iGridLines(bb).Cord < iBack2 _
            Or iGridLines(bb).Cord > iForw1 Then
                ' Lines are flagged rather than removed, so the 1-based indexes in this loop stay
                ' valid.
                iGridLines.GridLines(bb).Alive = False
            End If
        Next
        '-------------------------------------------------------------------------------------------
        'force in extra grid lines beyond the boundaries to fence in the member
        '-------------------------------------------------------------------------------------------
        Dim iGive As New sGridLine2D("", GridLineDirections.Y, iMa2, GridLineTypes.Guide)
        ' Two guide lines at the padded top and bottom are added after the trim, so they are not
        ' tested against the X range.
        iGridLines.Add(iGive)
        iGive = New sGridLine2D("", GridLineDirections.Y, iMi1, GridLineTypes.Guide)
        iGridLines.Add(iGive)
        '-------------------------------------------------------------------------------------------
        'define the grid system
        '-------------------------------------------------------------------------------------------
        iTempView2D.GridSystems = New sGridSystems2D(1)
        ' The grid system collection is 1-based. It holds one orthogonal system at the view's X
        ' scale with zero margins.
        iTempView2D.GridSystems.GridSys(1) = New sGridSystem2D(iGridLines, _
        New sMargins2D(0, 0, 0, 0, True), GridSystemTypes.Ortho, iScaleX)
        '-------------------------------------------------------------------------------------------
        'now locate the elevation level of each story between the bottom 
        'and the top of the member.
        '-------------------------------------------------------------------------------------------
        Dim iStoryHeight As Double
        Dim iMinVert As Integer = mySDObj.GetMinStoryID  'sets the base floor level of the section.
        Dim iMaxVert As Integer = mySDObj.GetMaxStoryID  'sets the top floor level of the section.
        '
        Dim iLeft As Double
        Dim iRite As Double
        '-------------------------------------------------------------------------------------------
        'now get and set the left and right values of the story level lines.
        '-------------------------------------------------------------------------------------------
        iLeft = iBack2 - iGap * 4
        iRite = iLeft + iGap * 3
        ' The frame polyline is no longer needed; the variable now collects story lines.
        iPLine = New sLines2D(0)
        '-------------------------------------------------------------------------------------------
        'now draw out the story level lines with their names and elevations.
        '-------------------------------------------------------------------------------------------
        For bb = iMinVert To iMaxVert
            iStoryHeight = cAppDet.DetModel.StoryElevation(bb)
            iText = "Story-" & cAppDet.DetModel.StoryName(bb)
            iLine = New sLine2D(iLeft, iStoryHeight, iRite, iStoryHeight)
            iLine.DispTag = RCDetViewItems.ColumnOL.ToString
            iPLine.Add(iLine)
            '-------------------------------------------------------------------------------------------
            'add in the first story text and location of the story name and elevation.
            '-------------------------------------------------------------------------------------------
            iTextBox = New sTextBox(iText, iLine.GetMidPoint, 0)
            iTextBox.DisplayTag = RCDetViewItems.StoryID.ToString
            iAnnos2D.Add(iTextBox)
            '
            iTextBox.Text = "(EL. " & cApp.WorkUnits.ConvertUnitAndFormatNumber(iStoryHeight, DataTypes.Length) & ")"
            iTextBox.RefPoint = iLine.GetMidPoint
            iTextBox.DisplayTag = RCDetViewItems.StoryLevel.ToString
            iAnnos2D.Add(iTextBox)
        Next bb
        '---------------------------------------------
        'add all of the graphic information into the iTempview2D
        '---------------------------------------------
        iTempView2D.Lines.Add(iPLine)
        iTempView2D.Annotations.Add(iAnnos2D)
        iTempView2D.Caption.MainText = inView.Caption
        iTempView2D.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString
        '-------------------------------------------
        'now copy over the information from iTempview2D to the view
        '-------------------------------------------
        inView.View2D = iTempView2D
    End Function

End Class
