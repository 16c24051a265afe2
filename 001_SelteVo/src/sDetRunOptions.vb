Option Compare Text

''' <summary>
''' Detailing run options (cAppDet.DetRunOptions), saved with the detailing settings.
''' </summary>
Public Structure sDetRunOptions
    ''' <summary>
    ''' The all-bars plans show every bar, not only the outline.
    ''' </summary>
    Public GenAllBarsInPlan As Boolean

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("DetRunOptions", inTabs)
        inFile.WriteValueLine("GenAllBarsInPlan", GenAllBarsInPlan.ToString, inTabs + 1)
        inFile.WriteNodeEnd("DetRunOptions", inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "GenAllBarsInPlan" : GenAllBarsInPlan = inFile.ValBool
                Case inEndTag, "/DetRunOptions" : Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
