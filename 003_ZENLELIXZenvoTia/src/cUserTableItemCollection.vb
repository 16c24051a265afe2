Option Explicit On
Option Strict On

Imports ZENLELIX.Units
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Collection of user table items that also carries one table definition: its table type, its name
''' and the assign set whose properties the table draws on. The type and name are saved in the model
''' file, the assign set and the selection flag are not, and the definition is edited through the
''' PropertyGrid.
''' </summary>
<TypeConverter(GetType(cUserTableItemCollection.PropertyNameSorter))> Public Class cUserTableItemCollection : Inherits cModelBaseCollection(Of cUserTableItem)
  'local constants used when reading and writing the file
  Private Const s_ClassVersion As Integer = 1       'version of this class structure

#Region " class variables "
  'local to this class only
  Private m_UserTableType As eTableType
  Private m_UserTableTypeType As Type
  Private m_UserTableName As String

  'these variables are not saved in the file
  Private m_AssignSet As Integer
  Private m_Selected As Boolean
#End Region

#Region " constructors "
  ''' <summary>
  ''' Constructor that sets the table type.
  ''' </summary>
  Public Sub New(ByVal userTableType As eTableType, ByVal userTableName As String)
    ' Initialization is done by default.
    Me.New(userTableType, userTableName, True)
  End Sub

  ''' <summary>
  ''' Constructor that sets the table type.
  ''' </summary>
  ''' <param name="DoInitialize">Value indicating if the variables in this class are to be initialized.</param>
  Public Sub New(ByVal userTableType As eTableType, ByVal userTableName As String, ByVal DoInitialize As Boolean)
    ' The base is told not to initialize, so Initialize runs only after the table type and name
    ' are set. It is skipped when DoInitialize is False.
    MyBase.New(False) 'don't initialize; we do it below

    'simple initialization (no units or subobjects) can be done here - do the rest in Initialize() for use by Clone, etc
    m_UserTableType = userTableType
    m_UserTableName = userTableName

    'finish the initialization
    If DoInitialize Then Initialize()
  End Sub

  ''' <summary>
  ''' New() with a template to be copied
  ''' </summary>
  Public Sub New(ByVal Value As cUserTableItemCollection)
    MyBase.New(False) 'don't initialize; we do it below

    ' The order matters: values are copied first, then parent references are reset for the copy,
    ' then dependent data is updated.
    InitializeMeFrom(Value) 'set local variables
    SetContainers()
    CommonToUpdate()
  End Sub

  ''' <summary>
  ''' Implementation of clone function for this class using New() constructor that takes a reference to an object as it's single parameter
  ''' </summary>
  Public Overrides Function Clone() As cModelBase
    Return (New cUserTableItemCollection(Me))
  End Function

  ''' <summary>
  ''' Copy the values from one cUserTableItemCollection to this one.
  ''' </summary>
  ''' <param name="Value">The value whose values are gotten and used in this class.</param>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    'first recurse down to base class
    MyBase.InitializeMeFrom(value)

    'now copy values from passed in class
    Dim doInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim ti = TryCast(value, cUserTableItemCollection)
      If ti IsNot Nothing Then
        ' Only a cUserTableItemCollection source is copied from; any other source leaves the type
        ' and name as they are and resets the assign set and selection.
        doInitialize = False
        'copy values from the passed in class

        'doing all values, even though some might not change
        'ths allows cloning for undo
        m_UserTableType = ti.m_UserTableType
        m_UserTableName = ti.m_UserTableName
        m_AssignSet = ti.m_AssignSet
        m_Selected = ti.m_Selected
      End If
    End If

    'now set this class's variables
    If doInitialize Then
      'initialize variables for this class
      'don't set m_UserTableType  and m_UserTableName to default values,they are set in the first constructor
      m_AssignSet = 0
      m_Selected = False
    End If
  End Sub

  ''' <summary>
  ''' Set the Parent reference for all References contained in this instance of cUserTableItemCollection.
  ''' </summary>
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  ''' <summary>
  ''' Make sure all required stuff is in this cUserTableItemCollection.
  ''' </summary>
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub
#End Region

#Region " properties "
  'the properties listed here appear in the PropertyGrid
  'their order here is the order they appear in the PropertyGrid (unless the PropertyGrid's alphabetize property is selected)
  'other properties below will be in a non-specific order

  <Browsable(False)>
  Public ReadOnly Property TableType As eTableType
    Get
      Return m_UserTableType
    End Get
  End Property

  <cUserTableItemCollection.cDisplayName("Table Name")> _
  <[ReadOnly](False)> _
  <Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cDescription("The user table name.")> _
  Public Property TableName() As String
    Get
      Return m_UserTableName
    End Get
    Set(Value As String)
      m_UserTableName = Value
    End Set
  End Property

  <Browsable(True)> _
  <TypeConverter(GetType(cComboBoxConverter))> _
  <Editor(GetType(cComboBoxEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <cDescription("The assignment set whose properties are included in the table (where applicable).")> _
  <[ReadOnly](False)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cDisplayName("Assign Set")> _
  Public Property AssignSet() As Integer
    Get
      ' Only indexes 1 to Count - 1 that point at a live assign set are kept; anything else is
      ' reset to 0 in the stored field as a side effect of reading. For example, with Count = 4 a
      ' stored 3 is returned if that set is alive, while a stored 4 or a deleted set comes back as
      ' 0.
      If m_AssignSet > 0 And m_AssignSet <= Model.AssignSets.Count - 1 AndAlso Model.AssignSets(m_AssignSet).Alive Then
        'OK
      Else
        m_AssignSet = 0
      End If

      Return m_AssignSet
    End Get
    Set(Value As Integer)
      m_AssignSet = Value
    End Set
  End Property

  'the properties noted here do not show up in the PropertyGrid
  <Browsable(False)> _
  Public Property Selected() As Boolean
    Get
      Return m_Selected
    End Get
    Set(Value As Boolean)
      m_Selected = Value
    End Set
  End Property
#End Region

#Region " methods "
  ''' <summary>
  ''' Reads variables of this object from the stream.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

    'read in values that were written by WriteSelf()
    Dim ClassVersion As Integer
    With stream
      .ReadStart() 'checks name of class

      'check file version of this class
      .Read("s_ClassVersion", ClassVersion)
      ' Files from a newer class version are rejected, and version 1 is the only one read.
      If (ClassVersion > s_ClassVersion) Then
        Throw (New cException(cException.eType.UnknownVersion))
      ElseIf (ClassVersion = 1) Then
        ' The read order must mirror WriteSelf: version, base class data, table type, then table
        ' name.
        MyBase.ReadSelf(stream)
        Dim i As Integer
        ' The enum is stored as its number, so the numbers in eTableType are what the file holds.
        .Read("m_UserTableType", i) 'read as integer to avoid various compiler warnings
        m_UserTableType = CType(i, cUserTableItemCollection.eTableType)
        .Read("m_UserTableName", m_UserTableName)
      Else
        'code to read all previous versions goes here
        Throw (New cException(cException.eType.UnknownVersion))
      End If

      .ReadEnd() 'checks name of class
    End With
  End Sub

  ''' <summary>
  ''' Writes variables of this object to the stream.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

    'class description
    With stream
      ' The runtime type name is written here and is what ReadStart checks on load.
      .WriteStart(Me.GetType().ToString()) 'start of this class

      'file version (class version)
      .Write("s_ClassVersion", s_ClassVersion)
      'base class information
      MyBase.WriteSelf(stream)
      'write the rest of this class, in same order as ReadSelf()
      .Write("m_UserTableType", CInt(m_UserTableType))  'write as integer to avoid various compiler warnings
      .Write("m_UserTableName", m_UserTableName)

      .WriteEnd() 'end of this class
    End With
  End Sub

  ''' <summary>
  ''' Gets the user table class type.
  ''' </summary>
  Public Function GetUserTableClassTypeForTableDefinition() As Type
    Dim uttc As ZenvoTia.cUserTableClassType = GetUserTableClassTypeClass()
    If uttc IsNot Nothing Then
      Return uttc.GetUserTableClassTypeForTableDefinition(Me.TableType)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Gets the user table class type for table display.
  ''' </summary>
  Public Function GetUserTableClassTypeForTableDisplay() As Type
    Dim uttc As ZenvoTia.cUserTableClassType = GetUserTableClassTypeClass()
    If uttc IsNot Nothing Then
      Return uttc.GetUserTableClassTypeForTableDisplay(Me.TableType)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Find the class derived from cUserTableClassType and get it's class Type.
  ''' </summary>
  ''' <returns></returns>
  Private Function GetUserTableClassTypeClass() As ZenvoTia.cUserTableClassType
    ' Returns a new instance of the first non-abstract cUserTableClassType subclass met while
    ' scanning the listed assemblies, or Nothing if there is none. If several exist, which one
    ' wins depends on the scan order.
    For Each t0 As Type In cObjectFactory.AssemblyList
      For Each t As Type In System.Reflection.Assembly.GetAssembly(t0).GetTypes
        If (Not t.IsAbstract AndAlso t.IsSubclassOf(GetType(ZenvoTia.cUserTableClassType))) Then
          Return CType(cObjectFactory.NewModelObject(t.FullName), cUserTableClassType) 'return the derived's Type
        End If
      Next
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Modify the display attributes of properties controlled by this class.
  ''' </summary>
  ''' <param name="PropertyName">The name of the property whose attributes are modified. Default = "", which means all properties.</param>
  ''' <param name="SetAttributesFor">The class, PropertyGrid or TOM, whose attributes are modified.</param>
  ''' <remarks>This function handles this class's properties. 
  ''' The function in the base class, cModelBase, handles the PropertyName = "".
  ''' Properties handled by more than 1 class are handled by the function in the most derived class only.
  ''' This function also handles all the properties of the members of any collections that are members of this class.</remarks>
  Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
    '1st_recurse up the hierarchy to modify the display attributes (add and/or update the attributes)
    MyBase.SetAttributes(PropertyName, setAttributesFor)

    'now handle this class's properties:
    Dim ofdType As Type = Me.GetUserTableClassTypeForTableDefinition()
    ' Assign Set is shown in the grid only when the definition class for this table type derives
    ' from cGeometricObjectBase.
    Me.ModifyAttributeBrowsable(Of cUserTableItemCollection, Integer)(Function(obj) obj.AssignSet, ofdType IsNot Nothing AndAlso ofdType.IsSubclassOf(GetType(cGeometricObjectBase)))

    'note that collections and other reference objects are in the same attributes list as Properties 
    'call ModifyAttributeBrowsable(PropertyName, "collection_name", me_browsable_attribute) to handle them
    'or fix the Browsable status in the class.
  End Sub

  ''' <summary>
  ''' Update property values in the model or data model, then update other dependent items.
  ''' </summary>
  ''' <param name="PropertyName">The name of the property whose value change triggered this update of values. Default = "" which means all properties.</param>
  ''' <param name="oldValue">The old value of the property (if available and needed).</param>
  ''' <remarks>This function handles this class's properties.
  ''' Properties handled by more than 1 class must be handled by the function in the most derived class only.</remarks>
  Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional oldValue As Object = Nothing)
    '1st call base class functions to handle any changes needed for them
    MyBase.UpdateValues(PropertyName)
    'now do any changes needed for this class
  End Sub
#End Region

#Region " conversion routines "
  Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
		'convert the PropertyValue for PropertyName into a value that can be displayed for it (both from it's type to Object (using CType() or a special method) and perhaps to different units and/or formatted)
		'first recurse down to base class to convert this class's variables
		'this class's conversion routine is also called from this class's derived class (not necessarily this routine)
    ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)

    'convert assign set number into assign set name
    If Me.ContainsProperty(Of cUserTableItemCollection, Integer)(PropertyName, Function(obj) obj.AssignSet) Then
      'convert assign set number into assign set name
      Return xApplication.ObjectModel.AssignSets(CInt(PropertyValue)).Name
    End If
  End Function

  Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
    'convert the Value for PropertyName into a value that can be used for it (both to it's type from Object (using CType() or a special method) and perhaps to different units - including normalized units)
    'first recurse down to base class to convert this class's variables
    'this class's conversion routine is also called from this class's derived class (not necessarily this routine)
    ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

    'convert assign set name into assign set number
    If Me.ContainsProperty(Of cUserTableItemCollection, Integer)(PropertyName, Function(obj) obj.AssignSet) Then
      'convert name into number
      Return xApplication.ObjectModel.AssignSets.GetIndex(CStr(Value))
    End If
  End Function

  ''' <summary>
  ''' Handles the description list for combo box rendered properties defined in cUserTableItemCollection. 
  ''' </summary>
  ''' <param name="PropertyName">The name of the property for which the list is returned.</param>
  ''' <param name="DescriptionList">The list returned.</param>
  ''' <param name="SortType">The type of sorting for the list
  ''' The default for this function assumes the order of sort list is the same as cOrderedModelNamedCollection or some other collection of numbered objects.</param>
  Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
    '1st call base class functions to handle any changes needed for them
    MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    'now do any changes needed for this class

    'show assign set names
    If Me.ContainsProperty(Of cUserTableItemCollection, Integer)(PropertyName, Function(obj) obj.AssignSet) Then
      ' The base list is replaced, not extended, by the assign set names, and no further handling
      ' follows for this property.
      SortType = cComboBoxEditor.eSortType.ControlSortBoolean
      DescriptionList = xApplication.ObjectModel.AssignSets.GetNameList()
      Exit Sub
    End If
  End Sub
