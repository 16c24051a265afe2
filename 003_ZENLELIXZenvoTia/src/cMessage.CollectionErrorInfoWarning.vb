Imports System.ComponentModel

''' <summary>A collection of messages</summary>
Public Class cMessageCollection
    Inherits cModelBaseCollection(Of cMessage)

    ''' <summary>
    ''' Written into every save and compared on load. Raising it without adding a matching Case in
    ''' ReadSelf makes this build reject the files it writes itself.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1 'The class version in case of persistance

    Sub New()
        ' Same as New(True): the collection comes out fully initialized.
        Me.New(True)
    End Sub

    ''' <summary>
    ''' With DoInitialize False, Initialize does not run. The caller must fill the object before
    ''' use, as the copy constructor does through InitializeMeFrom.
    ''' </summary>
    Sub New(DoInitialize As Boolean)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>Copy constructor.  Copies value to me.</summary>
    Sub New(ByVal value As cMessageCollection)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        InitializeMeFrom(value)
        ' Order matters. Containers are set only after InitializeMeFrom has copied the state, and
        ' CommonToUpdate runs last so it works on the copied, linked object.
        SetContainers()
        CommonToUpdate() 'this is needed to update from persistance because persistance uses InitalizeMeFrom in the CreateFromPersistance Module function
    End Sub

    ''' <summary>Required for properly cloning a collection, e.g. a collection derived from cModelBaseCollection, so that Clone() returns an object of the derived class</summary>
    Public Overrides Function Clone() As cModelBase
        ' At run time the result is a cMessageCollection, but callers still cast from cModelBase
        ' to reach typed members.
        Return New cMessageCollection(Me)
    End Function

  ''' <summary>
  ''' This class declares no fields of its own, so everything copied comes from the base collection
  ''' call.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    '--------------------------------------------------------------------------------
    ' This function is where we copy variables, objects and collections from another object to this one.
    '--------------------------------------------------------------------------------


    MyBase.InitializeMeFrom(value) 'this MUST be the top call to insure everything is initialized properly

    Dim mensure_value_Is_Not_Nothing_earlier_in_this_function As Boolean = True
    If value IsNot Nothing Then
      Dim x As cMessageCollection = TryCast(value, cMessageCollection)
      If x IsNot Nothing Then
        mensure_value_Is_Not_Nothing_earlier_in_this_function = False
      End If
    End If

  End Sub

    ''' <summary>Set object containers (mcontainingcollection, Model, MyLongName...)</summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers() 'this MUST be the top call to insure everything is initialized properly
    End Sub

    ''' <summary>This is called by (and only by) persistance.CreateFromPersistance</summary>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>Read in for persistance</summary>
    Protected Overrides Sub ReadSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamRead)
        ' Checked first so a missing stream raises the program's NullPointer cException instead of
        ' failing inside the With block.
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        Dim ClassVersion As Integer
        With stream
            .ReadStart()
            ' The key must match the one WriteSelf writes. The version is read before any base
            ' data so the right reader can be chosen.
            .Read("s_ClassVersion", ClassVersion)
            ' Files from a newer build are rejected before any item is read. Example: a stored
            ' version of 2 against s_ClassVersion 1 throws UnknownVersion.
            If ClassVersion > s_ClassVersion Then Throw (New cException(cException.eType.UnknownVersion)) ' can't read in a version later than what is implemented

            ' A stored 0 or a negative value passes the check above and is rejected here by Case
            ' Else. When s_ClassVersion is raised, each older version that must stay readable
            ' needs its own Case.
            Select Case ClassVersion
                Case 1 'supports version 1
                    ' The base reads the items. This call must stay between ReadStart and ReadEnd
                    ' so the items are taken from inside this object's block.
                    MyBase.ReadSelf(stream) 'cModelBaseCollection provides its version ReadSelf
                Case Else
                    Throw (New cException(cException.eType.UnknownVersion))
            End Select

            ' Reached only when nothing above threw. A throw leaves the block unclosed, and the
            ' caller has to handle it.
            .ReadEnd()
        End With

    End Sub

    ''' <summary>Write out for persistance</summary>
    Protected Overrides Sub WriteSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamWrite)
        ' Same null guard as ReadSelf, raised before anything is written.
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        With stream
            ' The full type name, namespace included, heads the block, so renaming the class or
            ' the namespace changes what new files contain.
            .WriteStart(Me.GetType.ToString())
            ' Write order must mirror ReadSelf: header, then version, then base content.
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream) 'cModelBaseCollection provides its version's write out
            .WriteEnd()
        End With

    End Sub

End Class

''' <summary>Class cMessageError holds an cMessage Error as the Message element, derived from base class cMessage</summary>
<TypeConverter(GetType(cMessageError.PropertyNameSorter))>
Public Class cMessageError
    Inherits cMessage

    ''' <summary>
    ''' ReadSelf accepts only versions from 1 up to this value. Raising it needs a new Case there.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1 'The class version in case of persistance

    ''' <summary>Category Name used for PropertyGrid and ErrorGrid</summary>
    Private Const CategoryGeneral As String = "General\5"

    Sub New()
        ' Same as New(True): the message comes out fully initialized.
        Me.New(True)
    End Sub

    Sub New(ByVal msg As String)
        ' Message is assigned after full initialization, so the text passed in is the value the
        ' object ends with. A Nothing argument is stored as given.
        Me.New(True) 'this constructor insures the details are linked from the beginning at InitializeMeFrom
        Me.Message = msg
    End Sub

    ''' <summary>
    ''' DoInitialize False skips Initialize, and the caller must then fill the object before use.
    ''' </summary>
    Sub New(DoInitialize As Boolean)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>Copy constructor</summary>
    Sub New(ByVal value As cMessageError)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        InitializeMeFrom(value)
        ' Containers are set after the copy so they refer to the copied state. CommonToUpdate runs
        ' last.
        SetContainers()
        CommonToUpdate() 'this is needed to update from persistance because persistance uses InitializeMeFrom in the CreateFromPersistance Module function
    End Sub

    ''' <summary>Required for properly cloning, so that Clone() returns an object of the derived class</summary>
    Public Overrides Function Clone() As cModelBase
        ' Clone goes through the copy constructor, so the clone is a cMessageError with its
        ' containers set and CommonToUpdate already run.
        Return New cMessageError(Me)
    End Function

    ''' <summary>
    ''' No fields are declared here, so any copying of the message text happens in the base call.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value) 'this MUST be the top call to insure everything is initialized properly
        Dim mensure_value_Is_Not_Nothing_earlier_in_this_function As Boolean = True
        If value IsNot Nothing Then
            Dim x As cMessageError = TryCast(value, cMessageError)
            If x IsNot Nothing Then
                mensure_value_Is_Not_Nothing_earlier_in_this_function = False
            End If
        End If


    End Sub

    ''' <summary>Set object containers (mcontainingcollection, Model, MyLongName...)</summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers() 'this MUST be the top call to insure everything is initialized properly
    End Sub

    ''' <summary>This is called by (and only by) persistance.CreateFromPersistance</summary>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>Message - Error Message defined in MyBase.cMessage</summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    <cUserTable("", True)>
    <cCategory(CategoryGeneral)>
    <cDescription("A program message")>
    <cDisplayName("Message")>
    <[ReadOnly](False), Browsable(True)>
    <cUnit(cDisplayUnit.eType.Text)>
    Overrides Property Message() As String
        Get
            ' The backing field is declared in cMessage, so all message types share the same
            ' storage.
            Return m_Message
        End Get
        Set(ByVal value As String)
            ' The value is stored as given: no trimming, no Nothing check, and no UpdateValues
            ' call from here.
            m_Message = value
        End Set
    End Property

    ''' <summary>Read in from persistance.</summary>
    ''' <param name="stream">Stream to read from to get this object</param>
  Protected Overrides Sub ReadSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamRead)
    ' Checked first so a missing stream raises the program's NullPointer cException before
    ' ReadStart.
    If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
    Dim ClassVersion As Integer
    With stream
      .ReadStart()
      .Read("s_ClassVersion", ClassVersion)
            ' Unlike the collection, versions 0 and below are rejected here, before the Select.
            ' Example: a stored 0 and a stored 2 both throw UnknownVersion.
            If ClassVersion <= 0 OrElse ClassVersion > s_ClassVersion Then Throw (New cException(cException.eType.UnknownVersion)) ' can't read in a version later than what is implemented
            Select Case ClassVersion
                ' After the range check above, 1 is the only value that reaches this Case.
                Case Is <= 1 'supports versions 0 thru 1
                    ' Base content is read inside this object's block, so this call must stay
                    ' between ReadStart and ReadEnd.
                    MyBase.ReadSelf(stream) 'cMessage provides its version's ReadSelf
                Case Else
                    Throw (New cException(cException.eType.UnknownVersion))
            End Select
            .ReadEnd()
        End With

    End Sub

    ''' <summary>Write out to persistance.</summary>
    ''' <param name="stream">Stream to send this object to writing</param>
  Protected Overrides Sub WriteSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamWrite)
    If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
    With stream
      ' The full type name heads the block, so renaming the class or the namespace changes what
      ' new files contain.
      .WriteStart(Me.GetType.ToString())
      ' The version goes before the base content, mirroring the read order in ReadSelf.
      .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream) 'cMessage provides its version's write out
            .WriteEnd()
        End With
    End Sub

    ''' <summary>Set the attributes of a property (by name)</summary>
    ''' <param name="PropertyName">String name of property to set the attributes of</param>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        ' Adds nothing to the base behaviour for any property name.
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub

    ''' <summary>Update selected item (by name) to propagate a change to itself and pushes a possible property value change to other objects (recursively).
    ''' This function must be called by each object that changes a value in this object whose editor doesn't publish (as some collection entries can't define events).</summary>
    ''' <param name="PropertyName">String Name of the property whose value was changed by the UI or the code</param>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub

    ''' <summary>Convert the value of selected value of this class's private variable to the value will be to display it in the UI. </summary>
    ''' <param name="PropertyName">Name of property to convert from database units</param>
    ''' <param name="PropertyValue">Value to convert from database units (internal code units)</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="ShowFormatted">False or unspecified to show unformatted value for editing, True to show formatted text for display.  Value is instead returned as a string.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <returns>Value in Display units. This is unformatted if the ShowFormatted argument is False, formatted if it's true.</returns>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        ' Pure pass-through. Message is marked as Text, so no unit conversion is added here.
        ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    End Function

    ''' <summary>Convert the value of selected value of this class's private variable from the value as input by the UI.</summary>
    ''' <param name="PropertyName">Name of property to convert to database units</param>
    ''' <param name="Value">Value to convert from the UI to database units</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <param name="MyEnumType">Type of Enumeration value that value is.  Needed to get an enumeration value from its 'long' display name.</param>
    ''' <returns>Value in database units (internal code units)</returns>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
        ' Pure pass-through to the base conversion from UI input.
        ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    End Function

    ''' <summary>Provides the list of element  names for a combo box editor of Name and the Name array for the
    ''' same values (DescriptionList), provided there is a list.</summary>
    ''' <param name="PropertyName">String: Name of property whose DescriptionList is needed, use "" for name of this element</param>
    ''' <param name="DescriptionList">String Array of the Names of all elements of this object</param>
    ''' <param name="SortType">Optional enum eSortType, default is unsorted (SortType.None)</param>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub

    ''' <summary>PropertyNameSorter needed because we're overiding the PropertyName to set the Description Attribute Order in the PropertyGrid</summary>
    ''' <remarks>Define this class for each leaf class (prevents multiple definitions for sorting)</remarks>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            MyBase.New()
            ' Sets the order of properties in the grid, and Message is the only entry. The lambda
            ' keeps the entry in step if the property is renamed.
            SortOrder = {GetPropertyName(Function(obj As cMessageError) obj.Message)}
        End Sub
    End Class

    ''' <summary>cDescriptionAttribute class looks up the property descriptions of cMessageError</summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        ''' <summary>Constructor with Descriptions</summary>
        ''' <param name="Description">Description in the description part of the property.</param>
        Sub New(ByVal Description As String)
            ' Inside cMessageError, the cDescription attribute on Message resolves to this nested
            ' class, because nested types are found before namespace-level ones.
            MyBase.New(Description)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's Description</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class. If this were copied into another message class
                ' unchanged, descriptions would be looked up on cMessageError.
                Return GetType(cMessageError)
            End Get
        End Property

    End Class

    ''' <summary>cCategoryAttribute class looks up the property categories of cMessageError</summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        ''' <summary>Constructor with Category Data</summary>
        ''' <param name="CategoryData">Category name for categorizing the property in its PropertyPages and ErrorGrid.</param>
        Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        ''' <summary>Returns type of this class so the generic base class can look up its property's Category</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class so categories are looked up on cMessageError.
                Return GetType(cMessageError)
            End Get
        End Property

    End Class

    ''' <summary>cDisplayNameAttribute class looks up the property display names of cMessageError</summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        ''' <summary>Constructor with DisplayText</summary>
        ''' <param name="DisplayText">DisplayText used in the ErrorGrid, FileSave, and PropertyGrid.</param>
        Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's MyDisplayName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class, or display names would come from the wrong type.
                Return GetType(cMessageError)
            End Get
        End Property

    End Class

    ''' <summary>cUserTableAttrubute tells this property is/isn't user displayable and the default field name string to use on Tables, and
    ''' whether the field should be repeated on tables with a header break.</summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        ''' <summary>Constructor with TableHeader Field Name, is user changable</summary>
        ''' <param name="DefaultUserFieldName">Default Field name for this property for Tables output when user selects to add it as a column.</param>
        ''' <param name="ShowField">True: Display the field for the Tables Output grid. False: Wouldn't display the field on the tables output grid.</param>
        ''' <param name="RepeatFieldAtTableBreaks">True to show the field every so many rows as defined in the tables output. False (default) to show the field only the first time the value is different from its last value.</param>
        Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's MyTableHeaderName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class for table header lookups.
                Return GetType(cMessageError)
            End Get
        End Property

    End Class

