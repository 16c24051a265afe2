' Holds the length, force and temperature units as a model object that can be edited in a property
' grid and written to or read from a stream. A new instance starts at inch, kip and F unless it
' copies another instance. The first time model-dependent items are initialized, it takes the
' attached model's database units instead. In the grid, each unit is shown as its enum description
' text: ConvertTo produces that text, ConvertFrom maps the chosen text back to the enum, and
' GetDescriptionList supplies the combo box choices. The nested attribute classes tie display
' names, categories and descriptions to this type, and PropertyNameSorter fixes the grid order as
' Length, Force, Temperature.
Imports System.ComponentModel
Imports ZENLELIX.ZenvoTia.cUnits
Imports ZENLELIX.ZenvoTia.cDescriptionAttributeBase
Imports ZENLELIX.ZenvoTia.cCategoryAttributeBase
Imports ZENLELIX.ZenvoTia.cDisplayNameAttributeBase
Imports ZENLELIX.ZenvoTia.cUserTableAttributeBase

<TypeConverter(GetType(cConsistentUnits.PropertyNameSorter))> _
Partial Public Class cConsistentUnits
    Inherits cModelBase

#Region "Constants/Fields"
    ''' <summary>
    ''' Version number written by WriteSelf. ReadSelf rejects any stored version below 1 or above
    ''' this value, so raising it needs a matching branch there.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    Private m_Length As eLength
    Private m_Force As eForce
    Private m_Temperature As eTemperature

    ''' <summary>
    ''' True while the units still have to be taken from the model's database units.
    ''' InitializeModelDependentItems clears it, and InitializeMeFrom copies it, so a clone keeps
    ''' the same pending state.
    ''' </summary>
    Private m_InitializeModelDependentItems As Boolean

    ''' <summary>
    ''' Category shared by all three unit properties, so they are grouped together in the grid.
    ''' </summary>
    Private Const CategoryUnitsType As String = "Units Type\9"
#End Region 'Constants/Fields

#Region "Constructors"


    ''' <summary>
    ''' Builds a fully initialized instance by delegating to the Boolean constructor with True.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' The base is constructed with False and Initialize runs here only when requested, so passing
    ''' False yields an instance that has not been initialized.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone. It copies the fields first, then runs SetContainers and then
    ''' CommonToUpdate.
    ''' </summary>
    Public Sub New(value As cConsistentUnits)
        MyBase.New(False)

        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
#End Region 'Constructors


    Public Overrides Overloads Function Clone() As cModelBase
        Return New cConsistentUnits(Me)
    End Function

