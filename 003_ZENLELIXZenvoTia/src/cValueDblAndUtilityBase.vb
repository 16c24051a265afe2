Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel

''' <summary>
''' A model data type holding a single double value
''' </summary>
''' <remarks></remarks>
Public MustInherit Class cValueDbl
    Inherits cModelBase

#Region "Class Version"
    ''' <summary>
    ''' Written as the first field of every saved cValueDbl. ReadSelf rejects any saved version
    ''' below 1 or above this value.
    ''' </summary>
    Const s_ClassVersion As Integer = 1

#End Region ' Class Version

#Region "Fields"
    'Value
    Protected m_Value As Double


#End Region 'Fields

#Region "Constructors"
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Explicitly define whether to Initialize cModelBase fields. Only set DoInitialize "False" for cModelBase objects where another object controls base class data. Be very careful with this!
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' False is passed so the base does not initialize itself; whether Initialize runs is
        ' left to DoInitialize.
        MyBase.New(False)
        If (DoInitialize = True) Then Initialize()
    End Sub

    Public Sub New(ByVal value As cValueDbl)
        MyBase.New(False)
        ' Fields are copied before SetContainers and CommonToUpdate run, so both work on the
        ' copied data. A Nothing or non-cValueDbl value gives the defaults, with m_Value at 0.
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
#End Region 'Constructors

#Region "Initialize From Value"

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' Base fields are set first. This level then copies m_Value from a cValueDbl source or
        ' falls back to 0.
        MyBase.InitializeMeFrom(value)
        Dim mDefault As Boolean = True
        If (value IsNot Nothing) Then
            Dim c As cValueDbl = TryCast(value, cValueDbl)
            If (c IsNot Nothing) Then
                mDefault = False
                m_Value = c.m_Value
            End If
        End If

        If (mDefault) Then
            'Do the default initializations
            m_Value = 0
        End If
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region 'Initialize From Value

#Region "Read/Write"

    ''' <summary>
    ''' Populates this with a stream
    ''' <param name="stream">stream to populate from</param>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        Dim classVersionID As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", classVersionID)
            ' Versions from 1 to s_ClassVersion are accepted. Anything else, including zero,
            ' throws before any other field is read.
            If (classVersionID <= 0 OrElse classVersionID > s_ClassVersion) Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf (classVersionID <= 1) Then
                ' The read order must mirror WriteSelf: version, base fields, then m_Value.
                MyBase.ReadSelf(stream)
                .Read("m_Value", m_Value)

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes this to a stream
    ''' <param name="stream">stream to write to</param>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        With stream
            ' The runtime type name is written, so the stream records the concrete subclass
            ' rather than cValueDbl.
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)   ' Write the current class version
            MyBase.WriteSelf(stream)
            ' m_Value goes after the base data, and ReadSelf reads it from the same place.
            .Write("m_Value", m_Value)

            .WriteEnd()
        End With
    End Sub

#End Region 'Read/Write

#Region "Set Attributes"
    ''' <summary>
    ''' Sets attributes in forms, etc. based on the current property of the class, multiple lines in a form, etc or from a dictionary item
    ''' </summary>
    ''' <param name="PropertyName"></param>
    ''' <param name="setAttributesFor"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub
#End Region 'Set Attributes

#Region "Update Values"
    ''' <summary>
    ''' Updates associated items in a form, etc. when the current property changes
    ''' </summary>
    ''' <param name="PropertyName"></param>
    ''' <param name="oldValue"></param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName)
    End Sub
#End Region 'Update Values

