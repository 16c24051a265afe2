''' <summary>
''' Named unit system: IDs, length and force names, their scale factors, and a tag.
''' </summary>
Public Structure sGMUnits

    Dim DBUnitID As Integer
    Dim DetUnitID As Integer
    Dim IDName As String
    Dim LengthName As String
    Dim ForceName As String

    Dim ForceFactor As Double
    Dim LengthFactor As Double

    Dim Tag As String

End Structure
