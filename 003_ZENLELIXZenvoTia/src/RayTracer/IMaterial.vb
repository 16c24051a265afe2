Namespace RayTracer
    ''' <summary>
    ''' Surface of a shape: its colour at texture coordinates (u, v) and how it reflects, refracts,
    ''' lets light through and shines.
    ''' </summary>
    Public Interface IMaterial
        Function GetColor(ByVal u As Double, ByVal v As Double) As Color
        ReadOnly Property HasTexture As Boolean
        Property Reflection As Double
        Property Refraction As Double
        Property Transparency As Double
        Property Gloss As Double
    End Interface
End Namespace
