' Specializes the shared detailer workflow for models read from an analysis model file. It builds
' a cDetModelETABS from the activation's model file and reconnects it to a previously saved
' detailing file. Saved reinforced-concrete beam detailing is read back from that XML, matched to
' current beams by their bounds, and the drawing views are then refreshed. Default drawings are
' chosen from which sub-models are active, hold objects or are marked to be detailed. Option
' Compare Text makes the tag comparisons below case-insensitive.
Option Compare Text

Imports ZENLELIX.DBG

Public Class cDetailerETABS
    Inherits cDetailer

#Region "Application and GUI Methods"
    ''' <summary>
    ''' Help path, logo and view properties are set before the base start-up runs, so the base
    ''' already sees the specialized values.
    ''' </summary>
    Public Overrides Function StartApplication() As FunctionResponse
        SpecializeApplication()
        Return MyBase.StartApplication()

    End Function

#End Region

    Public Overrides Function StartDetailingProcess() As FunctionResponse
        Return MyBase.StartDetailingProcess()
    End Function

    Public Overrides Function RunNewDetailing() As FunctionResponse
        Return MyBase.RunNewDetailing()

    End Function
    Public Overrides Function ReRunAndSynchronizeDetailing() As FunctionResponse
        Dim rFn As FunctionResponse = FunctionResponse.OK
        ' The activity is made current so work logged during synchronization attaches to it. Its
        ' final status comes only from UpdateViewsOnDrawings, because the response of
        ' SynchronizeOldModelWithCurrent is not kept.
        Dim zAct As cActivity = Globals.cApp.ActivityLog.ActivityStart("Synchronizing Detailing with Current Model")
        Globals.cApp.ActivityLog.CurrentActivity = zAct

        SynchronizeOldModelWithCurrent()

        rFn = UpdateViewsOnDrawings()
        zAct.ChangeStatus(rFn)
        Return rFn
    End Function
    Public Overrides Function DisplayPreviousDrawings() As FunctionResponse
        Return MyBase.DisplayPreviousDrawings()
    End Function
    Public Overrides Function GenerateDetailingModel() As FunctionResponse
        Dim rFn As FunctionResponse
        Dim zFile As String = Globals.cAppDet.DetActivation.GetFileNameModel
        Dim zAct As cActivity = Globals.cApp.ActivityLog.ActivityStart("Initializing Detailing Model")
        Globals.cApp.ActivityLog.CurrentActivity = zAct

        Try

            ' The global model is replaced before it is filled. If generation throws, DetModel
            ' still holds this partly built model and the call reports NotOK.
            Globals.cAppDet.DetModel = New cDetModelETABS

            Globals.cAppDet.DetModel.Caption = "ETABS Detailing Model"
            Globals.cAppDet.DetModel.IDName = Globals.cAppDet.GenerateDetItemID(DetItemTypes.Model)

            rFn = Globals.cAppDet.DetModel.GenerateMainModelFromFile(zFile)
            ' Sub-models are generated whatever GenerateMainModelFromFile returned; only that
            ' response, or NotOK from the catch, reaches the activity status.
            Globals.cAppDet.DetModel.GenerateSubModels()
        Catch ex As Exception
            rFn = FunctionResponse.NotOK
        End Try

        zAct.ChangeStatus(rFn)
        Return rFn
    End Function

    ''' <summary>
    ''' Scans the previous detailing file for the first line whose tag equals the model tag, lets
    ''' the model read up to the matching closing tag, then stops. If the tag never appears, an
    ''' empty model is still connected and OK is returned. The Finally closes the file even if
    ''' reading throws.
    ''' </summary>
    Public Overrides Function ConnectDrawingsToModel() As FunctionResponse
        Dim zPrev As New cDetModelETABS
        Dim zTag As String = Globals.cAppDet.DetActivation.GetModelXMLTag()

        Dim zMFile As New cXMLFile(Globals.cAppDet.DetActivation.PreviousDetFile, OpenMode.Input)
        Try
        Do Until zMFile.EOF()
            zMFile.ReadNextLine()
            If zMFile.TagText = zTag Then
                zPrev.ReadFromXML(zMFile, "/" & zTag)
                Exit Do
            End If
        Loop
        Finally
            zMFile.CloseFile()
        End Try

        Globals.cAppDet.DetModel.ConnectToPreviousModel(zPrev)
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Runs only when the current BeamsRC sub-model has objects. Each DetObjBeamRC element in the
    ''' previous file is passed with its closing tag to ReadAndSynchronizeOldBeamWithCurrent, and
    ''' the outer scan resumes wherever that call left the reader.
    ''' </summary>
    Public Overrides Function SynchronizeOldModelWithCurrent() As FunctionResponse
        Dim rFn As FunctionResponse

        Dim zFile As String = Globals.cAppDet.DetActivation.PreviousDetFile

        If Globals.cAppDet.DetModel(DetModelTypes.BeamsRC).DetObjects.Count > 0 Then
            Dim zFIn As New cXMLFile(zFile, OpenMode.Input)
            Do Until zFIn.EOF
                zFIn.ReadNextLine()
                If zFIn.TagText = "DetObjBeamRC" Then
                    ReadAndSynchronizeOldBeamWithCurrent(zFIn, zFIn.TagTextEnd())
                End If
            Loop
            zFIn.CloseFile()
        End If
        Return rFn

    End Function

    ''' <summary>
    ''' Reads one saved beam element until its closing tag. Each ObjectBounds line becomes bounds
    ''' built from its comma-separated numbers and is compared with every master beam; a beam
    ''' matches only when CompareTo returns 1. A matched beam gets rebars if it has none, then reads
    ''' its previous detailing from the same reader, which moves the file position forward.
    ''' </summary>
    Private Function ReadAndSynchronizeOldBeamWithCurrent(ByVal inFile As cXMLFile, ByVal inEndTag As String) As FunctionResponse
        Dim zMod As cDetailedSubModel = Globals.cAppDet.DetModel(DetModelTypes.BeamsRC)
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim zTag As String = inFile.TagText
            If zTag = "ObjectBounds" Then
                Dim zBounds As New sBounds3D(inFile.AttributesDouble(","))
                For I As Integer = 0 To zMod.DetObjects.Count - 1
                    If zMod.DetObjects.Item(I).IsMaster Then
                        Dim zB2 As sBounds3D = zMod.DetObjects.Item(I).Bounds
                        If zBounds.CompareTo(zB2) = 1 Then
                            Dim zBeam As cDetObjBeamRC = zMod.DetObjects.Item(I)
                            If Not zBeam.IsRebarGenerated Then
                                zBeam.GenerateRebars()
                            End If
                            zBeam.SynchronizeWithPrevious(inFile)
                        End If
                    End If
                Next I
            ElseIf zTag = inEndTag Then
                Exit Do
            End If
        Loop
    End Function

    ''' <summary>
    ''' Fills three parallel arrays (drawing type, caption, material) for GenerateNewDrawings, and
    ''' list order becomes drawing order. Cover sheet, general notes, column layout, wall stack
    ''' layout and beam framing are always listed. The steel variant is chosen for columns by an
    ''' active sub-model and for beams by a non-empty object list. Reinforcement sheets depend on
    ''' ToBeDetailed.
    ''' </summary>
    Public Overrides Function GenerateDefaultDrawings() As FunctionResponse

        Dim zNum As Integer = 0

        Dim zType() As DrawingTypes = Nothing : ReDim zType(zNum)
        Dim zCap() As String = Nothing   : ReDim zCap(zNum)
        Dim zMat() As DetMaterialTypes = Nothing  : ReDim zMat(zNum)

        AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.CoverSheet, "Cover Sheet", DetMaterialTypes.None)
        AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.GeneralNotes, "General Notes", DetMaterialTypes.RC)

        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.ColumnsHRS) Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.ColumnFramingHRS, "Column Layout Plans", DetMaterialTypes.HRS)
        Else
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.ColumnFraming, "Column Layout Plans", DetMaterialTypes.RC)
        End If
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.WallGroup) Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.WallGroupFraming, "Wall Group Layout Plans", DetMaterialTypes.RC)
        End If
        AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.WallStackFraming, "Wall Stack Layout Plans", DetMaterialTypes.RC)

        If Globals.cAppDet.DetModel(DetModelTypes.BeamsHRS).DetObjects.Count > 0 Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.BeamFramingHRS, "Beam Framing Plans", DetMaterialTypes.HRS)
        Else
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.BeamFraming, "Beam Framing Plans", DetMaterialTypes.RC)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.BeamsRC).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.BeamElevations, "Beam Reinforcement", DetMaterialTypes.RC)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.ColumnsRC).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.ColElevations, "Column Reinforcement", DetMaterialTypes.RC)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.ColumnsHRS).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.ColEleTableHRS, "Column Elevation Table", DetMaterialTypes.HRS)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.WallGroup).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.WallGroupPlans, "Wall Group Reinforcement", DetMaterialTypes.RC)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.WallStack).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.WallStackElevations, "Wall Stack Reinforcement", DetMaterialTypes.RC)
        End If

        If Globals.cAppDet.DetModel(DetModelTypes.Frame).ToBeDetailed Then
            AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.FrameFraming, "Framing Elevations", DetMaterialTypes.HRS)
        End If


        Return GenerateNewDrawings(zType, zCap, zMat)

    End Function

    ''' <summary>
    ''' Grows all three arrays by one and writes the entry at the new last index, so the arrays must
    ''' stay equal in length. Example: after ReDim to index 0, the cover sheet lands at index 1 and
    ''' general notes at index 2. Index 0 keeps default values.
    ''' </summary>
    Private Sub AddToDefDrawingList(ByRef inList() As DrawingTypes, ByRef inCaps() As String, ByRef inMats() As DetMaterialTypes, ByVal inType As DrawingTypes, ByVal inCap As String, ByVal inMat As DetMaterialTypes)

        Dim zNum As Integer = inList.GetUpperBound(0) + 1
        ReDim Preserve inList(zNum), inCaps(zNum), inMats(zNum)
        inList(zNum) = inType
        inCaps(zNum) = inCap
        inMats(zNum) = inMat

    End Sub
    ''' <summary>
    ''' AppPath is joined directly to the file names, so it has to end with a path separator.
    ''' </summary>
    Private Function SpecializeApplication() As Boolean
        Globals.cApp.HelpFilePath = Globals.cApp.AppPath & "SAFE2014Detailer.chm"
        Globals.cAppDet.PrefMain.Drg.Setup.LogoFile = Globals.cApp.AppPath & "ETABSLogo.BMP"

        InitializeViewProperties()

    End Function
    Overrides Function InitializeViewProperties() As Boolean
        Call MyBase.InitializeViewProperties()
    End Function


End Class
