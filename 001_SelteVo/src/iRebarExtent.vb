''' <summary>
''' Sets the contract a rebar extent must meet so callers can place, transform, pick, annotate and
''' store extents through one type. An extent carries an origin, flip and visibility flags, a level,
''' bar designation and diameter, two mark-and-placement pairs, tags linking it to a parent, and
''' read-only 3D bounds. Distances are set by overloads taking one, two or three values. Callouts
''' differ by view: elevation and plan take a surface location, plan also a strip layer, and section
''' a view plane and depth. XML writing takes an indent count, while reading stops at a given end
''' tag.
''' </summary>
Public Interface iRebarExtent

    Property IDName() As String
    Property FlipX() As Boolean
    Property FlipY() As Boolean
    Property Alive() As Boolean
    Property HideInExtents() As Boolean

    Property Origin() As sOriginPoint

    Sub SetDistances(ByVal inX As Double, ByVal inY As Double, _
                     ByVal inZ As Double)
    Sub SetDistances(ByVal inX As Double, ByVal inY As Double)

    Sub SetDistances(ByVal inX As Double)

    Sub SetRotations(ByVal inRx As Double, ByVal inRy As Double, _
                     ByVal inRz As Double)

    Sub Move(ByVal inDX As Double, ByVal inDY As Double, ByVal inDZ As Double)
    Sub RotateZ(ByVal inRz As Double)

    Function Duplicate() As iRebarExtent

    Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

    Function LocateInGlobal() As FunctionResponse

    Function GetCalloutInElevation(ByVal inCallX As Double, _
                    ByVal inDx As Double, ByVal inDy As Double, _
                    ByVal inLocation As SurfaceLocations _
                    ) As sLineDotCall

    Function GetCalloutInSection(ByVal inVPlane As sPlane, ByVal inVDepth As Double, _
                    ByVal inCallX As Double, _
                    ByVal inDx As Double, ByVal inDy As Double _
                    ) As sLineDotCall

    Function GetCalloutInPlan(ByVal inCallX As Double, _
                                ByVal inBarY As Double, ByVal inDy As Double, _
                                ByVal inLocation As SurfaceLocations, _
                                ByVal inLayerID As RebarStripLayerTypes _
                                ) As sLineDotCall

    Property LevelID() As Integer

    'Rebar Data
    Property BarDesig() As String
    Property BarDia() As Double

    ' Dimnesional Data
    Property BarMark() As String
    Property BarPlace() As RebarPlacementCodes

    Property BarMark2() As String
    Property BarPlace2() As RebarPlacementCodes

    ' Bar Geom data
    Property XMLTag() As String
    Property Tag() As String
    Property ParentTag() As String

    ReadOnly Property Bounds() As sBounds3D

    Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean


    Function AssignBarMark(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String
    Function AssignBarMark2(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String

    Property ExtType() As String

    Function SynchoriseWithPrevious(ByVal inPrev As iRebarExtent) As FunctionResponse

End Interface
