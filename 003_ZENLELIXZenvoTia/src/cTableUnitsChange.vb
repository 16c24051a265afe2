Imports System
Imports System.Linq.Expressions
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports ZENLELIX.MVVM
Imports ZENLELIX.ZenvoTia.cModelBase
Imports ZENLELIX.PropertyGridEx


''' <summary>
''' This class contains methods and data for the units used to show an item in a table
''' </summary>
''' <remarks></remarks>
<TypeConverter(GetType(cTableUnitsChange.PropertyNameSorter))>
Public Class cTableUnitsChange
        Inherits cDisplayUnit

#Region " Class Version "

    Private Const s_ClassVersion As Integer = 1


#End Region


#Region " Constructors "
    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>
    '''  This is the object composition public constructor;
    '''  it always initializes the object
    ''' </remarks>
    Public Sub New()
        ' This overload always initializes.
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="DoInitialize">
    ''' Performs object initialization after construction
    ''' </param>
    ''' <remarks>
    '''  This is an equivalent to the object inheritance constructor
    ''' </remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        ' With DoInitialize False the caller must call Initialize.
        If DoInitialize Then Initialize()
    End Sub

Public Sub New(ByVal value As cDisplayUnit)

        ' Takes its unit settings from the given display unit and starts in follow mode, so
        ' the table uses display units until a unit property is changed.
        MyBase.new(value)
        m_UseDisplayUnits = True
    End Sub
    ''' <summary>
    ''' Copy Constructor: Creates a new instance of this class
    ''' </summary>
    ''' <param name="value">The object to copy from</param>
    ''' <remarks>
    ''' Class are copied using a deep copy constructor implementation
    ''' </remarks>
    Public Sub New(ByVal value As cTableUnitsChange)
        MyBase.New(False)
        ' Copy steps run in this order: copy values, relink containers, then CommonToUpdate,
        ' so each step sees the state the previous one built.
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
    ''' <summary>
    ''' Creates a copy of this object
    ''' </summary>
    ''' <returns> This function always returns a copy of the object </returns>
    ''' <remarks>
    ''' Clone provides a base implementation for cloning without specifing type
    '''   all inherited classes must override this function as such:
    '''  <para>
    '''  Public Overrides Function Clone() as cModelBase
    '''         return new typename(me)
    '''  End Function
    '''  </para>
    ''' </remarks>
Public Overrides Function Clone() As cModelBase
        Return New cTableUnitsChange(Me)
    End Function

    ''' <summary>
    ''' Initialize this object (class) from a general object
    ''' </summary>
    ''' <param name="value">The object to copy values from</param>
    ''' <remarks>
    '''  This is the primary deep copy workhorse for the class
    ''' </remarks>
Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    'get a local reference to myType 
    Dim lMe As cTableUnitsChange = TryCast(value, cTableUnitsChange)

    Dim DoInit As Boolean = True
    If (value IsNot Nothing) Then
        lMe = TryCast(value, cTableUnitsChange)
        If lMe IsNot Nothing Then DoInit = False
    End If

    ' A cTableUnitsChange source passes on its form name and follow flag. Any other source,
    ' including Nothing, gives follow mode on and an empty form name.
    If lMe IsNot Nothing Then
        'assign all other values 
        Me.m_FormName = lMe.m_FormName
        Me.m_UseDisplayUnits = lMe.m_UseDisplayUnits
    End If
        If DoInit Then
            Me.m_UseDisplayUnits = True
            Me.m_FormName = ""
        End If

    End Sub

    ''' <summary>
    ''' Set links to class containers
    ''' </summary>
    ''' <remarks>
    '''  Should call the base method last as most classes that construct class 
    '''  containers need linkages to other containers.
    ''' </remarks>
    Protected Overrides Sub SetContainers()

    MyBase.SetContainers()

End Sub

    Protected Overrides Sub FillRequiredItems()

    MyBase.FillRequiredItems()

End Sub

#End Region

#Region " Public Properties "


''' <summary>
''' Carried across copies by InitializeMeFrom.
''' </summary>
Private m_FormName As String = ""
    Private m_UseDisplayUnits As Boolean
    ''' <summary>
    ''' Read by cCategoryAttribute. The segments are split on "\", and the last one, 4, is the
    ''' tab index.
    ''' </summary>
    Private Const CategoryUnitsType As String = "Units Type\DisplayUnit\4"

    ''' <summary>
    ''' If this item is Yes then the display units are used to show the item in the table, otherwise user specified units data is used.
    ''' </summary>
    <TypeConverter(GetType(cYesNoTypeConverter)), Browsable(True), cUnit(eType.TextYesNo)>
