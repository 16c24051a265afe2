' Presents the third condition of a table column's conditional formatting in a PropertyGrid. The
' class keeps no data of its own: each property overrides one from cTableConditionalFormat and
' reads or writes the inherited backing field, so the override mainly attaches condition-3
' wording, categories and editors. Edits made in the grid flow through PropertyValueChanged, which
' re-applies attributes, refreshes the grid and pushes the object back to the owning
' fTableConditionalFormatting data grid. Cloning goes through the copy constructor, which runs
' InitializeMeFrom, SetContainers and CommonToUpdate in that order.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Linq.Expressions

''' <summary>
''' Reuses the base class's PropertyNameSorter, so the grid lists these properties in the order
''' defined for cTableConditionalFormat; this class declares no sorter of its own.
''' </summary>
<TypeConverter(GetType(cTableConditionalFormat.PropertyNameSorter))>
Public Class cTableConditionalFormat3
    Inherits cTableConditionalFormat

#Region "Private Constants"
    Private Const s_ClassVersion As Integer = 1
    ''' <summary>
    ''' These category strings are passed to cCategoryAttribute on the properties below, so the
    ''' condition inputs and the formatting choices appear as two separate groups; the whole string,
    ''' including the text after the backslash, is handed to cCategoryAttributeBase as category
    ''' data.
    ''' </summary>
    Private Const CategoryCondition As String = "Condition 3 Data\2"
    Private Const CategoryConditionFormat As String = "Formatting When Condition 3 Is Satisfied\1"
#End Region

#Region "constructors"
    'constructors
    Public Sub New()
        ' The parameterless constructor always initializes, by chaining to the Boolean constructor
        ' with True.
        Me.New(True)
    End Sub
    ''' <summary>
    ''' DoInitialize lets a caller build the object without running Initialize and fill it later;
    ''' the base part is built with False in both cases, and the Initialize call below is the step
    ''' that performs setup for this object.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub
    ''' <summary>
    ''' Builds the condition for a given column and conditional-format slot and keeps the form so
    ''' later edits can be pushed back to it; SetAttributes with an empty name then applies
    ''' attributes for all properties rather than a single one.
    ''' </summary>
    Public Sub New(ByVal column As cColumn, ByVal ConditionalFormatItemIndex As Integer, ByRef MyForm As fTableConditionalFormatting)
        MyBase.New(column, ConditionalFormatItemIndex, MyForm)
        Me.SetAttributes("")
    End Sub
    ''' <summary>
    ''' Copy constructor used by Clone: the state is copied first, then containers are set and the
    ''' common update runs, so both later steps see the copied values.
    ''' </summary>
    Public Sub New(ByVal value As cTableConditionalFormat3)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
    ''' <summary>
    ''' Returns a new cTableConditionalFormat3 built by the copy constructor, typed as cModelBase to
    ''' match the base signature.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Return New cTableConditionalFormat3(Me)
    End Function
    ''' <summary>
    ''' The base copies the shared condition and formatting fields; this class adds no fields of its
    ''' own, so the extra step is re-applying attributes for every property, which an empty property
    ''' name requests.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim DoDefault As Boolean = True
        If value IsNot Nothing Then
            Dim temp As cTableConditionalFormat3 = TryCast(value, cTableConditionalFormat3)
            If temp IsNot Nothing Then
                DoDefault = False
            End If
        End If
        Me.SetAttributes("")
    End Sub

    ''' <summary>
    ''' Adds nothing to the base, following the same override pattern as cTablePercentageFilter.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub


#End Region

