' Declares the integer-coded option sets used across the detailing, drawing, rebar and graphics
' code. Only the two aliases in Symbol2DTypes are given explicit values, so every other member
' equals its zero-based position in its enum. Any variable or field that is never assigned holds
' the first member. Inserting, removing or reordering members shifts the number of every later
' member, which changes the meaning of any value already held as a plain integer.
Option Strict Off
Option Explicit On

''' <summary>
''' Keys run from SpliceAboveFloor = 0 to SeqID = 37, one per declared line, so the enum holds 38
''' keys.
''' </summary>
Public Enum DetPrefOptsMainWall
    SpliceAboveFloor
    KickerLength
    SpliceAtMidheight
    MinSpliceL
    DetAllWalls
    DetSimilarWalls
    WallPlan
    Elevation
    Section
    SectionNoFormat
    MemberIDPrefix
    IncludeBarNo
    IncludeBarMark
    IncludeBarDesignation
    IncludeBarSp
    IncludeBarIndication
    ShowBarExtents
    IncludeIndicativeBars
    SampleCall
    SmallestBarSize
    LargestBarSize
    MinBarNo
    MaxBarNo
    MaxExcessArea
    MinBarSp
    MaxBarSp
    SmallestBarLength
    HzBarSize
    VtBarSize
    JointBarSize
    EnforceMinAst
    HzBarPercent
    VtBarPercent
    JointBarPercent
    OpeningsBarSize
    OpeningsEdgeBarNo
    MinDevLength
    SeqID
End Enum

Public Enum DetPrefOptsSub
    General
    BarCutRules
    BarSelectRules
    BarCallRules
End Enum

''' <summary>
''' None (0) comes first, so a DetPrefTypes that is never assigned reads as None rather than
''' Options.
''' </summary>
Public Enum DetPrefTypes
    None
    Options
    Parameter
End Enum

''' <summary>
''' Field keys run from ProjectName = 0 to ProjDate = 12. The remaining members continue the same
''' sequence (NewDrawing = 13, ExistingDrawing = 14, OK = 15, Cancel = 16), so their numbers never
''' collide with a field key.
''' </summary>
Public Enum DetProjectInfo
    ProjectName
    ProjectNo
    JobTitle
    Client
    ClientCode
    Consultant
    Address1
    Address2
    DesignBy
    DrawnBy
    CheckedBy
    ApprovedBy
    ProjDate
    NewDrawing
    ExistingDrawing
    OK
    Cancel
End Enum

Public Enum DetQuadEdgeTypes
    None
    SlabEdge
    QuadSame
    QuadAbove
    QuadBelow
    Opening
    Expand
End Enum

''' <summary>
''' There is no None member, so a DetStandards that is never assigned holds ACI_315_05 (0).
''' </summary>
Public Enum DetStandards
    ACI_315_05
    BS_8666_05
    European
    Indian
End Enum

Public Enum DetTendonEndTypes
    None
    Jack
    Anchor
    Coupling
End Enum

Public Enum DetViewPlaceOpts
    None
    ScaleToFit
    AutoWrap
End Enum

''' <summary>
''' The first nine members form three groups of three in the same order. Value \ 3 picks Plan, Table
''' or Sects, and value Mod 3 picks KeepView, DivideToFit or ScaleToFit; for TableScaleToFit = 5, 5
''' \ 3 = 1 (Table) and 5 Mod 3 = 2 (ScaleToFit). Ok = 9 and Cancel = 10 lie outside that pattern.
''' </summary>
Public Enum DetViewPlaceOptsMain
    PlanKeepView
    PlanDivideToFit
    PlanScaleToFit
    TableKeepView
    TableDivideToFit
    TableScaleToFit
    SectsKeepView
    SectsDivideToFit
    SectsScaleToFit
    Ok
    Cancel
End Enum

Public Enum DetailingRunOpts
    None
    NewModelRunNew
    OldModelRunNew
    OldModelSynchronize
End Enum

''' <summary>
''' None is declared last (4), so a DimLeaderTypes left unassigned holds FullAuto (0), not None.
''' </summary>
Public Enum DimLeaderTypes
    FullAuto
    Equal
    Extend
    Manual
    None
