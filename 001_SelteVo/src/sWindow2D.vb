' Stores a window by two corner points in any order. Width and Height take absolute differences,
' so swapped corners still give positive sizes.
Imports System.Math

Public Structure sWindow2D
    Public X1 As Double
    Public Y1 As Double
    Public X2 As Double
    Public Y2 As Double
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        X1 = inX1 : X2 = inX2 : Y1 = inY1 : Y2 = inY2
    End Sub
    ''' <summary>
    ''' Reads X1, Y1, X2 and Y2 from index 0 upward. Missing entries stay zero, so a two-element
    ''' array sets only X1 and Y1.
    ''' </summary>
    Public Sub New(ByVal inAttr() As Double)
        Dim u As Integer
        u = inAttr.GetUpperBound(0)
        If u > -1 Then X1 = inAttr(0)
        If u > 0 Then Y1 = inAttr(1)
        If u > 1 Then X2 = inAttr(2)
        If u > 2 Then Y2 = inAttr(3)
    End Sub
    Public Function Width() As Double
        Return Abs(X2 - X1)
    End Function
    Public Function Height() As Double
        Return Abs(Y2 - Y1)
    End Function

End Structure
