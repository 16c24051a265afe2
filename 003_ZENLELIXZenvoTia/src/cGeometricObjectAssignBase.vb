Imports System.ComponentModel
Imports ZENLELIX.ZenvoTia.cGeometricObjectAssignBase

''' <summary>
''' Base class for property assignments. It holds the assign option and form configuration, and
''' reads the name, tower, story and bay from the geometric object that contains the assignment.
''' </summary>
Public MustInherit Class cGeometricObjectAssignBase
    Inherits cModelBase
    ''' <summary>
    ''' The class version number, should increment with each code change
    ''' </summary>
    ''' <remarks></remarks>
    Private Const s_ClassVersion As Integer = 1

    Private m_IsSingleAssign As Boolean
    Protected m_AssignFormConfiguration As eAssignFormConfiguration
    Protected m_AssignOption As eAssignOption

    ''' <summary>
    ''' A constant string for the category name of the fields
    ''' </summary>
    ''' <remarks></remarks>
    Private Const CategoryGeneral As String = "General\0"

    Public Enum eAssignOption
        <cDescription("Add to Existing")> Add = 1
        <cDescription("Replace Existing")> Replace = 2
        <cDescription("Delete Existing")> Delete = 3
    End Enum

    ''' <summary>
    ''' Enumerates the types of configurations a form can have when being opened from the form object
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eAssignFormConfiguration
        <cDescription("General Assign")> GeneralAssign = 1
        <cDescription("Property Select")> PropertySelect = 2
    End Enum

