' Shared enumerations for the detailing code: curve and coordinate kinds, data categories, drawing
' colours and arrowheads, design codes, and the option slots of each detailing preference set. The
' option-set enums number their members from zero in a fixed order. Several of them end in a
' SeqID, or in Ok and Cancel, placed one past the last option. Many members rely on implicit
' numbering, so inserting a member in the middle shifts every later value. Some enums give one
' value to two names, and then the value alone cannot tell which name was meant.
Option Strict OFF
Option Explicit ON

''' <summary>
''' Explicit values keep each curve kind's number fixed; each closed variant sits directly after its
''' open form (Cardinal 7, CardinalClosed 8).
''' </summary>
Public Enum CurveTypes
    None = 0
    Linear = 1
    Circular = 2   'needs 3 pts
    Multilinear = 3
    Hermite = 4 'curve with tangents
    Bezier4Pt = 5
    BezierCont = 6  'curve with cont tangents
    Cardinal = 7
    CardinalClosed = 8
    BSpline = 9
    BSplineClosed = 10
End Enum
''' <summary>
''' Model, projected and device spaces are numbered 0 to 2 in that order.
''' </summary>
Public Enum CoordinateTypes
    Model = 0
    Projected = 1
    Device = 2
End Enum


''' <summary>
''' Numbered implicitly from GenNumber = 0, so Length is 7 and Weight is 30; adding a member
''' anywhere but the end renumbers all that follow.
''' </summary>
Public Enum DataTypes
    GenNumber
    GenString
    IntNumber
    Percentage
    YesNo
    TrueFalse

    '--combo values
    XSSize
    Length
    Area
    Force
    Stress
    Moment

    'rebar slections
    RebarDia
    RebarArea
    RebarAreaPerL
    RebarSpacing
    StirrupType

    Angle

    '----for boq calcs-----
    BOQLength
    BOQWeight
    BOQWPerL
    BOQArea
    BOQVol
    BOQWPerV

    DrawingScale
    MouseCord
    Distance
    DefLength
    BarSize
    ForcePerLength
    Weight
End Enum

Public Enum DetAreaGroupTypes
    None = 0
    Slabs = 1
    Mats = 2
    Footings = 3
End Enum

Public Enum DetMaterialTypes
    None = 0
    RC = 1
    PSC = 2
    HRS = 3
    CFS = 4
    ALUM = 5
End Enum

Public Enum DetItemTypes
    General = 0
    Model = 1
    SubModel = 2
    DetObject = 3
    BaseView = 4
    ViewCopy = 5
End Enum

''' <summary>
''' Apart from None and FullAuto, the members form three rows of four. Each row starts at an Auto
''' value (Top 2, Mid 6, Bot 10), and Left, Mid and Right follow as +1, +2 and +3, so BotMid is 10 +
''' 2 = 12.
''' </summary>
Public Enum BoxAlignTypes
    None = 0
    FullAuto = 1
    TopAuto = 2
    TopLeft = 3
    TopMid = 4
    TopRight = 5
    MidAuto = 6
    MidLeft = 7
    MidMid = 8
    MidRight = 9
    BotAuto = 10
    BotLeft = 11
    BotMid = 12
    BotRight = 13
End Enum

