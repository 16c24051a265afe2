' Holds the rule records that drive rebar detailing: bar selection limits for columns and walls,
' typical slab layers, callout offsets and flags, per-member drawing scales, and combined slab
' preferences. UpdateFromPrefs methods copy entries of a cDetPreferance set into fields, and
' ConvertToModelUnits then rescales the length fields through cApp.WorkUnits; calling it twice
' rescales twice. sDOPrefSlab composes the other records, writes edited end codes back to its
' preferences and saves curtailment rules as nested XML. All types are structures, so assignments
' and property reads copy them. Option Compare Text makes =, <> and Select Case string tests
' case-insensitive.
Option Compare Text
Imports BridgeDLL
Imports Detailing_Office_VBA



Public Structure sDOBarSelectRuleColumn

    Public LMinSize As String 'smallest longitudinal bar size to be used
    Public LMaxSize As String 'largest longitudinal bar size
    Public LMinBarNo As Double 'minimum number of longitudinal bars
    Public LMaxBarNo As Double 'maximum no longitudinal bars
    Public LMinSpacing As Double
    Public LMaxSpacing As Double 'maximum spacing of longitudinal bars

    Public TMinSpacing As Double 'minimum tranverse bar spacing
    Public TMaxSpacing As Double 'maximum tranverse bar spacing
    Public TMinSize As String 'smallest transverse bar size to be used
    Public TMaxSize As String 'largest transverse bar size
    Public PrefLSize As String 'preferred longuitudinal bar size
    Public PrefTSize As String 'preferred transverse bar size


    Public EnforceMinAst As Boolean
    Public EnfTransBarSize As String
    Public EnfTransBarSp As Double
    Public EnfLongBarPercent As Double

    ''' <summary>
    ''' Reads each field from the entry whose key is the name of the matching DetPrefOptsMainColumn
    ''' member. CDbl and CBool throw InvalidCastException when the stored text is not numeric or
    ''' boolean, leaving the fields before it already assigned. Values stay in the units they were
    ''' stored in until ConvertToModelUnits runs.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        With inPref
            LMinSize = CStr(.Item(DetPrefOptsMainColumn.LSmallestBarSize.ToString))
            LMaxSize = CStr(.Item(DetPrefOptsMainColumn.LLargestBarSize.ToString))
            LMinBarNo = CDbl(.Item(DetPrefOptsMainColumn.LMinBarNo.ToString))
            LMaxBarNo = CDbl(.Item(DetPrefOptsMainColumn.LMaxBarNo.ToString))
            LMinSpacing = CDbl(.Item(DetPrefOptsMainColumn.LMinBarSp.ToString))
            LMaxSpacing = CDbl(.Item(DetPrefOptsMainColumn.LMaxBarSp.ToString))
            TMinSize = CStr(.Item(DetPrefOptsMainColumn.TSmallestBarSize.ToString))
            TMaxSize = CStr(.Item(DetPrefOptsMainColumn.TLargestBarSize.ToString))
            TMinSpacing = CDbl(.Item(DetPrefOptsMainColumn.MinTransSp.ToString))
            TMaxSpacing = CDbl(.Item(DetPrefOptsMainColumn.MaxTransSp.ToString))
            PrefLSize = CStr(.Item(DetPrefOptsMainColumn.LongBarSize.ToString))
            PrefTSize = CStr(.Item(DetPrefOptsMainColumn.TransBarSize.ToString))

            EnforceMinAst = CBool(.Item(DetPrefOptsMainColumn.EnforceMinAst.ToString))
            EnfTransBarSize = CStr(.Item(DetPrefOptsMainColumn.EnforceTransBarSize.ToString))
            EnfTransBarSp = CDbl(.Item(DetPrefOptsMainColumn.EnforceTransBarSp.ToString))
            EnfLongBarPercent = CDbl(.Item(DetPrefOptsMainColumn.LongBarPercent.ToString))
        End With
    End Function
    ''' <summary>
    ''' Rescales only the five spacing fields, including EnfTransBarSp, as lengths. Sizes, bar
    ''' counts and EnfLongBarPercent are not lengths and stay as read. Each call converts again, so
    ''' run it once per UpdateFromPrefs.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        Me.LMinSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.LMinSpacing, DataTypes.Length)
        Me.LMaxSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.LMaxSpacing, DataTypes.Length)

        Me.TMinSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.TMinSpacing, DataTypes.Length)
        Me.TMaxSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.TMaxSpacing, DataTypes.Length)
        Me.EnfTransBarSp = cApp.WorkUnits.ConvertToModelUnits(Me.EnfTransBarSp, DataTypes.Length)

    End Sub
End Structure
''' <summary>
''' Wall counterpart of the column rules: one size range and spacing range for all wall bars, with
''' separate sizes and percentages for horizontal, vertical and joint bars, and settings for bars
''' around openings.
''' </summary>
Public Structure sDOBarSelectRuleWall

    Public MinSizeM As String 'smallest bar size to be used
    Public MaxSizeM As String 'largest bar size
    Public MinBarNo As Double
    Public MaxBarNo As Double 'maximum no of bars
    Public ExcessAst As Double
    Public MinSpacing As Double
    Public MaxSpacing As Double 'maximum bar spacing
    Public MinBarLen As Double

    Public HzBarSize As String
    Public VtBarSize As String
    Public JointBarSize As String
    Public EnforceMinAst As Boolean
    Public HzBarPercent As Double
    Public VtBarPercent As Double
    Public JointBarPercent As Double
    Public OpeningsBarSize As String
    Public OpeningsEdgeBarNo As Double
    Public MinDevLength As Double


    ''' <summary>
    ''' Same pattern as the column version, keyed by DetPrefOptsMainWall member names. A bad numeric
    ''' or boolean entry throws part way through the list.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        With inPref
            MinSizeM = CStr(.Item(DetPrefOptsMainWall.SmallestBarSize.ToString))
            MaxSizeM = CStr(.Item(DetPrefOptsMainWall.LargestBarSize.ToString))
            MinBarNo = CDbl(.Item(DetPrefOptsMainWall.MinBarNo.ToString))
            MaxBarNo = CDbl(.Item(DetPrefOptsMainWall.MaxBarNo.ToString))
            ExcessAst = CDbl(.Item(DetPrefOptsMainWall.MaxExcessArea.ToString))
            MinSpacing = CDbl(.Item(DetPrefOptsMainWall.MinBarSp.ToString))
            MaxSpacing = CDbl(.Item(DetPrefOptsMainWall.MaxBarSp.ToString))
            MinBarLen = CDbl(.Item(DetPrefOptsMainWall.SmallestBarLength.ToString))
            HzBarSize = CStr(.Item(DetPrefOptsMainWall.HzBarSize.ToString))
            VtBarSize = CStr(.Item(DetPrefOptsMainWall.VtBarSize.ToString))
            JointBarSize = CStr(.Item(DetPrefOptsMainWall.JointBarSize.ToString))
            EnforceMinAst = CBool(.Item(DetPrefOptsMainWall.EnforceMinAst.ToString))
            HzBarPercent = CDbl(.Item(DetPrefOptsMainWall.HzBarPercent.ToString))
            VtBarPercent = CDbl(.Item(DetPrefOptsMainWall.VtBarPercent.ToString))
            JointBarPercent = CDbl(.Item(DetPrefOptsMainWall.JointBarPercent.ToString))
            OpeningsBarSize = CStr(.Item(DetPrefOptsMainWall.OpeningsBarSize.ToString))
            OpeningsEdgeBarNo = CDbl(.Item(DetPrefOptsMainWall.OpeningsEdgeBarNo.ToString))
            MinDevLength = CDbl(.Item(DetPrefOptsMainWall.MinDevLength.ToString))
        End With
    End Function
    ''' <summary>
    ''' Converts the four length fields: both spacings, MinBarLen and MinDevLength. ExcessAst,
    ''' counts and percentages are left as read.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        Me.MinSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.MinSpacing, DataTypes.Length)
        Me.MaxSpacing = cApp.WorkUnits.ConvertToModelUnits(Me.MaxSpacing, DataTypes.Length)
        Me.MinBarLen = cApp.WorkUnits.ConvertToModelUnits(Me.MinBarLen, DataTypes.Length)
        Me.MinDevLength = cApp.WorkUnits.ConvertToModelUnits(Me.MinDevLength, DataTypes.Length)

    End Sub
