' Holds the detailing options for each member type (concrete beam, wall, mat, footing and column,
' plus the beam, column and frame types read from the S-prefixed preference sets), along with
' project-info accessors and tolerance defaults. Most option structures follow one cycle.
' InitialzeForStandards sets defaults that depend on the code, UpdateFromPrefs overwrites fields
' from that member type's main preference in PrefSets.Memb, and ConvertToModelUnits then changes
' lengths read in preference units. For beams and mats, UpdatePrefsAfterEdit writes edited end
' codes back as text. Option Compare Text makes the string comparisons below case-insensitive,
' including the empty-string checks and the Select Case on XML tags.
Option Compare Text

Imports ZENLELIX.Symbology
Imports SelteVo.cDetPreferance

#Region "Object Options"

''' <summary>
''' Beam options read from the DetPrefOptsMainBeam preference. As a Structure this is a value type,
''' so assigning it copies every field, and methods called on a copy do not change the original.
''' </summary>
Public Structure sDOPrefBeam
    ''' <summary>
    ''' UseRules is loaded from the CurtUsingRules key, while CheckCurt below is loaded from
    ''' CurtUsingArea.
    ''' </summary>
    Dim UseRules As Boolean
    Dim CheckCurt As Boolean

    Dim DetailAllBars As Boolean
    Dim DetailAboveTypical As Boolean
    ''' <summary>
    ''' Filled from the SeqID preference key.
    ''' </summary>
    Dim PlanDispSeqID As Boolean

    ''' <summary>
    ''' The five code fields are first set by InitialzeForStandards, and UpdateFromPrefs then
    ''' replaces them with the stored text parsed back into enum values.
    ''' </summary>
    Dim RebarEndCode As RebarEndCodes
    Dim RebarCurtailCode As RebarEndCodes
    Dim RebarLapCode As RebarEndCodes
    Dim RebarCutCode As RebarEndCodes
    Dim RebarStirrupCode As RebarStirrupShapes

    ''' <summary>
    ''' UpdateFromPrefs changes only some of these fields. Any field whose preference is empty or
    ''' not positive keeps its current value.
    ''' </summary>
    Dim DefScales As sDODefObjScale
    Dim BarSelect As sDOBarSelectRuleBeam
    Dim BarCurtail As sDOBarCurtailRulesBeam
    Dim BarCall As sDOBarCallRule

    ''' <summary>
    ''' Both offset sets are rebuilt with fixed values on every UpdateFromPrefs; top and bottom
    ''' differ only in the sign of the second argument (6 against -6).
    ''' </summary>
    Dim TopCallOffsets As sDOBarCallOffsets
    Dim BotCallOffsets As sDOBarCallOffsets

    ''' <summary>
    ''' Sets the five rebar codes for ACI_315_05, BS_8666_05 and Indian. Any other standard leaves
    ''' the codes as they were. For example, BS_8666_05 gives lap Curtail and cut Cut, while
    ''' ACI_315_05 gives lap Joggle and cut Curtail.
    ''' </summary>
    Sub InitialzeForStandards(ByVal inStandards As DetStandards)
        Select Case inStandards
            Case DetStandards.ACI_315_05
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Curtail
                RebarLapCode = RebarEndCodes.Joggle
                RebarCutCode = RebarEndCodes.Curtail
                RebarStirrupCode = RebarStirrupShapes.Rectangle135
            Case DetStandards.BS_8666_05
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Curtail
                RebarLapCode = RebarEndCodes.Curtail
                RebarCutCode = RebarEndCodes.Cut
                RebarStirrupCode = RebarStirrupShapes.Rectangle90
            Case DetStandards.Indian
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Cut
                RebarLapCode = RebarEndCodes.Joggle
                RebarCutCode = RebarEndCodes.Cut
                RebarStirrupCode = RebarStirrupShapes.Rectangle90
        End Select

        ' Runs after the Select for every standard, including ones with no case above, so the
        ' curtailment rules always match inStandards.
        BarCurtail = New sDOBarCurtailRulesBeam(inStandards)
    End Sub

    ''' <summary>
    ''' Reloads the beam options from the beam main preference each time it is called. Boolean and
    ''' numeric fields take the preference values through implicit conversion. This structure
    ''' handles DefScales inline instead of calling DefScales.UpdateFromPrefs as the other member
    ''' types do.
    ''' </summary>
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainBeam)

        UseRules = mainPref(DetPrefOptsMainBeam.CurtUsingRules.ToString)
        CheckCurt = mainPref(DetPrefOptsMainBeam.CurtUsingArea.ToString)

        DetailAllBars = mainPref(DetPrefOptsMainBeam.DetailAllBars.ToString)
        DetailAboveTypical = mainPref(DetPrefOptsMainBeam.DetailAboveTypical.ToString)
        PlanDispSeqID = mainPref(DetPrefOptsMainBeam.SeqID.ToString)

        ' The second argument is the fallback code passed to the parser. For lap and cut it is
        ' Curtail, which need not match the value InitialzeForStandards chose for the current
        ' standard.
        RebarEndCode = GetRebarEndCodeFromText(mainPref("RebarEndCode").ToString, RebarEndCodes.Bend90)
        RebarCurtailCode = GetRebarEndCodeFromText(mainPref("RebarCurtailCode").ToString, RebarEndCodes.Curtail)
        RebarLapCode = GetRebarEndCodeFromText(mainPref("RebarLapCode").ToString, RebarEndCodes.Curtail)
        RebarCutCode = GetRebarEndCodeFromText(mainPref("RebarCutCode").ToString, RebarEndCodes.Curtail)
        RebarStirrupCode = GetRebarStirrupCodeFromText(mainPref("RebarStirrupCode").ToString, RebarStirrupShapes.Rectangle135)

        ' Raw values are read into locals first so that empty or non-positive entries can be
        ' skipped below without disturbing the current scales.
        Dim tempStrBeamElevation As String = mainPref("BeamElevation")
        Dim tempStrBeamSection As String = mainPref("BeamSection")
        Dim tempSecFormat As String = mainPref("SectionNoFormat")
        Dim tempNumSec As Integer = mainPref("SectEachDirection")
        Dim tempMemblID As String = mainPref("MemberIDPrefix")
        Dim tempNumSecEach As Integer = mainPref("SectEachSpan")

        ' The elevation scale is only replaced when text is stored. GetFactor also receives the
        ' current ScaleX as its second argument.
        If tempStrBeamElevation <> "" Then _
            DefScales.ScaleX = cAppDet.DrgScales.GetFactor(tempStrBeamElevation, DefScales.ScaleX)

        If tempStrBeamSection <> "" Then _
            DefScales.ScaleXsX = cAppDet.DrgScales.GetFactor(tempStrBeamSection, DefScales.ScaleXsX)

        If tempSecFormat <> "" Then DefScales.SectFormat = tempSecFormat
        If tempMemblID <> "" Then DefScales.MembIDPrefix = tempMemblID
        ' Both preferences feed NoOfXS, and SectEachSpan is applied second. With SectEachDirection
        ' 3 and SectEachSpan 2 the result is 2; with SectEachSpan 0 it stays 3.
        If tempNumSec > 0 Then DefScales.NoOfXS = tempNumSec
        If tempNumSecEach > 0 Then DefScales.NoOfXS = tempNumSecEach

        ' Always overwritten with a fixed prefix, whatever was stored before.
        DefScales.SectPrefix = "Sect:"

        ' Derived after ScaleX has been updated, so it follows the new elevation scale; for
        ' example, ScaleX 50 gives ScaleFraming 100.
        DefScales.ScaleFraming = 2 * DefScales.ScaleX

        ' Both rule sets read from the same beam preference object fetched at the top.
        BarSelect.UpdateFromPrefs(mainPref)
        BarCall.UpdateFromPrefs(mainPref)

        TopCallOffsets = New sDOBarCallOffsets(6, 6)
        BotCallOffsets = New sDOBarCallOffsets(6, -6)

    End Function

    ''' <summary>
    ''' Writes back only the five code fields, as enum member names, which is the same text
    ''' UpdateFromPrefs parses. Flags and scales are not written, so edits to them stay in this copy
    ''' only.
    ''' </summary>
    Public Sub UpdatePrefsAfterEdit()
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainBeam)

        mainPref("RebarEndCode") = RebarEndCode.ToString
        mainPref("RebarCurtailCode") = RebarCurtailCode.ToString
        mainPref("RebarLapCode") = RebarLapCode.ToString
        mainPref("RebarCutCode") = RebarCutCode.ToString
        mainPref("RebarStirrupCode") = RebarStirrupCode.ToString

    End Sub
    ''' <summary>
    ''' Only the bar selection rules hold lengths to convert; the beam's own fields are flags, codes
    ''' and scales.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        BarSelect.ConvertToModelUnits()

    End Sub

    ''' <summary>
    ''' Writes a node named inXMLTag at indent inTabs containing only the curtailment rules, one
    ''' level deeper. None of the other beam options are saved.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean

        inFile.WriteNodeStart(inXMLTag, inTabs)

        BarCurtail.WriteToXML(inFile, inTabs + 1, "BarCurtail")

        inFile.WriteNodeEnd(inXMLTag, inTabs)

    End Function

    ''' <summary>
    ''' Reads line by line until the file ends or a line's tag equals inEndTag. A BarCurtail tag
    ''' hands reading to the curtailment rules, with that line's TagTextEnd as their end tag, so
    ''' their block is consumed before this loop continues. All other tags are skipped. If inEndTag
    ''' were itself "BarCurtail", the first case would take it.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim tagRead As String

        Do While Not inFile.EOF
            inFile.ReadNextLine()
            tagRead = inFile.TagText

            Select Case tagRead
                Case "BarCurtail"
                    BarCurtail.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
    End Function
