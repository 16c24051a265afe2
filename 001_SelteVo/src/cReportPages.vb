Option Compare Text

''' <summary>
''' Report pages, 0-based.
''' </summary>
Public Class cReportPages
    Inherits cBaseCollection
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overloads Function Add(ByVal inPage As cReportPage, Optional ByVal inKey As String = "") As cReportPage
        List.Add(inPage)
        Return inPage
    End Function
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cReportPage
        Get
            Return List.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' A new letter page (8.5 x 11 in, half-inch margins) in the design report style; it is not
    ''' added to the list.
    ''' </summary>
    Public Function NewDesignOutPage() As cReportPage
        Return New cReportPage(8.5, 11, New sMargins2D(0.5, 0.5, 0.5, 0.5, True), StdReportPageStyles.DesignReport)
    End Function
End Class
