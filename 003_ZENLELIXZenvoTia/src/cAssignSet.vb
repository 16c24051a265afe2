' Defines a named assignment set that carries free-text notes, a collection of such sets, and a
' default set that the collection adds when it is empty and will not remove. Each class passes
' False to its base constructor and calls Initialize only at the outermost level, so
' initialization runs once per object. Copying goes through InitializeMeFrom. Streaming writes a
' version number, then the base content, then the class's own fields, and ReadSelf must read them
' back in that same order. Nested attribute classes tie display text to the owning type so it is
' translated in that type's context, and nested sorters set the PropertyGrid order to Name, then
' Notes.
Imports System.ComponentModel

''' <summary>
''' A named assignment set with notes.
''' </summary>
<TypeConverter(GetType(cAssignSet.PropertyNameSorter))>
Public Class cAssignSet
	Inherits cModelNamed

	''' <summary>
	''' Version written to every stream by WriteSelf; ReadSelf accepts only versions from 1 up to
	''' this value, so it must be raised whenever the streamed field layout changes.
	''' </summary>
	Private Const s_ClassVersion As Integer = 1
	Private m_Notes As String
	''' <summary>
	''' In VB the backslash is not an escape, so this string is "General" followed by a backslash
	''' and "0"; cCategoryAttributeBase splits at the backslash, uses "General" as the category
	''' name, and converts the "0" into the sort level that controls leading tabs.
	''' </summary>
	Private Const CategoryGeneral As String = "General\0"

	Public Sub New()
		' Default construction always initializes, so a new set starts with empty notes and
		' whatever the base sets up.
		Me.New(True)
	End Sub

	Public Sub New(ByVal DoInitialize As Boolean)
		' Passing False keeps the base from initializing on its own; this constructor decides
		' once, at this level, whether Initialize runs.
		MyBase.New(False)
		If (DoInitialize) Then Initialize()
	End Sub

	''' <summary>
	''' Copy from one object to this one.
	''' </summary>
	''' <param name="value">The object to copy from.</param>
	Public Sub New(ByVal value As cAssignSet)
		' The base is built uninitialized because the state is copied next; SetContainers and
		' CommonToUpdate run only after the copy, so they see the copied values.
		MyBase.New(False)
		Me.InitializeMeFrom(value)
		Me.SetContainers()
		Me.CommonToUpdate()
	End Sub

	Public Overrides Function Clone() As cModelBase
		Return New cAssignSet(Me)
	End Function

	''' <summary>
	''' The base copies its part first. Notes are copied only when value is a cAssignSet (a
	''' cAssignSetDefault also qualifies). For Nothing or any other type, notes are reset to "". For
	''' example, copying from a set whose notes are "north" yields "north", and passing Nothing
	''' yields "".
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bInitialize As Boolean = True
		If (value IsNot Nothing) Then
			Dim valueAsI As cAssignSet = TryCast(value, cAssignSet)
			If (valueAsI IsNot Nothing) Then
				bInitialize = False
				m_Notes = valueAsI.m_Notes
			End If
		End If
		If (bInitialize) Then
			m_Notes = ""
		End If
	End Sub

	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	<Browsable(True)>
	<cCategory(CategoryGeneral)>
	<cUserTable("Notes", True, False)>
	<cUnit(cDisplayUnit.eType.Text)>
	<cDisplayName("Notes")>
	<cDescription("Notes for the assignment set.")>
	Public Overridable Property Notes As String
		Get
			Return m_Notes
		End Get
		Set(value As String)
			m_Notes = value
		End Set
	End Property

	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		' A missing stream is reported as a NullPointer cException rather than failing later
		' inside the With block.
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		Dim iClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), iClassVersion)
			' Only versions 1 through s_ClassVersion are accepted; a stream written by a newer
			' layout (for example, version 2 while this class is still at 1) or a corrupt value of
			' zero or less is rejected before any field is read.
			If (iClassVersion <= 0 OrElse iClassVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)
			If (iClassVersion <= 1) Then
				' Base content comes before Notes, which matches the order in WriteSelf; swapping
				' these calls would read each value into the wrong field.
				MyBase.ReadSelf(stream)
				.Read(NameOf(m_Notes), m_Notes)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If
			.ReadEnd()
		End With ' stream
	End Sub

	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		With stream
			' The runtime type name opens the block, so a derived cAssignSetDefault writes its own
			' type name here, while its content is written through this method by
			' MyBase.WriteSelf.
			.WriteStart(Me.GetType.ToString)
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			MyBase.WriteSelf(stream)
			.Write(NameOf(m_Notes), m_Notes)
			.WriteEnd()
		End With ' stream
	End Sub

	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub

	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		MyBase.UpdateValues(PropertyName, Nothing)
	End Sub

	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
		ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function

	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
		ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

	''' <summary>
	''' Sort order of the properties in the PropertyGrid.
	''' </summary>
	Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
		Public Sub New()
			' The names come from lambdas rather than string literals, so renaming Name or Notes
			' stays checked by the compiler, and the grid order stays Name, then Notes.
			Me.SortOrder = New String() {Me.GetPropertyName(Of cAssignSet, String)(Function(obj) obj.Name),
										 Me.GetPropertyName(Of cAssignSet, String)(Function(obj) obj.Notes)}
		End Sub
	End Class

	''' <summary>
	''' Description Attribute that translates Description into the selected language.
	''' </summary>
	Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub
		''' <summary>
		''' Translation lookups for this attribute use the FullName of cAssignSet as their context;
		''' the same applies to the three sibling attribute classes below.
		''' </summary>
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSet)
			End Get
		End Property
	End Class

	''' <summary>
	''' Category attribute that translates Category into the selected language.
	''' </summary>
	Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSet)
			End Get
		End Property
	End Class

	''' <summary>
	''' DisplayName attribute that translates DisplayText into the selected language.
	''' </summary>
	Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSet)
			End Get
		End Property
	End Class

	''' <summary>
	''' UserTable attribute that overrides the default designation for any field in this object or its contained objects.
	''' </summary>
	Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
		''' <summary>
		''' The Notes property uses this nested class through its cUserTable attribute, with field
		''' name "Notes", ShowField True, and no repeat at table breaks.
		''' </summary>
		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSet)
			End Get
		End Property
	End Class
