' Holds one percentage filter for a table: the column to filter, the filter type and the percent,
' plus the cTable whose columns feed the column drop-down. In a PropertyGrid the three properties
' appear in the fixed order set by PropertyNameSorter, and the Percent row is shown or hidden by
' SetAttributes according to whether the filter type is None; PropertyValueChanged re-runs that
' rule when the type changes. The column list in GetDescriptionList is read from m_Table, so the
' table must be supplied through the constructor or SetTable before the grid asks for it.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports QuickAnalysis
Imports System.Linq.Expressions

''' <summary>
''' Links the PropertyGrid to the nested PropertyNameSorter, which fixes the display order of the
''' three properties.
''' </summary>
<TypeConverter(GetType(cTablePercentageFilter.PropertyNameSorter))>
Public Class cTablePercentageFilter
    Inherits cModelBase
#Region "Fields"

    Private Const s_ClassVersion As Integer = 1

#Region "Data Values"

    ''' <summary>
    ''' Column name matched against the cColumn.Name values that GetDescriptionList offers; the
    ''' property description states the column is expected to be numeric.
    ''' </summary>
    Private m_ColumnName As String
    Private m_PercentageFilterType As eTablePercentageFilterType
    ''' <summary>
    ''' Percent of rows, bounded to 0 through 100 by the cUnit attribute on Percent; defaults to 10.
    ''' </summary>
    Private m_Percent As Double
#End Region

    ''' <summary>
    ''' The table is read only by GetDescriptionList to list column names; it is set by the main
    ''' constructor, InitializeMeFrom or SetTable.
    ''' </summary>
    Private m_Table As cTable

#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' DoInitialize lets a caller skip Initialize and fill the object later, as the copy
    ''' constructor does through InitializeMeFrom.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Initialize runs before the fields are assigned, so the supplied values replace whatever
    ''' defaults it sets; with no optional arguments the filter type is None and Percent is 10.
    ''' </summary>
    Public Sub New(ByVal ColumnName As String,
                   myTable As cTable,
                   Optional ByVal PercentageFilterType As eTablePercentageFilterType = eTablePercentageFilterType.None,
                   Optional ByVal Percent As Double = 10)
        MyBase.New(False)
        Me.Initialize()
        m_ColumnName = ColumnName
        m_PercentageFilterType = PercentageFilterType
        m_Percent = Percent
        m_Table = myTable
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone: values are copied first, then containers are set and the
    ''' common update runs on the copied state.
    ''' </summary>
    Public Sub New(ByVal value As cTablePercentageFilter)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cTablePercentageFilter(Me)
    End Function

    ''' <summary>
    ''' When value is another cTablePercentageFilter its four fields, the table included, are
    ''' copied; for Nothing or any other type the defaults apply: empty column name, None, 10
    ''' percent and no table.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim DoDefault As Boolean = True
        If value IsNot Nothing Then
            Dim temp As cTablePercentageFilter = TryCast(value, cTablePercentageFilter)
            If temp IsNot Nothing Then
                'Data Values
                DoDefault = False
                m_ColumnName = temp.m_ColumnName
                m_PercentageFilterType = temp.m_PercentageFilterType
                m_Percent = temp.m_Percent
                m_Table = temp.m_Table
            End If
        End If
        If DoDefault Then
            'Data Values
            m_ColumnName = ""
            m_PercentageFilterType = eTablePercentageFilterType.None
            m_Percent = 10
            m_Table = Nothing
        End If
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub


#End Region

#Region "Subs and Functions"
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region