End Structure


''' <summary>
''' Wall options read from the DetPrefOptsMainWall preference. InitialzeForStandards sets nothing
''' here, so every value comes from preferences.
''' </summary>
Public Structure sDOPrefWall
    Dim SpliceAboveFloor As Boolean
    ''' <summary>
    ''' KickerLength and MinSpliceL are read in preference units. ConvertToModelUnits converts them
    ''' in place, so it belongs once after each UpdateFromPrefs.
    ''' </summary>
    Dim KickerLength As Double
    Dim SpliceAtMidheight As Boolean
    Dim MinSpliceL As Double
    Dim DetAllWalls As Boolean
    Dim DetSimilarWalls As Boolean
    Dim ShowSeqID As Boolean

    Dim DefScales As sDODefObjScale
    Dim BarCall As sDOBarCallRule
    Dim BarSelect As sDOBarSelectRuleWall

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

    End Sub
    ''' <summary>
    ''' Copies the wall flags and lengths. It then lets the scales, bar selection and bar call rules
    ''' each read their own entries from the same preference object.
    ''' </summary>
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainWall)

        SpliceAboveFloor = mainPref(DetPrefOptsMainWall.SpliceAboveFloor.ToString)
        KickerLength = mainPref(DetPrefOptsMainWall.KickerLength.ToString)
        SpliceAtMidheight = mainPref(DetPrefOptsMainWall.SpliceAtMidheight.ToString)
        MinSpliceL = mainPref(DetPrefOptsMainWall.MinSpliceL.ToString)
        DetAllWalls = mainPref(DetPrefOptsMainWall.DetAllWalls.ToString)
        DetSimilarWalls = mainPref(DetPrefOptsMainWall.DetSimilarWalls.ToString)
        ShowSeqID = mainPref(DetPrefOptsMainWall.SeqID.ToString)

        DefScales.UpdateFromPrefs(mainPref)
        BarSelect.UpdateFromPrefs(mainPref)
        BarCall.UpdateFromPrefs(mainPref)

    End Function

    ''' <summary>
    ''' Converts the bar selection lengths and the two wall lengths. Each conversion reads the
    ''' current field value, so a second call converts the already converted numbers again.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        BarSelect.ConvertToModelUnits()
        KickerLength = cApp.WorkUnits.ConvertToModelUnits(KickerLength, DataTypes.Length)
        MinSpliceL = cApp.WorkUnits.ConvertToModelUnits(MinSpliceL, DataTypes.Length)

    End Sub


End Structure

''' <summary>
''' Mat options read from the DetPrefOptsMainMat preference. Unlike the beam, there is no stirrup
''' code, and the call offsets use three arguments.
''' </summary>
Public Structure sDOPrefMat
    Dim DetailAllBars As Boolean
    Dim DetailAboveTypical As Boolean

    Dim UseRules As Boolean
    Dim CheckCurt As Boolean
    Dim RebarEndCode As RebarEndCodes
    Dim RebarCurtailCode As RebarEndCodes
    Dim RebarLapCode As RebarEndCodes
    Dim RebarCutCode As RebarEndCodes
    Dim ShowTwoLayersInXS As Boolean

    Dim DefScales As sDODefObjScale
    Dim BarCall As sDOBarCallRule
    Dim BarSelect As sDOBarSelectRuleMat

    Dim TopCallOffsets As sDOBarCallOffsets
    Dim BotCallOffsets As sDOBarCallOffsets

    ''' <summary>
    ''' ACI_315_05, BS_8666_05 and Indian all give the same four codes. European has an empty case,
    ''' so it leaves the codes unchanged, as does any unlisted standard.
    ''' </summary>
    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

        Select Case inStandards
            Case DetStandards.ACI_315_05
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Cut
                RebarLapCode = RebarEndCodes.Joggle
                RebarCutCode = RebarEndCodes.Cut
            Case DetStandards.BS_8666_05
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Cut
                RebarLapCode = RebarEndCodes.Joggle
                RebarCutCode = RebarEndCodes.Cut
            Case DetStandards.Indian
                RebarEndCode = RebarEndCodes.Bend90
                RebarCurtailCode = RebarEndCodes.Cut
                RebarLapCode = RebarEndCodes.Joggle
                RebarCutCode = RebarEndCodes.Cut
            Case DetStandards.European
        End Select

    End Sub

    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainMat)

        DetailAllBars = mainPref(DetPrefOptsMainMat.DetailAllBars.ToString)
        DetailAboveTypical = mainPref(DetPrefOptsMainMat.DetailAboveTypical.ToString)

        ' As for beams, the parser fallbacks (Curtail for curtail, lap and cut) differ from the
        ' Cut and Joggle values every listed standard sets above.
        RebarEndCode = GetRebarEndCodeFromText(mainPref("RebarEndCode").ToString, RebarEndCodes.Bend90)
        RebarCurtailCode = GetRebarEndCodeFromText(mainPref("RebarCurtailCode").ToString, RebarEndCodes.Curtail)
        RebarLapCode = GetRebarEndCodeFromText(mainPref("RebarLapCode").ToString, RebarEndCodes.Curtail)
        RebarCutCode = GetRebarEndCodeFromText(mainPref("RebarCutCode").ToString, RebarEndCodes.Curtail)
        ShowTwoLayersInXS = mainPref("ShowTwoLayersInXS")

        DefScales.UpdateFromPrefs(mainPref)
        BarSelect.UpdateFromPrefs(mainPref)
        BarCall.UpdateFromPrefs(mainPref)

        ' Rebuilt with fixed values on every call, so edits to the offsets last only until the
        ' next UpdateFromPrefs.
        TopCallOffsets = New sDOBarCallOffsets(0.3, 0.4, 4)
        BotCallOffsets = New sDOBarCallOffsets(0.25, 0.35, 4)

    End Function
    ''' <summary>
    ''' Writes the four end codes as enum names and ShowTwoLayersInXS as "True" or "False" text,
    ''' which matches what UpdateFromPrefs reads back.
    ''' </summary>
    Public Sub UpdatePrefsAfterEdit()
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainMat)

        mainPref("RebarEndCode") = RebarEndCode.ToString
        mainPref("RebarCurtailCode") = RebarCurtailCode.ToString
        mainPref("RebarLapCode") = RebarLapCode.ToString
        mainPref("RebarCutCode") = RebarCutCode.ToString
        mainPref("ShowTwoLayersInXS") = ShowTwoLayersInXS.ToString
    End Sub
    Public Sub ConvertToModelUnits()
        BarSelect.ConvertToModelUnits()
    End Sub

    ''' <summary>
    ''' Forces the bar call to show number, spacing and extents, and to hide designation and marks,
    ''' while bars are edited. Call ReSetRebarCallOpts afterwards to restore the stored settings.
    ''' BarCall fields not listed here keep their values.
    ''' </summary>
    Public Sub SetRebarCallOptsForEditing()
        With BarCall
            .ShowNumber = True
            .ShowSpacing = True
            .ShowExtents = True

            .ShowDesig = False
            .ShowBarMark = False
            .ShowTBMark = False
        End With

    End Sub

    ''' <summary>
    ''' Reloads only BarCall from the mat preference. This undoes SetRebarCallOptsForEditing without
    ''' touching the other mat fields.
    ''' </summary>
    Public Sub ReSetRebarCallOpts()
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainMat)
        BarCall.UpdateFromPrefs(mainPref)

    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean

    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

    End Function