End Enum

''' <summary>
''' The corners are listed going round the rectangle, so (value + 1) Mod 4 gives the adjacent
''' corner; from RightBot = 3 it wraps to LeftBot = 0.
''' </summary>
Public Enum DimLocation
    LeftBot
    LeftTop
    RightTop
    RightBot
End Enum

''' <summary>
''' Values run from Blank = 0 to TendonLayout = 34, and the HRS variants take 28 to 33, after the
''' plain beam and column kinds rather than beside them.
''' </summary>
Public Enum DrawingTypes
    Blank
    CoverSheet
    GeneralNotes
    SlabFraming
    SlabPlan
    SlabPlanTop
    SlabPlanBot
    SlabSections
    BeamFraming
    BeamElevations
    BeamEleTable
    ColumnFraming
    ColElevations
    ColEleTable
    MatFraming
    MatPlan
    MatPlanTop
    MatPlanBot
    MatSections
    FootingFraming
    FootingPlan
    FootingTable
    WallGroupFraming
    WallGroupPlans
    WallStackFraming
    WallStackElevations
    FrameFraming
    FrameElevations
    BeamFramingHRS
    BeamElevationsHRS
    BeamEleTableHRS
    ColumnFramingHRS
    ColElevationsHRS
    ColEleTableHRS
    TendonLayout
End Enum

Public Enum DrgSnapGridModes
    None
    OnViewMoved
    OnViewSelected
    Always
End Enum

Public Enum ExceptionActions
    None
    Ignore
    AddToLog
    ShowMessage
    ShowMessageAndLog
End Enum

''' <summary>
''' Values rise in declared order from Information = 1 to Fatal = 5, so a test such as level &gt;=
''' Warning selects Warning (3), Serious (4) and Fatal (5).
''' </summary>
Public Enum ExceptionLevels
    None
    Information
    Question
    Warning
    Serious
    Fatal
End Enum

''' <summary>
''' Apart from None = 0, the members come in three runs of four: Ounce to TonLong (1 to 4),
''' Milligram to TonMetric (5 to 8), and MilliNewton to MegaNewton (9 to 12).
''' </summary>
Public Enum ForceUnitTypes
    None
    Ounce
    Pound
    Kip
    TonLong
    Milligram
    Gram
    Killogram
    TonMetric
    MilliNewton
    Newton
    KilloNewton
    MegaNewton
End Enum

''' <summary>
''' A Function declared As FunctionResponse that ends without setting its result returns None (0),
''' not OK, because None is the type's default value.
''' </summary>
Public Enum FunctionResponse
    None
    OK
    NotOK
    Aborted
    Cancelled
End Enum

Public Enum GrCursorTypes
    DefaultType
    Wait
    DrawPlus
    SizeX
    SizeY
    SizeXY
    SizeRotate
    MoveX
    MoveY
    MoveXY
    ZoomWin
    Pan
    Previous
    NotMoveable
End Enum

Public Enum GrDrawContraintTypes
    None
    FullAuto
    X
    Y
    A45
    XY
    XY45
    Angle
    Length
    LengthAndAngle
    DxDy
    X1Y1
    X2Y2
End Enum

