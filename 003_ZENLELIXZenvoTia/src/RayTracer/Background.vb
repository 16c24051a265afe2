Namespace RayTracer
    ''' <summary>
    ''' Colour of rays that hit nothing, and the ambient factor applied to every lit colour.
    ''' </summary>
    Public Class Background
        Public Color As Color
        Public Ambience As Double

        Public Sub New(ByVal color As Color, ByVal ambience As Double)
            Me.Color = color
            Me.Ambience = ambience
        End Sub
    End Class
End Namespace
