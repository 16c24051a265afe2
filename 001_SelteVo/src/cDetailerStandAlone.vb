''' <summary>
''' Runs the detailer on an empty user model without an analysis model file. Start-up sets help and
''' logo paths, loads preferences and goes straight into a detailing cycle. That cycle picks the
''' concrete design code from the chosen detailing standard, applies preferences in a fixed order,
''' adds one blank sheet and opens the main window.
''' </summary>
Public Class cDetailerStandAlone
    Inherits cDetailer
#Region "Application and GUI Methods"
    Public Overrides Function StartApplication() As FunctionResponse
        SpecializeApplication()
        Globals.cAppDet.DetActivation.InitialzePreferences()
        ' This class's StartDetailingProcess is called here instead of the base StartApplication.
        Return StartDetailingProcess()
    End Function
#End Region

#Region "Run Detailing Cycle Methods"
    Public Overrides Function StartDetailingProcess() As FunctionResponse
        Globals.cAppDet.DetActivation.ProgName = "Detailer"
        Globals.cAppDet.DetModel = New cDetModelUser()
        ' Any standard other than the three listed falls back to the same code object as
        ' ACI_315_05.
        Select Case Globals.cAppDet.DetActivation.DetStandards
            Case DetStandards.ACI_315_05
                cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(4.0, 60.0, 40.0)
            Case DetStandards.BS_8666_05
                cApp.DesignCodeRC = New cDsnCodeConcRC_BS_97(40.0, 60.0, 40.0)
            Case DetStandards.Indian
                cApp.DesignCodeRC = New cDsnCodeConcRC_IS_456_2000(40.0, 60.0, 40.0)
            Case Else
                cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(4.0, 60.0, 40.0)
        End Select

        ' Preferences are merged from the sets and converted to model units before the model is
        ' updated, so the model sees converted values.
        Globals.cAppDet.PrefMain.UpdateFromDetPrefSets()
        Globals.cAppDet.PrefMain.ConvertToModelUnits()
        Globals.cAppDet.DetModel.UpdateForCurrentPrefs()
        ' The response from generating drawings is returned, and the response from showing the
        ' window is discarded.
        Dim rFn As FunctionResponse = GenerateDefaultDrawings
        ShowDrawings()
        Return rFn
    End Function

    Public Overrides Function GenerateDefaultDrawings() As FunctionResponse

        ' A single drawing named Sheet1, using the current sheet setup, is added under an empty
        ' key.
        Dim DefaultDrawing As cDrawing = New cDrawing("Sheet1", Globals.cAppDet.PrefMain.Drg.Setup)
        Globals.cAppDet.Drawings.Add(DefaultDrawing, "")
        Return FunctionResponse.OK
    End Function


    Private Sub AddToDefDrawingList(ByRef inList() As DrawingTypes, ByRef inCaps() As String, ByRef inMats() As DetMaterialTypes,
                            ByVal inType As DrawingTypes, ByVal inCap As String, ByVal inMat As DetMaterialTypes)
        Dim zNum As Integer = inList.GetUpperBound(0) + 1
        ReDim Preserve inList(zNum), inCaps(zNum), inMats(zNum)
        inList(zNum) = inType
        inCaps(zNum) = inCap
        inMats(zNum) = inMat
    End Sub
    Public Overrides Function ShowDrawings() As FunctionResponse
        Return fDetMain.ShowMainWindow()
    End Function
    Private Function SpecializeApplication() As Boolean
        Globals.cApp.HelpFilePath = Globals.cApp.AppPath & "SAFE2014Detailer.chm"
        Globals.cAppDet.PrefMain.Drg.Setup.LogoFile = Globals.cApp.AppPath & "SAFELogo.BMP"
        InitializeViewProperties()
    End Function
    Overrides Function InitializeViewProperties() As Boolean
        Call MyBase.InitializeViewProperties()
    End Function
#End Region


End Class