''' <summary>
''' There is no None member, so an unassigned GrDrawEndModes holds FullAuto (0).
''' </summary>
Public Enum GrDrawEndModes
    FullAuto
    OneClick
    TwoClick
    ThreeClick
    FourClick
    Enter
    DoubleClick
    DoubleClickEnter
End Enum

Public Enum GrEntityTypes
    sPoint2D
    sLine2D
    sPolyline2D
    sPolygon2D
    sCircle2D
    sCallout2D
    sTextBox
    sDimLine2D
    sGridLine2D
    sGridSystem2D
    sLineDotCall
    sSymbol2D
    sTextTable
    sSectionCut2D
End Enum

Public Enum GrViewerModes
    None
    SelectGen
    SelectAtPoint
    SelectOnLine
    SlectOnPlane
    SlectInBox3D
    SlectInRect2D
    SelectByLine
    RotateCamera
    MovePan
    MoveWalk
    ZoomInOut
    ZoomWindow
    DrawPoint
    DrawLine
    DrawRectangle
    DrawPolyline
    DrawPolygon
    DrawCurveGen
    DrawBezier4Pt
    DrawBezierCont
    DrawObject
    DrawDimLine3Pt
End Enum

Public Enum GraphicObjectsDrawModes
    DefaultBehaviour
    OutlineOnly
    ObjectOnly
    ObjectAndOutline
End Enum

Public Enum GridBubleLocations
    None
    AtStart
    AtEnd
End Enum

Public Enum GridLineDirections
    X
    Y
    Z
    R
    T
    Gen
End Enum

Public Enum GridLineTypes
    Primary
    Secondary
    Guide
    Plan
End Enum

Public Enum GridSystemTypes
    Ortho
    Cylindrical
    ObliqueXY
    General
End Enum

''' <summary>
''' Left = 2, Mid = 3, Right = 4, OutLeft = 5 and OutRight = 6 carry the same numbers as Top, Mid,
''' Bot, OutTop and OutBot in VerAlignTypes, and both enums start with None = 0 and FullAuto = 1.
''' </summary>
Public Enum HorAlignTypes
    None
    FullAuto
    Left
    Mid
    Right
    OutLeft
    OutRight
End Enum

Public Enum LengthUnitTypes
    None
    Inch
    Foot
    Millimeter
    Centimeter
    Meter
End Enum

Public Enum LineLineChecks
    Intersect
    Parallel
    SameRay
    Normal
    OutofSegment
    CanNotIntersect
End Enum

Public Enum LineOffsetChecks
    Intersect
    OnLevel
    FullyAbove
    FullyBelow
End Enum

Public Enum LocalLanguages
    English
    Chinese
    Thai
End Enum

''' <summary>
''' Values run from Slab = 0 to FrameHRS = 9, so an array indexed by this enum needs an upper bound
''' of at least 9.
''' </summary>
Public Enum MembPrefIndex
    Slab
    BeamRC
    Footing
    Mat
    BeamHRS
    ColumnRC
    ColumnHRS
    WallGroup
    WallStack
    FrameHRS
End Enum

''' <summary>
''' Values run from General = 0 to icGeneralLongViewComputed = 35, giving 36 members in all.
''' </summary>
Public Enum MemberDetViewTypes
    General
    Framing
    Plan
    PlanTop
    PlanBot
    PlanAllBars
    PlanAllBarsTop
    PlanAllBarsBot
    PlanNoBars
    PlanTendons
    PlanAllTendons
    Elevation
    ElevationNoBars
    ElevationAllBars
    ElvationTendonCurve
    Section
    SectionNoBars
    Table
    Symbol
    AstProfileA
    AstProfileB
    RebarTable
    RebarSchedule
    TendonCurveDataTable
    TendonCurvePointsTable
    TendonSchedule
    BOQ
    TabDrawingList
    TabDisclaimer
    TabGeneralNotes
    TabBeamCurtailment
    TabSlabCurtailmentCol
    TabSlabCurtailmentMid
    TabRebarShapeSymbols
    icGeneralLongView
    icGeneralLongViewComputed
End Enum

