''' <summary>
''' Slab reinforcement at a numbered x, y point with a Found flag. Each of the four layers, T1, T2,
''' B1 and B2, has a value, an angle and a cover, stored as parallel fields.
''' </summary>
Public Structure sSlabProvidedReinf

    Dim IDNo As Integer

    Dim x, y As Double

    Dim Found As Boolean

    Dim T1 As Double
    Dim T2 As Double
    Dim B1 As Double
    Dim B2 As Double

    Dim T1ang As Double
    Dim T2ang As Double
    Dim B1ang As Double
    Dim B2ang As Double

    Dim T1Cover As Double
    Dim T2Cover As Double
    Dim B1Cover As Double
    Dim B2Cover As Double

End Structure
