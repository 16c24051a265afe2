Option Compare Text

''' <summary>
''' Context help of the dialogs: the help file is cApp.HelpFilePath, the topic a help ID.
''' </summary>
Public Module mDetHelp

    Public Enum WindowHelpIDs
        PrintView = 1010
    End Enum

    ''' <summary>
    ''' Points the form's help provider at the help file and topic; does nothing when there is no
    ''' help file.
    ''' </summary>
    Public Sub SetSafeHelp(ByVal inForm As Form, ByVal inHelp As HelpProvider, ByVal inTopicID As Integer)
        If inHelp Is Nothing OrElse cApp.HelpFilePath = "" OrElse Not IO.File.Exists(cApp.HelpFilePath) Then Return
        inHelp.HelpNamespace = cApp.HelpFilePath
        inHelp.SetHelpNavigator(inForm, HelpNavigator.TopicId)
        inHelp.SetHelpKeyword(inForm, inTopicID.ToString)
        inHelp.SetShowHelp(inForm, True)
    End Sub

End Module
