' Holds the rebar selection limits and preferred bar sizes for beams, slabs, mats and footings as
' four value-type rule sets. Each set is filled from a cDetPreferance lookup and then scaled to
' model units. UpdateFromPrefs writes the raw preference values over the fields, so
' ConvertToModelUnits must run after it, not before. ConvertToModelUnits rewrites only length
' fields, through cApp.WorkUnits; sizes, counts, percentages and flags stay as read. The slab and
' mat sets can also copy their typical X/Y bar layout into an sDOTypicalBarRule.
Imports System


''' <summary>
''' Beam rule set. The V fields are read from the stirrup preferences, and the T and B fields from
''' the top and bottom bar preferences. Because this is a Structure, assigning it to another
''' variable copies every field.
''' </summary>
Public Structure sDOBarSelectRuleBeam
    Public MinSizeM As String
    Public MaxSizeM As String
    ''' <summary>
    ''' Not backed by a preference: both New and UpdateFromPrefs set it to 100.
    ''' </summary>
    Public MaxBarNo As Double
    Public ExcessAst As Double
    Public MinBarLen As Double
    Public PrefSizeT As String
    Public PrefSizeB As String
    Public PrefSizeV As String

    Public MinSizeV As String
    Public MaxSizeV As String
    Public MinSpacing As Double
    Public MaxSpacing As Double
    Public EnforceMinAst As Boolean
    Public MinAstT As Double
    Public MinAstB As Double
    Public UseHangerBar As Boolean
    Public MinLapL As Double

    Public MinTopBarSize As String
    Public MinTopBarNo As Integer
    Public MinBotBarSize As String
    Public MinBotBarNo As Integer
    Public TypTopBarSize As String
    Public TypTopBarNo As Integer
    Public TypBotBarSize As String
    Public TypBotBarNo As Integer
    ''' <summary>
    ''' UpdateFromPrefs sets this to a fixed 2 rather than reading it from preferences, and
    ''' ConvertToModelUnits does not rescale it.
    ''' </summary>
    Public StartStirrupX As Double

    Public XMLTag As String

    ''' <summary>
    ''' inDef is never read. VB does not allow a Structure to declare a parameterless constructor,
    ''' so a parameter is needed to run these defaults. Fields not assigned here keep their type
    ''' defaults: Nothing for strings, 0 for numbers, False for flags.
    ''' </summary>
    Public Sub New(ByVal inDef As Integer)
        MinSizeM = "#4"
        MaxSizeM = "#9"
        MinSizeV = "#3"
        MaxSizeV = "#6"
        ExcessAst = 20
        MinSpacing = 3
        MaxSpacing = 24
        MinBarLen = 24
        PrefSizeT = "#6"
        PrefSizeB = "#6"
        PrefSizeV = "#3"
        MaxBarNo = 100
    End Sub

    ''' <summary>
    ''' Every value comes from the inPref indexer and is converted to the field's type on
    ''' assignment, for example to Boolean for EnforceMinAst or Integer for the bar counts. Call it
    ''' on a variable, not on a property or collection item that returns a copy, or the values are
    ''' lost with the copy.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        StartStirrupX = 2
        ' The key is the enum member's name as text, so SmallestBarSize becomes the string
        ' "SmallestBarSize". Renaming an enum member changes the key that is looked up.
        MinSizeM = inPref(DetPrefOptsMainBeam.SmallestBarSize.ToString)
        MaxSizeM = inPref(DetPrefOptsMainBeam.LargestBarSize.ToString)
        MinSizeV = inPref(DetPrefOptsMainBeam.SmallestStirrupSize.ToString)
        MaxSizeV = inPref(DetPrefOptsMainBeam.LargestStirrupSize.ToString)
        ExcessAst = inPref(DetPrefOptsMainBeam.MaxExcessArea.ToString)
        MinSpacing = inPref(DetPrefOptsMainBeam.MinStirrupSp.ToString)
        MaxSpacing = inPref(DetPrefOptsMainBeam.MaxStirrupSp.ToString)
        MinBarLen = inPref(DetPrefOptsMainBeam.SmallestBarLength.ToString)
        EnforceMinAst = inPref(DetPrefOptsMainBeam.EnforceMinAst.ToString)
        ' The top and bottom minimum-area values are read as plain numbers and are not rescaled by
        ' ConvertToModelUnits.
        MinAstT = inPref(DetPrefOptsMainBeam.TopBarPercent.ToString)
        MinAstB = inPref(DetPrefOptsMainBeam.BotBarPercent.ToString)


        PrefSizeT = inPref(DetPrefOptsMainBeam.TopBarSize.ToString)
        PrefSizeB = inPref(DetPrefOptsMainBeam.BotBarSize.ToString)
        PrefSizeV = inPref(DetPrefOptsMainBeam.StirrupSize.ToString)
        MinLapL = inPref(DetPrefOptsMainBeam.MinLapL.ToString)

        ' The minimum and typical bar counts are Integer fields, so the preference values are
        ' converted to whole numbers on assignment.
        MinTopBarSize = inPref(DetPrefOptsMainBeam.MinTopBarSize.ToString)
        MinTopBarNo = inPref(DetPrefOptsMainBeam.MinTopBarNo.ToString)
        MinBotBarSize = inPref(DetPrefOptsMainBeam.MinBotBarSize.ToString)
        MinBotBarNo = inPref(DetPrefOptsMainBeam.MinBotBarNo.ToString)
        TypTopBarSize = inPref(DetPrefOptsMainBeam.TypTopBarSize.ToString)
        TypTopBarNo = inPref(DetPrefOptsMainBeam.TypTopBarNo.ToString)
        TypBotBarSize = inPref(DetPrefOptsMainBeam.TypBotBarSize.ToString)
        TypBotBarNo = inPref(DetPrefOptsMainBeam.TypBotBarNo.ToString)

        ' Setting the value again here replaces any other value written since New, so MaxBarNo is
        ' always 100 after this call.
        MaxBarNo = 100
    End Function

    ''' <summary>
    ''' Rescales only MinSpacing, MaxSpacing, MinBarLen and MinLapL. Each line overwrites the field
    ''' with its converted value, so every call rescales whatever is currently stored. Run it once,
    ''' after UpdateFromPrefs.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        MinSpacing = cApp.WorkUnits.ConvertToModelUnits(MinSpacing, DataTypes.Length)
        MaxSpacing = cApp.WorkUnits.ConvertToModelUnits(MaxSpacing, DataTypes.Length)
        MinBarLen = cApp.WorkUnits.ConvertToModelUnits(MinBarLen, DataTypes.Length)
        MinLapL = cApp.WorkUnits.ConvertToModelUnits(MinLapL, DataTypes.Length)
    End Sub



