''' <summary>
''' Stores where the help file is and connects a form to a topic in it through a HelpProvider.
''' </summary>
Public Class xHelp

#Region "Help File Params"
    Private Shared m_HelpFilePath As String

    Public Shared Property HelpFilePath() As String
        Get
            Return m_HelpFilePath
        End Get
        Set(ByVal value As String)
            m_HelpFilePath = value
        End Set
    End Property

    Private Shared m_HelpFileName As String

    Public Shared Property HelpFileName() As String
        Get
            Return m_HelpFileName
        End Get
        Set(ByVal value As String)
            m_HelpFileName = value
        End Set
    End Property

#End Region

#Region "Help System"
    Public Shared Function SetHelp(ByRef MyForm As System.Windows.Forms.Form, ByRef MyHelpProvider As System.Windows.Forms.HelpProvider, ByVal HelpTopic As Integer) As Boolean
        Try
            Dim tHelpTopic As String = HelpTopic
            ' An empty or Nothing HelpFilePath makes the help file be looked up in the executable
            ' folder. A set path is joined directly to the name, so it must end with a separator.
            If HelpFilePath = "" Then
                MyHelpProvider.HelpNamespace = xApplication.ExecutableFilePath & m_HelpFileName
            Else
                MyHelpProvider.HelpNamespace = m_HelpFilePath & m_HelpFileName
            End If
            ' The topic number is passed as a string keyword and is opened by topic ID. Any
            ' failure is rethrown as a cException with a generic message, so the function only
            ' ever returns True.
            MyHelpProvider.SetHelpKeyword(MyForm, tHelpTopic)
            MyHelpProvider.SetHelpNavigator(MyForm, System.Windows.Forms.HelpNavigator.TopicId)
            Return True
        Catch ex As Exception
            Throw New cException(cException.eType.DefaultMessage, "Error setting help data for form")
        End Try
    End Function

#End Region

End Class
