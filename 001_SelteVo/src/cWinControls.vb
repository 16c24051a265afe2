''' <summary>
''' Holds a group of Windows Forms controls so they can be switched together. Enable sets Enabled on
''' each one in list order, and Remove quietly ignores indexes outside the list.
''' </summary>
Public Class cWinControls
    Inherits cBaseCollection


    Public Sub Enable(ByVal inVal As Boolean)
        For i As Integer = 0 To Count - 1
            Item(i).Enabled = inVal
        Next i
    End Sub


    Public Overloads Function Add(ByVal inObj As Control, Optional ByVal inKey As String = "") As Control
        List.Add(inObj)
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer)
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Control
        Get
            Return CType(List.Item(Index), Control)
        End Get
    End Property


End Class
