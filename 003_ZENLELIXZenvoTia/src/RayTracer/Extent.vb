Namespace RayTracer
    ''' <summary>
    ''' An axis-aligned box. A new extent is empty (min above max), so the first point fed to it
    ''' through the shapes' Check...ForOnePoint sets it.
    ''' </summary>
    Public Class Extent
        Public xmin As Double = Double.MaxValue
        Public xmax As Double = Double.MinValue
        Public ymin As Double = Double.MaxValue
        Public ymax As Double = Double.MinValue
        Public zmin As Double = Double.MaxValue
        Public zmax As Double = Double.MinValue

        Public Sub New()
        End Sub

        ''' <summary>
        ''' True when the segment ray.Position .. ray.PositionEnd misses the box (slab test).
        ''' </summary>
        Public Function RayOutSideExtend(ByVal ray As Ray) As Boolean
            Dim p0 As Vector = ray.Position
            Dim d As Vector = ray.PositionEnd - ray.Position
            Dim t0 As Double = 0, t1 As Double = 1
            If Not ClipSlab(p0.x, d.x, xmin, xmax, t0, t1) Then Return True
            If Not ClipSlab(p0.y, d.y, ymin, ymax, t0, t1) Then Return True
            If Not ClipSlab(p0.z, d.z, zmin, zmax, t0, t1) Then Return True
            Return False
        End Function

        Private Shared Function ClipSlab(ByVal p As Double, ByVal d As Double, ByVal lo As Double, ByVal hi As Double, ByRef t0 As Double, ByRef t1 As Double) As Boolean
            If d = 0 Then Return p >= lo AndAlso p <= hi
            Dim ta As Double = (lo - p) / d, tb As Double = (hi - p) / d
            If ta > tb Then
                Dim s As Double = ta : ta = tb : tb = s
            End If
            t0 = Math.Max(t0, ta)
            t1 = Math.Min(t1, tb)
            Return t0 <= t1
        End Function
    End Class
End Namespace
