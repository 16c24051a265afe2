' Holds one tag and its text value and writes them as a single indented element line through the
' given cXMLFile.
Option Explicit On
Option Strict On

Public Structure sXMLTagVal

    Public Tag As String
    Public Value As String
    Public RevCode As RevisionCodes

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteValueLine(Tag, Value, inTabs)
        Return True
    End Function
End Structure
