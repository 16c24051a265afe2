Option Compare Text

''' <summary>
''' An RC wall group detailed from its panels: a plan view and the panels' rebar calls.
''' </summary>
Public Class cDetObjWallGroupRC
    Inherits cDetObjWallPanelsRC(Of sEDWallGroup)

    ''' <summary>
    ''' The tag and class name set here are what the group is saved and read under.
    ''' </summary>
    Public Sub New()
        XMLTag = "DetObjWallGroupRC"
        ClassName = "DetObjWallGroupRC"
        MemberType = MemberTypes.WallGroup
    End Sub

    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        ' Chaining to New() sets the tags first. The given type then replaces the WallGroup
        ' default.
        Me.New()
        IDName = inIDName
        MemberType = inType
        myMatProps = New sMatPropRC(0)
    End Sub

    ''' <summary>
    ''' The base class uses this outline for bounds and for the plan view. The only view a group
    ''' gets is Plan, since ViewTypes is not overridden.
    ''' </summary>
    Protected Overrides Function PlanPolygons(ByVal inWall As sEDWallGroup) As sPolygons2D
        Return inWall.GeneratePlanPolygons()
    End Function

    Protected Overrides Function WallPanels(ByVal inWall As sEDWallGroup) As sEDWallPanels
        Return inWall.Panels
    End Function

    Protected Overrides Function DefaultScale() As Double
        Return cAppDet.PrefMain.Memb.WallGroup.DefScales.ScaleX
    End Function

End Class
