Option Compare Text

''' <summary>
''' The tables of a report page.
''' </summary>
Public Class cGrEntTables
    Inherits cGraphicEntities
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Adds a new table at (inX, inY) of the given size, rows and columns, outlined and gridded.
    ''' </summary>
    Public Function AddNew(ByVal inX As Double, ByVal inY As Double, ByVal inW As Double, ByVal inH As Double,
                           ByVal inRows As Integer, ByVal inCols As Integer) As cGrEntTable
        Dim T As New cGrEntTable(inX, inY, inW, inH, inRows, inCols)
        Add(T)
        Return T
    End Function
End Class
