Option Compare Text

''' <summary>
''' Holds the user's detailing choices alongside the overridable steps of a session; a derived
''' detailer replaces the steps that return NotOK here.
''' </summary>
Public Class cDetailer

    ''' <summary>
    ''' Grouping flags for each member kind start True, so grouping stays on until a caller switches
    ''' it off through the matching property.
    ''' </summary>
    Private myGroupBeams As Boolean = True
    Private myGroupCols As Boolean = True
    Private myGroupWalls As Boolean = True
    Private myGroupFootings As Boolean = True
    Private myGroupTendons As Boolean = True

    ''' <summary>
    ''' Quick detailing starts off, so UseFineDetailing reports True until UseQuickDetailing is set.
    ''' </summary>
    Private myUseQuickDetailing As Boolean = False
    ''' <summary>
    ''' Starts False as the Boolean default, so old drawings are kept unless ClearOldDrawingsFirst
    ''' is set.
    ''' </summary>
    Private myClearDrawings As Boolean

    Public Property GroupBeams() As Boolean
        Get
            GroupBeams = myGroupBeams
        End Get
        Set(value As Boolean)
            myGroupBeams = value
        End Set
    End Property
    Public Property GroupColumns() As Boolean
        Get
            GroupColumns = myGroupCols
        End Get
        Set(value As Boolean)
            myGroupCols = value
        End Set
    End Property
    Public Property GroupWalls() As Boolean
        Get
            GroupWalls = myGroupWalls
        End Get
        Set(value As Boolean)
            myGroupWalls = value
        End Set
    End Property
    Public Property GroupFootings() As Boolean
        Get
            GroupFootings = myGroupFootings
        End Get
        Set(value As Boolean)
            myGroupFootings = value
        End Set
    End Property
    Public Property GroupTendons() As Boolean
        Get
            GroupTendons = myGroupTendons
        End Get
        Set(value As Boolean)
            myGroupTendons = value
        End Set
    End Property

    Public Property UseQuickDetailing() As Boolean
        Get
            UseQuickDetailing = myUseQuickDetailing
        End Get
        Set(value As Boolean)
            myUseQuickDetailing = value
        End Set
    End Property
    ''' <summary>
    ''' Derived rather than stored: it is always the opposite of UseQuickDetailing, so setting that
    ''' one flag switches between the two modes.
    ''' </summary>
    Public Function UseFineDetailing() As Boolean
        UseFineDetailing = Not myUseQuickDetailing
    End Function
    Public Property ClearOldDrawingsFirst() As Boolean
        Get
            ClearOldDrawingsFirst = myClearDrawings
        End Get
        Set(value As Boolean)
            myClearDrawings = value
        End Set
    End Property


    ''' <summary>
    ''' The session's start: preferences, the model read from the host's file, the detailing run
    ''' (or the previous drawings), then the main window, which runs until the user closes it.
    ''' </summary>
    Public Overridable Function StartApplication() As FunctionResponse
        ' The window is shown whatever the start returned, and the caller gets the start's
        ' response, not one from the window.
        Dim rFn As FunctionResponse = StartApplicationAsDLL()
        fDetMain.ShowMainWindow()
        Return rFn
    End Function
    ''' <summary>
    ''' The same start without the main window, for a host that loads the detailer as a library.
    ''' </summary>
    Public Overridable Function StartApplicationAsDLL() As FunctionResponse
        ' Preferences are initialized first, because StartDetailingProcess converts them to model
        ' units and the model then updates itself from them.
        cAppDet.DetActivation.InitialzePreferences()
        Dim rFn As FunctionResponse = GenerateDetailingModel()
        ' Detailing runs only when a model was produced; a failed model step is returned
        ' unchanged.
        If rFn = FunctionResponse.OK Then rFn = StartDetailingProcess()
        Return rFn
    End Function

    ''' <summary>
    ''' A session with no model reader of its own starts from an empty user model.
    ''' </summary>
    Public Overridable Function GenerateDetailingModel() As FunctionResponse
        ' Replaces any previous model held by cAppDet, so every later step works on this new
        ' instance.
        cAppDet.DetModel = New cDetModelUser()
        Return FunctionResponse.OK
    End Function

#Region "Start Detailing Process"

    ''' <summary>
    ''' With no previous detailing the model is detailed anew. With one, the comparison with the
    ''' backup is shown and the user opens the previous drawings (Yes; connected to the model only
    ''' when it is current) or re-runs the detailing (No), synchronized with the previous drawings
    ''' when the model is current and the user asks for it.
    ''' </summary>
    Public Overridable Function StartDetailingProcess() As FunctionResponse
        ' With no previous detailing to compare against, the session goes straight to a fresh run
        ' with no previous model.
        If Not cAppDet.DetActivation.DetAvailable Then Return StartDetailingProcess(Nothing, DetailingRunOpts.NewModelRunNew)
        ' The comparison text is built before the question is asked, so the user decides with the
        ' differences in view.
        Dim zMsg As String = cAppDet.DetActivation.CompareWithPreviousDetailing()
        If MessageBox.Show(zMsg & vbCrLf & vbCrLf & "Yes: Open and View Drawings.    No: Re-run the Detailing.", cAppDet.DetActivation.FormCaption,
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Opening the previous file also restores the detailing application state saved in it,
            ' through the DetAppState tag read by OpenDrawingsFromFile.
            cAppDet.Drawings = OpenDrawingsFromFile(cAppDet.DetActivation.PreviousDetFile)
            If cAppDet.DetActivation.DetCurrent Then
                ' The current model is detailed as before (no new views or drawings), then takes
                ' over the previous model's views, so the return file holds the same detailing.
                StartDetailingProcess(Nothing, DetailingRunOpts.None)
                ' DetailingRunOpts.None matches no case in the run's Select, so the call above
                ' only sets the design code, preferences and activity; the rebars are therefore
                ' generated here explicitly before the views are connected.
                cAppDet.DetModel.GenerateRebars()
                ' ConnectDrawingsToModel reads the previous detailing file again for the stored
                ' model, so the file is opened twice on this path.
                Return ConnectDrawingsToModel()
            End If
            ' A model that is not current keeps the previous drawings exactly as read, with no
            ' detailing run and no connection to the model.
            Return FunctionResponse.OK
        End If
        ' A re-run of a current model may keep the previous drawings, synchronized with it.
        If cAppDet.DetActivation.DetCurrent AndAlso MessageBox.Show("Synchronize the re-run with the previous drawings? Their views, IDs and edits are kept." & vbCrLf & vbCrLf &
                           "Yes: Re-run and Synchronize.    No: Re-run with New Drawings.", cAppDet.DetActivation.FormCaption,
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The previous drawings are loaded before the run, so that synchronization finds them
            ' in cAppDet.Drawings and can keep their views, IDs and edits.
            cAppDet.Drawings = OpenDrawingsFromFile(cAppDet.DetActivation.PreviousDetFile)
            Return StartDetailingProcess(ReadPreviousModel(), DetailingRunOpts.OldModelSynchronize)
        End If
        ' Either the model is not current or the user declined synchronization, so a full new run
        ' is made on the existing model.
        Return StartDetailingProcess(Nothing, DetailingRunOpts.OldModelRunNew)
    End Function
    ''' <summary>
    ''' The detailed model stored in the previous detailing file, of the current model's type.
    ''' </summary>
    Public Function ReadPreviousModel() As cDetailedModel
        ' Activator creates an instance of whichever derived model type is current, so the stored
        ' data is read by that type's ReadFromXML; the type needs a public parameterless
        ' constructor.
        Dim zPrev As cDetailedModel = Activator.CreateInstance(cAppDet.DetModel.GetType())
        ' The tag comes from the activation data and names the model node searched for below.
        Dim zTag As String = cAppDet.DetActivation.GetModelXMLTag
        ' The scan reads the file line by line until the first line whose tag equals the model
        ' tag; under Option Compare Text the match ignores case.
        Dim zXML As New cXMLFile(cAppDet.DetActivation.PreviousDetFile, OpenMode.Input)
        Do Until zXML.EOF
            zXML.ReadNextLine()
            ' The model reads itself up to its closing tag. If the tag never appears, the loop
            ' ends at EOF and the returned model is the fresh, unread instance.
            If zXML.TagText = zTag Then zPrev.ReadFromXML(zXML, "/" & zTag) : Exit Do
        Loop
        ' The file is closed on both paths, found or not, before the model is returned.
        zXML.CloseFile()
        Return zPrev
    End Function
    ''' <summary>
    ''' Sets up the design code and preferences, opens the Start Detailing activity and dispatches
    ''' on the run option. New runs go to RunNewDetailing, and synchronization connects the previous
    ''' model and then re-runs. Any other option, such as None, returns after the setup alone.
    ''' </summary>
    Public Overridable Function StartDetailingProcess(ByVal inPrevModel As cDetailedModel, ByVal inDetOpts As DetailingRunOpts) As FunctionResponse

        ' The chosen standard decides which concrete design code object cApp holds for the whole
        ' run; an unlisted standard falls back to the ACI code object.
        Select Case cAppDet.DetActivation.DetStandards
            Case DetStandards.ACI_315_05
                cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(4, 60, 40)
            Case DetStandards.BS_8666_05
                cApp.DesignCodeRC = New cDsnCodeConcRC_BS_97(40, 60, 40)
            Case DetStandards.Indian
                cApp.DesignCodeRC = New cDsnCodeConcRC_IS_456_2000(40, 60, 40)
            Case Else
                cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(40, 60, 40)
        End Select

        'Setup the preference senstive elements
        cAppDet.PrefMain.UpdateFromDetPrefSets()
        ' Order matters: the preference sets are copied into the main preferences first, then
        ' converted to model units, and only then does the model update itself, so it reads
        ' converted values.
        cAppDet.PrefMain.ConvertToModelUnits()
        cAppDet.DetModel.UpdateForCurrentPrefs()


        ' The activity is made current so that activities added during the run through
        ' AddToCurrent attach under it.
        Dim myAct As cActivity = cApp.ActivityLog.ActivityStart("Start Detailing")
        cApp.ActivityLog.CurrentActivity = myAct
        ' Marked OK at the start; the child activities record their own outcomes.
        myAct.ChangeStatus(FunctionResponse.OK)

        Select Case inDetOpts

            ' A new model and an old-model re-run take the same path here, and both produce new
            ' drawings from scratch through RunNewDetailing.
            Case DetailingRunOpts.NewModelRunNew
                Return RunNewDetailing()
            Case DetailingRunOpts.OldModelRunNew
                Return RunNewDetailing()
            Case DetailingRunOpts.OldModelSynchronize

                'Connect the previous model to the current
                'Synchronize the detailing to the current model
                'This option should only have been enabled when the analysis model is 
                'The same as the detailing model
                cApp.ActivityLog.AddToCurrent("Synchronizing Detailing.")
                ' The sub-activity frames the comparison step and is closed as OK once the
                ' connection returns.
                Dim mySub As cActivity = cApp.ActivityLog.AddToCurrent("Comparing with Current Model")


                ' inPrevModel is the model that ReadPreviousModel read in the synchronize branch
                ' of the no-argument overload; the current model is linked to it before the
                ' re-run.
                cAppDet.DetModel.ConnectToPreviousModel(inPrevModel)

                mySub.ChangeStatus(FunctionResponse.OK)
                myAct.ChangeStatus(FunctionResponse.OK)

                ' A derived class may synchronize with the previous model in memory; the base
                ' re-runs the rebars and synchronizes from the previous detailing file.
                Return ReRunAndSynchronizeDetailing(inPrevModel)

        End Select

    End Function

#End Region


    ''' <summary>
    ''' Runs a fresh detailing: rebars first, then default views and general notes, then the default
    ''' drawings. Each later step runs only if the earlier ones returned OK, and the activity
    ''' records the final response.
    ''' </summary>
    Public Overridable Function RunNewDetailing() As FunctionResponse

        Dim myResp As FunctionResponse = FunctionResponse.OK

        'Open a new activity
        Dim myActivity As cActivity = cApp.ActivityLog.AddToCurrent("Run New Detailing")
        cApp.ActivityLog.CurrentActivity = myActivity

        ' Rebar generation gates everything else; a failure skips views, notes and drawings and is
        ' reported as the result.
        myResp = cAppDet.DetModel.GenerateRebars()
        If myResp = FunctionResponse.OK Then
            cAppDet.DetModel.DefineDefaultViews()
            ' Notes are regenerated from the model before any drawing work, so later calls on
            ' GenNotes see this model.
            cAppDet.PrefMain.GenNotes.GenerateFromModel()
        End If

        If myResp = FunctionResponse.OK Then
            ' The current activity is set back to this run's activity before drawings are made, so
            ' activities opened by GenerateDefaultDrawings attach here rather than wherever the
            ' previous steps left the current activity.
            cApp.ActivityLog.CurrentActivity = myActivity
            ' The base GenerateDefaultDrawings returns NotOK, so without an override a new run
            ' ends NotOK after rebars and views were made.
            myResp = GenerateDefaultDrawings()
        End If

        ' The activity records the response of the first failing step, or OK.
        myActivity.ChangeStatus(myResp)
        Return myResp
    End Function

    ''' <summary>
    ''' The base version reports NotOK, and the overload below ends with it, so synchronization only
    ''' succeeds in a derived detailer that overrides one of the two.
    ''' </summary>
    Public Overridable Function ReRunAndSynchronizeDetailing() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function
    ''' <summary>
    ''' Without a synchronizing run of its own, a detailer re-runs the rebars and synchronizes from
    ''' the previous detailing file.
    ''' </summary>
    Public Overridable Function ReRunAndSynchronizeDetailing(ByVal inPrefMod As cDetailedModel) As FunctionResponse
        ' Rebars are regenerated on the current model before synchronizing, since the model was
        ' connected to the previous one just before this call.
        cAppDet.DetModel.GenerateRebars()
        Return ReRunAndSynchronizeDetailing()
    End Function
    ''' <summary>
    ''' These base stubs for display, drawing and synchronization steps return NotOK and do nothing
    ''' until a derived detailer overrides them.
    ''' </summary>
    Public Overridable Function DisplayPreviousDrawings() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function
    Public Overridable Function ShowDrawings() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function
    Public Overridable Function ShowDrawingsAsDLL() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    Public Overridable Function SynchronizeOldModelWithCurrent() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function
    Public Overridable Function GenerateDefaultDrawings() As FunctionResponse
        Return FunctionResponse.NotOK
    End Function
    ''' <summary>
    ''' Builds cAppDet.Drawings from a drawing list. For each entry it gathers the model views of
    ''' that type and material and packs them onto as many sheets as needed. It then numbers all
    ''' sheets, replaces the general notes slot with the generated notes sheets and fills the cover
    ''' sheet. inList, inCaps and inMats are parallel arrays read from index 1 to inList's upper
    ''' bound; index 0 is ignored, and the other two must be at least as long.
    ''' </summary>
    Public Overridable Function GenerateNewDrawings(ByVal inList() As DrawingTypes, ByVal inCaps() As String, ByVal inMats() As DetMaterialTypes) As FunctionResponse
        'This function needs to evaluate a provided drawing list
        Dim myResp As FunctionResponse = FunctionResponse.OK

        'Start an activity
        Dim myAct As cActivity = cApp.ActivityLog.AddToCurrent("Generate New Drawings")
        cApp.ActivityLog.CurrentActivity = myAct

        ' Existing drawings are discarded, so the list alone defines the result, and the slot
        ' positions used later count from an empty collection.
        cAppDet.Drawings.Clear()

        'We need to get a list of views for this material
        'Once we have this list of views we need to get the corresponding drawings
        Dim myModel As cDetailedModel = cAppDet.DetModel
        Dim myDrgW As Double = cAppDet.PrefMain.Drg.Setup.GetWidth()
        Dim myDrgH As Double = cAppDet.PrefMain.Drg.Setup.GetHeight()
        Dim myMarginX As Double = cAppDet.PrefMain.GetSafeMargin(DistDirection.X) 'Drawing margin
        Dim myMarginY As Double = cAppDet.PrefMain.GetSafeMargin(DistDirection.Y)
        ' A template sheet built from the current drawing setup; GetDrawingsForViews measures its
        ' net area to size the packing.
        Dim myDrgNet As New cDrawing("Temp", cAppDet.PrefMain.Drg.Setup)
        Dim myDrgList As cDrawings
        'Now we need to evaluate our drawing list
        Dim myNumDrawings As Integer = inList.GetUpperBound(0)
        For i As Integer = 1 To myNumDrawings
            ' Each list entry gets one child activity with that entry's caption, so progress shows
            ' which drawing is being built.
            Dim myAct2 As cActivity = cApp.ActivityLog.AddToCurrent(" " & inCaps(i).ToString)
            Dim myViews As New cGrViews2D
            ' Each drawing type maps to one model part and one or two view kinds, and the material
            ' from inMats filters the views. Types not listed leave myViews as the empty
            ' collection created above, so they add no drawing.
            Select Case inList(i)
                ' A blank entry has no views and therefore produces no sheet at all.
                Case DrawingTypes.Blank
                    myViews = New cGrViews2D
                ' Cover sheet and general notes entries get a single placeholder view, so each
                ' yields one sheet at this entry's position; the real content replaces it after
                ' numbering.
                Case DrawingTypes.CoverSheet
                    myViews = New cGrViews2D
                    myViews.AddNew("Temp", "A")
                Case DrawingTypes.GeneralNotes
                    myViews = New cGrViews2D
                    myViews.AddNew("Temp", "A")
                Case DrawingTypes.SlabFraming
                    ' The model's default indexer selects the part for a member kind, and GetViews
                    ' receives the material and the view kinds wanted.
                    myViews = myModel(DetModelTypes.Slabs).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.SlabPlan
                    myViews = myModel(DetModelTypes.Slabs).GetViews(inMats(i), MemberDetViewTypes.Plan)
                Case DrawingTypes.SlabPlanTop
                    myViews = myModel(DetModelTypes.Slabs).GetViews(inMats(i), MemberDetViewTypes.PlanTop)
                Case DrawingTypes.SlabPlanBot
                    myViews = myModel(DetModelTypes.Slabs).GetViews(inMats(i), MemberDetViewTypes.PlanBot)
                Case DrawingTypes.SlabSections
                    myViews = myModel(DetModelTypes.Slabs).GetViews(inMats(i), MemberDetViewTypes.Section)
                Case DrawingTypes.TendonLayout
                    myViews = myModel(DetModelTypes.Tendons).GetViews(inMats(i), MemberDetViewTypes.PlanTendons)
                Case DrawingTypes.BeamFraming
                    myViews = myModel(DetModelTypes.BeamsRC).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.BeamElevations
                    ' Elevations and sections come together, so GetDrawingsForViews can start a
                    ' new group at each elevation and keep the following sections with it.
                    myViews = myModel(DetModelTypes.BeamsRC).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Section)
                Case DrawingTypes.BeamFramingHRS
                    myViews = myModel(DetModelTypes.BeamsHRS).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.BeamElevationsHRS
                    myViews = myModel(DetModelTypes.BeamsHRS).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Section)
                Case DrawingTypes.ColumnFraming
                    myViews = myModel(DetModelTypes.ColumnsRC).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.ColElevations
                    myViews = myModel(DetModelTypes.ColumnsRC).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Section)
                Case DrawingTypes.ColEleTable
                    myViews = myModel(DetModelTypes.ColumnsRC).GetViews(inMats(i), MemberDetViewTypes.Table)
                Case DrawingTypes.ColumnFramingHRS
                    myViews = myModel(DetModelTypes.ColumnsHRS).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.ColElevationsHRS
                    myViews = myModel(DetModelTypes.ColumnsHRS).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Section)
                Case DrawingTypes.ColEleTableHRS
                    myViews = myModel(DetModelTypes.ColumnsHRS).GetViews(inMats(i), MemberDetViewTypes.Table)
                Case DrawingTypes.MatFraming
                    myViews = myModel(DetModelTypes.Mats).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.MatPlan
                    myViews = myModel(DetModelTypes.Mats).GetViews(inMats(i), MemberDetViewTypes.Plan)
                Case DrawingTypes.MatPlanTop
                    myViews = myModel(DetModelTypes.Mats).GetViews(inMats(i), MemberDetViewTypes.PlanTop)
                Case DrawingTypes.MatPlanBot
                    myViews = myModel(DetModelTypes.Mats).GetViews(inMats(i), MemberDetViewTypes.PlanBot)
                Case DrawingTypes.MatSections
                    myViews = myModel(DetModelTypes.Mats).GetViews(inMats(i), MemberDetViewTypes.Section)
                Case DrawingTypes.FootingFraming
                    myViews = myModel(DetModelTypes.Footings).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.FootingPlan
                    ' Footing and wall group plans are paired with sections or elevations, and
                    ' GetDrawingsForViews starts a new group at each plan.
                    myViews = myModel(DetModelTypes.Footings).GetViews(inMats(i), MemberDetViewTypes.Plan, MemberDetViewTypes.Section)
                Case DrawingTypes.FootingTable
                    myViews = myModel(DetModelTypes.Footings).GetViews(inMats(i), MemberDetViewTypes.Table)
                Case DrawingTypes.WallGroupFraming
                    myViews = myModel(DetModelTypes.WallGroup).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.WallGroupPlans
                    myViews = myModel(DetModelTypes.WallGroup).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Plan)
                Case DrawingTypes.WallStackFraming
                    myViews = myModel(DetModelTypes.WallStack).GetViews(inMats(i), MemberDetViewTypes.Framing)
                Case DrawingTypes.WallStackElevations
                    myViews = myModel(DetModelTypes.WallStack).GetViews(inMats(i), MemberDetViewTypes.Elevation, MemberDetViewTypes.Section)
                Case DrawingTypes.FrameFraming
                    myViews = myModel(DetModelTypes.Frame).GetViews(inMats(i), MemberDetViewTypes.Elevation)
            End Select

            ' Entries with no views add no drawing, which shifts the positions of all later
            ' entries in cAppDet.Drawings.
            If myViews.Count > 0 Then

                'Now we have the list of views
                'We need to fit the views into rectangles that are approximately the 
                'same size as the area remaining in the drawing filling the area remaining to 
                'the drawing margins and keeping multiple views in a single drawing.
                'This should probably never occur - but if we have more views than will fit on a single drawing
                'then repetition may be necessary
                myDrgList = GetDrawingsForViews(myViews, inList(i), myDrgNet)

                ' myC is the sheet count for this entry, and the captions need it before the loop
                ' adds the sheets.
                Dim myC As Integer = myDrgList.Count
                For j As Integer = 0 To myC - 1
                    ' Captions are numbered only when the entry spans several sheets. Three sheets
                    ' captioned Beams read Beams (1 of 3), Beams (2 of 3) and Beams (3 of 3).
                    If myC > 1 Then
                        myDrgList(j).Caption = inCaps(i) & " (" & (j + 1).ToString & " of " & myC.ToString & ")"
                    Else
                        myDrgList(j).Caption = inCaps(i)
                    End If
                    ' Sheets are appended in order, so an entry's sheets stay together in the
                    ' drawing list.
                    cAppDet.Drawings.Add(myDrgList(j), "")
                Next

            End If
            myAct2.ChangeStatus(FunctionResponse.OK)
            ' DoEvents lets the interface process a Cancel click between entries. A cancel stops
            ' adding entries, but numbering, notes and the cover sheet still run on what was
            ' built.
            System.Windows.Forms.Application.DoEvents()
            If cApp.UserAction = UserResponseTypes.Cancel Then
                myResp = FunctionResponse.Cancelled
                Exit For
            End If
        Next

        ' Numbers are assigned before the notes sheets are built, because GetGeneralNotesViews
        ' generates a view from cAppDet.Drawings itself.
        For i As Integer = 0 To cAppDet.Drawings.Count - 1
            cAppDet.Drawings(i).DrawingNo = cAppDet.PrefMain.Drg.Setup.FormatDrawingNumber(i)
        Next

        ' The notes views are packed with the type BeamEleTable, which matches no special case in
        ' GetDrawingsForViews and so gets plain row-by-row packing.
        Dim myDrgNotes As cDrawings = GetDrawingsForViews(GetGeneralNotesViews(), DrawingTypes.BeamEleTable, myDrgNet)

        ' Only the first GeneralNotes entry is handled. Its slot is i - 1 in the drawings, which
        ' matches the list position only while every earlier entry produced exactly one sheet.
        For i As Integer = 1 To myNumDrawings
            If inList(i) = DrawingTypes.GeneralNotes Then
                If myDrgNotes.Count > 0 Then
                    ' The placeholder sheet at the notes slot is replaced by the first notes
                    ' sheet.
                    cAppDet.Drawings.SetItem(i - 1, myDrgNotes(0))
                    cAppDet.Drawings(i - 1).Caption = "General Notes"
                End If

                ' With more than one notes sheet the first is renamed with a number, so all notes
                ' sheets read General Notes - 1, General Notes - 2 and so on.
                If myDrgNotes.Count > 1 Then
                    cAppDet.Drawings(i - 1).Caption = "General Notes - 1"
                    For j As Integer = 1 To myDrgNotes.Count - 1
                        ' Each extra sheet goes after the one inserted before it. With three notes
                        ' sheets and the slot at 4, sheet 2 is inserted after 4 and sheet 3 after
                        ' 5, giving slots 4, 5 and 6.
                        Dim myIndex As Integer = i - 1 + j - 1
                        myDrgNotes(j).Caption = "General Notes - " & (j + 1).ToString
                        cAppDet.Drawings.InsertItemAfter(myIndex, myDrgNotes(j))
                    Next
                End If

                Exit For
            End If
        Next

        ' Numbering runs again because the inserted notes sheets shifted every later drawing.
        For i As Integer = 0 To cAppDet.Drawings.Count - 1
            cAppDet.Drawings(i).DrawingNo = cAppDet.PrefMain.Drg.Setup.FormatDrawingNumber(i)
        Next

        'Setup the coversheet view
        For i As Integer = 1 To myNumDrawings
            ' Only the first CoverSheet entry is filled, at drawing position i - 1.
            If inList(i) = DrawingTypes.CoverSheet Then
                ' The placeholder view is removed and replaced by a cover view generated from this
                ' drawing, centred on the sheet, with the title block hidden.
                cAppDet.Drawings(i - 1).GrViews.Clear()
                Dim myView As cGrView2D = cAppDet.Drawings.GenerateCoverSheetView(cAppDet.Drawings(i - 1))
                cAppDet.Drawings(i - 1).CenterView(myView)
                cAppDet.Drawings(i - 1).GrViews.Add(myView, "")
                cAppDet.Drawings(i - 1).ShowTitleBlock = False
                Exit For
            End If
        Next

        ' The response is OK unless the user cancelled; failures inside child activities are not
        ' folded into it.
        myAct.ChangeStatus(myResp)
        Return myResp
    End Function
    ''' <summary>
    ''' Collects the views for the general notes sheets: a list view generated from the drawings,
    ''' the notes from the preferences and the rebar shape table. Curtailment diagrams for slabs and
    ''' RC beams are added when their bar callout preferences ask to show placement.
    ''' </summary>
    Private Function GetGeneralNotesViews() As cGrViews2D
        Dim myVs As New cGrViews2D
        Dim myLstV As cGrView2D = cAppDet.Drawings.GenerateListView()
        myVs.Add(myLstV, "")

        Dim myNotes As cGrView2D = cAppDet.PrefMain.GenNotes.GenerateView()
        myVs.Add(myNotes, "")

        Dim myNotes2 As cGrView2D = mRebarShapeAndExtent.RebarShapeTableView()
        myVs.Add(myNotes2, "")

        ' Slab curtailment diagrams depend only on the preference, not on whether the model has
        ' slabs; the column strip and the middle strip each get one view built from their top and
        ' bottom rules.
        If cAppDet.PrefMain.Memb.Slab.BarCall.ShowPlacement = True Then
            Dim mySpP As sDOBarCurtailRulesSpan = cAppDet.PrefMain.Memb.Slab.BarCurtail.ColTop
            Dim mySpN As sDOBarCurtailRulesSpan = cAppDet.PrefMain.Memb.Slab.BarCurtail.ColBot
            myNotes = mRebarShapeAndExtent.RebarCurtailmentView("Slab Rebars: Column Strip", mySpP, mySpN)
            myVs.Add(myNotes, "")

            mySpP = cAppDet.PrefMain.Memb.Slab.BarCurtail.MidTop
            mySpN = cAppDet.PrefMain.Memb.Slab.BarCurtail.MidBot
            myNotes = mRebarShapeAndExtent.RebarCurtailmentView("Slab Rebars: Middle Strip", mySpP, mySpN)
            myVs.Add(myNotes, "")
        End If

        ' Beam curtailment needs both RC beam objects in the model and the beam preference; with
        ' no RC beam objects it is skipped.
        If cAppDet.DetModel(DetModelTypes.BeamsRC).DetObjects.Count > 0 Then
            If cAppDet.PrefMain.Memb.BeamRC.BarCall.ShowPlacement = True Then
                Dim mySpP As sDOBarCurtailRulesSpan = cAppDet.PrefMain.Memb.BeamRC.BarCurtail.TopBars
                Dim mySpN As sDOBarCurtailRulesSpan = cAppDet.PrefMain.Memb.BeamRC.BarCurtail.BotBars
                myNotes = mRebarShapeAndExtent.RebarCurtailmentView("Beam Rebars", mySpP, mySpN)
                myVs.Add(myNotes, "")
            End If
        End If

        Return myVs
    End Function

    ''' <summary>
    ''' Packs views onto sheets of inDrg's size. Oversize views may be scaled to fit, views are
    ''' grouped into rows, rows are split into sheets by height, and each view is moved to its final
    ''' sheet position. Views are moved in place and added to the returned drawings, so the caller's
    ''' collection is changed too.
    ''' </summary>
    Public Shared Function GetDrawingsForViews(ByVal inVs As cGrViews2D, ByVal inDrgType As DrawingTypes, ByVal inDrg As cDrawing) As cDrawings
        'Returns a collection of drawings which fit the input views


        Dim n As Integer = inVs.Count

        ' Gaps and fit options come from the view placement preferences for the whole method.
        With cAppDet.PrefMain.Drg.ViewPlaceOpts
            Dim myGapX As Double = .ViewGapX
            Dim myGapY As Double = .ViewGapY
            ' The usable area of the template sheet is shrunk by margins of half the vertical gap
            ' (twice) and of half and three quarters of the horizontal gap, so packed views keep a
            ' gap from the border.
            Dim myNetArea As sRectangle2D = inDrg.GetNetArea()
            Dim myMrg As New sMargins2D(0.5 * myGapY, 0.75 * myGapX, 0.5 * myGapY, 0.5 * myGapX, True)
            myNetArea.AdjustByMargins(myMrg)
            ' Running row width; it starts at one gap, so the first view in a row is preceded by a
            ' gap.
            Dim myShtW As Double = myGapX
            Dim myDrgW As Double = myNetArea.Width
            Dim myDrgH As Double = myNetArea.Height

            For i As Integer = 0 To n - 1
                ' A view reaching the full width or height of the net area is a candidate for
                ' scaling, and the view placement option for its kind decides whether it is
                ' scaled.
                If inVs(i).View2D.Outline.Width >= myDrgW Or inVs(i).View2D.Outline.Height >= myDrgH Then
                    Select Case inVs(i).ViewType
                        Case MemberDetViewTypes.Elevation
                            ' Elevations are scaled only when the elevation option is ScaleToFit;
                            ' otherwise they keep their size.
                            If .Elevations = DetViewPlaceOpts.ScaleToFit Then
                                inVs(i).FitInRectangle(myNetArea, True)
                            End If
                        Case MemberDetViewTypes.Plan
                            If .Plans = DetViewPlaceOpts.ScaleToFit Then
                                inVs(i).FitInRectangle(myNetArea, True)
                            Else
                                Continue For
                            End If
                        ' Sections follow the elevation option, not an option of their own.
                        Case MemberDetViewTypes.Section
                            If .Elevations = DetViewPlaceOpts.ScaleToFit Then
                                inVs(i).FitInRectangle(myNetArea, True)
                            Else
                                Continue For
                            End If
                        ' Any other view kind, such as tables, is always scaled to fit when
                        ' oversize.
                        Case Else
                            inVs(i).FitInRectangle(myNetArea, True)
                    End Select
                End If
            Next

            ' A one-based array of bounds, with index 0 unused, taken after scaling. IDName holds
            ' the zero-based view index, so myViewR(1) carries 0 and maps back to inVs(0).
            Dim myViewR(n) As sRectangle2D
            For i As Integer = 0 To n - 1
                myViewR(i + 1) = inVs(i).ProjectedBounds.ToRectangle()
                myViewR(i + 1).IDName = i.ToString
            Next

            Dim k As Integer = 1
            ' Group 1 exists before the loop and collects views until the first break; groups are
            ' one-based and index 0 is never used.
            Dim myRects(k) As sRectangles2D
            For i As Integer = 1 To n
                Select Case inDrgType
                    ' For beam and column elevation sheets, each elevation starts a new group, and
                    ' the sections after it join that group without a width check, which keeps an
                    ' elevation and its sections together.
                    Case DrawingTypes.BeamElevations, DrawingTypes.ColElevations
                        If inVs(i - 1).ViewType = MemberDetViewTypes.Elevation Or inVs(i - 1).ViewType = MemberDetViewTypes.ElevationAllBars Then
                            'Create a new rectangle foundation
                            k = k + 1
                            ReDim Preserve myRects(k)
                            myRects(k).Add(myViewR(i))
                            myRects(k).IDName = inDrgType.ToString
                            myShtW = myGapX + myViewR(i).Width
                        Else
                            myRects(k).Add(myViewR(i))
                            myShtW = myGapX + myViewR(i).Width
                        End If

                    Case DrawingTypes.FootingPlan, DrawingTypes.WallGroupPlans
                        ' For footing and wall plan sheets, each plan starts a group, and the
                        ' views after it fill rows and wrap into new groups when the sheet width
                        ' runs out.
                        If inVs(i - 1).ViewType = MemberDetViewTypes.Plan Then
                            'Create a new rectangle foundation
                            k = k + 1
                            ReDim Preserve myRects(k)
                            myRects(k).Add(myViewR(i))
                            myRects(k).IDName = inDrgType.ToString
                            myShtW = myGapX + myViewR(i).Width
                        Else
                            myShtW = myShtW + myViewR(i).Width
                            ' Width is checked before the gap is added, so a view may end flush
                            ' with the sheet edge: a running width of 95 plus a 5-wide view gives
                            ' 100, which still fits.
                            If myShtW <= myDrgW Then
                                myRects(k).Add(myViewR(i))
                                myShtW = myShtW + myGapX
                            Else
                                'New Row
                                k = k + 1
                                ReDim Preserve myRects(k)
                                myRects(k).Add(myViewR(i))
                                myRects(k).IDName = inDrgType.ToString
                                myShtW = myGapX + myViewR(i).Width
                            End If
                        End If
                    ' Default row packing, with sheet width 100 and gap 5: widths 40 and 40 give
                    ' running widths 45 and then 90, so both share a row (95 after the gap). A
                    ' third view of 30 would reach 125, so it starts group 2 with a running width
                    ' of 35.
                    Case Else
                        myShtW = myShtW + myViewR(i).Width
                        If myShtW <= myDrgW Then
                            myRects(k).Add(myViewR(i))
                            myShtW = myShtW + myGapX
                        Else
                            'New Row
                            k = k + 1
                            ReDim Preserve myRects(k)
                            myRects(k).Add(myViewR(i))
                            myRects(k).IDName = inDrgType.ToString
                            myShtW = myGapX + myViewR(i).Width
                        End If
                End Select
            Next

            For i As Integer = 1 To k
                myRects(i).ArrangeAlongWidth(myGapX, myDrgW, myGapY, VerAlignTypes.Bot)
                ' Each group's outline is its computed extent after arranging, and its IDName is
                ' the group index, so the sheet loop can find the group again.
                myRects(i).Outline = myRects(i).ComputeSize()
                myRects(i).Outline.IDName = i.ToString
            Next

            ' The group outlines are then treated as rectangles and arranged the same way, and
            ' GetGroupsForHeight splits that arrangement into sets that each fit the net height,
            ' one set per sheet.
            Dim oRs As New sRectangles2D
            For i As Integer = 1 To k
                oRs.Add(myRects(i).Outline)
            Next
            oRs.ArrangeAlongWidth(myGapX, myDrgW, myGapY, VerAlignTypes.Bot)

            'Now get all the drawings we will need (there should only be a few)
            Dim myGrps() As sRectangles2D = oRs.GetGroupsForHeight(myDrgH)
            ' The returned sets are read from index 1, so the upper bound is the sheet count.
            k = myGrps.GetUpperBound(0)
            For i As Integer = 1 To k
                myGrps(i).Outline = myGrps(i).ComputeSize()
                ' Aligns each sheet's content to the top: with a net height of 500 and a top edge
                ' at 320, the set moves up by 180.
                Dim myOffY As Double = myDrgH - (myGrps(i).Outline.GetY2())
                myGrps(i).Move(0, myOffY)
            Next

            Dim myDrgs As New cDrawings
            Dim myDrgW2 As Double = cAppDet.PrefMain.Drg.Setup.GetWidth()
            Dim myDrgH2 As Double = cAppDet.PrefMain.Drg.Setup.GetHeight()

            ' A sheet is created only for a non-empty set. Each gets the drawing type, a first
            ' revision dated today and, if the project preference says so, title data from the
            ' project information.
            For i As Integer = 1 To k
                Dim myN As Integer = myGrps(i).Count
                If myN > 0 Then
                    Dim myDrg As New cDrawing("New", cAppDet.PrefMain.Drg.Setup)
                    myDrg.DrawingType = inDrgType

                    Dim myRevs As New sRevisions
                    ' Every new sheet starts with revision 0, dated today.
                    myRevs.Add("0", "New Drawing Generated", Date.Today.ToShortDateString, "", "", "First")
                    myDrg.Revisions = myRevs

                    If cAppDet.PrefMain.Proj.GetForNewDrawings = True Then
                        myDrg.UpdateTitleFromProjInfo()
                    End If

                    For j As Integer = 1 To myN
                        ' The outline's IDName is the group index assigned when the outlines were
                        ' computed, which links it back to myRects.
                        Dim myI2 As Integer = CInt(myGrps(i).Items(j).IDName)
                        Dim myRs As sRectangles2D = myRects(myI2)
                        ' The group is shifted so its bottom edge sits at zero, then moved onto
                        ' its outline's place in the sheet. For an outline at (10, 200) over a
                        ' group whose bottom was at 40, the group moves by -40 and then by (10,
                        ' 200).
                        myRs.Move(0, -myRs.Outline.Y1)
                        myRs.Move(myGrps(i).Items(j).X1, myGrps(i).Items(j).Y1)

                        n = myRs.Count
                        For z As Integer = 1 To n
                            'Get the index for the current view - i.e. number of saved view
                            Dim inDex As Integer = CInt(myRs.Items(z).IDName)
                            ' Rectangle positions are relative to the net area, so the net area's
                            ' origin is added to reach sheet coordinates.
                            Dim offX As Double = myRs(z).X1 + myNetArea.X1
                            Dim offY As Double = myRs(z).Y1 + myNetArea.Y1
                            ' The view object itself is moved and added to the sheet, so inVs
                            ' holds the positioned views afterwards.
                            inVs(inDex).Move(offX, offY, 0)
                            myDrg.GrViews.Add(inVs(inDex), "")
                        Next
                    Next

                    myDrgs.Add(myDrg, "")
                End If
            Next

            Return myDrgs
        End With

    End Function
    ''' <summary>
    ''' Reads the stored model from the previous detailing file and links the current model to it
    ''' through ConnectToPreviousModel. Unlike ReadPreviousModel, it reads into a base
    ''' cDetailedModel rather than the current model's type. If the tag is absent, the link is made
    ''' to an empty model.
    ''' </summary>
    Public Overridable Function ConnectDrawingsToModel() As FunctionResponse
        'This function needs to look through the old model and find any objects using the same ID
        Dim mOld As New cDetailedModel
        Dim myTag As String = cAppDet.DetActivation.GetModelXMLTag
        Dim myXML As New cXMLFile(cAppDet.DetActivation.PreviousDetFile, OpenMode.Input)
        Do Until myXML.EOF
            myXML.ReadNextLine()
            If myXML.TagText = myTag Then
                mOld.ReadFromXML(myXML, "/" & myTag)
                Exit Do
            End If
        Loop
        myXML.CloseFile()

        ' ConnectToPreviousModel does the matching; this method only supplies the stored model,
        ' and it always returns OK.
        cAppDet.DetModel.ConnectToPreviousModel(mOld)

        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Brings every drawing's views up to date with the current model. Each drawing gets a new
    ''' revision, views from libraries, files or user drawing are kept as current, and views tied to
    ''' a base view are refreshed from their detailed object.
    ''' </summary>
    Protected Function UpdateViewsOnDrawings() As FunctionResponse

        Dim myActivity As cActivity = cApp.ActivityLog.AddToCurrent("Updating Views on Drawings")

        Dim myResp As FunctionResponse = FunctionResponse.OK
        Dim myBViews As cDetBaseViews = cAppDet.DetModel.GetBaseViews()

        Dim myAct As cActivity = cApp.ActivityLog.AddToCurrent(" ")
        cApp.ActivityLog.CurrentActivity = myAct
        ' n is the last index, so an empty collection gives -1 and the loop does nothing.
        Dim n As Integer = cAppDet.Drawings.Count - 1

        For i As Integer = 0 To n
            ' The caption shows 1-based progress: with i at 2 and n at 9 it reads Drawing 3 of 10.
            myAct.Caption = " Drawing " & (i + 1) & " of " & (n + 1)
            myAct.ChangeStatus(FunctionResponse.None)

            Dim myDrg As cDrawing = cAppDet.Drawings(i)
            Dim myRevs As sRevisions = myDrg.Revisions
            ' A new revision with a fresh ID, dated today, records the synchronization on every
            ' drawing, and the extended list is assigned back to the drawing.
            Dim myID As String = myRevs.GenerateNewID()
            myRevs.Add(myID, "Drawing Updated and Synchronized", Date.Today.ToShortDateString, "", "", "First")
            myDrg.Revisions = myRevs

            For j As Integer = 0 To myDrg.GrViews.Count - 1
                Dim objGV As cGrView2D = myDrg.GrViews(j)

                ' These base view IDs mark views not generated from the model; under Option
                ' Compare Text the match ignores case.
                Select Case objGV.BaseViewID
                    Case "Library", "FromLibrary", "FromFile", "UserDrawn"
                        objGV.IsCurrent = True
                    Case Else
                        'Update the grview from the base view
                        Dim myBV As cDetBaseView = myBViews.GetBaseView(objGV.BaseViewID, True)
                        objGV.IsCurrent = False
                        If Not myBV Is Nothing Then
                            ' IsGenerated is cleared on the base view before its object refreshes
                            ' the drawing view.
                            myBV.IsGenerated = False
                            Dim myDO As cDetailedObject = myBV.DetailedObject
                            If Not myDO Is Nothing Then
                                ' A failing refresh is logged and the loop moves on, so one bad
                                ' view does not stop the others, and the response stays OK.
                                Try
                                    myDO.GetUpdatedViewCopy(objGV)
                                Catch ex As Exception
                                    cApp.HandleException(ex, "cDetailing.UpdateViewsOnDrawings", "View Could Not be Updated. " & objGV.BaseViewID, ExceptionActions.AddToLog)
                                End Try
                            End If

                        End If
                End Select

            Next
        Next
        myAct.ChangeStatus(FunctionResponse.OK)
        myActivity.ChangeStatus(myResp)
        ' Always returns OK; failures of individual views only reach the log.
        Return myResp

    End Function

    ''' <summary>
    ''' Reads drawings from a detailing file in file order. Unknown tags are skipped, the state
    ''' block restores the detailing application state, and the count is used only for progress
    ''' captions. A file with no Drawing tags gives an empty collection.
    ''' </summary>
    Public Function OpenDrawingsFromFile(ByVal inFile As String) As cDrawings
        Dim myDrgs As New cDrawings
        Dim myFile As New cXMLFile(inFile, OpenMode.Input)

        Dim myDrgCount As Integer, myDrgIndex As Integer

        Dim myActivity As cActivity = cApp.ActivityLog.AddToCurrent("Reading Drawings From File")
        Dim myAct2 As cActivity = cApp.ActivityLog.AddToCurrent(" ")
        cApp.ActivityLog.CurrentActivity = myAct2

        Dim myResp As FunctionResponse = FunctionResponse.OK
        ' Reading continues to EOF, so every Drawing block in the file is read, whatever
        ' DrawingCount says.
        Do Until myFile.EOF
            myFile.ReadNextLine()
            Select Case myFile.TagText
                Case "DetAppState"
                    cAppDet.ReadStateFromXML(myFile, myFile.TagTextEnd)
                Case "DrawingCount"
                    ' If DrawingCount comes after the first Drawing tag, captions show 0 as the
                    ' total until it is read.
                    myDrgCount = myFile.ValInteger
                Case "Drawing"
                    myDrgIndex = myDrgIndex + 1

                    myAct2.Caption = " Drawing " & myDrgIndex & " of " & myDrgCount
                    myAct2.ChangeStatus(FunctionResponse.None)
                    ' Each drawing starts from the current drawing setup and is then filled by
                    ' ReadFromXML up to the closing Drawing tag.
                    Dim myDrg As New cDrawing("Slab Framing Plan", cAppDet.PrefMain.Drg.Setup)
                    myDrg.ReadFromXML(myFile, "/Drawing")
                    myDrgs.Add(myDrg, "")

            End Select
        Loop

        myFile.CloseFile()

        myAct2.ChangeStatus(FunctionResponse.OK)
        myActivity.ChangeStatus(myResp)
        Return myDrgs
    End Function

    ''' <summary>
    ''' Writes the detailing settings file. Activation data comes first, then preference sets, view
    ''' options and main preferences inside a DetSettings node, all wrapped in SAFEDetInformation,
    ''' with the depth increasing by one per level.
    ''' </summary>
    Public Overridable Function SaveSettings(ByVal inFile As String) As FunctionResponse
        'Returns true if successfully completed
        Dim myXML As New cXMLFile(inFile, OpenMode.Output)
        Dim myDepth As Integer = 0

        If myXML.IsFileOpen = True Then
            ' The header records the running application's product version and company name.
            myXML.WriteHeaderLine("SAFEDetailer-" & System.Windows.Forms.Application.ProductVersion & " (" & System.Windows.Forms.Application.CompanyName & ")")

            myXML.WriteNodeStart("SAFEDetInformation", myDepth)

            ' Activation data goes one level below the root, before the settings node.
            cAppDet.DetActivation.WriteToXML(myXML, myDepth + 1)

            myXML.WriteNodeStart("DetSettings", myDepth + 1)

            cAppDet.PrefSets.WriteValuesToXML(myXML, myDepth + 2)
            cApp.ViewOptions.WriteToXML(myXML, myDepth + 2, True)
            cAppDet.PrefMain.WriteToXML(myXML, myDepth + 2, "MainPrefOpts")
            myXML.WriteNodeEnd("DetSettings", myDepth + 1)

            myXML.WriteNodeEnd("SAFEDetInformation", myDepth)

            myXML.CloseFile()
            Return FunctionResponse.OK
        Else
            ' A file that could not be opened writes nothing and reports NotOK.
            Return FunctionResponse.NotOK
        End If

    End Function

    ''' <summary>
    ''' Derives the change-file path next to the model file, with the same name and the extension
    ''' .csdc (a model file Tower.xyz gives Tower.csdc in the same folder), and passes both paths to
    ''' UppdateChangeFile.
    ''' </summary>
    Private Function SaveChangeInformation() As FunctionResponse
        'This function will save information about what was changed
        Dim myF As String = cAppDet.DetActivation.GetFileNameModel
        Dim myD As String = System.IO.Path.GetDirectoryName(myF)
        Dim myN As String = System.IO.Path.GetFileNameWithoutExtension(myF)
        Dim myFCh As String = myD & "\" & myN & ".csdc"
        Dim ch As sXMLChange
        ch.UppdateChangeFile(myFCh, myF)

    End Function

    ''' <summary>
    ''' Builds the default view options for drawn items. Slots of a fixed array are filled by index,
    ''' then text, alignment, arrow and texture settings are layered on. Live slots are packed into
    ''' a one-based collection, which becomes both the current and the default view options. Slot
    ''' indexes must follow RCDetViewItems, whose names become the display tags.
    ''' </summary>
    Public Overridable Function InitializeViewProperties() As Boolean
        'After initializing properties save them in the application settings

        'Initialize the graphics handling
        Dim myVO(117) As sViewOption

        ' Slot 117 is filled first, but the packed order follows the array index, not the order of
        ' assignment.
        myVO(117) = MakeObjViewOption("Inactive Views Items", ObjViewCategories.General, True, 12303291, "GridLines", Drawing2D.DashStyle.Solid, 1, 14540253, False, True)

        ' Colour arguments are integers in which -1 means no line or no fill; see
        ' MakeObjViewOption.
        myVO(0) = MakeObjViewOption("Grid Lines", ObjViewCategories.General, True, 12303291, "GridLines", Drawing2D.DashStyle.DashDot, 0.5, -1, False, True)

        'Text options
        myVO(1) = MakeObjViewOption("Grid Line Dimensions", ObjViewCategories.General, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(101) = MakeObjViewOption("View Captions", ObjViewCategories.General, True, 0, "MainText", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(102) = MakeObjViewOption("View Scale", ObjViewCategories.General, True, 0, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(103) = MakeObjViewOption("View Cut Line", ObjViewCategories.General, True, 0, "Symbols", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(104) = MakeObjViewOption("North Symbol", ObjViewCategories.General, True, 0, "Symbols", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(113) = MakeObjViewOption("Story Elevation", ObjViewCategories.General, True, 0, "SubText", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(112) = MakeObjViewOption("Story Caption", ObjViewCategories.General, True, -1, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(114) = MakeObjViewOption("Member Description", ObjViewCategories.General, True, -1, "Text", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(116) = MakeObjViewOption("Member Data1", ObjViewCategories.General, True, -1, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(115) = MakeObjViewOption("Member Data2", ObjViewCategories.General, True, -1, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        'Slab Views
        myVO(2) = MakeObjViewOption("Slab Outline", ObjViewCategories.SlabPlan, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)
        myVO(3) = MakeObjViewOption("Slab Dimensions", ObjViewCategories.SlabPlan, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(10) = MakeObjViewOption("Drop Panel Outline", ObjViewCategories.SlabPlan, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Dot, 1.5, -1, False, True)
        myVO(7) = MakeObjViewOption("Opening Outline", ObjViewCategories.SlabPlan, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)
        myVO(8) = MakeObjViewOption("Opening Dimensions", ObjViewCategories.SlabPlan, False, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(27) = MakeObjViewOption("Rib Centerline", ObjViewCategories.SlabPlan, True, 7829367, "CenterLines", Drawing2D.DashStyle.DashDot, 1, -1, False, True)
        myVO(28) = MakeObjViewOption("Rib Outline", ObjViewCategories.SlabPlan, True, 12303291, "ConcreteEdges", Drawing2D.DashStyle.Dash, 1, -1, False, True)

        myVO(4) = MakeObjViewOption("Slab Section", ObjViewCategories.SlabPlan, True, 7829367, "ConcreteSection", Drawing2D.DashStyle.Solid, 2, 14540253, True, True)
        ' Colours set after MakeObjViewOption override the converted integer colours for screen
        ' drawing only; the print properties keep what MakeObjViewOption set.
        myVO(4).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)
        myVO(4).DrawProps.LineColor = Color.FromArgb(120, 120, 120)

        myVO(5) = MakeObjViewOption("Section Dimensions", ObjViewCategories.SlabPlan, True, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        'Rebar outlines
        myVO(43) = MakeObjViewOption("Rebar Strip Outline", ObjViewCategories.SlabPlan, True, 12303291, "HiddenLines1", Drawing2D.DashStyle.Dash, 1, -1, False, True)
        myVO(44) = MakeObjViewOption("Rebar Strip Dimensions", ObjViewCategories.SlabPlan, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(45) = MakeObjViewOption("Rebar Strip Number", ObjViewCategories.SlabPlan, False, 7829367, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(55) = MakeObjViewOption("Rebar Strip Quad", ObjViewCategories.SlabPlan, True, RGB(255, 0, 0), "HiddenLines1", Drawing2D.DashStyle.Dash, 1, -1, False, True)
        myVO(56) = MakeObjViewOption("Rebar Strip Quad Number", ObjViewCategories.SlabPlan, False, 7829367, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        'Rebar options
        myVO(47) = MakeObjViewOption("Top Rebars", ObjViewCategories.SlabPlan, True, 12517376, "Rebars", Drawing2D.DashStyle.Dash, 2.5, -1, False, True)
        myVO(48) = MakeObjViewOption("Bottom Rebars", ObjViewCategories.SlabPlan, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)
        myVO(50) = MakeObjViewOption("Rebar Callouts", ObjViewCategories.SlabPlan, True, 7829367, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(49) = MakeObjViewOption("Rebar Dimensions", ObjViewCategories.SlabPlan, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(92) = MakeObjViewOption("Section Mark", ObjViewCategories.SlabPlan, True, 0, "Symbols", Drawing2D.DashStyle.Solid, 3, -1, False, True)

        myVO(51) = MakeObjViewOption("Rebars in Section", ObjViewCategories.SlabPlan, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 1, 12517376, True, True)
        myVO(52) = MakeObjViewOption("Rebars in Elevation", ObjViewCategories.SlabPlan, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)
        myVO(54) = MakeObjViewOption("Rebar Callouts", ObjViewCategories.SlabPlan, True, 0, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(53) = MakeObjViewOption("Rebar Dimensions", ObjViewCategories.SlabPlan, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        'Beam options
        myVO(19) = MakeObjViewOption("Beam Centerline", ObjViewCategories.Beam, True, 7829367, "CenterLines", Drawing2D.DashStyle.DashDot, 1, -1, False, True)
        myVO(20) = MakeObjViewOption("Beam Outline", ObjViewCategories.Beam, True, 12303291, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)
        myVO(25) = MakeObjViewOption("Beam Number", ObjViewCategories.Beam, True, -1, "Text", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(26) = MakeObjViewOption("Beam in Framing Plan", ObjViewCategories.Beam, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 3, -1, False, True)
        myVO(21) = MakeObjViewOption("Beam Elevation", ObjViewCategories.Beam, True, 12517376, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)

        myVO(6) = MakeObjViewOption("Slab Section In Elevation", ObjViewCategories.Beam, True, 0, "ConcreteSection", Drawing2D.DashStyle.Solid, 1.5, 14540253, True, True)

        myVO(22) = MakeObjViewOption("Beam Sections", ObjViewCategories.Beam, True, 7829367, "ConcreteSection", Drawing2D.DashStyle.Solid, 2, 14540253, True, True)
        myVO(22).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)

        myVO(93) = MakeObjViewOption("Section Mark", ObjViewCategories.Beam, True, 0, "Symbols", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(24) = MakeObjViewOption("Beam Section Dimensions", ObjViewCategories.Beam, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(23) = MakeObjViewOption("Beam Dimensions", ObjViewCategories.Beam, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(59) = MakeObjViewOption("Bottom Rebars", ObjViewCategories.Beam, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, 12517376, True, True)
        myVO(57) = MakeObjViewOption("Top Rebars", ObjViewCategories.Beam, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, 12517376, True, True)

        myVO(62) = MakeObjViewOption("Rebar Callouts", ObjViewCategories.Beam, True, 0, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(60) = MakeObjViewOption("Mid Rebars", ObjViewCategories.Beam, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, 12517376, True, True)

        myVO(58) = MakeObjViewOption("Stirrups", ObjViewCategories.Beam, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)

        myVO(61) = MakeObjViewOption("Rebar Dimensions", ObjViewCategories.Beam, True, 12303291, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Set the column options

        myVO(15) = MakeObjViewOption("Column Number", ObjViewCategories.Column, True, -1, "Text", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(13) = MakeObjViewOption("Columns in Elevation", ObjViewCategories.Column, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)
        myVO(16) = MakeObjViewOption("Column Sections", ObjViewCategories.Column, True, 7829367, "ConcreteSection", Drawing2D.DashStyle.Solid, 2, 14540253, True, True)
        myVO(16).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)

        myVO(94) = MakeObjViewOption("Section Mark", ObjViewCategories.Column, True, 0, "Syambols", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(18) = MakeObjViewOption("Section Dimensions", ObjViewCategories.Column, True, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(14) = MakeObjViewOption("Column Dimensions", ObjViewCategories.Column, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(63) = MakeObjViewOption("Main Rebars", ObjViewCategories.Column, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, 12517376, True, True)
        myVO(65) = MakeObjViewOption("Bars in Section", ObjViewCategories.Column, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 1, 12517376, True, True)
        myVO(64) = MakeObjViewOption("Stirrups/ Ties", ObjViewCategories.Column, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, 1, False, True)
        myVO(66) = MakeObjViewOption("Rebar Dimensions", ObjViewCategories.Column, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(67) = MakeObjViewOption("Rebar Callouts", ObjViewCategories.Column, True, 0, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        'Wall Options
        myVO(38) = MakeObjViewOption("Wall Centerline in Plan", ObjViewCategories.SlabPlan, True, 16760576, "CenterLines", Drawing2D.DashStyle.DashDot, 1, -1, False, True)
        myVO(35) = MakeObjViewOption("Outline in Section", ObjViewCategories.SlabPlan, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, 14540253, False, True)
        myVO(34) = MakeObjViewOption("Outline in Plan", ObjViewCategories.SlabPlan, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(39) = MakeObjViewOption("Filled in Section", ObjViewCategories.Wall, True, -1, "ConcreteSection", Drawing2D.DashStyle.Solid, 1, 14540253, True, False)
        myVO(39).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)

        myVO(41) = MakeObjViewOption("Elevation", ObjViewCategories.Wall, True, 0, "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)

        myVO(42) = MakeObjViewOption("Wall Section in Elevation", ObjViewCategories.Wall, True, 0, "ConcreteSection", Drawing2D.DashStyle.Solid, 1.5, 14540253, True, True)
        myVO(42).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)


        myVO(36) = MakeObjViewOption("Opening Dimensions", ObjViewCategories.Wall, False, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(40) = MakeObjViewOption("Section Dimensions", ObjViewCategories.Wall, False, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(37) = MakeObjViewOption("Number in Plan", ObjViewCategories.Wall, True, -1, "Text", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(78) = MakeObjViewOption("Near Face Rebars", ObjViewCategories.Wall, True, 12517376, "Rebars", Drawing2D.DashStyle.Dash, 2.5, -1, False, True)
        myVO(79) = MakeObjViewOption("Far Face Rebars", ObjViewCategories.Wall, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)

        myVO(81) = MakeObjViewOption("Rebar Callouts, Elevation", ObjViewCategories.Wall, True, 7829367, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(80) = MakeObjViewOption("Rebar Dimensions, Elevations", ObjViewCategories.Wall, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(82) = MakeObjViewOption("Rebars in Section", ObjViewCategories.Wall, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 1, 12517376, True, True)
        myVO(83) = MakeObjViewOption("Rebars in Elevation", ObjViewCategories.Wall, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)

        myVO(85) = MakeObjViewOption("Rebar Callouts in Section", ObjViewCategories.Wall, True, 0, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(84) = MakeObjViewOption("Rebar Dimensions in Section", ObjViewCategories.Wall, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(29) = MakeObjViewOption("Footing Outline", ObjViewCategories.Footing, True, RGB(0, 0, 255), "ConcreteEdges", Drawing2D.DashStyle.Solid, 1.5, -1, False, True)
        myVO(30) = MakeObjViewOption("Footing Sections", ObjViewCategories.Footing, True, 7829367, "ConcreteSection", Drawing2D.DashStyle.Solid, 2, 14540253, True, True)
        myVO(30).DrawProps.FillColor1 = Color.FromArgb(230, 230, 230)
        myVO(95) = MakeObjViewOption("Section Mark", ObjViewCategories.Footing, True, 0, "DimLines", Drawing2D.DashStyle.Solid, 2, -1, False, True)
        myVO(32) = MakeObjViewOption("Section Dimensions", ObjViewCategories.Footing, True, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(31) = MakeObjViewOption("Plan Dimensions", ObjViewCategories.Footing, True, 0, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(68) = MakeObjViewOption("Top Rebars", ObjViewCategories.Footing, True, 12517376, "Rebars", Drawing2D.DashStyle.Dot, 2.5, -1, False, True)

        myVO(69) = MakeObjViewOption("Bottom Rebars", ObjViewCategories.Footing, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)
        myVO(71) = MakeObjViewOption("Rebar Callouts in Plan", ObjViewCategories.Footing, True, 7829367, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(70) = MakeObjViewOption("Rebar Dimensions in Plan", ObjViewCategories.Footing, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(72) = MakeObjViewOption("Rebars in Section", ObjViewCategories.Footing, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 1, 12517376, True, True)
        myVO(73) = MakeObjViewOption("Rebars in Elevation", ObjViewCategories.Footing, True, 12517376, "Rebars", Drawing2D.DashStyle.Solid, 2.5, -1, False, True)
        myVO(75) = MakeObjViewOption("Rebar Callouts in Section", ObjViewCategories.Footing, True, 0, "RebarCalls", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(74) = MakeObjViewOption("Rebar Dimensions in Section", ObjViewCategories.Footing, True, 7829367, "DimLines", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(86) = MakeObjViewOption("Tendons in Plan", ObjViewCategories.SlabPlan, True, RGB(191, 0, 191), "Tendons", Drawing2D.DashStyle.Solid, 3, -1, False, True)
        myVO(87) = MakeObjViewOption("Tendon End Symbol", ObjViewCategories.SlabPlan, True, 0, "Syambols", Drawing2D.DashStyle.Solid, 1, 14540253, True, True)
        myVO(88) = MakeObjViewOption("Tendon Force - Left", ObjViewCategories.SlabPlan, True, 7829367, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(89) = MakeObjViewOption("Tendon Force - Right", ObjViewCategories.SlabPlan, True, 7829367, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(90) = MakeObjViewOption("Tendon Station, X", ObjViewCategories.SlabPlan, True, 7829367, "SubText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(91) = MakeObjViewOption("Tendon Station, Z", ObjViewCategories.SlabPlan, True, 7829367, "Subtext", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(96) = MakeObjViewOption("Table Border Lines", ObjViewCategories.Table, True, 0, "TableBorder", Drawing2D.DashStyle.Solid, 2, 0, False, True)
        myVO(97) = MakeObjViewOption("Table Inside Lines", ObjViewCategories.Table, True, 0, "TableGrid", Drawing2D.DashStyle.Solid, 0, 0, False, True)
        myVO(98) = MakeObjViewOption("Table Header Text", ObjViewCategories.Table, True, -1, "TableText", Drawing2D.DashStyle.Solid, 1, -1, False, True)
        myVO(99) = MakeObjViewOption("Table Text", ObjViewCategories.Table, True, -1, "TableText", Drawing2D.DashStyle.Solid, 1, -1, False, True)

        myVO(105) = MakeObjViewOption("Minimum Ast Profile", ObjViewCategories.General, True, RGB(0, 0, 255), "Diagram1", Drawing2D.DashStyle.Solid, 1, RGB(255, 191, 0), True, True)
        myVO(106) = MakeObjViewOption("Required Ast Profile", ObjViewCategories.General, True, RGB(255, 128, 0), "Diagram2", Drawing2D.DashStyle.Solid, 1, RGB(0, 0, 255), True, True)
        myVO(107) = MakeObjViewOption("Provided Ast Profile", ObjViewCategories.General, True, RGB(0, 128, 0), "Diagram3", Drawing2D.DashStyle.Solid, 1, RGB(0, 191, 0), True, True)
        myVO(108) = MakeObjViewOption("Required-Provided Ast Profile", ObjViewCategories.General, True, RGB(191, 0, 0), "Diagram4", Drawing2D.DashStyle.Solid, 1, RGB(255, 0, 0), True, True)
        myVO(106).DrawProps.FillColor1 = System.Drawing.Color.FromArgb(100, 100, 0, 250)
        myVO(107).DrawProps.FillColor1 = System.Drawing.Color.FromArgb(200, 100, 230, 100)
        myVO(109) = MakeObjViewOption("Rebar Strips, Layer-A", ObjViewCategories.SlabPlan, True, RGB(255, 128, 0), "HiddenLines", Drawing2D.DashStyle.Solid, 1, RGB(255, 191, 0), True, True)
        myVO(110) = MakeObjViewOption("Rebar Strips, Layer-B", ObjViewCategories.SlabPlan, True, RGB(255, 128, 0), "HiddenLines", Drawing2D.DashStyle.Solid, 1, RGB(255, 191, 0), True, True)
        myVO(109).DrawProps.FillColor1 = System.Drawing.Color.FromArgb(200, 220, 200, 150)
        myVO(110).DrawProps.FillColor1 = System.Drawing.Color.FromArgb(200, 200, 220, 150)
        myVO(111) = MakeObjViewOption("Detail Regions, Angle", ObjViewCategories.None, True, RGB(255, 128, 0), "HiddenLines", Drawing2D.DashStyle.Solid, 1, RGB(255, 191, 0), True, True)
        myVO(111).DrawProps.FillColor1 = System.Drawing.Color.FromArgb(200, 150, 200, 220)

        'End of concrete section options
        '''''''''''''''''''''''''''''''''''

        Dim myNames() As String = [Enum].GetNames(GetType(RCDetViewItems))

        ' Display tags come from RCDetViewItems by array index, so the enum needs at least 117
        ' names in matching order; the loop stops before slot 117. HasText is cleared here and
        ' switched back on only for slots passed to AssignObjTextProps afterwards.
        For i As Integer = 0 To UBound(myVO) - 1
            myVO(i).HasText = False
            myVO(i).DispTag = myNames(i)
        Next

        AssignObjTextProps(myVO(117), "Arial", 8, False, False, 12303291, True)

        AssignObjTextProps(myVO(0), "Arial", 14, False, False, 7829367, True, False)
        AssignObjTextProps(myVO(1), "Arial", 9, False, False, 7829367, True, False)
        ' Set after AssignObjTextProps, because that call resets both alignments to FullAuto.
        myVO(0).TextDraw.VAlign = VerAlignTypes.FullAuto

        AssignObjTextProps(myVO(112), "Arial", 9, False, False, 7829367, True, False)
        AssignObjTextProps(myVO(113), "Arial", 8, False, True, 7829367, True, False)

        AssignObjTextProps(myVO(8), "Arial", 10, False, False, 0, True, False)
        AssignObjTextProps(myVO(5), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(15), "Arial", 9, True, False, 0, True, False)
        AssignObjTextProps(myVO(25), "Arial", 9, True, False, 0, True, False)
        AssignObjTextProps(myVO(37), "Arial", 9, True, False, 0, True, False)
        AssignObjTextProps(myVO(33), "Arial", 9, True, False, 0, True, False)

        AssignObjTextProps(myVO(114), "Arial", 9, False, True, 0, False, False)
        AssignObjTextProps(myVO(115), "Arial", 8, False, True, 0, False, False)
        AssignObjTextProps(myVO(116), "Arial", 8, False, True, 0, False, False)
        AssignObjTextProps(myVO(88), "Arial", 9, True, False, 0, False, False)
        AssignObjTextProps(myVO(89), "Arial", 9, True, False, 0, False, False)
        AssignObjTextProps(myVO(90), "Arial", 8, False, False, 0, False, False)
        AssignObjTextProps(myVO(91), "Arial", 8, False, False, 0, False, False)

        AssignObjTextAlignment(myVO(25), HorAlignTypes.FullAuto, VerAlignTypes.Bot)
        AssignObjTextAlignment(myVO(15), HorAlignTypes.FullAuto, VerAlignTypes.Bot)
        AssignObjTextAlignment(myVO(37), HorAlignTypes.FullAuto, VerAlignTypes.Bot)
        AssignObjTextAlignment(myVO(114), HorAlignTypes.FullAuto, VerAlignTypes.Top)
        AssignObjTextAlignment(myVO(115), HorAlignTypes.FullAuto, VerAlignTypes.Top)
        AssignObjTextAlignment(myVO(116), HorAlignTypes.FullAuto, VerAlignTypes.Bot)
        AssignObjTextAlignment(myVO(112), HorAlignTypes.FullAuto, VerAlignTypes.Top)
        AssignObjTextAlignment(myVO(113), HorAlignTypes.FullAuto, VerAlignTypes.Bot)
        AssignObjTextAlignment(myVO(90), HorAlignTypes.Left, VerAlignTypes.Mid)
        AssignObjTextAlignment(myVO(91), HorAlignTypes.FullAuto, VerAlignTypes.Mid)
        AssignObjTextAlignment(myVO(88), HorAlignTypes.Right, VerAlignTypes.Mid)
        AssignObjTextAlignment(myVO(89), HorAlignTypes.Left, VerAlignTypes.Mid)
        AssignObjTextAlignment(myVO(101), HorAlignTypes.Left, VerAlignTypes.Mid)
        ' These alignments are applied again after the later AssignObjTextProps calls for slots 61
        ' and 49, which reset alignment to FullAuto, so the later pair is the one that lasts.
        AssignObjTextAlignment(myVO(61), HorAlignTypes.FullAuto, VerAlignTypes.Top)
        AssignObjTextAlignment(myVO(49), HorAlignTypes.FullAuto, VerAlignTypes.Top)

        AssignObjTextProps(myVO(18), "Arial", 8, False, False, 0, True)
        AssignObjTextProps(myVO(14), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(24), "Arial", 8, False, False, 0, True)
        AssignObjTextProps(myVO(23), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(36), "Arial", 9, False, False, 0, True)
        AssignObjTextProps(myVO(32), "Arial", 8, False, False, 0, True, False)
        AssignObjTextProps(myVO(31), "Arial", 9, False, False, 0, True)

        AssignObjTextProps(myVO(92), "Arial", 12, True, False, 0)
        AssignObjTextProps(myVO(95), "Arial", 12, True, False, 0)
        AssignObjTextProps(myVO(93), "Arial", 10, True, False, 0)
        AssignObjTextProps(myVO(94), "Arial", 10, True, False, 0)

        AssignObjTextProps(myVO(103), "Arial", 15, True, False, 0)
        AssignObjTextProps(myVO(104), "Arial", 15, True, False, 0)

        ' The same reset applies here: the props call for slot 101 cancels its earlier alignment,
        ' so the alignment is set again on the next line.
        AssignObjTextProps(myVO(101), "Arial", 12, True, False, 0, False, False)
        AssignObjTextAlignment(myVO(101), HorAlignTypes.Left, VerAlignTypes.Mid)
        AssignObjTextProps(myVO(102), "Arial", 8, False, False, 0, False, False)

        AssignObjTextProps(myVO(62), "Arial", 9, False, False, 0, True, False)
        AssignObjTextProps(myVO(61), "Arial", 8, False, False, 7829367, True, False)
        AssignObjTextAlignment(myVO(61), HorAlignTypes.FullAuto, VerAlignTypes.Top)

        AssignObjTextProps(myVO(50), "Arial", 9, False, False, 0, True, False)
        AssignObjTextProps(myVO(49), "Arial", 8, False, False, 7829367, True, False)
        AssignObjTextAlignment(myVO(49), HorAlignTypes.FullAuto, VerAlignTypes.Top)

        AssignObjTextProps(myVO(53), "Arial", 8, False, False, 7829367, True, False)
        AssignObjTextProps(myVO(54), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(44), "Arial", 8, False, False, 0, True, False)
        AssignObjTextProps(myVO(43), "Arial", 8, False, False, 0, True, False)

        AssignObjTextProps(myVO(45), "Arial", 10, True, True, 7829367, True, False)
        AssignObjTextProps(myVO(56), "Arial", 10, True, True, 191, True, False)

        AssignObjTextProps(myVO(67), "Arial", 9, False, False, 0, True, False)
        AssignObjTextProps(myVO(66), "Arial", 8, False, False, 7829367, True, False)

        AssignObjTextProps(myVO(81), "Arial", 9, False, False, 0, True, False)
        AssignObjTextProps(myVO(85), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(71), "Arial", 9, False, False, 0, True, False)
        AssignObjTextProps(myVO(75), "Arial", 9, False, False, 0, True, False)

        AssignObjTextProps(myVO(70), "Arial", 8, False, False, 7829367, True, False)
        AssignObjTextProps(myVO(74), "Arial", 8, False, False, 7829367, True, False)

        AssignObjTextProps(myVO(98), "Arial", 12, True, False, 0, False, False)
        AssignObjTextProps(myVO(99), "Arial", 10, False, False, 7829367, True, False)

        '''''''''''''''''''''''''''''''''''''
        'Set the arrow heads
        AssignObjArrowProps(myVO(23), ArrowHeadTypes.Triangle, True, 1, True)
        ' Dimension items get full-size filled triangle arrows.
        AssignObjArrowProps(myVO(24), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(14), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(18), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(11), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(31), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(32), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(1), ArrowHeadTypes.Triangle, True, 1, True)

        AssignObjArrowProps(myVO(8), ArrowHeadTypes.Triangle, True, 1, True)

        ' Callouts and rebar dimensions use filled triangles scaled to 0.75.
        AssignObjArrowProps(myVO(62), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(67), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(71), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(75), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(50), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(54), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(77), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(85), ArrowHeadTypes.Triangle, True, 0.75, True)

        AssignObjArrowProps(myVO(61), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(66), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(70), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(74), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(49), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(53), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(44), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(80), ArrowHeadTypes.Triangle, True, 0.75, True)
        AssignObjArrowProps(myVO(84), ArrowHeadTypes.Triangle, True, 0.75, True)

        AssignObjArrowProps(myVO(3), ArrowHeadTypes.Triangle, True, 1, True)

        AssignObjArrowProps(myVO(5), ArrowHeadTypes.Triangle, True, 1, True)

        AssignObjArrowProps(myVO(36), ArrowHeadTypes.Triangle, True, 1, True)
        AssignObjArrowProps(myVO(40), ArrowHeadTypes.Triangle, True, 1, True)

        'Assign textures
        Dim myTxt As String = cApp.AppPath & "ConcInXS.jpg"
        ' Concrete section fills share one texture file from the application folder, and
        ' AssignObjTexture records it with texturing left off.
        AssignObjTexture(myVO(4), myTxt)
        AssignObjTexture(myVO(39), myTxt)
        AssignObjTexture(myVO(22), myTxt)
        AssignObjTexture(myVO(16), myTxt)
        AssignObjTexture(myVO(30), myTxt)
        AssignObjTexture(myVO(30), myTxt)
        AssignObjTexture(myVO(30), myTxt)

        Dim myC As New sViewOptions
        Dim myO As Integer = 0
        ' Only slots made by MakeObjViewOption are Alive. Empty slots are skipped and live ones
        ' are renumbered from 1, so with slots 0, 1 and 4 alive the collection holds them at 1, 2
        ' and 3.
        For i As Integer = 0 To UBound(myVO)
            If myVO(i).Alive = True Then
                myO = myO + 1
                myC.Item(myO) = myVO(i)
            End If
        Next
        ' The layer list is generated after all items are in place, so it covers every layer name
        ' they use.
        myC.GenerateLayerList()
        cApp.ViewOptions = myC
        cApp.ViewOptionsDefault = myC.Duplicate()

    End Function
    ''' <summary>
    ''' Creates one live view option. An integer colour of -1 means the item has no line (tColor) or
    ''' no fill (FillColor). A positive line colour is converted, while 0 and other non-positive
    ''' values draw black. Print settings copy the screen ones except for the line colour.
    ''' </summary>
    Private Function MakeObjViewOption(ByRef Caption As String, ByRef ViewCode As ObjViewCategories, ByRef Visible As Boolean,
    Optional ByRef tColor As Integer = 0, Optional ByRef Layer As String = "Layer1",
    Optional ByRef LineType As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid,
    Optional ByRef LineWidth As Double = 0, Optional ByRef FillColor As Integer = 0,
    Optional ByRef Filled As Boolean = False, Optional ByRef Outlined As Boolean = True) As sViewOption
        MakeObjViewOption = New sViewOption
        MakeObjViewOption.Category = ViewCode
        MakeObjViewOption.Caption = Caption
        MakeObjViewOption.LayerName = Layer
        MakeObjViewOption.Visible = Visible

        If tColor = -1 Then
            MakeObjViewOption.HasLine = False
        Else
            MakeObjViewOption.HasLine = True
        End If
        If FillColor = -1 Then
            MakeObjViewOption.HasFill = False
        Else
            MakeObjViewOption.HasFill = True
        End If

        With MakeObjViewOption.DrawProps
            'Set Model properties
            If tColor > 0 Then
                .LineColor = ColorFromColorTypes(tColor)
            Else
                .LineColor = Color.Black
            End If
            .LineStyle = LineType
            .LineWidth = LineWidth
            .Filled = Filled
            ' The fill colour is converted even when FillColor is -1; HasFill is what records the
            ' absence of a fill.
            .FillColor1 = ColorFromColorTypes(FillColor)
            .Outlined = Outlined
            .Visible = True
        End With

        With MakeObjViewOption.PrintProps
            'Set Model properties
            Select Case tColor
                ' Only these three colour values keep their colour on print; every other line
                ' colour, including converted positive ones, prints black.
                Case 7829367, 12303291, 14540253
                    .LineColor = ColorFromColorTypes(tColor)
                Case Else
                    .LineColor = Color.Black
            End Select
            .LineStyle = LineType
            .LineWidth = LineWidth
            .Filled = Filled
            .FillColor1 = ColorFromColorTypes(FillColor)
            .Outlined = Outlined
            .Visible = True
        End With

        ' Alive marks the slot as made, and it is what InitializeViewProperties keeps when
        ' packing.
        MakeObjViewOption.Alive = True
    End Function
    ''' <summary>
    ''' Turns on text for an option and sets screen and print fonts alike. Print text colour is
    ''' always converted from 0 regardless of TextColor, and both alignments are reset to FullAuto,
    ''' so alignment calls must come after this one.
    ''' </summary>
    Private Sub AssignObjTextProps(ByRef inOpt As sViewOption,
    Optional ByRef FontName As String = "Arial", Optional ByRef TextSize As Double = 10,
    Optional ByRef IsBold As Boolean = False, Optional ByRef IsItalic As Boolean = False,
    Optional ByRef TextColor As Integer = 0, Optional ByRef IsCaps As Boolean = True, Optional ByRef IsOnlyText As Boolean = False)

        inOpt.HasText = True
        'Assign Model Text properties
        With inOpt.TextDraw : .Size = TextSize : .FontName = FontName : .Bold = IsBold
            .Italic = IsItalic : .AllCaps = IsCaps : .Color = ColorFromColorTypes(TextColor) : .Visible = True
            .VAlign = VerAlignTypes.FullAuto : .HAlign = HorAlignTypes.FullAuto

        End With

        'Assign Print properties
        With inOpt.TextPrint : .Size = TextSize : .FontName = FontName : .Bold = IsBold : .Italic = IsItalic : .AllCaps = IsCaps : .Color = ColorFromColorTypes(0)
            .VAlign = VerAlignTypes.FullAuto : .HAlign = HorAlignTypes.FullAuto
            .Visible = True
        End With
    End Sub
    ''' <summary>
    ''' Turns on arrows and gives both arrow ends the same head type, X and Y scale, fill and leader
    ''' setting.
    ''' </summary>
    Private Sub AssignObjArrowProps(ByRef inOpt As sViewOption, ByVal inArHead As ArrowHeadTypes, ByVal inFilled As Boolean, ByVal inSize As Double, ByVal inLeader As Boolean)
        inOpt.HasArrows = True
        With inOpt.Arrow1

            .HeadType = inArHead
            .ScaleX = inSize
            .ScaleY = inSize
            .Filled = inFilled
            .ShowLeader = True
            .Alive = True
        End With
        With inOpt.Arrow2
            .HeadType = inArHead
            .ScaleX = inSize
            .ScaleY = inSize
            .Filled = inFilled
            .ShowLeader = True
            .Alive = True
        End With

    End Sub
    ''' <summary>
    ''' Records the texture path while keeping texturing switched off for screen drawing.
    ''' </summary>
    Private Sub AssignObjTexture(ByRef inOpt As sViewOption, ByVal inTxtFile As String)
        inOpt.DrawProps.TextureFile = inTxtFile

        inOpt.DrawProps.Textured = False
    End Sub
    ''' <summary>
    ''' Sets the same alignment for screen and print text; it must follow AssignObjTextProps on the
    ''' same option, which resets alignment.
    ''' </summary>
    Private Sub AssignObjTextAlignment(ByRef inOpt As sViewOption, ByVal inHAlign As HorAlignTypes, ByVal inVAlign As VerAlignTypes)
        With inOpt.TextDraw
            .VAlign = inVAlign
            .HAlign = inHAlign
        End With
        With inOpt.TextPrint
            .VAlign = inVAlign
            .HAlign = inHAlign
        End With
    End Sub
End Class