#End Region

#Region " Property name sorting "
  Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
    ''' <summary>
    ''' Constructor that handles the sorting order for this class and lines up the sorting order with the Property Locations.
    ''' </summary>
    Public Sub New()
      ' The grid shows Table Name first, then Assign Set.
      MyBase.SortOrder = New String() {(Me.GetPropertyName(Of cUserTableItemCollection, String)(Function(obj) obj.TableName)),
                                               (Me.GetPropertyName(Of cUserTableItemCollection, Integer)(Function(obj) obj.AssignSet))
        }
    End Sub
  End Class
#End Region

#Region " Property Descriptions "
  Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub
    ''' <summary>
    ''' Ties these description attributes to cUserTableItemCollection.
    ''' </summary>
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUserTableItemCollection)
      End Get
    End Property
  End Class
#End Region

#Region " Property DisplayNames "
  Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUserTableItemCollection)
      End Get
    End Property
  End Class
#End Region

#Region " Constants "
  'The table type database numbers must match that in cDatabaseTables class in the SAP2000, ETABS and SAFE code (and thus never change).
  'Changes here must also be carried over to SAP2000, ETABS and SAFE.
  Public Enum eTableType
    ''' <summary>
    ''' The numbers are not consecutive, and renumbering any of them changes how saved files are
    ''' read, since WriteSelf stores them as integers.
    ''' </summary>
    <cUserTableItemCollection.cDescription("None")> None = 0
    <cUserTableItemCollection.cDescription("All Tables")> AllTables = -1
    <cUserTableItemCollection.cDescription("Program Defined")> ProgramDefined = -2
    <cUserTableItemCollection.cDescription("Frame Object Definitions")> FrameObjectDefinitions = 2
    <cUserTableItemCollection.cDescription("Load Pattern Definitions")> LoadPatternDefinitions = 11
    <cUserTableItemCollection.cDescription("Load Case Definitions")> LoadCaseDefinitions = 12
    <cUserTableItemCollection.cDescription("Node Results")> NodeResults = 101
    <cUserTableItemCollection.cDescription("Frame Results")> FrameResults = 102
  End Enum
#End Region

End Class
