Option Strict Off
Option Explicit On

''' <summary>
''' The bars of a rebar cage in 3D (1-based in Items), each with the member it belongs to.
''' </summary>
Public Structure sRebarPlines3D
    Public Items() As sRebarPline3D

    Public Sub New(ByVal inCount As Integer)
        ReDim Items(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        If Items Is Nothing Then
            ReDim Items(0)
            Return 0
        End If
        Return Items.GetUpperBound(0)
    End Function

    Public Sub Add(ByVal inPlines As sRebarPlines3D)
        Dim n As Integer = Count(), m As Integer = inPlines.Count
        ReDim Preserve Items(n + m)
        For i As Integer = 1 To m
            Items(n + i) = inPlines.Items(i)
        Next
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        For i As Integer = 1 To Count()
            Items(i).PLine.Scale(inSx, inSy, inSz)
        Next
    End Sub
End Structure

''' <summary>
''' One bar: its centre line, size, where it sits, and the detailing and model members it belongs
''' to (ModelMembID is 1-based, ModelMembIDCount long).
''' </summary>
Public Structure sRebarPline3D
    Public PLine As sGMPline
    Public Dia As Double
    Public Location As Rebar3DLocation
    Public MembType As Rebar3DMemberType
    Public DetMembID As String
    Public ModelMembID() As String
    Public ModelMembIDCount As Integer
End Structure
