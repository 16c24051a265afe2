Public Class cDetailedObjects
    Inherits cBaseCollection

    Public ReadOnly Property Captions As String()
        Get
            Dim N As Integer = Me.Count
            Dim outCaps() As String = New String(N) {}
            For I As Integer = 0 To N - 1
                outCaps(I + 1) = Item(I).Caption
            Next
            Return outCaps
        End Get
    End Property

    ''' <summary>
    ''' Only items that are both master and detailed are listed, one-based from slot 1 like the
    ''' overload above.
    ''' </summary>
    Public ReadOnly Property Captions(ByVal inIsDetailed As Boolean) As String()
        Get
            Dim N As Integer = Me.Count
            Dim outCaps() As String = New String(N) {}
            Dim nMaster As Integer = 0
            For I As Integer = 0 To N - 1
                ' And evaluates both IsMaster and IsDetailed on every item.
                If Item(I).IsMaster And Item(I).IsDetailed Then
                    nMaster += 1
                    outCaps(nMaster) = Item(I).Caption
                End If
            Next
            ' Trims to nMaster+1 slots; with no match the result is a one-slot array holding only
            ' Nothing.
            ReDim Preserve outCaps(nMaster)
            Return outCaps
        End Get
    End Property

    Public Function Add(ByVal inObj As cDetailedObject, Optional ByVal inKey As String = "") As cDetailedObject
        Me.List.Add(inObj)
        Return inObj
    End Function

    Public Sub Remove(ByVal Index As Integer)
        ' An index outside 0 to Count-1 is ignored without raising an error.
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        List.RemoveAt(Index)
    End Sub

    Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cDetailedObject
        Get
            ' Throws InvalidCastException if the list holds anything that is not a
            ' cDetailedObject.
            Item = CType(List(Index), cDetailedObject)
        End Get
    End Property

End Class

Public Class cDetObjectBeam
    Inherits cDetailedObject

    Public Sub New()
    End Sub
    Public Sub New(ByVal inCap As String)
        Caption = inCap
    End Sub

End Class

Public Class cDetObjectColumn
    Inherits cDetailedObject
    Public Sub New()
    End Sub
    Public Sub New(ByVal inCap As String)
        Caption = inCap
    End Sub

    Public Overridable Function GetSimilarList() As String()
        Return New String(0) {}
    End Function

End Class

Public Class cDetObjectWall
    Inherits cDetailedObject

    Public Sub New()
    End Sub
    Public Sub New(ByVal inCap As String)
        Caption = inCap
    End Sub

End Class