''' <summary>
''' Inside, Outside and OnBoudary are the three single results, and All = 4 follows them.
''' </summary>
Public Enum ClipReturnTypes
    None = 0
    Inside = 1
    Outside = 2
    OnBoudary = 3
    All = 4
End Enum

''' <summary>
''' Only the first two members and SeqID are explicit; the rest count on from 2, so Elevation is 2
''' and ElevSectionID is 16.
''' </summary>
Public Enum DetPrefOptsMainBeamHRS
    'this should be the first section
    SectionNoFormat = 0
    MemberIDPrefix = 1
    'this is for plan view
    Elevation
    Section
    DetAllBeams
    DetSimilarBeams
    PlanBeamID
    PlanGroupID
    PlanSectionID
    Composite
    ShowStrength
    ShowCamber
    ShowReactions
    ShowNumber
    'this is for sec view
    ElevBeamID
    ElevGroupID
    ElevSectionID

    ''' <summary>
    ''' Explicit 17 is one past ElevSectionID; to keep it there, raise it by hand when an option is
    ''' added above.
    ''' </summary>
    SeqID = 17
End Enum

''' <summary>
''' Options run from Elevation = 0 to ElevSectionID = 11, and SeqID = 12 sits one past them, in the
''' same pattern as the beam set.
''' </summary>
Public Enum DetPrefOptsMainColumnHRS
    Elevation = 0
    Section
    MemberIDPrefix
    SectionNoFormat
    DetAllCols
    DetSimilarCols
    PlanColumnID
    PlanGroupID
    PlanSectionID
    ElevColumnID
    ElevGroupID
    ElevSectionID

    SeqID = 12
End Enum

Public Enum BeamSupportTypes
    None = 0
    Column = 1
    Wall = 2
    Beam = 3
    FromAst = 4
End Enum

Public Enum CallOutTypes
    TextPointer = 0
    Extents = 1
    ExtentWithDots = 2
    TwoDotCall = 3
    MultiPoint = 4
    LoopCall = 5
End Enum

''' <summary>
''' After None = 0 the operations count up implicitly, so Move is 1 and ShapeBoolean is 9; Devide is
''' spelled as it stands.
''' </summary>
Public Enum BasicEntOperations
    None = 0
    Move
    Replicate
    Devide
    LineSplit
    LineTrimExtend
    Offset
    Convert
    Combine
    ShapeBoolean
End Enum

''' <summary>
''' Each value packs a colour as red + 256 × green + 65536 × blue, so clrRed is 255 and clrBlue is
''' 16711680 (255 × 65536). ClrOrangeLight and ClrYellowDark share 49151, so that value maps back to
''' either name.
''' </summary>
Public Enum ColorTypes

    clrBlack = 0
    clrGreyLight = 14540253
    clrGrey = 12303291
    clrGreyDark = 7829367

    ClrRedLight = 8421631
    clrRed = 255
    ClrRedDark = 191

    ClrYellowLight = 8454143
    ClrYellow = 65535
    ClrYellowDark = 49151

    ClrGreenLight = 65280
    clrGreen = 48896
    ClrGreenDark = 32768

    ClrPurpleLight = 16744703
    ClrPurple = 12517631
    ClrPurpleDark = 12517567

    ClrOrangeLight = 49151
    ClrOrange = 33023
    ClrOrangeDark = 16639

    ClrBrownLight = 8437759
    ClrBrown = 32959
    ClrBrownDark = 16512

    ClrBlueLight = 16760640
    clrBlue = 16711680
    ClrBlueDark = 12517376

    ClrCyanLight = 16777151
    ClrCyan = 16776960
    ClrCyanDark = 16760576

    ClrSeaLight = 12582720
    ClrSea = 12566336
    ClrSeaDark = 12550208

    clrWhite = 16777215
End Enum

Public Enum ArrowHeadTypes
    None = 0
    Simple = 1
    SimpleShort = 2
    Triangle = 3
    TriangleShort = 4
    Parallel = 5
    Slash = 6
    BackSlash = 7
    HalfUp = 8
    HalfDn = 9
    Circle = 10
    Square = 11
    Tick = 12
End Enum

Public Enum AstProfileTypes
    Required = 0
    Provided = 1  'Based on Design Rebar
    Minimum = 2
    ProvOverReq = 3
    ProvOverMin = 4
    ReqOverMin = 5
End Enum

Public Enum AstPeakLocationTypes
    First = 0 ' 1st section
    Intermediate = 1 ' intermediate
    Last = 2 ' Last section
    SingleSpan = 3 'Single span
End Enum

Public Enum DesignCodesRC
    ACI_318_99 = 0
    ACI_318_02 = 1
    BS_810_97 = 2
End Enum

''' <summary>
''' Values rise with the level from None = 0 to High = 3, so numeric comparisons follow the order of
''' the levels.
''' </summary>
Public Enum DesignSeismicLevels
    None = 0
    Low = 1
    Intermediate = 2
    High = 3
End Enum

''' <summary>
''' Options run from 0 to 20, and Ok = 21 and Cancel = 22 follow directly after the last format
''' option, as in the metric and imperial format sets below.
''' </summary>
Public Enum DetDimensionUnitMain
    DetStandard = 0
    MainUnits = 1 'Unit section

    RebarSet = 2
    RebarMarkType = 3
    BarMarkNumbSep = 4
    BarMarkMarkSep = 5
    BarMarkSpacingSep = 6

    Length = 7
    Sections = 8
    BarSpacing = 9
    Force = 10
    BarDimension = 11
    BarLength = 12
    SlabArea = 13
    ConcVolume = 14
    SteelWt = 15
    FormatM = 16
    FormatCm = 17
    FormatMm = 18
    FormatFt = 19
    FormatIn = 20

    Ok = 21
    Cancel = 22