End Class

''' <summary>
''' Collection of assignment sets. The first item is the default set and cannot be removed.
''' </summary>
Public Class cAssignSetCollection
	Inherits cModelNamedCollection(Of cAssignSet)

	Private Const s_ClassVersion As Integer = 1
	''' <summary>
	''' Both flags go straight to the base collection constructor, which decides how they are
	''' applied; removal of the first item is also blocked separately in Remove and RemoveAt.
	''' </summary>
	Private Const s_OKToDeleteLastItem As Boolean = True
	Private Const s_OKToDeleteWithCommonTos As Boolean = False

	Public Sub New()
		Me.New(True)
	End Sub

	Public Sub New(ByVal DoInitialize As Boolean)
		' As with cAssignSet, the base is told not to initialize, so Initialize runs only once,
		' here, when requested.
		MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)
		If (DoInitialize) Then Initialize()
	End Sub

	Public Sub New(ByVal value As cAssignSetCollection)
		MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)
		Me.InitializeMeFrom(value)
		Me.SetContainers()
		Me.CommonToUpdate()
	End Sub

	Public Overrides Function Clone() As cModelBase
		Return New cAssignSetCollection(Me)
	End Function

	''' <summary>
	''' The root name is set only when the source is not another cAssignSetCollection, that is, for
	''' a fresh collection or a Nothing source; a copy keeps whatever the base copied.
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bInitialize As Boolean = True
		If (value IsNot Nothing) Then
			Dim valueAsI As cAssignSetCollection = TryCast(value, cAssignSetCollection)
			If (valueAsI IsNot Nothing) Then
				bInitialize = False
			End If
		End If
		If (bInitialize) Then
			m_RootName = "AssignOverwriteSet"
		End If
	End Sub

	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	''' <summary>
	''' Only an item whose index is greater than zero is removed, so the default set at position 0
	''' stays; any value whose index is zero or less is silently ignored.
	''' </summary>
	Public Overrides Sub Remove(ByVal value As cAssignSet)
		Dim n As Integer = Me.Index(value)
		If (n > 0) Then MyBase.Remove(value)
	End Sub

	Public Overrides Sub RemoveAt(ByVal n As Integer)
		' The same guard applies by position: RemoveAt(0) and negative indexes do nothing.
		If (n > 0) Then MyBase.RemoveAt(n)
	End Sub

	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		Dim iClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), iClassVersion)
			' Unlike the item classes, this checks only the upper bound here; version 1 is then
			' read, and any other value, including zero or negatives, falls through to the
			' UnknownVersion exception.
			If (iClassVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)
			If (iClassVersion = 1) Then
				MyBase.ReadSelf(stream)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If
			.ReadEnd()
		End With ' stream
	End Sub

	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		With stream
			.WriteStart(Me.GetType.ToString)
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			MyBase.WriteSelf(stream)
			.WriteEnd()
		End With ' stream
	End Sub

	Public Overrides Sub FillInitialData()
		If Me.Count = 0 Then
			' This seeds an empty collection with a factory-made cAssignSetDefault and records the
			' returned item in ImmutableItems; a collection that already holds items is left
			' unchanged, so repeated calls add nothing.
			Me.ImmutableItems.Add(Me.Add(cObjectFactory.NewModelObjectDefault(Of cAssignSetDefault)))
		End If
	End Sub