''' <summary>
''' User (0) is the first member, so a MemberTypes that is never assigned reads as User.
''' </summary>
Public Enum MemberTypes
    User
    Beam
    Column
    Brace
    Panel
    Wall
    BeamVar
    Truss
    Tie
    Strut
    Slab
    BeamCont
    ColStack
    SlabStrip
    Mat
    Footing
    FramingSlab
    FramingBeam
    FramingCol
    FramingFtng
    FramingMat
    WallGroup
    FramingWall
    WallStack
    FramingWallStack
    SubModel
    Frame
    Tendon
    CirCol
    RectCol
    RectWall
    CurvWall_AngleMod
End Enum

Public Enum MeshTypes
    Points
    Lines
    Areas
    Solids
    PointsLines
    PointsLinesAreas
    PointsLinesAreasSolids
    LinesAreas
    LinesAreasSolids
    AreasSolids
End Enum

Public Enum MoveDirections
    None
    Left
    Right
    Up
    Down
End Enum

Public Enum NorthSymbolTypes
    Arrow
    ArrowCircle
    Triangle
    TriangleCircle
End Enum

Public Enum ObjViewCategories
    None
    General
    SlabPlan
    SlabXS
    Beam
    Column
    Wall
    Footing
    Table
End Enum

Public Enum ObjViewTypes
    vtGeneral
    vtAxis1
    vtAxis2
    vtAxis3
    vtAxisFace1
    vtAxisFace2
    vtAxisFace3
    vtGrid1
    vtGrid2
    vtGrid3
    vtGridDim
    vtPoint
    vtLine
    vtArea
    vtObjCL
    vtObjMesh
    vtObjectBox
    vtByObject
    vtByMaterial
    vtByGroup
    vtByProperty
    vtByUser
End Enum

Public Enum ObjectAlignTypes
    None
    Left
    Right
    Top
    Bottom
    Center
    Middle
End Enum

Public Enum ObjectCompareResults
    None
    ExactMatch
    PartailMatch
    NoMatch
    TruePartIn
End Enum

Public Enum OutputDevices
    GDIPlus
    Printer
    OpenGL
    DirectX
    FileDXF
    FileDWG
End Enum

Public Enum PointLineChecks
    OnPt1
    OnPt2
    OnLine
    OnRay
    LeftOfRay
    RightOfRay
End Enum

''' <summary>
''' None is last (4), so a ProjectionTypes left unassigned holds Ortho (0).
''' </summary>
Public Enum ProjectionTypes
    Ortho
    Perspective
    Planner
    ModelXY
    None
End Enum

''' <summary>
''' Values run from GridLine = 0 to Ghost = 117, giving 118 items. Adding an item anywhere but the
''' end renumbers every item after it.
''' </summary>
Public Enum RCDetViewItems
    GridLine
    GridDim
    SlabOL
    SlabDim
    SlabXS
    SlabXSDim
    SlabXSInBeam
    OpeningOL
    OpeningDim
    OpeningXS
    DropPanelOL
    DropPanelDim
    ColumnOL
    ColumnEle
    ColumnDim
    ColumnNo
    ColumnXS
    ColumnXSInSlab
    ColumnDimXS
    BeamCL
    BeamOL
    BeamEle
    BeamXS
    BeamDim
    BeamDimXS
    BeamNo
    BeamFraming
    RibCL
    RibOL
    FootingOL
    FootingXS
    FootingDim
    FootingDimXS
    FootingNo
    WallOL
    WallXS
    WallDim
    WallNo
    WallCL
    WallFill
    WallDimXS
    WallEle
    WallXSEle
    RebarStripOL
    RebarStripDim
    RebarStripNo
    RebarDesignPt
    RebarSlabPlanTop
    RebarSlabPlanBot
    RebarSlabPlanDim
    RebarSlabPlanCall
    RebarSlabXSXs
    RebarSlabXSEle
    RebarSlabXSDim
    RebarSlabXSCall
    RebarStripQuadOL
    RebarStripQuadNo
    RebarBeamTop
    RebarBeamWeb
    RebarBeamBot
    RebarBeamMid
    RebarBeamDim
    RebarBeamCall
    RebarColEle
    RebarColWeb
    RebarColXS
    RebarColDim
    RebarColCall
    RebarFtngPlanTop
    RebarFtngPlanBot
    RebarFtngPlanDim
    RebarFtngPlanCall
    RebarFtngXSXs
    RebarFtngXSEle
    RebarFtngXSDim
    RebarFtngXSCall
    RebarWallBot
    RebarWallCall
    RebarWallEleNF
    RebarWallEleFF
    RebarWallEleDim
    RebarWallEleCall
    RebarWallXSXs
    RebarWallXSEle
    RebarWallXSDim
    RebarWallXSCall
    TendonCLine
    TendonEnds
    TendonForceL
    TendonForceR
    TendonEleCordX
    TendonEleCordy
    SectionMarkSlab
    SectionMarkBeam
    SectionMarkCol
    SectionMarkFtng
    TableOutline
    TableLines
    TableHeadText
    TableText
    TableFigures
    ViewCaption
    ViewCaptionSub
    ViewCutLine
    NorthSymbol
    AstProfileMin
    AstProfileReq
    AstProfileAct
    AstProfileReqAct
    RebarStripsA
    RebarStripsB
    DetRegionAng
    StoryID
    StoryLevel
    MemberDesc
    MembDataUp
    MembDataDn
    Ghost
