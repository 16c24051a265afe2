Option Compare Text

''' <summary>
''' A clear span of a beam, from X1 to X2 along it.
''' </summary>
Public Structure sSDBeamSpan
    Public X1 As Double
    Public X2 As Double

    Public Function Length() As Double
        Return X2 - X1
    End Function
End Structure
