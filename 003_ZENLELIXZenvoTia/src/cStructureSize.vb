' Model object that holds a bounding box: minimum and maximum extents on X, Y and Z plus a None
' flag. It follows the cModelBase pattern: constructors initialize, defer or copy, and
' InitializeMeFrom either copies or zeroes the seven fields. The nested attribute classes tie
' property-grid metadata to this type. Each property is a plain field wrapper with no range check,
' so a min above its max is stored as given. Serialization writes a class version, then the base
' data, then the fields, and reading expects the same order.
Option Explicit On
Option Strict On
Imports System.ComponentModel

Public Class cStructureSize
	Inherits cModelBase

#Region "Constructors"

#Region "Common Code"
	Public Sub New()
		Me.New(True)
	End Sub
	Public Sub New(ByVal DoInitialize As Boolean)
		' With DoInitialize False, Initialize is not called here. The fields keep their type
		' defaults until something else initializes the object.
		MyBase.New(False)
		If DoInitialize Then
			Initialize()
		End If
	End Sub

	Public Sub New(ByVal value As cStructureSize)
		MyBase.New(False)
		' Copy path: the fields are copied first, then containers are set and common-to links are
		' rebuilt. This is the same order as the copy constructor of cObjectModelCollection.
		InitializeMeFrom(value)
		Me.SetContainers()
		Me.CommonToUpdate()
	End Sub

	Public Overrides Function Clone() As cModelBase
		Return New cStructureSize(Me)
	End Function

	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)

		MyBase.InitializeMeFrom(value)
		Dim InitializeMe As Boolean = True
		' A Nothing source, or a source of another type, falls through to the reset below. Only a
		' cStructureSize source has its seven fields copied.
		If value IsNot Nothing Then
			Dim val As cStructureSize = TryCast(value, cStructureSize)
			If val IsNot Nothing Then
				InitializeMe = False
				m_None = val.m_None
				m_Xmax = val.m_Xmax
				m_Xmin = val.m_Xmin
				m_Ymax = val.m_Ymax
				m_Ymin = val.m_Ymin
				m_Zmax = val.m_Zmax
				m_Zmin = val.m_Zmin
			End If

		End If
		' Reset state: None is False and every extent is 0.0, which gives a zero-size box.
		If (InitializeMe) Then
			m_None = False
			m_Xmax = 0.0
			m_Xmin = 0.0
			m_Ymax = 0.0
			m_Ymin = 0.0
			m_Zmax = 0.0
			m_Zmin = 0.0

		End If
	End Sub

	Protected Overloads Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overloads Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub
#End Region

#End Region

