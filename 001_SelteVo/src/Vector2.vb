' A two-dimensional vector with Double components. The shared helpers take their operands by value
' and return new vectors, while Normalize changes the instance in place.
Option Strict OFF
Option Explicit ON
Public Structure Vector2

    'describes a value in the various locations
    Public X As Double
    Public Y As Double

    Public Sub New(ByVal inX As Double, ByVal inY As Double)

        X = inX
        Y = inY

    End Sub

    Public Function Length() As Double

        Length = System.Math.Sqrt((X ^ 2) + (Y ^ 2))
    End Function

    Public Function LengthSq() As Double
        '=(X*X+Y*Y)^0.5
        'specify the Vec2 sq length
        LengthSq = System.Math.Sqrt((X ^ 2) + (Y ^ 2))
    End Function

    ''' <summary>
    ''' Skips the square root, so (3,4) gives 25 where Length gives 5; comparing such values avoids
    ''' the Sqrt call.
    ''' </summary>
    Public Shared Function LengthSq(ByVal inV As Vector2) As Double
        'specify the Vec2 sq length
        LengthSq = (inV.X * inV.X) + (inV.Y * inV.Y)
    End Function

    Public Shared Function Dot(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Double
        Dot = (inV1.X * inV2.X) + (inV1.Y * inV2.Y)
    End Function

    ''' <summary>
    ''' Order matters: the result points from inV2 to inV1, so (5,2) minus (1,1) is (4,1).
    ''' </summary>
    Public Shared Function Subtract(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Vector2

        Subtract.X = inV1.X - inV2.X
        Subtract.Y = inV1.Y - inV2.Y
    End Function

    Public Shared Function Add(ByVal inV1 As Vector2, ByVal inV2 As Vector2) As Vector2

        Add.X = inV1.X + inV2.X
        Add.Y = inV1.Y + inV2.Y
    End Function

    Public Shared Function Scale(ByVal inV As Vector2, ByVal inFact As Double) As Vector2

        Scale.X = inV.X * inFact
        Scale.Y = inV.Y * inFact

    End Function

    ''' <summary>
    ''' Divides by Length, so (3,4) becomes (0.6,0.8); a zero vector is left as it is rather than
    ''' divided by zero.
    ''' </summary>
    Public Sub Normalize()
        Dim len As Double

        len = Me.Length

        If len > 0 Then
            X = X / len
            Y = Y / len
        End If

    End Sub


End Structure
