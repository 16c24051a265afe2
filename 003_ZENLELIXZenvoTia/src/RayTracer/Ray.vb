Namespace RayTracer
    ''' <summary>
    ''' A ray from Position along Direction. PositionEnd closes it to a segment where a caller sets
    ''' it; Screen holds the pixel a primary ray was made for (0, 0 until set).
    ''' </summary>
    Public Class Ray
        Public Position As Vector
        Public Direction As Vector
        Public PositionEnd As Vector
        Public Screen As New Vector(0, 0, 0)

        Public Sub New(ByVal pos As Vector, ByVal dir As Vector)
            Position = pos
            Direction = dir
        End Sub
    End Class
End Namespace
