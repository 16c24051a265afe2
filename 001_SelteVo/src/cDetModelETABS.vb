' Loads an ETABS detailing XML file into the structural model mySDModel, then wraps its members in
' detailing objects spread over typed sub-models. GenerateMainModelFromFile reads the file and
' logs object counts. It then calls GenerateAdditionalSDObjets, which sets the point-merge
' tolerance and derives continuous beams, column stacks, wall panels and frames. GenerateSubModels
' and UpdateForCurrentPrefs fill the sub-model slots created by InitializeSubModels, and slabs
' must come first because beams look up their parent slab by story. Each phase switches the
' activity log's current activity so its entries nest, then puts the earlier one back. Option
' Compare Text makes every string comparison here case-insensitive, including tag matching and ID
' matching.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Public Class cDetModelETABS
Inherits cDetailedModel

	''' <summary>
	''' Structural model that every method reads from; GenerateMainModelFromFile fills it through
	''' ReadFromXML.
	''' </summary>
	Dim mySDModel As sEDModel
	
	''' <summary>
	''' Progress activity, created only when the file is large enough to raise progress events; the
	''' progress handler rewrites its caption.
	''' </summary>
	Dim myCurrAct As cActivity
	''' <summary>
	''' Declared WithEvents so that myXMLReader_FileReadProgress receives FileReadProgress from the
	''' reader assigned in GenerateMainModelFromFile.
	''' </summary>
	Dim WithEvents myXMLReader As cXMLFile

	Public Sub New()
		XMLTag = "ETABSDetailingModel"
		InitializeSubModels()
	End Sub

	''' <summary>
	''' Returns True as soon as any single limit is passed, for example 101 continuous RC beams, 51
	''' RC column stacks or 201 slabs. ContBeamsRC and ColStacksRC are counted among the generated
	''' objects, so the answer reflects them once GenerateAdditionalSDObjets has run.
	''' </summary>
	Public Overrides Function CheckQuickDetailingNeeded() As Boolean

		With mySDModel
			If .ContBeamsRC.Count > 100 Or .ColStacksRC.Count > 50 Or .Slabs.Count > 200 _
			Then
				Return True
			Else
				Return False
			End If
		End With

	End Function

	''' <summary>
	''' Reads the file line by line into mySDModel and logs what was found. It returns Cancelled if
	''' the user cancelled while the file was read; otherwise it returns the result of
	''' GenerateAdditionalSDObjets, and IsGenerated becomes True only when that result is OK.
	''' </summary>
	Public Overrides Function GenerateMainModelFromFile(ByVal inFile As String) As FunctionResponse
		Dim myAct As cActivity
		Dim myTempAct As cActivity
		With cApp.ActivityLog
			' Keep the caller's current activity so that it can be made current again after the
			' nested entries are added.
			myTempAct = .CurrentActivity()
			myAct = .AddToCurrent("Reading Source File")
		End With

		Dim myReader As New cXMLFile(inFile, OpenMode.Input)
		myXMLReader = myReader
		Dim TotBytes As Long = myReader.FileSizeInBytes
		Dim TotLines As Long = myReader.EstimatedLines
		Dim ProgressActText As String = ""
		' Select Case takes the first matching case, so the shared bounds go to the earlier range:
		' exactly 100000 lines gives the "seconds" text and exactly 500000 gives the "minutes"
		' text. Below 10000 the text stays empty, and no progress events or progress activity are
		' set up.
		Select Case TotLines
			Case Is < 10000
			Case 10000 To 100000
				ProgressActText = " May take a few seconds..."
			Case 100000 To 500000
				ProgressActText = " May take a few minutes..."
			Case Is > 500000
				ProgressActText = " May take several minutes..."
		End Select
		If ProgressActText <> "" Then
			' The progress activity is made a child of the reading activity by making that
			' activity current before AddToCurrent.
			myReader.RaiseProgressEvents = True
			cApp.ActivityLog.CurrentActivity = myAct
			myCurrAct = cApp.ActivityLog.AddToCurrent(ProgressActText)
		End If

		Dim RCounter As Integer
		RCounter = 0

		Try
		' A model tag hands the reader, together with TagTextEnd, to mySDModel.ReadFromXML. The
		' closing "/SAFEDetailingInfo" tag ends the loop early, and all other lines are skipped.
		While Not (myReader.EOF())
			myReader.ReadNextLine()
			Select Case myReader.TagText
				Case "ETABSDetailingModel", "SDModel"
					mySDModel.ReadFromXML(myReader, myReader.TagTextEnd)
				Case "/SAFEDetailingInfo"
					Exit While
			End Select
		End While
		Finally
			' Finally closes the file even if ReadFromXML throws.
			myReader.CloseFile()
		End Try
		' The same condition as above guarantees that myCurrAct was created during this call
		' before it is used here.
		If ProgressActText <> "" Then
			myCurrAct.ChangeStatus(FunctionResponse.OK)
			cApp.ActivityLog.CurrentActivity = myTempAct
		End If

		myAct.ChangeStatus(FunctionResponse.OK)
		myTempAct = cApp.ActivityLog.CurrentActivity
		cApp.ActivityLog.CurrentActivity = myAct
		' DoEvents lets the UI process a pending Cancel before cApp.UserAction is checked.
		Application.DoEvents()
		If cApp.UserAction = UserResponseTypes.Cancel Then
			myAct.ChangeStatus(FunctionResponse.Cancelled)
			IsGenerated = False
			GenerateMainModelFromFile = FunctionResponse.Cancelled
			Exit Function
		End If

		Dim myProps As cActivity = cApp.ActivityLog.AddToCurrent("Objects in ETABS Model", " ")

		' Only non-zero counts are logged, so a model with no steel gets no steel lines.
		With mySDModel
			If .Storys.Count > 0 Then myProps.AddNew("Stories", .Storys.Count.ToString)
			If .BeamsRC.Count > 0 Then myProps.AddNew("Beams, RC", .BeamsRC.Count.ToString)
			If .BeamsHRS.Count > 0 Then myProps.AddNew("Beams, Steel", .BeamsHRS.Count.ToString)
			If .ColumnsRC.Count > 0 Then myProps.AddNew("Columns, RC", .ColumnsRC.Count.ToString)
			If .ColumnsHRS.Count > 0 Then myProps.AddNew("Columns, Steel", .ColumnsHRS.Count.ToString)
			If .Slabs.Count > 0 Then myProps.AddNew("Slab Areas", .Slabs.Count.ToString)
			If .WallObjs.Count > 0 Then myProps.AddNew("Wall Areas", .WallObjs.Count.ToString)
			If .WallPiers.Count > 0 Then myProps.AddNew("Wall Piers", .WallPiers.Count.ToString)
			If .WallSpands.Count > 0 Then myProps.AddNew("Wall Spandrels", .WallSpands.Count.ToString)
			If .WallSections.Count > 0 Then myProps.AddNew("Wall Sections", .WallSections.Count.ToString)
		End With

		cApp.ActivityLog.CurrentActivity = myTempAct

		' Any response other than OK leaves IsGenerated unchanged and is passed back to the
		' caller.
		Dim myGetResp As FunctionResponse = GenerateAdditionalSDObjets()
		If myGetResp = FunctionResponse.OK Then
			Me.IsGenerated = True
		End If

		GenerateMainModelFromFile = myGetResp

	End Function

	''' <summary>
	''' Fired by the reader while reading when RaiseProgressEvents is on. CInt rounds half to even,
	''' so 42.5 shows as 42%. ChangeStatus(None) is called to refresh the entry without marking it
	''' finished.
	''' </summary>
	Private Sub myXMLReader_FileReadProgress(ByVal TotLines As Long, ByVal CurrLineCount As Long, ByVal Percentage As Double, ByVal CurrLine As String) Handles myXMLReader.FileReadProgress
		myCurrAct.Caption = " - " & CInt(Percentage) & "% Completed. "
		myCurrAct.ChangeStatus(FunctionResponse.None)
	End Sub

	''' <summary>
	''' Sets the merge tolerance from the model's extent, then derives grouped objects through
	''' mySDModel.GenerateAdditionalObjets. It lists their counts only on OK, and in every case sets
	''' the activity status to the returned response.
	''' </summary>
	Public Overrides Function GenerateAdditionalSDObjets() As FunctionResponse
		Dim myFunc As cActivity = cApp.ActivityLog.AddToCurrent("Generating Objects for Detailing")
		cApp.ActivityLog.CurrentActivity = myFunc
		Dim myBounds As New sBounds2D(0)
		mySDModel.UpdateBounds(myBounds)
		' The tolerance is (width + height) clamped to 10..100000 and divided by one million. A
		' 300 by 200 plan gives 500, so 0.0005; an extent of 4 is raised to 10, giving 0.00001;
		' 250000 is capped at 100000, giving 0.1. It must be set before GenerateAdditionalObjets
		' so that point merging uses it.
		Dim myTolVal As Double = myBounds.Width + myBounds.Height
		myTolVal = Max(myTolVal, 10)
		myTolVal = Min(myTolVal, 100000)
		cApp.Tol.PointMerge = myTolVal / 1000000

		Dim myResp As FunctionResponse = mySDModel.GenerateAdditionalObjets()

		If myResp = FunctionResponse.OK Then
			' The activity is made current again so the counts nest under "Generating Objects for
			' Detailing", whatever GenerateAdditionalObjets left current.
			cApp.ActivityLog.CurrentActivity = myFunc

			Dim myProps As cActivity = cApp.ActivityLog.AddToCurrent("Additional Generated Objects", " ")

			With mySDModel
				If .ContBeamsRC.Count > 0 Then myProps.AddNew("Continuous RC Beams", .ContBeamsRC.Count.ToString)
				If .ColStacksRC.Count > 0 Then myProps.AddNew("RC Column Stacks", .ColStacksRC.Count.ToString)
				If .ColStacksHRS.Count > 0 Then myProps.AddNew("Steel Column Stacks", .ColStacksHRS.Count.ToString)
				If .WallPanels.Count > 0 Then myProps.AddNew("Wall Panels", .WallPanels.Count.ToString)
				If .WallGroups.Count > 0 Then myProps.AddNew("Wall Panel Groups", .WallGroups.Count.ToString)
				If .WallStacks.Count > 0 Then myProps.AddNew("Wall Panel Stacks", .WallStacks.Count.ToString)
				If .Frames.Count > 0 Then myProps.AddNew("Steel Frames in Elevation", .Frames.Count.ToString)
			End With


		End If
		myFunc.ChangeStatus(myResp)
		GenerateAdditionalSDObjets = myResp

	End Function

	Public Overrides Sub InitializeSubModels()
		' ReDim 11 gives twelve slots, indices 0 to 11, and twelve sub-models are stored below by
		' DetModelTypes index. Main, Mats, Footings and Tendons use the base cDetailedSubModel.
		' GenerateRebars walks every slot, so each one must hold a sub-model.
		ReDim mySubModels(11)
		mySubModels(DetModelTypes.Main) = New cDetailedSubModel("Main", DetModelTypes.Main)
		mySubModels(DetModelTypes.Slabs) = New cDetSubModelSlabs("Slabs", DetModelTypes.Slabs)
		mySubModels(DetModelTypes.BeamsRC) = New cDetSubModelBeamsRC("RCBeams", DetModelTypes.BeamsRC)
		mySubModels(DetModelTypes.Mats) = New cDetailedSubModel("Mats", DetModelTypes.Mats)
		mySubModels(DetModelTypes.Footings) = New cDetailedSubModel("Footings", DetModelTypes.Footings)
		mySubModels(DetModelTypes.Tendons) = New cDetailedSubModel("Tendons", DetModelTypes.Tendons)
		mySubModels(DetModelTypes.WallGroup) = New cDetSubModelWallGroups("WallGroups", DetModelTypes.WallGroup)
		mySubModels(DetModelTypes.WallStack) = New cDetSubModelWallStacks("WallStacks", DetModelTypes.WallStack)
		mySubModels(DetModelTypes.ColumnsRC) = New cDetSubModelColumnsRC("RCColumns", DetModelTypes.ColumnsRC)
		mySubModels(DetModelTypes.Frame) = New cDetSubModelFrames("Frames", DetModelTypes.Frame)
		mySubModels(DetModelTypes.BeamsHRS) = New cDetSubModelBeamsHRS("Steel Beams", DetModelTypes.BeamsHRS)
		mySubModels(DetModelTypes.ColumnsHRS) = New cDetSubModelColumnsHRS("Steel Columns", DetModelTypes.ColumnsHRS)
	End Sub

	Public Overrides Sub GenerateSubModels()
		' Slabs must be generated before beams because GenerateBeamModels looks up each beam's
		' parent slab among the slab detailing objects by story.
		GenerateSlabModels()
		GenerateWallModels()
		GenerateColumnModels()
		GenerateBeamModels()
		GenerateFrameModel()
	End Sub

	Public Overrides Function UpdateForCurrentPrefs() As FunctionResponse

		MyBase.UpdateForCurrentPrefs()

		' Names are reassigned from the current preferences before the detailing objects are built
		' again, so captions and SequenceIDs pick up the new names.
		mySDModel.AssignIDNameFromPrefs()

		GenerateSlabModels()
		GenerateWallModels()
		GenerateColumnModels()
		GenerateBeamModels()
		GenerateFrameModel()
	End Function

	''' <summary>
	''' Creates one slab detailing object per story. Story I (1-based) gets FloorSystems(I) and
	''' StoryID I. The Slabs sub-model is marked detailed even when there are no stories, unlike the
	''' other generators.
	''' </summary>
	Private Function GenerateSlabModels() As FunctionResponse
		Dim StoryCnt As Integer
		With mySDModel
			StoryCnt = .Storys.Count
			For I As Integer = 1 To StoryCnt
				Dim myDetObj As New cDetObjSlabRC(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.Slab)
				myDetObj.SDSlabObject = .FloorSystems(I)
				myDetObj.StoryID = I
				Me(DetModelTypes.Slabs).DetObjects.Add(myDetObj, "")
			Next

			Me(DetModelTypes.Slabs).IsDetailed = True
		End With
	End Function

	Private Function GenerateBeamModels() As FunctionResponse
		Dim myCnt As Integer

		myCnt = mySDModel.ContBeamsRC.Count
		Dim Cntr As Integer
		Dim ObjCap As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix)

		Dim ParentSlab As cDetObjSlabRC

		' RC continuous beams whose centre line is 60 model length units or shorter are skipped,
		' and they get no detailing object at all.
		Dim MinLength As Double = 60
		For Cntr = 1 To myCnt
			Dim mySDBeam As sSDRCContBeam = mySDModel.ContBeamsRC(Cntr)
			If mySDBeam.CLine.Length > MinLength Then
				Dim myStoryID As Integer = mySDModel.ContBeamsRC(Cntr).StoryID
				With Me(DetModelTypes.Slabs).DetObjects
					' The parent slab is the last slab with the beam's story. ParentSlab is
					' declared outside the loop, so if no slab matches, it keeps the previous
					' beam's slab, or Nothing for the first beam.
					For I = 0 To .Count - 1
						If .Item(I).StoryID = myStoryID Then ParentSlab = .Item(I)
					Next


				End With
				Dim myDetObjID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
				Dim myDetBeam As New cDetObjBeamRC(myDetObjID, MemberTypes.BeamCont, ParentSlab)
				With myDetBeam
					.SequenceID = mySDModel.ContBeamsRC(Cntr).IDName
					.StoryID = mySDModel.ContBeamsRC(Cntr).StoryID
					.MaterialType = DetMaterialTypes.RC
					' In grouped mode the master flag and caption come from the structural beam,
					' and only masters are detailed. Otherwise every beam is detailed and
					' captioned prefix plus counter. The counter also counts skipped short beams,
					' so after skipping beam 3 the next captions are prefix 4 and prefix 5.
					If cAppDet.Detailer.GroupBeams Then
						.IsMaster = mySDModel.ContBeamsRC(Cntr).IsMaster
						.Caption = mySDModel.ContBeamsRC(Cntr).Caption
						.ToBeDetailed = mySDModel.ContBeamsRC(Cntr).IsMaster
					Else
						.IsMaster = True
						.ToBeDetailed = True
						.Caption = ObjCap & Cntr.ToString
					End If
					.SDBeamObject = mySDModel.ContBeamsRC(Cntr)
					.Parent = Me(DetModelTypes.BeamsRC)
				End With
				Me(DetModelTypes.BeamsRC).DetObjects.Add(myDetBeam, "")
			End If
		Next

		' Set whenever there are RC beams, even if all of them were shorter than MinLength.
		If myCnt > 0 Then Me(DetModelTypes.BeamsRC).IsDetailed = True

		'Do it for the Steel Beams
		myCnt = mySDModel.BeamsHRS.Count
		ObjCap = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeamHRS.MemberIDPrefix))
		' Steel beams use the same parent-slab lookup and grouping rule as RC beams, but with no
		' minimum-length filter.
		For Cntr = 1 To myCnt
			Dim myStoryID As Integer = mySDModel.BeamsHRS(Cntr).StoryID
			With Me(DetModelTypes.Slabs).DetObjects
				For I = 0 To .Count - 1
					If .Item(I).StoryID = myStoryID Then ParentSlab = .Item(I)
				Next

			End With
			Dim myDetObjID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
			Dim myDetBeam As New cDetObjBeamHRS(myDetObjID, MemberTypes.BeamCont, ParentSlab)
			With myDetBeam
				.StoryID = mySDModel.BeamsHRS(Cntr).StoryID
				.MaterialType = DetMaterialTypes.HRS
				.SequenceID = mySDModel.BeamsHRS(Cntr).IDName
				If cAppDet.Detailer.GroupBeams Then
					.IsMaster = mySDModel.BeamsHRS(Cntr).IsMaster
					.ToBeDetailed = mySDModel.BeamsHRS(Cntr).IsMaster
					.Caption = mySDModel.BeamsHRS(Cntr).Caption
				Else
					.IsMaster = True
					.ToBeDetailed = True
					.Caption = ObjCap & Cntr.ToString
				End If
				.SDBeamObject = mySDModel.BeamsHRS(Cntr)
			End With
			Me(DetModelTypes.BeamsHRS).DetObjects.Add(myDetBeam, "")
		Next
		If myCnt > 0 Then Me(DetModelTypes.BeamsHRS).IsDetailed = True
	End Function

	Private Function GenerateColumnModels() As FunctionResponse
		Dim ObjCap As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumn.MemberIDPrefix)
		Dim myCnt As Integer = mySDModel.ColStacksRC.Count
		For I As Integer = 1 To myCnt
			If mySDModel.ColStacksRC(I).IsValid Then
				Dim myDettailedObjectID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
				Dim myCol As New cDetObjColumnStackRC(myDettailedObjectID, MemberTypes.ColStack)
				With myCol
					.Caption = "CS-" & I
					' A stack is filed under its lowest story.
					.StoryID = mySDModel.ColStacksRC(I).LowestStoryID
					.MaterialType = DetMaterialTypes.RC
					.Parent = Me(DetModelTypes.ColumnsRC)
					.SequenceID = mySDModel.ColStacksRC(I).IDName
					' Grouped mode takes the master flag and caption from the stack; otherwise
					' each stack is detailed with the preference prefix plus its index.
					If cAppDet.Detailer.GroupColumns Then
						.IsMaster = mySDModel.ColStacksRC(I).IsMaster
						.ToBeDetailed = mySDModel.ColStacksRC(I).IsMaster
						.Caption = mySDModel.ColStacksRC(I).Caption
					Else
						.IsMaster = True
						.ToBeDetailed = True
						.Caption = ObjCap & I.ToString
					End If
					.SDColumnObject = mySDModel.ColStacksRC(I)
				End With
				Me(DetModelTypes.ColumnsRC).DetObjects.Add(myCol, "")
			End If
		Next
		If myCnt > 0 Then Me(DetModelTypes.ColumnsRC).IsDetailed = True
		' Now the Steel Columns
		ObjCap = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumnHRS.MemberIDPrefix))
		myCnt = mySDModel.ColStacksHRS.Count
		For I As Integer = 1 To myCnt
			If mySDModel.ColStacksHRS(I).IsValid Then
				Dim myDettailedObjectID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
				Dim myCol As New cDetObjColumnStackHRS(myDettailedObjectID, MemberTypes.ColStack)
				With myCol
					.Caption = "CS-" & I
					.StoryID = mySDModel.ColStacksHRS(I).LowestStoryID
					.MaterialType = DetMaterialTypes.HRS
					.Parent = Me(DetModelTypes.ColumnsHRS)
					.SequenceID = mySDModel.ColStacksHRS(I).IDName
					If cAppDet.Detailer.GroupColumns Then
						.IsMaster = mySDModel.ColStacksHRS(I).IsMaster
						.ToBeDetailed = mySDModel.ColStacksHRS(I).IsMaster
						.Caption = mySDModel.ColStacksHRS(I).Caption
					Else
						.IsMaster = True
						.ToBeDetailed = True
						.Caption = ObjCap & I.ToString
					End If
					.SDColumnObject = mySDModel.ColStacksHRS(I)
				End With
				Me(DetModelTypes.ColumnsHRS).DetObjects.Add(myCol, "")
			End If
		Next
		If myCnt > 0 Then Me(DetModelTypes.ColumnsHRS).IsDetailed = True

	End Function

	Private Function GenerateWallModels() As FunctionResponse
		' Wall groups follow the same grouped and ungrouped rule as beams and columns, using
		' GroupWalls and the wall ID prefix.
		Dim myCnt As Integer = mySDModel.WallGroups.Count
		Dim ObjCap As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainWall.MemberIDPrefix)
		For I As Integer = 1 To myCnt
			Dim myDetObjID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
			Dim myDetWall As New cDetObjWallGroupRC(myDetObjID, MemberTypes.WallGroup)
			With myDetWall
				.Caption = mySDModel.WallGroups(I).Caption
				.StoryID = mySDModel.WallGroups(I).StoryID
				.MaterialType = DetMaterialTypes.RC
				.Parent = Me(DetModelTypes.WallGroup)
				.SequenceID = mySDModel.WallGroups(I).IDName
				If cAppDet.Detailer.GroupWalls Then
					.IsMaster = mySDModel.WallGroups(I).IsMaster
					.ToBeDetailed = mySDModel.WallGroups(I).IsMaster
					.Caption = mySDModel.WallGroups(I).Caption
				Else
					.IsMaster = True
					.ToBeDetailed = True
					.Caption = ObjCap & I.ToString
				End If
				.SDWallObject = mySDModel.WallGroups(I)
			End With
			Me(DetModelTypes.WallGroup).DetObjects.Add(myDetWall, "")
		Next
		If myCnt > 0 Then Me(DetModelTypes.WallGroup).IsDetailed = True


		' Wall stacks are always detailed, keep their own caption and are filed under their base
		' story, and no grouping applies.
		myCnt = mySDModel.WallStacks.Count
		For I As Integer = 1 To myCnt
			Dim myDetObjID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
			Dim myDetWall As New cDetObjWallStackRC(myDetObjID, MemberTypes.WallStack)
			myDetWall.Caption = mySDModel.WallStacks(I).Caption
			myDetWall.SDWallObject = mySDModel.WallStacks(I)
			With myDetWall
				.StoryID = mySDModel.WallStacks(I).BaseStoryID
				.MaterialType = DetMaterialTypes.RC
				.ToBeDetailed = True
				.Parent = Me(DetModelTypes.WallStack)
			End With
			Me(DetModelTypes.WallStack).DetObjects.Add(myDetWall, "")
		Next
		If myCnt > 0 Then Me(DetModelTypes.WallStack).IsDetailed = True

	End Function

	Private Function GenerateFrameModel() As FunctionResponse
		' Every frame is treated as steel and always detailed, and it gets no story.
		Dim myCnt As Integer = mySDModel.Frames.Count
		For I As Integer = 1 To myCnt
			Dim myDetObjID As String = cAppDet.GenerateDetItemID(DetItemTypes.DetObject)
			Dim myDetFrame As New cDetObjFrame(myDetObjID, MemberTypes.Frame)
			myDetFrame.Caption = mySDModel.Frames(I).Caption
			With myDetFrame
				.SDFrameObject = mySDModel.Frames(I)
				.MaterialType = DetMaterialTypes.HRS
				.ToBeDetailed = True
				.Parent = Me(DetModelTypes.Frame)
			End With
			Me(DetModelTypes.Frame).DetObjects.Add(myDetFrame, "")
		Next
		If myCnt > 0 Then Me(DetModelTypes.Frame).IsDetailed = True

	End Function

	''' <summary>
	''' Stories are 1-based. An ID outside 1..Count leaves the return value at its default of 0.
	''' </summary>
	Public Overrides Function StoryElevation(ByVal inID As Integer) As Double
		Dim mStoryCount As Integer
		mStoryCount = mySDModel.Storys.Count
		If inID > 0 And inID <= mStoryCount Then
			StoryElevation = mySDModel.Storys(inID).Elevation
		End If
	End Function

	''' <summary>
	''' An out-of-range ID returns Nothing, the default for a String function.
	''' </summary>
	Public Overrides Function StoryName(ByVal inID As Integer) As String
		Dim mStoryCount As Integer
		mStoryCount = mySDModel.Storys.Count
		If inID > 0 And inID <= mStoryCount Then
			StoryName = mySDModel.Storys(inID).IDName
		End If
	End Function

	Public Overrides Function GetPlanGridSystems() As sGridSystems2D
		Return mySDModel.GridSystems
	End Function

	Public Overrides Function Storys() As sEDStorys
		Return mySDModel.Storys
	End Function

	Public Overrides Function GetPlanGridLinesAccrossLine(ByVal inLine As sLine2D) As sGridLines2D
		Return mySDModel.GridSystems.GetPlanGridLinesAccrossLine(inLine)
	End Function

	Public Overrides Function GenerateRebars() As FunctionResponse
		Dim Cntr As Integer
		Dim myFunc As cActivity

		GenerateRebars = FunctionResponse.OK

		myFunc = cApp.ActivityLog.AddToCurrent("Generating Rebars")
		' The current activity is reset before each sub-model so its log entries nest under
		' "Generating Rebars". The overall result is OK whatever the sub-models report.
		For Cntr = 0 To mySubModels.GetUpperBound(0)
			cApp.ActivityLog.CurrentActivity = myFunc
			Me(Cntr).GenerateRebars()
		Next
		myFunc.ChangeStatus(FunctionResponse.OK)

	End Function

	Public Overrides Function GetSDModel() As Object
		Return mySDModel
	End Function

	''' <summary>
	''' Dispatches on the sub-model type; any type not listed does nothing.
	''' </summary>
	Public Overrides Function GenerateNewGroup(ByVal inModelType As DetModelTypes, _
											   ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse

		Select Case inModelType
			Case DetModelTypes.BeamsRC
				GenerateNewRCBeamGroup(inCap, inObjList)
			Case DetModelTypes.BeamsHRS
				GenerateNewHRSBeamGroup(inCap, inObjList)
			Case DetModelTypes.ColumnsRC
				GenerateNewRCColGroup(inCap, inObjList)
			Case DetModelTypes.ColumnsHRS
				GenerateNewHRSColGroup(inCap, inObjList)
		End Select

	End Function

	''' <summary>
	''' Regroups the named RC continuous beams with inCap as their caption. Index 0 of inObjList is
	''' ignored and empty names are skipped, and the first non-empty name becomes the master. For
	''' example, ("", "12", "", "15") gives two members, master 12, SimilarList "12,15," and
	''' MasterID 12 on both.
	''' </summary>
	Private Function GenerateNewRCBeamGroup(ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse

		Dim Cntr As Integer
		Dim Tot, SubCnt As Integer
		Dim myMasterID As String

		If inObjList Is Nothing Then
			Return FunctionResponse.Aborted
		End If

		Tot = inObjList.GetUpperBound(0)
		Dim mySelBmGrp As New sSDRCContBeams(Tot)
		SubCnt = 0
		myMasterID = ""
		For Cntr = 1 To Tot
			If inObjList(Cntr) <> "" Then
				SubCnt += 1
				' Beams are looked up by name in ContBeamsRC, and their grouping flags are cleared
				' before the master is chosen.
				mySelBmGrp.Items(SubCnt) = mySDModel.ContBeamsRC(inObjList(Cntr))
				mySelBmGrp.Items(SubCnt).IsMaster = False
				mySelBmGrp.Items(SubCnt).SimilarList = ""
			End If
		Next
		' Shrinks the group to the members actually found; if there are none, the function exits
		' with the default response.
		ReDim Preserve mySelBmGrp.Items(SubCnt)
		If SubCnt > 0 Then
			myMasterID = mySelBmGrp.Items(1).IDName & ","
		Else
			Exit Function
		End If
		For Cntr = 2 To SubCnt
			myMasterID = myMasterID & mySelBmGrp.Items(Cntr).IDName & ","
		Next
		mySelBmGrp.Items(1).MasterID = mySelBmGrp.Items(1).IDName
		mySelBmGrp.Items(1).IsMaster = True
		mySelBmGrp.Items(1).SimilarList = myMasterID
		For Cntr = 2 To SubCnt
			' The master's DesignPts is passed through UpdateMaxValues with each non-master's
			' DesignPts. The steel group has no such step.
			mySelBmGrp.Items(1).DesignPts.UpdateMaxValues(mySelBmGrp.Items(Cntr).DesignPts)
			mySelBmGrp.Items(Cntr).MasterID = mySelBmGrp(1).IDName
		Next

		' Each RC beam detailing object whose SequenceID equals a member's IDName gets the shared
		' caption and its group flags. Only the master is detailed, and its rebars are regenerated
		' at once.
		Dim myMdSlabs As cDetSubModelBeamsRC = Me(DetModelTypes.BeamsRC)
		For Cntr = 0 To myMdSlabs.DetObjects.Count - 1
			For Cntr1 As Integer = 1 To SubCnt
				If mySelBmGrp(Cntr1).IDName = myMdSlabs.DetObjects(Cntr).SequenceID Then
					With CType(myMdSlabs.DetObjects(Cntr), cDetObjBeamRC)
						.IsMaster = mySelBmGrp(Cntr1).IsMaster
						.ToBeDetailed = mySelBmGrp(Cntr1).IsMaster
						.Caption = inCap
						.SDBeamObject = mySelBmGrp(Cntr1)
						If .ToBeDetailed Then .GenerateRebars()
					End With
				End If
			Next
		Next
	End Function

	''' <summary>
	''' Same grouping as the RC version, for steel beams: index 0 is ignored and the first non-empty
	''' name becomes the master. It neither merges design points nor regenerates anything.
	''' </summary>
	Private Function GenerateNewHRSBeamGroup(ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse

		Dim Cntr As Integer
		Dim Tot, SubCnt As Integer
		Dim myMasterID As String

		If inObjList Is Nothing Then
			Return FunctionResponse.Aborted
		End If

		Tot = inObjList.GetUpperBound(0)
		Dim mySelBmGrp As New sEDBeamsHRS(Tot)
		SubCnt = 0
		myMasterID = ""
		For Cntr = 1 To Tot
			If inObjList(Cntr) <> "" Then
				SubCnt += 1
				mySelBmGrp.Items(SubCnt) = mySDModel.BeamsHRS(inObjList(Cntr))
				mySelBmGrp.Items(SubCnt).IsMaster = False
				mySelBmGrp.Items(SubCnt).SimilarList = ""
			End If
		Next
		ReDim Preserve mySelBmGrp.Items(SubCnt)
		If SubCnt > 0 Then
			myMasterID = mySelBmGrp.Items(1).IDName & ","
		Else
			Exit Function
		End If
		For Cntr = 2 To SubCnt
			myMasterID = myMasterID & mySelBmGrp.Items(Cntr).IDName & ","
		Next
		mySelBmGrp.Items(1).MasterID = mySelBmGrp.Items(1).IDName
		mySelBmGrp.Items(1).IsMaster = True
		mySelBmGrp.Items(1).SimilarList = myMasterID
		For Cntr = 2 To SubCnt
			mySelBmGrp.Items(Cntr).MasterID = mySelBmGrp(1).IDName
		Next

		Dim myMdSlabs As cDetSubModelBeamsHRS = Me(DetModelTypes.BeamsHRS)
		For Cntr = 0 To myMdSlabs.DetObjects.Count - 1
			For Cntr1 As Integer = 1 To SubCnt
				If mySelBmGrp(Cntr1).IDName = myMdSlabs.DetObjects(Cntr).SequenceID Then
					With CType(myMdSlabs.DetObjects(Cntr), cDetObjBeamHRS)
						.IsMaster = mySelBmGrp(Cntr1).IsMaster
						.ToBeDetailed = mySelBmGrp(Cntr1).IsMaster
						.Caption = inCap
						.SDBeamObject = mySelBmGrp(Cntr1)
					End With
				End If
			Next
		Next
	End Function

	Private Function GenerateNewHRSColGroup(ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse

	End Function

	Private Function GenerateNewRCColGroup(ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse

	End Function

	''' <summary>
	''' An empty ID returns 0. Under Option Strict Off the string is converted implicitly to
	''' Integer, so a non-numeric ID raises InvalidCastException. Model types other than wall groups
	''' and column stacks return 0.
	''' </summary>
	Public Overrides Function GetLowestStoryID(ByVal inMembType As DetModelTypes, ByVal inObjSeqID As String) As Integer

		Dim iObjSeqID As Integer
		If inObjSeqID = "" Then Exit Function
		iObjSeqID = inObjSeqID
		Select Case inMembType
			Case DetModelTypes.WallGroup
				Return mySDModel.GetLowestStoryIDForWallGroup(iObjSeqID)
			Case DetModelTypes.ColumnsRC
				Return mySDModel.GetLowestStoryIDForRCColumnStack(iObjSeqID)
			Case DetModelTypes.ColumnsHRS
				Return mySDModel.GetLowestStoryIDForHRSColumnStack(iObjSeqID)
		End Select

	End Function


End Class
