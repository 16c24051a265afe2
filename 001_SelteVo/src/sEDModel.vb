' Holds every imported detailing collection for one building model and derives further collections
' from them. ReadFromXML fills the collections by handing each known child tag to the matching
' collection's reader. GenerateAdditionalObjets must run after reading. It builds column stacks,
' continuous beams, per-story floor systems, wall panels and their mesh, wall groups and stacks,
' and grid frames, in an order where later steps read what earlier steps produced. The remaining
' methods query these derived collections to resolve story IDs, draw frame elevations and build
' steel quantity tables.
Option Compare Text

Imports ZENLELIXDetailedView2D_NA

Public Structure sEDModel
  Public GridSystems As sGridSystems2D
  Public Storys As sEDStorys
  Public Slabs As sEDSlabOutlines
  Public Openings As sEDSlabOutlines
  Public BeamsRC As sEDBeamsRC
  Public ColumnsRC As sEDColumnsRC
  ''' <summary>
  ''' This field and ColStacksRC, FloorSystems, Frames, WallPanels, WallGroups, WallStacks and
  ''' ColStacksHRS are never filled by ReadFromXML; GenerateAdditionalObjets assigns them.
  ''' </summary>
  Public ContBeamsRC As sSDRCContBeams
  Public ColStacksRC As sEDColumnStacks
  Public FloorSystems As sSDSlabObjects
  Public Frames As sEDFrames
  Public WallObjs As sEDWallObjects
  Public WallSections As sEDWallSections
  Public WallPiers As sEDWallPiers
  Public WallSpands As sEDWallSpands
  Public WallPanels As sEDWallPanels
  Public WallGroups As sEDWallGroups
  Public WallStacks As sEDWallPanelStacks
  Public BeamsHRS As sEDBeamsHRS
  Public ColumnsHRS As sEDColumnsHRS
  Public ColStacksHRS As sEDColumnStacksHRS
  Public BracesHRS As sEDBracesHRS

  Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
    ' Slabs and openings share one collection type, so each is created fresh with its own tag
    ' string before reading. The other collections are used as they stand.
    Slabs = New sEDSlabOutlines("EDSlabObject")
    Openings = New sEDSlabOutlines("EDSlabOpening")

    ' Reads line by line until EOF or inEndTag. Tags not listed are skipped. Each child reader is
    ' passed its own closing tag, so it stops there and control returns to this loop.
    Do While inFile.EOF = False
      inFile.ReadNextLine()
      ' Option Compare Text makes these tag matches case-insensitive.
      Select Case inFile.TagText
        Case "GridSystems2D"
          Call GridSystems.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDSlabObjects"
          Call Slabs.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDSlabOpenings"
          Call Openings.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDBeamsRC"
          Call BeamsRC.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDBeamsHRS"
          Call BeamsHRS.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDBracesHRS"
          Call BracesHRS.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDColumnsRC"
          Call ColumnsRC.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDColumnsHRS"
          Call ColumnsHRS.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDWallObjects"
          Call WallObjs.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDStoryData"
          Call Storys.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDWallSections"
          Call WallSections.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDWallPiers"
          Call WallPiers.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "EDWallSpandrals"
          Call WallSpands.ReadFromXML(inFile, inFile.TagTextEnd)
        ' Checked last, so an inEndTag equal to one of the names above would be handled as that
        ' child rather than ending the loop.
        Case inEndTag
          Exit Do
      End Select
    Loop

  End Function

  ''' <summary>
  ''' Builds the derived collections in a fixed order and returns Cancelled as soon as a cancel is
  ''' seen between stages, otherwise OK. Collections built before a cancel stay assigned. Every
  ''' wall-stage exit restores the log's current activity from lHoldAct, so later log entries are
  ''' not nested under the walls entry.
  ''' </summary>
  Public Function GenerateAdditionalObjets() As FunctionResponse
    Dim lActivity As cActivity
    Dim lHoldAct As cActivity

    '   Generate Column Stacks
    Dim lLogText As String = "Processing Columns, " & CStr(ColumnsRC.Count) & " Objects"
    lActivity = cApp.ActivityLog.AddToCurrent(lLogText)
    ' RC and HRS columns are stacked and grouped separately; GenerateBOQHRSColumns later reads the
    ' HRS stacks.
    ColStacksRC = ColumnsRC.GenerateColumnStacks()
    ColStacksRC.GroupSimilarStacks()
    ColStacksHRS = ColumnsHRS.GenerateColumnStacks()
    ColStacksHRS.GroupSimilarStacks()
    Application.DoEvents()
    lActivity.ChangeStatus(FunctionResponse.OK)
    If cApp.UserAction = UserResponseTypes.Cancel Then
      lActivity.ChangeStatus(FunctionResponse.Cancelled)
      Return FunctionResponse.Cancelled
    Else
      lActivity.ChangeStatus(FunctionResponse.OK)
    End If

    lActivity = cApp.ActivityLog.AddToCurrent("Processing Beams, " & CStr(BeamsRC.Count) & " Objects")
    '   Generate Cont Beams
    ContBeamsRC = BeamsRC.GenerateContBeams

    ' Sets each continuous beam's centerline level to its story elevation, looked up by StoryID.
    ' An out-of-range StoryID gets the default story from the Storys indexer, and so elevation 0.
    For lCtr As Integer = 1 To ContBeamsRC.Count
      Dim lID As Integer = ContBeamsRC(lCtr).StoryID
      ContBeamsRC.Items(lCtr).CLine.LevelZ = Storys(lID).Elevation
    Next

    ' Must follow the level assignment above and precede the column search below. The floor
    ' systems take each story's continuous beams, and the search reads
    ' FloorSystems(StoryID).Columns.
    GenerateFloorSystems()

    '   Add Columns
    Dim lCandColDist As Double = 6
    For lCtr As Integer = 1 To ContBeamsRC.Count
      Dim lID As Integer = ContBeamsRC(lCtr).StoryID
      ' Only columns held by the beam's own story floor system, those tagged Above or Below it,
      ' are candidates.
      ContBeamsRC.Items(lCtr).FindAndAddColumns(FloorSystems(lID).Columns, lCandColDist)
    Next
    ContBeamsRC.GroupSimilarBeams()
    BeamsHRS.GroupSimilarBeams()

    lActivity.ChangeStatus(FunctionResponse.OK)
    Application.DoEvents()
    If cApp.UserAction = UserResponseTypes.Cancel Then
      lActivity.ChangeStatus(FunctionResponse.Cancelled)
      Return FunctionResponse.Cancelled
    Else
      lActivity.ChangeStatus(FunctionResponse.OK)
    End If

    '   Generate Wall Panels
    lLogText = "Processing Walls, " & CStr(WallObjs.Count) & " Objects"
    Dim lWallActivity As cActivity
    lWallActivity = cApp.ActivityLog.AddToCurrent(lLogText)
    ' Making the wall activity current logs the panel, mesh and group activities below under it.
    ' lHoldAct keeps the previous activity so it can be restored.
    lHoldAct = cApp.ActivityLog.CurrentActivity
    cApp.ActivityLog.CurrentActivity = lWallActivity

    Dim lWPanelActivity As cActivity
    lWPanelActivity = cApp.ActivityLog.AddToCurrent("Generating Wall Panels")
    WallPanels = WallObjs.GenerateWallPanels()
    WallPanels.EstablishEdgeConnectivity()
    WallPanels.GenerateConnectivityForCrossPanels()
    Application.DoEvents()

    If cApp.UserAction = UserResponseTypes.Cancel Then
      lWPanelActivity.ChangeStatus(FunctionResponse.Cancelled)
      lWallActivity.ChangeStatus(FunctionResponse.Cancelled)
      cApp.ActivityLog.CurrentActivity = lHoldAct
      Return FunctionResponse.Cancelled
    Else
      lWPanelActivity.ChangeStatus(FunctionResponse.OK)
    End If

    '   Mesh Wall Panels for Detailing

    lWPanelActivity = cApp.ActivityLog.AddToCurrent("Generating Panel Mesh, " & CStr(WallPanels.Count) & " Panels")
    ' Meshing returns Cancelled on its own when a cancel arrives between piers or spandrels. The
    ' cancel flag is checked once more after meshing returns.
    If MeshWallPanelsForDetailing() = FunctionResponse.Cancelled Then
      lWPanelActivity.ChangeStatus(FunctionResponse.Cancelled)
      lWallActivity.ChangeStatus(FunctionResponse.Cancelled)
      cApp.ActivityLog.CurrentActivity = lHoldAct
      Return FunctionResponse.Cancelled
    Else
      Application.DoEvents()
      If cApp.UserAction = UserResponseTypes.Cancel Then
        lWPanelActivity.ChangeStatus(FunctionResponse.Cancelled)
        lWallActivity.ChangeStatus(FunctionResponse.Cancelled)
        cApp.ActivityLog.CurrentActivity = lHoldAct
        Return FunctionResponse.Cancelled
      Else
        lWPanelActivity.ChangeStatus(FunctionResponse.OK)

        lWPanelActivity = cApp.ActivityLog.AddToCurrent("Generating Wall Groups and Stacks")
        '   Generate Wall Groups
        WallGroups = WallPanels.GenerateWallGroups(True)
        WallStacks = WallPanels.GenerateWallStacks()
        For lCtr As Integer = 1 To WallGroups.Count
          Dim lID As Integer = WallGroups(lCtr).StoryID
          WallGroups.Items(lCtr).FindAndAddColumns(FloorSystems(lID).Columns, lCandColDist)
        Next
        WallGroups.GroupSimilarGroups()

        '   Interact Cont Beams with Wall Groups
        Dim lCandBmWallDist As Double = 6
        ' Every continuous beam is tested against all wall panels, and only after the walls are
        ' fully built.
        For lCtr As Integer = 1 To ContBeamsRC.Count
          ContBeamsRC.Items(lCtr).FindAndAddWallPanelsAsWalls(WallPanels, lCandBmWallDist)
        Next
        Application.DoEvents()
        Application.DoEvents()
        If cApp.UserAction = UserResponseTypes.Cancel Then
          lWPanelActivity.ChangeStatus(FunctionResponse.Cancelled)
          lWallActivity.ChangeStatus(FunctionResponse.Cancelled)
          cApp.ActivityLog.CurrentActivity = lHoldAct
          Return FunctionResponse.Cancelled
        Else
          lWPanelActivity.ChangeStatus(FunctionResponse.OK)
        End If
      End If
    End If
    ' Restored here so the frames activity below is logged under the original parent and not under
    ' walls. The wall activity is marked OK only after the frames finish.
    cApp.ActivityLog.CurrentActivity = lHoldAct

    '   Generate Frames on Grid Lines
    lWPanelActivity = cApp.ActivityLog.AddToCurrent("Generating Frames on Grid Lines")
    ' Frames need only the grids and the HRS beams, columns and braces. No cancel check follows
    ' this step.
    Frames = GenerateFramesOnGrids()
    lWPanelActivity.ChangeStatus(FunctionResponse.OK)

    lWallActivity.ChangeStatus(FunctionResponse.OK)
    cApp.Tol.ReSetPointMerge()

    Return FunctionResponse.OK
  End Function

  ''' <summary>
  ''' Only the grid systems widen the bounds; member geometry is not considered.
  ''' </summary>
  Public Sub UpdateBounds(ByRef inBound As sBounds2D)
    Call GridSystems.UpdateBounds(inBound)
  End Sub

  ''' <summary>
  ''' For a master group, returns the largest StoryID among the group itself and every similar group
  ''' from GetSimilarDetObjIDs(False). Index 0 of that list is not read and zero IDs are skipped. A
  ''' non-master returns its own StoryID. Example: a master on story 2 with similars on stories 5
  ''' and 3 gives 5.
  ''' </summary>
  Public Function GetLowestStoryIDForWallGroup(inID As Integer) As Integer
    If WallGroups(inID).IsMaster = True Then
      Dim lDetObjIDArr() As String = WallGroups(inID).GetSimilarDetObjIDs(False)
      Dim lMax As Integer = lDetObjIDArr.GetUpperBound(0)
      GetLowestStoryIDForWallGroup = WallGroups(inID).StoryID
      For lCtr As Integer = 1 To lMax
        Dim lDetObjID As Integer = CInt(lDetObjIDArr(lCtr))
        If lDetObjID = 0 Then Continue For
        GetLowestStoryIDForWallGroup = Math.Max(GetLowestStoryIDForWallGroup, WallGroups(lDetObjID).StoryID)
      Next
    Else
      GetLowestStoryIDForWallGroup = WallGroups(inID).StoryID
    End If
  End Function

  ''' <summary>
  ''' Same rule as GetLowestStoryIDForWallGroup, except each RC stack contributes its
  ''' LowestStoryID().
  ''' </summary>
  Public Function GetLowestStoryIDForRCColumnStack(inID As Integer) As Integer
    If ColStacksRC(inID).IsMaster = True Then
      Dim lDetObjIDArr() As String = ColStacksRC(inID).GetSimilarDetObjIDs(False)
      Dim lMax As Integer = lDetObjIDArr.GetUpperBound(0)
      GetLowestStoryIDForRCColumnStack = ColStacksRC(inID).LowestStoryID()
      For lCtr As Integer = 1 To lMax
        Dim lDetObjID As Integer = CInt(lDetObjIDArr(lCtr))
        If lDetObjID = 0 Then Continue For
        GetLowestStoryIDForRCColumnStack = Math.Max(GetLowestStoryIDForRCColumnStack, ColStacksRC(lDetObjID).LowestStoryID())
      Next
    Else
      GetLowestStoryIDForRCColumnStack = ColStacksRC(inID).LowestStoryID()
    End If
  End Function

  ''' <summary>
  ''' Same rule as GetLowestStoryIDForRCColumnStack, applied to ColStacksHRS.
  ''' </summary>
  Public Function GetLowestStoryIDForHRSColumnStack(inID As Integer) As Integer
    If ColStacksHRS(inID).IsMaster = True Then
      Dim lDetObjIDArr() As String = ColStacksHRS(inID).GetSimilarDetObjIDs(False)
      Dim lMax As Integer = lDetObjIDArr.GetUpperBound(0)
      GetLowestStoryIDForHRSColumnStack = ColStacksHRS(inID).LowestStoryID()
      For lCtr As Integer = 1 To lMax
        Dim lDetObjID As Integer = CInt(lDetObjIDArr(lCtr))
        If lDetObjID = 0 Then Continue For
        GetLowestStoryIDForHRSColumnStack = Math.Max(GetLowestStoryIDForHRSColumnStack, ColStacksHRS(lDetObjID).LowestStoryID())
      Next
    Else
      GetLowestStoryIDForHRSColumnStack = ColStacksHRS(inID).LowestStoryID()
    End If
  End Function

  Public Function GetHighestStoryID() As Integer

  End Function

  ''' <summary>
  ''' Builds one floor system per Storys index, so FloorSystems(StoryID) lines up with
  ''' Storys(StoryID), including the Base entry that sEDStorys appends last. Each system gathers the
  ''' continuous beams, slabs and openings whose StoryID equals the index, plus columns from that
  ''' index and from the index one less.
  ''' </summary>
  Private Function GenerateFloorSystems() As FunctionResponse
    Dim lNoOfStorys As Integer = Storys.Count
    ReDim FloorSystems.Items(lNoOfStorys)

    For lCtr As Integer = 1 To lNoOfStorys
      Dim lSystem As sSDSlabObject = New sSDSlabObject
      Dim lLocContBeams As sSDRCContBeams = New sSDRCContBeams(0)
      Dim lLocCols As sSDRCColumns = New sSDRCColumns(0)

      '  Generate Local Beam Object
      For lBCtr As Integer = 1 To ContBeamsRC.Count
        If ContBeamsRC(lBCtr).StoryID = lCtr Then
          Call lLocContBeams.Add(ContBeamsRC(lBCtr))
        End If
      Next

      '   Local Columns
      '   First Columns Above (For this Story level)
      '    This ensures Columns will be below beams after sorting

      For lColCtr As Integer = 1 To ColumnsRC.Count
        ' Example for story 3: columns with StoryID 3 are tagged Below, and those with StoryID 2
        ' are tagged Above. For story 1 the second test looks for StoryID 0.
        If ColumnsRC(lColCtr).StoryID = lCtr Or ColumnsRC(lColCtr).StoryID = lCtr - 1 Then
          Dim lNewBCol As sSDRCColumn = ColumnsRC(lColCtr).ToSDRCColumn()
          If ColumnsRC(lColCtr).StoryID = lCtr Then lNewBCol.Location = WallColLocationTypes.Below
          If ColumnsRC(lColCtr).StoryID = lCtr - 1 Then lNewBCol.Location = WallColLocationTypes.Above
          Call lLocCols.Add(lNewBCol)
        End If
      Next

      Dim lSlabs As sSDSlabOutlines = Nothing
      For lSCtr As Integer = 1 To Slabs.Count
        If Slabs(lSCtr).StoryID = lCtr Then
          Call lSlabs.Add(Slabs(lSCtr).ToSDSlabOutLine)
        End If
      Next

      Dim lOpenings As sSDOpeningOutlines = Nothing
      For lSCtr As Integer = 1 To Openings.Count
        If Openings(lSCtr).StoryID = lCtr Then
          Call lOpenings.Add(Openings(lSCtr).ToSDOpeningOutLine)
        End If
      Next

      ' Every floor system gets the model's grid systems.
      lSystem.GridSystems = Me.GridSystems
      lSystem.ContBeams = lLocContBeams
      lSystem.Columns = lLocCols
      lSystem.Slabs = lSlabs
      lSystem.Openings = lOpenings
      FloorSystems(lCtr) = lSystem
    Next

  End Function

  ''' <summary>
  ''' For every pier, each section whose PierID equals the pier's index is passed to
  ''' GenerateDetQuadsForPierSection on every wall panel. Spandrels work the same way through
  ''' SpandID, so the work grows as piers × sections × panels. A cancel is checked before each pier
  ''' and spandrel and returns Cancelled at once, leaving any quads already generated in place.
  ''' </summary>
  Private Function MeshWallPanelsForDetailing() As FunctionResponse
    Dim lNoPiers As Integer = WallPiers.Count
    Dim lNoSpands As Integer = WallSpands.Count
    Dim lNoSections As Integer = WallSections.Count
    Dim lNoWPs As Integer = WallPanels.Count

    Dim lActivity As cActivity
    lActivity = cApp.ActivityLog.AddToCurrent(" Processing Piers and Spandrels")
    '   Piers
    For lPierCtr As Integer = 1 To lNoPiers
      lActivity.Caption = " Pier " & lPierCtr & " of " & lNoPiers
      ' Status None with the new caption updates the progress entry before DoEvents processes
      ' pending UI messages, including a cancel.
      lActivity.ChangeStatus(FunctionResponse.None)
      Application.DoEvents()
      If cApp.UserAction = UserResponseTypes.Cancel Then
        lActivity.ChangeStatus(FunctionResponse.Cancelled)
        Return FunctionResponse.Cancelled
      End If

      Dim lPier As sEDWallPier = WallPiers(lPierCtr)
      For lSectCtr As Integer = 1 To lNoSections
        If WallSections(lSectCtr).PierID = lPierCtr Then
          For lWPanCtr As Integer = 1 To lNoWPs
            WallPanels.Items(lWPanCtr).GenerateDetQuadsForPierSection(WallSections(lSectCtr),
                                                                      WallDetQuadTypes.Pier)
          Next
        End If
      Next
    Next

    '   Spandrels
    For lSpandCtr As Integer = 1 To lNoSpands
      lActivity.Caption = " Spandrel " & lSpandCtr & " of " & lNoSpands
      lActivity.ChangeStatus(FunctionResponse.None)
      Application.DoEvents()
      If cApp.UserAction = UserResponseTypes.Cancel Then
        lActivity.ChangeStatus(FunctionResponse.Cancelled)
        Return FunctionResponse.Cancelled
      End If

      Dim lSpand As sEDWallSpand = WallSpands(lSpandCtr)
      For lSectCtr As Integer = 1 To lNoSections
        If WallSections(lSectCtr).SpandID = lSpandCtr Then
          For lWPanCtr As Integer = 1 To lNoWPs
            WallPanels.Items(lWPanCtr).GenerateDetQuadsForSpandrelSection(WallSections(lSectCtr),
                                                                          WallDetQuadTypes.Spandral)
          Next
        End If
      Next
    Next
    ' Quad connectivity is updated only after pier and spandrel quads have been generated on all
    ' panels, so it sees quads of both kinds.
    For lWPanCtr As Integer = 1 To lNoWPs
      WallPanels.Items(lWPanCtr).UpdateQuadConnectivityForAdjQuads()
    Next

    lActivity.ChangeStatus(FunctionResponse.OK)
  End Function

  ''' <summary>
  ''' Makes one frame for each X- or Y-direction grid line, in every grid system, along which at
  ''' least one HRS beam, column or brace lies. Example: a grid line captioned B yields a frame
  ''' captioned "Frame On Grid-B". Lines of other directions have their caption cleared, so they
  ''' make no frame, and neither do lines with an empty caption or zero length. RC members are not
  ''' searched.
  ''' </summary>
  Private Function GenerateFramesOnGrids() As sEDFrames

    GenerateFramesOnGrids = Nothing
    For lSysCtr As Integer = 1 To GridSystems.Count
      Dim lDetSystem As sGridSystem2D = GridSystems.GridSys(lSysCtr)
      Dim lLastGNum As Integer = lDetSystem.GridLines.Count
      Dim lGPoly As sPolyLine2D = Nothing
      Dim lCaption As String = ""

      For lLastGCtr As Integer = 1 To lLastGNum
        Select Case lDetSystem.GridLines(lLastGCtr).Direction

          Case GridLineDirections.X, GridLineDirections.Y
            lGPoly = New sPolyLine2D(lDetSystem.GridLines(lLastGCtr).GetRayLine())
            lCaption = lDetSystem.GridLines(lLastGCtr).Caption
          Case Else
            lGPoly = Nothing
            lCaption = ""
        End Select

        If lGPoly.Length > 0 And lCaption <> "" Then
          Dim lFrame As New sEDFrame(0)
          lFrame.AddIds(BeamsHRS.GetMembIDsAlongPolyline(lGPoly))
          lFrame.AddIds(ColumnsHRS.GetMembIDsAlongPolyline(lGPoly))
          lFrame.AddIds(BracesHRS.GetMembIDsAlongPolyline(lGPoly))
          If lFrame.MembCount > 0 Then
            lFrame.Caption = "Frame On Grid-" & lCaption
            lFrame.PLine = lGPoly
            GenerateFramesOnGrids.Add(lFrame)
          End If
        End If
      Next

    Next

  End Function

  ''' <summary>
  ''' For each segment of the frame polyline, every frame member is drawn. Its 3D centerline is
  ''' flattened to plan and rotated by the segment's angle, then each end's Y is replaced by its Z,
  ''' so the view's vertical is height. Members are not filtered per segment, so a frame with n
  ''' segments draws each member n times.
  ''' </summary>
  Public Function GenerateFrameElevationView(inFr As sEDFrame) As sView2D
    Dim lFrPLines As sLines2D = inFr.PLine.GetLines()
    Dim lNoMembs As Integer = inFr.MembCount
    Dim lNoOfLines As Integer = lFrPLines.Count
    '   Generate Lines
    Dim lFrm2D As sLines2D = Nothing
    Dim lAnns As sAnnotations2D = Nothing
    ' Each member line is shortened by this distance at both ends, and labels are placed only when
    ' the shortened line is longer than twice this distance.
    Dim lCleanOffset As Double = cAppDet.PrefMain.Tol.Gen.ObjShrink
    Dim lPrefBmHRS As sDOPrefBeamHRS = cAppDet.PrefMain.Memb.BeamHRS
    Dim lPrefColHRS As sDOPrefColHRS = cAppDet.PrefMain.Memb.ColumnHRS
    For lCtr As Integer = 1 To lNoOfLines
      Dim lAngleDeg As Double = lFrPLines(lCtr).AngleDeg
      Dim lStPt As sPoint2D = lFrPLines(lCtr).Pt1
      Dim lEndPt As sPoint2D = lFrPLines(lCtr).Pt2

      For lMembCtr As Integer = 1 To lNoMembs
        Dim lMemID As Integer = inFr.Membs(lMembCtr).IDNo
        Dim lCap As String = ""
        Dim lSect As String = ""
        Dim L3D As sLine3D

        Select Case inFr.Membs(lMembCtr).MembType
          Case MemberTypes.Beam
            Select Case inFr.Membs(lMembCtr).MatType
              Case DetMaterialTypes.RC
                Dim lBm As sEDBeamRC = BeamsRC(lMemID)
                L3D = lBm.CLine
                lCap = lBm.Caption
                lSect = lBm.XSection.IDName
              Case DetMaterialTypes.HRS
                Dim lBm As sEDBeamHRS = BeamsHRS(lMemID)
                L3D = lBm.CLine
                lCap = lBm.Caption
                lSect = lBm.XSection.IDName
            End Select

            If lPrefBmHRS.ElevDisplayBeamID = False Then lCap = ""
            If lPrefBmHRS.ElevDisplaySectionID = False Then lSect = ""
          Case MemberTypes.Column
            Select Case inFr.Membs(lMembCtr).MatType
              Case DetMaterialTypes.RC
                Dim lCol As sEDColumnRC = ColumnsRC(lMemID)
                L3D = lCol.CLine
                lCap = lCol.Caption
                ' RC columns never get a section label.
                lSect = ""
              Case DetMaterialTypes.HRS
                Dim lCol As sEDColumnHRS = ColumnsHRS(lMemID)
                L3D = lCol.CLine
                lCap = lCol.Caption
                lSect = lCol.XSection.IDName
            End Select

            If lPrefColHRS.ElevDispColumnID = False Then lCap = ""
            If lPrefColHRS.ElevDispSectionID = False Then lSect = ""
          Case MemberTypes.Brace
            Dim lBr As sEDBraceHRS = BracesHRS(lMemID)
            L3D = lBr.CLine
            lCap = lBr.Caption
            lSect = lBr.XSection.IDName

            ' Braces follow the beam display preferences, not column ones.
            If lPrefBmHRS.ElevDisplayBeamID = False Then lCap = ""
            If lPrefBmHRS.ElevDisplaySectionID = False Then lSect = ""
        End Select
        Dim lMembLine As sLine2D = L3D.ToLine2D
        lMembLine.Rotate(lAngleDeg)
        lMembLine.Pt1.Y = L3D.Pt1.Z
        lMembLine.Pt2.Y = L3D.Pt2.Z
        lMembLine.DisplayTag = [Enum].GetName(GetType(RCDetViewItems), RCDetViewItems.BeamFraming)
        Call lMembLine.ExpandShrink(-lCleanOffset, -lCleanOffset, False)
        lFrm2D.Add(lMembLine)

        '   Annotations
        If lMembLine.Length > 2 * lCleanOffset Then
          If lCap <> "" Then
            Dim lTB As sTextBox = New sTextBox(lCap) With
              {.DispTag = [Enum].GetName(GetType(RCDetViewItems), RCDetViewItems.BeamNo),
               .RefPoint = New sPoint2D(lMembLine.GetMidPoint.X,
                                        lMembLine.GetMidPoint.Y),
               .Angle = lMembLine.AngleDeg}
            lAnns.Add(lTB)
          End If

          If lSect <> "" Then
            Dim lTB As sTextBox = New sTextBox(lSect) With
              {.DispTag = [Enum].GetName(GetType(RCDetViewItems), RCDetViewItems.MemberDesc),
               .RefPoint = New sPoint2D(lMembLine.GetMidPoint.X,
                                        lMembLine.GetMidPoint.Y),
               .Angle = lMembLine.AngleDeg}
            lAnns.Add(lTB)
          End If
        End If
      Next

    Next

    Return New sView2D("Test") With {.Lines = lFrm2D, .Annotations = lAnns}

  End Function

  ''' <summary>
  ''' Writes one row per master HRS beam: mark, section, centerline length and similar count.
  ''' Weights are added when the section name contains "X". Items is sized for all beams, filled
  ''' from slot 1 and trimmed to the rows used.
  ''' </summary>
  Public Function GenerateBOQHRSBeams() As sSDBOQHRS
    Dim lBOQ As sSDBOQHRS = New sSDBOQHRS("Steel Beams")
    Dim lNoBms As Integer = BeamsHRS.Count
    Dim lBOQCtr As Integer = 0

    ReDim lBOQ.Items(lNoBms)

    For lBm As Integer = 1 To lNoBms
      If BeamsHRS(lBm).IsMaster = True Then
        lBOQCtr += 1

        '   Find Nubmer of similar to Multiply number
        Dim lNumSimBms As Integer
        Try
          ' The count is the number of comma-separated entries in SimilarList. "4,9,15" gives 3,
          ' and an empty list gives 1. A failure, such as a null list, also falls back to 1.
          lNumSimBms = BeamsHRS(lBm).SimilarList.Split(",".ToCharArray).GetUpperBound(0) + 1
        Catch lEx As Exception
          lNumSimBms = 1
        End Try


        lBOQ.Items(lBOQCtr).MarkID = BeamsHRS(lBm).Caption
        lBOQ.Items(lBOQCtr).SectID = BeamsHRS(lBm).XSection.IDName
        lBOQ.Items(lBOQCtr).Length = BeamsHRS(lBm).CLine.Length
        lBOQ.Items(lBOQCtr).Number = lNumSimBms
        Dim lSPSectID As String
        lSPSectID = lBOQ.Items(lBOQCtr).SectID
        If lSPSectID <> "" Then
          ' Splits on the upper-case X only, because Option Compare Text does not affect
          ' String.Split. Example: "A10X25" gives a unit weight of 25; with length 240 and 2
          ' beams, TotWt = 25 × 240 × 2 / 12 = 1000. A non-numeric part after X gives 0, and a
          ' name without X leaves both weights unset.
          Dim lPSpString() As String = lSPSectID.Split("X".ToCharArray)
          If lPSpString.GetUpperBound(0) > 0 Then
            Dim lUwt As Double = 0
            Try
              lUwt = CDbl(lPSpString(1))
            Catch lEx As Exception
              lUwt = 0
            End Try
            lBOQ.Items(lBOQCtr).UnitWt = lUwt
            lBOQ.Items(lBOQCtr).TotWt = lUwt * lBOQ.Items(lBOQCtr).Length * lBOQ.Items(lBOQCtr).Number / 12
          End If
        End If
      End If
    Next
    ReDim Preserve lBOQ.Items(lBOQCtr)
    Return lBOQ
  End Function

  ''' <summary>
  ''' Writes one row per column returned by GetSimilarColumns for each master HRS stack. Number is
  ''' the stack's similar count times the column's own similar count; a stack count of 3 and a
  ''' column count of 2 gives 6. Items starts at 20 rows per stack and is trimmed to the rows used.
  ''' </summary>
  Public Function GenerateBOQHRSColumns() As sSDBOQHRS
    Dim lBOQ As sSDBOQHRS = New sSDBOQHRS("Steel Columns")
    Dim lNoCols As Integer = ColStacksHRS.Count
    ReDim lBOQ.Items(lNoCols * 20)
    Dim lBOQCtr As Integer = 0

    For lCol As Integer = 1 To lNoCols
      If ColStacksHRS(lCol).IsMaster = True Then

        Dim lNumSimClSts As Integer = 0
        Try
          lNumSimClSts = ColStacksHRS(lCol).SimilarList.Split(",".ToCharArray).GetUpperBound(0) + 1
        Catch lEx As Exception
          lNumSimClSts = 1
        End Try

        Dim lCLSt As sEDColumnsHRS = ColStacksHRS(lCol).GetSimilarColumns
        For lColCtr As Integer = 1 To lCLSt.Count

          lBOQCtr += 1
          Dim lNumSimCols As Integer = 0
          Try
            lNumSimCols = lCLSt(lColCtr).SimilarList.Split(",".ToCharArray).GetUpperBound(0) + 1
          Catch lEx As Exception
            lNumSimCols = 1
          End Try


          ' Marks number the rows across all stacks, padded to three digits: row 7 gives "CX007",
          ' and row 1234 gives "CX1234".
          lBOQ.Items(lBOQCtr).MarkID = "CX" & Format(lBOQCtr, "00#")
          lBOQ.Items(lBOQCtr).SectID = lCLSt(lColCtr).XSection.IDName
          lBOQ.Items(lBOQCtr).Length = lCLSt(lColCtr).CLine.Length
          lBOQ.Items(lBOQCtr).Number = lNumSimClSts * lNumSimCols
          Dim lSPSectID As String
          lSPSectID = lBOQ.Items(lBOQCtr).SectID
          If lSPSectID <> "" Then
            ' Uses the same X split, unit weight and division by 12 as GenerateBOQHRSBeams.
            Dim lPSpString() As String = lSPSectID.Split("X".ToCharArray)
            If lPSpString.GetUpperBound(0) > 0 Then
              Dim lUwt As Double = 0
              Try
                lUwt = CDbl(lPSpString(1))
              Catch lEx As Exception
                lUwt = 0
              End Try
              lBOQ.Items(lBOQCtr).UnitWt = lUwt
              lBOQ.Items(lBOQCtr).TotWt = lUwt * lBOQ.Items(lBOQCtr).Length * lBOQ.Items(lBOQCtr).Number / 12
            End If
          End If
        Next
      End If
    Next

    ReDim Preserve lBOQ.Items(lBOQCtr)
    Return lBOQ
  End Function

  ''' <summary>
  ''' Only these five collections are renamed here.
  ''' </summary>
  Public Sub AssignIDNameFromPrefs()
    ContBeamsRC.AssignIDNameFromPrefs()
    ColStacksRC.AssignIDNameFromPrefs()
    WallGroups.AssignIDNameFromPrefs()
    BeamsHRS.AssignIDNameFromPrefs()
    ColStacksHRS.AssignIDNameFromPrefs()
  End Sub

End Structure