#Region " Constructors, initialize and cloning "
    ''' <summary>   Default constructor.  </summary>
    ''' <remarks>   Calls the primary constructor  </remarks>
    Public Sub New(ByVal isSingleAssign As Boolean)
        ' The one-argument constructor always runs Initialize.
        Me.New(True, isSingleAssign)
    End Sub

    ''' <summary>   Primary Constructor.  </summary>
    ''' <param name="DoInitialize"> True to do initialize. </param>
    ''' <param name="isSingleAssign">True for single assign assignments
    '''                             False for multiple assign assignments</param>
    ''' <remarks>   Calls base class constructor then initializes the values, if requested  </remarks>
    Public Sub New(ByVal DoInitialize As Boolean, ByVal isSingleAssign As Boolean)
        ' Call the base class constructor to set the parent pointer
        MyBase.New(False)

        ' Set only here, since the field is private, so IsSingleAssign stays fixed for the
        ' object's life.
        m_IsSingleAssign = isSingleAssign

        ' With DoInitialize False, m_AssignOption stays 0, which is not an eAssignOption member,
        ' until InitializeMeFrom or ReadSelf sets it.
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' Initialization. This is similar to the "Copy Constructor" concept used in C++,
    ''' in this abstract based class, we will not replicate base class variables!
    ''' </summary>
    ''' <remarks>This routine is meant to get and update fields that are required
    '''          in the base class</remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' The base class copies its own fields first. This class only copies what it adds.
        MyBase.InitializeMeFrom(value)

        ' true if we should initialize to defaults, False if we 
        ' copy from the passed argument
        Dim IsDefault As Boolean = True

        ' Check if we are cloning a valid object, 
        ' if so cast that object to this type
        If Not value Is Nothing Then
            Dim GeoAssignBase As cGeometricObjectAssignBase
            GeoAssignBase = TryCast(value, cGeometricObjectAssignBase)
            ' TryCast will return Nothing if the object being cloned is not of the defined type
            If Not GeoAssignBase Is Nothing Then
                ' We are copying from a known type, 
                '  therefore we should not initialize to default values 
                IsDefault = False

                ' Put code here to initialize from the value object
                m_AssignOption = GeoAssignBase.m_AssignOption
            End If
        End If

        ' Replace is used when value is Nothing or is not a cGeometricObjectAssignBase.
        If IsDefault Then
            ' Put code here to initialize to default values
            m_AssignOption = eAssignOption.Replace
        End If
        ' Always reset to GeneralAssign; it is never copied from value.
        m_AssignFormConfiguration = eAssignFormConfiguration.GeneralAssign
    End Sub

#End Region
#Region " Containers and Parent Child Relationships "
    ''' <summary>   
    ''' Setup all the containers
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub
    ''' <summary>
    ''' Place holder, put something here to either fill or check the contents of any defined item
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
        ' If any items are added to the containers that are not added by a read you should
        '  place them here 

    End Sub
#End Region

#Region " Compare and Check Functions "
    ''' <summary>
    ''' Is this a single assign? 
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property IsSingleAssign As Boolean
        Get
            Return m_IsSingleAssign
        End Get
    End Property
#End Region

#Region " Properties "
    ''' <summary>
    ''' Gets the collection this object belongs to.
    ''' </summary>
    ''' <value>The collection, or Nothing in this base class.</value>
    <cOutsideReference()> _
    <Browsable(False)> _
    Public Overridable ReadOnly Property MyCollection() As INamedCollection
        Get
            ' This base class belongs to no collection. Derived classes override this to return
            ' theirs.
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns the name of the object
    ''' </summary>
    ''' <value>The unique name of the object</value>
    <cUnit(cDisplayUnit.eType.Text)> _
    <cGeometricObjectAssignBase.cUserTable("ObjName", True)> _
    <cGeometricObjectAssignBase.cDisplayName("Object Name")> _
    <cGeometricObjectAssignBase.cDescription("The object name.")> _
    <cGeometricObjectAssignBase.cCategory("General\0")> _
    <Browsable(False)> _
    <TypeConverter(GetType(cComboBoxConverter)), Editor(GetType(cComboBoxEditor), GetType(Drawing.Design.UITypeEditor)), [ReadOnly](False)> _
    Public Property UniqueName As String
        Get
            Dim obj As cModelNamed
            ' The name comes from the nearest cModelNamed container. With no container the result
            ' is "", not Nothing.
            obj = Me.ContainerOfType(Of cModelNamed)()                                                                                                   ' get the container
            If Not obj Is Nothing Then                                                                                                          ' if the container is nothing, return nothing
                Return obj.Name                                                                                           ' else, return the object name
            End If
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Gets the number of the tower on which this object resides.
    ''' </summary>
    ''' <value>
    ''' An integer containing the 0-based index of the tower.
    ''' </value>
    ''' <remarks>
    ''' <para>
    ''' <b>Chronology, in response to major incidents and feature improvements (according to version number):</b>
    ''' </para>
    ''' <para>
    ''' v12.1.0: Changed this Property to be a Get only, and added 3rd party ability to call the members.
    ''' </para>
    ''' <para>
    ''' v14.0.0: Added a comment section, implemented From/To conversions and SetAttributes, and renamed the property "TowerNumber" to "Tower".
    ''' </para>
    ''' </remarks>
    <cGeometricObjectAssignBase.cCategory("General\0")> _
    <cGeometricObjectAssignBase.cUserTable("Tower", True)> _
    <cGeometricObjectAssignBase.cDescription("The object tower.")> _
    <cGeometricObjectAssignBase.cDisplayName("Tower")> _
    <cUnit(cDisplayUnit.eType.Text)> _
    <Browsable(False)> _
    <[ReadOnly](True)> _
    Public ReadOnly Property Tower As Integer
        Get
            Dim obj As cGeometricObjectBase
            ' The tower is read live from the containing geometric object, not stored here.
            obj = Me.ContainerOfType(Of cGeometricObjectBase)                                                                                                   ' get the container
            If Not obj Is Nothing Then                                                                                                          ' if the container is nothing, return nothing
                Return obj.Tower                                                                                           ' else, return the object tower
            End If
            ' -1 means there is no container. It lies outside the 0-based tower range.
            Return -1
        End Get
    End Property

    ''' <summary>   
    ''' Gets the story name. 
    ''' </summary>
    ''' <value>
    ''' A string containing the story names.
    ''' </value>
    <cUnit(cDisplayUnit.eType.Text)> _
    <cGeometricObjectAssignBase.cUserTable("Story", True)> _
    <cGeometricObjectAssignBase.cDisplayName("Story")> _
    <cGeometricObjectAssignBase.cDescription("The object story.")> _
    <cGeometricObjectAssignBase.cCategory("General\0")> _
    <Browsable(False)> _
    <[ReadOnly](True)> _
    Public ReadOnly Property [Story]() As String
        Get
            Dim obj As cGeometricObjectBase
            obj = Me.ContainerOfType(Of cGeometricObjectBase)                    ' get the container
            If Not obj Is Nothing Then                                      ' if the container is nothing, return nothing
                ' Builds the expanded story name from the container's model, tower and story.
                Return xApplication.ProgramControl.StoryNameExpanded(obj.Model, obj.Tower, obj.Story)                           ' else, return the story name
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of the bay on which this object reside.
    ''' </summary>
    ''' <value>
    ''' An integer containing the 0-based index of the bay.
    ''' </value>
    <cUnit(cDisplayUnit.eType.Text)> _
    <cGeometricObjectAssignBase.cUserTable("Bay", True)> _
    <cGeometricObjectAssignBase.cDisplayName("Object Bay Name")> _
    <cGeometricObjectAssignBase.cDescription("The object bay name.")> _
    <cGeometricObjectAssignBase.cCategory("General\0")> _
    <Browsable(False)> _
    <[ReadOnly](True)> _
    Public ReadOnly Property Nname As Integer
        Get
            Dim obj As cGeometricObjectBase
            obj = Me.ContainerOfType(Of cGeometricObjectBase)                                                                                                   ' get the container
            If Not obj Is Nothing Then                                                                                                          ' if the container is nothing, return nothing
                Return obj.Nname                                                                                           ' else, return the object bay
            End If
            ' -1 means there is no container, the same as Tower.
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Gets the number which corresponds to the type of form that the assignment form configuration
    ''' in the forms is configured to.
    ''' </summary>
    ''' <value>
    ''' An integer containing enumeration index.
    ''' </value>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property AssignFormConfiguration() As eAssignFormConfiguration
        Get
            Return m_AssignFormConfiguration
        End Get
    End Property
    ''' <summary>
    ''' Gets the number which corresponds to the type of form that the AssignOption
    ''' in the forms is configured to.
    ''' </summary>
    ''' <value>
    ''' An integer containing enumeration index.
    ''' </value>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property AssignOption() As eAssignOption
        Get
            Return m_AssignOption
        End Get
        Set(ByVal value As eAssignOption)
            m_AssignOption = value
        End Set
    End Property