End Structure

''' <summary>
''' Footing options read from the DetPrefOptsMainFooting preference. Apart from three flags, all
''' settings are delegated to the scale, selection and call rule structures.
''' </summary>
Public Structure sDOPrefFooting
    Dim DetailAllBars As Boolean
    Dim DetailAboveTypical As Boolean
    Dim ShowSeqID As Boolean

    Dim DefScales As sDODefObjScale
    Dim BarCall As sDOBarCallRule
    Dim BarSelect As sDOBarSelectRuleFooting

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)
    End Sub


    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainFooting)

        DetailAllBars = mainPref(DetPrefOptsMainFooting.DetailAllBars.ToString)
        DetailAboveTypical = mainPref(DetPrefOptsMainFooting.DetailAboveTypical.ToString)
        ShowSeqID = mainPref(DetPrefOptsMainFooting.SeqID.ToString)

        DefScales.UpdateFromPrefs(mainPref)
        BarSelect.UpdateFromPrefs(mainPref)
        BarCall.UpdateFromPrefs(mainPref)

    End Function
    Public Sub ConvertToModelUnits()
        BarSelect.ConvertToModelUnits()
    End Sub
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean

    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

    End Function

End Structure

''' <summary>
''' Column options read from the DetPrefOptsMainColumn preference. It follows the wall pattern and
''' adds the hoop and tie spacing lengths.
''' </summary>
Public Structure sDOPrefColumn
    Dim SpliceAboveFloor As Boolean
    Dim KickerLength As Double
    Dim SpliceAtMidheight As Boolean
    Dim MinSpliceL As Double
    Dim DetAllCols As Boolean
    Dim DetSimilarCols As Boolean
    ''' <summary>
    ''' HoopLength, HoopSp and TieSP hold preference units until ConvertToModelUnits runs.
    ''' </summary>
    Dim HoopLength As Double
    Dim HoopSp As Double
    Dim TieSP As Double
    Dim PlanDispSeqID As Boolean

    Dim DefScales As sDODefObjScale
    Dim BarCall As sDOBarCallRule
    Dim BarSelect As sDOBarSelectRuleColumn

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

    End Sub
    ''' <summary>
    ''' The hoop and tie values are read in preference units. ConvertToModelUnits changes the hoop
    ''' and tie values afterwards.
    ''' </summary>
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainColumn)

        SpliceAboveFloor = mainPref(DetPrefOptsMainColumn.SpliceAboveFloor.ToString)
        KickerLength = mainPref(DetPrefOptsMainColumn.KickerLength.ToString)
        SpliceAtMidheight = mainPref(DetPrefOptsMainColumn.SpliceAtMidheight.ToString)
        MinSpliceL = mainPref(DetPrefOptsMainColumn.MinSpliceL.ToString)
        DetAllCols = mainPref(DetPrefOptsMainColumn.DetAllCols.ToString)
        DetSimilarCols = mainPref(DetPrefOptsMainColumn.DetSimilarCols.ToString)

        HoopLength = mainPref(DetPrefOptsMainColumn.HoopLength.ToString)
        HoopSp = mainPref(DetPrefOptsMainColumn.HoopSp.ToString)
        TieSP = mainPref(DetPrefOptsMainColumn.TieSP.ToString)
        PlanDispSeqID = mainPref(DetPrefOptsMainColumn.SeqID.ToString)

        DefScales.UpdateFromPrefs(mainPref)
        BarSelect.UpdateFromPrefs(mainPref)
        BarCall.UpdateFromPrefs(mainPref)
    End Function
    ''' <summary>
    ''' Converts five lengths in place plus the bar selection rules. Like the wall version, it must
    ''' run once per UpdateFromPrefs, or the values are converted twice.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        BarSelect.ConvertToModelUnits()

        KickerLength = cApp.WorkUnits.ConvertToModelUnits(KickerLength, DataTypes.Length)
        MinSpliceL = cApp.WorkUnits.ConvertToModelUnits(MinSpliceL, DataTypes.Length)
        HoopLength = cApp.WorkUnits.ConvertToModelUnits(HoopLength, DataTypes.Length)
        HoopSp = cApp.WorkUnits.ConvertToModelUnits(HoopSp, DataTypes.Length)
        TieSP = cApp.WorkUnits.ConvertToModelUnits(TieSP, DataTypes.Length)

    End Sub