#Region "Conversions"
    ''' <summary>
    ''' Converts a value to/from user/internal units using the display unit from a property.
    ''' by used in xApplication CustomPropertyGrid for unit conversion when reading/writing data.
    ''' </summary>
    ''' <param name="PropertyName">The name of this object's property which includes the required display unit information.</param>
    ''' <param name="PropertyValue">property value</param>
    ''' <param name="ConvertUnits">Whether to convert units</param>
    ''' <param name="ShowFormatted">Whether to show the data insertion point (thousands separators, etc.)</param>
    ''' <param name="MyUnitsType">Optional argument specifying the eType of units from cDisplayUnit to set by this method. If Automatic (the default) the units are determined from cUnit attributes in the class, else if
    ''' MyEUnitsIndex>-1 this index of cDisplayUnit is set into this' class members (or sub-members) that share MyUnitsType Type.</param>
    ''' <returns>Returns an object to the value. The object type is determined by the class. Typically it is a string for internal use or double for external units.</returns>
    ''' <remarks>
    ''' This method is <list type="bullet">
    ''' <item>virtual (overridable) when the property user/saved units can differ from that returned by the self's ConvertUnits.
    ''' The property name for a virtual this should avoid being the same as this' fields otherwise a infinite recursion will occur.</item>
    ''' <item>fully implemented when the property name for a this method is the same as this' fields (which is highly recommended). In this case the class must call ConvertUnits itself, for example:
    ''' <code><p>Easy way:</p>
    ''' <p>ConvertTo = Value</p>
    ''' <p>ConvertUnits(Get_FieldName, ConvertTo, ShowFormatted, MyUnitsType)</p></code></item>
    ''' <item>The code that calls ConvertUnits can either be performed before Value is gotten, in which case it must be assigned the return value of ConvertUnits,
    ''' or after Value is gotten, in which case its return value can be ignored (except for a dot-net convert [which returns the modified Value]).
    ''' </item></list></remarks>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    End Function

    ''' <summary>
    ''' Converts a property back into this classes field (and related classes)
    ''' </summary>
    ''' <param name="PropertyName">Name of the PropertyGrid's text box string (i.e., Text PropertyValue currently updateing in PropertyGrid) which directly translates to a field name here in this class (like "Alpha").</param>
    ''' <param name="Value">property value</param>
    ''' <param name="ConvertUnits">Whether to convert units</param>
    ''' <param name="MyUnitsType">Optional argument specifying the eType of units from cDisplayUnit to set by this method. If Automatic (the default) the units are determined from cUnit attributes in the class, else if
    ''' MyEUnitsIndex>-1 this index of cDisplayUnit is set into this' class members (or sub-members) that share MyUnitsType Type.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' This method is <list type="bullet">
    ''' <item>virtual (overridable) when the property user/saved units can differ from that returned by the self's ConvertUnits.
    ''' The property name for a virtual this should avoid being the same as this' fields otherwise a infinite recursion will occur.</item>
    ''' <item>fully implemented when the property name for a this method is the same as this' fields (which is highly recommended). In this case the class must call ConvertUnits itself, for example:
    ''' <code><p>Easy way:</p>
    ''' <p>value = ConvertTo(Value, </p>
    ''' <p>ConvertUnits(Get_FieldName, ConvertTo, ShowFormatted, MyUnitsType)</p></code></item>
    ''' <item>The code that calls ConvertUnits can either be performed before Value is gotten, in which case it must be assigned the return value of ConvertUnits,
    ''' or after Value is gotten, in which case its return value can be ignored (except for a dot-net convert [which returns the modified Value]).
    ''' </item></list>
    ''' </remarks>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
        ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    End Function
#End Region 'Conversions

#Region "Methods"
    ''' <summary>
    ''' Returns a string array of choices for the PropertyGrid for PropertyName and an out SortType if overriden.
    ''' </summary>
    ''' <param name="PropertyName"></param>
    ''' <param name="DescriptionList"></param>
    ''' <param name="SortType"></param>
    ''' <remarks></remarks>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType) 'Return an array of names that should populate a combobox in the PropertyGrid.
    End Sub

#End Region 'Methods

#Region "cAttribute Classes"

    ''' <summary>
    ''' This class is a console for all 'DescriptionAttribute' which are retrieved in PropertyGrid property attributes or by fields addresses through editing forms, multilines, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a description to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="Description"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        ''' <summary>
        ''' Attribute names used on members of this class resolve to these nested classes before
        ''' any outer ones. Each of them reports cValueDbl through MyType.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cValueDbl)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class is a console for all 'CategoryAttribute' which are retrieved in PropertyGrid property attributes or by fields addresses through editing forms, multilines, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a Category attribute to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="categoryData"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal categoryData As String)
            MyBase.New(categoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cValueDbl)
            End Get
        End Property
    End Class
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cValueDbl)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a userTable attribute to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="DefaultUserFieldName"></param>
        ''' <param name="ShowField"></param>
        ''' <param name="RepeatFieldAtTableBreaks"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cValueDbl)
            End Get
        End Property
    End Class
#End Region 'cAttribute Classes
End Class

#Region "cUtilityBase"