End Structure


''' <summary>
''' Slab rule set. Besides the general size, count and spacing limits, it holds the column and
''' middle strip sizes and minimum percentages, the waffle top-slab and rib bars, the bars around
''' openings, and the typical top and bottom bars in X and Y. Unlike the beam set it has no
''' constructor, so every field starts at its type default until UpdateFromPrefs runs.
''' </summary>
Public Structure sDOBarSelectRuleSlab
    Public MinSizeM As String
    Public MaxSizeM As String
    Public MinBarNo As Integer
    Public MaxBarNo As Integer
    Public ExcessAst As Double
    Public MinSpacing As Double
    Public MaxSpacing As Double
    Public MinBarLen As Double

    Public ColStripTopSize As String
    Public ColStripBotSize As String
    Public MidStripTopSize As String
    Public MidStripBotSize As String
    Public EnforceMinAst As Boolean
    Public ColStripTopPercent As Double
    Public ColStripBotPercent As Double
    Public MidStripTopPercent As Double
    Public MidStripBotPercent As Double

    Public WaffleTopSlabBarSize As String
    Public WaffleTopSlabBarSp As Double

    Public RibTopBarSize As String
    Public RibTopBarNo As Integer
    Public RibBotBarSize As String
    Public RibBotBarNo As Integer
    Public RibStirrupSize As String
    Public RibStirrupNo As Double

    Public OpeningsBarSize As String
    Public OpeningsEdgeBarNo As Integer
    Public OpeningsBarExtension As Double

    Public TopBarXDirSize As String
    Public TopBarXDirSp As Double
    Public BotBarXDirSize As String
    Public BotBarXDirSp As Double

    Public TopBarYDirSize As String
    Public TopBarYDirSp As Double
    Public BotBarYDirSize As String
    Public BotBarYDirSp As Double


    ''' <summary>
    ''' Reads each field by the name of the matching DetPrefOptsMainSlab member. tPref is only a
    ''' second reference to inPref. Values are converted to each field's type on assignment.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        Dim tPref As cDetPreferance = inPref
        MinSizeM = tPref(DetPrefOptsMainSlab.SmallestBarSize.ToString)
        MaxSizeM = tPref(DetPrefOptsMainSlab.LargestBarSize.ToString)
        MinBarNo = tPref(DetPrefOptsMainSlab.MinBarNo.ToString)
        MaxBarNo = tPref(DetPrefOptsMainSlab.MaxBarNo.ToString)
        ExcessAst = tPref(DetPrefOptsMainSlab.MaxExcessArea.ToString)
        MinSpacing = tPref(DetPrefOptsMainSlab.MinBarSp.ToString)
        MaxSpacing = tPref(DetPrefOptsMainSlab.MaxBarSp.ToString)
        MinBarLen = tPref(DetPrefOptsMainSlab.SmallestBarLength.ToString)

        ' These four strip sizes are later copied by GetTypicalBarRules into the matching strip
        ' fields of sDOTypicalBarRule.
        ColStripTopSize = tPref(DetPrefOptsMainSlab.ColStripTop.ToString)
        ColStripBotSize = tPref(DetPrefOptsMainSlab.ColStripBot.ToString)
        MidStripTopSize = tPref(DetPrefOptsMainSlab.MidStripTop.ToString)
        MidStripBotSize = tPref(DetPrefOptsMainSlab.MidStripBot.ToString)
        EnforceMinAst = tPref(DetPrefOptsMainSlab.EnforceMinAst.ToString)
        ' The four strip percentages are kept as read; ConvertToModelUnits treats them as ratios,
        ' not lengths.
        ColStripTopPercent = tPref(DetPrefOptsMainSlab.ColStripTopPercent.ToString)
        ColStripBotPercent = tPref(DetPrefOptsMainSlab.ColStripBotPercent.ToString)
        MidStripTopPercent = tPref(DetPrefOptsMainSlab.MidStripTopPercent.ToString)
        MidStripBotPercent = tPref(DetPrefOptsMainSlab.MidStripBotPercent.ToString)

        ' WaffleTopSlabBarSp is a length, and ConvertToModelUnits rescales it; the size string is
        ' kept as read.
        WaffleTopSlabBarSize = tPref(DetPrefOptsMainSlab.WaffleTopSlabBarSize.ToString)
        WaffleTopSlabBarSp = tPref(DetPrefOptsMainSlab.WaffleTopSlabBarSp.ToString)

        ' None of the rib counts or sizes are rescaled. RibStirrupNo is a Double while the other
        ' rib counts are Integer, so a fractional preference value survives only for stirrups.
        RibTopBarSize = tPref(DetPrefOptsMainSlab.RibTopBarSize.ToString)
        RibTopBarNo = tPref(DetPrefOptsMainSlab.RibTopBarNo.ToString)
        RibBotBarSize = tPref(DetPrefOptsMainSlab.RibBotBarSize.ToString)
        RibBotBarNo = tPref(DetPrefOptsMainSlab.RibBotBarNo.ToString)
        RibStirrupSize = tPref(DetPrefOptsMainSlab.RibStirrupSize.ToString)
        RibStirrupNo = tPref(DetPrefOptsMainSlab.RibStirrupNo.ToString)

        ' OpeningsBarExtension is the only one of these three fields treated as a length by
        ' ConvertToModelUnits.
        OpeningsBarSize = tPref(DetPrefOptsMainSlab.OpeningsBarSize.ToString)
        OpeningsEdgeBarNo = tPref(DetPrefOptsMainSlab.OpeningsEdgeBarNo.ToString)
        OpeningsBarExtension = tPref(DetPrefOptsMainSlab.OpeningsBarExtension.ToString)

        ' The X-direction and Y-direction typical bars are the inputs that GetTypicalBarRules
        ' later copies.
        TopBarXDirSize = tPref(DetPrefOptsMainSlab.TopBarXDirSize.ToString)
        TopBarXDirSp = tPref(DetPrefOptsMainSlab.TopBarXDirSp.ToString)
        BotBarXDirSize = tPref(DetPrefOptsMainSlab.BotBarXDirSize.ToString)
        BotBarXDirSp = tPref(DetPrefOptsMainSlab.BotBarXDirSp.ToString)

        TopBarYDirSize = tPref(DetPrefOptsMainSlab.TopBarYDirSize.ToString)
        TopBarYDirSp = tPref(DetPrefOptsMainSlab.TopBarYDirSp.ToString)
        BotBarYDirSize = tPref(DetPrefOptsMainSlab.BotBarYDirSize.ToString)
        BotBarYDirSp = tPref(DetPrefOptsMainSlab.BotBarYDirSp.ToString)

    End Function

    ''' <summary>
    ''' Converts the limit lengths, the opening extension, the four typical X/Y spacings and the
    ''' waffle top slab spacing. Every other field keeps the value read from preferences.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        MinSpacing = cApp.WorkUnits.ConvertToModelUnits(MinSpacing, DataTypes.Length)
        MaxSpacing = cApp.WorkUnits.ConvertToModelUnits(MaxSpacing, DataTypes.Length)
        MinBarLen = cApp.WorkUnits.ConvertToModelUnits(MinBarLen, DataTypes.Length)
        OpeningsBarExtension = cApp.WorkUnits.ConvertToModelUnits(OpeningsBarExtension, DataTypes.Length)

        TopBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarXDirSp, DataTypes.Length)
        BotBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBarXDirSp, DataTypes.Length)

        TopBarYDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarYDirSp, DataTypes.Length)
        BotBarYDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBarYDirSp, DataTypes.Length)
        WaffleTopSlabBarSp = cApp.WorkUnits.ConvertToModelUnits(WaffleTopSlabBarSp, DataTypes.Length)
    End Sub

    ''' <summary>
    ''' Copies the typical X/Y sizes and spacings, the EnforceMinAst flag and the four strip sizes
    ''' into a new sDOTypicalBarRule. The spacings are copied as they stand, so the result holds
    ''' model-unit spacings only if ConvertToModelUnits ran first. For example, a converted
    ''' TopBarXDirSp lands in TopXSpacing as the converted number.
    ''' </summary>
    Public Function GetTypicalBarRules() As sDOTypicalBarRule
        Dim tBarRule As New sDOTypicalBarRule

        tBarRule.TopXSize = TopBarXDirSize
        tBarRule.TopXSpacing = TopBarXDirSp
        tBarRule.TopYSize = TopBarYDirSize
        tBarRule.TopYSpacing = TopBarYDirSp
        tBarRule.BotXSize = BotBarXDirSize
        tBarRule.BotXSpacing = BotBarXDirSp
        tBarRule.BotYSize = BotBarYDirSize
        tBarRule.BotYSpacing = BotBarYDirSp
        tBarRule.EnforceMinAst = EnforceMinAst
        tBarRule.ColStripTopSize = ColStripTopSize
        tBarRule.MidStripTopSize = MidStripTopSize
        tBarRule.ColStripBotSize = ColStripBotSize
        tBarRule.MidStripBotSize = MidStripBotSize

        Return tBarRule
    End Function

