' Tracks a running one-dimensional range. The single-argument constructor starts Min above Max so
' that the first value replaces both. Later values or bounds only ever widen the range.
Imports System.Math

Public Structure sBounds1D
    Public Min As Double
    Public Max As Double
    Public Sub New(ByVal inDef As Double)
        Min = Single.MaxValue
        Max = -Single.MaxValue
    End Sub
    Public Sub New(ByVal inMin As Double, ByVal inMax As Double)
        Min = inMin
        Max = inMax
    End Sub

    Public Function GetInterval() As Double
        Return Max - Min
    End Function
    Public Sub UpdateFromValue(ByVal inVal As Double)
        Min = Math.Min(Min, inVal)
        Max = Math.Max(Max, inVal)
    End Sub
    Public Sub UpdateFromValue(ByVal inArray() As Double)
        Dim c As Integer

        If inArray IsNot Nothing Then
            c = inArray.GetUpperBound(0)
            ' Starts at index 1, so element 0 is ignored, and an array with only element 0 changes
            ' nothing.
            For i As Integer = 1 To c
                Me.UpdateFromValue(inArray(i))
            Next i
        End If
    End Sub

    Public Function Update(ByVal inBound As sBounds1D)
        Min = Math.Min(Min, inBound.Min)
        Max = Math.Max(Max, inBound.Max)

    End Function
End Structure
