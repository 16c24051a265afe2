Option Compare Text

Imports System.Math

''' <summary>
''' The detailing model of a SAFE floor: reads "SAFEDetailingModel" into an sSDModel (or takes one
''' in memory from the host), then makes the slab, mat, footing, tendon and RC beam objects.
''' </summary>
Public Class cDetModelSAFE
    Inherits cDetailedModel

    ''' <summary>
    ''' Every other method reads this model. It holds data only after GenerateMainModelFromFile or
    ''' GenerateMainModelDirectly has filled it.
    ''' </summary>
    Private mySDModel As sSDModel

    ''' <summary>
    ''' The sub model array is built here, so the Me(DetModelTypes...) lookups in GenerateSubModels
    ''' always find an object for each of the six types.
    ''' </summary>
    Public Sub New()
        XMLTag = "SAFEDetailingModel"
        InitializeSubModels()
    End Sub

    ''' <summary>
    ''' Any one count over its limit asks for quick detailing. For example, 101 continuous beams
    ''' give True even with 10 columns and 5 slabs. Or evaluates all three counts.
    ''' </summary>
    Public Overrides Function CheckQuickDetailingNeeded() As Boolean
        Return mySDModel.ContBeams.Count > 100 Or mySDModel.Columns.Count > 50 Or mySDModel.Slabs.Count > 200
    End Function

    ''' <summary>
    ''' Reads the "SAFEDetailingModel" (or "SDModel") block of the file, then makes the derived
    ''' objects. Returns Cancelled when the user cancelled after reading.
    ''' </summary>
    Public Overrides Function GenerateMainModelFromFile(ByVal inFile As String) As FunctionResponse
        ' The current activity is kept so the log can be put back after the object counts are
        ' listed under the reading activity.
        Dim myTempAct As cActivity = cApp.ActivityLog.CurrentActivity()
        Dim myAct As cActivity = cApp.ActivityLog.AddToCurrent("Reading Source File")
        Dim myReader As New cXMLFile(inFile, OpenMode.Input)
        ' Each model block is read whole by ReadFromXML up to its own end tag. The loop stops at
        ' "/SAFEDetailingInfo" or at the end of the file.
        Do While Not myReader.EOF()
            myReader.ReadNextLine()
            Select Case myReader.TagText
                Case "SAFEDetailingModel", "SDModel"
                    mySDModel.ReadFromXML(myReader, myReader.TagTextEnd)
                Case "/SAFEDetailingInfo"
                    Exit Do
            End Select
        Loop
        myReader.CloseFile()
        myAct.ChangeStatus(FunctionResponse.OK)

        ' DoEvents lets a pending user action register before UserAction is checked. On cancel the
        ' model stays read, but no objects are made and IsGenerated is False.
        Application.DoEvents()
        If cApp.UserAction = UserResponseTypes.Cancel Then
            myAct.ChangeStatus(FunctionResponse.Cancelled)
            IsGenerated = False
            Return FunctionResponse.Cancelled
        End If

        ' The reading activity is made current so the counts appear under it. Only types with at
        ' least one object are listed.
        cApp.ActivityLog.CurrentActivity = myAct
        Dim myProps As cActivity = cApp.ActivityLog.AddToCurrent("Objects in SAFE Model", " ")
        With mySDModel
            If .Slabs.Count > 0 Then myProps.AddNew("Slab Areas", .Slabs.Count.ToString)
            If .Openings.Count > 0 Then myProps.AddNew("Openings", .Openings.Count.ToString)
            If .Beams.Count > 0 Then myProps.AddNew("Beams, RC", .Beams.Count.ToString)
            If .Columns.Count > 0 Then myProps.AddNew("Columns, RC", .Columns.Count.ToString)
            If .Walls.Count > 0 Then myProps.AddNew("Walls", .Walls.Count.ToString)
            If .RebarStrips.Count > 0 Then myProps.AddNew("Design Strips", .RebarStrips.Count.ToString)
            If .Tendons.Count > 0 Then myProps.AddNew("Tendons", .Tendons.Count.ToString)
        End With
        cApp.ActivityLog.CurrentActivity = myTempAct

        ' IsGenerated turns True only when the derived objects report OK.
        Dim myResp As FunctionResponse = GenerateAdditionalSDObjets()
        If myResp = FunctionResponse.OK Then IsGenerated = True
        Return myResp
    End Function

    ''' <summary>
    ''' The host's model is taken as given: no file is read and no counts are logged.
    ''' </summary>
    Public Overrides Function GenerateMainModelDirectly(ByVal inModel As sSDModel) As FunctionResponse
        mySDModel = inModel
        Dim myResp As FunctionResponse = GenerateAdditionalSDObjets()
        If myResp = FunctionResponse.OK Then IsGenerated = True
        Return myResp
    End Function

    ''' <summary>
    ''' The top order is assigned before the additional objects are made. The result is always OK.
    ''' </summary>
    Public Overrides Function GenerateAdditionalSDObjets() As FunctionResponse
        Dim myFunc As cActivity = cApp.ActivityLog.AddToCurrent("Generating Objects for Detailing")
        mySDModel.AssignTopOrder()
        mySDModel.GenerateAdditionalObjets()
        myFunc.ChangeStatus(FunctionResponse.OK)
        Return FunctionResponse.OK
    End Function

    Public Overrides Sub InitializeSubModels()
        ' The array runs from 0 to DetModelTypes.Tendons, so every index set below must lie in
        ' that range.
        ReDim mySubModels(DetModelTypes.Tendons)
        mySubModels(DetModelTypes.Main) = New cDetailedSubModel("Main", DetModelTypes.Main)
        mySubModels(DetModelTypes.Slabs) = New cDetSubModelSlabs("Slabs", DetModelTypes.Slabs)
        mySubModels(DetModelTypes.BeamsRC) = New cDetSubModelBeamsRC("RCBeams", DetModelTypes.BeamsRC)
        mySubModels(DetModelTypes.Mats) = New cDetSubModelMats("Mats", DetModelTypes.Mats)
        mySubModels(DetModelTypes.Footings) = New cDetSubModelFootings("Footings", DetModelTypes.Footings)
        mySubModels(DetModelTypes.Tendons) = New cDetSubModelTendons("Tendons", DetModelTypes.Tendons)
    End Sub

    ''' <summary>
    ''' Slabs before beams (a beam's parent is the slab object), then mats, footings and tendons.
    ''' </summary>
    Public Overrides Sub GenerateSubModels()
        ' This stays Nothing when the model has no slabs. Tendons and beams then get Nothing as
        ' their parent slab.
        Dim mySlab As cDetObjSlabRC = Nothing
        ' All slab outlines together become a single slab object, not one object per slab. Mats
        ' are handled the same way below.
        If mySDModel.GetSlabs().Count > 0 Then
            mySlab = New cDetObjSlabRC(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.Slab)
            mySlab.Parent = Me(DetModelTypes.Slabs)
            mySlab.MaterialType = DetMaterialTypes.RC
            mySlab.SDSlabObject = GetSlabObject(mySDModel.GetSlabs())
            Me(DetModelTypes.Slabs).DetObjects.Add(mySlab)
            Me(DetModelTypes.Slabs).IsDetailed = True
        End If

        If mySDModel.GetMats().Count > 0 Then
            Dim myMat As New cDetObjMatRC(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.Mat)
            myMat.Parent = Me(DetModelTypes.Mats)
            myMat.MaterialType = DetMaterialTypes.RC
            myMat.SDSlabObject = GetSlabObject(mySDModel.GetMats())
            Me(DetModelTypes.Mats).DetObjects.Add(myMat)
            Me(DetModelTypes.Mats).IsDetailed = True
        End If

        ' There is one footing object per footing, but only master footings are to be detailed.
        For I As Integer = 1 To mySDModel.Footings.Count
            Dim myF As New cDetObjFootingRC(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.Footing)
            With mySDModel.Footings(I)
                myF.Caption = .Caption
                myF.SequenceID = .IDName
                myF.IsMaster = .IsMaster
                myF.ToBeDetailed = .IsMaster
            End With
            myF.Parent = Me(DetModelTypes.Footings)
            myF.MaterialType = DetMaterialTypes.RC
            myF.SDSlabObject = mySDModel.Footings(I)
            Me(DetModelTypes.Footings).DetObjects.Add(myF)
        Next
        If mySDModel.Footings.Count > 0 Then Me(DetModelTypes.Footings).IsDetailed = True

        For I As Integer = 1 To mySDModel.Tendons.Count
            Dim myT As New cDetObjTendon(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.Tendon, mySlab)
            myT.Parent = Me(DetModelTypes.Tendons)
            myT.MaterialType = DetMaterialTypes.RC
            myT.SequenceID = mySDModel.Tendons(I).IDName
            ' Story 1 is the only real story that Storys reports.
            myT.StoryID = 1
            myT.SDTendonObject = mySDModel.Tendons(I)
            Me(DetModelTypes.Tendons).DetObjects.Add(myT)
        Next
        If mySDModel.Tendons.Count > 0 Then Me(DetModelTypes.Tendons).IsDetailed = True

        ' The prefix is used only when beams are not grouped. For example, a prefix "B" gives
        ' captions "B1", "B2" and so on, by loop index.
        Dim ObjCap As String = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix))
        For I As Integer = 1 To mySDModel.ContBeams.Count
            Dim myB As New cDetObjBeamRC(cAppDet.GenerateDetItemID(DetItemTypes.DetObject), MemberTypes.BeamCont, mySlab)
            With myB
                .SequenceID = mySDModel.ContBeams(I).IDName
                .StoryID = 1
                .MaterialType = DetMaterialTypes.RC
                ' When beams are grouped, non-master beams are still added but are not detailed,
                ' and they keep the model's caption.
                If cAppDet.Detailer.GroupBeams Then
                    .IsMaster = mySDModel.ContBeams(I).IsMaster
                    .ToBeDetailed = mySDModel.ContBeams(I).IsMaster
                    .Caption = mySDModel.ContBeams(I).Caption
                Else
                    .IsMaster = True
                    .ToBeDetailed = True
                    .Caption = ObjCap & I.ToString
                End If
                .Parent = Me(DetModelTypes.BeamsRC)
                ' This is set last because the setter defines the default views only when
                ' ToBeDetailed is already True, and it names those views from Caption.
                .SDBeamObject = mySDModel.ContBeams(I)
            End With
            Me(DetModelTypes.BeamsRC).DetObjects.Add(myB)
        Next
        If mySDModel.ContBeams.Count > 0 Then Me(DetModelTypes.BeamsRC).IsDetailed = True
    End Sub

    ''' <summary>
    ''' The slab system made of the outlines inOLs and every opening, waffle, column, wall, beam,
    ''' strip, tendon and grid of the model within their bounds.
    ''' </summary>
    Private Function GetSlabObject(ByVal inOLs As sSDSlabOutlines) As sSDSlabObject
        ' One box bounds all outlines. Columns, walls, beams, strips, tendons and grids are picked
        ' by this box, not by the outlines themselves.
        Dim B As New sBounds2D(0)
        For I As Integer = 1 To inOLs.Count
            inOLs(I).UpdateBounds(B)
        Next
        Dim R As New sSDSlabObject
        R.Slabs = inOLs
        ' An opening belongs to the slab or mat whose outline holds it.
        R.Openings = New sSDOpeningOutlines(0)
        For I As Integer = 1 To mySDModel.Openings.Count
            For J As Integer = 1 To inOLs.Count
                ' Exit For adds an opening at most once, even when its centroid lies in two
                ' outlines.
                If inOLs(J).MidPlane.CheckPointInside(mySDModel.Openings(I).MidPlane.Centroid) Then R.Openings.Add(mySDModel.Openings(I)) : Exit For
            Next
        Next
        ' Waffles are taken whole, with no bounds test.
        R.Waffles = mySDModel.Waffles
        R.Columns = mySDModel.GetColumns(B)
        R.Walls = mySDModel.GetWalls(B)
        R.ContBeams = mySDModel.GetContBeams(B)
        R.RebarStrips = mySDModel.GetRebarStrips(B)
        R.Tendons = mySDModel.GetTendons(B)
        R.GridSystems = mySDModel.GetGridSystems(B)
        R.IsMaster = True
        ' Bounds are computed only after every part has been assigned.
        R.ComputeBounds()
        Return R
    End Function

    Public Overrides Function UpdateForCurrentPrefs() As FunctionResponse
        ' The IDs are renamed from the current preferences before the sub models are built, so the
        ' new objects take the new sequence IDs.
        MyBase.UpdateForCurrentPrefs()
        mySDModel.AssignIDNameFromPrefs()
        GenerateSubModels()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' A SAFE floor is one story, "Base" at elevation 0; its beams and tendons are on story 1.
    ''' </summary>
    Public Overrides Function Storys() As sEDStorys
        ' Item 0 is a default story. Item 1 is "Base" at elevation 0.
        Return New sEDStorys With {.Items = {New sEDStory, New sEDStory(1, StoryName(1), StoryElevation(1), 0)}}
    End Function

    Public Overrides Function StoryElevation(ByVal inID As Integer) As Double
        ' Every ID gives 0, so the objects' bounds lie at Z = 0.
        Return 0
    End Function

    Public Overrides Function StoryName(ByVal inID As Integer) As String
        ' Every ID is named "Base".
        Return "Base"
    End Function

    Public Overrides Function GetPlanGridSystems() As sGridSystems2D
        Return mySDModel.GridSystems
    End Function

    Public Overrides Function GetPlanGridLinesAccrossLine(ByVal inLine As sLine2D) As sGridLines2D
        Return mySDModel.GridSystems.GetPlanGridLinesAccrossLine(inLine)
    End Function

    Public Overrides Function GetSDModel() As Object
        ' The model is returned as Object, so callers must cast it to sSDModel.
        Return mySDModel
    End Function

End Class
