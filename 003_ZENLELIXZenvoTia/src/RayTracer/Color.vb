Namespace RayTracer
    ''' <summary>
    ''' The ray tracer's colour: r, g and b from 0 to 1 (sums may pass 1 until Limit clamps them).
    ''' A reference type, so an untraced buffer cell is Nothing.
    ''' </summary>
    Public Class Color
        Public r As Double
        Public g As Double
        Public b As Double

        Public Sub New(ByVal r As Double, ByVal g As Double, ByVal b As Double)
            Me.r = r : Me.g = g : Me.b = b
        End Sub

        ''' <summary>
        ''' (1 - weight) of this colour plus weight of c.
        ''' </summary>
        Public Function Blend(ByVal c As Color, ByVal weight As Double) As Color
            Return Me * (1 - weight) + c * weight
        End Function

        Public Function Distance(ByVal c As Color) As Double
            Return Math.Sqrt((r - c.r) ^ 2 + (g - c.g) ^ 2 + (b - c.b) ^ 2)
        End Function

        ''' <summary>
        ''' Clamps r, g and b to 0 .. 1 in place.
        ''' </summary>
        Public Sub Limit()
            r = Math.Min(Math.Max(r, 0), 1)
            g = Math.Min(Math.Max(g, 0), 1)
            b = Math.Min(Math.Max(b, 0), 1)
        End Sub

        Public Function ToArgb() As Global.System.Drawing.Color
            Return Global.System.Drawing.Color.FromArgb(255, ToByte(r), ToByte(g), ToByte(b))
        End Function

        Private Shared Function ToByte(ByVal v As Double) As Integer
            Return CInt(Math.Min(Math.Max(v, 0), 1) * 255)
        End Function

        Public Shared Operator +(ByVal a As Color, ByVal c As Color) As Color
            Return New Color(a.r + c.r, a.g + c.g, a.b + c.b)
        End Operator

        Public Shared Operator *(ByVal a As Color, ByVal c As Color) As Color
            Return New Color(a.r * c.r, a.g * c.g, a.b * c.b)
        End Operator

        Public Shared Operator *(ByVal a As Color, ByVal f As Double) As Color
            Return New Color(a.r * f, a.g * f, a.b * f)
        End Operator

        Public Shared Operator /(ByVal a As Color, ByVal f As Double) As Color
            Return New Color(a.r / f, a.g / f, a.b / f)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format("Color({0},{1},{2})", r, g, b)
        End Function
    End Class
End Namespace
