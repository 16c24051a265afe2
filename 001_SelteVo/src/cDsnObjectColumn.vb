Option Compare Text

''' <summary>
''' Base of the column design objects: each kind writes its own design report pages.
''' </summary>
Public Class cDsnObjectColumn

    Public Sub New()
    End Sub

    Public Overridable Function GenerateReportPages() As cReportPages
        Return New cReportPages
    End Function

End Class
