''' <summary>
''' Numbered, named group tied to the member type it applies to.
''' </summary>
Public Structure sSDGroup

    Dim GroupID As Integer
    Dim GroupFor As MemberTypes
    Dim Name As String

End Structure
