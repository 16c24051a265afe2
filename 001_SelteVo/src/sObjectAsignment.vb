''' <summary>
''' An IDName owning an array of assignments, each with category, type, class ID and parameters.
''' Both arrays are Nothing until allocated.
''' </summary>
Public Structure sObjectAsignments
    Dim IDName As String
    Dim Assigns() As sObjectAsignment
End Structure


Public Structure sObjectAsignment
    Dim IDName As String
    Dim Category As String
    Dim Type As String
    Dim ClassID As String
    Dim Params() As sObjParam
End Structure
