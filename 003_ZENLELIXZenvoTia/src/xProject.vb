''' <summary>
''' Holds one program identity for the whole process in shared fields: a short name that starts as
''' "ETABS", plus a full name and a version that stay empty until set. The two read-only name
''' properties add a fixed licence notice to the current full name. ProgramFullName must be set
''' before they are read, or they return the notice alone. No check ties ProgramName to the name
''' constants.
''' </summary>
Public Class xProject
    Public Const m_FTNPathLen As Short = 1024
    Public Const ProgramNameETABS As String = "ETABS"
    Public Const ProgramNameSAP2000 As String = "SAP2000"
    Public Const ProgramNameSAFE As String = "SAFE"
    Public Const ProgramNameZENLELIXBridge As String = "ZENLELIXBridge"
    Private Shared m_ProgramName As String = "ETABS"
    Private Shared m_ProgramFullName As String = ""
    Private Shared m_ProgramVersion As String = ""
    Public Shared Property ProgramName As String
        Get
            Return m_ProgramName
        End Get
        Set(ByVal value As String)
            m_ProgramName = value
        End Set
    End Property
    Public Shared Property ProgramFullName() As String
        Get
            Return m_ProgramFullName
        End Get
        Set(ByVal value As String)
            m_ProgramFullName = value
        End Set
    End Property
    Public Shared Property ProgramVersion() As String
        Get
            Return m_ProgramVersion
        End Get
        Set(ByVal value As String)
            m_ProgramVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Built again on every read, so a later change to ProgramFullName shows up here at once.
    ''' </summary>
    Public Shared ReadOnly Property ProgramFullNameEval() As String
        Get
            Return m_ProgramFullName & " EVALUATION VERSION - NOT FOR COMMERCIAL USE"
        End Get
    End Property
    Public Shared ReadOnly Property ProgramFullNameUnregistered() As String
        Get
            Return m_ProgramFullName & " UNREGISTERED LICENSE - CONTACT ZENLELIX SALES"
        End Get
    End Property
End Class
