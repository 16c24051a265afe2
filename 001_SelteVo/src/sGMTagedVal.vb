''' <summary>
''' A tag paired with a string value and a description.
''' </summary>
Public Structure sGMTagedVal
    Dim Tag As String
    Dim Value As String
    Dim Desc As String

End Structure
