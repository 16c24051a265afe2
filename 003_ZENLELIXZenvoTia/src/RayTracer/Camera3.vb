Namespace RayTracer
    ''' <summary>
    ''' Perspective camera at Eye looking at Focus, z up (y up when looking along z). GetRay takes
    ''' screen x from -1 (left) to 1 (right) and y upward, scaled by 1 / ZoomFactor; Global2Screen
    ''' is its inverse down to the render buffer's pixel (the mapping of RayTracer's Camera3 path).
    ''' </summary>
    Public Class Camera3
        Public Eye As Vector
        Public Focus As Vector
        Public OffsetX As Integer
        Public OffsetY As Integer
        Public ZoomFactor As Double = 1
        Public viewportW As Double
        Public viewportH As Double
        Private Forward, Right, Up As Vector

        Public Sub New(ByVal eye As Vector, ByVal focus As Vector)
            Me.Eye = eye
            Me.Focus = focus
            Camera.Basis(eye, focus, Forward, Right, Up)
        End Sub

        Public Function GetRay(ByVal x As Double, ByVal y As Double) As Ray
            Return New Ray(Eye, (Forward + (Right * x + Up * y) / ZoomFactor).Normalize())
        End Function

        ''' <summary>
        ''' Projects (gx, gy, gz) to the pixel (sx, sy) whose primary ray passes through it; sz is
        ''' the depth along the view direction.
        ''' </summary>
        Public Sub Global2Screen(ByVal gx As Double, ByVal gy As Double, ByVal gz As Double,
                                 ByRef sx As Double, ByRef sy As Double, ByRef sz As Double,
                                 ByVal viewportW As Double, ByVal viewportH As Double,
                                 ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal ZoomFactor As Double)
            Dim v As Vector = New Vector(gx, gy, gz) - Eye
            sz = v.Dot(Forward)
            Dim lx As Double = v.Dot(Right) / sz * ZoomFactor
            Dim ly As Double = v.Dot(Up) / sz * ZoomFactor
            Dim h As Double = viewportH / viewportW
            sx = (lx + 1) * viewportW / 2 + OffsetX
            sy = (h - ly) * viewportH / (2 * h) - OffsetY
        End Sub
    End Class
End Namespace