#End Region
#Region " Read/Write code "
    ''' <summary>
    ''' Read in the object data
    ''' </summary>
    ''' <param name="stream">The stream data to read from</param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        Dim ClassVersion As Integer

        ' Read the version number
        With stream
            .ReadStart()
            ' The key must match the one WriteSelf writes, or the version cannot be found.
            .Read("s_ClassVersion", ClassVersion)
            ' A file from a newer class version is rejected before any base data is read.
            If (ClassVersion > s_ClassVersion) Then
                Throw New cException(cException.eType.UnknownVersion)
            End If

            ' Read the base class info if it exists
            If ClassVersion = 1 Then
                ' Version 1 holds only the base class data. A new version needs its own branch
                ' here.
                MyBase.ReadSelf(stream)
            Else ' Unknown version
                Throw New cException(cException.eType.UnknownVersion)
            End If

            ' ReadEnd must balance ReadStart, or the following data in the stream is read out of
            ' step.
            .ReadEnd()
        End With

        ' assign properties with default value to these properties
        m_AssignOption = eAssignOption.Replace
    End Sub
    ''' <summary>
    ''' Writes information about the object to a stream
    ''' </summary>
    ''' <param name="stream">The stream</param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream
            ' write the class start tag and version number
            .WriteStart(Me.GetType.ToString)
            ' Only the version and base data are written. AssignOption is not stored, so ReadSelf
            ' sets it back to Replace.
            .Write("s_ClassVersion", s_ClassVersion)

            ' Write the base class info
            MyBase.WriteSelf(stream)



            ' WriteEnd closes the tag opened by WriteStart with this object's runtime type name.
            .WriteEnd()
        End With
    End Sub