#Region "Subs and Functions"
    ''' <summary>
    ''' Adds nothing to the base; any required items come from cTableConditionalFormat.
    ''' </summary>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region

#Region "Properties"
    'Properties
#Region "Condition 3 Data"

    ''' <summary>
    ''' The operator for condition 3, picked from a combo box through cComboBoxEditor and
    ''' cComboBoxConverter; the get and set pass straight through to the inherited m_Operation
    ''' field.
    ''' </summary>
    <Browsable(True),
      [ReadOnly](False),
      Editor(GetType(cComboBoxEditor), GetType(UITypeEditor)),
      cCategoryAttribute(CategoryCondition),
      cDescriptionAttribute("The operator used together with the value to define condition 3."),
      cDisplayNameAttribute("Operator"),
      cUnit(cDisplayUnit.eType.Text),
      TypeConverter(GetType(cComboBoxConverter))>
    Public Overrides Property Operation() As cTable.eTableOperation
        Get
            Return m_Operation
        End Get
        Set(ByVal value As cTable.eTableOperation)
            m_Operation = value
        End Set
    End Property

    ''' <summary>
    ''' The comparison value for the chosen operator, kept as text in the inherited m_Value1 field;
    ''' no parsing happens here.
    ''' </summary>
    <cUnit(cDisplayUnit.eType.Text),
    cCategoryAttribute(CategoryCondition),
    cDescriptionAttribute("The value used together with the operator to define condition 3."),
    cDisplayNameAttribute("Value"),
    Browsable(True), [ReadOnly](False)>
    Public Overrides Property Value1() As String
        Get
            Return m_Value1
        End Get
        Set(ByVal value As String)
            m_Value1 = value
        End Set
    End Property

    ''' <summary>
    ''' Per its description, the second value matters only for Between and Not Between; it is stored
    ''' as text in m_Value2 whatever operator is chosen.
    ''' </summary>
    <cUnit(cDisplayUnit.eType.Text),
    cCategoryAttribute(CategoryCondition),
    cDescriptionAttribute("The second value used together with the Between and Not Between operators to define condition 3."),
    cDisplayNameAttribute("Second Value"),
    Browsable(True), [ReadOnly](False)>
    Public Overrides Property Value2() As String
        Get
            Return m_Value2
        End Get
        Set(ByVal value As String)
            m_Value2 = value
        End Set
    End Property

#End Region  'Condition 3 Data

#Region "Formatting When Condition 3 Is Satisfied"
    ''' <summary>
    ''' The Yes/No flags in this group are Booleans shown through cYesNoTypeConverter; each change
    ''' flag pairs with a value, such as ChangeCellBackColor with CellBackColor, and the setters
    ''' store each one independently without linking them.
    ''' </summary>
    <TypeConverter(GetType(cYesNoTypeConverter)),
      cCategoryAttribute(CategoryConditionFormat),
      cDescriptionAttribute("This item is Yes if the cell background color is to be changed when condition 3 is satisfied."),
      cDisplayNameAttribute("Change Cell Background Color"),
      Browsable(True), [ReadOnly](False),
      cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property ChangeCellBackColor() As Boolean
        Get
            Return m_ChangeCellBackColor
        End Get
        Set(ByVal value As Boolean)
            m_ChangeCellBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Background color stored in the inherited m_CellBackColor; it is kept even while
    ''' ChangeCellBackColor is No.
    ''' </summary>
    <cUnit(cDisplayUnit.eType.Text),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("The background color for the cell if condition 3 is satisfied."),
    cDisplayNameAttribute("Cell Background Color"),
    Browsable(True), [ReadOnly](False)>
    Public Overrides Property CellBackColor() As System.Drawing.Color
        Get
            Return m_CellBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_CellBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with FontColor below in the same way ChangeCellBackColor pairs with CellBackColor.
    ''' </summary>
    <TypeConverter(GetType(cYesNoTypeConverter)),
      cCategoryAttribute(CategoryConditionFormat),
      cDescriptionAttribute("This item is Yes if the cell text color is to be changed when condition 3 is satisfied."),
      cDisplayNameAttribute("Change Cell Text Color"),
      Browsable(True), [ReadOnly](False),
      cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property ChangeFontColor() As Boolean
        Get
            Return m_ChangeFontColor
        End Get
        Set(ByVal value As Boolean)
            m_ChangeFontColor = value
        End Set
    End Property

    <cUnit(cDisplayUnit.eType.Text),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("The text color for the cell if condition 3 is satisfied."),
    cDisplayNameAttribute("Cell Text Color"),
    Browsable(True), [ReadOnly](False)>
    Public Overrides Property FontColor() As System.Drawing.Color
        Get
            Return m_FontColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_FontColor = value
        End Set
    End Property

    ''' <summary>
    ''' FontBold, FontItalic, FontUnderline and FontStrikeOut are separate flags, so any combination
    ''' can be set for condition 3.
    ''' </summary>
    <TypeConverter(GetType(cYesNoTypeConverter)),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("This item is Yes if the cell text font is to be set bold when condition 3 is satisfied."),
    cDisplayNameAttribute("Set Text Bold"),
    Browsable(True), [ReadOnly](False),
    cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property FontBold() As Boolean
        Get
            Return m_FontBold
        End Get
        Set(ByVal value As Boolean)
            m_FontBold = value
        End Set
    End Property

    <TypeConverter(GetType(cYesNoTypeConverter)),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("This item is Yes if the cell text font is to be set italic when condition 3 is satisfied."),
    cDisplayNameAttribute("Set Text Italic"),
    Browsable(True), [ReadOnly](False),
    cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property FontItalic() As Boolean
        Get
            Return m_FontItalic
        End Get
        Set(ByVal value As Boolean)
            m_FontItalic = value
        End Set
    End Property

    <TypeConverter(GetType(cYesNoTypeConverter)),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("This item is Yes if the cell text is to be underlined when condition 3 is satisfied."),
    cDisplayNameAttribute("Underline Text"),
    Browsable(True), [ReadOnly](False),
    cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property FontUnderline() As Boolean
        Get
            Return m_FontUnderline
        End Get
        Set(ByVal value As Boolean)
            m_FontUnderline = value
        End Set
    End Property

    <TypeConverter(GetType(cYesNoTypeConverter)),
    cCategoryAttribute(CategoryConditionFormat),
    cDescriptionAttribute("This item is Yes if the cell text is to have a line drawn through it when condition 3 is satisfied."),
    cDisplayNameAttribute("Strikeout Text"),
    Browsable(True), [ReadOnly](False),
    cUnit(cDisplayUnit.eType.Text)>
    Public Overrides Property FontStrikeOut() As Boolean
        Get
            Return m_FontStrikeOut
        End Get
        Set(ByVal value As Boolean)
            m_FontStrikeOut = value
        End Set
    End Property