End Structure
''' <summary>
''' Typical slab reinforcement given as bar size plus spacing in X and Y for the top and bottom
''' layers, with separate top and bottom sizes for column and middle strips.
''' </summary>
Public Structure sDOTypicalBarRule

    'top layer
    Public TopXSize As String
    Public TopYSize As String
    Public TopXSpacing As Double
    Public TopYSpacing As Double


    'bottom layer
    Public BotXSize As String
    Public BotYSize As String
    Public BotXSpacing As Double
    Public BotYSpacing As Double
    Public ColStripTopSize As String
    Public MidStripTopSize As String
    Public ColStripBotSize As String
    Public MidStripBotSize As String

    Public EnforceMinAst As Boolean

    ''' <summary>
    ''' Returns steel area per unit width of the top X layer. It takes the area cApp.RebarSet.Area
    ''' gives for TopXSize and divides it by TopXSpacing, e.g. an area of 200 at spacing 150 gives
    ''' about 1.333. A spacing of zero or less skips the division, so the function returns its
    ''' default 0 instead of an infinite value.
    ''' </summary>
    Public Function GetTopXAstPerL() As Double
        If Me.TopXSpacing > 0 Then _
                GetTopXAstPerL = cApp.RebarSet.Area(Me.TopXSize) / Me.TopXSpacing

    End Function

    ''' <summary>
    ''' Same calculation for the top Y layer; returns 0 when TopYSpacing is not positive.
    ''' </summary>
    Public Function GetTopYAstPerL() As Double
        If Me.TopYSpacing > 0 Then _
               GetTopYAstPerL = cApp.RebarSet.Area(Me.TopYSize) / Me.TopYSpacing

    End Function

    ''' <summary>
    ''' Same calculation for the bottom X layer; returns 0 when BotXSpacing is not positive.
    ''' </summary>
    Public Function GetBotXAstPerL() As Double
        If Me.BotXSpacing > 0 Then _
               GetBotXAstPerL = cApp.RebarSet.Area(Me.BotXSize) / Me.BotXSpacing

    End Function

    ''' <summary>
    ''' Same calculation for the bottom Y layer; returns 0 when BotYSpacing is not positive.
    ''' </summary>
    Public Function GetBotYAstPerL() As Double
        If Me.BotYSpacing > 0 Then _
               GetBotYAstPerL = cApp.RebarSet.Area(Me.BotYSize) / Me.BotYSpacing

    End Function
End Structure

''' <summary>
''' Callout placement offsets. Each constructor sets only its own fields, so the others stay 0. The
''' three-argument form used by sDOPrefSlab leaves Dx and Dy at 0, and the two-argument form leaves
''' CallX, BarY and BarDy at 0.
''' </summary>
Public Structure sDOBarCallOffsets
    Public CallX As Double
    Public BarY As Double
    Public BarDy As Double
    Public Dy As Double
    Public Dx As Double

    Public Sub New(ByVal inDx As Double, ByVal inDy As Double)
        Me.Dx = inDx
        Me.Dy = inDy
    End Sub
    Public Sub New(ByVal inCallX As Double, ByVal inBarY As Double, ByVal inBarDy As Double)
        Me.CallX = inCallX
        Me.BarY = inBarY
        Me.BarDy = inBarDy
    End Sub
    Public Sub New(ByVal inCallX As Double, ByVal inBarY As Double, ByVal inBarDy As Double, ByVal inDx As Double, ByVal inDy As Double)
        Me.CallX = inCallX
        Me.BarY = inBarY
        Me.BarDy = inBarDy
        Me.Dx = inDx
        Me.Dy = inDy
    End Sub