End Class

''' <summary>Class cMessageInfo holds an cMessage Info as the String Message element, derived from base class cMessage</summary>
<TypeConverter(GetType(cMessageInfo.PropertyNameSorter))>
Public Class cMessageInfo
    Inherits cMessage

    ''' <summary>
    ''' ReadSelf accepts only versions from 1 up to this value. Raising it needs a new Case there.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1 'The class version in case of persistance

    ''' <summary>Category Name used for PropertyGrid and ErrorGrid</summary>
    Private Const CategoryGeneral As String = "General\5"

    Sub New()
        ' Same as New(True): the message comes out fully initialized.
        Me.New(True)
    End Sub

    Sub New(ByVal msg As String)
        ' Message is assigned after full initialization, so the text passed in is the final value.
        ' A Nothing argument is stored as given.
        Me.New(True) 'this constructor insures the details are linked from the beginning at InitializeMeFrom
        Me.Message = msg
    End Sub

    ''' <summary>
    ''' DoInitialize False skips Initialize, and the caller must fill the object before use.
    ''' </summary>
    Sub New(DoInitialize As Boolean)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>Copy constructor</summary>
    Sub New(ByVal value As cMessageInfo)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        InitializeMeFrom(value)
        ' Containers are set after the copy so they refer to the copied state. CommonToUpdate runs
        ' last.
        SetContainers()
        CommonToUpdate() 'this is needed to update from persistance because persistance uses InitializeMeFrom in the CreateFromPersistance Module function
    End Sub

    ''' <summary>Required for properly cloning, so that Clone() returns an object of the derived class</summary>
    Public Overrides Function Clone() As cModelBase
        ' The clone is a cMessageInfo built through the copy constructor.
        Return New cMessageInfo(Me)
    End Function

    ''' <summary>
    ''' No fields are declared here, so any copying of the message text happens in the base call.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value) 'this MUST be the top call to insure everything is initialized properly
        Dim mensure_value_Is_Not_Nothing_earlier_in_this_function As Boolean = True
        If value IsNot Nothing Then
            Dim x As cMessageInfo = TryCast(value, cMessageInfo)
            If x IsNot Nothing Then
                mensure_value_Is_Not_Nothing_earlier_in_this_function = False
            End If
        End If

    End Sub

    ''' <summary>Set object containers (mcontainingcollection, Model, MyLongName...)</summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers() 'this MUST be the top call to insure everything is initialized properly
    End Sub

    ''' <summary>This is called by (and only by) persistance.CreateFromPersistance</summary>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>Message - String Info message defined in MyBase.cMessage</summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    <cUserTable("", True)>
    <cCategory(CategoryGeneral)>
    <cDescription("A program message")>
    <cDisplayName("Message")>
    <[ReadOnly](False), Browsable(True)>
    <cUnit(cDisplayUnit.eType.Text)>
    Overrides Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            ' The value is stored as given: no trimming, no Nothing check, and no UpdateValues
            ' call from here.
            m_Message = value
        End Set
    End Property

    ''' <summary>Read in from persistance.</summary>
    ''' <param name="stream">Stream to read from to get this object</param>
    Protected Overrides Sub ReadSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamRead)
        ' Checked first so a missing stream raises the program's NullPointer cException before
        ' ReadStart.
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        Dim ClassVersion As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", ClassVersion)
            ' Versions 0 and below, and any version above s_ClassVersion, throw UnknownVersion
            ' before the Select.
            If ClassVersion <= 0 OrElse ClassVersion > s_ClassVersion Then Throw (New cException(cException.eType.UnknownVersion)) ' can't read in a version later than what is implemented
            Select Case ClassVersion
                ' After the range check above, 1 is the only value that reaches this Case.
                Case Is <= 1 'supports versions 0 thru 1
                    ' Must stay between ReadStart and ReadEnd so base content is read from inside
                    ' this object's block.
                    MyBase.ReadSelf(stream) 'cMessage provides its version's ReadSelf
                Case Else
                    Throw (New cException(cException.eType.UnknownVersion))
            End Select
            .ReadEnd()
        End With

    End Sub

    ''' <summary>Write out to persistance.</summary>
    ''' <param name="stream">Stream to send this object to writing</param>
    Protected Overrides Sub WriteSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamWrite)
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        With stream
            ' The full type name heads the block, so renaming the class or the namespace changes
            ' what new files contain.
            .WriteStart(Me.GetType.ToString())
            ' The version is written before the base content, mirroring the read order.
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream) 'cMessage provides its version's write out
            .WriteEnd()
        End With
    End Sub

    ''' <summary>Set the attributes of a property (by name)</summary>
    ''' <param name="PropertyName">String name of property to set the attributes of</param>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        ' Adds nothing to the base behaviour for any property name.
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub

    ''' <summary>Update selected item (by name) to propagate a change to itself and pushes a possible property value change to other objects (recursively).
    ''' This function must be called by each object that changes a value in this object whose editor doesn't publish (as some collection entries can't define events).</summary>
    ''' <param name="PropertyName">String Name of the property whose value was changed by the UI or the code</param>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub

    ''' <summary>Convert the value of selected value of this class's private variable to the value will be to display it in the UI. </summary>
    ''' <param name="PropertyName">Name of property to convert from database units</param>
    ''' <param name="PropertyValue">Value to convert from database units (internal code units)</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="ShowFormatted">False or unspecified to show unformatted value for editing, True to show formatted text for display.  Value is instead returned as a string.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <returns>Value in Display units. This is unformatted if the ShowFormatted argument is False, formatted if it's true.</returns>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        ' Pure pass-through. Message is marked as Text, so no unit conversion is added here.
        ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    End Function

    ''' <summary>Convert the value of selected value of this class's private variable from the value as input by the UI.</summary>
    ''' <param name="PropertyName">Name of property to convert to database units</param>
    ''' <param name="Value">Value to convert from the UI to database units</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <param name="MyEnumType">Type of Enumeration value that value is.  Needed to get an enumeration value from its 'long' display name.</param>
    ''' <returns>Value in database units (internal code units)</returns>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
        ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    End Function

    ''' <summary>Provides the list of element  names for a combo box editor of Name and the Name array for the
    ''' same values (DescriptionList), provided there is a list.</summary>
    ''' <param name="PropertyName">String: Name of property whose DescriptionList is needed, use "" for name of this element</param>
    ''' <param name="DescriptionList">String Array of the Names of all elements of this object</param>
    ''' <param name="SortType">Optional enum eSortType, default is unsorted (SortType.None)</param>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub

    ''' <summary>PropertyNameSorter needed because we're overiding the PropertyName to set the Description Attribute Order in the PropertyGrid</summary>
    ''' <remarks>Define this class for each leaf class (prevents multiple definitions for sorting)</remarks>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            MyBase.New()
            ' Message is the only entry in the grid order. The lambda keeps it in step if the
            ' property is renamed.
            SortOrder = {GetPropertyName(Function(obj As cMessageInfo) obj.Message)}
        End Sub
    End Class

    ''' <summary>cDescriptionAttribute class looks up the property descriptions of cMessageInfo</summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        ''' <summary>Constructor with Description</summary>
        ''' <param name="Description">Description in the description part of the property.</param>
        Sub New(ByVal Description As String)
            ' Inside cMessageInfo, the cDescription attribute on Message resolves to this nested
            ' class, because nested types are found before namespace-level ones.
            MyBase.New(Description)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's Description</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class so descriptions are looked up on cMessageInfo.
                Return GetType(cMessageInfo)
            End Get
        End Property

    End Class

    ''' <summary>cCategoryAttribute class looks up the property categories of cMessageInfo</summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        ''' <summary>Constructor with Category Data</summary>
        ''' <param name="CategoryData">Category name for categorizing the property in its PropertyPages and ErrorGrid.</param>
        Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's Category</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class so categories are looked up on cMessageInfo.
                Return GetType(cMessageInfo)
            End Get
        End Property

    End Class

    ''' <summary>cDisplayNameAttribute class looks up the property display names of cMessageInfo</summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        ''' <summary>Constructor with DisplayText</summary>
        ''' <param name="DisplayText">DisplayText used in the ErrorGrid, FileSave, and PropertyGrid.</param>
        Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's MyDisplayName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class, or display names would come from the wrong type.
                Return GetType(cMessageInfo)
            End Get
        End Property

    End Class

    ''' <summary>cUserTableAttrubute tells this property is/isn't user displayable and the default field name string to use on Tables, and
    ''' whether the field should be repeated on tables with a header break.</summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        ''' <summary>Constructor with TableHeader Field Name, is user changable</summary>
        ''' <param name="DefaultUserFieldName">Default Field name for this property for Tables output when user selects to add it as a column.</param>
        ''' <param name="ShowField">True: Display the field for the Tables Output grid. False: Wouldn't display the field on the tables output grid.</param>
        ''' <param name="RepeatFieldAtTableBreaks">True to show the field every so many rows as defined in the tables output. False (default) to show the field only the first time the value is different from its last value.</param>
        Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's MyTableHeaderName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class for table header lookups.
                Return GetType(cMessageInfo)
            End Get
        End Property

    End Class

