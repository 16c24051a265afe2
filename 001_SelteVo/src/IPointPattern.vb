''' <summary>
''' Contract for a point-pattern polyline holder that keeps draw settings and a live flag, scales
''' its points, inserts or removes single points while reporting success, and returns its points.
''' </summary>
Public Interface IPointPattern
    Property PointPattern() As sPointPatternPolyline
    Property DrawProperties() As sDrawProperties
    Property Alive() As Boolean
    Sub AssignPointScale(ByVal inScale As Double)
    Function InsertPoint(ByVal inPt As sPoint2D) As Boolean
    Function RemovePoint(ByVal inPt As sPoint2D) As Boolean
    Function GetPointsFromPointPattern() As sPoints2D
End Interface

Public Enum DimMarkerTypes
    FullAuto = -1
    TickVerticle
    TickVertLong
    TickInclined
    TickInclShort
    ArrowSimple
    ArrowTriangle
    ArrowParallel
    MarkCircle
    MarkSquare
    ArrowSimpleFilled
    ArrowShort
    ArrowShortFilled
    ArrowTriangleShort
    ''' <summary>
    ''' TickVerticle = 0, not FullAuto (-1), is the unassigned default. None = 13 equals the next
    ''' implicit value anyway.
    ''' </summary>
    None = 13
End Enum
