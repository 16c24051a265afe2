Option Strict Off
Option Explicit On

''' <summary>
''' Circle of radius R about (X0, Y0).
''' </summary>
Public Structure sCircle2D
    Public R As Double
    Public X0 As Double
    Public Y0 As Double

    Public Sub New(ByVal inR As Double, ByVal inX0 As Double, ByVal inY0 As Double)
        R = inR
        X0 = inX0
        Y0 = inY0
    End Sub

    ''' <summary>
    ''' inCount points evenly round the circle, the first at angle 0 (with inFromZero False, half
    ''' a step on), counter-clockwise (clockwise when inCCW is False).
    ''' </summary>
    Public Function GetPoints(ByVal inCount As Integer, ByVal inFromZero As Boolean, ByVal inCCW As Boolean) As sPoints2D
        GetPoints = New sPoints2D(Math.Max(inCount, 0))
        If inCount <= 0 Then Exit Function
        Dim stp As Double = 2 * Math.PI / inCount * If(inCCW, 1, -1)
        Dim a0 As Double = If(inFromZero, 0, stp / 2)
        For i As Integer = 1 To inCount
            Dim a As Double = a0 + (i - 1) * stp
            GetPoints.Points(i) = New sPoint2D(X0 + R * Math.Cos(a), Y0 + R * Math.Sin(a))
        Next
    End Function
End Structure