#Region "Properties"
    'Properties

    <Browsable(True),
      [ReadOnly](False),
      cDescriptionAttribute("The column to which the percentage filter is applied.  Note that the column must be a numeric column, not a text column."),
      cCategoryAttribute(CategoryColumnName),
      cDisplayNameAttribute("Column To Filter"),
      cUnit(cDisplayUnit.eType.Text),
      Editor(GetType(cComboBoxEditor), GetType(UITypeEditor)),
      TypeConverter(GetType(cComboBoxConverter))>
    Property ColumnName() As String
        Get
            Return m_ColumnName
        End Get
        Set(ByVal value As String)
            m_ColumnName = value
        End Set
    End Property
    ''' <summary>
    ''' Returning False makes the PropertyGrid treat the value as unchanged from its default, so it
    ''' is drawn in normal rather than bold text; the other two ShouldSerialize functions do the
    ''' same.
    ''' </summary>
    Private Function ShouldSerializeColumnName() As Boolean
        Return False  'false applies, true doesn't
    End Function

    ''' <summary>
    ''' Shown through cEnumTypeConverter; a change to this property is the one that makes
    ''' PropertyValueChanged re-run SetAttributes.
    ''' </summary>
    <Browsable(True),
     [ReadOnly](False),
      cDescriptionAttribute("The percentage filter type applied to the specified column."),
      cCategoryAttribute(CategoryPercentageFilterData),
      cDisplayNameAttribute("Filter Type"),
      cUnit(cDisplayUnit.eType.Text),
      TypeConverter(GetType(cEnumTypeConverter))>
    Property PercentageFilterType() As eTablePercentageFilterType
        Get
            Return m_PercentageFilterType
        End Get
        Set(ByVal value As eTablePercentageFilterType)
            m_PercentageFilterType = value
        End Set
    End Property
    Private Function ShouldSerializePercentageFilterType() As Boolean
        Return False  'false applies, true doesn't
    End Function

    ''' <summary>
    ''' The cUnit attribute declares a unitless percent bounded to 0 through 100 and
    ''' cCalculatorEditor supplies the editing UI; the setter itself stores the Double as given.
    ''' </summary>
    <Browsable(True),
     [ReadOnly](False),
     cDescriptionAttribute("The percentage of the total number of rows in the table that is displayed."),
     cCategoryAttribute(CategoryPercentageFilterData),
     cDisplayNameAttribute("Percent (between 0 and 100)"),
     cUnit(cDisplayUnit.eType.UnitlessPercent, cUnitAttribute.eCheckMin.CanNotBeLessThan, cUnitAttribute.eCheckMax.CanNotBeGreaterThan, 0, 100),
      Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)),
     TypeConverter(GetType(cGlobalConverter))>
    Public Property Percent() As Double
        Get
            Return m_Percent
        End Get
        Set(ByVal value As Double)
            m_Percent = value
        End Set
    End Property
    Private Function ShouldSerializePercent() As Boolean
        Return False
    End Function  'false applies, true doesn't

#End Region   'Properties

#Region "Update Value Changes"
    ''' <summary>
    ''' Only a change to PercentageFilterType can alter another property's visibility, so attributes
    ''' are re-applied and the grid refreshed only in that case, and the refresh is skipped when no
    ''' grid is bound.
    ''' </summary>
    Public Overrides Sub PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        'the property value changed
        MyBase.PropertyValueChanged(sender, e)
        Dim PropertyName As String = e.ChangedItem.PropertyDescriptor.Name
        ' The property is identified through a lambda rather than a string literal.
        If Me.ContainsProperty(Of cTablePercentageFilter, eTablePercentageFilterType)(PropertyName, Function(obj) obj.PercentageFilterType) Then
            Me.SetAttributes(PropertyName)
            If Me.BoundPropertyGrid IsNot Nothing Then Me.BoundPropertyGrid.Refresh()
        End If
    End Sub