''' <summary>
''' The base class for utility classes in ZenvoTia components.
''' This class inherits ExpandableObjectConverter for the PropertyGrid
''' and implements ICloneable for class copy management.
''' It also implements Read, Write to streams.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class cUtilityBase
    Inherits ComponentModel.ExpandableObjectConverter
    Implements ICloneable

    Const s_ClassVersion As Integer = 1
    Const CategoryMisc As String = "Miscellaneous\0"
    Public MustOverride Function Clone() As cUtilityBase

    Public Sub New()
        Me.New(True) 'The new default (Summer, 2012)
    End Sub

    ''' <summary>
    ''' Defines whether  the Initialize cModelBase fields. 
    ''' Only set DoInitialize False for cModelBase objects 
    ''' where another object controls initialization 
    ''' (and be very careful with this option!)
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New()
        ' Field initializers of derived classes run after this constructor returns. That is
        ' why derived classes pass False here and call Initialize themselves once their fields
        ' exist.
        If (DoInitialize) Then Initialize()
    End Sub

    ''' <summary>
    ''' Empty OverRides() needed for .Net 'ObjectToCopy.Clone()' functionality
    ''' <para>The objectToClone's type is inferred from the ".Clone()" method.</para>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ICloneable_Clone() As Object _
        Implements System.ICloneable.Clone
        ' Forwards to the typed Clone, so ICloneable callers and typed callers get the same
        ' copy.
        Return Me.Clone
    End Function

    ''' <summary>
    ''' 1. Fixes Language issue where 'MyClass.New()' is not initialized until after the component is constructed 
    ''' (if the code is put in the New() method it initialized before the values can be set up by the user
    ''' 2. can be overriden to manage the creation of default (and complex) components
    ''' 3. allows a default object to be created in any collection class (typically from its internal List(of T))
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Initialize()
        ' Every InitializeMeFrom override falls back to its defaults on Nothing, so this
        ' resets all levels of the object.
        InitializeMeFrom(Nothing)
    End Sub

    ''' <summary>
    ''' Allows the full initialization to managed from an object 
    ''' if the cPattern object has been instantiated as a default object 
    ''' (I.e., "New object assignment").
    ''' <para>See cPattern.Clone and the Initialize methods for an example.</para>
    ''' </summary>
    ''' <param name="value">There is no special handling, 
    ''' if Nothing it just sets it to default. </param>
    ''' <remarks></remarks>
    Public Sub InitializeFrom(ByVal value As cUtilityBase)
        InitializeMeFrom(value)
    End Sub
    ''' <summary>
    ''' Initializes the fields in this from 'value'. 
    ''' IF NOTHING, both the class and Initialize() creates the default object.
    ''' If value is an object of this' type, inheriting classes will use it as a reference point for values that override defaults.
    ''' Then call cls.InitializeFrom to initialize from a model which is initialized as a Nothing in the constructor.
    ''' <para>I.e., cPattern.constructor(value  as cPattern) calls cPattern.InitializeFrom(Nothing) when value Is Nothing 
    ''' which calls cPattern.InitializeMeFrom(Nothing).</para>
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub InitializeMeFrom(ByVal value As cUtilityBase)
        If value Is Nothing Then Exit Sub
    End Sub
    ''' <summary>
    ''' Returns/Sets the container which holds this object (ReadOnly). 
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.ReadOnly(False)> _
    <ComponentModel.Browsable(False)> _
    Public Overridable Property Container() As cUtilityBase
        Get
            Return m_Container
        End Get
        Set(ByVal Value As cUtilityBase)
            ' Ownership rule: Nothing detaches, setting the same container again does nothing,
            ' and a different container while one is set throws. To move an item, set
            ' Container to Nothing first.
            If (Value Is Nothing) Then
                m_Container = Nothing
            ElseIf (m_Container Is Nothing) Then
                m_Container = Value
            ElseIf (Not ReferenceEquals(Value, m_Container)) Then
                Dim ErrMessage As String = "Component already owned by a container"
                Throw New cException(ErrMessage)
            End If
        End Set
    End Property
    Private m_Container As cUtilityBase = Nothing


    ''' <summary>
    ''' Reads this from a bag
    ''' </summary>
    ''' <param name="stream">bag to read from</param>
    ''' <remarks></remarks>
    Public Overridable Sub Read(ByVal stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        With stream
            Dim n As Integer
            ' Version 1 of this level holds no data. The version and the Start/End pair must
            ' still be read to mirror Write, so that derived reads stay aligned. Any version
            ' other than 1, including zero or negative, throws.
            .ReadStart()
            .Read("s_ClassVersion", n)
            If n > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf n = 1 Then
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes this to a bag
    ''' </summary>
    ''' <param name="stream">bag to write to</param>
    ''' <remarks></remarks>
    Public Overridable Sub Write(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)    ' Write the current class version
            .WriteEnd()
        End With
    End Sub

    ''' <summary>
    ''' Sets attributes in forms, etc. based on the current property of the class,
    ''' multiple lines in a form, etc or from a dictionary item
    ''' </summary>
    ''' <param name="PropertyName"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SetAttributes(Optional ByVal PropertyName As String = "")
    End Sub

    ''' <summary>
    ''' Base version for links from properties of classes to other classes which is required for cUtilityNamedCollection support
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overridable Sub PropertyValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

    End Sub

End Class
#End Region 'cUtilityBase

#Region "cUtilityBaseCollection"

''' <summary>
''' An ordered list of T that owns its items. Each item that is added, copied or read here gets
''' this collection as its Container.
''' </summary>
Public MustInherit Class cUtilityBaseCollection(Of T As cUtilityBase)
    Inherits cUtilityBase
    Implements IEnumerable(Of T), IUtilityBaseCollection


    Const s_ClassVersion As Integer = 1

#Region "Fields"
    Protected m_Data As List(Of T) = Nothing
    Protected m_IncrementCapacity As Integer
    Private m_FormCaption As String
#End Region 'Fields
#Region "Constructors"
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Defines whether  the Initialize cModelBase fields. 
    ''' Only set DoInitialize False for cModelBase objects 
    ''' where another object controls initialization 
    ''' (and be very careful with this option!)
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' False keeps cUtilityBase from running Initialize while the base is being
        ' constructed. The field initializer for m_Data runs only after the base constructor
        ' returns, so a list created during base construction would be reset to Nothing.
        ' Initialize runs once, here or in the most derived constructor, after every field
        ' initializer has run.
        MyBase.New(False)
        If (DoInitialize) Then Initialize()
    End Sub
#End Region 'Constructors

#Region "Initialize From Value"
    Private Function IUtilityBaseCollection_Clone() As cUtilityBase _
        Implements IUtilityBaseCollection.Clone

        Return Me.Clone
    End Function
    Private Sub IUtilityBaseCollection_Initialize() _
        Implements IUtilityBaseCollection.Initialize
        Initialize()
    End Sub
    Private Sub IUtilityBaseCollection_InitializeFrom(ByVal value As cUtilityBase) _
        Implements IUtilityBaseCollection.InitializeFrom
        InitializeFrom(value)
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cUtilityBase)
        MyBase.InitializeMeFrom(value)
        Dim model As cUtilityBaseCollection(Of T)
        Dim item As T
        Dim c As T
        If value IsNot Nothing Then
            model = TryCast(value, cUtilityBaseCollection(Of T))
            If model IsNot Nothing Then
                m_FormCaption = model.m_FormCaption
                ' The source's caption and growth step are copied before the items.
                m_IncrementCapacity = model.m_IncrementCapacity
                If (model.m_Data Is Nothing) Then
                    ' A source with no list leaves this one with no list too.
                    m_Data = Nothing
                    Exit Sub
                Else
                    m_Data = New List(Of T)
                    ' Each item is cloned so the copy owns its own items, and each clone gets
                    ' this collection as its Container.
                    m_Data.Capacity = model.m_Data.Capacity
                    For Each c In model.m_Data
                        ' The Clone of T must return a T, or DirectCast throws an
                        ' InvalidCastException.
                        item = DirectCast(c.Clone, T)
                        item.Container = Me
                        m_Data.Add(item)
                    Next
                End If
                Exit Sub
            End If
        End If
        ' Defaults are an empty caption, a growth step of 10, and an empty list with room for
        ' 10 items.
        m_FormCaption = ""
        m_IncrementCapacity = 10
        m_Data = New List(Of T)
        m_Data.Capacity = m_IncrementCapacity
    End Sub

