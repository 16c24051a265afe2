Option Compare Text

''' <summary>
''' An end of a design strip segment: its point and the strip widths to the left and right of
''' the centre line there.
''' </summary>
Public Structure sSDRebarStripPoint
    Public Dist As Double
    Public X As Double
    Public Y As Double
    Public WLeft As Double
    Public WRight As Double

    Public Function ToPoint2D() As sPoint2D
        Return New sPoint2D(X, Y)
    End Function
End Structure