End Class

''' <summary>
''' The default assignment set.
''' </summary>
<TypeConverter(GetType(cAssignSetDefault.PropertyNameSorter))>
Public Class cAssignSetDefault
	Inherits cAssignSet

	Private Const s_ClassVersion As Integer = 1

	Public Sub New()
		Me.New(True)
	End Sub

	Public Sub New(ByVal DoInitialize As Boolean)
		' The base cAssignSet constructor is given False, so Initialize runs once from this level,
		' and the overridden InitializeMeFrom below applies the default name.
		MyBase.New(False)
		If (DoInitialize) Then Initialize()
	End Sub

	Public Sub New(ByVal value As cAssignSetDefault)
		MyBase.New(False)
		Me.InitializeMeFrom(value)
		Me.SetContainers()
		Me.CommonToUpdate()
	End Sub

	Public Overrides Function Clone() As cModelBase
		Return New cAssignSetDefault(Me)
	End Function

	''' <summary>
	''' The base runs first, so notes are already copied or cleared. The name "BaseAssign" is set
	''' only when the source is not a cAssignSetDefault, which means a copy of a default set keeps
	''' its own name, while a fresh one gets "BaseAssign".
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim bInitialize As Boolean = True
		If (value IsNot Nothing) Then
			Dim valueAsI As cAssignSetDefault = TryCast(value, cAssignSetDefault)
			If (valueAsI IsNot Nothing) Then
				bInitialize = False
			End If
		End If
		If (bInitialize) Then
			Name = "BaseAssign"
		End If
	End Sub

	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	''' <summary>
	''' The override exists only to carry Browsable(False), which hides Notes from the PropertyGrid
	''' for the default set; reads and writes still go to the base storage, so notes are still
	''' streamed and copied.
	''' </summary>
	<Browsable(False)>
	Public Overrides Property Notes As String
		Get
			Return MyBase.Notes
		End Get
		Set(value As String)
			MyBase.Notes = value
		End Set
	End Property

	Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		Dim iClassVersion As Integer
		With stream
			.ReadStart()
			.Read(NameOf(s_ClassVersion), iClassVersion)
			' Same version window as cAssignSet: only versions 1 through s_ClassVersion pass, and
			' each level of the class chain checks its own version number.
			If (iClassVersion <= 0 OrElse iClassVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)
			If (iClassVersion <= 1) Then
				MyBase.ReadSelf(stream)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If
			.ReadEnd()
		End With ' stream
	End Sub

	Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
		If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
		With stream
			.WriteStart(Me.GetType.ToString)
			.Write(NameOf(s_ClassVersion), s_ClassVersion)
			' The base writes its own start marker, version and Notes nested inside this block, so
			' ReadSelf must call MyBase.ReadSelf at the matching point.
			MyBase.WriteSelf(stream)
			.WriteEnd()
		End With ' stream
	End Sub

	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub

	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		MyBase.UpdateValues(PropertyName, Nothing)
	End Sub

	Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
		ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function

	Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
		ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function

	Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

	''' <summary>
	''' Sort order of the properties in the PropertyGrid.
	''' </summary>
	Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
		Public Sub New()
			' The sort order lists the same two properties as cAssignSet; Notes is hidden here by
			' Browsable(False), so in practice only Name shows.
			Me.SortOrder = New String() {Me.GetPropertyName(Of cAssignSetDefault, String)(Function(obj) obj.Name),
										 Me.GetPropertyName(Of cAssignSetDefault, String)(Function(obj) obj.Notes)}
		End Sub
	End Class

	''' <summary>
	''' Description Attribute that translates Description into the selected language.
	''' </summary>
	Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
		Public Sub New(ByVal Description As String)
			MyBase.New(Description)
		End Sub
		''' <summary>
		''' Translation context for the default set's attributes is the FullName of
		''' cAssignSetDefault, not that of cAssignSet.
		''' </summary>
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSetDefault)
			End Get
		End Property
	End Class

	''' <summary>
	''' Category attribute that translates Category into the selected language.
	''' </summary>
	Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
		Public Sub New(ByVal CategoryData As String)
			MyBase.New(CategoryData)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSetDefault)
			End Get
		End Property
	End Class

	''' <summary>
	''' DisplayName attribute that translates DisplayText into the selected language.
	''' </summary>
	Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
		Public Sub New(ByVal DisplayText As String)
			MyBase.New(DisplayText)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSetDefault)
			End Get
		End Property
	End Class

	''' <summary>
	''' UserTable attribute that overrides the default designation for any field in this object or its contained objects.
	''' </summary>
	Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
		Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cAssignSetDefault)
			End Get
		End Property
	End Class
End Class
