''' <summary>
''' Holds a single private IDName string.
''' </summary>
Public Structure sRebarExtentGroup
    Private myIDName As String

End Structure