#End Region
#Region " Model Checking "
    ''' <summary>
    ''' Is there anything to do?
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WillDoSomething() As Boolean
        ' Checks against the model this object belongs to.
        Return WillDoSomething(Me.Model)
    End Function

    ''' <summary>
    ''' Returns true if performing an assignment in the given model 
    ''' will actually do something, for example an elastic link section
    ''' property might check to see if any elastic links are present in
    ''' the model.
    ''' </summary>
    ''' <param name="aModel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function WillDoSomething(ByVal aModel As cModel) As Boolean
        ' By default an assignment always counts as doing something. Overrides can return False,
        ' for example when the model has no objects of the target type.
        Return True
    End Function

    ''' <summary>
    ''' Checks the model for any errors specific to this definition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CheckSelf()
        MyBase.CheckSelf()
    End Sub

    ''' <summary>
    ''' msg is passed ByVal, so the caller's string is not changed. myModelObject must not be
    ''' Nothing, because its ToString and Name are read.
    ''' </summary>
    Protected Sub AppendCheckSelfMessage(ByVal msg As String, ByVal myModelObject As cGeometricObjectBase)

        ' Each detail goes on its own line, indented by four spaces, with two spaces after the
        ' label. For example: "msg\n    Object Name:  B1".
        Dim newLineIndent As String = vbLf & Space(4)
        msg += newLineIndent + cI18N.GT("Object Type:", "cGeometricObjectAssignBase") + Space(2)
        msg += myModelObject.ToString
        msg += newLineIndent + cI18N.GT("Object Name:", "cGeometricObjectAssignBase") + Space(2)
        msg += myModelObject.Name
        msg += newLineIndent + cI18N.GT("Assignment Type:", "cGeometricObjectAssignBase") + Space(2)
        msg += ClassDescription()
        ' Add returns the index of the new message. That index is used to link the message to the
        ' object.
        Dim i As Integer = Model.Messages.Add(New cMessageError(msg))
        Model.Messages(i).ItemObject = myModelObject

    End Sub

#End Region
#Region " Undo / Redo Code "

    ''' <summary>
    ''' Get the arguments for an undo.  The undo object may be nothing if sufficient
    ''' arguments do not exist.
    ''' </summary>
    ''' <returns>Undo arguments or Nothing if it can not be done.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetUndoArgs() As cUndo.cArgs
        Dim ToContainer As INamedCollection = Nothing
        Dim ToObj As cModelNamed = Nothing

        ToContainer = Nothing
        Dim Args As cUndo.cArgs = Nothing

        ' With ForgetUndo set, no arguments are built and Nothing is returned.
        If Not Model.ForgetUndo Then                                    ' if the user isn't forgetting about undo/redo,
            ToObj = Me.ContainerOfType(Of cModelNamed)()                    ' get the containers
            If Not ToObj Is Nothing Then                    ' make sure they exist
                ' Both the named container and its collection must exist. If either is missing the
                ' result is Nothing.
                ToContainer = Me.ContainerOfTypeCollection(Of INamedCollection)()                  ' if so, grab the new data for the redo stack
                If Not ToContainer Is Nothing Then
                    ' The collection is indexed by the containing object, and the result is passed
                    ' into the undo arguments.
                    Args = New cUndo.cArgs(ToContainer, ToContainer(ToObj), ToObj, Nothing)     ' and make the new args       
                End If
            End If
        End If

        Return Args

    End Function

