' Keeps process-wide state in shared members: the loaded object models with the index of the
' current one, unit display settings, a calculator, program control and a window icon.
' InitializeApplication must run before the models are used, because it creates the collection
' that the CurrentObjectModelIndex setter and the ObjectModel getter read. Translated texts go
' through cI18N on every read, so listeners of LanguageChanged that re-read them get the new
' language. The executable folder is found once from the assembly location and cached, and xHelp
' builds help file paths from it.
#Region "Solid Scale Settings"

#End Region


Public Class xApplication

    Private Shared m_ObjectModels As cObjectModelCollection
    ''' <summary>
    ''' Starts at 0 and is not reset when InitializeApplication replaces the collection, so it can
    ''' point past the end of a new, shorter collection.
    ''' </summary>
    Private Shared m_CurrentObjectModelIndex As Integer = 0
    Private Shared m_DisplayUnitSettings As cUnitDisplaySettings
    Private Shared m_Calculator As Calculator
    Private Shared m_MDIIcon As Icon
    Private Shared m_ModelIsSet As Boolean = False
    Private Shared m_ProgramControl As cProgramControl
    Private Shared m_SkipModelCheck As Boolean = False


    Public Shared Property SkipModelCheck() As Boolean
        Get
            Return m_SkipModelCheck
        End Get
        Set(ByVal value As Boolean)
            m_SkipModelCheck = value
        End Set
    End Property

    Public Shared Property ModelIsSet() As Boolean
        Get
            Return m_ModelIsSet
        End Get
        Set(ByVal value As Boolean)
            m_ModelIsSet = value
        End Set
    End Property
    ''' <summary>
    ''' This is the collection of all models loaded by this process.
    ''' </summary>
    Public Shared ReadOnly Property ObjectModels() As cObjectModelCollection
        Get
            Return m_ObjectModels
        End Get
    End Property
    ''' <summary>
    ''' This is the 0-based index of the current object model.
    ''' </summary>
    Public Shared Property CurrentObjectModelIndex() As Integer
        Get
            Return m_CurrentObjectModelIndex
        End Get
        Set(ByVal value As Integer)
            ' Valid values run from 0 to Count - 1, so with 3 models 0 to 2 pass and 3 throws.
            ' With an empty collection Count - 1 is -1 and every value throws, including 0. Before
            ' InitializeApplication the collection is Nothing and reading Count fails.
            If value < 0 Or value > ObjectModels.Count - 1 Then
                Throw New cException(cException.eType.IllegalArgument)
            End If
            m_CurrentObjectModelIndex = value
        End Set
    End Property
    ''' <summary>
    ''' This is the current object model.
    ''' </summary>
    Public Shared ReadOnly Property ObjectModel() As cObjectModel
        Get
            ' Gives Nothing when the collection has not been created or is empty. It throws only
            ' when models exist but the stored index is outside them, for example index 2 after
            ' the collection shrank to 2 models.
            Dim bValidIndex As Boolean = False

            If m_ObjectModels Is Nothing Then Return Nothing

            If (CurrentObjectModelIndex >= 0 And CurrentObjectModelIndex <= m_ObjectModels.Count - 1) Then
                bValidIndex = True
            End If

            If bValidIndex Then
                Return m_ObjectModels(CurrentObjectModelIndex)
            Else
                If m_ObjectModels.Count > 0 Then
                    Throw New cException(cException.eType.NotContainedInCollection)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public Shared Property DisplayUnitSettings() As cUnitDisplaySettings
        Get
            Return m_DisplayUnitSettings
        End Get
        Set(ByVal value As cUnitDisplaySettings)
            m_DisplayUnitSettings = value
        End Set
    End Property
    Public Shared Property ProgramControl() As cProgramControl
        Get
            Return m_ProgramControl
        End Get
        Set(ByVal value As cProgramControl)
            m_ProgramControl = value
        End Set
    End Property
    Public Shared Property Calculator() As Calculator
        Get
            Return m_Calculator
        End Get
        Set(ByVal value As Calculator)
            m_Calculator = value
        End Set
    End Property

    Public Shared Property MDIIcon() As Icon
        Get
            Return m_MDIIcon
        End Get
        Set(ByVal value As Icon)
            m_MDIIcon = value
        End Set
    End Property
    ''' <summary>
    ''' Creates new settings, calculator and an empty model collection, replacing any earlier ones.
    ''' Call it before anything reads ObjectModels or sets CurrentObjectModelIndex.
    ''' </summary>
    Public Shared Sub InitializeApplication()
        m_DisplayUnitSettings = New cUnitDisplaySettings
        m_Calculator = New Calculator
        m_ObjectModels = New cObjectModelCollection
    End Sub

#Region "Language Change Event"
    Public Shared Event LanguageChanged()
    ''' <summary>
    ''' Only raises the event. The texts below are looked up again on each read, so a handler that
    ''' re-reads them gets the new language.
    ''' </summary>
    Public Shared Sub ChangeLangauge()
        RaiseEvent LanguageChanged()
    End Sub
#End Region

#Region "ZENLELIX-wide Text"
    Public Shared ReadOnly Property ZenleLixTextDefault() As String
        Get
            Return cI18N.GT("Default")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextSimple() As String
        Get
            Return cI18N.GT("Simple")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextAdvanced() As String
        Get
            Return cI18N.GT("Advanced")
        End Get
    End Property

    Public Shared ReadOnly Property ZenleLixTextProgramDetermined() As String
        Get
            Return cI18N.GT("Program Determined")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextVaries() As String
        Get
            Return cI18N.GT("Varies")
        End Get
    End Property

    ''' <summary>
    ''' Returned as a fixed string without going through cI18N, so it stays the same whatever
    ''' language is active. The same holds for ZenleLixTextForForm_NoTranslation.
    ''' </summary>
    Public Shared ReadOnly Property ZenleLixTextSpecified_NoTranslation() As String
        Get
            Return "Specified"
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextForForm_NoTranslation() As String
        Get
            Return "ForForm"
        End Get
    End Property

    Public Shared ReadOnly Property ZenleLixTextUserSpecified() As String
        Get
            Return cI18N.GT("User Specified")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextUser() As String
        Get
            Return cI18N.GT("User")
        End Get
    End Property

    Public Shared ReadOnly Property ZenleLixTextCount() As String
        Get
            Return cI18N.GT("Count")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextNone() As String
        Get
            Return cI18N.GT("None")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextNotApplicable() As String
        Get
            Return cI18N.GT("N.A.")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextNotAssigned() As String
        Get
            Return cI18N.GT("Not Assigned")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextOpening() As String
        Get
            Return cI18N.GT("Opening")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextAll() As String
        Get
            Return cI18N.GT("All")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextNothing() As String
        Get
            Return cI18N.GT("Nothing")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextAuto() As String
        Get
            Return cI18N.GT("Auto")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextAdd() As String
        Get
            Return cI18N.GT("Add")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextStep() As String
        Get
            Return cI18N.GT("Step")
        End Get
    End Property
    Public Shared ReadOnly Property ZenleLixTextTime() As String
        Get
            Return cI18N.GT("Time")
        End Get
    End Property

#End Region

#Region "Executable Files Path (for help and ini files)"
    ''' <summary>
    ''' Path to exe file WITH a backslash at the end
    ''' </summary>
    Public Shared ReadOnly Property ExecutableFilePath() As String
        Get
            ' Appends the separator to the cached folder so callers can join a file name directly,
            ' as xHelp.SetHelp does.
            ExecutableFilePath = ExecutableFilePathNoBackslash & "\"
        End Get
    End Property
    Private Shared m_ExecutableFilePath As String = Nothing
    ''' <summary>
    ''' Path to exe file WITHOUT a backslash at the end
    ''' </summary>
    Public Shared ReadOnly Property ExecutableFilePathNoBackslash() As String
        Get
            ' Worked out on the first read and kept in m_ExecutableFilePath. Later reads return
            ' the cached string without touching reflection again.
            If m_ExecutableFilePath Is Nothing Then
                Dim strExeFilePath As String
                Dim strCodeBaseURL As String = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
                Dim ssUrl As New System.Uri(strCodeBaseURL)
                strExeFilePath = ssUrl.LocalPath 'removes any 'file://' scheme text from URI
                m_ExecutableFilePath = System.IO.Path.GetDirectoryName(strExeFilePath) 'in case Executables in Win7 return the class path with a leading back-slash
                ' For a program in a drive root GetDirectoryName returns C:\, which is cut to C:
                ' so that ExecutableFilePath adds exactly one separator.
                If Right(m_ExecutableFilePath, 1) = "\" Then m_ExecutableFilePath = m_ExecutableFilePath.Substring(0, m_ExecutableFilePath.Count - 1)
            End If
            Return m_ExecutableFilePath
        End Get
    End Property

    ''' <summary>
    ''' Returns False for the three caught exception types, such as a missing file or no program
    ''' registered to open it. Any other exception reaches the caller.
    ''' </summary>
    Private Shared Function StartProcess(ByVal filePath As String) As Boolean
        Try
            Process.Start(filePath)
            Return True
        Catch e As System.ComponentModel.Win32Exception
            Return False
        Catch e As IO.FileNotFoundException
            Return False
        Catch e As System.ObjectDisposedException
            Return False
        End Try

    End Function

    Public Shared Sub StartWebBrowser(ByVal filePath As String)
        ' A failed start shows a message box and does not throw. StartPDFReader works the same
        ' way.
        If Not StartProcess(filePath) Then
            cPgmMsgBox.Display(cI18N.GT("Can not start web browser!"), MsgBoxStyle.Exclamation, "", False)
        End If
    End Sub
    Public Shared Sub StartPDFReader(ByVal filePath As String)
        If Not StartProcess(filePath) Then
            cPgmMsgBox.Display(cI18N.GT("Can not start pdf reader!"), MsgBoxStyle.Exclamation, "", False)
        End If
    End Sub

#End Region

#Region "Provide Basic Default Color List"
    Public Shared DefaultColorList As List(Of Color)
    ''' <summary>
    ''' Runs once, before any shared member of the class is first used. It fills 13 colours, the
    ''' plain colours followed by their dark variants, but does not create the model collection.
    ''' </summary>
    Shared Sub New()
        DefaultColorList = New List(Of Color)
        DefaultColorList.Add(Color.Red)
        DefaultColorList.Add(Color.Blue)
        DefaultColorList.Add(Color.Green)
        DefaultColorList.Add(Color.Magenta)
        DefaultColorList.Add(Color.Orange)
        DefaultColorList.Add(Color.Cyan)
        DefaultColorList.Add(Color.Black)
        DefaultColorList.Add(Color.DarkRed)
        DefaultColorList.Add(Color.DarkBlue)
        DefaultColorList.Add(Color.DarkGreen)
        DefaultColorList.Add(Color.DarkMagenta)
        DefaultColorList.Add(Color.DarkOrange)
        DefaultColorList.Add(Color.DarkCyan)
    End Sub
#End Region

End Class
