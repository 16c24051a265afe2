''' <summary>
''' Note that a cReadOnlyProperty<T> cannot be applied to a child class of cModelBase if it is itself an untyped abstract class.
''' It cannot be serialzed because cReadOnlyProperty<T> cannot work out which type it is.
''' A workaround might be to use a function that returns the cReadOnlyProperty.Value().
''' </summary>
Public MustInherit Class cPair3Dbl : Inherits cModelBase

#Region " Creation "

	''' <summary>
	''' Parameterless construction goes through the Boolean overload with True, so a pair built this
	''' way always runs Initialize.
	''' </summary>
	Public Sub New()
		Me.New(True)
	End Sub
	''' <summary>
	''' The base is always built with False, and this constructor then decides by DoInitialize
	''' whether Initialize runs. Passing False leaves m_Key and both values at the Double default of
	''' 0 until something else sets them.
	''' </summary>
	Public Sub New(ByVal DoInitialize As Boolean)
		MyBase.New(False)
		If DoInitialize Then Initialize()
	End Sub
	''' <summary>
	''' Copy constructor. The fields are copied through InitializeMeFrom before SetContainers and
	''' CommonToUpdate run, so both of those calls happen after the copied values are in place. A
	''' Nothing value gives a pair with all three fields at 0.
	''' </summary>
	Public Sub New(ByVal value As cPair3Dbl)
		MyBase.New(False)
		InitializeMeFrom(value)
		SetContainers()
		CommonToUpdate()
	End Sub

	''' <summary>
	''' Copies base state first, then this class's three fields. The fields reset to 0 when value is
	''' Nothing, or when it is a cModelBase that is not a cPair3Dbl (for example a cPairDblDbl), so
	''' a mismatched source never leaves stale values behind.
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bSetDefaults As Boolean = True
		If value IsNot Nothing Then
			Dim aVal As cPair3Dbl = TryCast(value, cPair3Dbl)
			If aVal IsNot Nothing Then
				bSetDefaults = False
				m_Key = aVal.m_Key
				m_Value1 = aVal.m_Value1
				m_Value2 = aVal.m_Value2
			End If
		End If
		If bSetDefaults Then
			m_Key = 0
			m_Value1 = 0
			m_Value2 = 0
		End If
	End Sub
	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub
	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	''' <summary>
	''' Reads one block written by WriteSelf: the block start, the version, the base data, the three
	''' fields, then the block end.
	''' </summary>
	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		Const nThisClassVersion As Integer = s_ClassVersion
		Dim nClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), nClassVersion)
			' Accepts only versions 1 through s_ClassVersion. With s_ClassVersion at 1, a stored 0
			' or 2 throws UnknownVersion before any base data is read.
			If nClassVersion <= 0 OrElse nClassVersion > nThisClassVersion Then Throw New cException(cException.eType.UnknownVersion)

			If nClassVersion <= 1 Then
				' Read order must match WriteSelf exactly: base data, then m_Key, m_Value1 and
				' m_Value2. Each field is named through NameOf, so renaming a field changes the
				' name passed to the stream.
				MyBase.ReadSelf(stream)
				.Read(NameOf(m_Key), m_Key)
				.Read(NameOf(m_Value1), m_Value1)
				.Read(NameOf(m_Value2), m_Value2)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If

			.ReadEnd()
		End With
	End Sub
	''' <summary>
	''' Writes the block that ReadSelf consumes. Any change in order or content here needs a
	''' matching version bump and read branch.
	''' </summary>
	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		With stream
			' The block opens with the runtime type name rather than cPair3Dbl, so a saved
			' subclass is written under its own name.
			.WriteStart(Me.GetType().ToString())
			' The version goes ahead of the base data so ReadSelf can check it before reading
			' anything else.
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			MyBase.WriteSelf(stream)

			.Write(NameOf(m_Key), m_Key)
			.Write(NameOf(m_Value1), m_Value1)
			.Write(NameOf(m_Value2), m_Value2)

			.WriteEnd()
		End With
	End Sub

	''' <summary>
	''' Raise this when the written field layout changes, and give ReadSelf a branch for the new
	''' number so streams at the older number still read.
	''' </summary>
	Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Members "

	''' <summary>
	''' Protected fields with no public properties here; subclasses decide how the key and the two
	''' values are exposed.
	''' </summary>
	Protected m_Key As Double
	Protected m_Value1 As Double
	Protected m_Value2 As Double

#End Region

#Region " Interface Members "

	''' <summary>
	''' This class adds no properties, so SetAttributes and the conversion and description overrides
	''' below forward unchanged to cModelBase.
	''' </summary>
	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub
	''' <summary>
	''' oldValue is not forwarded; the base always receives Nothing as the old value from this
	''' class.
	''' </summary>
	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		MyBase.UpdateValues(PropertyName, Nothing)
	End Sub

	''' <summary>
	''' Forwards every argument, including the optional units type whose default is the enum value
	''' 0.
	''' </summary>
	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, _
																								ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType)) As Object
		Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function
	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, _
																											Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType), Optional ByVal MyEnumType As Type = Nothing) As Object
		Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub
#End Region

#Region " cDescriptionAttribute "

	'PropertyGrid Description
	Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase

		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub

		''' <summary>
		''' Each pair class declares nested attribute classes with the same names. Inside a
		''' subclass, the short name resolves to the nested class of its own base, so a
		''' cDescriptionAttribute on a property of a cPair3Dbl subclass reports cPair3Dbl through
		''' MyType.
		''' </summary>
		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPair3Dbl)
			End Get
		End Property
	End Class

#End Region

#Region " cCategoryAttribute "

	'PropertyGrid Category
	Public Class cCategoryAttribute : Inherits cCategoryAttributeBase

		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub

		''' <summary>
		''' Reports cPair3Dbl, matching the other nested attributes of this class.
		''' </summary>
		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPair3Dbl)
			End Get
		End Property
	End Class

