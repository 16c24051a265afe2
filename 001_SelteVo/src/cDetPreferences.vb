' Keeps an ordered list of cDetPreferance objects. Option Compare Text makes string comparisons in
' this file ignore case.
Option Compare Text

Public Class cDetPreferences
    Inherits cBaseCollection


    Public Sub PopulateTreeView(ByVal inTree As TreeView)
        For aT As Integer = 0 To Me.Count - 1
        Next
    End Sub
    ''' <summary>
    ''' Appends the object to the end of the list. An object with an empty IDName is given the new
    ''' list count, so the third object added this way becomes "3".
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cDetPreferance, Optional ByVal inKey As String = "") As cDetPreferance
        If inKey = "" Then
            inKey = inObj.IDName
        End If
        Me.List.Add(inObj)

        If inObj.IDName = "" Then
            inObj.IDName = Me.List.Count
        End If
        Return inObj
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer)
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As cDetPreferance
        Get
            Return CType(List.Item(Index), cDetPreferance)
        End Get
    End Property

End Class
