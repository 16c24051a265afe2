' Holds an action's type and argument strings. ReadFromXML fills the copy it is called on from
' ActionType and ActionArgs tags, ignoring case and any other tags, until the end tag or end of
' file.
Option Compare Text

Public Structure sUIAction
    Dim ActType As String
    Dim ActArgs As String

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ActionType"
                    Me.ActType = inFile.ValString
                Case "ActionArgs"
                    Me.ActArgs = inFile.ValString
                Case inEndTag
                    Exit While
            End Select
        End While

    End Function


End Structure
