Namespace RayTracer
    ''' <summary>
    ''' A point light.
    ''' </summary>
    Public Class Light
        Public Position As Vector
        Public Color As Color

        ''' <summary>
        ''' Keeps both arguments as they are given, with no checks on either.
        ''' </summary>
        Public Sub New(ByVal position As Vector, ByVal color As Color)
            Me.Position = position
            Me.Color = color
        End Sub
    End Class

    ''' <summary>
    ''' Names a List(Of Light) and adds no members of its own, so the usual list methods such as Add
    ''' apply unchanged.
    ''' </summary>
    Public Class Lights
        Inherits List(Of Light)
    End Class
End Namespace