#End Region 'Initialize From Value

#Region "Read/Write"
    ''' <summary>
    ''' For attributes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemType() As String
        Get
            ItemType = GetType(T).ToString
        End Get
    End Property
#End Region 'Read/Write
#Region "ItemN"
    ''' <summary>
    ''' Returns/Sets a reference to the object in the collection
    ''' </summary>
    ''' <param name="n">Index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overridable Property ItemN(ByVal n As Integer) As T
        Get
            Return m_Data.Item(n)
        End Get
        Set(ByVal value As T)
            ' Reassigning the item already in slot n returns early and changes nothing.
            If ReferenceEquals(value, m_Data(n)) Then Exit Property
            ' A value owned by another container throws here before the slot is replaced. A
            ' Nothing value also fails here.
            value.Container = Me

            m_Data(n) = value
        End Set
    End Property
    ''' <summary>
    ''' Protected 'Property get' to retrieve the index of the cUtilityBaseCollection's 
    ''' index of cUtilityBase object. 
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <value></value>
    ''' <returns>-1 if the object is not contained in this collection.</returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property Index(ByVal obj As cUtilityBase) As Integer
        Get
            ' Nothing gives -1 without searching.
            If obj Is Nothing Then Return -1
            Return m_Data.IndexOf(TryCast(obj, T))
        End Get
    End Property

    ''' <summary>
    ''' General version for things like the PropertyGrid. 'value' must be a cUtilityBase object
    ''' </summary>
    ''' <param name="n">the index of the objec</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property ItemN_(ByVal n As Integer) As cUtilityBase _
        Implements IUtilityBaseCollection.Item
        Get
            Return m_Data.Item(n)
        End Get
        Set(ByVal value As cUtilityBase)
            ItemN(n) = DirectCast(value, T)

        End Set
    End Property
#End Region
#Region "Count"
    ''' <summary>
    ''' Returns a count of the number of items in the collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Data.Count
        End Get
    End Property
#End Region 'Count
#Region "Capacity"

    Public Property Capacity() As Integer
        Get
            Return m_Data.Capacity
        End Get
        Set(ByVal Value As Integer)
            ' List throws an ArgumentOutOfRangeException when Value is below the current
            ' Count.
            m_Data.Capacity = Value
        End Set
    End Property
#End Region 'Capacity
#Region "FormCaption"
    ''' <summary>
    ''' Sets a caption in forms if default object is used during initialization
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FormCaption() As String
        Get
            Return m_FormCaption
        End Get
        Set(ByVal value As String)
            m_FormCaption = value
        End Set
    End Property
