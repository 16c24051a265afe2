''' <summary>
''' A named, captioned numeric parameter with a description and an Editable flag.
''' </summary>
Public Structure sXSParameter
    Public IDName As String
    Public Caption As String
    Public Desc As String
    Public Value As Double
    Public Editable As Boolean
End Structure