End Structure
''' <summary>
''' Flags choosing which parts of a bar callout are shown and whether a bar table is made.
''' </summary>
Public Structure sDOBarCallRule
    Public ShowNumber As Boolean
    Public ShowSpacing As Boolean
    Public ShowBarMark As Boolean
    Public ShowDesig As Boolean
    Public ShowPlacement As Boolean
    Public ShowTBMark As Boolean
    Public ShowExtents As Boolean
    Public ShowBars As Boolean
    Public ShowAllBars As Boolean

    Public MakeBarTable As Boolean

    ''' <summary>
    ''' The argument is never read; it only gives a constructor that sets these defaults. A
    ''' structure's parameterless form leaves every flag False. ShowAllBars is not set here and
    ''' stays False.
    ''' </summary>
    Public Sub New(ByVal inDef As Integer)
        Me.ShowNumber = False
        Me.ShowSpacing = False
        Me.ShowBarMark = True
        Me.ShowDesig = True
        Me.ShowTBMark = False
        Me.ShowExtents = True
        Me.ShowBars = True
        Me.MakeBarTable = False
        Me.ShowPlacement = True
    End Sub
    ''' <summary>
    ''' Each flag is read by key through GetPrefValue, with its current value as the second
    ''' argument. Keys differ from field names: ShowTBMark uses IncludeBarIndication, ShowBars uses
    ''' IncludeIndicativeBars and ShowAllBars uses ShowEveryStirrup. MakeBarTable is not read and
    ''' keeps its earlier value.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse

        Me.ShowNumber = CBool(inPref.GetPrefValue("IncludeBarNo", Me.ShowNumber))
        Me.ShowSpacing = CBool(inPref.GetPrefValue("IncludeBarSp", Me.ShowSpacing))
        Me.ShowBarMark = CBool(inPref.GetPrefValue("IncludeBarMark", Me.ShowBarMark))
        Me.ShowDesig = CBool(inPref.GetPrefValue("IncludeBarDesignation", Me.ShowDesig))
        Me.ShowTBMark = CBool(inPref.GetPrefValue("IncludeBarIndication", Me.ShowTBMark))
        Me.ShowExtents = CBool(inPref.GetPrefValue("ShowBarExtents", Me.ShowExtents))
        Me.ShowBars = CBool(inPref.GetPrefValue("IncludeIndicativeBars", Me.ShowBars))
        Me.ShowAllBars = CBool(inPref.GetPrefValue("ShowEveryStirrup", Me.ShowAllBars))
        Me.ShowPlacement = CBool(inPref.GetPrefValue("IncludeShapePlace", Me.ShowPlacement))


    End Function


End Structure
''' <summary>
''' Drawing scale factors and section-naming settings for one member type. ScaleFraming is derived,
''' since UpdateFromPrefs sets it to twice ScaleX.
''' </summary>
Public Structure sDODefObjScale
    Public ScaleX As Double 'drawing scale for section 1 (main plan/elevation view usually)
    Public ScaleXsX As Double 'drawing scale for section view of the main view XS
    Public ScaleFraming As Double 'drawing scale for any longitudinal frameing elevations

    Public NoOfXS As Integer
    Public SectFormat As String
    Public SectPrefix As String
    Public MembIDPrefix As String

    ''' <summary>
    ''' Sets the three scales and the section count as given, plus fixed naming defaults: letter
    ''' section IDs, prefix Section- and member prefix B. UpdateFromPrefs later replaces the section
    ''' prefix with Sect: in every case.
    ''' </summary>
    Public Sub New(ByVal inSx As Double, ByVal inXSSx As Double, ByVal inSFraming As Double, ByVal inNSect As Integer)
        Me.ScaleX = inSx
        Me.ScaleXsX = inXSSx
        Me.ScaleFraming = inSFraming
        Me.NoOfXS = inNSect
        Me.SectFormat = "A,B,C"
        Me.SectPrefix = "Section-"
        Me.MembIDPrefix = "B"
    End Sub

    ''' <summary>
    ''' Multiplies all three scales by the factor, e.g. 48, 24 and 96 with factor 0.5 become 24, 12
    ''' and 48. inFact is passed ByRef but never changed.
    ''' </summary>
    Public Sub ModifyUsingFactor(ByRef inFact As Single)
        Me.ScaleX *= inFact
        Me.ScaleXsX *= inFact
        Me.ScaleFraming *= inFact

    End Sub
    ''' <summary>
    ''' Like ModifyUsingFactor, but each scaled value is replaced by what
    ''' cAppDet.DrgScales.FindClosestScaleFact returns for it, rather than kept as the raw product.
    ''' </summary>
    Public Sub FindMatchUsingFactor(ByRef inFact As Single)
        Me.ScaleX = cAppDet.DrgScales.FindClosestScaleFact(Me.ScaleX * inFact)
        Me.ScaleXsX = cAppDet.DrgScales.FindClosestScaleFact(Me.ScaleXsX * inFact)
        Me.ScaleFraming = cAppDet.DrgScales.FindClosestScaleFact(Me.ScaleFraming * inFact)
    End Sub

    ''' <summary>
    ''' Reads all the member's entries first, then applies only non-empty texts and positive counts,
    ''' so blank entries keep the current values. Scale texts become factors through
    ''' cAppDet.DrgScales.GetFactor, with the current factor passed along. When both
    ''' SectEachDirection and SectEachSpan are positive, the span count wins because it is applied
    ''' last.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        Dim xScale As String
        xScale = CStr(inPref.Item("Elevation"))

        Dim xsScale As String
        xsScale = CStr(inPref.Item("Section"))

        Dim SectionFormat As String
        SectionFormat = CStr(inPref.Item("SectionNoFormat"))


        Dim NoXSPerDir As Integer
        NoXSPerDir = CInt(inPref.Item("SectEachDirection"))

        Dim IDPrefix As String
        IDPrefix = CStr(inPref.Item("MemberIDPrefix"))

        Dim NoXSPerSpan As Integer
        NoXSPerSpan = CInt(inPref.Item("SectEachSpan"))


        If xScale <> "" Then _
          Me.ScaleX = cAppDet.DrgScales.GetFactor(xScale, Me.ScaleX)
        If xsScale <> "" Then _
           Me.ScaleXsX = cAppDet.DrgScales.GetFactor(xsScale, Me.ScaleXsX)
        If SectionFormat <> "" Then Me.SectFormat = SectionFormat

        If IDPrefix <> "" Then Me.MembIDPrefix = IDPrefix

        If NoXSPerDir > 0 Then Me.NoOfXS = NoXSPerDir
        If NoXSPerSpan > 0 Then Me.NoOfXS = NoXSPerSpan

        ' These two lines run whatever the preferences say: the prefix becomes Sect: and the
        ' framing scale follows the elevation scale, e.g. ScaleX 48 gives ScaleFraming 96.
        Me.SectPrefix = "Sect:"
        Me.ScaleFraming = 2 * Me.ScaleX
    End Function
    ''' <summary>
    ''' Formats a section ID as text. The 1,2,3 format and any unknown format give the decimal
    ''' number, e.g. 3 gives 3, while A,B,C passes the ID to cApp.IntegerToAlpabet. Under Option
    ''' Compare Text a stored format of a,b,c also picks the letter branch.
    ''' </summary>
    Public Function GetSectionName(ByVal inID As Integer) As String
        GetSectionName = ""
        Dim Txt As String
        Select Case Me.SectFormat
            Case "1,2,3"
                Txt = inID.ToString
            Case "A,B,C"
                Txt = cApp.IntegerToAlpabet(inID)
            Case Else
                Txt = inID.ToString
        End Select
        GetSectionName = Txt
    End Function
    ''' <summary>
    ''' Joins the current SectPrefix to the formatted ID, e.g. Sect: and ID 2 in the 1,2,3 format
    ''' give Sect:2.
    ''' </summary>
    Public Function GetSectionCaption(ByVal inID As Integer) As String
        GetSectionCaption = Me.SectPrefix & GetSectionName(inID)
    End Function
    ''' <summary>
    ''' Picks a caption above every ID found in inOldList: it takes the highest parsed ID, adds one
    ''' and never goes below inID. Example with prefix Sect: and format 1,2,3: old captions Sect:2
    ''' and Sect:5 give highest 5, so inID 3 yields Sect:6 and inID 9 yields Sect:9. With no list or
    ''' no usable captions the search starts from 1, so the result is at least 2.
    ''' </summary>
    Public Function GetSectionCaption(ByVal inID As Integer, ByVal inOldList() As String) As String
        Dim tempID As Integer
        Dim Txt As String

        tempID = 1

        If Not inOldList Is Nothing Then
            For Each Txt In inOldList
                If Txt <> "" Then
                    Dim beg As Integer
                    Dim pos As Integer
                    beg = Txt.Length
                    ' Anything before the prefix is dropped, e.g. Beam Sect:4 becomes Sect:4.
                    ' String.IndexOf and Replace compare case-sensitively, unlike the = tests in
                    ' this file. A caption written with another prefix therefore keeps its whole
                    ' text, and for the numeric formats CInt then throws on it.
                    pos = Txt.IndexOf(Me.SectPrefix)
                    If pos >= 0 Then _
                        Txt = Txt.Substring(pos, beg - pos)

                    ' Removes every occurrence of the prefix, leaving only the ID text, e.g. 4 or
                    ' C.
                    Txt = Txt.Replace(Me.SectPrefix, "")
                    Dim trueID As Integer
                    If Txt <> "" Then
                        ' Turns the ID text back into a number. The numeric formats use CInt,
                        ' which throws on text that is not a number. The letter format takes the
                        ' code of the first character minus 64, so C gives 3 and a lowercase c
                        ' gives 35. Results of 0 or less are ignored.
                        Select Case Me.SectFormat
                            Case "1,2,3"
                                trueID = CInt(Txt)
                            Case "A,B,C"
                                trueID = Asc(Txt) - 64
                            Case Else
                                trueID = CInt(Txt)
                        End Select
                        If trueID > 0 Then _
                         tempID = Math.Max(trueID, tempID)
                    End If
                End If
            Next Txt

        End If
        tempID = Math.Max(inID, tempID + 1) 'make sure it isn't < inID

        GetSectionCaption = Me.SectPrefix & GetSectionName(tempID)
    End Function

End Structure
''' <summary>
''' Table of default scale records indexed by DetModelTypes value, with slot 0 unused. A
''' default-constructed instance has Items Nothing, so Count, Duplicate and the loops need New or
''' InitializeForUnits to have run first.
''' </summary>
Public Structure sDODefObjScales
    Public Items() As sDODefObjScale


    ''' <summary>
    ''' The argument is not read. The constructor allocates slots 0 to 11 and fills the listed
    ''' member types with the same values as the first branch of InitializeForUnits. Any slot in 1
    ''' to 11 not named by one of these enum members keeps a default record with zero scales and
    ''' Nothing strings.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)
        Const MaxID As Integer = 11 '0 is nothing, first ID is 1 so 0 is nothing form obj
        ReDim Me.Items(MaxID)

        Me.Items(DetModelTypes.SlabMod) = New sDODefObjScale(48, 24, 96, 2)   'Slab 
        Me.Items(DetModelTypes.BeamMod) = New sDODefObjScale(48, 24, 96, 3)   'Beam 
        Me.Items(DetModelTypes.MatMod) = New sDODefObjScale(48, 24, 96, 2)   'Mat 
        Me.Items(DetModelTypes.FootingMod) = New sDODefObjScale(48, 24, 96, 2)   'Footing
        Me.Items(DetModelTypes.ColumnMod) = New sDODefObjScale(48, 18, 96, 1)   'Column 
        Me.Items(DetModelTypes.WallMod) = New sDODefObjScale(36, 24, 96, 2)   'Wall 
        Me.Items(DetModelTypes.ArCWMod) = New sDODefObjScale(36, 24, 96, 2)   'cast-in-place Arch Wall
        Me.Items(DetModelTypes.RectWMod) = New sDODefObjScale(72, 48, 72, 2)   'Rect Wall 
        Me.Items(DetModelTypes.StlBmMod) = New sDODefObjScale(48, 18, 96, 2)   'Steel Beam
        Me.Items(DetModelTypes.StlColMod) = New sDODefObjScale(48, 18, 96, 2)   'Steel Column


    End Sub
    ''' <summary>
    ''' Rebuilds the table from a unit code. Codes 1 to 4 take the constructor's values; any other
    ''' code takes the second set, e.g. slab scales 50, 25 and 100 instead of 48, 24 and 96. The
    ''' array is replaced, so earlier edits and preference updates are lost and UpdateFromPrefs must
    ''' run again to reapply them.
    ''' </summary>
    Public Sub InitializeForUnits(ByVal inUnitCode As Integer)
        Select Case inUnitCode
            Case 1, 2, 3, 4
                'imperial
                Const MaxID As Integer = 11 '0 is nothing, first ID is 1 so 0 is nothing form obj
                ReDim Me.Items(MaxID)

                Me.Items(DetModelTypes.SlabMod) = New sDODefObjScale(48, 24, 96, 2)   'Slab 
                Me.Items(DetModelTypes.BeamMod) = New sDODefObjScale(48, 24, 96, 3)   'Beam 
                Me.Items(DetModelTypes.MatMod) = New sDODefObjScale(48, 24, 96, 2)   'Mat 
                Me.Items(DetModelTypes.FootingMod) = New sDODefObjScale(48, 24, 96, 2)   'Footing
                Me.Items(DetModelTypes.ColumnMod) = New sDODefObjScale(48, 18, 96, 1)   'Column 
                Me.Items(DetModelTypes.WallMod) = New sDODefObjScale(36, 24, 96, 2)   'Wall 
                Me.Items(DetModelTypes.ArCWMod) = New sDODefObjScale(36, 24, 96, 2)   'cast-in-place Arch Wall
                Me.Items(DetModelTypes.RectWMod) = New sDODefObjScale(72, 48, 72, 2)   'Rect Wall 
                Me.Items(DetModelTypes.StlBmMod) = New sDODefObjScale(48, 18, 96, 2)   'Steel Beam
                Me.Items(DetModelTypes.StlColMod) = New sDODefObjScale(48, 18, 96, 2)   'Steel Column

            Case Else
                'metric
                Const MaxID As Integer = 11 '0 is nothing, first ID is 1 so 0 is nothing form obj
                ReDim Me.Items(MaxID)

                Me.Items(DetModelTypes.SlabMod) = New sDODefObjScale(50, 25, 100, 2)   'Slab 
                Me.Items(DetModelTypes.BeamMod) = New sDODefObjScale(50, 25, 100, 3)   'Beam 
                Me.Items(DetModelTypes.MatMod) = New sDODefObjScale(50, 25, 100, 2)   'Mat 
                Me.Items(DetModelTypes.FootingMod) = New sDODefObjScale(50, 24, 100, 2)   'Footing
                Me.Items(DetModelTypes.ColumnMod) = New sDODefObjScale(50, 18, 100, 1)   'Column 
                Me.Items(DetModelTypes.WallMod) = New sDODefObjScale(40, 25, 100, 2)   'Wall 
                Me.Items(DetModelTypes.ArCWMod) = New sDODefObjScale(40, 25, 100, 2)   'cast-in-place Arch Wall
                Me.Items(DetModelTypes.RectWMod) = New sDODefObjScale(75, 50, 75, 2)   'Rect Wall 
                Me.Items(DetModelTypes.StlBmMod) = New sDODefObjScale(50, 20, 100, 2)   'Steel Beam
                Me.Items(DetModelTypes.StlColMod) = New sDODefObjScale(50, 20, 100, 2)   'Steel Column

        End Select
    End Sub
    ''' <summary>
    ''' Builds a new array with the same upper bound and copies slots 1 to Count; slot 0 is left
    ''' default. The records hold only numbers and strings, so the copy shares nothing that can
    ''' change, and editing one table never alters the other.
    ''' </summary>
    Public Function Duplicate() As sDODefObjScales
        Dim UB As Integer
        UB = Me.Count

        Dim tempArray(UB) As sDODefObjScale
        Dim i As Integer

        For i = 1 To UB
            tempArray(i) = Me.Items(i)

        Next i
        Duplicate.Items = tempArray

    End Function

    ''' <summary>
    ''' Returns the upper bound, not the length: 11 after New or InitializeForUnits, which matches
    ''' loops that run from 1 and skip slot 0.
    ''' </summary>
    Public Function Count() As Integer
        Count = Me.Items.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' Reads and writes a slot by model type. A structure is returned by value, so calling a
    ''' changing method such as ModifyUsingFactor on the Get result alters only a copy. Change a
    ''' local value and assign it back through Set instead.
    ''' </summary>
    Default Public Property Item(ByVal Index As DetModelTypes) As sDODefObjScale
        Get
            Item = Me.Items(Index)
        End Get
        Set(ByVal Value As sDODefObjScale)
            Me.Items(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Applies the factor to every slot from 1 to Count in place, since calls on array elements act
    ''' on the stored records.
    ''' </summary>
    Public Sub ModifyUsingFactor(ByRef inFact As Single)
        Dim UB As Integer
        UB = Me.Count
        Dim i As Integer
        For i = 1 To UB
            Me.Items(i).ModifyUsingFactor(inFact)
        Next i

    End Sub
    ''' <summary>
    ''' Same loop, snapping each record's scaled values through FindMatchUsingFactor.
    ''' </summary>
    Public Sub FindMatchUsingFactor(ByRef inFact As Single)
        Dim UB As Integer
        UB = Me.Count
        Dim i As Integer
        For i = 1 To UB
            Me.Items(i).FindMatchUsingFactor(inFact)
        Next i
    End Sub
    ''' <summary>
    ''' Refreshes each listed slot from its member preference set. The arch wall slot reads the wall
    ''' set and the rect wall slot reads the column set, so editing those sets also changes these
    ''' slots.
    ''' </summary>
    Public Function UpdateFromPrefs() As FunctionResponse
        Me.Items(DetModelTypes.SlabMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSlab))   'Slab 
        Me.Items(DetModelTypes.BeamMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainBeam))   'Beam 
        Me.Items(DetModelTypes.MatMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainMat))   'Mat 
        Me.Items(DetModelTypes.FootingMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainFooting))   'Footing
        Me.Items(DetModelTypes.ColumnMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainColumn))   'Column 
        Me.Items(DetModelTypes.WallMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainWall))   'Wall 
        Me.Items(DetModelTypes.ArCWMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainWall))   'arch cast-in-place walls #1 and #2
        Me.Items(DetModelTypes.RectWMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainColumn)) 'Rect Wall
        Me.Items(DetModelTypes.StlBmMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSBeam))   'Steel Beam
        Me.Items(DetModelTypes.StlColMod).UpdateFromPrefs(cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSColumn))   'Steel Column

    End Function

End Structure
''' <summary>
''' Slab detailing preferences: curtailment switches, rebar end codes for bar ends, curtailment,
''' laps and cuts, section display options, and the nested scale, selection, curtailment and callout
''' records.
''' </summary>
Public Structure sDOPrefSlab
    Public UseRules As Boolean
    Public UseAst As Boolean
    Public DetailAllBars As Boolean
    Public DetailAboveTypical As Boolean

    Public RebarEndCode As RebarEndCodes

    Public RebarCurtailCode As RebarEndCodes
    Public RebarLapCode As RebarEndCodes
    Public RebarCutCode As RebarEndCodes

    Public ShowTwoLayersInXS As Boolean
    Public ShowXSBarsInSection As Boolean
    Public AddOutlineForZOffset As Boolean

    Public DefScales As sDODefObjScale 'as in 3/8"=1'-0"; 1/4" xs; 1/8" frames
    Public BarSelect As sDOBarSelectRuleSlab
    Public BarCurtail As sDOBarCurtailRulesSlabStrip
    Public BarCall As sDOBarCallRule
    Public TopCallOffsets As sDOBarCallOffsets
    Public BotCallOffsets As sDOBarCallOffsets

    ''' <summary>
    ''' Only the three listed standards set end codes; for any other standard the codes keep their
    ''' current values. BarCurtail is rebuilt for every standard, which discards earlier curtailment
    ''' edits.
    ''' </summary>
    Public Sub InitialzeForStandards(ByVal inStandards As DetStandards)
        With Me
            Select Case inStandards
                Case DetStandards.ACI_315_05, DetStandards.BS_8666_05, DetStandards.Indian
                    .RebarEndCode = RebarEndCodes.Bend90

                    .RebarCurtailCode = RebarEndCodes.Cut
                    .RebarLapCode = RebarEndCodes.Joggle 'don't actually need for slabs
                    .RebarCutCode = RebarEndCodes.Cut
            End Select
            .BarCurtail = New sDOBarCurtailRulesSlabStrip(inStandards)

        End With

    End Sub
    ''' <summary>
    ''' Loads the slab preference set and fills every part in turn: switches and end codes, then the
    ''' scale record, then bar selection and callout flags, then fixed callout offsets. The end-code
    ''' entries are read with ToString, so they must be present, because a Nothing entry throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function UpdateFromPrefs() As FunctionResponse
        Dim Prefs As cDetPreferance

        Prefs = cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSlab)
        Me.UseRules = CBool(Prefs.Item(DetPrefOptsMainSlab.CurtUsingRules.ToString))
        Me.UseAst = CBool(Prefs.Item(DetPrefOptsMainSlab.CurtUsingArea.ToString))
        Me.DetailAllBars = CBool(Prefs.Item(DetPrefOptsMainSlab.DetailAllBars.ToString))
        Me.DetailAboveTypical = CBool(Prefs.Item(DetPrefOptsMainSlab.DetailAboveTypical.ToString))
        Me.RebarEndCode = mDetailingPrefernces.GetRebarEndCodeFromText(Prefs.Item("RebarEndCode").ToString, RebarEndCodes.Bend90)

        Me.RebarCurtailCode = mDetailingPrefernces.GetRebarEndCodeFromText(Prefs.Item("RebarCurtailCode").ToString, RebarEndCodes.Curtail)
        Me.RebarLapCode = mDetailingPrefernces.GetRebarEndCodeFromText(Prefs.Item("RebarLapCode").ToString, RebarEndCodes.Curtail)
        Me.RebarCutCode = mDetailingPrefernces.GetRebarEndCodeFromText(Prefs.Item("RebarCutCode").ToString, RebarEndCodes.Curtail)
        Me.ShowTwoLayersInXS = CBool(Prefs.Item("ShowTwoLayersInXS"))
        Me.ShowXSBarsInSection = CBool(Prefs.Item("ShowXSBarsInSection"))

        Me.AddOutlineForZOffset = CBool(Prefs.Item("AddOutlineForZOffset"))
        'scale info
        Dim xScale As String
        ' This block mirrors sDODefObjScale.UpdateFromPrefs but reads SlabPlan and SlabSection
        ' instead of Elevation and Section, so a change to one needs the same change in the other.
        ' It updates DefScales in place and does not touch the per-type table in sDODefObjScales.
        xScale = CStr(Prefs.Item("SlabPlan"))

        Dim xsScale As String
        xsScale = CStr(Prefs.Item("SlabSection"))

        Dim SectionFormat As String
        SectionFormat = CStr(Prefs.Item("SectionNoFormat"))


        Dim NoXSPerDir As Integer

        NoXSPerDir = CInt(Prefs.Item("SectEachDirection"))

        Dim IDPrefix As String
        IDPrefix = CStr(Prefs.Item("MemberIDPrefix"))

        Dim NoXSPerSpan As Integer

        NoXSPerSpan = CInt(Prefs.Item("SectEachSpan"))


        If xScale <> "" Then _
          Me.DefScales.ScaleX = cAppDet.DrgScales.GetFactor(xScale, Me.DefScales.ScaleX)
        If xsScale <> "" Then _
           Me.DefScales.ScaleXsX = cAppDet.DrgScales.GetFactor(xsScale, Me.DefScales.ScaleXsX)
        If SectionFormat <> "" Then Me.DefScales.SectFormat = SectionFormat

        If IDPrefix <> "" Then Me.DefScales.MembIDPrefix = IDPrefix

        If NoXSPerDir > 0 Then Me.DefScales.NoOfXS = NoXSPerDir
        If NoXSPerSpan > 0 Then Me.DefScales.NoOfXS = NoXSPerSpan


        ' Always applied, as in sDODefObjScale: prefix Sect: and a framing scale twice the plan
        ' scale, e.g. 48 gives 96.
        Me.DefScales.SectPrefix = "Sect:"
        Me.DefScales.ScaleFraming = 2 * Me.DefScales.ScaleX

        ' Bar selection reads the same slab preference set.
        Me.BarSelect.UpdateFromPrefs(Prefs)

        'edit options for call outs
        Me.BarCall.UpdateFromPrefs(Prefs)

        ' Fixed offsets set through the three-value constructor, so Dx and Dy stay 0 and
        ' preferences do not affect them.
        Me.TopCallOffsets = New sDOBarCallOffsets(0.3, 0.45, 4)
        Me.BotCallOffsets = New sDOBarCallOffsets(0.25, 0.35, 4)

    End Function

    ''' <summary>
    ''' Writes the end codes as enum names and ShowTwoLayersInXS as True or False text, under the
    ''' keys UpdateFromPrefs reads. ShowXSBarsInSection, AddOutlineForZOffset and the other fields
    ''' are not written back, so their edits are lost on the next UpdateFromPrefs.
    ''' </summary>
    Public Sub UpdatePrefsAfterEdit()
        Dim Prefs As cDetPreferance

        Prefs = cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSlab)

        'store current setting
        Prefs.Item("RebarEndCode") = Me.RebarEndCode.ToString

        'store current setting
        Prefs.Item("RebarCurtailCode") = Me.RebarCurtailCode.ToString
        Prefs.Item("RebarLapCode") = Me.RebarLapCode.ToString
        Prefs.Item("RebarCutCode") = Me.RebarCutCode.ToString
        Prefs.Item("ShowTwoLayersInXS") = Me.ShowTwoLayersInXS.ToString
    End Sub

    ''' <summary>
    ''' Only the bar selection rules are converted; scales and callout offsets stay as set.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        Me.BarSelect.ConvertToModelUnits()

    End Sub
    ''' <summary>
    ''' Overwrites six callout flags for editing: spacing, extents and designation on; number, bar
    ''' mark and ShowTBMark off. ShowBars, ShowAllBars, ShowPlacement and MakeBarTable keep their
    ''' values. Call ReSetRebarCallOpts afterwards to reload the preference values.
    ''' </summary>
    Public Sub SetRebarCallOptsForEditing()
        With Me.BarCall
            .ShowNumber = False
            .ShowSpacing = True
            .ShowExtents = True
            .ShowDesig = True
            .ShowBarMark = False
            .ShowTBMark = False
        End With
    End Sub
    ''' <summary>
    ''' Rereads every flag that sDOBarCallRule.UpdateFromPrefs handles from the slab preference set,
    ''' to reverse SetRebarCallOptsForEditing.
    ''' </summary>
    Public Sub ReSetRebarCallOpts()
        Dim Prefs As cDetPreferance

        Prefs = cAppDet.PrefSets.Memb.GetMainPreference(DetPrefOptsMain.DetPrefOptsMainSlab)
        Me.BarCall.UpdateFromPrefs(Prefs)
    End Sub


    ''' <summary>
    ''' Writes a node named inXMLTag that holds only the curtailment rules, nested one tab level
    ''' deeper. The other slab settings come from preferences and are not saved here.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        inFile.WriteNodeStart(inXMLTag, inTabs)
        Me.BarCurtail.WriteToXML(inFile, inTabs + 1, "BarCurtail")
        inFile.WriteNodeEnd(inXMLTag, inTabs)

    End Function
    ''' <summary>
    ''' Reads lines until inEndTag or end of file. A BarCurtail tag hands the reader to BarCurtail
    ''' together with that node's own end tag, and other tags are skipped. Option Compare Text makes
    ''' the tag matching case-insensitive.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "BarCurtail"
                    Me.BarCurtail.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
    End Function
End Structure
