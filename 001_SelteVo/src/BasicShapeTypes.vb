'this enumeration holds shapes that may be derived from shape class
Public Enum BasicShapeTypes
    ''' <summary>
    ''' Only None is numbered; the rest follow 1 to 12 in order, e.g. Trapezoid = 8.
    ''' </summary>
    None = 0
    Triangle
    Rectangle
    Diamond
    Hexagon
    Octagon
    Circle
    Ellipse
    Trapezoid
    AlmostRectangle
    Square
    AlmostSquare
    QuadTriangle
End Enum
