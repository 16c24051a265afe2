''' <summary>
''' Three identity types, sGMSurfaces, sGMSurface and sGMFModel, each holding only an IDName.
''' </summary>
Public Structure sGMSurfaces
    Dim IDName As String
End Structure

Public Structure sGMSurface
    Dim IDName As String

End Structure

Public Structure sGMFModel


    Dim IDName As String
End Structure
