Namespace RayTracer
    ''' <summary>
    ''' The result of one ray-shape test. A new info is a miss.
    ''' </summary>
    Public Class IntersectInfo
        Public IsHit As Boolean
        Public HitCount As Integer
        Public Element As IShape
        Public Position As Vector
        Public Normal As Vector
        Public Color As Color
        Public Distance As Double

        Public Sub New()
        End Sub
    End Class
End Namespace
