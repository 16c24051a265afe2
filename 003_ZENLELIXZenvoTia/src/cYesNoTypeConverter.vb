Option Compare Text

Imports System.ComponentModel

Public Class cYesNoTypeConverter
    Inherits EnumConverter
    Public Enum eYesNo
        ''' <summary>
        ''' These descriptions are the only strings ConvertFrom accepts and the only ones ConvertTo
        ''' returns. Renaming one changes both.
        ''' </summary>
        <cDescription("No")> _
        No
        <cDescription("Yes")> _
        Yes
    End Enum
    Public Sub New()
        MyBase.New(GetType(cYesNoTypeConverter))
    End Sub

    ''' <summary>
    ''' CanConvertFrom - eType.STATIC - allow conversion from a string 
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        'may want to simply use MyBase.CanConvertFrom here
        If sourceType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, sourceType)
        End If
    End Function

    ''' <summary>
    ''' CanConvertTo - eType.STATIC - allow conversion to a string 
    ''' </summary>
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        ' String output is always offered because ConvertTo builds the text from the enum
        ' descriptions.
        If destinationType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertTo(context, destinationType)
        End If
    End Function

    ''' <summary>
    ''' ConvertFrom - eType.STATIC - Convert the substring value in the property grid drop down back into a value from yesno.  Throws an exception if bad value.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Const NameOfThisSub As String = "cYesNoTypeConverter.ConvertFrom"
        'convert value from a "spreadsheet-settable-string" to a YESNO------------------------------
        If value.GetType Is GetType(String) Then
            ' Option Compare Text makes StrComp case-insensitive, so "YES" and "no" also match.
            If StrComp(CStr(value), cEnumTypeConverter.GetEnumDescription(eYesNo.Yes, False)) = 0 Then
                Return True
            ElseIf StrComp(CStr(value), cEnumTypeConverter.GetEnumDescription(eYesNo.No, False)) = 0 Then
                Return False
            Else
                ' Only the two descriptions are accepted. "Program Determined", empty text and
                ' anything else raise an InputError.
                Throw New cException(cException.eType.InputError, "Value must be Yes or No")
            End If
        End If
        ' Only non-string input reaches EnumConverter.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    ''' <summary>
    ''' ConvertTo - eType.STATIC - convert YesNo to yes or no string for the property pgrid or spreadsheets
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        Const NameOfThisSub As String = "ConvertYesNoToString [Friend Function]"
        Dim TmpYesNo As String

        'convert YesNo to "YesNoStrings"--------------------------------------------------------------
        If destinationType Is GetType(String) Then
            ' CBool(Nothing) is False, so an unset value shows as No. This converter has no third
            ' display state.
            If CBool(value) Then
                TmpYesNo = cEnumTypeConverter.GetEnumDescription(eYesNo.Yes, False)
            Else
                TmpYesNo = cEnumTypeConverter.GetEnumDescription(eYesNo.No, False)
            End If

            'use the display strings here!
            Return TmpYesNo
        Else
            'use translation tables -- use a table of display units (strings) and the actual enumeration values for setting the arrays
            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End If
    End Function

    ''' <summary>
    ''' GetStandardValuesSupported - eType.STATIC - for the property grid drop down
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' GetStandardValues - eType.STATIC - for the property grid drop down
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' The entries are Booleans, not enum values, so each one goes straight through the CBool
        ' test in ConvertTo. True is listed first, so Yes appears above No.
        Dim myValues() As Boolean = {True, False}
        Return New StandardValuesCollection(myValues)
    End Function

    ''' <summary>
    ''' This is nested so that &lt;cDescription(...)&gt; on the enum above resolves to this class
    ''' first. The same holds for the other nested attribute classes below.
    ''' </summary>
    Public Class cDescriptionAttribute
        'handles overloading for the property display name
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cYesNoTypeConverter)
            End Get
        End Property
    End Class
    Public Class cCategoryAttribute
        'handles overloading for the property display name
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cYesNoTypeConverter)
            End Get
        End Property
    End Class
    Public Class cDisplayNameAttribute
        'handles overloading for the property display name
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cYesNoTypeConverter)
            End Get
        End Property

    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cYesNoTypeConverter)
            End Get
        End Property
    End Class

End Class
