''' <summary>
''' Simple mutable holder for three Double coordinates, settable through either constructor or the
''' properties.
''' </summary>
Public Class cPoint3D

    Public Property X() As Double
    Public Property Y() As Double
    Public Property Z() As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

End Class
