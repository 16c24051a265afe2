' Exposes the settings of the first conditional-format rule of a table column to a property grid.
' The settings are an operator, one or two comparison values, and the colour and font changes to
' apply when the rule holds. Its properties read and write fields held by cTableConditionalFormat,
' and most overrides pass straight to that base. Grid edits arrive through PropertyValueChanged,
' which recomputes attributes, redraws the bound grid and then pushes the instance into the data
' grid of the owning fTableConditionalFormatting form. Nested attribute classes tie the
' description, category and display-name text to this type, so cTableConditionalFormat2 can show
' the same fields under condition 2 labels.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Design

''' <summary>
''' The class-level converter is the base's nested PropertyNameSorter, so this class and
''' cTableConditionalFormat2 share one converter for their property lists.
''' </summary>
<TypeConverter(GetType(cTableConditionalFormat.PropertyNameSorter))>
Public Class cTableConditionalFormat1
    Inherits cTableConditionalFormat


	Private Const s_ClassVersion As Integer = 1

	''' <summary>
	''' Both category strings go to the nested cCategoryAttribute with their backslash suffix
	''' intact. The suffix differs between the data and formatting categories, so keep it when
	''' renaming either category.
	''' </summary>
	Private Const CategoryCondition As String = "Condition 1 Data\2"
	Private Const CategoryConditionFormat As String = "Formatting When Condition 1 Is Satisfied\1"

	''' <summary>
	''' Parameterless construction always runs Initialize by chaining to New(True).
	''' </summary>
	Sub New()
		Me.New(True)
	End Sub
	''' <summary>
	''' The base is built with False so it skips its own initialization. Initialize then runs here
	''' only when DoInitialize is True, so a caller that fills the object itself gets no default
	''' pass.
	''' </summary>
	Sub New(DoInitialize As Boolean)
		MyBase.New(False)
		If (DoInitialize) Then Initialize()
	End Sub
	''' <summary>
	''' Used for a rule of a live column: the base receives the column, the rule's index and the
	''' form, and SetAttributes then prepares the grid attributes. This is the only constructor in
	''' this class that passes a form, which PropertyValueChanged later reaches through m_Form.
	''' </summary>
	Sub New(column As cColumn, ConditionalFormatItemIndex As Integer, ByRef MyForm As fTableConditionalFormatting)
		MyBase.New(column, ConditionalFormatItemIndex, MyForm)
		Me.SetAttributes()
	End Sub
	''' <summary>
	''' Copy constructor behind Clone. The base is created uninitialized and fields are copied from
	''' value first. Only then are containers set and CommonToUpdate run, so both steps see the
	''' copied state rather than defaults.
	''' </summary>
	Sub New(value As cTableConditionalFormat1)
		MyBase.New(False)
		InitializeMeFrom(value)
		SetContainers()
		CommonToUpdate()
	End Sub
	''' <summary>
	''' Returns a cTableConditionalFormat1 rather than a base instance, because it goes through this
	''' type's copy constructor.
	''' </summary>
	Public Overrides Function Clone() As cModelBase
		Return New cTableConditionalFormat1(Me)
	End Function
	''' <summary>
	''' Field copying is done by the base. This override adds a SetAttributes call so the copied
	''' object also has its grid attributes prepared.
	''' </summary>
	Protected Overrides Sub InitializeMeFrom(value As cModelBase)
		MyBase.InitializeMeFrom(value)
		Dim DoInitialize As Boolean = True
		If (Not value Is Nothing) Then
			Dim myValue As cTableConditionalFormat1 = TryCast(value, cTableConditionalFormat1)
			If (Not myValue Is Nothing) Then
				DoInitialize = False
			End If
		End If
		Me.SetAttributes()
	End Sub

	Protected Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

    ''' <summary>
    ''' The combo-box converter and editor present the cTable.eTableOperation value as a drop-down
    ''' choice in the grid. The Boolean properties below use cYesNoTypeConverter instead.
    ''' </summary>
    <cDescription("The operator used together with the value to define condition 1."), Browsable(True)>
    <cCategory(cTableConditionalFormat1.CategoryCondition), cDisplayName("Operator")>
    <TypeConverter(GetType(cComboBoxConverter)), Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))> _
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property Operation As cTable.eTableOperation
		Get
			' Like every property of this class, the accessors read and write the base's m_ fields
			' directly, with no validation or change event. Grid edits are handled afterwards in
			' PropertyValueChanged.
			Return m_Operation
		End Get
		Set(value As cTable.eTableOperation)
			m_Operation = value
		End Set
	End Property

	<cDescription("The value used together with the operator to define condition 1."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryCondition), cDisplayName("Value")>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property Value1 As String
		Get
			Return m_Value1
		End Get
		Set(value As String)
			m_Value1 = value
		End Set
	End Property

    <cDescription("The second value used together with the Between and Not Between operators to define condition 1."), Browsable(True)>
    <cCategory(cTableConditionalFormat1.CategoryCondition), cDisplayName("Second Value")>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property Value2 As String
		Get
			Return m_Value2
		End Get
		Set(value As String)
			' The setter stores the text whatever Operation holds, and nothing here clears it when
			' a one-value operator is chosen.
			m_Value2 = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell background color is to be changed when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Change Cell Background Color")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property ChangeCellBackColor As Boolean
		Get
			Return m_ChangeCellBackColor
		End Get
		Set(value As Boolean)
			' Each Change flag is independent of its matching colour, so a colour can be stored
			' while its flag is False.
			m_ChangeCellBackColor = value
		End Set
	End Property

	<cDescription("The background color for the cell if condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Cell Background Color")>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property CellBackColor As Color
		Get
			Return m_CellBackColor
		End Get
		Set(value As Color)
			m_CellBackColor = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell text color is to be changed when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Change Cell Text Color")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property ChangeFontColor As Boolean
		Get
			Return m_ChangeFontColor
		End Get
		Set(value As Boolean)
			m_ChangeFontColor = value
		End Set
	End Property

	<cDescription("The text color for the cell if condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Cell Text Color")>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property FontColor As Color
		Get
			Return m_FontColor
		End Get
		Set(value As Color)
			m_FontColor = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell text font is to be set bold when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Set Text Bold")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property FontBold As Boolean
		Get
			Return m_FontBold
		End Get
		Set(value As Boolean)
			' The four font flags are separate Booleans, so any mix of bold, italic, underline and
			' strikeout can be stored for condition 1.
			m_FontBold = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell text font is to be set italic when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Set Text Italic")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property FontItalic As Boolean
		Get
			Return m_FontItalic
		End Get
		Set(value As Boolean)
			m_FontItalic = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell text is to be underlined when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Underline Text")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property FontUnderline As Boolean
		Get
			Return m_FontUnderline
		End Get
		Set(value As Boolean)
			m_FontUnderline = value
		End Set
	End Property

	<cDescription("This item is Yes if the cell text is to have a line drawn through it when condition 1 is satisfied."), Browsable(True)>
	<cCategory(cTableConditionalFormat1.CategoryConditionFormat), cDisplayName("Strikeout Text")>
	<TypeConverter(GetType(cYesNoTypeConverter))>
	<[ReadOnly](False)>
	<cUnit(cDisplayUnit.eType.Text)>
	Public Overrides Property FontStrikeOut As Boolean
		Get
			Return m_FontStrikeOut
		End Get
		Set(value As Boolean)
			m_FontStrikeOut = value
		End Set
	End Property

	Protected Overrides Sub ReadSelf(stream As IStreamRead)

		Throw New cException(cException.eType.NotImplemented)

	End Sub
	Protected Overrides Sub WriteSelf(stream As IStreamWrite)

		Throw New cException(cException.eType.NotImplemented)

	End Sub
	''' <summary>
	''' Order matters here. The base handles the change first, and attributes are then recomputed
	''' for just the changed property. The bound grid is refreshed so those attribute changes show,
	''' and last the form copies this object into its data grid. BoundPropertyGrid and m_Form must
	''' both be set, or the calls on them throw a NullReferenceException.
	''' </summary>
	Public Overrides Sub PropertyValueChanged(sender As Object, e As Windows.Forms.PropertyValueChangedEventArgs)
		MyBase.PropertyValueChanged(sender, e)
		Me.SetAttributes(e.ChangedItem.PropertyDescriptor.Name)
		Me.BoundPropertyGrid.Refresh()
		Me.m_Form.UpdateDataGridFromPropertyGrid(Me)
	End Sub
	''' <summary>
	''' SetAttributes, UpdateValues, ConvertTo, ConvertFrom and GetDescriptionList all defer to
	''' cTableConditionalFormat. An empty PropertyName and the PropertyGrid target are the defaults
	''' passed on here.
	''' </summary>
	Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)
		MyBase.SetAttributes(PropertyName, setAttributesFor)
	End Sub
	Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
		MyBase.UpdateValues(PropertyName)
	End Sub
	Public Overrides Function ConvertTo(PropertyName As String, PropertyValue As Object, ConvertUnits As Boolean, ShowFormatted As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
		ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
	End Function
	Public Overrides Function ConvertFrom(PropertyName As String, Value As Object, ConvertUnits As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing, Optional MyEnumType As Type = Nothing) As Object
		ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
	End Function
	Public Overrides Sub GetDescriptionList(PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
		MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
	End Sub

	''' <summary>
	''' These nested classes carry the names of the attributes used above, so inside this class
	''' cDescription, cCategory and cDisplayName resolve to them rather than to outer types. Each
	''' returns cTableConditionalFormat1 from MyType, so the base attribute is given this class as
	''' its owner.
	''' </summary>
	Public Class cDescriptionAttribute
		Inherits cDescriptionAttributeBase
		Sub New(Description As String)
			MyBase.New(Description)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cTableConditionalFormat1)
			End Get
		End Property
	End Class
	Public Class cCategoryAttribute
		Inherits cCategoryAttributeBase
		Sub New(CategoryData As String)
			MyBase.New(CategoryData)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cTableConditionalFormat1)
			End Get
		End Property
	End Class
	Public Class cDisplayNameAttribute
		Inherits cDisplayNameAttributeBase
		Sub New(DisplayText As String)
			MyBase.New(DisplayText)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cTableConditionalFormat1)
			End Get
		End Property
	End Class
	''' <summary>
	''' Follows the same pattern, forwarding the default user field name, the show flag and
	''' RepeatFieldAtTableBreaks (False unless given) to its base.
	''' </summary>
	Public Class cUserTableAttribute
		Inherits cUserTableAttributeBase

		Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
			MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
		End Sub
		Protected Overrides ReadOnly Property MyType As Type
			Get
				Return GetType(cTableConditionalFormat1)
			End Get
		End Property
	End Class
End Class