#End Region 'FormCaption
#Region "Add"
    ''' <summary>
    ''' Adds a model to this
    ''' </summary>
    ''' <param name="value">model to add</param>
    ''' <returns>The index of the item</returns>
    ''' <remarks>
    ''' The item's container is set to this collection.
    ''' </remarks>
    Public Overridable Function Add(ByVal value As T) As Integer
        If (value Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        ' Grows by m_IncrementCapacity instead of letting List double. With the default of 10,
        ' the eleventh Add raises capacity from 10 to 20, and the twenty-first raises it to
        ' 30.
        If (m_Data.Count = m_Data.Capacity) Then m_Data.Capacity += m_IncrementCapacity
        ' The container is set before the item joins the list. An item owned by another
        ' container throws, and the list is left unchanged.
        value.Container = Me
        m_Data.Add(value)
        ' The new item is last, so its index is Count - 1.
        Add = m_Data.Count - 1
    End Function

    ''' <summary>
    ''' General version for the PropertyGrid, Add is in the specific class.
    ''' </summary>
    ''' <param name="value">model to add</param>
    ''' <returns>The index of the item</returns>
    ''' <remarks></remarks>
    Private Function IUtilityBaseCollection_Add(ByVal value As cUtilityBase) As Integer Implements IUtilityBaseCollection.Add
        If (value Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        ' A value that is not a T throws an InvalidCastException.
        Return Add(DirectCast(value, T))
    End Function

#End Region 'Add
#Region "Read/Write"
    ''' <summary>
    ''' Reads this's collection (List(of T)) from a stream
    ''' </summary>
    ''' <param name="stream">stream to read from</param>
    ''' <remarks></remarks>
    Public Overrides Sub Read(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        Dim classVersionID As Integer
        Dim itemCount As Integer
        Dim item As T = Nothing
        Dim i As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", classVersionID)
            If classVersionID > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf (classVersionID = 1) Then
                ' Fields are read in the same order Write wrote them: version, base, count,
                ' increment, caption, then the items.
                MyBase.Read(stream)
                ' A new list replaces the current one, so reading never merges with existing
                ' items.
                m_Data = New List(Of T)
                .Read("m_Data.Count", itemCount)
                .Read("m_IncrementCapacity", m_IncrementCapacity)
                .Read("m_FormCaption", m_FormCaption)
                ' Capacity is set to exactly the item count. With zero items it is 0, and the
                ' first later Add raises it to m_IncrementCapacity.
                m_Data.Capacity = itemCount
                For i = 0 To itemCount - 1
                    .ReadUtilityObject("item", item)
                    ' Items go through the overridable Add, so each gets this collection as
                    ' container and derived collections can register them, as the named
                    ' collection does with names.
                    Add(item)
                Next

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes this's collection (List(of T)) to a stream
    ''' </summary>
    ''' <param name="stream">stream to write to</param>
    ''' <remarks></remarks>
    Public Overrides Sub Write(ByVal stream As IStreamWrite)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        Dim item As T
        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.Write(stream)
            ' The count is written ahead of the items so that Read knows how many follow.
            .Write("m_Data.Count", m_Data.Count)
            .Write("m_IncrementCapacity", m_IncrementCapacity)
            .Write("m_FormCaption", m_FormCaption)
            For Each item In m_Data
                .WriteUtilityObject("item", item)
            Next
            .WriteEnd()
        End With
    End Sub

#End Region 'Read/Write
#Region "Clear"
    ''' <summary>
    ''' Removes all objects from the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Clear()
        m_Data.Clear()
    End Sub
#End Region 'Clear
#Region "Enumerator"
    ''' <summary>
    ''' Add IEnumerable function for Generic lists
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumeratorGeneric() As IEnumerator(Of T)
        GetEnumeratorGeneric = m_Data.GetEnumerator
    End Function


    Private Function IEnumerable_GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return Me.GetEnumeratorGeneric
    End Function
    ''' <summary>
    ''' Implement enumerator to get the enumerator kind here, e.g., to support For Each
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = m_Data.GetEnumerator
    End Function
#End Region 'Enumerator
#Region "ToString"
    Public Overrides Function ToString() As String
        Dim n As Integer = m_Data.Count
        ' An empty collection shows xApplication.ZenleLixTextNone. Otherwise the count is
        ' shown, e.g. "3 Defined".
        If (n = 0) Then Return xApplication.ZenleLixTextNone
        Return n & Space(1) & "Defined"
    End Function
#End Region 'ToString
End Class
#End Region 'cUtilityBaseCollection
#Region "cUtilityNamed"

''' <summary>
''' An item with a Name. It reports renames to the nearest IUpdate found in its container chain.
''' </summary>
Public MustInherit Class cUtilityNamed
    Inherits cUtilityBase


#Region "Nested Types"
    ''' <summary>
    ''' This interface is strictly used by cUtilityNamedCollection. 
    ''' It simply allows the owner collection to provide the "glue" to keep the Name's index
    ''' updated when it is modified by the user. I.e., It handles when m_Name.Name = "SomeOtherName"
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IUpdate
        ''' <summary>
        ''' Allows name changes to updates and index on input when the actual Name field is modified by the user 
        ''' </summary>
        ''' <param name="item">the entity whose name is to be set.</param>
        ''' <param name="name">the old name on entry, and if modified, the new name on return</param>
        ''' <remarks></remarks>
        Sub UpdateName(ByVal item As cUtilityNamed, ByRef name As String)
    End Interface
#End Region 'Nested Types

    Const s_ClassVersion As Integer = 1
    Const CategoryName As String = "Name\5"
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Defines whether  the Initialize cModelBase fields. 
    ''' Only set DoInitialize False for cModelBase objects 
    ''' where another object controls initialization 
    ''' (and be very careful with this option!)
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If (DoInitialize) Then Initialize()
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cUtilityBase)
        MyBase.InitializeMeFrom(value)
        If value IsNot Nothing Then
            Dim model As cUtilityNamed
            model = TryCast(value, cUtilityNamed)
            If model IsNot Nothing Then
                ' The field is written directly, not through Name, so copying never calls back
                ' into a collection index.
                m_Name = model.m_Name
                Exit Sub
            End If
        End If
        m_Name = ""
    End Sub

    ''' <summary>
    ''' Returns/Sets the name of this item. 
    ''' </summary>
    ''' <value>a String</value>
    ''' <returns></returns>
    ''' <remarks>Can not be CultureInvariant string</remarks>
    <ComponentModel.ReadOnly(False)> _
    <cCategoryAttribute(CategoryName)> _
    <ComponentModel.Browsable(True)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    <cDisplayNameAttribute("Name")> _
    <cDescriptionAttribute("Item name")> _
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            ' The collection is told before m_Name changes, because IUpdate_UpdateName reads
            ' item.Name as the old key to remove. If the name were stored first, the old key
            ' would stay in the index. The value is passed ByRef, so whatever the callback
            ' leaves in it is what gets stored. An exception from the callback leaves m_Name
            ' as it was.
            If (m_IUpdate IsNot Nothing) Then m_IUpdate.UpdateName(Me, value)

            m_Name = value
        End Set
    End Property
    Private m_Name As String

    ''' <summary>
    ''' Gets/Sets the container which holds this object and the IUpdate element (ReadOnly). 
    ''' This is required because this property overrides the base
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.ReadOnly(False)> _
    <ComponentModel.Browsable(False)> _
    Public Overrides Property Container() As cUtilityBase
        Get
            Return MyBase.Container
        End Get
        Set(ByVal Value As cUtilityBase)
            ' The base setter runs first, so its ownership rule throws before m_IUpdate is
            ' touched.
            MyBase.Container = Value
            Dim b As cUtilityBase = Value
            m_IUpdate = Nothing
            ' Walks up the container chain and keeps the nearest ancestor that implements
            ' IUpdate. Setting Nothing clears the link. The walk ends at the first ancestor
            ' without a container, so the chain must not loop back on itself.
            Do While (b IsNot Nothing)
                If (TypeOf b Is cUtilityNamed.IUpdate) Then
                    m_IUpdate = DirectCast(b, cUtilityNamed.IUpdate)
                    Exit Property
                End If
                b = b.Container
            Loop
        End Set
    End Property
    Private m_IUpdate As cUtilityNamed.IUpdate = Nothing

    ''' <summary>
    ''' Reads this from a bag
    ''' </summary>
    ''' <param name="stream">bag to read from</param>
    ''' <remarks></remarks>
    Public Overrides Sub Read(ByVal stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        With stream
            Dim n As Integer
            .ReadStart()
            .Read("s_ClassVersion", n)
            If n > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf n = 1 Then
                MyBase.Read(stream)
                ' Read straight into the field, bypassing IUpdate. The owning collection
                ' rebuilds its index as it adds the read items.
                .Read("m_Name", m_Name)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes this to a bag
    ''' </summary>
    ''' <param name="stream">bag to write to</param>
    ''' <remarks></remarks>
    Public Overrides Sub Write(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)    ' Write the current class version
            MyBase.Write(stream)
            .Write("m_Name", m_Name)
            .WriteEnd()
        End With
    End Sub

#Region "cAttribute Classes"

    ''' <summary>
    ''' This class is a console for all 'DescriptionAttribute' which are retrieved in PropertyGrid property attributes or by fields addresses through editing forms, multilines, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a description to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="Description"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cUtilityNamed)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class is a console for all 'CategoryAttribute' which are retrieved in PropertyGrid property attributes or by fields addresses through editing forms, multilines, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a Category attribute to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="categoryData"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal categoryData As String)
            MyBase.New(categoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cUtilityNamed)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Attribute names used on Name above resolve to these nested classes first. Each of them
    ''' reports cUtilityNamed through MyType.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cUtilityNamed)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
        ''' <summary>
        ''' Overrides the base and allows a userTable attribute to be retrieved from a static 
        ''' attribute category before the class has been institiated or maniuplated with 
        ''' a PropertyGrid.
        ''' </summary>
        ''' <param name="DefaultUserFieldName"></param>
        ''' <param name="ShowField"></param>
        ''' <param name="RepeatFieldAtTableBreaks"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cUtilityNamed)
            End Get
        End Property
    End Class