<cDisplayName("Use Display Units"), cCategory(CategoryUnitsType), cDescription("If this item is Yes then the display units are used to show the item in the table, otherwise user specified units data is used.")>
    <[ReadOnly](False)>
Public Property UseDisplayUnits As Boolean
        Get
            Return m_UseDisplayUnits
        End Get
        Set(value As Boolean)
            m_UseDisplayUnits = value
        End Set
    End Property

''' <summary>
''' The PropertyGrid uses ShouldSerializeUseDisplayUnits to decide bold (changed) display, and
''' designer serialization uses it too. Returning False shows this value as a default and keeps
''' it out of designer output.
''' </summary>
Private Function ShouldSerializeUseDisplayUnits() As Boolean
        Return False
    End Function
''' <summary>
''' PropertyValueChanged is a must-implement function to prepare for updateValues() function call
''' </summary>
''' <param name="sender">Point to the PropertyGrid object</param>
''' <param name="e">Change Item </param>
''' <remarks>
''' </remarks>
Public Overrides Sub PropertyValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
    ' The base call runs first; per its comment it updates values. SetAttributesSpecial then
    ' works from the updated UseDisplayUnits and unit values.
    MyBase.PropertyValueChanged(sender, e) 'update values
    SetAttributesSpecial(e.ChangedItem.PropertyDescriptor.Name, e.ChangedItem.Value)

    Dim pg = TryCast(sender, PropertyGrid)
    If pg IsNot Nothing Then
        ' ReadOnly and Browsable changes show only after the grid re-reads its descriptors.
        ' Without the refresh the grid can stay blank.
        pg.Refresh() 'make the property grid refresh -- not blank
    End If
End Sub


