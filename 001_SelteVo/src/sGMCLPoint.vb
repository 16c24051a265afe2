''' <summary>
''' A point with its L0 value, angles about Z, X and Y, Z skew, Y and Z scales, and a tag.
''' </summary>
Public Structure sGMCLPoint
    Dim Point As sGMPoint
    Dim L0 As Double
    Dim AngZ As Double
    Dim AngX As Double
    Dim AngY As Double
    Dim SkewZ As Double
    Dim ScaleY As Double
    Dim ScaleZ As Double
    Dim Tag As String

End Structure
