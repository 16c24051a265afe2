Option Strict On
Option Explicit On

''' <summary>
''' Holds a singular and a plural label and returns each through cI18N.GT.
''' </summary>
Public Class cRBCLabelAttribute
    Inherits Attribute

#Region " Constructors "
    ''' <summary>
    ''' Required attribute parameters.
    ''' </summary>
    ''' <param name="singularLabel">A singular label for a group of objects.</param>
    ''' <param name="pluralLabel">A plural label for a group of objects.</param>
    Public Sub New(ByVal singularLabel As String, ByVal pluralLabel As String)
        ' Both labels are stored raw; cI18N.GT is applied only in the getters.
        m_SingularLabel = singularLabel
        m_PluralLabel = pluralLabel
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property SingularLabel() As String
        Get
            ' The conversion runs on every read rather than once here, so no result is cached.
            Return cI18N.GT(m_SingularLabel)
        End Get
    End Property
    Private m_SingularLabel As String

    Public ReadOnly Property PluralLabel() As String
        Get
            Return cI18N.GT(m_PluralLabel)
        End Get
    End Property
    Private m_PluralLabel As String
#End Region

End Class