End Enum
''' <summary>
''' Same layout as the other option sets: options from 0, then Ok and Cancel immediately after them
''' as 8 and 9.
''' </summary>
Public Enum DetDimensionFormatMetric


    DigitsM = 0
    DigitsCM = 1
    DigitsMM = 2

    ShowSymbolMetric = 3
    LCase = 4
    UCase = 5

    GroupByThousands = 6
    BarSpRoundMetric = 7

    Ok = 8
    Cancel = 9
End Enum
''' <summary>
''' Options take 0 to 10, then Ok = 11 and Cancel = 12.
''' </summary>
Public Enum DetDimensionFormatImperial
    UseDecimal = 0
    DigitsFt = 1
    DigitsIn = 2
    UseFraction = 3
    InchFraction = 4
    MaxInch = 5
    Separator = 6
    ShowSymbol = 7
    FtSymbol = 8
    InSymbol = 9
    BarSpRound = 10

    Ok = 11
    Cancel = 12
End Enum
''' <summary>
''' Every member is explicit from 0 to 39, and SeqID = 40 is one past the last. The bar block from
''' TopBarXDirSize = 2 to BotBatYDirSp = 9 has the same values in the mat set.
''' </summary>
Public Enum DetPrefOptsMainFooting
    DetailAllBars = 0
    DetailAboveTypical = 1

    TopBarXDirSize = 2
    TopBarXDirSp = 3
    BotBarXDirSize = 4
    BotBarXDirSp = 5
    TopBarYDirSize = 6
    TopBarsYDirSp = 7
    BotBarYDirSize = 8
    BotBatYDirSp = 9

    FootingPlan = 10
    Elevation = 11
    Section = 12
    MemberIDPrefix = 13

    SectionNoFormat = 14
    SectEachDirection = 15
    IncludeBarNo = 16
    IncludeBarMark = 17
    IncludeBarDesignation = 18
    IncludeBarSp = 19
    IncludeBarIndication = 20
    ShowBarExtents = 21
    SampleCall = 22

    SmallestBarSize = 23
    LargestBarSize = 24
    MinBarNo = 25
    MaxBarNo = 26
    MaxExcessArea = 27
    MinBarSp = 28
    MaxBarSp = 29
    MaxBarLength = 30
    SmallestBarLength = 31
    TopBarSize = 32
    BotBarSize = 33
    EnforceMinAst = 34
    TopBarPercent = 35
    BotBarPercent = 36

    OpeningsBarSize = 37
    OpeningsEdgeBarNo = 38
    OpeningsBarExtension = 39

    SeqID = 40

End Enum
''' <summary>
''' Matches the footing set up to Section = 12 but has no MemberIDPrefix. From SectionNoFormat on,
''' every value is one lower (SectionNoFormat is 13 here and 14 for footings), and SeqID is 39.
''' </summary>
Public Enum DetPrefOptsMainMat
    DetailAllBars = 0
    DetailAboveTypical = 1

    TopBarXDirSize = 2
    TopBarXDirSp = 3
    BotBarXDirSize = 4
    BotBarXDirSp = 5
    TopBarYDirSize = 6
    TopBarsYDirSp = 7
    BotBarYDirSize = 8
    BotBatYDirSp = 9

    MatPlan = 10
    Elevation = 11
    Section = 12
    SectionNoFormat = 13
    SectEachDirection = 14
    IncludeBarNo = 15
    IncludeBarMark = 16
    IncludeBarDesignation = 17
    IncludeBarSp = 18
    IncludeBarIndication = 19
    ShowBarExtents = 20
    SampleCall = 21

    SmallestBarSize = 22
    LargestBarSize = 23
    MinBarNo = 24
    MaxBarNo = 25
    MaxExcessArea = 26
    MinBarSp = 27
    MaxBarSp = 28
    MaxBarLength = 29
    SmallestBarLength = 30
    TopBarSize = 31
    BotBarSize = 32
    EnforceMinAst = 33
    TopBarPercent = 34
    BotBarPercent = 35

    OpeningsBarSize = 36
    OpeningsEdgeBarNo = 37
    OpeningsBarExtension = 38

    SeqID = 39

End Enum
''' <summary>
''' Unlike the other main option sets it has no SeqID, and the list ends at ApplyButton = 81. The
''' two curtailment choices take 0 and 1, so the bar settings start at 4.
''' </summary>
Public Enum DetPrefOptsMainSlab

    CurtUsingRules = 0
    CurtUsingArea = 1
    DetailAllBars = 2
    DetailAboveTypical = 3

    TopBarXDirSize = 4
    TopBarXDirSp = 5
    BotBarXDirSize = 6
    BotBarXDirSp = 7
    TopBarYDirSize = 8
    TopBarYDirSp = 9
    BotBarYDirSize = 10
    BotBarYDirSp = 11

    SlabPlan = 12
    Elevation = 13
    SlabSection = 14
    SectionNoFormat = 15
    SectEachDirection = 16
    IncludeBarNo = 17
    IncludeBarMark = 18
    IncludeShapePlace = 19
    IncludeBarDesignation = 20
    IncludeBarSp = 21
    IncludeBarIndication = 22
    ShowBarExtents = 23
    IncludeIndicativeBars = 24
    AllTendons = 25
    ShowXSBarsInSection = 26
    AddOutlineForZOffset = 27
    SampleCall = 28

    SmallestBarSize = 29
    LargestBarSize = 30
    MinBarNo = 31
    MaxBarNo = 32
    MaxExcessArea = 33
    MinBarSp = 34
    MaxBarSp = 35
    SmallestBarLength = 36
    ColStripTop = 37
    ColStripBot = 38
    MidStripTop = 39
    MidStripBot = 40
    EnforceMinAst = 41
    ColStripTopPercent = 42
    ColStripBotPercent = 43
    MidStripTopPercent = 44
    MidStripBotPercent = 45
    WaffleTopSlabBarSize = 46
    WaffleTopSlabBarSp = 47
    RibTopBarSize = 48
    RibTopBarNo = 49
    RibBotBarSize = 50
    RibBotBarNo = 51
    RibStirrupSize = 52
    RibStirrupNo = 53

    OpeningsBarSize = 54
    OpeningsEdgeBarNo = 55
    OpeningsBarExtension = 56

    TopBarLengthESES1 = 57
    TopBarPercentESES = 58

    TopBarLengthESTS1 = 59
    TopBarPercentESTS = 60

    TopBarLengthISTS1 = 61
    TopBarPercentISTS = 62

    TopBarLengthESES2 = 63
    TopBarLengthESTS2 = 64
    TopBarLengthISTS2 = 65

    BotBarLengthESES = 66
    BotBarPercentESES = 67

    BotBarLengthESTS = 68
    BotBarPercentESTS = 69

    BotBarLengthISTS = 70
    BotBarPercentISTS = 71

    ExtensionExtSupport = 72
    ExtensionIntSupport = 73
    ClearSpan = 74
    CCSpan = 75

    ApplytoColStrip = 76
    ApplytoMidStrip = 77
    ApplytoFullStrip = 78
    ApplytoWDropP = 79
    ApplytoWODropP = 80

    ApplyButton = 81
End Enum

''' <summary>
''' All values are explicit from 0 to 40, with SeqID = 41 one past the last option.
''' </summary>
Public Enum DetPrefOptsMainBeam

    CurtUsingRules = 0
    CheckCurt = 1
    CurtUsingArea = 2


    DetailAllBars = 3
    DetailAboveTypical = 4
    MinLapL = 5


    BeamElevation = 6
    BeamSection = 7

    SectionNoFormat = 8
    MemberIDPrefix = 9

    IncludeBarNo = 10
    IncludeBarMark = 11
    IncludeBarDesignation = 12
    IncludeBarSp = 13
    IncludeShapePlace = 14
    SampleCall = 15
    ShowEveryStirrup = 16
    SectEachDirection = 17

    SmallestBarSize = 18
    LargestBarSize = 19
    MaxBarNo = 20
    MaxExcessArea = 21
    SmallestBarLength = 22
    TopBarSize = 23
    BotBarSize = 24
    StirrupSize = 25
    SmallestStirrupSize = 26
    LargestStirrupSize = 27
    MinStirrupSp = 28
    MaxStirrupSp = 29
    EnforceMinAst = 30
    TopBarPercent = 31
    BotBarPercent = 32
    MinTopBarSize = 33
    MinTopBarNo = 34
    MinBotBarSize = 35
    MinBotBarNo = 36
    TypTopBarSize = 37
    TypTopBarNo = 38
    TypBotBarSize = 39
    TypBotBarNo = 40

    SeqID = 41