End Structure

''' <summary>
''' Beam display options read from the DetPrefOptsMainSBeam preference using DetPrefOptsMainBeamHRS
''' keys. There are no bar rules, so only the flags and DefScales come from preferences, and
''' ConvertToModelUnits has nothing to convert.
''' </summary>
Public Structure sDOPrefBeamHRS
    Dim DetAllBeams As Boolean
    Dim DetSimilarBeams As Boolean
    Dim PlanDisplayBeamID As Boolean
    Dim PlanDisplayGroupID As Boolean
    Dim PlanDisplaySectionID As Boolean

    ''' <summary>
    ''' UpdateFromPrefs never assigns these two flags, so they keep their default False unless set
    ''' elsewhere.
    ''' </summary>
    Dim PlanDispComposite As Boolean    'NOT IMPLEMENTED
    Dim PlanDispSeqID As Boolean        'NOT IMPLEMENTED
    Dim PlanDispFy As Boolean
    Dim PlanDispBolts As Boolean
    Dim PlanDispCamber As Boolean
    Dim PlanDispReactions As Boolean

    Dim ElevDisplayBeamID As Boolean
    Dim ElevDisplayGroupID As Boolean
    Dim ElevDisplaySectionID As Boolean

    Dim DefScales As sDODefObjScale

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

    End Sub
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSBeam)

        DetAllBeams = mainPref(DetPrefOptsMainBeamHRS.DetAllBeams.ToString)
        DetSimilarBeams = mainPref(DetPrefOptsMainBeamHRS.DetSimilarBeams.ToString)

        PlanDisplayBeamID = mainPref(DetPrefOptsMainBeamHRS.PlanBeamID.ToString)
        PlanDisplayGroupID = mainPref(DetPrefOptsMainBeamHRS.PlanGroupID.ToString)
        PlanDisplaySectionID = mainPref(DetPrefOptsMainBeamHRS.PlanSectionID.ToString)

        ' The key names differ from the field names: PlanDispFy comes from ShowStrength and
        ' PlanDispBolts from ShowNumber.
        PlanDispFy = mainPref(DetPrefOptsMainBeamHRS.ShowStrength.ToString)
        PlanDispBolts = mainPref(DetPrefOptsMainBeamHRS.ShowNumber.ToString)
        PlanDispCamber = mainPref(DetPrefOptsMainBeamHRS.ShowCamber.ToString)
        PlanDispReactions = mainPref(DetPrefOptsMainBeamHRS.ShowReactions.ToString)

        ElevDisplayBeamID = mainPref(DetPrefOptsMainBeamHRS.ElevBeamID.ToString)
        ElevDisplayGroupID = mainPref(DetPrefOptsMainBeamHRS.ElevGroupID.ToString)
        ElevDisplaySectionID = mainPref(DetPrefOptsMainBeamHRS.ElevSectionID.ToString)

        DefScales.UpdateFromPrefs(mainPref)

    End Function
    Public Sub ConvertToModelUnits()

    End Sub
End Structure

''' <summary>
''' Column display options read from the DetPrefOptsMainSColumn preference. The two SeqID flags are
''' loaded from the PlanGroupID and ElevGroupID keys.
''' </summary>
Public Structure sDOPrefColHRS
    Dim DetAllCols As Boolean
    Dim DetSimilarCols As Boolean
    Dim PlanDispColumnID As Boolean
    Dim PlanDispSeqID As Boolean
    Dim PlanDispSectionID As Boolean
    Dim ElevDispColumnID As Boolean
    Dim ElevDispSeqID As Boolean
    Dim ElevDispSectionID As Boolean


    Dim DefScales As sDODefObjScale

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

    End Sub
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSColumn)

        DetAllCols = mainPref(DetPrefOptsMainColumnHRS.DetAllCols.ToString)
        DetSimilarCols = mainPref(DetPrefOptsMainColumnHRS.DetSimilarCols.ToString)

        PlanDispColumnID = mainPref(DetPrefOptsMainColumnHRS.PlanColumnID.ToString)
        PlanDispSeqID = mainPref(DetPrefOptsMainColumnHRS.PlanGroupID.ToString)
        PlanDispSectionID = mainPref(DetPrefOptsMainColumnHRS.PlanSectionID.ToString)


        ElevDispColumnID = mainPref(DetPrefOptsMainColumnHRS.ElevColumnID.ToString)
        ElevDispSeqID = mainPref(DetPrefOptsMainColumnHRS.ElevGroupID.ToString)
        ElevDispSectionID = mainPref(DetPrefOptsMainColumnHRS.ElevSectionID.ToString)

        DefScales.UpdateFromPrefs(mainPref)
    End Function
    Public Sub ConvertToModelUnits()

    End Sub


End Structure

''' <summary>
''' Frame options. UpdateFromPrefs fetches the frame preference but sets DefScales to fixed values,
''' so stored scale preferences have no effect on this structure.
''' </summary>
Public Structure sDOPrefFrameHRS
    Dim DefScales As sDODefObjScale

    Sub InitialzeForStandards(ByVal inStandards As DetStandards)

    End Sub
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim mainPref As cDetPreferance = PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSFrame)

        DefScales = New sDODefObjScale(75, 50, 75, 1)

    End Function
    Public Sub ConvertToModelUnits()

    End Sub


End Structure

''' <summary>
''' Project information. The structure stores no project data of its own. Each getter and setter
''' passes straight through to PrefSets by DetProjectInfo key, so every copy of the structure sees
''' the same values.
''' </summary>
Public Structure sDetProjInfo
    Implements iDetPrefStructure

    Dim Dummy As String

    ''' <summary>
    ''' inDef is ignored.
    ''' </summary>
    Sub New(ByVal inDef As Double)

    End Sub

    Sub SetProjectName(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.ProjectName, inVal)
    End Sub

    Sub SetProjectNo(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.ProjectNo, inVal)
    End Sub

    Sub SetJobTitle(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.JobTitle, inVal)
    End Sub

    Sub SetClient(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.Client, inVal)
    End Sub

    Sub SetClientCode(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.ClientCode, inVal)
    End Sub

    Sub SetConsultant(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.Consultant, inVal)
    End Sub

    Sub SetDesignBy(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.DesignBy, inVal)
    End Sub

    Sub SetDrawnBy(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.DrawnBy, inVal)
    End Sub

    Sub SetCheckedBy(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.CheckedBy, inVal)
    End Sub

    Sub SettAddress1(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.Address1, inVal)
    End Sub

    Sub SetAddress2(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.Address2, inVal)
    End Sub

    Sub SetApprovedBy(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.ApprovedBy, inVal)
    End Sub

    Sub SetProjDate(ByVal inVal As String)
        PrefSets.SetPrefValProjInfo(DetProjectInfo.ProjDate, inVal)
    End Sub

    ''' <summary>
    ''' Each getter returns the stored value converted with ToString.
    ''' </summary>
    Function GetProjectName() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ProjectName).ToString
    End Function

    Function GetProjectNo() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ProjectNo).ToString
    End Function

    Function GetJobTitle() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.JobTitle).ToString
    End Function

    Function GetClient() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.Client).ToString
    End Function

    Function GetClientCode() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ClientCode).ToString
    End Function

    Function GetConsultant() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.Consultant).ToString
    End Function

    Function GetDesignBy() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.DesignBy).ToString
    End Function

    Function GetDrawnBy() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.DrawnBy).ToString
    End Function

    Function GetCheckedBy() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.CheckedBy).ToString
    End Function

    Function GetAddress1() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.Address1).ToString
    End Function

    Function GetAddress2() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.Address2).ToString
    End Function

    Function GetApprovedBy() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ApprovedBy).ToString
    End Function

    Function GetProjDate() As String
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ProjDate).ToString
    End Function
    ''' <summary>
    ''' The stored value is turned to text and then implicitly converted to Boolean. "True", "False"
    ''' and numeric text convert ("0" gives False, other numbers give True), while other text raises
    ''' InvalidCastException.
    ''' </summary>
    Function GetForNewDrawings() As Boolean
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.NewDrawing).ToString()
    End Function

    Function GetApplyExistingDrawings() As Boolean
        Return PrefSets.GetPrefValProjInfo(DetProjectInfo.ExistingDrawing).ToString()
    End Function

    Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits

    End Sub

    Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets

    End Sub

    Sub InitializeForStandards(ByVal inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards

    End Sub

End Structure


#End Region

#Region "Object Tolerences"

''' <summary>
''' Groups the tolerance sets for each member type. A structure created without arguments leaves
''' every field at its zero default, so New(inDef) is what fills them. It passes 0 to each part and
''' ignores inDef.
''' </summary>
Public Structure sDetTolerences
    Implements iDetPrefStructure

    Dim Gen As sDetTolGeneral

    Dim Slabs As sDetTolSlabs
    Dim Beams As sDetTolBeams
    Dim Cols As sDetTolColumns
    Dim Walls As sDetTolWalls

    Sub New(ByVal inDef As Double)
        Gen = New sDetTolGeneral(0)
        Slabs = New sDetTolSlabs(0)
        Beams = New sDetTolBeams(0)
        Cols = New sDetTolColumns(0)
        Walls = New sDetTolWalls(0)
    End Sub

    Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits

    End Sub

    Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets

    End Sub

    Sub InitializeForStandards(ByVal inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards

    End Sub

End Structure

''' <summary>
''' New fixes PointMerge to sTolerances.DefaultPointMerge and sets the other two fields to
''' constants, ignoring inDef.
''' </summary>
Public Structure sDetTolGeneral
    Dim PointMerge As Double
    Dim ObjShrink As Double
    Dim SlabWidthForXS As Double

    Sub New(ByVal inDef As Double)
        ObjShrink = 12
        PointMerge = sTolerances.DefaultPointMerge
        SlabWidthForXS = 200
    End Sub

End Structure

''' <summary>
''' Slab tolerances. New builds the nested rebar tolerances and sets the three distances to
''' constants, ignoring inDef.
''' </summary>
Public Structure sDetTolSlabs
    Dim Rebars As sDetTolRebars
    Dim SuppDistTol As Double
    Dim MinQuadH As Double
    Dim MinQuadW As Double

    Sub New(ByVal inDef As Double)
        Rebars = New sDetTolRebars(0)
        SuppDistTol = 48
        MinQuadH = 18
        MinQuadW = 48

    End Sub

End Structure

#End Region
