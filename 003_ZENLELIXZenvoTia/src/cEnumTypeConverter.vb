' Converts enum values to and from the display text shown in property grids and lists, and offers
' shared helpers for enum descriptions. The converter instance reads only
' cDescriptionAttributeBase descriptions. The shared helpers accept any DescriptionAttribute and
' can ask a cDescriptionAttributeBase for its untranslated text instead. cProgAttribute decides
' whether a member is shown: GetEnumDescriptionList checks ClassIsExposedInProgram and
' IncludedInProgram checks PropIsExposedInProgram. Members without cProgAttribute count as shown.
Imports System.ComponentModel

Public Class cEnumTypeConverter
    Inherits EnumConverter

    ''' <summary>
    ''' The enum type given to the constructor; every reflection lookup in the instance methods runs
    ''' against it.
    ''' </summary>
    Private myEnumType As Type

    Public Sub New(ByVal inType As Type)
        MyBase.New(inType)
        myEnumType = inType
    End Sub

    Public Overrides Function CanConvertTo(ByVal inContext As System.ComponentModel.ITypeDescriptorContext, ByVal inDestType As System.Type) As Boolean
        ' Only String is reported as a target, whatever the context.
        Return inDestType Is GetType(String)
    End Function

    Public Overrides Function ConvertTo(ByVal inContext As System.ComponentModel.ITypeDescriptorContext, ByVal inCulture As System.Globalization.CultureInfo, ByVal inValue As Object, ByVal inDestType As System.Type) As Object
        Try
            ' If inValue is not a named member of the enum (for example a combined flags value),
            ' GetName returns Nothing, the lookup throws, and the method returns Nothing.
            Dim fieldInfo As Reflection.FieldInfo = myEnumType.GetField([Enum].GetName(myEnumType, inValue))
            ' Only cDescriptionAttributeBase is read here. A member carrying only a plain
            ' DescriptionAttribute is shown by its name.
            Dim descAttribute As DescriptionAttribute = _
               CType(Attribute.GetCustomAttribute(fieldInfo, GetType(cDescriptionAttributeBase)), cDescriptionAttributeBase)

            If descAttribute IsNot Nothing Then
                'Returns Description for Enumeration
                Return descAttribute.Description
            Else
                Return inValue.ToString 'Returns Enumeration by default
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overrides Function CanConvertFrom(ByVal inContext As System.ComponentModel.ITypeDescriptorContext, ByVal inSrcType As System.Type) As Boolean
        Return inSrcType Is GetType(String)
    End Function

    ''' <summary>
    ''' A non-string value makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal inContext As System.ComponentModel.ITypeDescriptorContext, ByVal inCulture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Dim fieldInfo As Reflection.FieldInfo
        Dim descAttribute As DescriptionAttribute

        For Each fieldInfo In myEnumType.GetFields()
            descAttribute = CType(Attribute.GetCustomAttribute(fieldInfo, GetType(cDescriptionAttributeBase)), cDescriptionAttributeBase)

            ' The text is compared with each member's cDescriptionAttributeBase description in
            ' declaration order, and the first match wins.
            If descAttribute IsNot Nothing AndAlso DirectCast(value, String) = descAttribute.Description Then
                'Returns Enumeration of given Description
                Return [Enum].Parse(myEnumType, fieldInfo.Name)
            End If
        Next
        ' If no description matches, the text is parsed as a member name. Enum.Parse throws
        ' ArgumentException when that also fails.
        Return [Enum].Parse(myEnumType, DirectCast(value, String))
    End Function

    ''' <summary>
    ''' Any failure, such as an undefined value or a non-enum argument, returns an empty string.
    ''' </summary>
    Public Shared Function GetEnumDescription(ByVal MyEnumItem As Object, _
                                              Optional ByVal DoNotTranslate As Boolean = False) As String
        Try
            Dim myType As Type = MyEnumItem.GetType()
            Dim ItemName As String = MyEnumItem.ToString()
            Dim ItemInfo As Reflection.FieldInfo = myType.GetField([Enum].GetName(myType, MyEnumItem))
            ' A member without any DescriptionAttribute is returned by its name.
            Dim MyDescriptionAttribute As DescriptionAttribute = TryCast(ItemInfo.GetCustomAttributes(GetType(DescriptionAttribute), False).FirstOrDefault(), DescriptionAttribute)    'the description custom attribute is expected to be first

            If MyDescriptionAttribute IsNot Nothing Then
                ' DoNotTranslate has an effect only when the description attribute is a
                ' cDescriptionAttributeBase. Otherwise the plain Description is returned.
                If DoNotTranslate Then
                    Dim localizableAttribute As cDescriptionAttributeBase
                    localizableAttribute = TryCast(MyDescriptionAttribute, cDescriptionAttributeBase)
                    If localizableAttribute IsNot Nothing Then
                        Return localizableAttribute.DescriptionWithoutTranslation
                    End If
                End If

                Return MyDescriptionAttribute.Description
            Else
                Return MyEnumItem.ToString
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

	''' <summary>
	''' Skips nothing and applies only the cProgAttribute filter.
	''' </summary>
	Public Shared Function GetEnumDescriptionList(ByVal myEnumType As Type) As String()
		Dim itemsToSkip As List(Of Integer) = New List(Of Integer)

		Return GetEnumDescriptionList(myEnumType, itemsToSkip)
	End Function

	''' <summary>
	''' Builds an array sized to all member names, fills it only with shown and unskipped members,
	''' then trims it. Example: with four members and one skipped, currentElement ends at 2 and the
	''' array shrinks to three entries. An enum with no members returns Nothing, and any error is
	''' rethrown as a cException.
	''' </summary>
	Public Shared Function GetEnumDescriptionList(ByVal myEnumType As Type, ByVal itemsToSkip As List(Of Integer)) As String()
		Dim returnStringArray() As String = Nothing

		Try
			Dim enumNames() As String
			enumNames = [Enum].GetNames(myEnumType)
			Dim cnt As Integer
			cnt = enumNames.Length

			If cnt > 0 Then
				ReDim returnStringArray(cnt - 1)

				Dim currentElement As Integer = -1
				Dim s As String

				For Each s In enumNames
					Dim info As Reflection.FieldInfo = myEnumType.GetField(s)

					Dim isExposedInProgram As Boolean = False
					Dim progAttribute As cProgAttribute = TryCast(Attribute.GetCustomAttribute(info, GetType(cProgAttribute)), cProgAttribute)

					'NOTE: If a cProgAttribute attribute is not exposed in the program, it will not be included in the returned array. 
					'If the custom attribute does not exist, then the item is exposed in the program by default. 
					If progAttribute IsNot Nothing Then
						If progAttribute.ClassIsExposedInProgram Then
							isExposedInProgram = True
						Else
							isExposedInProgram = False
						End If
					Else
						isExposedInProgram = True
					End If

					Dim skipItem As Boolean = False
					' itemsToSkip holds the members' integer values, not their positions in the
					' list.
					Dim enumInt As Integer = CInt([Enum].Parse(myEnumType, s))
					skipItem = itemsToSkip.Contains(enumInt)

					If isExposedInProgram And Not skipItem Then
						currentElement = currentElement + 1

						' A member without any DescriptionAttribute is listed by its name.
						Dim Description As DescriptionAttribute = TryCast(info.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False).FirstOrDefault(), DescriptionAttribute)
						If Description IsNot Nothing Then
							returnStringArray(currentElement) = Description.Description
						Else
							returnStringArray(currentElement) = s
						End If
					End If
				Next

				' If every member was filtered out, currentElement is -1 and ReDim Preserve leaves
				' an empty array.
				If currentElement < returnStringArray.Length - 1 Then
					ReDim Preserve returnStringArray(currentElement)
				End If
			End If
		Catch ex As Exception
			Throw New cException(cException.eType.GeneralException, "Error occurred getting enumeration description list")
		End Try

		Return returnStringArray
	End Function

	'Uses reflection to retrieve the Integer value of the Enumeration
	Public Shared Function GetEnumIntegerValueFromDescription(ByVal MyEnumType As Type, ByVal MyDescription As String, Optional ByVal DoNotTranslate As Boolean = False) As Integer
		' Passes False for DoNotThrowException, so a missing description throws a cException.
		Return GetEnumIntegerValueFromDescription(MyEnumType, MyDescription, False, DoNotTranslate)
	End Function

	''' <summary>
	''' Scans members in declaration order and returns the integer value of the first whose
	''' description matches. Members with no DescriptionAttribute can never match.
	''' </summary>
	Public Shared Function GetEnumIntegerValueFromDescription(ByVal MyEnumType As Type, ByVal MyDescription As String, ByVal DoNotThrowException As Boolean, ByVal DoNotTranslate As Boolean) As Integer
		Dim enumNames() As String
		enumNames = [Enum].GetNames(MyEnumType)

		Dim s As String
		For Each s In enumNames
			Dim ItemInfo As Reflection.FieldInfo = MyEnumType.GetField(s)
			' A member without any DescriptionAttribute is skipped.
			Dim MyDescriptionAttribute As DescriptionAttribute = TryCast(ItemInfo.GetCustomAttributes(GetType(DescriptionAttribute), False).FirstOrDefault(), DescriptionAttribute)    'the description custom attribute is expected to be first
			If MyDescriptionAttribute IsNot Nothing Then
				Dim sDescription As String = MyDescriptionAttribute.Description
				If DoNotTranslate Then
					Dim localizableAttribute As cDescriptionAttributeBase
					localizableAttribute = TryCast(MyDescriptionAttribute, cDescriptionAttributeBase)
					If localizableAttribute IsNot Nothing Then
						sDescription = localizableAttribute.DescriptionWithoutTranslation
					End If
				End If

				' Text comparison ignores case, so "Metric" matches "metric".
				If StrComp(MyDescription, sDescription, CompareMethod.Text) = 0 Then
					Return CInt([Enum].Parse(MyEnumType, s))
				End If
			End If
		Next

		' -1 signals no match only when the caller asked not to throw.
		If DoNotThrowException Then Return -1

		Throw New cException(cException.eType.CanNotFindMatchingEnumerationDescription, "Enumeration item description was not found")
	End Function

    ''' <summary>
    ''' Defaults to True, both when the member has no cProgAttribute and when any lookup throws.
    ''' </summary>
    Public Shared Function IncludedInProgram(ByVal MyEnumItem As Object) As Boolean
        Try
            Dim myType As Type = MyEnumItem.GetType()
            Dim ItemName As String = MyEnumItem.ToString()
            Dim ItemInfo As Reflection.FieldInfo = myType.GetField([Enum].GetName(myType, MyEnumItem))

            Dim MyProgAttribute As cProgAttribute = TryCast(Attribute.GetCustomAttribute(ItemInfo, GetType(cProgAttribute)), cProgAttribute)

            If MyProgAttribute IsNot Nothing Then
                Return MyProgAttribute.PropIsExposedInProgram
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
