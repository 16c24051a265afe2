' Describes one grid line by caption, direction, two coordinates and end points, plus display
' flags; the constructor sets working defaults and Duplicate gives a copy its own end points.
Option Strict Off
Option Explicit On
Public Structure sGmGridLine
    Dim IDName As String
    Dim Caption As String
    Dim Direction As String
    Dim Cord1 As Double
    Dim Cord2 As Double
    Dim StartPt As sGMPoint
    Dim EndPt As sGMPoint
    Dim Bubble As String
    Dim Snap As Boolean
    Dim Glue As Boolean
    Dim GridType As String
    Dim Selctable As Boolean
    Dim Selected As Boolean
    Dim Deletable As Boolean
    Dim Alive As Boolean
    Dim Tag As String
    Public Sub New(ByVal inCap As String, ByVal inDir As String, ByVal inCord1 As Double, ByVal inCord2 As Double)
        Caption = inCap
        Direction = inDir
        Cord1 = inCord1
        Cord2 = inCord2
        Bubble = "Start"
        Snap = True
        Glue = False
        Selctable = True
        Deletable = True
        Alive = True
        GridType = "Primary"
    End Sub

    ''' <summary>
    ''' Assigning Me copies every field of the structure by value; the two end points are then
    ''' replaced with their own Duplicate results.
    ''' </summary>
    Public Function Duplicate() As sGmGridLine
        Duplicate = Me
        Duplicate.StartPt = StartPt.Duplicate
        Duplicate.EndPt = EndPt.Duplicate
    End Function

End Structure