#Region "Units and Attributes"

    ''' <summary>
    ''' An empty name means all properties are being set up, so the Percent rule runs both on a full
    ''' setup and when the type changes. Example: with the type None, ShowText is False and Percent
    ''' is hidden; after switching to TopPercent, ShowText is True and Percent is shown again.
    ''' </summary>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        'set attributes applies visibility and other variables to member variables
        'Normally just calls setupnewunit for each property if it has a variable unit
        MyBase.SetAttributes(PropertyName, setAttributesFor)
        If PropertyName = "" Or
            Me.ContainsProperty(Of cTablePercentageFilter, eTablePercentageFilterType)(PropertyName, Function(obj) obj.PercentageFilterType) Then
            Dim ShowText As Boolean = (Not m_PercentageFilterType = eTablePercentageFilterType.None)
            Me.ModifyAttributeBrowsable(Of cTablePercentageFilter, Double)(Function(obj) obj.Percent, ShowText)
        End If 'property name = blank or PercentageFilterType
    End Sub
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName)
        'this is called by BOTH cUnit and SetUnitAttributes when the variables are changed
        'need to ensure things in cUnit are processed as well
    End Sub

#Region "Convert to and from text--updates to use combo boxes etc"
    ''' <summary>
    ''' For ColumnName the raw value is returned so the column name passes through unchanged; the
    ''' base still runs for every property, but its result is used only for the others.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0) As Object
        Dim value As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        If Me.ContainsProperty(Of cTablePercentageFilter, String)(PropertyName, Function(obj) obj.ColumnName) Then
            Return PropertyValue
        End If
        Return value
    End Function

    ''' <summary>
    ''' Mirrors ConvertTo: text entered for ColumnName is kept as is rather than converted.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0, Optional ByVal MyEnumType As Type = Nothing) As Object
        Dim value2 As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
        If Me.ContainsProperty(Of cTablePercentageFilter, String)(PropertyName, Function(obj) obj.ColumnName) Then
            Return Value
        End If
        Return value2
    End Function

    ''' <summary>
    ''' The base fills the list first; for ColumnName it is replaced by the names of m_Table's
    ''' columns in collection order, which needs m_Table to be set.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
        If Me.ContainsProperty(Of cTablePercentageFilter, String)(PropertyName, Function(obj) obj.ColumnName) Then
            Dim i As Integer = -1
            Dim temp As cColumn
            ' The array is sized from Count before the loop; if the loop visits fewer columns, the
            ' check below trims it to the entries filled. Example: three columns give indexes 0 to
            ' 2, i ends at 2 and no trim occurs.
            ReDim DescriptionList(m_Table.ColumnCollection.Count - 1)
            For Each temp In m_Table.ColumnCollection
                i += 1
                DescriptionList(i) = temp.Name
            Next
            If Not i = m_Table.ColumnCollection.Count - 1 Then
                ReDim Preserve DescriptionList(i)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Supplies the table after construction, for example to a filter made with the parameterless
    ''' constructor, so the column list can be built.
    ''' </summary>
    Public Sub SetTable(myTable As cTable)
        m_Table = myTable
    End Sub
#End Region  'Convert to and from text--updates to use combo boxes etc

#End Region  'Units and Attributes

#End Region   'Update Value Changes

#Region "Enums"
    ''' <summary>
    ''' None (0) is the value that hides Percent in SetAttributes; each member's display text is
    ''' attached through this class's cDescriptionAttribute.
    ''' </summary>
    Public Enum eTablePercentageFilterType
        <cDescriptionAttribute("None")> None = 0
        <cDescriptionAttribute("Top Percent")> TopPercent = 1
        <cDescriptionAttribute("Bottom Percent")> BottomPercent = 2
        <cDescriptionAttribute("Top and Bottom Percent")> TopAndBottomPercent = 3
        <cDescriptionAttribute("Top Absolute Percent")> TopAbsolutePercent = 4
    End Enum
#End Region

#Region "Property Names Sorter Class to Sort Properties in Custom Order in PropertyGrid"
    ''' <summary>
    ''' Category names used on the properties above; ColumnName sits in its own group, apart from
    ''' the filter type and percent.
    ''' </summary>
    Private Const CategoryColumnName As String = "Column Name\2"
    Private Const CategoryPercentageFilterData As String = "Percentage Filter Data\1"
    ''' <summary>
    ''' Orders the grid as ColumnName, PercentageFilterType, then Percent, naming each property
    ''' through a lambda rather than a string.
    ''' </summary>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
        ''' <summary>
        ''' Creates a new group sorter, and sets the sort order
        ''' </summary>
        Public Sub New()
            'Sets the sort order
            Me.SortOrder = New String() {GetPropertyName(Of cTablePercentageFilter, String)(Function(obj) obj.ColumnName),
                                        GetPropertyName(Of cTablePercentageFilter, eTablePercentageFilterType)(Function(obj) obj.PercentageFilterType),
                                        GetPropertyName(Of cTablePercentageFilter, Double)(Function(obj) obj.Percent)
                                        }
        End Sub
    End Class
    ''' <summary>
    ''' Attribute variant whose MyType reports cTablePercentageFilter to the base class, so its
    ''' description text is tied to this class.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTablePercentageFilter)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as cDescriptionAttribute, carrying the two category constants above.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTablePercentageFilter)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern again, for the display names shown in the grid.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cTablePercentageFilter)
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
                Return GetType(cTablePercentageFilter)
            End Get
        End Property
    End Class
#End Region

End Class
