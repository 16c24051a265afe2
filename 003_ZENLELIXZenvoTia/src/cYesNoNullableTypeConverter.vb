Option Compare Text

Imports System.ComponentModel

''' <summary>
''' Allows the user of a property grid to select YesNo from a drop down if this class converter is used.
''' For an example use see eauto_stress_deflection_check.
''' </summary>
''' <remarks> 
'''     Using a cType for this enumeration name would break the property grid code.  
'''     The name of the cType always comes before the period when used in the property grid.  
''' </remarks>
Public Class cYesNoNullableTypeConverter
    Inherits EnumConverter
    ''' <summary>
    ''' Each description is the exact text that ConvertFrom accepts and ConvertTo returns. Renaming
    ''' one changes the drop-down text and which typed text is valid.
    ''' </summary>
    Public Enum eYesNo
        <cDescription("No")> _
        No
        <cDescription("Yes")> _
        Yes
        <cDescription("Program Determined")> _
        ProgramDetermined
    End Enum
    Public Sub New()
        MyBase.New(GetType(cYesNoNullableTypeConverter))
    End Sub
    ''' <summary>
    ''' String input is always accepted here, because ConvertFrom handles strings itself rather than
    ''' through the base converter.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        'may want to simply use MyBase.CanConvertFrom here        
        If sourceType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, sourceType)
        End If
    End Function
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertTo(context, destinationType)
        End If
    End Function
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Const NameOfThisSub As String = "cYesNoNullableTypeConverter.ConvertFrom"

        'convert value from a "spreadsheet-settable-string" to a YesNoNullable------------------------------
        ' Here is the logic for translating from strings to "value", based on enum-combobox translations!
        If value.GetType Is GetType(String) Then
            ' Option Compare Text makes StrComp case-insensitive, so "yes" or "PROGRAM DETERMINED"
            ' also match. Program Determined maps to Nothing, the unset state of the nullable
            ' Boolean.
            If StrComp(CStr(value), cEnumTypeConverter.GetEnumDescription(eYesNo.ProgramDetermined, False)) = 0 Then
                'strings are always text-based constants here!
                Return Nothing

            ElseIf StrComp(CStr(value), cEnumTypeConverter.GetEnumDescription(eYesNo.Yes, False)) = 0 Then
                Return True

            ElseIf StrComp(CStr(value), cEnumTypeConverter.GetEnumDescription(eYesNo.No, False)) = 0 Then
                Return False

            Else
                ' Any other string, including an empty one, raises an InputError. It is never
                ' mapped to a default.
                Throw New cException(cException.eType.InputError, "Value must be Yes, No or Program Determined")

            End If
        End If

        ' Only non-string input reaches EnumConverter.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        Const NameOfThisSub As String = "ConvertYesNoToString [Friend Function]"
        Dim TmpYesNo As String

        'convert YesNoNullable to "YesNoStrings"--------------------------------------------------------------
        If destinationType Is GetType(String) Then
            ' Nothing must map back to Program Determined so that the result of ConvertFrom
            ' round-trips. Every other value goes through CBool, so any non-zero number shows as
            ' Yes.
            If IsNothing(value) Then
                TmpYesNo = cEnumTypeConverter.GetEnumDescription(eYesNo.ProgramDetermined, False)
            ElseIf CBool(value) Then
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
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' The order of this array is the order of the drop-down entries.
        Dim myValues() As Object = {False, True, Nothing}

        Return New StandardValuesCollection(myValues)
    End Function

    ''' <summary>
    ''' This is nested so that &lt;cDescription(...)&gt; on the enum above resolves to this class
    ''' first. The same holds for the other nested attribute classes below.
    ''' </summary>
    Public Class cDescriptionAttribute
        'handles overloading for the description attribute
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
        'handles overloading for the category attribute for the sap/etabs/ect property grid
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
        'handles overloading for the display name attribute for the sap/etabs/ect property grid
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
