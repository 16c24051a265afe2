Option Compare Text

''' <summary>
''' One tendon (or, in a summary, one tendon type) of the tendon bill of quantities.
''' </summary>
Public Structure sSDTendonBOQItem
    Public IDName As String
    Public SectID As String
    Public Length As Double
    Public StartType As DetTendonEndTypes
    Public EndType As DetTendonEndTypes

    Public Sub New(ByVal inID As String, ByVal inSectID As String, ByVal inLength As Double, ByVal inStart As DetTendonEndTypes, ByVal inEnd As DetTendonEndTypes)
        IDName = inID
        SectID = inSectID
        Length = inLength
        StartType = inStart
        EndType = inEnd
    End Sub
End Structure
