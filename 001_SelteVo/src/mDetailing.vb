' Starts the detailing program: Main fills the shared cApp settings, reads an activation block
' from the model file named on the command line into cAppDet.DetActivation, then
' InitializeDetailer picks a detailer from its ProgName and starts it. sDetAppActivation holds
' that block; ReadFromXML fills it and derives the detailing standard, rebar set and DetAvailable
' from the design codes, and its file-name helpers build sibling paths from the model path and
' ProgName. sDetAppClosing and sRevison write small nodes through cXMLFile. Option Compare Text
' makes every = and Select Case string test in this file case-insensitive, including tag matching.
Option Compare Text
Imports System.IO
Imports SelteVo.cRebarSet
Imports System.Windows.Forms
Module mDetailing

    ''' <summary>
    ''' InitializeApplication must come first because it resets DetActivation to defaults, which
    ''' would overwrite anything read before it. A failed initialization or an unopenable model file
    ''' ends Main before any detailer is created.
    ''' </summary>
    Sub Main()
        Dim fileName As String = ""
        Dim InArgs() As String
        cApp.ForRelease = True
        If InitializeApplication() = FunctionResponse.NotOK Then
            Exit Sub
        End If
        InArgs = GetCommandLineArgs()
        If InArgs IsNot Nothing Then
            ' Arguments are split on "|", so the model path is the text after the first bar; for a
            ' command line "x|Slab.csx" the array is ("x", "Slab.csx") and fileName becomes
            ' "Slab.csx". With no bar the upper bound is 0 and fileName stays empty.
            If InArgs.GetUpperBound(0) > 0 Then
                fileName = InArgs(1)
            End If
        End If
        If fileName = "" Then
            fileName = "D:\Golden Gate\ZENLELIXDetailer\ZENLELIXDetailer System 06\ZENLELIXDetailer 2006\Examples\SAFE\Others\Mat Footint Test.csx"
        End If
        If fileName <> "" Then
            Dim inFile As New cXMLFile(fileName, OpenMode.Input)
            If inFile.IsFileOpen = True Then
                ' Reads the activation fields up to their closing tag, replacing the defaults from
                ' InitializeApplication. GetFileNameModel is assigned afterwards so the path
                ' actually opened replaces any SourceFileName read from the file, and the backup,
                ' drawing and message names are built beside it.
                cAppDet.DetActivation.ReadFromXML(inFile, "/ZENLELIXDetAppActivation")
                inFile.CloseFile()
                cAppDet.DetActivation.GetFileNameModel = fileName
            Else
                cApp.HandleException(Nothing, "mDetailing.SubMain", "Could not Open the Model File. ZENLELIXDetailer will Exit.", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
                Exit Sub
            End If
        Else
            cAppDet.DetActivation = New sDetAppActivation(0)
        End If
        InitializeDetailer()
    End Sub

    ''' <summary>
    ''' Command() gives the argument text without the program name; splitting on "|" rather than
    ''' spaces keeps paths with spaces whole. An empty command line still yields a one-element array
    ''' holding an empty string.
    ''' </summary>
    Private Function GetCommandLineArgs() As String()

        Dim args() As String
        Dim separator As String
        Dim InLine As String
        separator = "|"
        InLine = Command()
        args = InLine.Split(separator.ToCharArray)
        Return args

    End Function

    ''' <summary>
    ''' Sets the shared cApp state in dependency order: CurrentApp first, then paths, then the error
    ''' messages and work units loaded from files under those paths. Any exception is logged as
    ''' fatal and becomes NotOK, which makes Main exit.
    ''' </summary>
    Friend Function InitializeApplication() As FunctionResponse
        Try
            cApp.CurrentApp = New cAppDet
            cApp.Tol.DoubleDigits = 5

            cApp.CurrentTextSizeInInch = 0.15
            cApp.LocalLanguage = LocalLanguages.English
            cApp.UserInterfaceLevel = UserInterfaceLevels.Advance
            cApp.UserInterfaceStyle = UserInterfaceStyle.XP
            cApp.AppPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase
            cApp.TempPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase

            cApp.ResurcePath = cApp.AppPath & "Resources\"
            cApp.ImagesPath = cApp.ResurcePath & "General\Images"
            cApp.HelpFilePath = cApp.AppPath & "SAFE2014Detailer.chm"
            cApp.OutputDevice = OutputDevices.GDIPlus
            '
            cApp.TempPath = System.IO.Path.GetTempPath
            cApp.PrintDocDrg = New Printing.PrintDocument
            cApp.PrintDocRpt = New Printing.PrintDocument
            cApp.PrintDocView = New Printing.PrintDocument


            'Below are the essential ones. 
            Dim FName As String
            FName = cAppDet.GetPathPrefixMessageFile & "ErrroMessages.FCTM"
            cApp.ErrorMessages.OpenFromXML(FName)
            '*************Now Initialize WorkUnits
            FName = cApp.ResurcePath & "General\WorkUnits.ssf"
            cApp.WorkUnits = New cWorkUnitsZENLELIX
            cApp.WorkUnits.InitializeFromFile(FName, WorkUnitTypes.US)
            cApp.CurrentUnitsType = WorkUnitTypes.US
            ' These defaults (ProgName "SAFE", RebarSet "ASTM", DataBaseUnits 3) stay in force
            ' unless an activation block is read later.
            cAppDet.DetActivation = New sDetAppActivation(0.0)
        Catch ex As Exception
            ' The exception's message text only picks which source tag and user message are
            ' logged; both paths are fatal and return NotOK.
            If ex.Message = "Resource Files Not Found." Then
                cApp.HandleException(ex, "mDetailing.MissingResources", "Resource Files Could not be opened. ZENLELIXDetailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            Else
                cApp.HandleException(ex, "mDetailing.InitializeApplication", "Could not Initialize the Program. ZENLELIXDetailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            End If
            Return FunctionResponse.NotOK
        End Try
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Because of Option Compare Text, "safe" or "Safe" also selects cDetailerSAFE; "Detailer", any
    ''' other name and an unset ProgName all get cDetailerStandAlone.
    ''' </summary>
    Friend Function InitializeDetailer() As FunctionResponse

        Select Case cAppDet.DetActivation.ProgName
            Case Is = "SAFE"
                cAppDet.Detailer = New cDetailerSAFE
            Case Is = "ETABS"
                cAppDet.Detailer = New cDetailerETABS
            Case Is = "Detailer"
                cAppDet.Detailer = New cDetailerStandAlone
            Case Else
                cAppDet.Detailer = New cDetailerStandAlone
        End Select
        ' This Starts the Main Form application. 
        Try
            ' Exceptions raised anywhere inside StartApplication are caught here and logged with
            ' the same two messages as InitializeApplication.
            cAppDet.Detailer.StartApplication()
        Catch ex As Exception
            If ex.Message = "Resource Files Not Found." Then
                cApp.HandleException(ex, "mDetailing.MissingResources", "Resource Files Could not be opened. ZENLELIXDetailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            Else
                cApp.HandleException(ex, "mDetailing.InitializeApplication", "Could not Initialize the Program. ZENLELIXDetailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            End If
            Return FunctionResponse.NotOK
        End Try
        Return FunctionResponse.OK

    End Function

End Module
'!	<summary>	
'!		Structure retrieved from the model file on request at Startup	
'!	</summary>	
Public Structure sDetAppActivation

    ' *********************
    ' * Definition For Target RALDAREN File when called from ETAB or SAFE
    ' *******************

    '     --Model_File_Name                 "SAMPLE-ETABS-3D.EDB"                   --  Name of the input model file with out the path. 
    ' No longer in INput File. Determined by INput MOdel File Name .cedb ".cesdb"
    '  --Target_Version                  "6.20 V2"                               --  Target version of ETABS/SAFE.
    Public ProgName As String 'Target_Version \ then add string 'ETABS'
    Public ProgVersion As String 'Target_Version \ add blank to the end
    ''' <summary>
    ''' ReadFromXML never sets this field: the tag of the same name is stored in DateStamp, and
    ''' WriteToXML writes DateStamp under both tag names.
    ''' </summary>
    Public RALDARENFileStamp As String '  Target_Version \ parse last 2 chars, 0 and blank 
    Public DateStamp As String
    ' --Design_Codes                    "ACI 318-99"                            --  Design code under which the analysis was performed
    ' --Units                           "US with E and KIPs"                    --  Defines the units used in the model file and in this file
    ' --Working_File                    "SAMPLE-ETABS-3D.EL1"                   --  Name of saved file with no extension where the results could be stored
    Public RunPurpose As String

    ' Message will be read from the Model File /MDB File by the API 
    Public StartDetailing As Boolean

    ' New Data For Detailing. To be used for units setting. 
    Public DataBaseUnits As Integer
    ' Using data base Units as a start.
    Public PresentUnits As Integer

    ' New data for detailing.
    Public DetStandards As DetStandards 'Detemined from the program. ACI, European, BS - determined from RALDAREN Model
    Public DesignCodes As String 'Design Codes string returns in the same way as tHE Target VErsion
    Public DesignUnits As String ' Returned from Version
    ''' <summary>
    ''' Derived from DesignCodes at the end of ReadFromXML and handed to
    ''' cApp.RebarSet.ChangeRebarSet by InitialzePreferences.
    ''' </summary>
    Public RebarSet As String
    Public DetDesignCodeCap As String
    ''' <summary>
    ''' Recomputed after reading: true exactly when PreviousDetFile is non-empty, so a DetAvailable
    ''' tag in the file has no lasting effect.
    ''' </summary>
    Public DetAvailable As Boolean
    Public DetCurrent As Boolean
    Public ReturnMessage As String
    Public PreviousDetFile As String
    Public CurrentDetFile As String
    Public Tag As String
    Public XMLTag As String
    ''' <summary>
    ''' Model path reached through GetFileNameModel; every path helper below derives from it.
    ''' </summary>
    Private SourceFileName As String

    ''' <summary>
    ''' Visual Basic structures cannot declare a parameterless constructor, so this takes a value it
    ''' does not use. Fields not assigned here keep zero or Nothing, for example DesignCodes and
    ''' ProgVersion.
    ''' </summary>
    Public Sub New(ByVal inDefault As Double)

        Me.RunPurpose = "Detailing"
        Me.ProgName = "SAFE"
        Me.RebarSet = "ASTM"
        Me.DetStandards = DetStandards.ACI_315_05
        Me.PreviousDetFile = ""
        Me.DataBaseUnits = 3
        Me.DetAvailable = False

    End Sub

    ''' <summary>
    ''' Reads tag/value lines until end of file, inEndTag or the structure's own closing tag,
    ''' skipping tags without a case. Afterwards it derives DetStandards, RebarSet and DetAvailable
    ''' from what was read, replacing earlier values.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Me.RunPurpose = "Detailing"
        Do Until inFile.EOF = True
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case Is = "ProgName"
                    Me.ProgName = inFile.ValString
                Case Is = "ProgVersion"
                    Me.ProgVersion = inFile.ValString
                ' The RALDARENFileStamp tag is stored in DateStamp; when both tags appear, the
                ' later one wins.
                Case Is = "RALDARENFileStamp"
                    Me.DateStamp = inFile.ValString
                Case Is = "DateStamp"
                    Me.DateStamp = inFile.ValString
                Case Is = "SourceFileName"
                    Me.SourceFileName = inFile.ValString
                Case Is = "StartDetailing"

                    ' No LOnger in Input File. DetAvailable Determined From DetailingPrefFile test
                    Me.StartDetailing = inFile.ValBool
                Case Is = "DataBaseUnits"
                    Me.DataBaseUnits = inFile.ValInteger
                Case Is = "PresentUnits"
                    Me.PresentUnits = inFile.ValInteger
                Case Is = "DesignCodes"
                    Me.DesignCodes = inFile.ValString
                Case Is = "DetAvailable"
                    Me.DetAvailable = inFile.ValBool
                Case Is = "DesignUnits"
                    Me.DesignUnits = inFile.ValString
                Case Is = "DetDesignCodeCap"
                    Me.DetDesignCodeCap = inFile.ValString
                Case Is = "DetCurrent"
                    Me.DetCurrent = inFile.ValBool
                Case Is = "ReturnMessage"
                    Me.ReturnMessage = inFile.ValString
                Case Is = "PreviousDetFile"
                    Me.PreviousDetFile = inFile.ValString
                Case Is = "Tag"
                    Me.Tag = inFile.ValString
                ' Cases are tried in order, so an end tag equal to a field tag above would be read
                ' as that field and not end the loop.
                Case Is = inEndTag
                    Exit Do
                Case Is = "/ZENLELIXDetAppActivation"
                    Exit Do
            End Select
        Loop
        ' Under Visual Basic's = a Nothing string equals "", so a file with no DesignCodes tag
        ' also gets "ACI".
        If Me.DesignCodes = "" Then
            'Default When No Type is Specified is ACI
            Me.DesignCodes = "ACI"
        End If
        ' IndexOf is case-sensitive and not governed by Option Compare Text. The first matching
        ' group wins and codes matching none keep ACI_315_05: "BS 8110-97" gives BS_8666_05, "IS
        ' 456-2000" gives Indian, "CSA A23.3-04" gives ACI_315_05.
        Me.DetStandards = DetStandards.ACI_315_05
        If (Me.DesignCodes.IndexOf("ACI") >= 0) Or (Me.DesignCodes.IndexOf("RDF") >= 0) _
            Or (Me.DesignCodes.IndexOf("UBC") >= 0) Or (Me.DesignCodes.IndexOf("NZS") >= 0) Or (Me.DesignCodes.IndexOf("CSA") >= 0) Then
            Me.DetStandards = DetStandards.ACI_315_05
        ElseIf (Me.DesignCodes.IndexOf("BS") >= 0) Or (Me.DesignCodes.IndexOf("EURO") >= 0) Then
            Me.DetStandards = DetStandards.BS_8666_05
        ElseIf (Me.DesignCodes.IndexOf("IS") >= 0) Then
            Me.DetStandards = DetStandards.Indian
        End If
        ' Rebar set uses a separate test: "NZS 3101-06" gets the ACI_315_05 standard above but
        ' Metric_1 here, since only ACI and UBC map to ASTM and only CSA to Metric_3.
        If (Me.DesignCodes.IndexOf("ACI") >= 0) Or (Me.DesignCodes.IndexOf("UBC") >= 0) Then
            'ACI or UBC
            Me.RebarSet = "ASTM"
        ElseIf (Me.DesignCodes.IndexOf("CSA") >= 0) Then
            Me.RebarSet = "Metric_3"
        Else
            'BS or Indian
            Me.RebarSet = "Metric_1"
        End If

        If Me.RebarSet = "" Then Me.RebarSet = "ASTM"
        If Me.PreviousDetFile <> "" Then
            DetAvailable = True
        Else
            DetAvailable = False
        End If

    End Function
    ''' <summary>
    ''' Builds detailing preferences from DataBaseUnits and RebarSet as set by ReadFromXML or the
    ''' constructor. Unit codes and formats are assigned before the conversion factors are computed,
    ''' and PrefSets is created and loaded before UpdateFromDetPrefSets runs.
    ''' </summary>
    Public Function InitialzePreferences() As FunctionResponse

        cApp.WorkUnits.PresentUnits = Me.DataBaseUnits
        cAppDet.DrgScales = New sDODrawingScalesList(0.0)
        cAppDet.DrgSizes = New sDODrawingSizesList(0.0)
        cAppDet.PrefMain = New sDetailingPrefMain(0.0)
        ' Model item units always get code 3, while detailing units follow PresentUnits, just set
        ' from DataBaseUnits.
        cApp.WorkUnits.AssignUnitCodes(cAppDet.PrefMain.Units.ModelItemUnits, 3)
        cApp.WorkUnits.AssignUnitCodes(cAppDet.PrefMain.Units.DetItemUnits, cApp.WorkUnits.PresentUnits)
        cApp.WorkUnits.InitializeDimFormats(cAppDet.PrefMain.Units.DimFormats)
        cApp.WorkUnits.ComputeCurrentUnitConversionFactors(cAppDet.PrefMain.Units)
        'now Initialize the detailing Rebar set.
        cApp.RebarSet.ChangeRebarSet(RebarSet)
        'Now Initialize the Standards for Detailing.
        cAppDet.DrgScales.InitializeForUnits(Me.DataBaseUnits)
        ' Copied after InitializeForUnits so the ID belongs to the scales prepared for
        ' DataBaseUnits.
        cAppDet.PrefMain.Drg.Setup.DrgScalesID = cAppDet.DrgScales.ScalesID
        cAppDet.DrgSizes.InitializeForUnits(Me.DataBaseUnits)
        cAppDet.PrefSets = New cDetailingPrefSets
        cAppDet.PrefSets.InitializeFromSystemFiles(Me)
        cAppDet.PrefMain.UpdateFromDetPrefSets()
        cAppDet.PrefMain.Drg.Setup.LogoFile = "Company Logo.jpg"
    End Function
    ''' <summary>
    ''' Writes a subset of fields, children one tab deeper than the node. StartDetailing,
    ''' DetAvailable, DetCurrent, ReturnMessage, Tag and RebarSet are not written; on reading back,
    ''' DetAvailable and RebarSet are derived again from PreviousDetFile and DesignCodes.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean

        inFile.WriteNodeStart("ZENLELIXDetAppActivation", inTabs)
        inFile.WriteValueLine("ProgName", ProgName, inTabs + 1)
        inFile.WriteValueLine("ProgVersion", ProgVersion, inTabs + 1)
        inFile.WriteValueLine("RALDARENFileStamp", DateStamp, inTabs + 1)
        inFile.WriteValueLine("DateStamp", DateStamp, inTabs + 1)
        inFile.WriteValueLine("SourceFileName", SourceFileName, inTabs + 1)
        inFile.WriteValueLine("DataBaseUnits", DataBaseUnits, inTabs + 1)
        inFile.WriteValueLine("PresentUnits", PresentUnits, inTabs + 1)
        inFile.WriteValueLine("DesignCodes", DesignCodes, inTabs + 1)
        inFile.WriteValueLine("PreviousDetFile", PreviousDetFile, inTabs + 1)
        inFile.WriteValueLine("DesignUnits", DesignUnits, inTabs + 1)
        inFile.WriteValueLine("DetDesignCodeCap", DetDesignCodeCap, inTabs + 1)
        inFile.WriteNodeEnd("ZENLELIXDetAppActivation", inTabs)

    End Function

    ''' <summary>
    ''' Maps a standard caption to the enum case-insensitively; the first two cases each accept two
    ''' spellings, and any unknown or empty caption gives ACI_315_05.
    ''' </summary>
    Public Function GetDetStandards(ByVal inCap As String) As DetStandards
        Select Case inCap
            Case Is = "ACI_315_05", "ACI-305-05"
                Return DetStandards.ACI_315_05
            Case Is = "BS_8666_05", "BS-8666-05"
                Return DetStandards.BS_8666_05
            Case Is = "European"
                Return DetStandards.European
            Case Is = "Indian"
                Return DetStandards.Indian
            Case Else
                Return DetStandards.ACI_315_05
        End Select
    End Function
    Public Function FormCaption() As String
        Select Case Me.ProgName
            Case Is = "ETABS"
                Return " ZENLELIXDetailer - ETABS"
            Case Is = "SAFE"
                Return " ZENLELIXDetailer - SAFE"
            Case Else
                Return " ZENLELIXDetailer"

        End Select
    End Function
    ''' <summary>
    ''' Names the root node that CompareWithPreviousDetailing looks up; for any other ProgName no
    ''' case matches and the function returns Nothing.
    ''' </summary>
    Public Function GetModelXMLTag() As String
        Select Case Me.ProgName
            Case Is = "ETABS"
                Return "ETABSDetailingModel" 'Request Names With No Spaces
            Case Is = "SAFE"
                Return "SAFEDetailingModel" 'Request Names With No Spaces
        End Select

    End Function
    Public Property GetFileNameModel() As String
        Get
            Return Me.SourceFileName
        End Get
        Set(value As String)
            SourceFileName = value
        End Set
    End Property
    ''' <summary>
    ''' For a model path "C:\Models\Slab.csx" this returns "Slab"; an empty model path returns
    ''' Nothing.
    ''' </summary>
    Public Function GetFileNameWOPathAndExt() As String
        Dim InValue As String
        Dim FName As String
        InValue = System.IO.Path.GetFileName(GetFileNameModel) 'This Returns File Name with Extension
        If InValue <> "" Then
            FName = System.IO.Path.GetFileNameWithoutExtension(InValue) 'Returns FileName only. 
            Return FName
        End If
    End Function
    ''' <summary>
    ''' For "C:\Models\Slab.csx" this returns "C:\Models" with no trailing separator, which is why
    ''' callers insert "\"; an empty model path returns Nothing.
    ''' </summary>
    Public Function GetFilePath() As String
        Dim FilePath As String
        If GetFileNameModel <> "" Then
            FilePath = IO.Path.GetDirectoryName(GetFileNameModel)
            Return FilePath
        End If
    End Function
    ''' <summary>
    ''' A SAFE model "C:\Models\Slab.csx" gives "C:\Models\Slab.csbk", an ETABS one ".cebk"; other
    ''' ProgName values return Nothing. The drawing and return-message helpers below follow the same
    ''' pattern with their own extensions.
    ''' </summary>
    Public Function GetFileNameBackup() As String
        Dim FilePath As String
        Dim FileName As String
        FilePath = GetFilePath()
        FileName = GetFileNameWOPathAndExt()
        Select Case Me.ProgName
            Case Is = "ETABS"
                Return FilePath & "\" & FileName & ".cebk"
            Case Is = "SAFE"
                Return FilePath & "\" & FileName & ".csbk"
        End Select

    End Function
    Public Function GetFileNameDrawings() As String
        Dim FilePath As String
        Dim FileName As String
        FilePath = GetFilePath()
        FileName = GetFileNameWOPathAndExt()
        Select Case Me.ProgName
            Case Is = "ETABS"
                Return FilePath & "\" & FileName & ".cedb"
            Case Is = "SAFE"
                Return FilePath & "\" & FileName & ".csdb"
        End Select
    End Function
    Public Function GetFileNameReturnMessage() As String
        Dim FilePath As String
        Dim FileName As String
        FilePath = GetFilePath()
        FileName = GetFileNameWOPathAndExt()
        Select Case Me.ProgName
            Case Is = "ETABS"
                Return FilePath & "\" & FileName & ".cedo"
            Case Is = "SAFE"
                Return FilePath & "\" & FileName & ".csdo"
        End Select
    End Function

    Public Function GetFileNameRebarCage() As String
        Return cApp.TempPath & "\" & "RebarCage.rbc"
    End Function
    ''' <summary>
    ''' Keeps only the file name of inOldFile and prefixes the model name: "D:\Pics\logo.jpg" with
    ''' model "C:\Models\Slab.csx" gives "C:\Models\Slab-logo.jpg". With no model path the folder
    ''' falls back to cApp.AppPath and the name to "Temp1".
    ''' </summary>
    Public Function GetFileNameImage(ByVal inOldFile As String) As String
        Dim FName As String
        Dim FilePath As String
        Dim FileName As String
        FName = System.IO.Path.GetFileName(inOldFile)
        FilePath = GetFilePath()
        FileName = GetFileNameWOPathAndExt()
        If FilePath = "" Then FilePath = cApp.AppPath
        If FileName = "" Then FileName = "Temp1"
        Return FilePath & "\" & FileName & "-" & FName
    End Function

    ''' <summary>
    ''' Loads the root named by GetModelXMLTag from the current model file (as m_OldMod) and the
    ''' backup (as m_NewMod) and compares them. Modified sets DetCurrent False, any other code sets
    ''' it True, and any exception while loading or comparing sets False with the re-run message.
    ''' </summary>
    Public Function CompareWithPreviousDetailing() As String
        Dim CurrentFile As String = Me.GetFileNameModel()
        Dim BakFile As String = Me.GetFileNameBackup
        Dim m_ModelTag As String
        Dim CompMessage As String
        m_ModelTag = Me.GetModelXMLTag
        Try
            Dim m_OldMod As New sXMLRoot(CurrentFile, m_ModelTag)
            Dim m_NewMod As New sXMLRoot(BakFile, m_ModelTag)
            Dim m_RevCode As RevisionCodes
            m_RevCode = m_OldMod.Compare(m_NewMod)
            If m_RevCode = RevisionCodes.Modified Then
                CompMessage = "Previous Detailing is available, but does NOT completely match with the current Model. " & vbCrLf & vbCrLf & "If you choose to 'Open and View Drawings', the program will operate in Display Mode. The Drawings will be disconnected from the model. "
                Me.DetCurrent = False
            Else
                CompMessage = "Previous Detailing is available and matches exactly with the current Model." & vbCrLf & vbCrLf & "Even if you choose to 'Open and View Drawings', all Editing features will be avaialble. "
                Me.DetCurrent = True
            End If
        Catch ex As Exception
            CompMessage = " Previous Model information is not available for comparison. It is recommended to re-run the detailing."
            Me.DetCurrent = False
        End Try
        Return CompMessage
    End Function
    Public Function IsDetailingCurrent() As Boolean

    End Function

End Structure

'!	<summary>	
'!		Structure written to the  file on request at closing	
'!	</summary>	
Public Structure sDetAppClosing

    Public ProgName As String
    Public ProgVersion As String
    Public RALDARENFileStamp As String
    Public DateStamp As String
    Public DetAvailable As Boolean
    Public DetCurrent As Boolean
    Public DetOptsChanged As Boolean
    Public DrgOptsChanged As Boolean
    Public ReturnMessage As String
    Public PreviousDetFile As String
    Public CurrentDetFile As String
    Public Tag As String
    Public XMLTag As String

    ' * End of definition For Target RALDAREN File when called from ETAB or SAFE

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean

        ' Unlike the other writers here, child lines use the same inTabs as the node; booleans go
        ' out as their ToString text, "True" or "False".
        inFile.WriteNodeStart("ZENLELIXDetAppClosing", inTabs)

        inFile.WriteValueLine("ReturnMessage", ReturnMessage, inTabs)
        inFile.WriteValueLine("DetAvailable", DetAvailable.ToString, inTabs)
        inFile.WriteValueLine("DetCurrent", DetCurrent.ToString, inTabs)
        inFile.WriteValueLine("CurrentDetFile", CurrentDetFile, inTabs)

        inFile.WriteNodeEnd("ZENLELIXDetAppClosing", inTabs)

        Exit Function

    End Function

End Structure

Public Structure sRevison

    Public IDName As String
    Public Desc As String
    Public RevDate As String
    Public DoneBy As String
    Public CheckBy As String
    Public RevType As String

    Public Sub New(ByVal inID As String, ByVal inDesc As String, ByVal inDate As String, ByVal inBy As String, ByVal inChk As String, ByVal inType As String)

        Me.IDName = inID
        Me.Desc = inDesc
        Me.RevDate = inDate
        Me.DoneBy = inBy
        Me.CheckBy = inChk
        Me.RevType = inType

    End Sub

    ''' <summary>
    ''' RevType is neither written here nor read back by ReadFromXML, so it lives only in memory.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean


        inFile.WriteNodeStart("Revision", inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Desc", Desc, inTabs + 1)
        inFile.WriteValueLine("RevDate", RevDate, inTabs + 1)
        inFile.WriteValueLine("DoneBy", DoneBy, inTabs + 1)
        inFile.WriteValueLine("CheckBy", CheckBy, inTabs + 1)
        inFile.WriteNodeEnd("Revision", inTabs)

        Exit Function

    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean


        ' Stops only at inEndTag or end of file; with a wrong end tag it reads on into later
        ' nodes, and any matching field tags there overwrite these fields.
        Do Until inFile.EOF = True
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case Is = "IDName"
                    Me.IDName = inFile.ValString
                Case Is = "Desc"
                    Me.Desc = inFile.ValString
                Case Is = "RevDate"
                    Me.RevDate = inFile.ValString
                Case Is = "DoneBy"
                    Me.DoneBy = inFile.ValString
                Case Is = "CheckBy"
                    Me.CheckBy = inFile.ValString
                Case Is = inEndTag
                    Exit Do
            End Select
        Loop

        Exit Function

    End Function

End Structure