#Region "Initialize Methods"
    ''' <summary>
    ''' When value is a cConsistentUnits, the three units and the pending flag are copied. When
    ''' value is Nothing or of another type, the units fall back to inch, kip and F and the flag
    ''' stays True, so the model's database units replace these defaults later.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim DoInitializeTo As Boolean = True

        m_InitializeModelDependentItems = True

        If value IsNot Nothing Then
            Dim v As cConsistentUnits = TryCast(value, cConsistentUnits)
            If v IsNot Nothing Then
                DoInitializeTo = False

                ' Copying the flag means that cloning an instance which has already taken the
                ' database units will not pull them again, so units the user edited survive the
                ' clone.
                m_InitializeModelDependentItems = v.m_InitializeModelDependentItems

                m_Length = v.Length
                m_Force = v.Force
                m_Temperature = v.Temperature
            End If
        End If

        If DoInitializeTo Then
            m_Length = eLength.inch
            m_Force = eForce.kip
            m_Temperature = eTemperature.F
        End If

    End Sub

    ''' <summary>
    ''' Initializes those items that depend on the associated model.
    ''' </summary>
    Protected Overrides Sub InitializeModelDependentItems()
        MyBase.InitializeModelDependentItems()

        ' The units are overwritten only once per instance unless
        ' ForceInitializeModelDependentItems is set. For example, the first call replaces
        ' inch/kip/F with the database units, and later calls leave any units the user chose
        ' unchanged.
        If m_InitializeModelDependentItems OrElse ForceInitializeModelDependentItems Then
            m_InitializeModelDependentItems = False 'Only init once unless something forces this to happen again


            ' Model is used without a check here, so this path needs a model to be attached.
            m_Length = Model.DatabaseUnits.Length
            m_Force = Model.DatabaseUnits.Force
            m_Temperature = Model.DatabaseUnits.Temperature

        End If
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region 'Initialize Methods

#Region "Public Properties"
    <ReadOnlyAttribute(False), _
    TypeConverter(GetType(cComboBoxConverter)), _
    Editor(GetType(cComboBoxEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    cUnitAttribute(cDisplayUnit.eType.Text), _
    cDisplayNameAttribute("Length Unit"), _
    cCategoryAttribute(CategoryUnitsType), _
    cDescriptionAttribute("The length unit."), _
    Browsable(True)> _
    Public Overridable Property Length() As eLength
        Get
            Return m_Length
        End Get
        Set(value As eLength)
            m_Length = value
        End Set
    End Property
    ''' <summary>
    ''' Returning False tells the component model that the value never differs from its default, so
    ''' the grid does not mark it as changed. Persistence of the value goes through WriteSelf.
    ''' </summary>
    Private Function ShouldSerializeLength() As Boolean
        Return False
    End Function

    <ReadOnlyAttribute(False), _
    TypeConverter(GetType(cComboBoxConverter)), _
    Editor(GetType(cComboBoxEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    cUnitAttribute(cDisplayUnit.eType.Text), _
    cDisplayNameAttribute("Force Unit"), _
    cCategoryAttribute(CategoryUnitsType), _
    cDescriptionAttribute("The force unit."), _
    Browsable(True)> _
    Public Overridable Property Force() As eForce
        Get
            Return m_Force
        End Get
        Set(value As eForce)
            m_Force = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as ShouldSerializeLength, applied to the force unit.
    ''' </summary>
    Private Function ShouldSerializeForce() As Boolean
        Return False
    End Function

    <ReadOnlyAttribute(False), _
    TypeConverter(GetType(cComboBoxConverter)), _
    Editor(GetType(cComboBoxEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    cUnitAttribute(cDisplayUnit.eType.Text), _
    cDisplayNameAttribute("Temperature Unit"), _
    cCategoryAttribute(CategoryUnitsType), _
    cDescriptionAttribute("The temperature unit."), _
    Browsable(True)> _
    Public Overridable Property Temperature() As eTemperature
        Get
            Return m_Temperature
        End Get
        Set(value As eTemperature)
            m_Temperature = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as ShouldSerializeLength, applied to the temperature unit.
    ''' </summary>
    Private Function ShouldSerializeTemperature() As Boolean
        Return False
    End Function

#End Region 'Public Properties

#Region "Read, Write, and File Methods"
    ''' <summary>
    ''' Values are looked up by key. Each unit is read into the Integer DefaultsUsed and assigned to
    ''' its enum field without a range check. The version is validated after the units are read, and
    ''' only an accepted version hands the stream on to the base class.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim DefaultsUsed As Integer

        With stream
            Dim ClassVersion As Integer

            .ReadStart()

            .Read("s_ClassVersion", ClassVersion)
            .Read("m_Length", DefaultsUsed)
            m_Length = DefaultsUsed
            .Read("m_Force", DefaultsUsed)
            m_Force = DefaultsUsed
            .Read("m_Temperature", DefaultsUsed)
            m_Temperature = DefaultsUsed

            ' Example: a stored version of 2 is above s_ClassVersion (1) and throws
            ' UnknownVersion. A stored version of 0 also throws. A stored version of 1 continues
            ' into MyBase.ReadSelf.
            If ClassVersion <= 0 OrElse ClassVersion > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf ClassVersion <= 1 Then
                MyBase.ReadSelf(stream)

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With

    End Sub

    ''' <summary>
    ''' Writes the runtime type name, the version, the base class data and then the three units, all
    ''' between WriteStart and WriteEnd.
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)

            MyBase.WriteSelf(stream)

            ' Each enum is written as an Integer so that ReadSelf can read it back through an
            ' Integer variable and cast it to the enum.
            .Write("m_Length", CInt(m_Length))
            .Write("m_Force", CInt(m_Force))
            .Write("m_Temperature", CInt(m_Temperature))
            .WriteEnd()
        End With

    End Sub

#End Region 'Read, Write, and File Methods

#Region "Property Grid Methods"
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As cModelBase.eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub

    ''' <summary>
    ''' oldValue is not passed on; the base always receives Nothing for it.
    ''' </summary>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub
#End Region 'Property Grid Methods

    ''' <summary>
    ''' The base conversion always runs first. For any of the three unit properties, its result is
    ''' replaced by the enum's description text; for every other property, the base result is
    ''' returned unchanged.
    ''' </summary>
    Public Overrides Function ConvertTo(PropertyName As String, PropertyValue As Object, ConvertUnits As Boolean, ShowFormatted As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        Dim result As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        If Me.ContainsProperty(Of cConsistentUnits, eLength)(PropertyName, Function(obj) obj.Length) Then
            Return cEnumTypeConverter.GetEnumDescription(PropertyValue, False)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eForce)(PropertyName, Function(obj) obj.Force) Then
            Return cEnumTypeConverter.GetEnumDescription(PropertyValue, False)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eTemperature)(PropertyName, Function(obj) obj.Temperature) Then
            Return cEnumTypeConverter.GetEnumDescription(PropertyValue, False)
        End If
        Return result
    End Function

    ''' <summary>
    ''' For a unit property, Value is turned into a string with CStr and looked up as a description
    ''' in the matching enum. The integer found is then cast back to that enum. Other properties
    ''' keep the base result.
    ''' </summary>
    Public Overrides Function ConvertFrom(PropertyName As String, Value As Object, ConvertUnits As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing, Optional MyEnumType As Type = Nothing) As Object
        Dim result As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
        If Me.ContainsProperty(Of cConsistentUnits, eLength)(PropertyName, Function(obj) obj.Length) Then
            Return CType(cEnumTypeConverter.GetEnumIntegerValueFromDescription(GetType(eLength), CStr(Value), False), eLength)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eForce)(PropertyName, Function(obj) obj.Force) Then
            Return CType(cEnumTypeConverter.GetEnumIntegerValueFromDescription(GetType(eForce), CStr(Value), False), eForce)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eTemperature)(PropertyName, Function(obj) obj.Temperature) Then
            Return CType(cEnumTypeConverter.GetEnumIntegerValueFromDescription(GetType(eTemperature), CStr(Value), False), eTemperature)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The base fills the list first. For a unit property, the list is then replaced by that enum's
    ''' descriptions, with 0 in the exceptions list, and the sort type is set to None so the combo
    ''' box keeps the order the converter returns.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)

        Dim exceptions As New List(Of Integer)
        exceptions.Add(0)

        If Me.ContainsProperty(Of cConsistentUnits, eLength)(PropertyName, Function(obj) obj.Length) Then
            SortType = cComboBoxEditor.eSortType.None
            DescriptionList = cEnumTypeConverter.GetEnumDescriptionList(GetType(eLength), exceptions)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eForce)(PropertyName, Function(obj) obj.Force) Then
            SortType = cComboBoxEditor.eSortType.None
            DescriptionList = cEnumTypeConverter.GetEnumDescriptionList(GetType(eForce), exceptions)
        End If
        If Me.ContainsProperty(Of cConsistentUnits, eTemperature)(PropertyName, Function(obj) obj.Temperature) Then
            SortType = cComboBoxEditor.eSortType.None
            DescriptionList = cEnumTypeConverter.GetEnumDescriptionList(GetType(eTemperature), exceptions)
        End If
    End Sub

#Region "Property Name Sorter"

    ''' <summary>
    ''' The names are taken from lambdas rather than literals, so renaming a property keeps this
    ''' order in step with it.
    ''' </summary>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            MyBase.SortOrder = New String() { _
                                               Me.GetPropertyName(Of cConsistentUnits, eLength)(Function(obj) obj.Length), _
                                               Me.GetPropertyName(Of cConsistentUnits, eForce)(Function(obj) obj.Force), _
                                               Me.GetPropertyName(Of cConsistentUnits, eTemperature)(Function(obj) obj.Temperature) _
                                             }
        End Sub

    End Class

    ''' <summary>
    ''' Inside cConsistentUnits, this nested name is found before the imported base types, so the
    ''' attributes on the properties above use it. Its only change is that MyType reports
    ''' cConsistentUnits.
    ''' </summary>
    Public Class cDescriptionAttribute

        Inherits cDescriptionAttributeBase

        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cConsistentUnits)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as cDescriptionAttribute: it passes the category text to the base and reports
    ''' cConsistentUnits as MyType.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cConsistentUnits)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as cDescriptionAttribute, but for the display name text.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cConsistentUnits)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the field name, the visibility flag and the repeat-at-table-breaks flag straight to
    ''' the base, and reports cConsistentUnits as MyType.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cConsistentUnits)
            End Get
        End Property
    End Class

#End Region 'Property Name Sorter

End Class
