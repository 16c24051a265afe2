Imports ZENLELIX.ZenvoTia.cDisplayUnit
Imports ZENLELIX.ZenvoTia.Extensions
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Linq.Expressions
''' <summary>
''' A table for displaying or editing properties for a single cModelNamedBase object or readonly properties for a cBaseCollection objects
''' </summary>
''' <remarks>If a table is created for a specific type of object, subCollections within that object are assumed to have "New" and "Delete" type buttons in the UI.  A table contains the tagName of the type of class that it applies to as well as 0 or more tagNames of a subCollection in that class.  If no subObject name and place are declared, tables are also assumed to have "Add" and "Delete" type buttons in the UI.</remarks>
Public MustInherit Class cTable
    Inherits cModelBase

    ''' <summary>
    ''' Member values follow declaration order, starting at None = 0, so inserting or reordering
    ''' members changes their numbers. The descriptions are the operator texts shown to the user.
    ''' </summary>
    Public Enum eTableOperation
        <cTable.cDescription("None")> None
        <cTable.cDescription("=")> Equal
        <cTable.cDescription("<>")> NotEqual
        <cTable.cDescription(">")> GreaterThan
        <cTable.cDescription("<")> LessThan
        <cTable.cDescription(">=")> GreaterThanOrEqualTo
        <cTable.cDescription("<=")> LessThanOrEqualTo
        <cTable.cDescription("Like")> IsLike
        <cTable.cDescription("Null")> Null
        <cTable.cDescription("Between")> Between
        <cTable.cDescription("Not Like")> NotLike
        <cTable.cDescription("Not Null")> NotNull
        <cTable.cDescription("Not Between")> NotBetween
    End Enum

    ''' <summary>
    ''' Member values follow declaration order, starting at Never = 0, which is also the field
    ''' default for m_EditableType.
    ''' </summary>
    Public Enum eEditable
        <cTable.cDescription("Never")> Never
        <cTable.cDescription("Always")> Always
        <cTable.cDescription("When Model is Unlocked")> WhenModelUnlocked
    End Enum

    ''' <summary>
    ''' This can be used by the GetText method elsewhere in application.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const InheritedText As String = "Inherited"

    ''' <summary>
    '''This can be used to strip the beginning of the namespace of the class when creating a table or sql string for a table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RootNameSpaceText As String = "ZENLELIX."

    ''' <summary>
    ''' This is for User Defined Tables, which start with this name and then are given a number.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const UserTableDefaultName As String = "---UserTable---"

    ''' <summary>
    '''This class version should be incremented when variables are added to it.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' The DataTable that this cTable fills.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_DataTable As cDataTable

    ''' <summary>
    '''The columns for this table.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ColumnCollection As cColumnCollection

    ''' <summary>
    ''' The table name.  This should be unique within the database/available table collection.
    ''' </summary>
    ''' <remarks>If you change this name, make sure that all references in FormTable and cColumn have also been changed</remarks>
    Private m_TableName As String

    ''' <summary>
    ''' The property name in the Model that is used to fill this table.  For Tables that start with I/O (Table.TableFillsDataObject == True), this is the property name of the IBaseCollection containing the objects that fill the table.  For other Tables, this is the property name of the upper level object that contains properties that display in the table's columns.  These properties can also be in objects or collections of objects down from the upper one.<example>e.g., DataObjectPropertyName can be Story, ColumnProperty can be Story.Below.Drift where there story object has the Drift property.</example>  In some cases this can be an empty string, "", when the datatable can hold information for all objects.  <example> A good example is 2D Sections. This can be a column in many places; so the DataObjectPropertyName is an empty string and the ColumnProperty contains Model.Aliases.Sections[name].</example>
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_DataObjectPropertyName As String

    ''' <summary>
    ''' This is a ck that says whether this table next to an Input/Output Section (e.g. JT/RB spring stiffness input) fills the DataObject object (or collection of objects, Not this table's collection) with default, read from file, or imported data, OR the table reads data from the DataObject object (or collection of objects) and shows it in the table.  This is only True when HideInputOutputTables is False.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TableFillsDataObject As Boolean

    ''' <summary>
    ''' The property name in the Model that is used to fill this table.  For Tables that start with I/O (Table.TableFillsDataObject == True), this is the property name of the IBaseCollection containing the objects that fill the table.  For other Tables, this is the property name of the upper level object that contains properties that display in the table's columns.  These properties can also be in objects or collections of objects down from the upper one. (e.g., DataObjectPropertyName can be Story, ColumnProperty can be Story.Below.Drift where there story object has the Drift property)
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_DataObjectSubCollectionPropertyName As String

    ''' <summary>
    ''' Type of object that should be created when a tree node or table row is added to this table.  It should only be declared for cTables in which the user can add items to collections.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_NewObjectType As Type

    ''' <summary>
    ''' Variable that tells whether the TableName of this cTable is editable.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_EditableType As eEditable

    ''' <summary>
    ''' Determines whether the user can delete records from the Table.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_OKToDeleteRecords As Boolean

    ''' <summary>
    ''' Variable that tells whether to use cFilter to filter this cTable.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UseFilterHelper As Boolean

    ''' <summary>
    ''' String used to filter this table, if UseFilterHelper is False.  Also used if FilterAllTables Is True, and the TableName Is "All Tables"
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FilterString As String

    ''' <summary>
    ''' String used to sort this table.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SortString As String

    ''' <summary>
    ''' Says whether text that contains valid units exists anywhere in this table.  If it does, the table writing routine has to add a row under the field names just to add the units text.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UnitsTextExistsAnywhereInTable As Boolean

    ''' <summary>
    ''' An object that handles filtering by percentile for this table.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PercentageFilter As cTablePercentageFilter = New cTablePercentageFilter

    ''' <summary>
    ''' Determines whether this table has any conditional format defined.  This is checked when going from Excel to NmmC to keep from having to interrogate Columns when there is no condition format.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ConditionalFormatExists As Boolean

    ''' <summary>
    ''' Only used for user defined Tables.  Determines whether or not to show all objects or selected objects only.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShowSelectedOnly As Boolean

    ''' <summary>
    ''' This is used by the FormTable Shared Sub SetColumnsForUserTable to create Columns.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UserTableItemCollection As cUserTableItemCollection

    ''' <summary>
    ''' This is used by the FormTable Shared Sub FormTable.  It is the object collection for the Table in the program that ultimately calls this constructor.  It is used in UpdateSelf (cColumn) when m_Calculator is True (the only time that Table is not a copy)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TableSourceCollection As cModelBase

    ''' <summary>
    ''' Flag used by the Unit tests to test Table.ReadSelf and Table.WriteSelf.  These call SetColumns and SetColumnsForUserTable (in FormTable) which can sometimes reset data read in from a file.  if Skipset columns == True, then these routines are skipped in ReadSelf and WriteSelf so that the read in data can be tested before it is reset.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared SkipSetColumns As Boolean = False

    ''' <summary>
    '''We can add attributes to TableName class so that we can have one for each class in a namespace ZENLELIX.ZENLELIXObjectName
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        ''' <summary>
        '''
        ''' </summary>
        ''' <param name="Description"></param>
        ''' <remarks></remarks>
        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        '''
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                ' Reports cTable as the type these descriptions belong to.
                Return GetType(cTable)
            End Get
        End Property
    End Class

    ''' <summary>
    '''
    ''' </summary>
    ''' <param name="dataObjectPropertyName"></param>
    ''' <param name="tableFillsDataObject"></param>
    ''' <remarks></remarks>
    Public Sub New(dataObjectPropertyName As String, tableFillsDataObject As Boolean)
        ' DoInitialize defaults to True.
        Me.New(dataObjectPropertyName, tableFillsDataObject, True)
    End Sub

    ''' <summary>
    '''
    ''' </summary>
    ''' <param name="dataObjectPropertyName">The property name in the Model that is used to fill this table. For Tables that start with I/O (Table.TableFillsDataObject == True), this is The property name of the IC base collection containing the objects that fill the table. For other Tables, this is the property name Of the Upper level object that contains properties that display in the table's columns.  These properties can also be in objects Or collections of objects down from the upper one.(e.g. DataObjectPropertyName can be Story, ColumnProperty can be Story.Below.Drift where there Story object has the Drift property.) In some cases this can be an empty string, "", when the datatable can hold information for all objects. A good example Is 2D Sections. This can be a column In many places; so the DataObjectPropertyName is an empty string And the ColumnProperty contains Model.Aliases.Sections(name).</param>
    ''' <param name="tableFillsDataObject">This Is a check that says whether this table Next To an Input/Output Section (e.g. JT/RB spring stiffness input) fills the DataObject object (Or collection of objects, Not this table's collection) with default, me from file, Or imported data,Or the table reads data from the DataObject object (Or collection of objects) And shows it in the table.  This Is only True when HideInputOutputTables Is False.</param>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(dataObjectPropertyName As String, tableFillsDataObject As Boolean, DoInitialize As Boolean)
        MyBase.New(False)

        Dim MyTypeInfo As System.Type = Me.GetType

        ' The table name comes from the first DisplayNameAttribute on the concrete type. It is
        ' translated with the type's full name as context.
        For Each key In MyTypeInfo.GetCustomAttributes(False)
            Dim attr As Attribute = DirectCast(key, Attribute)

            Dim xDisplayName As System.ComponentModel.DisplayNameAttribute = TryCast(attr, System.ComponentModel.DisplayNameAttribute)
            If xDisplayName IsNot Nothing Then
                Me.m_TableName = cI18N.GT(xDisplayName.DisplayName, MyTypeInfo.FullName)
                Exit For
            End If
        Next

        ' A type without DisplayName leaves m_TableName as Nothing. VB compares Nothing equal to
        ' "", so that case also throws.
        If Me.m_TableName = "" Then
            Throw New cException(cException.eType.NotImplemented, "Table name is not implemented")
        End If

        ' An empty property name leaves m_DataObjectPropertyName unset. InitializeMeFrom does not
        ' assign it for a new table, so it stays Nothing.
        If Not dataObjectPropertyName = "" Then
            m_DataObjectPropertyName = dataObjectPropertyName
        End If

        m_TableFillsDataObject = tableFillsDataObject

        If Not IsValidTableName(Me.m_TableName) Then
            Dim strMessage As String = "Table name length should be >0 and <=64. No non-alphanumeric characters allowed except for -:" & " " & Me.m_TableName
            ' Only non-release builds throw. Release builds show the message and keep the table
            ' with the invalid name.
            If Not xGlobal.ProgramForRelease Then
                Throw New cException(cException.eType.IllegalArgument, strMessage)
            Else
                cPgmMsgBox.Display(strMessage, MsgBoxStyle.Exclamation, "", False)
            End If
        End If
        ' With DoInitialize False, Initialize is not called here and the caller must call it.
        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Initializes the cTable object
    ''' </summary>
    ''' <param name="value">An object to use to initialize the values</param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim blnSetNewValues As Boolean = True

        If value IsNot Nothing Then
            Dim myTable As cTable = TryCast(value, cTable)
            If myTable IsNot Nothing Then
                blnSetNewValues = False
                ' The DataTable and the column and percentage filter collections are copied.
                ' UserTableItemCollection and TableSourceCollection are assigned, not copied, so
                ' the copy shares those instances.
                m_DataTable = myTable.m_DataTable.CopyExtended
                m_ColumnCollection = myTable.m_ColumnCollection
                If m_ColumnCollection IsNot Nothing Then
                    m_ColumnCollection = New cColumnCollection(m_ColumnCollection)
                End If
                m_TableName = myTable.m_TableName
                m_DataObjectPropertyName = myTable.m_DataObjectPropertyName
                m_TableFillsDataObject = myTable.m_TableFillsDataObject
                m_DataObjectSubCollectionPropertyName = myTable.m_DataObjectSubCollectionPropertyName
                m_NewObjectType = myTable.m_NewObjectType
                m_EditableType = myTable.m_EditableType
                m_OKToDeleteRecords = myTable.m_OKToDeleteRecords
                m_UseFilterHelper = myTable.m_UseFilterHelper
                m_FilterString = myTable.m_FilterString
                m_SortString = myTable.m_SortString
                m_UnitsTextExistsAnywhereInTable = myTable.m_UnitsTextExistsAnywhereInTable
                m_PercentageFilter = myTable.m_PercentageFilter
                If m_PercentageFilter IsNot Nothing Then
                    m_PercentageFilter = New cTablePercentageFilter(m_PercentageFilter)
                End If
                m_ConditionalFormatExists = myTable.m_ConditionalFormatExists
                m_ShowSelectedOnly = myTable.m_ShowSelectedOnly
                m_UserTableItemCollection = myTable.m_UserTableItemCollection
                m_TableSourceCollection = myTable.m_TableSourceCollection

            End If
        End If

        If blnSetNewValues Then
            m_DataTable = New cDataTable
            ' This stores a back reference so code that holds only the DataTable can reach its
            ' cTable.
            m_DataTable.ExtendedProperties.Add("TableData", Me)
            ' m_TableName must already be set here; the constructor sets it before calling
            ' Initialize.
            m_DataTable.TableName = m_TableName
            m_ColumnCollection = New cColumnCollection
            m_DataObjectSubCollectionPropertyName = ""
            ' m_TableName, m_DataObjectPropertyName, m_TableFillsDataObject, m_EditableType and
            ' m_UserTableItemCollection are not reset here. They keep their values from the
            ' constructor or their field defaults.
            m_NewObjectType = Nothing
            m_OKToDeleteRecords = False
            m_UseFilterHelper = True
            m_FilterString = ""
            m_SortString = ""
            m_UnitsTextExistsAnywhereInTable = False
            m_PercentageFilter = New cTablePercentageFilter
            m_ConditionalFormatExists = False
            m_ShowSelectedOnly = False
            m_TableSourceCollection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' All collection object containers and NamedBase Object containers in this class and all inheriting classes should be set this way.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()

        ' Only these two children are registered here; the user table item collection gets its
        ' container in its property setter.
        Me.SetContainerToMe(Of cColumnCollection)(m_ColumnCollection)
        Me.SetContainerToMe(Of cTablePercentageFilter)(m_PercentageFilter)
    End Sub

    ''' <summary>
    ''' Fills the required items of this object.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>
    ''' Abstract method to create the columns for this Table. Each inheriting Table class should have its own version of this method.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub SetColumns()

    ''' <summary>
    ''' Used for Open file from Excel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <cOutsideReference()> _
    Public ReadOnly Property DataSource() As cModelBase
        Get
            ' A property value that is not a cModelBase comes back as Nothing, which CanBeFilled
            ' treats as not fillable.
            Return TryCast(cReflectionHelper.GetPropertyValue(Model, DataObjectPropertyName), cModelBase) 'This gets either the collection (if m_TableFillsDataObject = True) or just the item (if m_TableFillsDataObject = False).
        End Get
    End Property

    ''' <summary>
    ''' The DataTable that this cTable fills.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataTable() As cDataTable
        Get
            Return Me.m_DataTable
        End Get
        Set(value As cDataTable)
            m_DataTable = value
        End Set
    End Property

    ''' <summary>
    '''The columns of the table. (Read only)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ColumnCollection() As cColumnCollection
        Get
            Return m_ColumnCollection
        End Get
    End Property

    ''' <summary>
    '''The tagName of the table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TableName() As String
        Get
            ' The getter returns the translated name, but the setter stores the value as given and
            ' also renames the DataTable. Reading and then writing back therefore stores the
            ' translated text.
            Return GetTranslation(Me.m_TableName)
        End Get
        Set(value As String)
            m_TableName = value
            ' m_DataTable must exist before this setter is used.
            m_DataTable.TableName = value
        End Set
    End Property

    ''' <summary>
    ''' The property name in the Model that is used to fill this table.  For Tables that start with I/O (Table.TableFillsDataObject == True), this is the property name of the IBaseCollection containing the objects that fill the table.  For other Tables, this is the property name of the upper level object that contains properties that display in the table's columns.  These properties can also be in objects or collections of objects down from the upper one. (e.g., DataObjectPropertyName can be Story, ColumnProperty can be Story.Below.Drift where there story object has the Drift property)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataObjectPropertyName() As String
        Get
            Return Me.m_DataObjectPropertyName
        End Get
    End Property

    ''' <summary>
    ''' This is a check that says whether this table Next To an Input/Output Section (e.g. JT/RB spring stiffness input) fills the DataObject object (Or collection of objects, Not this table's collection) with default, me from file, Or imported data,Or the table reads data from the DataObject object (Or collection of objects) And shows it in the table.  This Is only True when HideInputOutputTables Is False.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TableFillsDataObject() As Boolean
        Get
            Return Me.m_TableFillsDataObject
        End Get
    End Property

    ''' <summary>
    ''' The property name in the Model that is used to fill this table.  For Tables that start with I/O (Table.TableFillsDataObject == True), this is the property name of the IBaseCollection containing the objects that fill the table.  For other Tables, this is the property name of the upper level object that contains properties that display in the table's columns.  These properties can also be in objects or collections of objects down from the upper one. (e.g., DataObjectPropertyName can be Story, ColumnProperty can be Story.Below.Drift where there story object has the Drift property)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataObjectSubCollectionPropertyName() As String
        Get
            Return m_DataObjectSubCollectionPropertyName
        End Get
    End Property

    ''' <summary>
    '''
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NewObjectType() As Type
        Get
            Return m_NewObjectType
        End Get
    End Property

    ''' <summary>
    ''' Variable that tells whether the TableName of this cTable is editable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Set to false in all cases except user defined tables</remarks>
    Public Property EditableType() As eEditable
        Get
            Return m_EditableType
        End Get
        Set(value As eEditable)
            m_EditableType = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the user can delete records from the Table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OKToDeleteRecords() As Boolean
        Get
            Return m_OKToDeleteRecords
        End Get
        Set(value As Boolean)
            m_OKToDeleteRecords = value
        End Set
    End Property

    ''' <summary>
    ''' Variable that tells whether to use cFilter to filter this cTable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UseFilterHelper() As Boolean
        Get
            Return m_UseFilterHelper
        End Get
        Set(value As Boolean)
            m_UseFilterHelper = value
        End Set
    End Property

    ''' <summary>
    ''' String used to filter this table if UseFilterHelper is false.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FilterString() As String
        Get
            Return m_FilterString
        End Get
        Set(value As String)
            m_FilterString = value
        End Set
    End Property

    ''' <summary>
    ''' String used to sort this table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortString() As String
        Get
            Return m_SortString
        End Get
        Set(value As String)
            m_SortString = value
        End Set
    End Property

    ''' <summary>
    ''' Says whether text that contains valid units exists anywhere in this table.  If it does, the table writing routine has to add a row under the field names just to add the units text.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UnitsTextExistsAnywhereInTable() As Boolean
        Get
            Return m_UnitsTextExistsAnywhereInTable
        End Get
        Set(value As Boolean)
            m_UnitsTextExistsAnywhereInTable = value
        End Set
    End Property

    ''' <summary>
    ''' Percentage Filter used to filter the Table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercentageFilter() As cTablePercentageFilter
        Get
            Return Me.m_PercentageFilter
        End Get
    End Property

    ''' <summary>
    ''' Determines whether this table has any conditional format defined.  This is checked when going from Excel to NmmC to keep from having to interrogate Columns when there is no condition format.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConditionalFormatExists() As Boolean
        Get
            Return Me.m_ConditionalFormatExists
        End Get
        Set(value As Boolean)
            Me.m_ConditionalFormatExists = value
        End Set
    End Property

    ''' <summary>
    ''' Only used for user defined Tables.  Determines whether or not to show all objects or selected objects only.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowSelectedOnly() As Boolean
        Get
            Return Me.m_ShowSelectedOnly
        End Get
        Set(value As Boolean)
            Me.m_ShowSelectedOnly = value
        End Set
    End Property

    ''' <summary>
    ''' This is used by the FormTable Shared Sub SetColumnsForUserTable to create Columns.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserTableItemCollection() As cUserTableItemCollection
        Get
            Return Me.m_UserTableItemCollection
        End Get
        Set(value As cUserTableItemCollection)
            Me.m_UserTableItemCollection = value
            If Me.m_UserTableItemCollection IsNot Nothing Then
                Me.m_UserTableItemCollection.Container = Me
            End If
        End Set
    End Property

    ''' <summary>
    '''
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Column(ByVal name As String) As cColumn
        Get
            ' A missing name throws instead of returning Nothing, so check
            ' ColumnCollection.Contains first when the name may be absent.
            Dim myColumn As cColumn = m_ColumnCollection(name)
            If Not myColumn Is Nothing Then
                Return myColumn
            Else
                Throw New cException(cException.eType.NotContainedInCollection)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether a table can be filled. (This will almost always be true). A table can not be filled if it doesn't meet the requirements of either FillDataObject() or ImportTable()
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Should return true If the conditions exist for FillDataObject() = True.  (e.g. The datasource Is empty And the table Is an Input/Output table.)</remarks>
    Public Overridable ReadOnly Property CanBeFilled() As Boolean
        Get
            Dim myObject As cModelBase = DataSource

            If myObject Is Nothing Then Return False

            Dim myIBaseCollection As IBaseCollection = TryCast(myObject, IBaseCollection)
            If myIBaseCollection IsNot Nothing Then
                ' For a collection, one fillable item is enough. An empty collection gives False.
                For Each myBaseSubObject As cModelBase In myIBaseCollection
                    If CanBeFilledFrom(myBaseSubObject) Then Return True
                Next
            Else
                Return CanBeFilledFrom(myObject)
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Abstract method to check to make sure that a table can be filled.  This can be used to selectively disallow table filling for certain Model objects for very sepcial cases.
    ''' </summary>
    ''' <param name="myObject"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Usually, this should return true, except in RC_CollapseCurve.CollapseCurveVsDriftTable. In that case, you have to make sure that the m_LateralLoadHysteresisType is not eLateralLoadHysteresisType.Ramberg_Osgood,</remarks>
    Public MustOverride Function CanBeFilledFrom(myObject As cModelBase) As Boolean

    ''' <summary>
    ''' Used for Import from Excel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TableSourceCollection() As cModelBase
        Get
            Return Me.m_TableSourceCollection
        End Get
        Set(value As cModelBase)
            Me.m_TableSourceCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Used in CanFillDataObject by tables that fill and get data from  the datasource. It returns false is m_TableFillsDataObject) = true.  (e.g. The datasource Is empty And the table Is an Input/Output table.)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function TableThatFillsDataObjectCanBeShownInTree() As Boolean
        ' This has to be a function because of restrictions depending on the state of the program)
        Return Not m_TableFillsDataObject AndAlso False
    End Function

    ''' <summary>
    ''' FillDataObject() can be overriden by a class that fills the DataObject object with data from the table.  An example Is the table New Seismic hazard curve.  ImportTable() Is its replacement.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This Is NOT just the opposite of ImportTable.  ImportTable() Is its replacement.</remarks>
    Public Overridable Function FillDataObject() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Checks to see that this is a valid table tagName.
    ''' </summary>
    ''' <param name="strToCheck">Table tagName to check</param>
    ''' <returns>Valid/Not valid</returns>
    ''' <remarks>A valid table tagName is any set of characters that Is greater than 0 and less than or equal to 64 characters long and has no non-alphanumeric characters except for dashes (-) and colons (:).</remarks>
    Public Shared Function IsValidTableName(ByVal strToCheck As String) As Boolean
        'Check Length
        If strToCheck.Length = 0 Or strToCheck.Length > 64 Then
            Return False
        Else
            'Check all characters in the string are alphanumeric
            Dim regex As New Regex("[^a-zA-Z0-9 \-:]")
            Return Not regex.IsMatch(strToCheck)
        End If
    End Function

    ''' <summary>
    ''' Add a column to the table (not a user defined table).  This uses field names to make sure that the property exists in the base class in the program
    ''' </summary>
    ''' <typeparam name="TObject"></typeparam>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="fieldName"></param>
    ''' <param name="p"></param>
    ''' <returns></returns>
    Public Function AddColumn(Of TObject, T)(fieldName As String, p As Expression(Of Func(Of TObject, T))) As cColumn
        ' Returns Nothing when the property is not exposed in the program, so callers must check
        ' the result. The property name is taken from the lambda; for example, Function(o) o.Drift
        ' gives "Drift".
        If cReflectionHelper.PropertyIsExposedInProgram(p) Then 'This checks for the ObjectCanBeExposedInTheProgram attribute on the base class.
            Dim col As New cColumn(Me.GetType, cReflectionHelper.GetPropertyName(p), fieldName)
            m_ColumnCollection.Add(col)
            Return col
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Add column to a user defined table.  It does not use a field name to check the property.
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    Private Function AddColumnForUserTable(fieldName As String, propertyName As String) As cColumn
        Dim col As New cColumn(Me.GetType, propertyName, fieldName)
        m_ColumnCollection.Add(col)
        Return col
    End Function

    ''' <summary>
    ''' This sets the columns for the user defined table.  It is used by the FormTable shared method.
    ''' </summary>
    ''' <param name="myTableItemCollection"></param>
    ''' <remarks></remarks>
    Protected Sub SetColumnsForUserTable(myTableItemCollection As cUserTableItemCollection)
        Dim iCount As Integer
        Dim Index As Integer = 0
        Dim UserCount As Integer = -1
        Dim myColumn As cColumn = Nothing

        'Clear Collection
        ColumnCollection.Clear()

        'Find Number of Columns
        For Each xUserTableItem As cUserTableItem In myTableItemCollection
            If xUserTableItem.Selected Then
                Index = Index + 1
            End If
        Next

        'Set columns
        If Index > 0 Then
            Dim UserIndex(Index - 1) As Integer
            Dim UserOrdinal(Index - 1) As Integer
            For iCount = 0 To myTableItemCollection.Count - 1
                If myTableItemCollection.Item(iCount).Selected Then
                    UserCount += 1
                    UserIndex(UserCount) = iCount
                    UserOrdinal(UserCount) = myTableItemCollection.Item(iCount).Ordinal
                End If
            Next

            ' Array.Sort with two arrays reorders UserIndex by UserOrdinal. Selected items at
            ' indexes 0, 3 and 5 with ordinals 2, 0 and 1 give columns from items 3, 5 and 0, in
            ' that order.
            Array.Sort(UserOrdinal, UserIndex)

            For iCount = 0 To UserCount
                Dim xUserTableItem As cUserTableItem = myTableItemCollection.Item(UserIndex(iCount))
                Dim myCStringCollectionProperty As Boolean = False

                ' Index 0 of the item's property names is never used as a column. Names that start
                ' with a lower-case "c" (ordinal compare) are skipped.
                For myindex As Integer = 1 To xUserTableItem.PropertyNameCount - 1
                    If Not xUserTableItem.Item(myindex).StartsWith("c", StringComparison.Ordinal) Then
                        If Not myCStringCollectionProperty Then
                            'Add Column
                            myColumn = AddColumnForUserTable(xUserTableItem.FieldName, xUserTableItem.Item(myindex))
                            myColumn.RepeatAtBreaks = xUserTableItem.RepeatAtBreaks
                            myColumn.Importable = False
                            myCStringCollectionProperty = True
                        Else
                            myColumn.AddSubPropertyNameForUserTable(xUserTableItem.Item(myindex))
                        End If
                    End If
                Next

                xUserTableItem = Nothing

            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes this object's property values and its child objects property values to this Table's DataTable.
    ''' </summary>
    ''' <param name="myObject"></param>
    ''' <param name="ConvertUnits"></param>
    ''' <param name="ShowFormatted"></param>
    ''' <remarks></remarks>
    Public Sub WriteDatabaseTableRecord(ByVal myObject As cModelBase, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, CollectionIndex As Integer, SubCollectionIndex As Integer)
        If myObject Is Nothing Then Throw New cException(cException.eType.NullPointer)

        ' Columns are created lazily from the type of the first object written, so that type fixes
        ' the DataTable schema for later rows.
        If m_DataTable.Columns.Count = 0 Then
            CreateTable(myObject.GetType)
        End If

        Dim myDataRow As DataRow = m_DataTable.NewRow

        Dim somethingWasFilledInmyDataRow As Boolean = False

        For Each column As cColumn In ColumnCollection
            ' NextPropertyName advances a cursor through the column's property path. The cursor
            ' must be reset for each object, so each row starts at the first path part.
            column.ResetPropertyNamePointer()
            WriteDatabaseTableRecordForSubProperty(myObject, column, myDataRow, ConvertUnits, ShowFormatted, somethingWasFilledInmyDataRow)
        Next

        ' A row is added only if at least one column wrote a value, so objects with nothing to
        ' show produce no row.
        If somethingWasFilledInmyDataRow Then
            m_DataTable.Rows.Add(myDataRow)
            ' The row just added is the last one. Obj and the two indexes are stored on it for
            ' ImportTable to map the row back to its model object.
            m_DataTable.Item(m_DataTable.Rows.Count - 1).Obj = myObject
            m_DataTable.Item(m_DataTable.Rows.Count - 1).CollectionIndex = CollectionIndex 'This will be used by the cTable's ImportTable method 
            m_DataTable.Item(m_DataTable.Rows.Count - 1).SubCollectionIndex = SubCollectionIndex 'This will be used by the cTable's ImportTable method 
        End If

    End Sub

    ''' <summary>
    ''' Writes this object's property values and its child objects property values to myDataTable.
    ''' </summary>
    ''' <param name="myObject">Object to write</param>
    ''' <param name="myDataRow">datatable to fill with records</param>
    ''' <param name="ConvertUnits">Command to convert units or not</param>
    ''' <remarks></remarks>
    Private Sub WriteDatabaseTableRecordForSubProperty(myObject As cModelBase, column As cColumn, myDataRow As DataRow, ConvertUnits As Boolean, ShowFormatted As Boolean, ByRef somethingWasFilledInmyDataRow As Boolean)
        'Note : you can always add a ByVal DoEnumsAsNumbers As Boolean = False   parameter to this sub to get the enumeration as an integer

        If myObject Is Nothing Then Throw New cException(cException.eType.NullPointer)

        Dim myMemberInfo As Reflection.PropertyInfo
        Dim myPropertyName As String

        Dim myType As Type = myObject.GetType

        ' Path parts that start with "Inherited" (case-insensitive) are type hints used by
        ' CreateTable, not properties, so they are skipped here.
        Do
            myPropertyName = column.NextPropertyName
        Loop While InStr(myPropertyName, InheritedText, CompareMethod.Text) = 1

        myMemberInfo = myObject.GetType.GetProperty(myPropertyName)

        If Not myMemberInfo Is Nothing Then 'The complication below is because of Interfaces.  If myDesiredTypeForInterfaceToGet is an interface, then GetProperty(PropertyName) will only get the properties in the interface, because myMemberInfo is just a member of the interface (this is just the way inheritence works with interfaces in .Net).  The TypeDescriptor contains all of the properties needed to make sure that they are included, so we need to use BOTH.
            Dim myPropertyDescriptorCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(myType)
            Dim myPropertyDescriptor As PropertyDescriptor = myPropertyDescriptorCollection.Item(myMemberInfo.Name)
            If myPropertyDescriptor IsNot Nothing Then
                Dim myModelBase As cModelBase = TryCast(myMemberInfo.GetValue(myObject, Nothing), cModelBase)

                If myModelBase IsNot Nothing Then 'then continue down the list
                    ' The same column is passed down, so the recursion continues with the next
                    ' part of its path; for example, Story then Below then Drift. A Nothing
                    ' intermediate value falls to the leaf branch and writes nothing.
                    WriteDatabaseTableRecordForSubProperty(myModelBase, column, myDataRow, ConvertUnits, ShowFormatted, somethingWasFilledInmyDataRow)
                Else
                    myObject.SetAttributesForTable("")

                    Dim xBrowsableAttribute As System.ComponentModel.BrowsableAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(System.ComponentModel.BrowsableAttribute)), System.ComponentModel.BrowsableAttribute)
                    If xBrowsableAttribute IsNot Nothing Then
                        ' Browsable and IsReadOnly are stored on the shared column. A value set
                        ' while writing one object carries over to later objects whose property
                        ' lacks the attribute.
                        column.Browsable = xBrowsableAttribute.Browsable
                    End If

                    If column.Browsable Then
                        Dim xReadOnlyAttribute As System.ComponentModel.ReadOnlyAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(System.ComponentModel.ReadOnlyAttribute)), System.ComponentModel.ReadOnlyAttribute)
                        If xReadOnlyAttribute IsNot Nothing Then
                            column.IsReadOnly = xReadOnlyAttribute.IsReadOnly
                        End If

                        Dim myValue As Object = myMemberInfo.GetValue(myObject, Nothing)
                        If myValue IsNot Nothing Then
                            myDataRow(column.Name) = myObject.ConvertTo(myMemberInfo.Name, myValue, ConvertUnits, ShowFormatted, Nothing)
                            If TypeOf (myDataRow(column.Name)) Is String Then
                                If CType(myDataRow(column.Name), String) = "" Then
                                    myDataRow(column.Name) = Nothing 'Don't write 0 length strings to cDataRow because they take up too much memory.
                                End If
                            End If
                            ' This is set even when the value was an empty string that has just
                            ' been cleared. ValueWasFilledInColumn below is set only for non-blank
                            ' text.
                            somethingWasFilledInmyDataRow = True
                            If myDataRow(column.Name) IsNot Convert.DBNull Then
                                If Trim(CStr(myDataRow(column.Name))) <> "" Then
                                    column.ValueWasFilledInColumn = True
                                End If
                            End If
                        End If
                    End If  ' End If Column.Browsable = True 
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a database table for this cTable
    ''' </summary>
    ''' <remarks>Also sets Column.UnitsType and Column.Units</remarks>
    Public Overridable Sub CreateTable(myTypeIn As Type)

        Dim strEditor As String = GetType(cCalculatorEditor).FullName

        For Each col As cColumn In ColumnCollection
            Dim myType As Type = myTypeIn
            col.ResetPropertyNamePointer()
            Dim myMemberInfo As Reflection.PropertyInfo = Nothing
            Dim myPropertyNamePart As String
            Dim lastPropertyFound As Boolean = False

            Do
                myPropertyNamePart = col.NextPropertyName 'Only get the last property name part in this loop.  other property name parts  are for collections

                ' An "Inherited TypeName" part switches the type being searched to the named type.
                ' The type is looked up in the assemblies of cObjectFactory.AssemblyList, and if
                ' it is not found, the whole column is skipped.
                If InStr(myPropertyNamePart, InheritedText, CompareMethod.Text) = 1 Then
                    Dim myTypeNameString As String = myPropertyNamePart.Substring(InheritedText.Length).Trim
                    Dim typeFound As Boolean = False
                    For Each ass As System.Type In ZENLELIX.ZenvoTia.cObjectFactory.AssemblyList
                        myType = System.Reflection.Assembly.GetAssembly(ass).GetType(myTypeNameString)
                        If myType IsNot Nothing Then
                            typeFound = True
                            Exit For
                        End If
                    Next
                    If Not typeFound Then Continue For
                Else
                    Dim myTypeInfoCollection As cTypeInfoListAuto = Nothing 'This is used if the property is in a subclass of the base class.
                    Dim myEnumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Type)) = Nothing
                    Dim GotestToMoveNext As Boolean = False
                    Do
                        myMemberInfo = myType.GetProperty(myPropertyNamePart)
                        If Not myMemberInfo Is Nothing Then
                            ' A cModelBase-typed property is an intermediate step, so the search
                            ' continues on its type. Any other type ends the path.
                            If myMemberInfo.PropertyType.IsSubclassOf(GetType(cModelBase)) Then
                                myType = myMemberInfo.PropertyType 'This sets the type for the next property name in the collection LastPropertyNameArray
                                myTypeInfoCollection = Nothing
                                myEnumerator = Nothing
                                Exit Do
                            Else
                                lastPropertyFound = True
                                Exit Do
                            End If
                        Else 'Test if there is more than one object type when the name is not in the base class.  For example, Maonry Wall derives from MaonryInfill which derives from Infill
                            ' When the property is not on the current type, the types listed by
                            ' cTypeInfoListAuto for it are tried one by one. An empty list skips
                            ' the column.
                            If myTypeInfoCollection Is Nothing Then
                                GotestToMoveNext = False
                                myTypeInfoCollection = New cTypeInfoListAuto(myType)
                                myEnumerator = CType(myTypeInfoCollection.GetEnumerator, System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Type)))
                                myEnumerator.Reset()
                            End If

                            If myEnumerator.MoveNext Then
                                myType = myEnumerator.Current.Value
                                GotestToMoveNext = True
                            Else
                                'We have already started the cEnumerator.  Therefore, we can reuse this same enumerator.
                                If Not GotestToMoveNext Then
                                    ' Continue For leaves both Do loops and moves to the next
                                    ' column; no DataTable column is added for it.
                                    Continue For
                                Else
                                    myTypeInfoCollection = Nothing
                                End If

                            End If
                        End If
                    Loop
                End If
            Loop Until lastPropertyFound

            Dim myPropertyDescriptor As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(myType).Item(myMemberInfo.Name)
            If myPropertyDescriptor Is Nothing Then Continue For 'This should not happen.  It means that the class name was changed and not ALL api strings were changed or cApiInputMethods.WriteStringsToProperties was not run

            'Set Column Escription
            Dim xDescriptionAttribute As ComponentModel.DescriptionAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute)
            If xDescriptionAttribute IsNot Nothing Then
                col.Description = xDescriptionAttribute.Description
            End If

            Dim xUnitAttribute As cUnitAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(cUnitAttribute)), cUnitAttribute)
            If xUnitAttribute IsNot Nothing Then
                col.Units = xUnitAttribute
            End If

            ' Column type: String when there is no unit attribute, Integer for UnitlessInteger,
            ' String for text units, and Double otherwise.
            Dim myColType As Type = GetType(String)
            Dim myUnitsNameString As String = ""
            If col.Units IsNot Nothing Then '(when initializing the column)

                myUnitsNameString = cReflectionHelper.GetUnitsNameString(col.Units.CurrentUnitsType, True)

                If myUnitsNameString <> "" Then
                    ' The flag is only ever set to True here and is never cleared, so one column
                    ' with units text turns it on for the whole table.
                    m_UnitsTextExistsAnywhereInTable = True
                End If
                If col.Units.CurrentUnitsType = eType.UnitlessInteger Then
                    myColType = GetType(Integer)
                ElseIf UnitsTypeIsText(col.Units.CurrentUnitsType) Then
                    myColType = GetType(String)
                Else
                    myColType = GetType(Double)
                End If
            End If
            m_DataTable.Columns.Add(col.Name, myColType)
            ' The caption is the column name, a line feed, then the units text. For example, if
            ' the units text is "mm", the caption is "Height" & vbLf & "mm".
            m_DataTable.Columns(col.Name).Caption = col.Name + vbLf + myUnitsNameString
            ' Columns are added in ColumnCollection order, but skipped columns take no ordinal, so
            ' the display index can differ from the position in ColumnCollection.
            col.DefaultColumnDisplayIndex = m_DataTable.Columns(col.Name).Ordinal
            col.ColumnDisplayIndex = col.DefaultColumnDisplayIndex

            ' myType is the type the leaf property was actually found on, which may be a derived
            ' type found through cTypeInfoListAuto.
            col.ClassType = myType
            col.PropertyType = myMemberInfo.PropertyType

            'Set converter type for nullable types
            Dim xTypeConverterAttribute As ComponentModel.TypeConverterAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(System.ComponentModel.TypeConverterAttribute)), System.ComponentModel.TypeConverterAttribute)
            If xTypeConverterAttribute IsNot Nothing Then
                ' Only the type name before the first comma is kept. Type.GetType given a name
                ' without an assembly searches only the calling assembly and mscorlib, and returns
                ' Nothing otherwise.
                Dim converterTypeName() As String = xTypeConverterAttribute.ConverterTypeName.Split(","c)
                If converterTypeName(0) IsNot Nothing Then
                    col.ConverterType = System.Type.GetType(converterTypeName(0))
                End If
            End If

            Dim xEditorAttribute As ComponentModel.EditorAttribute = TryCast(myPropertyDescriptor.Attributes.Item(GetType(System.ComponentModel.EditorAttribute)), System.ComponentModel.EditorAttribute)
            If xEditorAttribute IsNot Nothing Then
                Dim EditorTypeName() As String = xEditorAttribute.EditorTypeName.Split(","c)
                If EditorTypeName(0) IsNot Nothing Then
                    ' A column counts as a calculator column when its editor is cCalculatorEditor,
                    ' compared by full type name and ignoring case.
                    If StrComp(EditorTypeName(0), strEditor, CompareMethod.Text) = 0 Then
                        col.Calculator = True
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Import from Excel.  This method sets changes to the program (it does not simply change values).
    ''' </summary>
    ''' <remarks>This technique sets all values in the object(s) at once so that bad data (i.e. a recently deleted or added story are not in the object and data in every cell for an object get set at once.  If the object is a collectionobject, then similar objects (e.g. stories, materials) that have been deleted during the import (by the import routine) will be restored (by the import routine) when the remaining type changers are changed).  </remarks>
    Public Overridable Function ImportTable(UndoGroupDelegate As Func(Of cUndoGroup)) As Boolean
        'Note: there are some variables that have to be saved (in case a type changer is changed in an import.  If there is no Type changer, then this (converting from identifier to index in collection) will not be necessary

        Dim myCollectionIndex As Integer

        'Import the data from Excel
        Dim name As String = ""
        Dim MyCriterium As Integer = -1
        ' Only the rows returned by GetChangesExtended are imported. Each row carries the Obj and
        ' CollectionIndex that WriteDatabaseTableRecord stored on it.
        Dim x As cDataTable = m_DataTable.GetChangesExtended(UndoGroupDelegate, TableSourceCollection)
        'Go Through Headers Looking for Name field
        For iCount = 0 To ColumnCollection.Count - 1
            ' Only editable type changer columns count. A second one in the same table throws,
            ' because only one change of object type per row is supported.
            If ColumnCollection.Item(iCount).IsTypeChangerColumn And ColumnCollection.Item(iCount).IsReadOnly = False Then
                If name = "" Then
                    name = ColumnCollection.Item(iCount).Name
                Else
                    Throw New cException(cException.eType.General, "Ther can only be one type changer column in a table")
                End If
            End If
        Next iCount

        If name <> "" Then
            For iCount = 0 To m_DataTable.Columns.Count - 1
                If StrComp(m_DataTable.Columns.Item(iCount).ColumnName, name, CompareMethod.Text) = 0 Then
                    MyCriterium = iCount
                    Exit For
                End If
            Next iCount
        End If

        ' If the type changer column has no matching DataTable column, type changing is turned off
        ' and every column is imported as an ordinary cell.
        If MyCriterium = -1 Then
            name = ""
        End If

        For i = 0 To x.Rows.Count - 1
            Dim numrow As cDataRow = x.Item(i)

            Dim myObject As cModelBase = numrow.Obj
            myCollectionIndex = numrow.CollectionIndex

            'Check if oObject is the object to use for Set Name and index to use for unit type changer
            If name <> "" Then
                ' The type changer cell must be imported before any other cell. ChangeObjectType
                ' may return a different object, and the row is re-pointed at it so that the
                ' remaining cells go to the object of the new type.
                ImportDataTableCell(numrow, myObject, name, UndoGroupDelegate, myCollectionIndex)
                myObject = myObject.ChangeObjectType()
                numrow.Obj = myObject
            End If

            Dim mySubObjectType As Type = myObject.GetType


            ' The loop runs over m_DataTable's column count but reads names from x, so x must have
            ' the same columns in the same order.
            For iCount = 0 To m_DataTable.Columns.Count - 1
                ' The type changer column is skipped here because it was already applied above.
                If iCount <> MyCriterium Then
                    Dim myColname As String = x.Columns(iCount).ColumnName
                    ImportDataTableCell(numrow, myObject, myColname, UndoGroupDelegate, myCollectionIndex)
                End If
            Next
        Next
        ' This commits the row states on m_DataTable, so the edits just imported are not reported
        ' as changes again.
        m_DataTable.AcceptChanges()

        Return True

    End Function

    ''' <summary>
    ''' This sets the values for a datarow
    ''' </summary>
    ''' <param name="myDataRow"></param>
    ''' <param name="myObject"></param>
    ''' <param name="myColumnName"></param>
    ''' <param name="UndoGroupDelegate"></param>
    ''' <param name="myCollectionIndex"></param>
    ''' <remarks></remarks>
    Private Sub ImportDataTableCell(myDataRow As cDataRow, myObject As cModelBase, myColumnName As String, UndoGroupDelegate As Func(Of cUndoGroup), myCollectionIndex As Integer)
        Dim MyMemberInfo As Reflection.PropertyInfo
        Dim EnumeratedType As Type

        Dim MyType As Type = myObject.GetType

        If ColumnCollection.Contains(myColumnName) Then
            ' A DBNull cell is skipped, so an empty cell never clears the property.
            If myDataRow(myColumnName) IsNot Convert.DBNull Then 'Don't change a value unless it exists in the Datatable.  Then, it is necessary to see if the values are different
                Dim Column As cColumn = ColumnCollection.Item(myColumnName)
                If Not Column.IsReadOnly Then
                    ' The property is looked up by the column's last path part on the row object
                    ' itself, so only direct properties of the row's object are set.
                    MyMemberInfo = MyType.GetProperty(Column.LastPropertyName)

                    If Not MyMemberInfo Is Nothing Then
                        If Column.PropertyType.IsEnum Then
                            EnumeratedType = Column.PropertyType
                        Else
                            EnumeratedType = Nothing
                        End If
                        ' Column.Units is dereferenced here, so an editable column reached by
                        ' import needs a unit attribute.
                        Dim MyValue As Object = myObject.ConvertFrom(MyMemberInfo.Name, myDataRow(myColumnName), False, Column.Units.CurrentUnitsType, EnumeratedType)

                        'add undo/redo object to stack
                        If UndoGroupDelegate IsNot Nothing Then
                            ' TableSourceCollection must be an IBaseCollection; DirectCast throws
                            ' otherwise. The clone is taken before SetValue below, so undo
                            ' restores the item as it was before this cell. One undo entry is
                            ' added for every non-null editable cell, whether or not its value
                            ' changed.
                            Dim myBaseCollection As IBaseCollection = DirectCast(TableSourceCollection, IBaseCollection)
                            UndoGroupDelegate.Invoke().Add(New cUndoModified(DirectCast(TableSourceCollection, IBaseCollection), myCollectionIndex, myBaseCollection.Item(myCollectionIndex).Clone))
                    
                        End If
                        If Not TypeOf myObject Is cModelNamed Then

                            ' Changing UniqueName on an object that is not a cModelNamed may swap
                            ' it for another item of the sub collection. The row and myObject are
                            ' then re-pointed, so the value is set on the swapped-in object.
                            If StrComp(MyMemberInfo.Name, cReflectionHelper.GetPropertyName(Function(obj As cGeometricObjectAssignBase) obj.UniqueName), CompareMethod.Text) = 0 Then
                                Dim mynamedContainer As cModelNamed = myObject.NamedContainer
                                If mynamedContainer IsNot Nothing Then
                                    Dim newObject As cModelBase = Nothing
                                    If mynamedContainer.CheckIfSubCollectionItemToBeSwapped(CStr(MyValue), UndoGroupDelegate, DataObjectSubCollectionPropertyName, myObject, newObject) Then
                                        myDataRow.Obj = newObject
                                        myObject = myDataRow.Obj
                                        MyType = myObject.GetType
                                    End If
                                End If
                            End If
                        End If
                        MyMemberInfo.SetValue(myObject, MyValue, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

#Region "FilterStringConversion"

    ''' <summary>
    ''' Converts a filter string to be used in the the Model (M) from Excel (Ex) or other places.
    ''' </summary>
    ''' <param name="FilterString"></param>
    ''' <param name="myTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFilterStringToNmmC(FilterString As String, myTable As cTable) As String
        Return ConvertFilterString(FilterString, myTable, True)
    End Function

    ''' <summary>
    ''' Converts a filter string to be used EXTERNALLY from the Model (M) (e.g. Excel).
    ''' </summary>
    ''' <param name="FilterString"></param>
    ''' <param name="myTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFilterStringFromNmmC(FilterString As String, myTable As cTable) As String
        Return ConvertFilterString(FilterString, myTable, False)
    End Function

    ''' <summary>
    ''' Convert FilterValue (m_FilterString) for percents and numbers
    ''' </summary>
    ''' <param name="FilterValue"></param>
    ''' <param name="MyUnitsType"></param>
    ''' <param name="UseDisplayUnits"></param>
    ''' <param name="CurrentLengthUnit"></param>
    ''' <param name="CurrentForceUnit"></param>
    ''' <param name="CurrentTemperatureUnit"></param>
    ''' <param name="CurrentLengthUnitSpecial"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFilterValueToNmmC(FilterValue As String, MyUnitsType As cDisplayUnit.eType, UseDisplayUnits As Boolean, CurrentLengthUnit As ZENLELIX.ZenvoTia.cUnits.eLength, CurrentForceUnit As ZENLELIX.ZenvoTia.cUnits.eForce, CurrentTemperatureUnit As ZENLELIX.ZenvoTia.cUnits.eTemperature, CurrentLengthUnitSpecial As ZENLELIX.ZenvoTia.cDisplayUnit.eLengthSpecial) As String
        Return ConvertFilterValue(FilterValue, MyUnitsType, UseDisplayUnits, CurrentLengthUnit, CurrentForceUnit, CurrentTemperatureUnit, CurrentLengthUnitSpecial, True)
    End Function

    ''' <summary>
    ''' Convert FilterValue (m_FilterString) for percents and numbers.  This is used only by Excel filters which are just numbers like 0.15 (instead of 0.15in)
    ''' </summary>
    ''' <param name="FilterValue"></param>
    ''' <param name="MyUnitsType"></param>
    ''' <param name="UseDisplayUnits"></param>
    ''' <param name="CurrentLengthUnit"></param>
    ''' <param name="CurrentForceUnit"></param>
    ''' <param name="CurrentTemperatureUnit"></param>
    ''' <param name="CurrentLengthUnitSpecial"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFilterValueFromNmmC(FilterValue As String, MyUnitsType As cDisplayUnit.eType, UseDisplayUnits As Boolean, CurrentLengthUnit As ZENLELIX.ZenvoTia.cUnits.eLength, CurrentForceUnit As ZENLELIX.ZenvoTia.cUnits.eForce, CurrentTemperatureUnit As ZENLELIX.ZenvoTia.cUnits.eTemperature, CurrentLengthUnitSpecial As ZENLELIX.ZenvoTia.cDisplayUnit.eLengthSpecial) As String
        Return ConvertFilterValue(FilterValue, MyUnitsType, UseDisplayUnits, CurrentLengthUnit, CurrentForceUnit, CurrentTemperatureUnit, CurrentLengthUnitSpecial, False)
    End Function

    ''' <summary>
    ''' Convert FilterValue (m_FilterString) for percents and numbers
    ''' </summary>
    ''' <param name="FilterValue"></param>
    ''' <param name="MyUnitsType"></param>
    ''' <param name="UseDisplayUnits"></param>
    ''' <param name="CurrentLengthUnit"></param>
    ''' <param name="CurrentForceUnit"></param>
    ''' <param name="CurrentTemperatureUnit"></param>
    ''' <param name="CurrentLengthUnitSpecial"></param>
    ''' <param name="ConvertToNmmCUnits"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ConvertFilterValue(FilterValue As String, MyUnitsType As cDisplayUnit.eType, UseDisplayUnits As Boolean, CurrentLengthUnit As ZENLELIX.ZenvoTia.cUnits.eLength, CurrentForceUnit As ZENLELIX.ZenvoTia.cUnits.eForce, CurrentTemperatureUnit As ZENLELIX.ZenvoTia.cUnits.eTemperature, CurrentLengthUnitSpecial As ZENLELIX.ZenvoTia.cDisplayUnit.eLengthSpecial, ConvertToNmmCUnits As Boolean) As String
        ' CStr formats the result with the current culture, so the decimal separator follows the
        ' thread culture.
        If Not UnitsTypeIsText(MyUnitsType) Then
            Dim MyFilterValue As Double = xMath.CDblX(FilterValue)
            Dim myDisplayUnit As cDisplayUnit
            If UseDisplayUnits Then
                ' The shared display unit is cloned because SetConversionFactor below changes the
                ' object it is called on.
                myDisplayUnit = DirectCast(xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Clone, cDisplayUnit)
                myDisplayUnit.Container = xApplication.ObjectModel
            Else
                ' When the column does not use the display unit set, its own length, force,
                ' temperature and special length units are applied.
                myDisplayUnit = New cDisplayUnit(MyUnitsType, False, xApplication.ObjectModel)
                myDisplayUnit.Length = CurrentLengthUnit
                myDisplayUnit.Force = CurrentForceUnit
                myDisplayUnit.Temperature = CurrentTemperatureUnit
                myDisplayUnit.LengthUnitSpecial = CurrentLengthUnitSpecial
            End If

            ' The conversion factor is taken relative to the model's database units, the units of
            ' the table's data. Dividing gives internal units and multiplying gives display units.
            ' With a factor of 1000, "5" becomes "0.005" going in and "5000" coming out.
            myDisplayUnit.SetConversionFactor()

            If ConvertToNmmCUnits Then
                Return CStr(MyFilterValue / myDisplayUnit.ConversionFactor)
            Else
                Return CStr(MyFilterValue * myDisplayUnit.ConversionFactor)
            End If
        Else
            ' Text unit types are passed through unchanged, because the value is not a number.
            Return FilterValue
        End If
    End Function

    ''' <summary>
    ''' Convert the entire filter string
    ''' </summary>
    ''' <param name="FilterString"></param>
    ''' <param name="myTable"></param>
    ''' <param name="ConvertToNmmCUnits"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ConvertFilterString(FilterString As String, myTable As cTable, ConvertToNmmCUnits As Boolean) As String
        Dim MaxIndex As Integer
        Dim FilterArray() As String
        Dim IsOperand() As Integer

        Dim result As String = ""
        Dim FilterCount As Integer = 0
        Dim NumberCount As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim blnContinue As Boolean

        If FilterString = Nothing Then
            Return ""
        End If

        If Trim(FilterString) = "" Then
            Return ""
        End If

        MaxIndex = 100
        ' The arrays are used from index 1; index 0 is never filled. FilterArray grows in steps of
        ' 100 whenever the token count passes its upper bound.
        ReDim FilterArray(MaxIndex)

        'get number of filterstrings in an array
        Dim myStringBefore As String
        Dim PercentFound As Boolean = False
        Dim BuildingFilter As Boolean = False
        Dim BuildingNumber As Boolean = False
        Dim ThisFilter As String = ""
        ' The loop splits the filter into tokens. A run of the delimiter characters = < > space (
        ' ) [ ] becomes one token, and so does a run of any other characters; both are trimmed.
        ' For example, "Height > 3.5" gives the tokens "Height", ">" and "3.5", and "[Height] >=
        ' 3.5" gives "[", "Height", "] >=" and "3.5".
        For i = 1 To Len(FilterString)
            myStringBefore = Mid(FilterString, i, 1)
            Select Case myStringBefore
                Case "=", "<", ">", " ", "(", ")", "[", "]"
                    If BuildingFilter Then
                        FilterCount += 1
                        If FilterCount > MaxIndex Then
                            MaxIndex = MaxIndex + 100
                            ReDim Preserve FilterArray(MaxIndex)
                        End If
                        FilterArray(FilterCount) = Trim(ThisFilter)
                        ThisFilter = myStringBefore
                        BuildingNumber = True
                        BuildingFilter = False
                    Else
                        ThisFilter = ThisFilter & myStringBefore
                        BuildingNumber = True
                    End If
                Case Else
                    If BuildingNumber And Len(Trim(ThisFilter)) > 0 Then
                        FilterCount += 1
                        If FilterCount > MaxIndex Then
                            MaxIndex = MaxIndex + 100
                            ReDim Preserve FilterArray(MaxIndex)
                        End If
                        FilterArray(FilterCount) = Trim(ThisFilter)
                        ThisFilter = myStringBefore
                        BuildingNumber = False
                        BuildingFilter = True
                    ElseIf BuildingNumber Then
                        ThisFilter = myStringBefore
                        BuildingNumber = False
                        BuildingFilter = True
                    Else
                        ThisFilter = ThisFilter & myStringBefore
                        BuildingFilter = True
                    End If
            End Select
        Next
        'Add the last filter part that is still being built
        If BuildingFilter Or BuildingNumber Then
            FilterCount += 1
            If FilterCount > MaxIndex Then
                MaxIndex = MaxIndex + 100
                ReDim Preserve FilterArray(MaxIndex)
            End If
            FilterArray(FilterCount) = Trim(ThisFilter)
        End If

        NumberCount = FilterCount
        ReDim IsOperand(NumberCount)

        ' Numeric tokens are marked 2 and tokens that exactly match a column name are marked 1;
        ' everything else, such as "And", "Between" or "] >=", stays 0. A column name that
        ' contains a space or bracket is split into several tokens here, so it is never recognized
        ' as a column.
        For j = 1 To NumberCount
            If IsNumeric(FilterArray(j)) Then
                IsOperand(j) = 2
            ElseIf myTable.ColumnCollection.Contains(FilterArray(j)) Then
                IsOperand(j) = 1
            End If
        Next

        'For each operator, look for a number behind it in order to change units.
        For j = 1 To NumberCount
            ' Every numeric token after a non-text column is converted with that column's units,
            ' up to the next column token. So in "Height Between 1 And 5" both 1 and 5 are
            ' converted, and in "Height > 1 And Width < 5" the 5 uses Width's units.
            If IsOperand(j) = 1 AndAlso Not UnitsTypeIsText(myTable.Column(FilterArray(j)).Units.CurrentUnitsType) Then
                For k = j + 1 To NumberCount
                    If IsOperand(k) = 0 Then Continue For
                    If IsOperand(k) = 1 Then Exit For
                    If IsOperand(k) = 2 Then
                        'Look for the last number until we come to next operator.  It has to be a length.
                        If ConvertToNmmCUnits Then
                            FilterArray(k) = ConvertFilterValueToNmmC(FilterArray(k), myTable.Column(FilterArray(j)).Units.CurrentUnitsType, myTable.Column(FilterArray(j)).UseDisplayUnits, myTable.Column(FilterArray(j)).CurrentLengthUnit, myTable.Column(FilterArray(j)).CurrentForceUnit, myTable.Column(FilterArray(j)).CurrentTemperatureUnit, myTable.Column(FilterArray(j)).CurrentLengthUnitSpecial)
                        Else
                            FilterArray(k) = ConvertFilterValueFromNmmC(FilterArray(k), myTable.Column(FilterArray(j)).Units.CurrentUnitsType, myTable.Column(FilterArray(j)).UseDisplayUnits, myTable.Column(FilterArray(j)).CurrentLengthUnit, myTable.Column(FilterArray(j)).CurrentForceUnit, myTable.Column(FilterArray(j)).CurrentTemperatureUnit, myTable.Column(FilterArray(j)).CurrentLengthUnitSpecial)
                        End If
                    End If
                Next
            End If
        Next
        ' The tokens are rejoined with a single space, except before ")" or "]" and after "(" or
        ' "[". The original spacing is not kept: "A>=1" comes back as "A >= 1", and "[Height] >=
        ' 3.5" as "[Height ] >= 3.5".
        For j = 1 To NumberCount
            If j > 1 Then
                blnContinue = True
                If FilterArray(j) = ")" Then blnContinue = False
                If FilterArray(j) = "]" Then blnContinue = False
                If j > 1 Then
                    If FilterArray(j - 1) = "(" Then blnContinue = False
                    If FilterArray(j - 1) = "[" Then blnContinue = False
                End If
                If blnContinue Then
                    result = result & Space(1)
                End If
            End If
            result = result & FilterArray(j)
        Next j

        Return result

    End Function

#End Region

#Region "Streaming Subs"

    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim ClassVersion As Integer

        With stream
            .ReadStart()
            .Read("s_ClassVersion", ClassVersion)

            ' Versions newer than this class, and any version other than 1, are rejected.
            If ClassVersion > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            End If
            If ClassVersion = 1 Then
                ' No cTable fields are read here; only the version and the base class data.
                MyBase.ReadSelf(stream)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With

    End Sub 'ReadSelf

    Protected Overrides Sub WriteSelf(stream As IStreamWrite)

        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        'Remove unneeded variables from WriteSelf Subs, by declaring local variable values Or Permanent (M/L/S/U) variables for properties.
        'Don't declare permanent (M/L/S/U) variables in functions.

        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)

            ' Only the type name, the version and the base class data are written; the cTable
            ' fields are not streamed.
            MyBase.WriteSelf(stream)

            .WriteEnd()
        End With

    End Sub 'WriteSelf

#End Region 'Streaming Subs

End Class 'cTable
