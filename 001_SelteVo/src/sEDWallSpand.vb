''' <summary>
''' Two identity types, sEDWallPier and sEDWallSpand, each holding only an IDName.
''' </summary>
Public Structure sEDWallPier
    Dim IDName As String
End Structure

Public Structure sEDWallSpand
    Dim IDName As String
End Structure