#End Region

#Region " cDisplayNameAttribute "

	'PropertyGrid Display Name
	Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase

		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPair3Dbl)
			End Get
		End Property
	End Class

#End Region

#Region " cUserTableAttribute "

	'Table User Fields and column names in time history and static analysis results
	Public Class cUserTableAttribute : Inherits cUserTableAttributeBase

		''' <summary>
		''' RepeatFieldAtTableBreaks defaults to False when omitted; all three arguments go straight
		''' to cUserTableAttributeBase.
		''' </summary>
		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPair3Dbl)
			End Get
		End Property
	End Class

#End Region

End Class

''' <summary>
''' Note that a cReadOnlyProperty<T> cannot be applied to a child class of cModelBase if it is itself an untyped abstract class.
''' It cannot be serialzed because cReadOnlyProperty<T> cannot work out which type it is.
''' A workaround might be to use a function that returns the cReadOnlyProperty.Value().
''' </summary>
Public MustInherit Class cPairDblDbl : Inherits cModelBase

#Region " Creation "

	''' <summary>
	''' Same construction pattern as cPair3Dbl: the default constructor initializes, and the Boolean
	''' overload leaves the choice to the caller.
	''' </summary>
	Public Sub New()
		Me.New(True)
	End Sub
	Public Sub New(ByVal DoInitialize As Boolean)
		MyBase.New(False)
		If DoInitialize Then Initialize()
	End Sub
	''' <summary>
	''' Copy constructor. m_Key and m_Value are copied first, then SetContainers and CommonToUpdate
	''' run on the copied state.
	''' </summary>
	Public Sub New(ByVal value As cPairDblDbl)
		MyBase.New(False)
		InitializeMeFrom(value)
		SetContainers()
		CommonToUpdate()
	End Sub

	''' <summary>
	''' Only a cPairDblDbl source supplies values. A cPair3Dbl source also has a Double m_Key, but
	''' it fails the TryCast and leaves both fields at 0.
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bSetDefaults As Boolean = True
		If value IsNot Nothing Then
			Dim aVal As cPairDblDbl = TryCast(value, cPairDblDbl)
			If aVal IsNot Nothing Then
				bSetDefaults = False
				m_Key = aVal.m_Key
				m_Value = aVal.m_Value
			End If
		End If
		If bSetDefaults Then
			m_Key = 0
			m_Value = 0
		End If
	End Sub
	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub
	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		Const nThisClassVersion As Integer = s_ClassVersion
		Dim nClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), nClassVersion)
			' Same version gate as the other pairs: anything outside 1 to s_ClassVersion is
			' rejected.
			If nClassVersion <= 0 OrElse nClassVersion > nThisClassVersion Then Throw New cException(cException.eType.UnknownVersion)

			If nClassVersion <= 1 Then
				' Two fields follow the base data here, in the order WriteSelf writes them.
				MyBase.ReadSelf(stream)
				.Read(NameOf(m_Key), m_Key)
				.Read(NameOf(m_Value), m_Value)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If

			.ReadEnd()
		End With
	End Sub
	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		With stream
			' The block opens with the runtime type name, then the version, the base data, m_Key
			' and m_Value.
			.WriteStart(Me.GetType().ToString())
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			MyBase.WriteSelf(stream)

			.Write(NameOf(m_Key), m_Key)
			.Write(NameOf(m_Value), m_Value)

			.WriteEnd()
		End With
	End Sub

	''' <summary>
	''' Versioned separately from the other pair classes; each class checks only its own number.
	''' </summary>
	Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Members "

	''' <summary>
	''' Both are Double and start at 0 until initialized or copied.
	''' </summary>
	Protected m_Key As Double
	Protected m_Value As Double

#End Region

