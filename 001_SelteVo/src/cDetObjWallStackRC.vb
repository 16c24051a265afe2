Option Compare Text

''' <summary>
''' An RC wall stack detailed from its panels: its elevation and section views and the panels' rebar calls.
''' </summary>
Public Class cDetObjWallStackRC
    Inherits cDetObjWallPanelsRC(Of sEDWallPanelStack)

    Public Sub New()
        XMLTag = "DetObjWallStackRC"
        ClassName = "DetObjWallStackRC"
        MemberType = MemberTypes.WallStack
    End Sub

    ''' <summary>
    ''' Me.New() runs first so XMLTag and ClassName are set; the MemberType it sets is then replaced
    ''' by inType.
    ''' </summary>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        Me.New()
        IDName = inIDName
        MemberType = inType
        myMatProps = New sMatPropRC(0)
    End Sub

    ''' <summary>
    ''' The plan outline comes from the stack as a whole through GeneratePlanPolygons.
    ''' </summary>
    Protected Overrides Function PlanPolygons(ByVal inWall As sEDWallPanelStack) As sPolygons2D
        Return inWall.GeneratePlanPolygons()
    End Function

    Protected Overrides Function WallPanels(ByVal inWall As sEDWallPanelStack) As sEDWallPanels
        Return inWall.Panels
    End Function

    ''' <summary>
    ''' Only the X scale of the wall-stack default scales is returned.
    ''' </summary>
    Protected Overrides Function DefaultScale() As Double
        Return cAppDet.PrefMain.Memb.WallStack.DefScales.ScaleX
    End Function

    ''' <summary>
    ''' Elevation and Section only; no plan view is offered for a stack.
    ''' </summary>
    Protected Overrides Function ViewTypes() As MemberDetViewTypes()
        Return {MemberDetViewTypes.Elevation, MemberDetViewTypes.Section}
    End Function

End Class