End Class

''' <summary>Class cMessageWarning holds an cMessage Warning as the String Message element, derived from base class cMessage</summary>
<TypeConverter(GetType(cMessageWarning.PropertyNameSorter))>
Public Class cMessageWarning
    Inherits cMessage

    ''' <summary>
    ''' ReadSelf accepts only versions from 1 up to this value. Raising it needs a new Case there.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1 'The class version in case of persistance

    ''' <summary>Category Name used for PropertyGrid and ErrorGrid</summary>
    Private Const CategoryGeneral As String = "General\5"

    Sub New()
        ' Same as New(True): the message comes out fully initialized.
        Me.New(True)
    End Sub

    Sub New(ByVal msg As String)
        ' Message is assigned after full initialization, so the text passed in is the final value.
        ' A Nothing argument is stored as given.
        Me.New(True) 'this constructor insures the details are linked from the beginning at InitializeMeFrom
        Me.Message = msg
    End Sub

    ''' <summary>
    ''' DoInitialize False skips Initialize, and the caller must fill the object before use.
    ''' </summary>
    Sub New(DoInitialize As Boolean)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>Copy constructor</summary>
    Sub New(ByVal value As cMessageWarning)
        '--------------------------------------------------------------------------------
        ' save base class intantiation is to false, because each inherited class instantiates the base
        ' classes, thus leading to multiple instantiations if the base class instantiation is not
        ' suppressed to false. This applies ONLY to objects derived from cModelBaseCollection with
        ' strongly typed inheritance.
        MyBase.New(False)
        '--------------------------------------------------------------------------------

        InitializeMeFrom(value)
        ' Containers are set after the copy so they refer to the copied state. CommonToUpdate runs
        ' last.
        SetContainers()
        CommonToUpdate() 'this is needed to update from persistance because persistance uses InitalizeFrom in the CreateFromPersistance Module function
    End Sub

    ''' <summary>Required for properly cloning, so that Clone() returns an object of the derived class</summary>
    Public Overrides Function Clone() As cModelBase
        ' The clone is a cMessageWarning built through the copy constructor.
        Return New cMessageWarning(Me)
    End Function

    ''' <summary>
    ''' No fields are declared here, so any copying of the message text happens in the base call.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value) 'this MUST be the top call to insure everything is initialized properly
        Dim mensure_value_Is_Not_Nothing_earlier_in_this_function As Boolean = True
        If value IsNot Nothing Then
            Dim x As cMessageWarning = TryCast(value, cMessageWarning)
            If x IsNot Nothing Then
                mensure_value_Is_Not_Nothing_earlier_in_this_function = False
            End If
        End If

    End Sub

    ''' <summary>Set object containers (mcontainingcollection, Model, MyLongName...)</summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers() 'this MUST be the top call to insure everything is initialized properly
    End Sub

    ''' <summary>This is called by (and only by) persistance.CreateFromPersistance</summary>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>Message - String warning message defined in MyBase.cMessage</summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    <cUserTable("", True)>
    <cCategory(CategoryGeneral)>
    <cDescription("A program message")>
    <cDisplayName("Message")>
    <[ReadOnly](False), Browsable(True)>
    <cUnit(cDisplayUnit.eType.Text)>
    Overrides Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            ' The value is stored as given: no trimming, no Nothing check, and no UpdateValues
            ' call from here.
            m_Message = value
        End Set
    End Property

    ''' <summary>Read in from persistance.</summary>
    ''' <param name="stream">Stream to read from to get this object</param>
    Protected Overrides Sub ReadSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamRead)
        ' Checked first so a missing stream raises the program's NullPointer cException before
        ' ReadStart.
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        Dim ClassVersion As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", ClassVersion)
            ' Versions 0 and below, and any version above s_ClassVersion, throw UnknownVersion
            ' before the Select.
            If ClassVersion <= 0 OrElse ClassVersion > s_ClassVersion Then Throw (New cException(cException.eType.UnknownVersion)) ' can't read in a version later than what is implemented
            Select Case ClassVersion
                ' After the range check above, 1 is the only value that reaches this Case.
                Case Is <= 1 'supports versions 0 thru 1
                    ' Must stay between ReadStart and ReadEnd so base content is read from inside
                    ' this object's block.
                    MyBase.ReadSelf(stream) 'cMessage provides its version's ReadSelf
                Case Else
                    Throw (New cException(cException.eType.UnknownVersion))
            End Select
            .ReadEnd()
        End With

    End Sub

    ''' <summary>Write out to persistance.</summary>
    ''' <param name="stream">Stream to send this object to writing</param>
    Protected Overrides Sub WriteSelf(stream As Global.ZENLELIX.ZenvoTia.IStreamWrite)
        If stream Is Nothing Then Throw (New cException(cException.eType.NullPointer))
        With stream
            ' The full type name heads the block, so renaming the class or the namespace changes
            ' what new files contain.
            .WriteStart(Me.GetType.ToString())
            ' The version is written before the base content, mirroring the read order.
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream) 'cMessage provides its version's write out
            .WriteEnd()
        End With
    End Sub

    ''' <summary>Set the attributes of a property (by name)</summary>
    ''' <param name="PropertyName">String name of property to set the attributes of</param>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        ' Adds nothing to the base behaviour for any property name.
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub

    ''' <summary>Update selected item (by name) to propagate a change to itself and pushes a possible property value change to other objects (recursively).
    ''' This function must be called by each object that changes a value in this object whose editor doesn't publish (as some collection entries can't define events).</summary>
    ''' <param name="PropertyName">String Name of the property whose value was changed by the UI or the code</param>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub

    ''' <summary>Convert the value of selected value of this class's private variable to the value will be to display it in the UI. </summary>
    ''' <param name="PropertyName">Name of property to convert from database units</param>
    ''' <param name="PropertyValue">Value to convert from database units (internal code units)</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="ShowFormatted">False or unspecified to show unformatted value for editing, True to show formatted text for display.  Value is instead returned as a string.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <returns>Value in Display units. This is unformatted if the ShowFormatted argument is False, formatted if it's true.</returns>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        ' Pure pass-through. Message is marked as Text, so no unit conversion is added here.
        ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    End Function

    ''' <summary>Convert the value of selected value of this class's private variable from the value as input by the UI.</summary>
    ''' <param name="PropertyName">Name of property to convert to database units</param>
    ''' <param name="Value">Value to convert from the UI to database units</param>
    ''' <param name="ConvertUnits">True to actually convert, False for no conversion.</param>
    ''' <param name="MyUnitsType">Type of units, e.g. Displacement, Force, to Convert Value to. You can use this to override the UnitsType defined in the attribute Name.</param>
    ''' <param name="MyEnumType">Type of Enumeration value that value is.  Needed to get an enumeration value from its 'long' display name.</param>
    ''' <returns>Value in database units (internal code units)</returns>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
        ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    End Function

    ''' <summary>Provides the list of element  names for a combo box editor of Name and the Name array for the
    ''' same values (DescriptionList), provided there is a list.</summary>
    ''' <param name="PropertyName">String: Name of property whose DescriptionList is needed, use "" for name of this element</param>
    ''' <param name="DescriptionList">String Array of the Names of all elements of this object</param>
    ''' <param name="SortType">Optional enum eSortType, default is unsorted (SortType.None)</param>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub

    ''' <summary>PropertyNameSorter needed because we're overiding the PropertyName to set the Description Attribute Order in the PropertyGrid</summary>
    ''' <remarks>Define this class for each leaf class (prevents multiple definitions for sorting)</remarks>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            MyBase.New()
            ' Message is the only entry in the grid order. The lambda keeps it in step if the
            ' property is renamed.
            SortOrder = {GetPropertyName(Function(obj As cMessageWarning) obj.Message)}
        End Sub
    End Class

    ''' <summary>cDescriptionAttribute class looks up the property descriptions of cMessageWarning</summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        ''' <summary>Constructor with Description</summary>
        ''' <param name="Description">Description in the description part of the property.</param>
        Sub New(ByVal Description As String)
            ' Inside cMessageWarning, the cDescription attribute on Message resolves to this
            ' nested class, because nested types are found before namespace-level ones.
            MyBase.New(Description)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's Description</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class so descriptions are looked up on cMessageWarning.
                Return GetType(cMessageWarning)
            End Get
        End Property

    End Class

    ''' <summary>cCategoryAttribute class looks up the property categories of cMessageWarning</summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        ''' <summary>Constructor with Category Data</summary>
        ''' <param name="CategoryData">Category name for categorizing the property in its PropertyPages and ErrorGrid.</param>
        Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)

        End Sub
        ''' <summary>Returns type of this class so the generic base class can look up its property's Category</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class so categories are looked up on cMessageWarning.
                Return GetType(cMessageWarning)
            End Get
        End Property

    End Class

    ''' <summary>cDisplayNameAttribute class looks up the property display names of cMessageWarning</summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        ''' <summary>Constructor with DisplayText</summary>
        ''' <param name="DisplayText">DisplayText used in the ErrorGrid, FileSave, and PropertyGrid.</param>
        Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        ''' <summary>Returns type of this class so the generic base class can look up its property's MyDisplayName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class, or display names would come from the wrong type.
                Return GetType(cMessageWarning)
            End Get
        End Property

    End Class

    ''' <summary>cUserTableAttrubute tells this property is/isn't user displayable and the default field name string to use on Tables, and
    ''' whether the field should be repeated on tables with a header break.</summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        ''' <summary>Constructor with TableHeader Field Name, is user changable</summary>
        ''' <param name="DefaultUserFieldName">Default Field name for this property for Tables output when user selects to add it as a column.</param>
        ''' <param name="ShowField">True: Display the field for the Tables Output grid. False: Wouldn't display the field on the tables output grid.</param>
        ''' <param name="RepeatFieldAtTableBreaks">True to show the field every so many rows as defined in the tables output. False (default) to show the field only the first time the value is different from its last value.</param>
        Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        ''' <summary>Returns type of this class so the generic base class can look up its property's MyTableHeaderName</summary>
        Protected Overloads Overrides ReadOnly Property MyType() As Type
            Get
                ' Must name the enclosing class for table header lookups.
                Return GetType(cMessageWarning)
            End Get
        End Property

    End Class

End Class
