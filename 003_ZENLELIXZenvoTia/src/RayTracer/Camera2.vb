Namespace RayTracer
    ''' <summary>
    ''' Parallel (orthographic) camera: GetRay(x, y) starts at Position moved x world units right
    ''' and y down, and runs along the view direction.
    ''' </summary>
    Public Class Camera2
        Inherits Camera

        Public Sub New(ByVal position As Vector, ByVal lookAt As Vector)
            MyBase.New(position, lookAt)
        End Sub

        Public Overrides Function GetRay(ByVal x As Double, ByVal y As Double) As Ray
            Return New Ray(Position + Right * x - Up * y, New Vector(Forward))
        End Function
    End Class
End Namespace