End Enum

''' <summary>
''' The L-prefixed settings take 17 to 22 and the T-prefixed ones 23 and 24; SeqID = 36 is one past
''' TieSP = 35.
''' </summary>
Public Enum DetPrefOptsMainColumn

    SpliceAboveFloor = 0
    KickerLength = 1
    SpliceAtMidheight = 2


    MinSpliceL = 3

    DetAllCols = 4
    DetSimilarCols = 5

    Elevation = 6
    Section = 7

    SectionNoFormat = 8
    MemberIDPrefix = 9

    IncludeBarNo = 10
    IncludeBarMark = 11
    IncludeBarDesignation = 12
    IncludeBarSp = 13
    SampleCall = 14
    ShowEveryTie = 15
    SectEachSpan = 16

    LSmallestBarSize = 17
    LLargestBarSize = 18
    LMinBarNo = 19
    LMaxBarNo = 20
    LMinBarSp = 21
    LMaxBarSp = 22

    TSmallestBarSize = 23
    TLargestBarSize = 24
    MinTransSp = 25
    MaxTransSp = 26
    LongBarSize = 27
    TransBarSize = 28
    EnforceMinAst = 29
    EnforceTransBarSize = 30
    EnforceTransBarSp = 31


    LongBarPercent = 32

    HoopLength = 33
    HoopSp = 34
    TieSP = 35

    SeqID = 36

