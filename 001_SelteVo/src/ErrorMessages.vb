' Loads error-message definitions from an XML file into a three-level tree of groups, messages and
' message fields, then looks up one message by a dotted group-and-message key. OpenFromXML opens a
' cXMLFile and hands it to sErrMsgGroups.ReadFromXML. That reader passes the same file object down
' to sErrorMessages and then to sErrorMessage, and each level consumes lines until it meets the
' end tag its caller gave it. Arrays are filled from index 1 and slot 0 stays empty, so Count
' returns the upper bound as the number of items. Option Compare Text makes the tag and ID
' comparisons in this file case-insensitive.
Option Compare Text

Public Structure sErrorMessage
    Public IDName As String
    Public Caption As String
    Public Action As ExceptionActions
    Public Level As ExceptionLevels
    Public HelpURL As String

    ''' <summary>
    ''' Reads field lines until inEndTag, skipping tags it does not know; the result is always
    ''' False.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "Action"
                    Try
                        ' A value that is not a valid enum name is swallowed and leaves the field
                        ' unchanged, which is zero for a freshly created message.
                        Action = [Enum].Parse(GetType(ExceptionActions), inFile.ValString)
                    Catch ex As Exception
                    End Try
                Case "Level"
                    Try
                        Level = [Enum].Parse(GetType(ExceptionLevels), inFile.ValString)
                    Catch ex As Exception
                    End Try
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure


Public Structure sErrorMessages
    Public IDName As String
    Public Items() As sErrorMessage

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Capacity starts at 600 and grows by 100 past the current bound, and the end tag trims it
        ' to the exact number read, so Count matches the messages found.
        Dim itemCount As Integer = 600
        ReDim Items(itemCount)
        itemCount = 0
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    IDName = inFile.ValString
                Case "Message"
                    itemCount += 1
                    If itemCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(itemCount + 100)
                    End If
                    Items(itemCount) = New sErrorMessage()
                    ' The nested read runs on the array element itself, so the parsed fields land
                    ' in Items and not in a copy; its end tag comes from the current opening tag.
                    Items(itemCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve Items(itemCount)
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure


Public Structure sErrMsgGroups
    Public Items() As sErrorMessages

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Splits inID at dots and uses only the first two parts, so "A.B" and "A.B.C" both look for
    ''' message B in group A. A key without a dot fails on parts(1), and the Catch turns that into
    ''' an empty message, the same result as when no group or message matches.
    ''' </summary>
    Public Function GetMessage(ByVal inID As String) As sErrorMessage
        Dim parts() As String = inID.Split(".".ToCharArray())
        Dim result As sErrorMessage
        result = New sErrorMessage()
        Try
            Dim groupID As String = parts(0)
            Dim messageID As String = parts(1)
            For g As Integer = 1 To Count()
                If Items(g).IDName = groupID Then
                    For m As Integer = 1 To Items(g).Count()
                        If Items(g).Items(m).IDName = messageID Then
                            result = Items(g).Items(m)
                            Return result
                        End If
                    Next
                End If
            Next
            Return result
        Catch ex As Exception
            Return result
        End Try
    End Function

    ''' <summary>
    ''' The file is closed on both paths, and an exception is thrown only when it could not be
    ''' opened.
    ''' </summary>
    Public Sub OpenFromXML(ByVal inFile As String)
        Dim xmlFile As New cXMLFile(inFile, OpenMode.Input)
        If xmlFile.IsFileOpen Then
            ReadFromXML(xmlFile, "/MessageGroups")
            xmlFile.CloseFile()
            Return
        End If
        xmlFile.CloseFile()
        Throw New Exception("Could not open Error Message File")
    End Sub

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim itemCount As Integer = 600
        ReDim Items(itemCount)
        itemCount = 0
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Messages"
                    itemCount += 1
                    If itemCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(itemCount + 100)
                    End If
                    Items(itemCount) = New sErrorMessages()
                    ' Each group reads its own messages in place in the array slot, stopping at
                    ' the end tag of its opening tag.
                    Items(itemCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve Items(itemCount)
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure
