' Holds the detailing preferences as nested structures, one per area: general, units, drawing,
' members, project, tolerances and general notes. sDetailingPrefMain passes each iDetPrefStructure
' call on to the six sections built in New, and UpdateFromDetPrefSets also regenerates GenNotes.
' Each section in turn forwards to its own parts, so one call at the top refreshes the whole tree.
' Because every level is a Structure, these calls change the fields of the instance they run on; a
' copy taken earlier does not see them. XML persistence covers only the default drawing setup and
' four member types.
Option Compare Text

Public Structure sDetailingPrefMain
    Implements iDetPrefStructure
    Public Gen As sDetPrefGeneral
    Public Units As sDetPrefUnits
    Public Drg As sDetPrefDrawing
    Public Memb As sDetPrefMember
    Public Proj As sDetProjInfo
    Public Tol As sDetTolerences
    Public GenNotes As sGenNotes

    'Initialization---------------------------------------------------------------------------
    Public Sub New(inDef As Double)
        Gen = New sDetPrefGeneral(0)
        Units = New sDetPrefUnits(0)
        Drg = New sDetPrefDrawing(0)
        Memb = New sDetPrefMember(0)
        Proj = New sDetProjInfo(0)
        Tol = New sDetTolerences(0)

    End Sub

    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets

        Gen.UpdateFromDetPrefSets()
        Units.UpdateFromDetPrefSets()
        Drg.UpdateFromDetPrefSets()
        Memb.UpdateFromDetPrefSets()
        Proj.UpdateFromDetPrefSets()
        Tol.UpdateFromDetPrefSets()

        ' GenNotes is rebuilt from the model, not from the preference sets, after the six sections
        ' have been refreshed.
        GenNotes.GenerateFromModel()

    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits

        Gen.ConvertToModelUnits()
        Units.ConvertToModelUnits()
        Drg.ConvertToModelUnits()
        Memb.ConvertToModelUnits()
        Proj.ConvertToModelUnits()
        Tol.ConvertToModelUnits()

    End Sub


    Public Sub InitializeForStandards(inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards

        Gen.InitializeForStandards(inStandards)
        Units.InitializeForStandards(inStandards)
        Drg.InitializeForStandards(inStandards)
        Memb.InitializeForStandards(inStandards)
        Proj.InitializeForStandards(inStandards)
        Tol.InitializeForStandards(inStandards)
    End Sub

    ''' <summary>
    ''' Sheet margins across X (left + right) or Y (top + bottom), inches.
    ''' </summary>
    Public Function GetSafeMargin(ByVal inDir As DistDirection) As Double
        ' Any direction other than X is treated as Y. Example: MarginLeft 0.5 and MarginRight 0.75
        ' give 1.25 for X.
        If inDir = DistDirection.X Then Return Drg.Setup.MarginLeft + Drg.Setup.MarginRight
        Return Drg.Setup.MarginTop + Drg.Setup.MarginBottom
    End Function

    'Updating--------------------------------------------------------------------------------
    Public Sub UpdatePrefsAfterEdit()

        ' Only these three member types are refreshed after an edit; the other member preferences
        ' keep their values.
        Memb.BeamRC.UpdatePrefsAfterEdit()
        Memb.Slab.UpdatePrefsAfterEdit()
        Memb.Mat.UpdatePrefsAfterEdit()

    End Sub

    ''' <summary>
    ''' Writes the drawing setup as "DefDrawingSetup" and the members as "Memb" one level deeper
    ''' than inXMLTag; ReadFromXML matches these same names.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inXMLTag As String) As Boolean
        inFile.WriteNodeStart(inXMLTag, inTabs)

        Drg.Setup.WriteToXML(inFile, inTabs + 1, "DefDrawingSetup")
        Memb.WriteToXML(inFile, inTabs + 1, "Memb")

        inFile.WriteNodeEnd(inXMLTag, inTabs)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim tagString As String


        ' The drawing setup is reset to defaults before reading, so a file without a
        ' DefDrawingSetup node leaves defaults rather than the earlier values. Memb is not reset,
        ' so members missing from the file keep what they had.
        Drg.Setup = New sDODrawingSetup(0)

        ' Reads line by line until inEndTag or end of file. Each child reader gets its own closing
        ' tag through TagTextEnd so it stops at the end of its node. Tags are compared
        ' case-insensitively under Option Compare Text, and unknown tags are skipped.
        Do Until inFile.EOF
            inFile.ReadNextLine()
            tagString = inFile.TagText
            Select Case tagString
                Case "DefDrawingSetup"
                    Drg.Setup.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "Memb"
                    Memb.ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag
                    Exit Do
            End Select
        Loop

    End Function

