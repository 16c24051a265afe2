' Three display enums: what is drawn, numbered 1 to 7 with None last at 7; the geometry kind, with
' None at 0; and where symbols are placed, from points to continuous polygon.
#Region "Imports directives"
Imports System
#End Region

Public Enum eDisplay
    Text = 1
    Symbol = 2
    Pattern = 3
    Diagram = 4
    Contour = 5
    Axes = 6
    None = 7
End Enum

Public Enum eDisplayGeometry
    None = 0
    Point = 1
    Line = 2
    Curve = 3
    Polygon = 4
End Enum

Public Enum eDisplaySymbolLocation
    Points = 0
    EdgesEnd = 1
    EdgeContinuous = 2
    PolugonContinuous = 3
End Enum