''' <summary>
''' SetAttributesSpecial update the UI use of the property grid
''' </summary>
''' <param name="PropertyName"></param>
''' <param name="PropertyValue"></param>
''' <remarks>
''' when units types change the special unit currently used may not be used. if it is not used then disable the property grid
''' its enable status.
''' </remarks>
Public Sub SetAttributesSpecial(Optional ByVal PropertyName As String = "", Optional ByVal PropertyValue As Object = Nothing)
    Dim ModifyAttributeReadOnly As Boolean = False
    Dim ModifyAttributeBrowsable As Boolean = False
    ' Length is read-only when the current display unit set has no length unit for this
    ' UnitsType.
    ModifyAttributeReadOnly = Model.CurrentDisplayUnitSet.Item(UnitsType).Length = cUnits.eLength.NotApplicable
    ' For RebarAreasOverL with user units, this replaces the previous test: Length is
    ' read-only exactly when a special length unit is set.
    If UnitsType = eType.RebarAreasOverL AndAlso Not UseDisplayUnits Then ModifyAttributeReadOnly = (LengthUnitSpecial <> eLengthSpecial.NotApplicable)
    Me.ModifyAttributeReadOnly(Of cTableUnitsChange, cUnits.eLength)(Function(obj) obj.Length, ModifyAttributeReadOnly)
    ModifyAttributeReadOnly = Model.CurrentDisplayUnitSet.Item(UnitsType).Force = cUnits.eForce.NotApplicable
    Me.ModifyAttributeReadOnly(Of cTableUnitsChange, cUnits.eForce)(Function(obj) obj.Force, ModifyAttributeReadOnly)
    ModifyAttributeReadOnly = Model.CurrentDisplayUnitSet.Item(UnitsType).Temperature = cUnits.eTemperature.NotApplicable
    Me.ModifyAttributeReadOnly(Of cTableUnitsChange, cUnits.eTemperature)(Function(obj) obj.Temperature, ModifyAttributeReadOnly)
    ' LengthUnitSpecial is shown only for RebarAreasOverL.
    ModifyAttributeBrowsable = UnitsType = cDisplayUnit.eType.RebarAreasOverL
    Me.ModifyAttributeBrowsable(Of cTableUnitsChange, eLengthSpecial)(Function(obj) obj.LengthUnitSpecial, ModifyAttributeBrowsable)
    Dim SpecialUnitCount As Integer = 0
    Dim SpecialUnitNames() As String = Nothing
    ' SpecialUnitName is shown only when GetSpecialUnitsNames returns True. The count and
    ' names it fills are not used here.
    ModifyAttributeBrowsable = GetSpecialUnitsNames(SpecialUnitCount, SpecialUnitNames)
    Me.ModifyAttributeBrowsable(Of cTableUnitsChange, Integer)(Function(obj) obj.SpecialUnitName, ModifyAttributeBrowsable)
End Sub

''' <summary>
''' update the variable and attributes of class member variables
''' </summary>
''' <param name="PropertyName"></param>
''' <param name="oldValue"></param>
''' <remarks></remarks>
Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional oldValue As Object = Nothing)
    ' The base receives Nothing as the old value whatever the caller passed.
    MyBase.UpdateValues(PropertyName, Nothing)
    'UseDisplayUnits (not on the refresh of every property after each edit, "", which would put the
    'display units back before the edited unit below can turn UseDisplayUnits off)
    If Me.ContainsProperty(PropertyName, Function(obj) obj.UseDisplayUnits) Then
        If UseDisplayUnits Then
            With Model.CurrentDisplayUnitSet.Item(UnitsType)
                Me.Length = .Length
                Me.Force = .Force
                Me.Temperature = .Temperature
                Me.LengthUnitSpecial = .LengthUnitSpecial
                Me.NumberDecimalPlaces = .NumberDecimalPlaces
                Me.NumberSignificantFigures = .NumberSignificantFigures
                Me.ZeroTolerance = .ZeroTolerance
                Me.SpecialUnitName = .SpecialUnitName
            End With
        End If
    ElseIf UseDisplayUnits Then
        With Model.CurrentDisplayUnitSet.Item(UnitsType)
            If ContainsProperty(PropertyName, Function(obj) obj.Length) Then
                If Length <> .Length Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.Force) Then
                If Force <> .Force Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.Temperature) Then
                If Temperature <> .Temperature Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.LengthUnitSpecial) Then
                If LengthUnitSpecial <> .LengthUnitSpecial Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.NumberDecimalPlaces) Then
                If NumberDecimalPlaces <> .NumberDecimalPlaces Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.NumberSignificantFigures) Then
                If NumberSignificantFigures <> .NumberSignificantFigures Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.ZeroTolerance) Then
                If ZeroTolerance <> .ZeroTolerance Then UseDisplayUnits = False
            ElseIf ContainsProperty(PropertyName, Function(obj) obj.SpecialUnitName) Then
                If SpecialUnitName <> .SpecialUnitName Then UseDisplayUnits = False
            End If
        End With
    End If
End Sub


''' <summary>
''' ConvertTo() is a virtual function used to convert property value from source unit (value stored in ETABS model) to destination unit (converted units according to define display units)
''' </summary>
''' <param name="PropertyName">Property Name in string format</param>
''' <param name="PropertyValue">Original value of the property</param>
''' <param name="ConvertUnits">Indicator of if it is necessary to convert units</param>
''' <param name="ShowFormatted">Indicator of if it is necessary to return formatted (string) value</param>
''' <param name="MyUnitsType">Units Type</param>
''' <returns>Converted value of the property value</returns>
''' <remarks>
''' The conversion is done by the base class.
''' </remarks>
Public Overrides Function ConvertTo(PropertyName As String, PropertyValue As Object, ConvertUnits As Boolean, ShowFormatted As Boolean, Optional ByVal MyUnitsType As eType = 0) As Object
    ' The base result is returned unchanged.
    Dim value As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    Return value
End Function


''' <summary>
''' ConvertFrom() is a vitrual function to convert the property value from display unit to ZENLELIX unit (saved in ETABS model)
''' </summary>
''' <param name="PropertyName">Property Name in string format</param>
''' <param name="Value">Original value of the property</param>
''' <param name="ConvertUnits">Indicator of if it is necessary to convert units</param>
''' <param name="MyUnitsType">Units Type</param>
''' <param name="MyEnumType">Enum Type</param>
''' <returns>Converted value of the property value</returns>
''' <remarks>
''' The conversion is done by the base class.
''' </remarks>
Public Overrides Function ConvertFrom(PropertyName As String, Value As Object, ConvertUnits As Boolean, Optional ByVal MyUnitsType As eType = 0, Optional ByVal MyEnumType As Type = Nothing) As Object
        Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType) 'Call base class to do the conversion
    End Function

''' <summary>
''' Update the Combo or List DescriptionList: The names of ComboBox 
''' </summary>
''' <param name="PropertyName">Property Name in string format</param>
''' <param name="DescriptionList">Description List array returned by this function</param>
''' <param name="SortType">Indicator to Sort the Description List</param>
''' <remarks></remarks>
Public Overrides Sub GetDescriptionList(PropertyName As String, ByRef DescriptionList As String(), Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub

#End Region

#Region " Sorter "

    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
        Public Sub New()
            ' Sets the order in which the grid lists these properties. Names come from
            ' lambdas, so renaming a property breaks the build instead of silently dropping it
            ' from the order.
            MyBase.SortOrder = { _
                GetPropertyName(Of cTableUnitsChange, eType)(Function(obj) obj.UnitsType), _
                GetPropertyName(Of cTableUnitsChange, Boolean)(Function(obj) obj.UseDisplayUnits),
                GetPropertyName(Of cTableUnitsChange, cUnits.eLength)(Function(obj) obj.Length), _
                GetPropertyName(Of cTableUnitsChange, cUnits.eForce)(Function(obj) obj.Force), _
                GetPropertyName(Of cTableUnitsChange, cUnits.eTemperature)(Function(obj) obj.Temperature), _
                GetPropertyName(Of cTableUnitsChange, eLengthSpecial)(Function(obj) obj.LengthUnitSpecial), _
                 GetPropertyName(Of cTableUnitsChange, Integer)(Function(obj) obj.NumberDecimalPlaces), _
                 GetPropertyName(Of cTableUnitsChange, Integer)(Function(obj) obj.NumberSignificantFigures), _
                  GetPropertyName(Of cTableUnitsChange, Double)(Function(obj) obj.ZeroTolerance)}

        End Sub
    End Class
#End Region
    ''' <summary>
    ''' Attach a description (simple string) to each property or class which is required to be viewed by the user. The default description return empty string.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Sub New(ByVal Description As String)
        MyBase.New(Description)
    End Sub

    Protected Overrides ReadOnly Property MyType As Type
        Get
            ' Ties the descriptions to cTableUnitsChange. The cDescription attribute on
            ' UseDisplayUnits resolves to this nested class because VB allows the Attribute
            ' suffix to be omitted.
            Return GetType(cTableUnitsChange)
        End Get
    End Property
    End Class

    ''' <summary>
    ''' Attach a display name (simple string) to each property or class which will be shown in the property grid.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Sub New(ByVal DisplayText As String)
        MyBase.New(DisplayText)
    End Sub

    Protected Overrides ReadOnly Property MyType As Type
        Get
            ' Ties the display names to cTableUnitsChange. The cDisplayName attribute on
            ' UseDisplayUnits resolves to this nested class.
            Return GetType(cTableUnitsChange)
        End Get
    End Property
    End Class

    ''' <summary>
    ''' Attach a category tree (with certain structure) to each property or class which is required to be displayed in the property grid in a very hierarchical way. 
    ''' </summary>
    ''' <remarks>
    ''' Each level is separated by using special strings which is defined in the common dll by default.
    ''' The last level is an MERELY integer number which represents the index of the tab (an integer) as the LAST LEVEL of the category.
    ''' </remarks>
    Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Sub New(ByVal CategoryData As String)
        MyBase.New(CategoryData)
    End Sub

    Protected Overrides ReadOnly Property MyType As Type
        Get
            ' Ties the categories to cTableUnitsChange. The cCategory attribute on
            ' UseDisplayUnits resolves to this nested class.
            Return GetType(cTableUnitsChange)
        End Get
    End Property
    End Class

    ''' <summary>
    ''' Set default table (write to or read from) and show field or not
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    ''' <summary>
    ''' RepeatFieldAtTableBreaks defaults to False when omitted.
    ''' </summary>
    Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
        MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub

    Protected Overrides ReadOnly Property MyType As Type
        Get
            Return GetType(cTableUnitsChange)
        End Get
    End Property
    End Class

    ''' <summary>ContainsProperty with the object type fixed to this class.</summary>
    Private Overloads Function ContainsProperty(Of T)(ByVal PropertyName As String, ByVal p As Expression(Of Func(Of cTableUnitsChange, T))) As Boolean
        Return ContainsProperty(Of cTableUnitsChange, T)(PropertyName, p)
    End Function

End Class
