Option Compare Text

''' <summary>
''' List of image entities, 0-based.
''' </summary>
Public Class cGrEntImages
    Inherits cBaseCollection
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Appends and returns the same object, so an image can be added and set up in one expression.
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cGrEntImage, Optional ByVal inKey As String = "") As cGrEntImage
        List.Add(inObj)
        Return inObj
    End Function
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cGrEntImage
        Get
            ' Positions follow the order of the Add calls.
            Return List.Item(Index)
        End Get
    End Property
End Class