End Enum

''' <summary>
''' One value per settings group, from 0 to 58. Members that share a name with an enum in this file
''' are plain integers here, so DetPrefOptsMain.DetPrefOptsMainSlab is 1 and not the
''' DetPrefOptsMainSlab type.
''' </summary>
Public Enum DetPrefOptsMain
    Main = 0
    DetPrefOptsMainSlab = 1
    DetPrefOptsMainBeam = 2
    DetPrefOptsMainSBeam = 3
    DetPrefOptsMainFooting = 4
    DetPrefOptsMainMat = 5
    DetPrefOptsMainWall = 6
    DetPrefOptsMainColumn = 7
    DetPrefOptsMainSColumn = 8
    DetPrefOptsMainSFrame = 9
    DetViewPlaceOptsMain = 10
    DetDimensionUnitMain = 11
    DetDimUnitFormatCombined = 12
    DetDimensionFormatMetric = 13
    DetDimensionFormatImperial = 14
    DetQuick = 15
    DetGroupBeams = 16
    DetGroupColumns = 17
    DetGroupWalls = 18
    DetProjectInfo = 19
    DetPrintDrawing = 20
    DetExportDrawing = 21
    DetBeamSectionEditor = 22
    DetDimensionLineProps = 23
    DetAppStartStatus = 24
    DetDXFImportOptions = 25
    DetGRDrawControls = 26
    DetGRMoveLiner = 27
    DetGROffsetEntities = 28
    DetActivityStatus = 29
    DetAddBarsAlongShape = 30
    DetApplicationStart = 31
    DetBeamGrouping = 32
    DetColumnGrouping = 33
    DetDrawingLibrary = 34
    DetExportDrawings = 35
    DetFileImport = 36
    DetPaperGridSetup = 37
    DetSlabPlanEditor = 38
    DetSymbols = 39
    DetTextProperties = 40
    DetViewEditor = 41
    DetViewLibrary = 42
    DetViewLibraryAdd = 43
    DetSlabSectionEditor = 44
    DetAssignDisplayTags = 45
    DetDivideLines = 46
    DetReplicateObjects = 47
    DetPrintDrawings = 48
    DetPrintTables = 49
    DetPrintView = 50
    DetSelectiveDetailing = 51
    DetViewProperties = 52
    DetBeamRebarEditor = 53
    DetRenumberObjects = 54
    DetViewItemOptions = 55
    DetTableViewer = 56
    DrawingSetup = 57
    ErrorMessage = 58

End Enum

''' <summary>
''' The slot members reuse the values 1 to 10 already held by the model kinds (SlabMod and Slabs are
''' both 1, ColumnMod and Tendons both 5). A stored integer therefore cannot say which naming it
''' came from, and ToString on such a value may return either name.
''' </summary>
Public Enum DetModelTypes
    Main = 0
    Slabs = 1
    BeamsRC = 2
    Mats = 3
    Footings = 4
    Tendons = 5
    ColumnsRC = 6
    WallGroup = 7
    WallStack = 8
    Frame = 9
    BeamsHRS = 10
    ColumnsHRS = 11
    ' Slots of the default object scales (sDODefObjScales), 1 to 10.
    SlabMod = 1
    BeamMod = 2
    MatMod = 3
    FootingMod = 4
    ColumnMod = 5
    WallMod = 6
    ArCWMod = 7
    RectWMod = 8
    StlBmMod = 9
    StlColMod = 10
End Enum

Public Enum DetPrefOptsGeneral
    DetailingMethod = 0
    CurtailmentMethod = 1
End Enum

Public Enum ActivityLogTypes
    None = 0
    Comment = 1
    Ready = 2
    NotOK = 3
    Fatal = 4
    Wait = 5
    Warning = 6


End Enum
