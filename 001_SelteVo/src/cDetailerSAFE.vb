' Specializes the shared detailer workflow for slab, mat, beam and foundation models. It builds a
' cDetModelSAFE from the activation's model file and restores earlier detailing in one of two
' ways: from an in-memory previous model, or from the saved XML file. In the in-memory path, new
' slabs and beams are paired with previous ones by bounds, take over their base views and rebar
' detailing, and drawing views are then updated. In the file path, slab regions, mat regions and
' beam detailing are each read back in a fresh pass over the file. Default drawings are listed per
' active sub-model, and tag comparisons are case-insensitive under Option Compare Text.
Option Compare Text

Public Class cDetailerSAFE
    Inherits cDetailer


#Region "Application and GUI Methods"
    Public Overrides Function StartApplication() As FunctionResponse
        ' Help path, logo and view properties are set before the base start-up so it sees the
        ' specialized values.
        SpecializeApplication()
        Return MyBase.StartApplication()
    End Function
#End Region

#Region "Multi-Cycle Detailing"
    Public Overrides Function StartDetailingProcess() As FunctionResponse
        Return MyBase.StartDetailingProcess()
    End Function

    Public Overrides Function RunNewDetailing() As FunctionResponse
        Return MyBase.RunNewDetailing()
    End Function
    Public Overrides Function ReRunAndSynchronizeDetailing(inPrevMod As cDetailedModel) As FunctionResponse
        ' And evaluates both sides, and this block runs only when both the new and previous models
        ' have an active Slabs sub-model.
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Slabs) And inPrevMod.IsSubModelActive(DetModelTypes.Slabs) Then
            Dim zDNewSub As cDetailedSubModel = Globals.cAppDet.DetModel(DetModelTypes.Slabs)
            Dim zDPrevSub As cDetailedSubModel = inPrevMod(DetModelTypes.Slabs)
            ' The new sub-model takes over the previous base views: each view's DetailedObject is
            ' repointed and the view is added to the cleared new collection. The previous
            ' collection is not emptied, so both collections hold the same view objects.
            Dim zPrevBV As cDetBaseViews = zDPrevSub.BaseViews
            zDNewSub.BaseViews.Clear()
            For I As Integer = 0 To zPrevBV.Count - 1
                zPrevBV(I).DetailedObject = zDNewSub
                zDNewSub.BaseViews.Add(zPrevBV(I))
            Next I

            Dim zNumDNew As Integer = zDNewSub.DetObjects.Count
            Dim zNumDOld As Integer = zDPrevSub.DetObjects.Count
            ' With exactly one slab on each side, the two are paired directly without comparing
            ' bounds. The new slab takes the old one's IDName and base views.
            If zNumDNew = 1 And zNumDOld = 1 Then
                Dim zNSlabC As cDetObjectSlab = zDNewSub.DetObjects.Item(0)
                Dim zDSlab As cDetObjectSlab = zDPrevSub.DetObjects.Item(0)
                zNSlabC.IDName = zDSlab.IDName
                Dim zBV As cDetBaseViews = zDSlab.BaseViews
                zNSlabC.BaseViews.Clear()

                For J As Integer = 0 To zBV.Count - 1
                    zBV(J).DetailedObject = zNSlabC
                    zNSlabC.BaseViews.Add(zBV(J))
                Next
                ' Rebars must exist before SynchronizeWithPrevious copies the previous slab's
                ' detailing onto them.
                If Not zNSlabC.IsRebarGenerated Then
                    zNSlabC.GenerateRebars()
                End If
                zNSlabC.SynchronizeWithPrevious(zDSlab)
            Else
                ' Otherwise every new slab is compared with every old one and paired only when
                ' CompareTo returns 1; 3 new and 2 old slabs give 6 comparisons. When several old
                ' slabs match one new slab, each match clears and replaces its views and IDName,
                ' so the last match wins.
                For I As Integer = 0 To zNumDNew - 1
                    Dim zNSlabC As cDetObjectSlab = zDNewSub.DetObjects.Item(I)
                    Dim zNB As sBounds3D = zNSlabC.Bounds()
                    For J As Integer = 0 To zNumDOld - 1
                        Dim zDSlab As cDetObjectSlab = zDPrevSub.DetObjects.Item(J)
                        Dim zDB As sBounds3D = zDSlab.Bounds()
                        If zNB.CompareTo(zDB) = 1 Then
                            zNSlabC.IDName = zDSlab.IDName
                            Dim zBV As cDetBaseViews = zDSlab.BaseViews
                            zNSlabC.BaseViews.Clear()
                            For K As Integer = 0 To zBV.Count - 1
                                zBV(K).DetailedObject = zNSlabC
                                zNSlabC.BaseViews.Add(zBV(K))
                            Next
                            If Not zNSlabC.IsRebarGenerated Then
                                zNSlabC.GenerateRebars()
                            End If
                            zNSlabC.SynchronizeWithPrevious(zDSlab)
                        End If
                    Next
                Next
            End If
        End If
        ' Beams follow the slab pattern, but object groups are first updated from the previous
        ' sub-model. Matched beams keep their own IDName.
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.BeamsRC) And inPrevMod.IsSubModelActive(DetModelTypes.BeamsRC) Then
            Dim zDNewSub As cDetailedSubModel = Globals.cAppDet.DetModel(DetModelTypes.BeamsRC)
            Dim zDPrevSub As cDetailedSubModel = inPrevMod(DetModelTypes.BeamsRC)
            zDNewSub.UpdateObjectGroupsFromPreviousModel(zDPrevSub)
            Dim zPrevBV As cDetBaseViews = zDPrevSub.BaseViews
            zDNewSub.BaseViews.Clear()
            For I As Integer = 0 To zPrevBV.Count - 1
                zPrevBV(I).DetailedObject = zDNewSub
                zDNewSub.BaseViews.Add(zPrevBV(I))
            Next I

            Dim zNumDNew As Integer = zDNewSub.DetObjects.Count
            Dim zNumDOld As Integer = zDPrevSub.DetObjects.Count
            For I As Integer = 0 To zNumDNew - 1
                Dim zNBeam As cDetObjBeamRC = zDNewSub.DetObjects.Item(I)
                Dim zNB As sBounds3D = zNBeam.Bounds()
                For J As Integer = 0 To zNumDOld - 1
                    Dim zDBeam As cDetObjBeamRC = zDPrevSub.DetObjects.Item(J)
                    Dim zDB As sBounds3D = zDBeam.Bounds()
                    If zNB.CompareTo(zDB) = 1 Then
                        Dim zBV As cDetBaseViews = zDBeam.BaseViews
                        zNBeam.BaseViews.Clear()
                        For K As Integer = 0 To zBV.Count - 1
                            zBV(K).DetailedObject = zNBeam
                            zNBeam.BaseViews.Add(zBV(K))
                        Next
                        If Not zNBeam.IsRebarGenerated Then
                            zNBeam.GenerateRebars()
                        End If
                        zNBeam.SynchronizeWithPrevious(zDBeam)
                    End If
                Next
            Next
        End If

        ' Views are refreshed only after all re-owning and synchronizing, and that response
        ' becomes the method's result.
        Return UpdateViewsOnDrawings()
    End Function

    Public Overrides Function ReRunAndSynchronizeDetailing() As FunctionResponse
        Dim rFn As FunctionResponse = FunctionResponse.OK
        ' The activity's status reflects only UpdateViewsOnDrawings, because the synchronization
        ' response is not kept.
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

