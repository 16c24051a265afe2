''' <summary>
''' Bar data: designation, diameter, area, weight and perimeter, all Double, including Desig.
''' </summary>
Public Structure sXSPointProperties
    Dim Desig As Double
    Dim Dia As Double
    Dim Area As Double
    Dim Weight As Double
    Dim Perimeter As Double
End Structure
