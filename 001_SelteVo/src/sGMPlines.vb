Option Strict Off
Option Explicit On

''' <summary>
''' 1-based list of 3D polylines: Plines(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGMPlines
    ''' <summary>
    ''' Slot 0 is allocated but unused; entries live at 1 to Count.
    ''' </summary>
    Public Plines() As sGMPline

    Public Sub New(ByVal inCount As Integer)
        ReDim Plines(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        ' A Nothing array is replaced by one holding only slot 0, so calling Count also readies
        ' the list for indexing.
        If Plines Is Nothing Then
            ReDim Plines(0)
            Return 0
        End If
        Return Plines.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGMPline
        Get
            Return Plines(Index)
        End Get
        Set(ByVal value As sGMPline)
            ' Writing past Count grows the array with ReDim Preserve, keeping existing polylines.
            If Index > Count() Then ReDim Preserve Plines(Index)
            Plines(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' inPlines is 1-based.
    ''' </summary>
    Public Sub AddPlines(ByVal inPlines() As sGMPline)
        If inPlines Is Nothing Then Exit Sub
        Dim n As Integer = Count(), m As Integer = inPlines.GetUpperBound(0)
        ' New entries go after the current ones, e.g. 3 existing and a source with upper bound 2
        ' give upper bound 5, filling slots 4 and 5; unlike sGMAreas.AddAreas, empty entries are
        ' not skipped.
        ReDim Preserve Plines(n + m)
        For i As Integer = 1 To m
            Plines(n + i) = inPlines(i)
        Next
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String)
        For i As Integer = 1 To Count()
            Plines(i).DispTag = inTag
        Next
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        For i As Integer = 1 To Count()
            Plines(i).Scale(inSx, inSy, inSz)
        Next
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        For i As Integer = 1 To Count()
            Plines(i).TransformByMatrix(inMat)
        Next
    End Sub
End Structure
