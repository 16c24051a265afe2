Option Strict Off
Option Explicit On

''' <summary>
''' 1-based list of 3D lines: Lines(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGMLines
    Public Lines() As sGMLine

    Public Sub New(ByVal inCount As Integer)
        ReDim Lines(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        If Lines Is Nothing Then
            ReDim Lines(0)
            Return 0
        End If
        Return Lines.GetUpperBound(0)
    End Function

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        For i As Integer = 1 To Count()
            Lines(i).Scale(inSx, inSy, inSz)
        Next
    End Sub
End Structure
