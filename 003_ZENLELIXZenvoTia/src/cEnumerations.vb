' Provides description, category, display-name and user-table attribute classes tied to
' cEnumerations. The outer class has no members of its own, so these four nested classes are all
' it holds. Each one only forwards its constructor arguments to its base class and returns
' GetType(cEnumerations) from MyType, so the attribute reports cEnumerations as its owning type.
Imports System
Imports System.Runtime.InteropServices

Public Class cEnumerations

#Region " Base Class Implementation "

    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cEnumerations)
            End Get
        End Property

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
    End Class

    Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cEnumerations)
            End Get
        End Property

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
    End Class

    Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cEnumerations)
            End Get
        End Property

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
    End Class

    ''' <summary>
    ''' Leaving RepeatFieldAtTableBreaks out passes False to the base.
    ''' </summary>
    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cEnumerations)
            End Get
        End Property

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
    End Class

#End Region

End Class