#End Region  'Formatting When Condition 3 Is Satisfied

#End Region  'Properties

#Region "File Management"

    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        Throw New cException(cException.eType.NotImplemented)

    End Sub

    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        Throw New cException(cException.eType.NotImplemented)

    End Sub

#End Region

#Region "Update When Variables Change"
    ''' <summary>
    ''' Order matters here: the base handles the change first, then attributes are re-applied for
    ''' the changed property so the refreshed grid shows any new visibility or read-only state, and
    ''' only after that is the form's data grid updated from this object.
    ''' </summary>
    Public Overrides Sub PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        'the property value changed
        MyBase.PropertyValueChanged(sender, e)
        ' The descriptor's Name is the code property name, not the text set by
        ' cDisplayNameAttribute, which is what SetAttributes expects.
        Me.SetAttributes(e.ChangedItem.PropertyDescriptor.Name)
        Me.BoundPropertyGrid.Refresh()
        Me.m_Form.UpdateDataGridFromPropertyGrid(Me)
    End Sub

#Region "Units and Attributes"

    ''' <summary>
    ''' Adds no rules of its own; any attribute handling for condition 3 comes from
    ''' cTableConditionalFormat.
    ''' </summary>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        'set attributes applies visibility and other variables to member variables
        'Normally just calls setupnewunit for each property if it has a variable unit
        MyBase.SetAttributes(PropertyName, setAttributesFor)

    End Sub


    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName)
        'this is called by BOTH cUnit and SetUnitAttributes when the variables are changed
        'need to ensure things in cUnit are processed as well
    End Sub

#Region "Convert to and from text--updates to use combo boxes etc"

    ''' <summary>
    ''' Conversion to display text is left entirely to the base, as is ConvertFrom below.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0) As Object
        Dim value As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        Return value
    End Function

    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0, Optional ByVal MyEnumType As Type = Nothing) As Object
        Dim value2 As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
        Return value2
    End Function
    ''' <summary>
    ''' Combo box lists, such as the operator choices behind cComboBoxEditor, come from the base.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub
#End Region  'Convert to and from text--updates to use combo boxes etc

#End Region  'Units and Attributes

#End Region   'Update Value Changes

#Region "Property Names Sorter Class to Sort Properties in Custom Order in PropertyGrid"

    ''' <summary>
    ''' Attribute variant that reports cTableConditionalFormat3 through MyType, so the base
    ''' attribute class can associate its text with this class.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTableConditionalFormat3)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as cDescriptionAttribute, for the category strings declared at the top of the
    ''' class.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTableConditionalFormat3)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern again, carrying the grid display names used on the properties above.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTableConditionalFormat3)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Same pattern for user-table settings; the arguments go straight to cUserTableAttributeBase.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String,
                       ByVal ShowField As Boolean,
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTableConditionalFormat3)
            End Get
        End Property
    End Class
#End Region

End Class