End Enum

Public Enum RCMemberTypes
    Beams
    Columns
    Slabs
    Walls
    Footings
    Mats
End Enum

Public Enum Rebar3DLocation
    None
    TopBar
    BotBar
    Stirrup
    Tendons
End Enum

Public Enum Rebar3DMemberType
    None
    Beam
    SlabStrip
    WaffleRib
    Tendon
End Enum

Public Enum RebarAstSelectionChecks
    None
    WithinLimits
    AstTooLarge
    AstTooSmall
End Enum

Public Enum RebarCoatingForLd
    None
    Eppoxy
End Enum

''' <summary>
''' RebarEndCodes and RebarTypeCodes list the same eight names in the same order. Each name
''' therefore has the same number in both (Cut = 1 through Joggle = 7), and a numeric cast between
''' the two keeps the name.
''' </summary>
Public Enum RebarEndCodes
    None
    Cut
    Curtail
    Bend45
    Bend90
    Bend135
    Bend180
    Joggle
End Enum

Public Enum RebarLocations
    General
    Top
    Middle
    Bottom
    Corner
    CornerTop
    Stirrups
End Enum

''' <summary>
''' After None = 0, the codes starting with T take 1 to 4 and those starting with B take 5 to 8,
''' alternating E and I. For any code other than None, value &lt;= 4 separates the T group from the
''' B group.
''' </summary>
Public Enum RebarPlacementCodes
    None
    TE1
    TI1
    TE2
    TI2
    BE1
    BI1
    BE2
    BI2
End Enum

Public Enum RebarSetTypes
    ASTM
    Metric_1
    Metric_2
    Metric_3
    Metric_4
    Metric_5
    Metric_6
    Metric_7
    Inch
    User
    ZENLELIXUser
End Enum

Public Enum RebarSetTypesZENLELIX
    User
    USCustomary
    SI
    Canadian
    USSoftMetric
End Enum

Public Enum RebarShapeCodes
    Straight
    JoggleSingle
    JoggleDouble
    Rectangular
    Diamond
    UEqual
    UunEqqual
    Circle
    Spiral
    RectangularLapped
End Enum

Public Enum RebarStirrupShapes
    None
    Rectangle90
    Rectangle135
    RectLap90
    RectLap135
    U90
    U135
    UandTie90
    UandTie135
End Enum

Public Enum RebarStripLayerTypes
    None
    StripA
    StripB
    StripAny
End Enum

Public Enum RebarTypeCodes
    None
    Cut
    Curtail
    Bend45
    Bend90
    Bend135
    Bend180
    Joggle
End Enum

Public Enum RebarTypesForLd
    None
    Plain
    Deformed1
    Deformed2
    Fabric
End Enum

Public Enum RebarUsageTypes
    Any
    Tension
    Compression
    Shear
End Enum

Public Enum RevisionCodes
    None
    UnChanged
    NewItem
    Deleted
    Modified
End Enum

Public Enum SDEntityTypes
    Slab
    Beam
    Waffle
    Opening
    Column
    Wall
End Enum

