' Holds planks in a 1-based array where Count is the upper bound, slot 0 is unused and New(n)
' gives slots 1 to n; Duplicate copies each plank through its own Duplicate.
Option Strict Off
Option Explicit On

Public Structure sGMPlanks
    Dim Planks() As sGMPlank
    Dim Tag As String
    Public Sub New(ByVal inCount As Integer)
        ReDim Planks(inCount)
    End Sub
    Public Function Count() As Integer
        If Not Planks Is Nothing Then
            Count = Planks.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sGMPlank
        Get
            Return Planks(Index)
        End Get
        Set(ByVal value As sGMPlank)
            Planks(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' With no array allocated, Count is 0 and the copy gets a single-slot array.
    ''' </summary>
    Public Function Duplicate() As sGMPlanks
        Dim Cnt As Integer, i As Integer
        Duplicate = Me
        Cnt = Count()
        ReDim Duplicate.Planks(Cnt)
        For i = 1 To Cnt
            Duplicate.Planks(i) = Planks(i).Duplicate
        Next i
    End Function

End Structure
