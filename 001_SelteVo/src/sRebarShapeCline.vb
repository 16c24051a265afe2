Option Compare Text

''' <summary>
''' One bar drawn as its centre line in plan: the line (tagged with its peak and extent), the bar
''' diameter and the bar's shape.
''' </summary>
Public Structure sRebarShapeCline
    Public CLine As sLine2D
    Public Dia As Double
    Public BarShape As sRebarShape

    Public Sub New(ByVal inLine As sLine2D, ByVal inShape As sRebarShape)
        CLine = inLine
        BarShape = inShape
        Dia = inShape.Dia
    End Sub

    Public Function Duplicate() As sRebarShapeCline
        Dim R As sRebarShapeCline = Me
        R.CLine = CLine.Duplicate
        Return R
    End Function
End Structure
