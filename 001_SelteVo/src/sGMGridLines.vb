' Keeps grid lines in a 1-based array that grows by one slot per Add; AddNew builds a line with
' the default settings and passes it through Add, and Duplicate copies each line through its own
' Duplicate.
Option Strict Off
Option Explicit On
Public Structure sGmGridLines
    Dim IDName As String
    Dim Lines() As sGmGridLine
    Dim Tag As String
    Public Sub New(ByVal inCount As Integer)
        ReDim Lines(inCount)

    End Sub
    ''' <summary>
    ''' Appends after the current upper bound, so after New(3) the first Add writes index 4 and
    ''' slots 1 to 3 stay default; on an unallocated array it starts at index 1.
    ''' </summary>
    Public Function Add(ByRef inLine As sGmGridLine) As sGmGridLine
        'Adds a new grid line to the collection of Lines.
        Dim i As Integer
        If Lines Is Nothing Then
            i = 1
            ReDim Lines(i)
        Else
            i = Lines.GetUpperBound(0)
            i = i + 1
            ReDim Preserve Lines(i)
        End If
        Lines(i) = inLine
        Add = inLine
    End Function

    Public Function AddNew(ByVal inCap As String, ByVal inDir As String, ByVal inCord1 As Double, ByVal inCord2 As Double) As sGmGridLine
        Dim LL As New sGmGridLine(inCap, inDir, inCord1, inCord2)
        Return Add(LL)
    End Function

    Public Function Duplicate() As sGmGridLines
        Dim i As Integer, N As Integer
        Duplicate = Me
        If Not Lines Is Nothing Then
            N = Lines.GetUpperBound(0)
            ReDim Duplicate.Lines(N)
            For i = 1 To N
                Duplicate.Lines(i) = Lines(i).Duplicate
            Next i
        End If
    End Function

End Structure
