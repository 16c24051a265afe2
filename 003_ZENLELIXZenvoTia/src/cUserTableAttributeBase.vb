' Attribute base holding a user table field's default name and two flags, all fixed at
' construction. The name is stored untranslated and translated through cI18N on each read, in the
' context of the derived class's MyType.
Option Strict On
Option Explicit On

Public MustInherit Class cUserTableAttributeBase
    Inherits Attribute

    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
        m_DefaultUserFieldName = DefaultUserFieldName
        m_ShowField = ShowField
        m_RepeatFieldAtTableBreaks = RepeatFieldAtTableBreaks

    End Sub

    Public Sub New(ByVal value As cUserTableAttributeBase)
        ' The copy keeps the field name, ShowField and RepeatFieldAtTableBreaks.
        MyClass.New(value.m_DefaultUserFieldName, value.m_ShowField, value.m_RepeatFieldAtTableBreaks)

    End Sub

    Public ReadOnly Property DefaultUserFieldName() As String
        Get
            Return cI18N.GT(m_DefaultUserFieldName, MyType.FullName)
        End Get
    End Property
    Private ReadOnly m_DefaultUserFieldName As String

    Public ReadOnly Property ShowField() As Boolean
        Get
            Return m_ShowField
        End Get
    End Property
    Private ReadOnly m_ShowField As Boolean

    Public ReadOnly Property RepeatFieldAtTableBreaks() As Boolean
        Get
            Return m_RepeatFieldAtTableBreaks
        End Get
    End Property
    Private ReadOnly m_RepeatFieldAtTableBreaks As Boolean

    ''' <summary>
    ''' Its full name is the translation context for DefaultUserFieldName.
    ''' </summary>
    Protected MustOverride ReadOnly Property MyType() As Type

End Class