End Structure


Public Structure sDetPrefGeneral
    Implements iDetPrefStructure

    Public DetStandards As DetStandards
    Public RebarSetName As String
    Public BarMarkStyle As String
    Public BarMarkSepMark As String
    Public BarMarkSepNos As String
    Public BarMarkSepSps As String

    'Initialization---------------------------------------------------------------------------
    Public Sub New(inDef As Double)
        DetStandards = DetStandards.ACI_315_05
        RebarSetName = "ASTM"
        BarMarkStyle = "MK-01, MK02..."
        BarMarkSepMark = "- (Dash)"
        BarMarkSepNos = ", (Comma)"
        BarMarkSepSps = "@ (At)"
    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
        'none required

    End Sub

    'Updating--------------------------------------------------------------------------------
    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
        Dim str As String


        ' Each value is fetched as text from the global cAppDet.PrefSets by its
        ' DetDimensionUnitMain key.
        BarMarkStyle = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.RebarMarkType)
        RebarSetName = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.RebarSet)
        BarMarkSepNos = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.BarMarkNumbSep)
        BarMarkSepMark = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.BarMarkMarkSep)
        BarMarkSepSps = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.BarMarkSpacingSep)

        str = cAppDet.PrefSets.GetPrefValUnitMain(DetDimensionUnitMain.DetStandard)

        ' Both the display names and the enum names are accepted, case-insensitively; only
        ' "Indian" maps to Indian, and any other text, including empty, falls back to ACI_315_05.
        Select Case str
            Case "American", "ACI_315_05"
                DetStandards = DetStandards.ACI_315_05
            Case "British", "BS_8666_05"
                DetStandards = DetStandards.BS_8666_05
            Case "Indian"
                DetStandards = DetStandards.Indian
            Case Else
                DetStandards = DetStandards.ACI_315_05
        End Select

    End Sub

    Public Sub InitializeForStandards(inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards
        'none required

    End Sub

End Structure


Public Structure sDetPrefUnits
    Implements iDetPrefStructure

    Public ModelItemUnits As sDOItemUnits
    Public DetItemUnits As sDOItemUnits
    Public UnitConvertors As sDOUnitConvertors
    Public DimFormats As sDODimDispFormat

    'Initialization---------------------------------------------------------------------------
    Public Sub New(inDef As Double)

    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
        'none required
    End Sub

    'Updating--------------------------------------------------------------------------------
    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
        ' Item units and display formats are refreshed first. The conversion factors are then
        ' computed from cAppDet.PrefMain.Units, the global preferences, rather than from this
        ' instance.
        DetItemUnits.UpdateFromPrefs()
        DimFormats.UpdateFromPrefs()
        cApp.WorkUnits.ComputeCurrentUnitConversionFactors(cAppDet.PrefMain.Units)
    End Sub

    Public Sub InitializeForStandards(inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards
        'none required
    End Sub

End Structure

Public Structure sDetPrefDrawing
    Implements iDetPrefStructure

    Public Setup As sDODrawingSetup
    Public Symbols As sDrawingSymbols
    Public ViewPlaceOpts As sDOViewPlaceOpts

    'Initialization---------------------------------------------------------------------------
    Public Sub New(inDef As Double)

        Setup = New sDODrawingSetup(0)
        Symbols = New sDrawingSymbols(0)
        ViewPlaceOpts = New sDOViewPlaceOpts(0)

    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
        'none required
    End Sub

    'Updating--------------------------------------------------------------------------------
    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
        ' Only the view placement options are read from the preference sets; Setup and Symbols are
        ' left as they are.
        ViewPlaceOpts.UpdateFromPrefs()

    End Sub

    Public Sub InitializeForStandards(inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards

        ' The value GetNetWidth returns is not stored.
        Setup.GetNetWidth()

    End Sub


End Structure

''' <summary>
''' Preferences per member type. The interface methods cover different subsets: ConvertToModelUnits
''' skips BeamHRS, ColumnHRS and FrameHRS, UpdateFromDetPrefSets skips only BeamHRS, and
''' InitializeForStandards touches only Slab and BeamRC.
''' </summary>
Public Structure sDetPrefMember
    Implements iDetPrefStructure

    ''' <summary>
    ''' Only Slab, BeamRC, Footing and Mat are saved and read below.
    ''' </summary>
    Public Slab As sDOPrefSlab
    Public BeamRC As sDOPrefBeam
    Public ColumnRC As sDOPrefColumn
    Public BeamHRS As sDOPrefBeamHRS
    Public ColumnHRS As sDOPrefColHRS
    Public WallGroup As sDOPrefWall
    Public WallStack As sDOPrefWall
    Public FrameHRS As sDOPrefFrameHRS
    Public Footing As sDOPrefFooting
    Public Mat As sDOPrefMat

    'Initialization---------------------------------------------------------------------------
    Public Sub New(inDef As Double)

    End Sub


    ''' <summary>
    ''' Packs the default scales into slots 1 to 4 of an array sized 0..10 in a fixed order: Slab,
    ''' BeamRC, Mat, Footing. Slots 0 and 5 to 10 keep default values. SetDefObjScales reads the
    ''' same slots, so the two orders must match.
    ''' </summary>
    Public Function GetDefObjScales() As sDODefObjScales
        Dim scales As sDODefObjScales
        Dim total As Integer = 10

        ReDim scales.Items(total)
        scales.Items(1) = Slab.DefScales
        scales.Items(2) = BeamRC.DefScales
        scales.Items(3) = Mat.DefScales
        scales.Items(4) = Footing.DefScales

        GetDefObjScales = scales

    End Function

    Public Sub SetDefObjScales(inObj As sDODefObjScales)

        ' Nothing is applied unless inObj.Count is at least 10, and then only slots 1 to 4 are
        ' copied back.
        If inObj.Count >= 10 Then
            Slab.DefScales = inObj.Items(1)
            BeamRC.DefScales = inObj.Items(2)
            Mat.DefScales = inObj.Items(3)
            Footing.DefScales = inObj.Items(4)
        End If

    End Sub

    Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
        Slab.ConvertToModelUnits()
        BeamRC.ConvertToModelUnits()
        ColumnRC.ConvertToModelUnits()
        WallGroup.ConvertToModelUnits()
        WallStack.ConvertToModelUnits()
        Footing.ConvertToModelUnits()
        Mat.ConvertToModelUnits()
    End Sub

    'Updating--------------------------------------------------------------------------------
    Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
        Slab.UpdateFromPrefs()
        BeamRC.UpdateFromPrefs()
        ColumnRC.UpdateFromPrefs()
        WallGroup.UpdateFromPrefs()
        WallStack.UpdateFromPrefs()
        ColumnHRS.UpdateFromPrefs()
        FrameHRS.UpdateFromPrefs()
        Footing.UpdateFromPrefs()
        Mat.UpdateFromPrefs()
    End Sub

    Public Sub InitializeForStandards(inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards
        Slab.InitialzeForStandards(inStandards)
        BeamRC.InitialzeForStandards(inStandards)
    End Sub


    ''' <summary>
    ''' The tag names written here must match the Case labels in ReadFromXML for a saved file to
    ''' load back.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inXMLTag As String) As Boolean

        inFile.WriteNodeStart(inXMLTag, inTabs)

        Slab.WriteToXML(inFile, inTabs + 1, "Slab")
        BeamRC.WriteToXML(inFile, inTabs + 1, "BeamRC")
        Footing.WriteToXML(inFile, inTabs + 1, "Footing")
        Mat.WriteToXML(inFile, inTabs + 1, "Mat")

        inFile.WriteNodeEnd(inXMLTag, inTabs)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim tagString As String

        ' Same read loop as sDetailingPrefMain.ReadFromXML; members without a node in the file
        ' keep their current values.
        Do Until inFile.EOF


            inFile.ReadNextLine()
            tagString = inFile.TagText

            Select Case tagString
                Case "Slab"
                    Slab.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "BeamRC"
                    BeamRC.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "Footing"
                    Footing.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "Mat"
                    Mat.ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag
                    Exit Do
            End Select
        Loop

    End Function


End Structure