#End Region
#Region " Properties and PropertyGrid "
    ''' <summary>
    ''' Sets the readonly,browsable, and preliminary data.
    ''' </summary>
    ''' <param name="PropertyName">The name of the property to set.
    ''' Pass Empty String to set the attributes for all properties.</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        ' The base attributes are set first, so the browsable changes below are not overwritten.
        MyBase.SetAttributes(PropertyName, setAttributesFor)

        ' Show these items in tables only
        Me.ModifyAttributeBrowsable(Of cGeometricObjectAssignBase)(Function(obj) obj.UniqueName, setAttributesFor = eSetAttributesFor.Table)

        ' UniqueName, Tower, Story and Nname are browsable only when attributes are set for a
        ' table. In the property grid they stay hidden, matching their Browsable(False).
        Me.ModifyAttributeBrowsable(Of cGeometricObjectAssignBase)(Function(obj) obj.Tower, setAttributesFor = eSetAttributesFor.Table)

        Me.ModifyAttributeBrowsable(Of cGeometricObjectAssignBase)(Function(obj) obj.Story, setAttributesFor = eSetAttributesFor.Table)

        Me.ModifyAttributeBrowsable(Of cGeometricObjectAssignBase)(Function(obj) obj.Nname, setAttributesFor = eSetAttributesFor.Table)

    End Sub


    ''' <summary>
    ''' Updates the values 
    ''' </summary>
    ''' <param name="PropertyName">The name of the property that was updated, 
    ''' pass Empty string if multiple properties were updated</param>
    ''' <param name="oldValue">Contains the old value of the property
    ''' NOT ALWAYS SET</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName)

    End Sub

    ''' <summary>
    ''' Convert the property to the required data for the PropertyGrid
    ''' </summary>
    ''' <param name="PropertyName">The name of the property to convert</param>
    ''' <param name="PropertyValue">The value to convert</param>
    ''' <returns>The converted value</returns>
    ''' <remarks></remarks>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object,
                                        ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        ' call the base class to convert properties that it has first
        Dim MyValue As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)


        ' then convert properties in this class
        ' Read only properties do not need converted

        ' Converts the tower from an integer to a Tower text value.
        If ContainsProperty(PropertyName, Function(obj As cGeometricObjectAssignBase) obj.Tower) Then
            ' The base result is discarded for Tower. The integer in PropertyValue is turned into
            ' the tower's display name.
            Return xApplication.ProgramControl.TowerName(Me.Model, PropertyValue)
        End If

        ' Converts the bay from an interger to a bay text value.
        If ContainsProperty(PropertyName, Function(obj As cGeometricObjectAssignBase) obj.Nname) Then
            Dim geoBase As cGeometricObjectBase
            ' Requires a cGeometricObjectBase container, because geoBase is dereferenced on the
            ' next line.
            geoBase = Me.ContainerOfType(Of cGeometricObjectBase)()
            ' The bay name depends on this object's tower and on the type of the containing
            ' object.
            Return xApplication.ProgramControl.BayName(Me.Model, Me.Tower, PropertyValue, geoBase.GetType)
        End If

        ' Every property not handled above uses the base class conversion.
        Return MyValue
    End Function

    ''' <summary>
    ''' Convert the Value from the PropertyGrid to the required data
    ''' </summary>
    ''' <param name="PropertyName">The name of the property to convert</param>
    ''' <param name="Value">The value to convert</param>
    ''' <returns>The converted value</returns>
    ''' <remarks></remarks>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object,
                                          ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing,
                                          Optional ByVal MyEnumType As Type = Nothing) As Object
        ' Return converted data
        Dim MyValue As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

        ' Read only properties do not need converted

        Return MyValue
    End Function