#End Region 'cAttribute Classes


End Class
#End Region 'cUtilityNamed

#Region "cUtilityNamedCollection"

''' <summary>
''' This adds a SortedDictionary to manage names to a cUtilityCollection. 
''' It also manages coordinating with the Name property in cUtilityNamed on a name change.
''' </summary>
''' <typeparam name="T">Must be cUtilityNamed</typeparam>
''' <remarks>
''' 1. Allows sortedDictionary (of Names) to find by name
''' 2. Detects and prevents name duplication
''' 3. Assigns new names
''' 4. Fixes to assure Name setter updates when a name is modified and
'''     manage to be consistant associated names in the collection to the object name
''' 
''' Derived Requirement
''' New cUtility namedItem.Name cannot be assigned in constructors.
''' So the naming process is constructed as follows:
''' a. Object is constructed
''' b. Collection is added and 
'''       it's name is assigned by Collection.Add via a default name generator GetDefaultName
''' 
''' Reasons why the name is maintained in the cUtility vice Model class: 
''' Codes used for model builder which iterate through list of names (i.e., GetListofLoadCaseNames) 
''' which typically iterate through a loop for the names using cloads.Count,
''' However this does not always work when code is used to create model objects 
''' like wall coordinates where a sequential list does not apply.
''' </remarks>
Public MustInherit Class cUtilityNamedCollection(Of T As cUtilityNamed)
    Inherits cUtilityBaseCollection(Of T)
    Implements IUtilityNamedCollection, cUtilityNamed.IUpdate

    Const s_ClassVersion As Integer = 1

#Region "Fields"
    Protected m_RootName As String
    Protected m_RootNameIncrement As Integer
    ''' <summary>
    ''' Maps each item name to its index in m_Data. Every add, rename, replace, read and clear
    ''' must keep it in step with the list.
    ''' </summary>
    Private m_SortedData As Generic.SortedDictionary(Of String, Integer)

#End Region 'Fields
#Region "Constructors"
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Defines whether  the Initialize cModelBase fields. 
    ''' Only set DoInitialize False for cModelBase objects 
    ''' where another object controls initialization 
    ''' (and be very careful with this option!)
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If (DoInitialize) Then Initialize()
    End Sub