#End Region

    Public Overrides Function GenerateDetailingModel() As FunctionResponse

        Dim zAct As cActivity = Globals.cApp.ActivityLog.ActivityStart("Initializing Detailing Model")
        Globals.cApp.ActivityLog.CurrentActivity = zAct

        Dim zFile As String = Globals.cAppDet.DetActivation.GetFileNameModel
        ' No exception handling surrounds generation here, so an error from reading the model file
        ' reaches the caller. Sub-models are generated whatever the main generation returned.
        Globals.cAppDet.DetModel = New cDetModelSAFE

        Globals.cAppDet.DetModel.Caption = "SAFE Detailing Model"
        Globals.cAppDet.DetModel.IDName = Globals.cAppDet.GenerateDetItemID(DetItemTypes.Model)

        Dim rFn As FunctionResponse = Globals.cAppDet.DetModel.GenerateMainModelFromFile(zFile)
        Globals.cAppDet.DetModel.GenerateSubModels()

        zAct.ChangeStatus(rFn)
        Return rFn
    End Function

    ''' <summary>
    ''' Reads the first element whose tag matches the model tag into a new cDetModelSAFE and
    ''' connects the current model to it. OK is returned even when no such element is found.
    ''' </summary>
    Public Overrides Function ConnectDrawingsToModel() As FunctionResponse
        Dim zPrev As New cDetModelSAFE
        Dim zTag As String = Globals.cAppDet.DetActivation.GetModelXMLTag()

        Dim zMFile As New cXMLFile(Globals.cAppDet.DetActivation.PreviousDetFile, OpenMode.Input)
        Do Until zMFile.EOF()
            zMFile.ReadNextLine()
            If zMFile.TagText = zTag Then
                zPrev.ReadFromXML(zMFile, "/" & zTag)
                Exit Do
            End If
        Loop
        zMFile.CloseFile()

        Globals.cAppDet.DetModel.ConnectToPreviousModel(zPrev)
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Each sub-model that has objects reopens the previous file, so its read starts from the top.
    ''' Slab and mat regions are read as whole blocks and applied only to the first object of their
    ''' sub-model. Beams are read element by element.
    ''' </summary>
    Public Overrides Function SynchronizeOldModelWithCurrent() As FunctionResponse
        Dim rFn As FunctionResponse

        Dim zFile As String = Globals.cAppDet.DetActivation.PreviousDetFile

        Dim zMod As cDetailedSubModel = Globals.cAppDet.DetModel(DetModelTypes.Slabs)
        If zMod.DetObjects.Count > 0 Then
            Dim zFIn As New cXMLFile(zFile, OpenMode.Input)
            Dim zR As sDetailRegions
            ' Collects slab rebar regions, each tagged DetailRegionSlab, until the
            ' /DetailRegionsSlab closing tag.
            zR.ReadFromXML(zFIn, "/DetailRegionsSlab", "DetailRegionSlab")
            zFIn.CloseFile()

            ' Only the first slab object receives the regions, and it must have rebars before they
            ' are synchronized.
            Dim zOSl As cDetObjSlabRC = zMod.DetObjects.Item(0)
            If Not zOSl.IsRebarGenerated Then
                zOSl.GenerateRebars()
            End If
            zOSl.SynchoriseRebarRegions(zR)
        End If

        zMod = Globals.cAppDet.DetModel(DetModelTypes.Mats)
        If zMod.DetObjects.Count > 0 Then
            Dim zFIn As New cXMLFile(zFile, OpenMode.Input)
            Dim zR As sDetailRegionsMat
            ' Mat regions are read up to the /DetailRegionsMat closing tag and applied to the
            ' first mat object only.
            zR.ReadFromXML(zFIn, "/DetailRegionsMat")
            zFIn.CloseFile()

            Dim zOSl As cDetObjMatRC = zMod.DetObjects.Item(0)
            If Not zOSl.IsRebarGenerated Then
                zOSl.GenerateRebars()
            End If
            zOSl.SynchoriseRebarRegions(zR)
        End If

        zMod = Globals.cAppDet.DetModel(DetModelTypes.BeamsRC)
        If zMod.DetObjects.Count > 0 Then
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
    ''' Consumes one saved beam element up to its closing tag. Every master beam whose bounds give
    ''' CompareTo = 1 against an ObjectBounds line gets rebars if missing, then reads its previous
    ''' detailing from this same reader, which advances the shared file position.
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
    ''' Lists default drawings in a fixed order for GenerateNewDrawings. Cover sheet and general
    ''' notes are always listed; after them come framing plans, rebar plans, tendon layout,
    ''' sections, the footing table and beam rebar, each only if its sub-model is active. Example:
    ''' with only Slabs active, entries 1 to 6 are cover sheet, general notes, slab framing, top
    ''' bars, bottom bars and slab sections.
    ''' </summary>
    Public Overrides Function GenerateDefaultDrawings() As FunctionResponse


        Dim zNum As Integer = 0

        Dim zType() As DrawingTypes = Nothing : ReDim zType(zNum)
        Dim zCap() As String = Nothing   : ReDim zCap(zNum)
        Dim zMat() As DetMaterialTypes = Nothing  : ReDim zMat(zNum)

        AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.CoverSheet, "Cover Sheet", DetMaterialTypes.None)
        AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.GeneralNotes, "General Notes", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Slabs) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.SlabFraming, "Slab Framing Plan", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Mats) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.MatFraming, "Mat Framing Plan", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Footings) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.FootingFraming, "Footing Layout Plan", DetMaterialTypes.RC)

        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.BeamsRC) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.BeamFraming, "Beam Framing Plans", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Slabs) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.SlabPlanTop, "Slab Rebar Plan - Top Bars", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Slabs) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.SlabPlanBot, "Slab Rebar Plan - Bottom Bars", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Mats) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.MatPlanTop, "Mat Rebar Plan - Top Bars", DetMaterialTypes.RC)

        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Mats) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.MatPlanBot, "Mat Rebar Plan - Bottom Bars", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Tendons) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.TendonLayout, "Tendon Layout Plan", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Slabs) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.SlabSections, "Slab Sections", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Mats) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.MatSections, "Mat Sections", DetMaterialTypes.RC)
        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.Footings) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.FootingTable, "Footings Table", DetMaterialTypes.RC)

        If Globals.cAppDet.DetModel.IsSubModelActive(DetModelTypes.BeamsRC) Then AddToDefDrawingList(zType, zCap, zMat, DrawingTypes.BeamElevations, "Beam Rebar", DetMaterialTypes.RC)
        Return GenerateNewDrawings(zType, zCap, zMat)

    End Function

    ''' <summary>
    ''' Appends one entry after the current upper bound of all three equal-length arrays. Because
    ''' the caller starts with one slot, index 0 keeps default values.
    ''' </summary>
    Private Sub AddToDefDrawingList(ByRef inList() As DrawingTypes, ByRef inCaps() As String, ByRef inMats() As DetMaterialTypes, ByVal inType As DrawingTypes, ByVal inCap As String, ByVal inMat As DetMaterialTypes)

        Dim zNum As Integer = inList.GetUpperBound(0) + 1
        ReDim Preserve inList(zNum), inCaps(zNum), inMats(zNum)
        inList(zNum) = inType
        inCaps(zNum) = inCap
        inMats(zNum) = inMat

    End Sub
    Private Function SpecializeApplication() As Boolean
        ' AppPath is joined directly to the file names, so it must end with a path separator.
        Globals.cApp.HelpFilePath = Globals.cApp.AppPath & "SAFE2014Detailer.chm"
        Globals.cAppDet.PrefMain.Drg.Setup.LogoFile = Globals.cApp.AppPath & "SAFELogo.BMP"

        InitializeViewProperties()

    End Function
    Overrides Function InitializeViewProperties() As Boolean
        Call MyBase.InitializeViewProperties()
    End Function


End Class
