Option Compare Text

''' <summary>
''' Ordered list of graphic objects, 0-based. The same object may sit in several lists (model,
''' selection, undo targets).
''' </summary>
Public Class cGraphicObjects
    Inherits cBaseCollection
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overloads Function Add(ByVal inObj As cGraphicObject, Optional ByVal inKey As String = "") As cGraphicObject
        List.Add(inObj)
        Return inObj
    End Function
    Public Function Contains(ByVal inObj As cGraphicObject) As Boolean
        Return List.Contains(inObj)
    End Function
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cGraphicObject
        Get
            Return List.Item(Index)
        End Get
    End Property
End Class
