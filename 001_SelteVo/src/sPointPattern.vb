' Describes a pattern of marker points by count, diameter and caption. Alive tells a set pattern
' from the empty one made by the dummy constructor. FromAttrPairList reads Cap, NP and Dia,
' defaulting to empty, 0 and 1.
Imports System.Math

Public Structure sPointPattern

    Public NPoints As Integer
    Public Dia As Double
    Public Caption As String
    Public Alive As Boolean
    Public Sub New(ByVal inNPoints As Integer, ByVal inDia As Double, ByVal inCap As String)
        NPoints = inNPoints
        Dia = inDia
        Caption = inCap
        Alive = True
    End Sub
    Public Sub New(ByVal inDummy As Double)
        'to initialize to null condition
        Alive = False
    End Sub
    Public Function FromAttrPairList(ByVal inList() As String)
        Me.Caption = cXMLFile.FindStrAttrFromPairList(inList, "Cap", "")
        Me.NPoints = cXMLFile.FindIntAttrFromPairList(inList, "NP", 0)
        Me.Dia = cXMLFile.FindDblAttrFromPairList(inList, "Dia", 1)
        Me.Alive = True
    End Function
End Structure
