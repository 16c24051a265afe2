' Provides 3D vector arithmetic for the ray tracer. The operators and Cross always build new
' vectors, while Normalize changes the vector it is called on.
Namespace RayTracer
    ''' <summary>
    ''' A 3D point or direction of the ray tracer. Normalize scales this vector in place and returns
    ''' it, so it may be used as a statement or in an expression.
    ''' </summary>
    Public Class Vector
        Public x As Double
        Public y As Double
        Public z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x : Me.y = y : Me.z = z
        End Sub

        ''' <summary>
        ''' Makes an independent copy, so normalizing or editing it leaves v unchanged.
        ''' </summary>
        Public Sub New(ByVal v As Vector)
            Me.New(v.x, v.y, v.z)
        End Sub

        Public Function Dot(ByVal v As Vector) As Double
            Return x * v.x + y * v.y + z * v.z
        End Function

        ''' <summary>
        ''' Right-handed cross product, for example (1,0,0) × (0,1,0) = (0,0,1).
        ''' </summary>
        Public Function Cross(ByVal v As Vector) As Vector
            Return New Vector(y * v.z - z * v.y, z * v.x - x * v.z, x * v.y - y * v.x)
        End Function

        Public Function Magnitude() As Double
            Return Math.Sqrt(x * x + y * y + z * z)
        End Function

        ''' <summary>
        ''' A zero vector is returned unchanged, which avoids dividing by zero. Because it returns
        ''' Me, a = b.Normalize() makes a and b the same object.
        ''' </summary>
        Public Function Normalize() As Vector
            Dim m As Double = Magnitude()
            If m > 0 Then
                x /= m : y /= m : z /= m
            End If
            Return Me
        End Function

        Public Shared Operator +(ByVal a As Vector, ByVal b As Vector) As Vector
            Return New Vector(a.x + b.x, a.y + b.y, a.z + b.z)
        End Operator

        Public Shared Operator -(ByVal a As Vector, ByVal b As Vector) As Vector
            Return New Vector(a.x - b.x, a.y - b.y, a.z - b.z)
        End Operator

        Public Shared Operator *(ByVal a As Vector, ByVal f As Double) As Vector
            Return New Vector(a.x * f, a.y * f, a.z * f)
        End Operator

        ''' <summary>
        ''' Dividing by zero follows Double rules and yields infinities or NaN rather than an error.
        ''' </summary>
        Public Shared Operator /(ByVal a As Vector, ByVal f As Double) As Vector
            Return New Vector(a.x / f, a.y / f, a.z / f)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format("({0},{1},{2})", x, y, z)
        End Function
    End Class
End Namespace