#Region " Properties && attributes to display to public "
    ''' <summary>
    ''' Gets the list of description elements for the ComboBoxConverter
    ''' </summary>
    ''' <param name="PropertyName">The name of the element</param>
    ''' <param name="DescriptionList">The list of values</param>
    ''' <param name="SortType">The type of sort-order (if any) 
    ''' to follow in the combo box.  Control will handle 
    ''' sorting if ControlSort values are used.</param>
    ''' <remarks></remarks>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String,
                ByRef DescriptionList() As String,
                Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)


        ' change the UniqueName descriptions to the object names of the 
        '  object that they can be assigned to

        ' Listbox contains the names of the objects it can 
        ' For example: frmAssignToBeam would contain a listbox with the
        '   names of all the beams avaible for this assignment

        If ContainsProperty(PropertyName, Function(obj As cGeometricObjectAssignBase) obj.UniqueName) Then

            ' set the sort type for the control to sort the items
            SortType = cComboBoxEditor.eSortType.ControlSortBoolean


            ' The candidate names come from the collection that contains this assignment.
            Dim MyContainer As INamedCollection
            MyContainer = Me.ContainerOfTypeCollection(Of INamedCollection) ' get the collection of items

            ' A Nothing or empty collection leaves DescriptionList unchanged.
            If MyContainer Is Nothing Then
            ElseIf MyContainer.Count <= 0 Then
            Else
                ' Sized for every item first, then trimmed below to the items that are alive.
                ReDim DescriptionList(MyContainer.Count - 1)

                ' when the itemlist needs to be changed,
                ' get the collection and fill in the name 
                ' of each of the objects that could have a 
                ' thickness from this collection
                Dim i As Integer = -1
                ' Every item must be a cGeometricObjectBase, or the For Each cast throws.
                For Each item As cGeometricObjectBase In MyContainer
                    If item.Alive Then
                        i += 1
                        DescriptionList(i) = item.Name
                    End If
                Next

                ' Make sure the list is the right size
                If i <> (MyContainer.Count - 1) Then
                    ' Trims the unused slots. Example: 5 items with 3 alive gives i = 2, so the
                    ' list keeps 3 names. With none alive, i = -1 and the list becomes empty.
                    ReDim Preserve DescriptionList(i)
                End If
            End If

        Else ' Pass it on to the base class
            MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
        End If

    End Sub


    ''' <summary>
    ''' Return the specific sort order. 
    ''' This is overridden in derived classes to give the specific sort order
    ''' </summary>
    ''' <returns>List of Specific sort order</returns> 
    ''' <remarks></remarks>
    Public Overrides Function GetSortOrder() As String()
        ' Get the base class sort order
        Dim SortOrder As New List(Of String)
        ' The base order is returned unchanged. This class adds no entries.
        SortOrder.AddRange(MyBase.GetSortOrder)
        ' Change the order of the properties to display in the 
        ' dialog box which is not currently used

        Return SortOrder.ToArray

    End Function

    ''' <summary>
    ''' Table for adding and removing items to/from user tables.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        ''' <summary>
        ''' MyType ties this attribute to cGeometricObjectAssignBase. The properties above use this
        ''' class-qualified form.
        ''' </summary>
        Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGeometricObjectAssignBase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Category attribute scoped to cGeometricObjectAssignBase through MyType.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(CategoryData As String)
            MyBase.new(CategoryData)
        End Sub


        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGeometricObjectAssignBase)

            End Get
        End Property
    End Class

    ''' <summary>
    ''' Description attribute scoped to cGeometricObjectAssignBase through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGeometricObjectAssignBase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Display name attribute scoped to cGeometricObjectAssignBase through MyType.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGeometricObjectAssignBase)
            End Get
        End Property
    End Class
#End Region
#End Region

#Region " Store data to the defining table "
    ''' <summary>
    ''' A delegate which will define the geometric object
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub DefineDelegate()
    ''' <summary>
    ''' Returns the delegate to define this object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetDefineDelegate() As DefineDelegate
        ' Nothing means this assignment has no define step. Derived classes return one when they
        ' do.
        Return Nothing
    End Function
#End Region
#Region " Meta Data functions"
    ''' <summary>
    ''' Returns the name of the assignment
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AssignInfoString() As String
        ' For example "Assigning Thickness": the translated word, one space, then the class
        ' description.
        Return cI18N.GT("Assigning", "cGeometricObjectAssignBase") + Space(1) + Me.ClassDescription
        ' something like "Assigning Thickness"
    End Function

    ''' <summary>
    ''' Checks if it is OK to perform the assignment
    ''' </summary>
    ''' <param name="model"></param>
    ''' <param name="classType">The class type of the object for permissions.
    ''' Pass Nothing to skip this test.</param>
    ''' <param name="collection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OKToShowAssign(ByVal model As cModel,
                                          ByVal classType As Type,
                                          ByVal collection As INamedCollection) As Boolean
        ' A locked model always gives False, and model must not be Nothing.
        If Not model.IsLocked Then ' model is not locked so continue
            Dim showAssign As Boolean = False
            ' A Nothing classType skips the check on whether the class is exposed in the program.
            If classType Is Nothing Then
                ' Ok to show the assign
                showAssign = True
            Else ' Check if the class is exposed in the program
                showAssign = cReflectionHelper.ClassIsExposedInProgram(classType)
            End If

            If showAssign Then
                ' collection is checked only after the other tests pass. A Nothing collection
                ' throws only in that case.
                If collection Is Nothing Then
                    Throw New cException(cException.eType.NullPointer, "collection can not be Nothing")
                End If
                ' check if there is anything of this type to add property to
                ' For this type, at least one item has to alive inside the collection for us to exit this routine
                If collection.CountAlive > 0 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Gets the type of table display
    ''' </summary>
    ''' <param name="programDefined">The type of the class if it is class exposed
    ''' in the program, pass Nothing if user defined</param>
    ''' <param name="userDefined">The type of the Table if user defined 
    ''' Invalid if programDefined is not Nothing</param>
    ''' <remarks></remarks>
    Public Overridable Sub GetTableDisplayType(ByRef programDefined As Type,
                                               ByRef userDefined As cUserTableItemCollection.eTableType)
        programDefined = Nothing
        userDefined = cUserTableItemCollection.eTableType.None
        Return
    End Sub

    ''' <summary>
    ''' Perform the Action after Assign.
    ''' </summary>
    ''' <remarks>
    ''' Performs any post actions
    ''' </remarks>
    Public Overridable Sub PerformActionAfterAssign()

    End Sub
