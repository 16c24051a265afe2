''' <summary>
''' Beam reinforcement at a numbered x, y point: top and bottom values with covers, plus a Found
''' flag.
''' </summary>
Public Structure sBeamProvidedReinf

    Dim IDNo As Integer

    Dim x, y As Double

    Dim Found As Boolean

    Dim T1 As Double
    Dim B1 As Double
    Dim T1Cover As Double
    Dim B1Cover As Double

End Structure
