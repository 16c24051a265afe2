''' <summary>
''' Adds only a public parameterless constructor to cBaseCollection.
''' </summary>
Public Class cXSShapes
    Inherits cBaseCollection
    Public Sub New()

    End Sub

End Class
