''' <summary>
''' Rebar laid along a line: designation, diameter, area, bar count, caption and tag.
''' </summary>
Public Structure sEDLineRebar
    Dim Caption As String
    Dim Desig As String
    Dim Dia As Double
    Dim area As Double
    Dim nBars As Integer
    Dim Location As sGMLine
    Dim Tag As String
End Structure
