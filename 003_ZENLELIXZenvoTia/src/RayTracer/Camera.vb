Namespace RayTracer
    ''' <summary>
    ''' Perspective camera at Position looking at LookAt, z up (y up when looking along z). GetRay
    ''' takes screen x from -1 (left) to 1 (right) and y from -1 (top) to 1 (bottom), 90 degrees
    ''' across.
    ''' </summary>
    Public Class Camera
        Public Position As Vector
        Public LookAt As Vector
        Protected Forward, Right, Up As Vector

        Public Sub New(ByVal position As Vector, ByVal lookAt As Vector)
            Me.Position = position
            Me.LookAt = lookAt
            Basis(position, lookAt, Forward, Right, Up)
        End Sub

        Public Overridable Function GetRay(ByVal x As Double, ByVal y As Double) As Ray
            Return New Ray(Position, (Forward + Right * x - Up * y).Normalize())
        End Function

        ''' <summary>
        ''' Unit view direction and the screen's right and up axes.
        ''' </summary>
        Friend Shared Sub Basis(ByVal eye As Vector, ByVal target As Vector, ByRef forward As Vector, ByRef right As Vector, ByRef up As Vector)
            forward = (target - eye).Normalize()
            right = forward.Cross(New Vector(0, 0, 1))
            If right.Magnitude() < 0.000000001 Then right = forward.Cross(New Vector(0, 1, 0))
            right.Normalize()
            up = right.Cross(forward).Normalize()
        End Sub
    End Class
End Namespace
