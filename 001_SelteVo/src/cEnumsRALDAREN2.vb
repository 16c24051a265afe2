' Section shape kinds for beams (0 to 17) and for slabs (0 to 8), each numbered explicitly so
' every shape keeps its value.
Option Strict OFF
Option Explicit ON

Public Enum RALDARENBeamSectionTypes
    General = 0
    Rectangular = 1
    Tee = 2
    angle = 3
    Rib = 4
    Upturn = 5
    Circular = 6
    Isection = 7
    Box = 8
    Channel = 9
    LSection = 10
    DLSection = 11
    Pipe = 12
    PieArc = 13
    Pie = 14
    Polygon = 15
    Point = 16
    Line = 17
End Enum

Public Enum RALDARENSlabSectionTypes
    Regular = 0
    Drop = 1
    Other = 2
    Waffle = 3
    Ribs = 4
    Mat = 5
    Footing = 6
    Opening = 7
    Suspended = 8
End Enum