End Structure

''' <summary>
''' Mat rule set. It has the same general limits as the slab set plus MaxBarLen, but only one
''' preferred top and one preferred bottom size in place of column and middle strip sizes. It has no
''' waffle or rib fields.
''' </summary>
Public Structure sDOBarSelectRuleMat
    Public MinSizeM As String
    Public MaxSizeM As String
    Public MinBarNo As Integer
    Public MaxBarNo As Integer
    Public ExcessAst As Double
    Public MinSpacing As Double
    Public MaxSpacing As Double
    Public MaxBarLen As Double
    Public MinBarLen As Double

    Public PrefSizeT As String
    Public PrefSizeB As String
    Public EnforceMinAst As Boolean
    Public TopBarPercent As Double
    Public BotBarPercent As Double

    Public OpeningsBarSize As String
    Public OpeningsEdgeBarNo As Double
    Public OpeningsBarExtension As Double

    Public TopBarXDirSize As String
    Public TopBarXDirSp As Double
    Public BotBarXDirSize As String
    Public BotBarXDirSp As Double

    Public TopBarYDirSize As String
    Public TopBarYDirSp As Double
    Public BotBarYDirSize As String
    Public BotBarYDirSp As Double


    ''' <summary>
    ''' Reads each field by the name of the matching DetPrefOptsMainMat member and converts it on
    ''' assignment. OpeningsEdgeBarNo is a Double here, unlike the Integer used by the slab set.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        Dim tPref As cDetPreferance = inPref
        MinSizeM = tPref(DetPrefOptsMainMat.SmallestBarSize.ToString)
        MaxSizeM = tPref(DetPrefOptsMainMat.LargestBarSize.ToString)
        MinBarNo = tPref(DetPrefOptsMainMat.MinBarNo.ToString)
        MaxBarNo = tPref(DetPrefOptsMainMat.MaxBarNo.ToString)
        ExcessAst = tPref(DetPrefOptsMainMat.MaxExcessArea.ToString)
        MinSpacing = tPref(DetPrefOptsMainMat.MinBarSp.ToString)
        MaxSpacing = tPref(DetPrefOptsMainMat.MaxBarSp.ToString)
        MaxBarLen = tPref(DetPrefOptsMainMat.MaxBarLength.ToString)
        MinBarLen = tPref(DetPrefOptsMainMat.SmallestBarLength.ToString)

        PrefSizeT = tPref(DetPrefOptsMainMat.TopBarSize.ToString)
        PrefSizeB = tPref(DetPrefOptsMainMat.BotBarSize.ToString)
        EnforceMinAst = tPref(DetPrefOptsMainMat.EnforceMinAst.ToString)
        TopBarPercent = tPref(DetPrefOptsMainMat.TopBarPercent.ToString)
        BotBarPercent = tPref(DetPrefOptsMainMat.BotBarPercent.ToString)

        OpeningsBarSize = tPref(DetPrefOptsMainMat.OpeningsBarSize.ToString)
        OpeningsEdgeBarNo = tPref(DetPrefOptsMainMat.OpeningsEdgeBarNo.ToString)
        OpeningsBarExtension = tPref(DetPrefOptsMainMat.OpeningsBarExtension.ToString)

        TopBarXDirSize = tPref(DetPrefOptsMainMat.TopBarXDirSize.ToString)
        TopBarXDirSp = tPref(DetPrefOptsMainMat.TopBarXDirSp.ToString)
        BotBarXDirSize = tPref(DetPrefOptsMainMat.BotBarXDirSize.ToString)
        BotBarXDirSp = tPref(DetPrefOptsMainMat.BotBarXDirSp.ToString)

        TopBarYDirSize = tPref(DetPrefOptsMainMat.TopBarYDirSize.ToString)
        ' The key names TopBarsYDirSp and BotBatYDirSp are spelled differently from the fields
        ' they fill. The text must match the enum member names exactly, so keep these spellings
        ' unless the enum members are renamed too.
        TopBarYDirSp = tPref(DetPrefOptsMainMat.TopBarsYDirSp.ToString)
        BotBarYDirSize = tPref(DetPrefOptsMainMat.BotBarYDirSize.ToString)
        BotBarYDirSp = tPref(DetPrefOptsMainMat.BotBatYDirSp.ToString)
    End Function

    ''' <summary>
    ''' Same as the slab conversion, but also rescales MaxBarLen and has no waffle spacing to
    ''' convert. Preferred sizes, counts and percentages are left as read.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        MinSpacing = cApp.WorkUnits.ConvertToModelUnits(MinSpacing, DataTypes.Length)
        MaxSpacing = cApp.WorkUnits.ConvertToModelUnits(MaxSpacing, DataTypes.Length)
        MaxBarLen = cApp.WorkUnits.ConvertToModelUnits(MaxBarLen, DataTypes.Length)
        MinBarLen = cApp.WorkUnits.ConvertToModelUnits(MinBarLen, DataTypes.Length)
        OpeningsBarExtension = cApp.WorkUnits.ConvertToModelUnits(OpeningsBarExtension, DataTypes.Length)

        TopBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarXDirSp, DataTypes.Length)
        BotBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBarXDirSp, DataTypes.Length)

        TopBarYDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarYDirSp, DataTypes.Length)
        BotBarYDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBarYDirSp, DataTypes.Length)
    End Sub

    ''' <summary>
    ''' A mat has no column or middle strips, so both top strip sizes get PrefSizeT and both bottom
    ''' strip sizes get PrefSizeB. With PrefSizeT "#6" and PrefSizeB "#5", ColStripTopSize and
    ''' MidStripTopSize are both "#6", and ColStripBotSize and MidStripBotSize are both "#5". The
    ''' spacings are copied as currently stored.
    ''' </summary>
    Public Function GetTypicalBarRules() As sDOTypicalBarRule
        Dim tBarRule As sDOTypicalBarRule

        tBarRule.TopXSize = TopBarXDirSize
        tBarRule.TopXSpacing = TopBarXDirSp
        tBarRule.TopYSize = TopBarYDirSize
        tBarRule.TopYSpacing = TopBarYDirSp
        tBarRule.BotXSize = BotBarXDirSize
        tBarRule.BotXSpacing = BotBarXDirSp
        tBarRule.BotYSize = BotBarYDirSize
        tBarRule.BotYSpacing = BotBarYDirSp
        tBarRule.EnforceMinAst = EnforceMinAst
        tBarRule.ColStripTopSize = PrefSizeT
        tBarRule.MidStripTopSize = PrefSizeT
        tBarRule.ColStripBotSize = PrefSizeB
        tBarRule.MidStripBotSize = PrefSizeB

        Return tBarRule
    End Function

End Structure

''' <summary>
''' Footing rule set. It matches the mat layout field for field, except that MinBarNo and MaxBarNo
''' are Double and the Y-direction spacing fields use the same spelling as their preference keys. It
''' has no GetTypicalBarRules.
''' </summary>
Public Structure sDOBarSelectRuleFooting
    Public MinSizeM As String
    Public MaxSizeM As String
    Public MinBarNo As Double
    Public MaxBarNo As Double
    Public ExcessAst As Double
    Public MinSpacing As Double
    Public MaxSpacing As Double
    Public MaxBarLen As Double
    Public MinBarLen As Double

    Public PrefSizeT As String
    Public PrefSizeB As String
    Public EnforceMinAst As Boolean
    Public TopBarPercent As Double
    Public BotBarPercent As Double

    Public OpeningsBarSize As String
    Public OpeningsEdgeBarNo As Double
    Public OpeningsBarExtension As Double

    Public TopBarXDirSize As String
    Public TopBarXDirSp As Double
    Public BotBarXDirSize As String
    Public BotBarXDirSp As Double

    Public TopBarYDirSize As String
    ''' <summary>
    ''' These two field names match the DetPrefOptsMainFooting members used as their keys, so a
    ''' rename must change both the field and the enum member.
    ''' </summary>
    Public TopBarsYDirSp As Double
    Public BotBarYDirSize As String
    Public BotBatYDirSp As Double


    ''' <summary>
    ''' Reads each field by the name of the matching DetPrefOptsMainFooting member, converting each
    ''' value to the field's type on assignment. Bar counts stay as Double, so a fractional
    ''' preference value is not rounded here.
    ''' </summary>
    Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
        Dim tPref As cDetPreferance = inPref
        MinSizeM = tPref(DetPrefOptsMainFooting.SmallestBarSize.ToString)
        MaxSizeM = tPref(DetPrefOptsMainFooting.LargestBarSize.ToString)
        MinBarNo = tPref(DetPrefOptsMainFooting.MinBarNo.ToString)
        MaxBarNo = tPref(DetPrefOptsMainFooting.MaxBarNo.ToString)
        ExcessAst = tPref(DetPrefOptsMainFooting.MaxExcessArea.ToString)
        MinSpacing = tPref(DetPrefOptsMainFooting.MinBarSp.ToString)
        MaxSpacing = tPref(DetPrefOptsMainFooting.MaxBarSp.ToString)
        MaxBarLen = tPref(DetPrefOptsMainFooting.MaxBarLength.ToString)
        MinBarLen = tPref(DetPrefOptsMainFooting.SmallestBarLength.ToString)

        PrefSizeT = tPref(DetPrefOptsMainFooting.TopBarSize.ToString)
        PrefSizeB = tPref(DetPrefOptsMainFooting.BotBarSize.ToString)
        EnforceMinAst = tPref(DetPrefOptsMainFooting.EnforceMinAst.ToString)
        TopBarPercent = tPref(DetPrefOptsMainFooting.TopBarPercent.ToString)
        BotBarPercent = tPref(DetPrefOptsMainFooting.BotBarPercent.ToString)

        OpeningsBarSize = tPref(DetPrefOptsMainFooting.OpeningsBarSize.ToString)
        OpeningsEdgeBarNo = tPref(DetPrefOptsMainFooting.OpeningsEdgeBarNo.ToString)
        OpeningsBarExtension = tPref(DetPrefOptsMainFooting.OpeningsBarExtension.ToString)

        TopBarXDirSize = tPref(DetPrefOptsMainFooting.TopBarXDirSize.ToString)
        TopBarXDirSp = tPref(DetPrefOptsMainFooting.TopBarXDirSp.ToString)
        BotBarXDirSize = tPref(DetPrefOptsMainFooting.BotBarXDirSize.ToString)
        BotBarXDirSp = tPref(DetPrefOptsMainFooting.BotBarXDirSp.ToString)

        TopBarYDirSize = tPref(DetPrefOptsMainFooting.TopBarYDirSize.ToString)
        TopBarsYDirSp = tPref(DetPrefOptsMainFooting.TopBarsYDirSp.ToString)
        BotBarYDirSize = tPref(DetPrefOptsMainFooting.BotBarYDirSize.ToString)
        BotBatYDirSp = tPref(DetPrefOptsMainFooting.BotBatYDirSp.ToString)
    End Function

    ''' <summary>
    ''' Converts the limit lengths, the opening extension and the four typical X/Y spacings in
    ''' place. Call it once after UpdateFromPrefs. It acts on
    ''' this instance only, so conversions made on a copy do not carry back.
    ''' </summary>
    Public Sub ConvertToModelUnits()
        MinSpacing = cApp.WorkUnits.ConvertToModelUnits(MinSpacing, DataTypes.Length)
        MaxSpacing = cApp.WorkUnits.ConvertToModelUnits(MaxSpacing, DataTypes.Length)
        MaxBarLen = cApp.WorkUnits.ConvertToModelUnits(MaxBarLen, DataTypes.Length)
        MinBarLen = cApp.WorkUnits.ConvertToModelUnits(MinBarLen, DataTypes.Length)
        OpeningsBarExtension = cApp.WorkUnits.ConvertToModelUnits(OpeningsBarExtension, DataTypes.Length)

        TopBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarXDirSp, DataTypes.Length)
        BotBarXDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBarXDirSp, DataTypes.Length)

        ' The Y-direction spacings are rescaled under their own field names, the same ones
        ' UpdateFromPrefs assigns.
        TopBarsYDirSp = cApp.WorkUnits.ConvertToModelUnits(TopBarsYDirSp, DataTypes.Length)
        BotBatYDirSp = cApp.WorkUnits.ConvertToModelUnits(BotBatYDirSp, DataTypes.Length)
    End Sub
End Structure
