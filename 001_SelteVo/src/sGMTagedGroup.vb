''' <summary>
''' Captioned, tagged collection of sGMTagedVal entries; the array is Nothing until allocated.
''' </summary>
Public Structure sGMTagedGroup
    Dim Caption As String
    Dim TagedVals() As sGMTagedVal
    Dim Tag As String
End Structure
