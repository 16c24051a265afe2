' Gives a shape one colour at every texture coordinate, along with the surface factors the
' constructor sets.
Namespace RayTracer
    ''' <summary>
    ''' One colour everywhere, no texture.
    ''' </summary>
    Public Class SolidMaterial
        Implements IMaterial

        Public Color As Color
        Public Property Reflection As Double Implements IMaterial.Reflection
        Public Property Refraction As Double Implements IMaterial.Refraction
        Public Property Transparency As Double Implements IMaterial.Transparency
        Public Property Gloss As Double Implements IMaterial.Gloss

        Public Sub New(ByVal color As Color, ByVal reflection As Double, ByVal transparency As Double, ByVal gloss As Double)
            Me.Color = color
            Me.Reflection = reflection
            Me.Transparency = transparency
            Me.Gloss = gloss
            ' Refraction is not a constructor argument. It starts at 1 and can be set afterwards.
            Me.Refraction = 1
        End Sub

        Public Function GetColor(ByVal u As Double, ByVal v As Double) As Color Implements IMaterial.GetColor
            ' This returns the stored Color object itself, so changing the result changes the
            ' material.
            Return Color
        End Function

        Public ReadOnly Property HasTexture As Boolean Implements IMaterial.HasTexture
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