#End Region 'Constructors

#Region "Initialize From Value"
    Protected Overrides Sub InitializeMeFrom(ByVal value As cUtilityBase)
        MyBase.InitializeMeFrom(value)
        If value IsNot Nothing Then
            Dim model As cUtilityNamedCollection(Of T)
            model = TryCast(value, cUtilityNamedCollection(Of T))
            If model IsNot Nothing Then
                m_RootName = model.m_RootName
                m_RootNameIncrement = model.m_RootNameIncrement
                m_SortedData = model.m_SortedData
                If m_SortedData Is Nothing Then Exit Sub
                ' A new dictionary built from the source's entries and comparer keeps the copy
                ' independent of the source and keeps case-insensitive lookup. The stored
                ' indexes stay valid because the base copy cloned the items in the same order.
                m_SortedData = New Generic.SortedDictionary(Of String, Integer)(m_SortedData, m_SortedData.Comparer)
                Exit Sub
            End If
        End If
        m_RootName = ""
        m_RootNameIncrement = 1
        ' Names are compared with CurrentCultureIgnoreCase, so two names that differ only in
        ' case are the same key.
        m_SortedData = New Generic.SortedDictionary(Of String, Integer)(System.StringComparer.CurrentCultureIgnoreCase)
    End Sub

#End Region 'Initialize From Value