''' <summary>
''' Values 1 to 9 form a three-by-three grid. (value - 1) \ 3 gives the row (Bot, Mid, Top) and
''' (value - 1) Mod 3 gives the column (Left, Center, Right); TopRight = 9 gives 8 \ 3 = 2 and 8 Mod
''' 3 = 2. AxesIntersection = 0, Centroid = 10 and ShearCenter = 11 lie outside the grid.
''' </summary>
Public Enum SectionCardinalPoints
    AxesIntersection
    BotLeft
    BotCenter
    BotRight
    MidLeft
    MidCenter
    MidRight
    TopLeft
    TopCenter
    TopRight
    Centroid
    ShearCenter
End Enum

Public Enum SectionMarkTypes
    None
    Simple
    TriLine
    CircTriLine
    CircTriangle
End Enum

Public Enum SizingDirectionTypes
    None
    All
    AlongX
    AlongY
    AlongXY
    AlongArc
    Locked
End Enum

Public Enum SlabRegionTypes
    None
    ColStrip
    MidStrip
    Genral
End Enum

Public Enum StdReportPageStyles
    None
    TablesReport
    SingleView
    DesignReport
End Enum

Public Enum StdTitleBlockStyles
    None
    ReportPageHeader
    ReportPageFooter
    ViewTitleBottom
    DrawingTitleBottom
    DrawingTitleRight
    DrawingTitleRightFull
    User
End Enum

Public Enum SurfaceLocations
    None
    Top
    Middle
    Bottom
    Near
    Far
    Both
End Enum

Public Enum Symbol2DTypes
    GridMarker
    SectionLine
    CutLine
    NorthSymbol
    LevelSymbol
    TendonJack
    TendonAnchor
    ''' <summary>
    ''' Circle and Jack are aliases: Circle = TendonAnchor = 6 and Jack = TendonJack = 5. Circle =
    ''' TendonAnchor compares True, a stored 6 cannot show which name was meant, and converting 6 to
    ''' text yields only one of the two names.
    ''' </summary>
    Circle = TendonAnchor
    Jack = TendonJack
End Enum

Public Enum SymbolsItems
    ViwCaption
    DimLine
    XSMarkSlab
    XSMarkBeam
    XSMarkCol
    XSMarkMat
    XSMarkFtng
    XSBarPoint
    North
End Enum

Public Enum UserInterfaceLevels
    None
    Basic
    Intermediate
    Advance
End Enum

Public Enum UserInterfaceStyle
    Standard
    XP
    User
End Enum

Public Enum UserResponseTypes
    None
    OK
    Cancel
    Ignore
    Apply
End Enum

Public Enum VerAlignTypes
    None
    FullAuto
    Top
    Mid
    Bot
    OutTop
    OutBot
End Enum

''' <summary>
''' The last three real planes swap the axes of the first three in the same order, so value + 3
''' gives the swapped plane: XY = 0 maps to YX = 3, XZ = 1 to ZX = 4, and ZY = 2 to YZ = 5.
''' </summary>
Public Enum ViewPlanes
    XY
    XZ
    ZY
    YX
    ZX
    YZ
    User
End Enum

Public Enum ViwCapTypes
    Simple
    SimpleScale
    CircleScale
End Enum

Public Enum WallColLocationTypes
    Below
    Above
End Enum

Public Enum WallDesignTypes
    None
    Simplified
    Uniform
    SDSection
End Enum

Public Enum WallDetQuadTypes
    None
    Pier
    Spandral
End Enum

Public Enum WallEdgeLocations
    None
    AtStart
    AtEnd
    Above
    Below
End Enum

Public Enum WallPanelEdgeTypes
    None
    Closed
    Continuous
    Junction
End Enum

''' <summary>
''' There is no None member, so an unassigned WorkUnitTypes holds SI (0).
''' </summary>
Public Enum WorkUnitTypes
    SI
    SIM
    Metric
    MetricM
    US
    USFt
    ZENLELIXDatabase
    ZENLELIXCurrent
End Enum

Public Enum XMLLineTypes
    None
    NodeStart
    NodeEnd
    ValPair
    Attributes
End Enum

Public Enum XSBarPointerTypes
    Simple
    SimpleFilled
    Circle
End Enum
