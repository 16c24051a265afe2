''' <summary>
''' The program's message box: every message the library shows to the user goes through here.
''' </summary>
Public Class cPgmMsgBox

    ''' <summary>Messages used from several places; Msg shows their text.</summary>
    Public Enum eMsg
        ErrorSavingFile
        NoDataExistsToShowInUserTable
        IllegalPasteDataInTable
        DuplicateName
    End Enum

    ''' <summary>
    ''' Shows message with the given buttons and icon. The title defaults to the program name;
    ''' with translate True the message is passed through cI18N.GT first.
    ''' </summary>
    Public Shared Function Display(ByVal message As String, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                   Optional ByVal title As String = "", Optional ByVal translate As Boolean = True) As MsgBoxResult
        If translate Then message = cI18N.GT(message)
        If String.IsNullOrEmpty(title) Then title = xProject.ProgramName
        Return MsgBox(message, style, title)
    End Function

    Public Shared Function Msg(ByVal message As eMsg, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly,
                               Optional ByVal title As String = "", Optional ByVal translate As Boolean = True) As MsgBoxResult
        Return Msg(message, "", style, title, translate)
    End Function

    ''' <summary>Shows the text of message followed by extraText.</summary>
    Public Shared Function Msg(ByVal message As eMsg, ByVal extraText As String, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly,
                               Optional ByVal title As String = "", Optional ByVal translate As Boolean = True) As MsgBoxResult
        Return Display(cI18N.GT(MsgText(message)) & extraText, style, title, False)
    End Function

    Public Shared Function MsgText(ByVal message As eMsg) As String
        Select Case message
            Case eMsg.ErrorSavingFile : Return "Error occurred while saving the file!"
            Case eMsg.NoDataExistsToShowInUserTable : Return "No data exists to show in the user table:"
            Case eMsg.IllegalPasteDataInTable : Return "Illegal data was found in the pasted items and was not pasted:"
            Case Else : Return "Duplicate name:"
        End Select
    End Function
End Class