#Region "ItemN(n)"

    ''' <summary>
    ''' Returns/Sets a reference to the object in the collection (overload of 
    ''' <see cref="cUtilityBaseCollection(of T).ItemN">ItemN</see>)
    ''' </summary>
    ''' <param name="n">Index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads Overrides Property ItemN(ByVal n As Integer) As T
        Get
            Return MyBase.ItemN(n)
        End Get
        Set(ByVal value As T)
            If ReferenceEquals(value, ItemN(n)) Then Exit Property
            Dim olditem As T = MyBase.ItemN(n)

            ' When the names match ignoring case, the key already maps to slot n and is left
            ' alone.
            If (Not String.Compare(olditem.Name, value.Name, True) = 0) Then
                ' If another item already holds the new name, this Add throws an
                ' ArgumentException before the list slot is replaced.
                m_SortedData.Add(value.Name, n)
                m_SortedData.Remove(olditem.Name)
            End If

            MyBase.ItemN(n) = value
        End Set
    End Property

    ''' <summary>
    ''' General version for things like the PropertyGrid. 'value' must be a cUtilityNamed object
    ''' </summary>
    ''' <param name="n">the index of the objec</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _ItemN(ByVal n As Integer) As cUtilityNamed _
        Implements IUtilityNamedCollection.Item
        Get
            Return ItemN(n)
        End Get
        Set(ByVal value As cUtilityNamed)
            ' This goes through the overridden ItemN so the name index follows the
            ' replacement. A value that is not a T throws an InvalidCastException.
            ItemN(n) = DirectCast(value, T) 'Calls the default itemN 

        End Set
    End Property
#End Region 'ItemN(n)

#Region " Add"
    ''' <summary>Adds a new item to the named item collection</summary>
    ''' <param name="value"></param>
    ''' <returns>The new index</returns>
    ''' <remarks>
    '''  1. If other items are present, the item is just added with a default name
    '''       if the items name is "" or has already been used
    ''' </remarks>
    Public Overrides Function Add(ByVal value As T) As Integer
        If (value Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        ' The first item keeps the name it brings, even an empty one. Only later items with an
        ' empty or already used name get a default name. The check ignores case, so "WALL1"
        ' counts as taken when "Wall1" is present.
        If (Count > 0) Then
            'Test to assure this is a default name
            If (value.Name = "") Then
                ' The name is set before MyBase.Add assigns the container. For an item with no
                ' container the IUpdate callback therefore does not run, and the key is added
                ' only once, below.
                value.Name = GetDefaultName()
            ElseIf (m_SortedData.ContainsKey(value.Name)) Then
                value.Name = GetDefaultName()
            End If
        End If
        Add = MyBase.Add(value)
        ' The key is added after the base Add so that it maps to the index Add returned.
        m_SortedData.Add(value.Name, Add)
    End Function

    ''' <summary>
    ''' Returns the root followed by the lowest counter, starting at 1, that is not already a
    ''' key. With root "Wall" and "Wall1" and "Wall2" present, it returns "Wall3". The name is
    ''' not reserved; it is only recorded when Add stores the key.
    ''' </summary>
    Public Function GetDefaultName(Optional ByVal RootName As String = "") As String

        Dim counter As Integer = 0
        Dim rootLen As Integer
        Dim suffix As String
        Dim sb As System.Text.StringBuilder
        Dim s As String

        'Use RootName if it was given, else m_RootName
        If (RootName = "") Then
            ' An empty RootName falls back to m_RootName. If that is empty too, the names are
            ' just "1", "2" and so on.
            s = m_RootName
        Else
            s = RootName
        End If
        rootLen = Len(s)
        ' The "0" is only a placeholder so the first Remove has something to strip. "Wall0" is
        ' never returned.
        suffix = "0"
        sb = New System.Text.StringBuilder(s & suffix)

        '2. Add a numeric number to the end of the root name
        Do
            ' Strips the previous digits whatever their length. After "Wall9" one character
            ' goes and "10" is appended.
            sb.Remove(rootLen, Len(suffix))
            counter += 1
            ' Stops with an exception after 99,999,999 tried names rather than looping without
            ' end.
            If counter > 99999999 Then
                Throw New cException("Error getting default name for item in Named Collection!")
            Else
                suffix = CStr(counter)
                sb.Append(suffix)
            End If
        Loop While (m_SortedData.ContainsKey(sb.ToString))

        Return sb.ToString
    End Function
    Private Sub IUpdate_UpdateName(ByVal item As cUtilityNamed, ByRef name As String) Implements cUtilityNamed.IUpdate.UpdateName
        If (item Is Nothing) Then Throw New System.ArgumentException("Null pointer")
        Dim ii As Integer = Index(item)
        ' An item that is not in this collection throws here. The exception passes out of the
        ' Name setter, so the name is not changed.
        If (ii < 0) Then Throw New cException(cException.eType.NotContainedInCollection)

        ' This is still the old name, because the Name setter calls here before it stores the
        ' new value.
        Dim oldName As String = item.Name

        ' A change of case only, such as "wall1" to "Wall1", keeps the existing key because
        ' the index compares names ignoring case. The stored key keeps its old spelling but
        ' still matches.
        If (Not String.Compare(oldName, name, True) = 0) Then
            ' If another item already holds the new name, Add throws an ArgumentException. The
            ' exception reaches the Name setter before it stores the value.
            m_SortedData.Add(name, ii)
            m_SortedData.Remove(oldName)
        End If
    End Sub
    ''' <summary>
    ''' Acknowledges whether a name change is allowed.
    ''' </summary>
    ''' <param name="NewName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsDuplicateName(ByVal NewName As String, Optional ByVal CurrentIndex As Integer = -1, Optional ByVal SkipMessage As Boolean = False) As Boolean
        ' A name held by the item at CurrentIndex is not a duplicate, so pass the item's own
        ' index when checking a rename. The default of -1 flags any existing match. The
        ' comparison ignores case.
        If (m_SortedData.ContainsKey(NewName)) AndAlso (GetIndex(NewName) <> CurrentIndex) Then
            If (SkipMessage = False) Then
                cPgmMsgBox.Display(NewName & Space(1) & "is a duplicate name!", _
                    MsgBoxStyle.Exclamation, "", False)
            End If
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns an object in a collection from the name's key
    ''' </summary>
    ''' <param name="name">name of the key in the collection</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads ReadOnly Property ItemN(ByVal name As String) As T
        Get
            Dim i As Integer = GetIndex(name)
            If (i >= 0) Then
                Return ItemN(i)
            End If

            'Else index < 0
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the index of a model which has been added to this if it exists
    ''' </summary>
    ''' <param name="name">model name</param>
    ''' <returns>Index if present else -1</returns>
    ''' <remarks></remarks>
    Public Function GetIndex(ByVal name As String) As Integer
        Dim i As Integer
        ' Lookup ignores case, and an unknown name gives -1.
        If m_SortedData.TryGetValue(name, i) Then Return i
        Return -1
    End Function

#End Region 'Add

#Region "Read/Write"

    ''' <summary>
    ''' Reads this's collection (List(of T)) from a stream
    ''' </summary>
    ''' <param name="stream">stream to read from</param>
    ''' <remarks></remarks>
    Public Overrides Sub Read(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        Dim classVersionID As Integer

        With stream
            .ReadStart()
            .Read("s_ClassVersion", classVersionID)
            If classVersionID > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf (classVersionID = 1) Then
                ' The root fields come before the base data, matching the order Write used.
                .Read("m_RootName", m_RootName)
                .Read("m_RootNameIncrement", m_RootNameIncrement)
                ' The index is emptied before the base read because that read adds every item
                ' through the overridden Add, which registers each name. Keys left over from
                ' before would make Add treat the read names as taken and rename the items.
                m_SortedData.Clear()
                MyBase.Read(stream)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes this's collection (List(of T)) to a stream
    ''' </summary>
    ''' <param name="stream">stream to write to</param>
    ''' <remarks></remarks>
    Public Overrides Sub Write(ByVal stream As IStreamWrite)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            ' This level's fields are written before the base block, and Read expects that
            ' order.
            .Write("m_RootName", m_RootName)
            .Write("m_RootNameIncrement", m_RootNameIncrement)
            MyBase.Write(stream)
            .WriteEnd()
        End With
    End Sub
#End Region 'Read/Write

#Region "Clear"

    ''' <summary>
    ''' Removes all items from the collection.
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' Implementation Rule: Any item in a collection must be completely removed from any other collections it is in.
    ''' </remarks>
    Public Overrides Sub Clear()
        'Remove items from Sorted List
        m_SortedData.Clear()
        ' The index is cleared together with the list so that no key points at a removed slot.
        MyBase.Clear()
    End Sub

#End Region  'Clear

End Class

#End Region 'cUtilityNamedCollection
