''' <summary>
''' Section properties: three areas, Ixx, Iyy, Ixy, and the TorJ and TorW values.
''' </summary>
Public Structure sXSProperties

    Dim AreaZ As Double
    Dim AreaX As Double
    Dim AreaY As Double
    Dim Ixx As Double
    Dim Iyy As Double
    Dim Ixy As Double
    Dim TorJ As Double
    Dim TorW As Double

End Structure