#Region "Properties"

	''' <summary>
	''' The four nested attribute classes differ from their bases only in returning cStructureSize
	''' from MyType.
	''' </summary>
	Class cDisplayNameAttribute
		Inherits cDisplayNameAttributeBase

		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub

		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cStructureSize)
			End Get
		End Property

	End Class

	Class cDescriptionAttribute
		Inherits cDescriptionAttributeBase

		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub

		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cStructureSize)
			End Get
		End Property

	End Class

	Class cCategoryAttribute
		Inherits cCategoryAttributeBase

		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub

		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cStructureSize)
			End Get
		End Property

	End Class

	Class cUserTableAttribute
		Inherits cUserTableAttributeBase

		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub

		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cStructureSize)
			End Get
		End Property

	End Class

	''' <summary>
	''' Every property below uses this category, together with empty display name and description
	''' strings.
	''' </summary>
	Private Const CategoryGeneral As String = "General\5"
	'public properties
	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.TextYesNo)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property None() As Boolean
		Get
			' None is a plain flag. Nothing in this class checks or clears the extents when it is
			' set.
			Return (m_None)
		End Get
		Set(ByVal value As Boolean)
			m_None = value
		End Set
	End Property
	Private m_None As Boolean

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Xmin() As Double
		Get
			Return (m_Xmin)
		End Get
		Set(ByVal value As Double)
			m_Xmin = value
		End Set
	End Property
	''' <summary>
	''' Backing fields like this one are read and written directly by InitializeMeFrom, ReadSelf and
	''' WriteSelf. Those paths bypass the overridable properties, so overrides of the properties do
	''' not run there.
	''' </summary>
	Private m_Xmin As Double

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Xmax() As Double
		Get
			Return (m_Xmax)
		End Get
		Set(ByVal value As Double)
			m_Xmax = value
		End Set
	End Property
	Private m_Xmax As Double

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Ymin() As Double
		Get
			Return (m_Ymin)
		End Get
		Set(ByVal value As Double)
			m_Ymin = value
		End Set
	End Property
	Private m_Ymin As Double

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Ymax() As Double
		Get
			Return (m_Ymax)
		End Get
		Set(ByVal value As Double)
			m_Ymax = value
		End Set
	End Property
	Private m_Ymax As Double

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Zmin() As Double
		Get
			Return (m_Zmin)
		End Get
		Set(ByVal value As Double)
			m_Zmin = value
		End Set
	End Property
	Private m_Zmin As Double

	<cDisplayName("")>
	<cDescription("")>
	<System.ComponentModel.Browsable(True)>
	<cUnit(cDisplayUnit.eType.AbsDist)>
	<cCategory(CategoryGeneral)>
	<cUserTable("", True)>
	<[ReadOnly](False)>
	Public Overridable Property Zmax() As Double
		Get
			Return (m_Zmax)
		End Get
		Set(ByVal value As Double)
			m_Zmax = value
		End Set
	End Property
	Private m_Zmax As Double



#End Region

#Region "Methods"

#Region "Checking"


#End Region

#Region "Modifying"

#End Region

#Region "Property Grid"

	''' <summary>
	''' These property-grid overrides add nothing and forward straight to cModelBase. They are the
	''' places to add per-property behavior.
	''' </summary>
	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub

	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		' oldValue is not forwarded, so the base sees its own default for that parameter.
		MyBase.UpdateValues(PropertyName)
	End Sub

	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
		' The base result is returned unchanged. A defaulted MyUnitsType of Nothing is the enum's
		' zero value.
		Dim ReturnValue As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
		Return ReturnValue
	End Function

	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As Type = Nothing) As Object
		Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

#End Region

#Region "Serialization"

	''' <summary>
	''' This version is stored first in every record. When fields change, raise it and add a branch
	''' in ReadSelf, keeping the version 1 branch so older data still reads.
	''' </summary>
	Private Const s_ClassVersion As Integer = 1
	Protected Overrides Sub ReadSelf(stream As IStreamRead)

		If (stream Is Nothing) Then
			Throw New cException(cException.eType.NullPointer)
		End If

		Dim storedVersion As Integer

		With stream
			.ReadStart()
			.Read("s_ClassVersion", storedVersion)

			' A stored version of 2 throws UnknownVersion at once. A version of 0 or a negative
			' value fails the ElseIf and throws from the Else branch.
			If (storedVersion > s_ClassVersion) Then
				Throw New cException(cException.eType.UnknownVersion)
			ElseIf storedVersion = 1 Then

				MyBase.ReadSelf(stream)
				' Field order here, max before min on each axis, matches WriteSelf exactly. Keep
				' the two lists in step when adding fields.
				.Read("m_None", m_None)
				.Read("m_Xmax", m_Xmax)
				.Read("m_Xmin", m_Xmin)
				.Read("m_Ymax", m_Ymax)
				.Read("m_Ymin", m_Ymin)
				.Read("m_Zmax", m_Zmax)
				.Read("m_Zmin", m_Zmin)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If

			.ReadEnd()

		End With
	End Sub

	Protected Overrides Sub WriteSelf(stream As IStreamWrite)

		If (stream Is Nothing) Then
			Throw New cException(cException.eType.NullPointer)
		End If

		With stream
			' The block is opened with the runtime type name, so a subclass writes its own type
			' name while reusing this layout.
			.WriteStart(Me.GetType().ToString())
			.Write("s_ClassVersion", s_ClassVersion)

			MyBase.WriteSelf(stream)

			.Write("m_None", m_None)
			.Write("m_Xmax", m_Xmax)
			.Write("m_Xmin", m_Xmin)
			.Write("m_Ymax", m_Ymax)
			.Write("m_Ymin", m_Ymin)
			.Write("m_Zmax", m_Zmax)
			.Write("m_Zmin", m_Zmin)
			.WriteEnd()

		End With
	End Sub


#End Region


#End Region

End Class