#End Region

End Class

''' <summary>
''' Typed collection of assignments. It adds only its own versioned read and write to the base
''' collection.
''' </summary>
Public MustInherit Class cGeometricObjectAssignBaseCollection(Of T As cGeometricObjectAssignBase)
    Inherits cModelBaseCollection(Of T)
#Region " Class Setup Code "
    ''' <summary>
    ''' The class revision number
    ''' </summary>
    ''' <remarks></remarks>
    Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The default constructor always runs Initialize.
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Multi init constructor
    ''' </summary>
    ''' <param name="DoInitialize">True to do the default initialization
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' The base is built without initializing, so Initialize runs once, here, after
        ' construction.
        MyBase.New(False)

        If DoInitialize Then ' initialize if needed
            Me.Initialize()
        End If

    End Sub

    ''' <summary>
    ''' Initialization. This is similar to the "Copy Constructor" concept used in C++,
    ''' in this abstract based class, we will not replicate base class variables!
    ''' </summary>
    ''' <remarks>This routine is meant to get and update fields that are required
    '''          in the base class</remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        ' true if we should initialize to defaults, False if we 
        ' copy from the passed argument
        Dim IsDefault As Boolean = True

        ' Check if we are cloning a valid object, 
        ' if so cast that object to this type
        If Not value Is Nothing Then


            Dim obj As cGeometricObjectAssignBaseCollection(Of T)

            ' Only a collection with the same T counts as a copy source. This class has no fields
            ' of its own to copy.
            obj = TryCast(value, cGeometricObjectAssignBaseCollection(Of T))

            ' TryCast will return Nothing if the object being cloned is not of the defined type
            If Not obj Is Nothing Then

                ' We are copying from a known type, 
                '  therefore we should not initialize to default values 
                IsDefault = False

                ' Put code here to initialize from the value object


            End If
        End If


    End Sub

#End Region

#Region " Containers and Parent Child Relationships "
    ''' <summary>
    ''' Setup all the containers
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetContainers()

        MyBase.SetContainers()
    End Sub

    ''' <summary>
    ''' Place holder, put something here to either fill or check the contents of any defined item
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()

        MyBase.FillRequiredItems()

        ' If any items are added to the containers that are not added by a read you should
        '  place them here 

    End Sub

#End Region

#Region " Read/Write code "
    ''' <summary>
    ''' Read in the object data
    ''' </summary>
    ''' <param name="stream">The stream data to read from</param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

        ' Reads the same layout WriteSelf writes: start tag, version, base data, end tag.
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        Dim ClassVersion As Integer

        With stream


            ' Read the version number
            .ReadStart()

            .Read("s_ClassVersion", ClassVersion)
            ' A newer collection version is rejected before any items are read.
            If (ClassVersion > s_ClassVersion) Then
                Throw New cException(cException.eType.UnknownVersion)
            End If


            ' Read the base class info if it exists
            If ClassVersion = 1 Then
                ' Version 1 holds only the base collection data.
                MyBase.ReadSelf(stream)


            Else ' Unknown version
                Throw New cException(cException.eType.UnknownVersion)
            End If


            .ReadEnd()

        End With

    End Sub

    ''' <summary>
    ''' Writes information about the object to a stream
    ''' </summary>
    ''' <param name="stream">The stream</param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream

            ' write the class start tag and version number
            .WriteStart(Me.GetType.ToString)
            ' The key must match the one ReadSelf reads.
            .Write("s_ClassVersion", s_ClassVersion)

            ' Write the base class info
            MyBase.WriteSelf(stream)


            .WriteEnd()

        End With

    End Sub

#End Region

End Class