#Region " Interface Members "

	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub
	''' <summary>
	''' As in the other pairs, the old value is dropped and Nothing is passed to the base.
	''' </summary>
	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		MyBase.UpdateValues(PropertyName, Nothing)
	End Sub

	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, _
																								ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType)) As Object
		Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function
	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, _
																											Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType), Optional ByVal MyEnumType As Type = Nothing) As Object
		Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

#End Region

#Region " cDescriptionAttribute "

	'PropertyGrid Description
	Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase

		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub

		''' <summary>
		''' Reports cPairDblDbl, so these attributes used within its subclasses are tied to this
		''' class rather than to the other pair types.
		''' </summary>
		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairDblDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cCategoryAttribute "

	'PropertyGrid Category
	Public Class cCategoryAttribute : Inherits cCategoryAttributeBase

		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairDblDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cDisplayNameAttribute "

	'PropertyGrid Display Name
	Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase

		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairDblDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cUserTableAttribute "

	'Table User Fields and column names in time history and static analysis results
	Public Class cUserTableAttribute : Inherits cUserTableAttributeBase

		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairDblDbl)
			End Get
		End Property
	End Class

#End Region

End Class

''' <summary>
''' Note that a cReadOnlyProperty<T> cannot be applied to a child class of cModelBase if it is itself an untyped abstract class.
''' It cannot be serialzed because cReadOnlyProperty<T> cannot work out which type it is.
''' A workaround might be to use a function that returns the cReadOnlyProperty.Value().
''' </summary>
Public MustInherit Class cPairIntDbl : Inherits cModelBase

#Region " Creation "

	''' <summary>
	''' Construction mirrors the other pair classes; the difference here is that the key is an
	''' Integer rather than a Double.
	''' </summary>
	Public Sub New()
		Me.New(True)
	End Sub
	Public Sub New(ByVal DoInitialize As Boolean)
		MyBase.New(False)
		If DoInitialize Then Initialize()
	End Sub
	''' <summary>
	''' Copy constructor. The key and value are copied before SetContainers and CommonToUpdate run.
	''' </summary>
	Public Sub New(ByVal value As cPairIntDbl)
		MyBase.New(False)
		InitializeMeFrom(value)
		SetContainers()
		CommonToUpdate()
	End Sub

	''' <summary>
	''' A source of another pair type falls to the defaults of 0, even though its fields have the
	''' same names, because the TryCast only accepts cPairIntDbl.
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bSetDefaults As Boolean = True
		If value IsNot Nothing Then
			Dim aVal As cPairIntDbl = TryCast(value, cPairIntDbl)
			If aVal IsNot Nothing Then
				bSetDefaults = False
				m_Key = aVal.m_Key
				m_Value = aVal.m_Value
			End If
		End If
		If bSetDefaults Then
			m_Key = 0
			m_Value = 0
		End If
	End Sub
	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub
	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		Const nThisClassVersion As Integer = s_ClassVersion
		Dim nClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), nClassVersion)
			' Any stored version outside 1 to s_ClassVersion throws before the base data is
			' touched.
			If nClassVersion <= 0 OrElse nClassVersion > nThisClassVersion Then Throw New cException(cException.eType.UnknownVersion)

			If nClassVersion <= 1 Then
				MyBase.ReadSelf(stream)
				' m_Key is read into an Integer, so the stream must hold an Integer key as this
				' class's WriteSelf writes it. The read order is key then value, after the base
				' data.
				.Read(NameOf(m_Key), m_Key)
				.Read(NameOf(m_Value), m_Value)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If

			.ReadEnd()
		End With
	End Sub
	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

		With stream
			.WriteStart(Me.GetType().ToString())
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			MyBase.WriteSelf(stream)

			' The key is written as an Integer and the value as a Double, mirroring the reads in
			' ReadSelf.
			.Write(NameOf(m_Key), m_Key)
			.Write(NameOf(m_Value), m_Value)

			.WriteEnd()
		End With
	End Sub

	''' <summary>
	''' Version 1 is the only layout this class reads.
	''' </summary>
	Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Members "

	''' <summary>
	''' Integer key paired with a Double value; both start at 0.
	''' </summary>
	Protected m_Key As Integer
	Protected m_Value As Double

#End Region

#Region " Interface Members "

	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub
	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		' The old value is replaced by Nothing before reaching the base, as in the other pair
		' classes.
		MyBase.UpdateValues(PropertyName, Nothing)
	End Sub

	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, _
																								ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType)) As Object
		Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function
	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, _
																											Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType), Optional ByVal MyEnumType As Type = Nothing) As Object
		Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

#End Region

#Region " cDescriptionAttribute "

	'PropertyGrid Description
	Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase

		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub

		''' <summary>
		''' Ties this class's description attributes to cPairIntDbl.
		''' </summary>
		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairIntDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cCategoryAttribute "

	'PropertyGrid Category
	Public Class cCategoryAttribute : Inherits cCategoryAttributeBase

		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairIntDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cDisplayNameAttribute "

	'PropertyGrid Display Name
	Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase

		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub

		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairIntDbl)
			End Get
		End Property
	End Class

#End Region

#Region " cUserTableAttribute "

	'Table User Fields and column names in time history and static analysis results
	Public Class cUserTableAttribute : Inherits cUserTableAttributeBase

		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub

		''' <summary>
		''' Reports cPairIntDbl for user table fields declared within this class's subclasses.
		''' </summary>
		Protected Overrides ReadOnly Property MyType() As Type
			Get
				Return GetType(cPairIntDbl)
			End Get
		End Property
	End Class

#End Region

End Class
