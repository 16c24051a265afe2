' Contract every ray-traceable shape meets: a position, a material and a texture material, two
' bounding extents, screen-space limits computed from a camera and viewport, a point-in-limits
' test, and ray intersection returning an IntersectInfo.
#Region "Imports"
Imports System
Imports ZENLELIX.ZenvoTia.RayTracer
#End Region

Namespace RayTracer
    Public Interface IShape

#Region "Get/Set properties"
        Property Position() As Vector
        'Translation           
        Property Material() As IMaterial
        'Property        
        Property MaterialTexture() As IMaterial
        'Texture
        Property Limits() As Extent
        'Limits: Transformed points
        Property RealLimits() As Extent
#End Region

#Region "Public Method declarations"
        ''' <summary>
        ''' Receives what is needed to project the shape to the screen: camera, viewport width and
        ''' height as Double, integer pixel offsets and a zoom factor.
        ''' </summary>
        Function CalculateLimits(ByVal Camera As Camera3, ByVal viewportW As Double, ByVal viewportH As Double, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal ZoomFactor As Double) As Boolean
        'Clipping Algorithm  
        Function InsideLimits(ByVal inX As Double, ByVal inY As Double) As Boolean
        'Point Inside limits
        Function Intersect(ByVal ray As Ray) As IntersectInfo
        'Detect Intersection
#End Region

    End Interface
End Namespace
