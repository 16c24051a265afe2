''' <summary>
''' One conversion factor for each quantity kind, from lengths, bar sizes and spacing through
''' stress, moment and force to the BOQ length, area, volume, weight and weight-per-unit measures.
''' BarDim is the only Integer factor; all others are Double.
''' </summary>
Public Structure sDOItemUnitFactor
    Dim Length As Double
    Dim XSSize As Double
    Dim RebarDia As Double
    Dim BarSpacing As Double
    Dim AreaSteel As Double
    Dim Stress As Double
    Dim Moment As Double
    Dim BarLength As Double
    Dim Area As Double
    Dim Volume As Double
    Dim Weight As Double
    Dim BarDim As Integer
    Dim AstPerL As Double
    Dim Force As Double
    Dim BOQLength As Double
    Dim BOQArea As Double
    Dim BOQVol As Double
    Dim BOQWeight As Double
    Dim BOQWPerL As Double
    Dim BOQWPerA As Double
    Dim BOQWPerV As Double


End Structure
