' Holds the display settings for one unit type: the chosen length, force and temperature units, a
' special length choice and a special unit name, number formatting (decimal places, significant
' figures, zero tolerance), and a cached conversion factor from the model's database units. A new
' instance either copies another cDisplayUnit or takes defaults picked from the model's database
' units, with the per-type helper returned by GetUnitTypeData supplying the actual values. The
' length, force, temperature and special length setters recompute the conversion factor at once,
' so they need a Model to be present. ReadSelf and WriteSelf persist the fields in one fixed
' order, preceded by a class version number.
Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Display settings of one units type
''' </summary>
''' <remarks></remarks>
<TypeConverter(GetType(cDisplayUnit.PropertyNameSorter))>
Partial Public Class cDisplayUnit
    Inherits cModelBase

#Region "constant members"

    ''' <summary>
    ''' Written first by WriteSelf; ReadSelf throws for a stored version above this and also for any
    ''' lower one, so only streams written with this same value can be loaded.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

#End Region

#Region "static members"

    ''' <summary>
    ''' Shared by all instances: when the flag is True, GetNumberCharacters returns the shared count
    ''' instead of 13.
    ''' </summary>
    Private Shared m_UseSpecifiedNumberofCharacters As Boolean
    Private Shared m_SpecifiedNumberofCharacters As Integer

#End Region

#Region "constructor/destructor"

    ''' <summary>
    ''' Construct, initializing the settings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Chains to the Boolean constructor with True, so the new instance gets its default
        ' settings.
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Construct
    ''' </summary>
    ''' <param name="DoInitialize"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' With DoInitialize False no defaults are applied and m_Units stays Nothing, so the unit
        ' properties must not be read until ReadSelf or InitializeMeFrom has filled it.
        MyBase.New(False)
        If (DoInitialize) Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' The units type is stored before Initialize so that the defaults are chosen for that type;
    ''' the visibility flag is assigned afterwards so that no default applied during initialization
    ''' overrides it.
    ''' </summary>
    Public Sub New(ByVal MyUnitsType As eType, ByVal IsVisibleInUnitsForm As Boolean, ByVal container As cModelBase)
        MyBase.New(False)
        m_UnitsType = MyUnitsType
        Initialize()
        m_VisibleInUnitsForm = IsVisibleInUnitsForm
        Me.Container = container
    End Sub

    ''' <summary>
    ''' Copy constructor: copies every setting, including a separate cUnits object, then runs
    ''' SetContainers and CommonToUpdate for the copy.
    ''' </summary>
    Public Sub New(ByVal value As cDisplayUnit)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        CommonToUpdate()

    End Sub

#End Region

#Region "clone"

    Public Overrides Function Clone() As cModelBase
        ' Goes through the copy constructor, so each clone owns its own cUnits, and changing its
        ' units leaves the source unchanged.
        Return New cDisplayUnit(Me)

    End Function

#End Region

    ''' <summary>
    ''' Copies the settings of another display unit, or sets the defaults
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        ' doSet stays True unless a cDisplayUnit source is given; a Nothing source or one of
        ' another type falls through to the defaults branch below.
        Dim doSet As Boolean = True
        ' Starts True so that the conversion factor is recomputed later; a copied source overrides
        ' this with its own flag.
        m_InitializeModelDependentItems = True
        If Not (value Is Nothing) Then
            Dim other As cDisplayUnit = TryCast(value, cDisplayUnit)
            If Not (other Is Nothing) Then
                doSet = False
                m_InitializeModelDependentItems = other.m_InitializeModelDependentItems
                m_UnitsType = other.m_UnitsType
                m_Units = other.m_Units
                ' Copies the units into a new cUnits rather than sharing the reference, so the two
                ' display units can change independently.
                If Not (m_Units Is Nothing) Then m_Units = New cUnits(m_Units)
                m_LengthUnitSpecial = other.m_LengthUnitSpecial
                m_NumberDecimalPlaces = other.m_NumberDecimalPlaces
                m_NumberSignificantFigures = other.m_NumberSignificantFigures
                m_ZeroTolerance = other.m_ZeroTolerance
                m_ConversionFactor = other.m_ConversionFactor
                m_VisibleInUnitsForm = other.m_VisibleInUnitsForm
                m_SpecialUnitName = other.m_SpecialUnitName
            End If
        End If
        ' Defaults path. A fresh cUnits is created first so that the type data has an object to
        ' fill.
        If (doSet) Then
            m_Units = New cUnits
            'If not set make it semi undefined just to let it be used for something
            If (m_UnitsType = 0) Then m_UnitsType = eType.UnitlessDouble
            ' The default set comes from the model's database units. An inch or ft length gives
            ' USCustomary; otherwise a kgf or tonf force gives MetricMKS; anything else gives
            ' MetricSI. For example, m with kN gives MetricSI and mm with kgf gives MetricMKS.
            ' Without a Model the USCustomary set is used.
            If Not (Model Is Nothing) Then
                Select Case (Model.DatabaseUnits.Length)
                    Case cUnits.eLength.inch, cUnits.eLength.ft
                        SetDefaultUnits(eDefaultUnitsSetType.USCustomary)
                        ' The NotApplicable length and force arguments have no effect, because
                        ' SetDefaultNumberDecimalPlaces takes its value only from the unit type
                        ' data, or 2 when there is none.
                        m_NumberDecimalPlaces = SetDefaultNumberDecimalPlaces(eDefaultUnitsSetType.USCustomary, cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable)
                    Case Else
                        Select Case (Model.DatabaseUnits.Force)
                            Case cUnits.eForce.kgf, cUnits.eForce.tonf
                                SetDefaultUnits(eDefaultUnitsSetType.MetricMKS)
                                m_NumberDecimalPlaces = SetDefaultNumberDecimalPlaces(eDefaultUnitsSetType.MetricMKS, cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable)
                            Case Else
                                SetDefaultUnits(eDefaultUnitsSetType.MetricSI)
                                m_NumberDecimalPlaces = SetDefaultNumberDecimalPlaces(eDefaultUnitsSetType.MetricSI, cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable)
                        End Select
                End Select
            Else
                SetDefaultUnits(eDefaultUnitsSetType.USCustomary)
                m_NumberDecimalPlaces = SetDefaultNumberDecimalPlaces(eDefaultUnitsSetType.USCustomary, cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable)
            End If
            m_LengthUnitSpecial = eLengthSpecial.NotApplicable
            m_NumberSignificantFigures = SetDefaultNumberSignificantFigures()
            m_ZeroTolerance = SetDefaultZeroTolerance()
            m_SpecialUnitName = 0
            ' A placeholder of 1.0. The real factor needs a Model and is set later by
            ' InitializeModelDependentItems, because the flag above was left True, or by any unit
            ' setter.
            m_ConversionFactor = 1.0
            m_VisibleInUnitsForm = True
            m_SpecialUnitName = 0
        End If
    End Sub

    Protected Overrides Sub InitializeModelDependentItems()
        MyBase.InitializeModelDependentItems()
        ' The flag is cleared before the factor is computed, so this runs once per flag setting.
        ' ForceInitializeModelDependentItems from the base class makes it run again.
        If (m_InitializeModelDependentItems OrElse ForceInitializeModelDependentItems) Then
            m_InitializeModelDependentItems = False
            SetConversionFactor()

        End If
    End Sub

    ''' <summary>
    ''' Adds nothing of its own; it only defers to the base class.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
    Private Const CategoryUnitsType As String = "Units Type\DisplayUnit\4"
    Private Const CategoryUnitsSettings As String = "Units Settings\DisplayUnit\3"
    Private Const CategoryDisplayValueFormatting As String = "Display Value Formatting\DisplayUnit\2"

    ''' <summary>
    ''' Read-only in the grid and has no setter; the type is fixed by the constructor, a copy or
    ''' ReadSelf.
    ''' </summary>
    <Browsable(True)>
    <cUnit(eType.Text)>
    <cDisplayName("Units Type")>
    <cCategory(CategoryUnitsType)>
    <cDescription("The units type.")>
    <[ReadOnly](True)>
    Public ReadOnly Property UnitsType() As eType
        Get
            Return m_UnitsType
        End Get
    End Property
    ''' <summary>
    ''' Returning False from the ShouldSerialize methods makes the property grid treat these values
    ''' as not modified; persistence goes through WriteSelf instead.
    ''' </summary>
    Private Function ShouldSerializeUnitsType() As Boolean
        Return False
    End Function

    ''' <summary>	Get or set the Length text for the display unit.	</summary>
    <cDisplayName("Length Unit")>
    <Browsable(True)>
    <TypeConverter(GetType(cComboBoxConverter))>
    <Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))>
    <cUnit(eType.Text)>
    <cCategory(CategoryUnitsSettings)>
    <cDescription("The length unit setting.")>
    <[ReadOnly](False)>
    Public Property Length() As cUnits.eLength
        Get
            Return m_Units.Length
        End Get
        Set(ByVal Value As cUnits.eLength)
            ' Changing a unit recomputes the factor straight away, and SetConversionFactor throws
            ' when there is no Model.
            m_Units.Length = Value
            SetConversionFactor()
        End Set
    End Property
    Private Function ShouldSerializeLength() As Boolean
        Return False
    End Function

    ''' <summary>	Get or set the Force text for the display unit.	</summary>
    <cDisplayName("Force Unit")>
    <TypeConverter(GetType(cComboBoxConverter))>
    <Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))>
    <cUnit(eType.Text)>
    <cCategory(CategoryUnitsSettings)>
    <cDescription("The force unit setting.")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property Force() As cUnits.eForce
        Get
            Return m_Units.Force
        End Get
        Set(ByVal Value As cUnits.eForce)
            m_Units.Force = Value
            SetConversionFactor()
        End Set
    End Property
    Private Function ShouldSerializeForce() As Boolean
        Return False
    End Function

    ''' <summary>	Get or set the Temperature text for the display unit.	</summary>
    <cDisplayName("Temperature Unit")>
    <TypeConverter(GetType(cComboBoxConverter))>
    <Browsable(True)>
    <Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))>
    <cUnit(eType.Text)>
    <cCategory(CategoryUnitsSettings)>
    <cDescription("The temperature unit setting.")>
    <[ReadOnly](False)>
    Public Property Temperature() As cUnits.eTemperature
        Get
            Return m_Units.Temperature
        End Get
        Set(ByVal Value As cUnits.eTemperature)
            m_Units.Temperature = Value
            SetConversionFactor()
        End Set
    End Property
    Private Function ShouldSerializeTemperature() As Boolean
        Return False
    End Function


    ''' <summary>	Get or set the LengthUnitSpecial text for the display unit.	</summary>
    <Browsable(False)>
    <TypeConverter(GetType(cComboBoxConverter))>
    <Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))>
    <cUnit(eType.Text)>
    <cDisplayName("Special Rebar Area/Length Units")>
    <cCategory(CategoryUnitsSettings)>
    <cDescription("Special units settings for rebar areas per unit length.")>
    <[ReadOnly](False)>
    Public Property LengthUnitSpecial() As eLengthSpecial
        Get
            Return m_LengthUnitSpecial
        End Get
        Set(ByVal Value As eLengthSpecial)
            ' The special length choice also feeds the conversion factor, so it triggers the same
            ' recomputation.
            m_LengthUnitSpecial = Value
            SetConversionFactor()
        End Set
    End Property
    Private Function ShouldSerializeLengthUnitSpecial() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The 0 to 10 range is declared in the cUnit attribute for whatever validates it; the setter
    ''' itself stores any value.
    ''' </summary>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(cGlobalConverter))>
    <Editor(GetType(cCalculatorEditor), GetType(UITypeEditor))>
    <cUnit(eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, cUnitAttribute.eCheckMax.CanNotBeGreaterThan, 0, 10)>
    <cDisplayName("Number Decimal Places")>
    <cCategory(CategoryDisplayValueFormatting)>
    <cDescription("The number of decimal places used when formatting numbers for display.")>
    Public Property NumberDecimalPlaces() As Integer
        Get
            Return m_NumberDecimalPlaces
        End Get
        Set(ByVal Value As Integer)
            m_NumberDecimalPlaces = Value
        End Set
    End Property

    Private Function ShouldSerializeNumberDecimalPlaces() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The declared range here is 1 to 10, and again the setter does not enforce it.
    ''' </summary>
    <cUnit(eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, cUnitAttribute.eCheckMax.CanNotBeGreaterThan, 1, 10)>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(cGlobalConverter))>
    <Editor(GetType(cCalculatorEditor), GetType(UITypeEditor))>
    <cDisplayName("Number Significant Figures")>
    <cCategory(CategoryDisplayValueFormatting)>
    <cDescription("The number of significant figures used when formatting numbers for display.")>
    Public Property NumberSignificantFigures() As Integer
        Get
            Return m_NumberSignificantFigures
        End Get
        Set(ByVal Value As Integer)
            m_NumberSignificantFigures = Value
        End Set
    End Property
    Private Function ShouldSerializeNumberSignificantFigures() As Boolean
        Return False
    End Function

    <Browsable(False)>
    Public ReadOnly Property NumberCharacters() As Integer
        Get
            ' 13 characters unless the shared override is switched on.
            Return GetNumberCharacters()
        End Get
    End Property

    ''' <summary>
    ''' The attribute declares the tolerance must be greater than 0; the setter stores the value
    ''' unchecked.
    ''' </summary>
    <Browsable(True)>
    <cUnit(eType.UnitlessDouble, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0)>
    <TypeConverter(GetType(cGlobalConverter))>
    <Editor(GetType(cCalculatorEditor), GetType(UITypeEditor))>
    <cCategory(CategoryDisplayValueFormatting)>
    <[ReadOnly](False)>
    <cDisplayName("Zero Tolerance")>
    <cDescription("The zero tolerance value used when formatting numbers for display.")>
    Public Property ZeroTolerance() As Double
        Get
            Return m_ZeroTolerance
        End Get
        Set(ByVal Value As Double)
            m_ZeroTolerance = Value
        End Set
    End Property
    Private Function ShouldSerializeZeroTolerance() As Boolean
        Return False
    End Function

    ''' <summary>	Defines ConversionFactor		</summary>
    <Browsable(False)>
    Public ReadOnly Property ConversionFactor() As Double
        Get
            ' Only set by SetConversionFactor, InitializeMeFrom or ReadSelf, so it can be stale if
            ' the model's database units change without a recompute.
            Return m_ConversionFactor
        End Get
    End Property

    ''' <summary>	Defines VisibleInUnitsForm		</summary>
    <Browsable(False)>
    Public Property VisibleInUnitsForm() As Boolean
        Get
            Return m_VisibleInUnitsForm
        End Get
        Set(ByVal Value As Boolean)
            ' Defaults to True on the defaults path; the three-argument constructor sets it
            ' explicitly.
            m_VisibleInUnitsForm = Value
        End Set
    End Property

    <cCategory(CategoryUnitsSettings)>
    <cDescription("Special units names available for some units types when using certain units settings.")>
    <[ReadOnly](False)>
    <TypeConverter(GetType(cComboBoxConverter))>
    <Editor(GetType(cComboBoxEditor), GetType(UITypeEditor))>
    <cUnit(eType.Text)>
    <cDisplayName("Special Units Names")>
    <Browsable(False)>
    Public Property SpecialUnitName() As Integer
        Get
            Return m_SpecialUnitName
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the unit setters, this setter does not recompute the conversion factor.
            m_SpecialUnitName = Value
        End Set
    End Property
    ' members to be persisted:
    ' for custom serialization
    Private m_UnitsType As eType
    ''' <summary>
    ''' Owned by this instance: copies and clones build their own cUnits from it.
    ''' </summary>
    Private m_Units As cUnits
    Private m_LengthUnitSpecial As eLengthSpecial
    Private m_NumberDecimalPlaces As Integer
    Private m_NumberSignificantFigures As Integer
    Private m_ZeroTolerance As Double
    Private m_ConversionFactor As Double
    Private m_VisibleInUnitsForm As Boolean
    Private m_SpecialUnitName As Integer
    ''' <summary>
    ''' Not written by WriteSelf or read by ReadSelf, so it is not persisted.
    ''' </summary>
    Private m_InitializeModelDependentItems As Boolean

    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        ' The read order must mirror WriteSelf exactly: the version, then the base class data,
        ' then these fields in declaration order.
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        Dim version As Integer
        Dim intValue As Integer
        With stream
            .ReadStart()
            .Read(NameOf(s_ClassVersion), version)
            If (version > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)
            If (version = s_ClassVersion) Then
                MyBase.ReadSelf(stream)
                .Read(NameOf(m_UnitsType), intValue)
                ' Enums are stored as Integer and cast back; a stored 3, for example, becomes the
                ' eType member whose value is 3.
                m_UnitsType = CType(intValue, eType)
                .Read(NameOf(m_Units), m_Units)
                .Read(NameOf(m_LengthUnitSpecial), intValue)
                m_LengthUnitSpecial = CType(intValue, eLengthSpecial)
                .Read(NameOf(m_NumberDecimalPlaces), m_NumberDecimalPlaces)
                .Read(NameOf(m_NumberSignificantFigures), m_NumberSignificantFigures)
                .Read(NameOf(m_ZeroTolerance), m_ZeroTolerance)
                ' The stored factor is read back rather than recomputed, so it reflects the
                ' database units in effect when it was written.
                .Read(NameOf(m_ConversionFactor), m_ConversionFactor)
                .Read(NameOf(m_VisibleInUnitsForm), m_VisibleInUnitsForm)
                .Read(NameOf(m_SpecialUnitName), m_SpecialUnitName)

            Else
                Throw New cException(cException.eType.UnknownVersion)

            End If
            ' Closes the block opened by ReadStart; it is only reached when the version matched.
            .ReadEnd()
        End With
    End Sub


    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
        With stream
            ' The block is tagged with the runtime type name, so a derived class writes its own
            ' name here.
            .WriteStart(Me.GetType().ToString)
            .Write(NameOf(s_ClassVersion), s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write(NameOf(m_UnitsType), CInt(m_UnitsType))
            ' The cast to cModelBase passes the units as a nested model object, matching the way
            ' ReadSelf reads m_Units.
            .Write(NameOf(m_Units), CType(m_Units, cModelBase))
            .Write(NameOf(m_LengthUnitSpecial), CInt(m_LengthUnitSpecial))
            .Write(NameOf(m_NumberDecimalPlaces), m_NumberDecimalPlaces)
            .Write(NameOf(m_NumberSignificantFigures), m_NumberSignificantFigures)
            .Write(NameOf(m_ZeroTolerance), m_ZeroTolerance)
            .Write(NameOf(m_ConversionFactor), m_ConversionFactor)
            .Write(NameOf(m_VisibleInUnitsForm), m_VisibleInUnitsForm)
            .Write(NameOf(m_SpecialUnitName), m_SpecialUnitName)
            .WriteEnd()
        End With
    End Sub

#Region "more methods"
    ''' <summary>
    ''' The units are set first, because the type data computes the decimal places, significant
    ''' figures and tolerance from this instance. The factor is recomputed last, so a Model is
    ''' required.
    ''' </summary>
    Public Sub UpdateToDefaults(ByVal DefaultUnitsType As eDefaultUnitsSetType, ByVal Length As cUnits.eLength, ByVal Force As cUnits.eForce, ByVal Temperature As cUnits.eTemperature)
        SetDefaultUnits(DefaultUnitsType, Length, Force, Temperature)
        m_NumberDecimalPlaces = SetDefaultNumberDecimalPlaces(DefaultUnitsType, Length, Force)
        m_NumberSignificantFigures = SetDefaultNumberSignificantFigures()
        m_ZeroTolerance = SetDefaultZeroTolerance()
        SetConversionFactor()
    End Sub

    ''' <summary>
    ''' Sets the conversion factor from the base units to the units of this display unit.
    ''' Base units that are not applicable are taken from the model's database units.
    ''' </summary>
    ''' <param name="baseLengthUnits"></param>
    ''' <param name="baseForceUnits"></param>
    ''' <param name="baseTemperatureUnits"></param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Public Function SetConversionFactor(Optional ByVal baseLengthUnits As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal baseForceUnits As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal baseTemperatureUnits As cUnits.eTemperature = cUnits.eTemperature.NotApplicable) As Boolean
        ' A Model is required even when all three base units are given explicitly.
        If Model Is Nothing Then Throw New cException(0, "Model can not be Nothing!")
        ' Each base unit left as NotApplicable falls back to the database units. For example, with
        ' a database in ft and lb and no arguments, the base is ft, lb and the database
        ' temperature.
        If baseLengthUnits = cUnits.eLength.NotApplicable Then
            baseLengthUnits = Model.DatabaseUnits.Length
        End If

        If baseForceUnits = cUnits.eForce.NotApplicable Then
            baseForceUnits = Model.DatabaseUnits.Force
        End If

        If baseTemperatureUnits = cUnits.eTemperature.NotApplicable Then
            baseTemperatureUnits = Model.DatabaseUnits.Temperature
        End If

        ' Reset first, so a unit type with no type data ends with a factor of 1.0. Every path that
        ' does not throw returns True.
        m_ConversionFactor = 1.0

        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()
        If Not (unitTypeData Is Nothing) Then
            m_ConversionFactor = unitTypeData.ConversionFactor(Me, m_Units, baseLengthUnits, baseForceUnits, baseTemperatureUnits)
            Return True
        End If

        m_ConversionFactor = 1.0
        Return True
    End Function

    ''' <summary>
    ''' DisplayUnitType actually now defines the unit type. but it has a default
    ''' for each unit type, so if we have a DisplayUnitType we should be able
    ''' to set the default units. however, the DisplayUnitType doesn't come with
    ''' a default value. so here we take an eDefaultUnitsSetType, which should
    ''' then give a default units type, but we get the default units value later.
    ''' so here we pass the eDefaultUnitsSetType, and do NOT reset DisplayUnitType.
    ''' </summary>
    ''' <param name="DefaultUnitsType"></param>
    ''' <param name="Length"></param>
    ''' <param name="Force"></param>
    ''' <param name="Temperature"></param>
    ''' <remarks></remarks>
    Private Sub SetDefaultUnits(ByVal DefaultUnitsType As eDefaultUnitsSetType, Optional ByVal Length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal Force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal Temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal LengthSpecial As eLengthSpecial = eLengthSpecial.NotApplicable)
        ' The type data writes the defaults into this instance; a units type without type data
        ' throws IllegalArgument.
        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()
        ' value must be set in each type data class
        If Not (unitTypeData Is Nothing) Then
            unitTypeData.SetDefaultUnits(Me, DefaultUnitsType, Length, Force, Temperature, LengthSpecial)
            Exit Sub
        End If
        ' value is not defined
        Throw New cException(cException.eType.IllegalArgument)

    End Sub

    ''' <summary>
    ''' Overwrites every unit field, so an omitted argument becomes NotApplicable, or 0 for the
    ''' name. It does not recompute the conversion factor; call SetConversionFactor afterwards if
    ''' needed.
    ''' </summary>
    Public Sub FillUnitsType(Optional ByVal Length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal Force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal Temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal LengthSpecial As eLengthSpecial = eLengthSpecial.NotApplicable, Optional ByVal SpecialUnitName As Integer = 0)
        m_Units.Length = Length
        m_Units.Force = Force
        m_Units.Temperature = Temperature
        m_LengthUnitSpecial = LengthSpecial
        m_SpecialUnitName = SpecialUnitName
    End Sub

    ''' <summary>
    ''' Maps the database length, or the fallback cUnits default, to the smallest unit of its
    ''' system: inch or ft gives inch; mm, cm or m gives mm; micron stays micron; anything else
    ''' gives inch. A database in m therefore returns mm.
    ''' </summary>
    Public Function DefaultLengthUnit() As cUnits.eLength
        Dim lengthUnit As cUnits.eLength
        If Not (Model Is Nothing) Then
            lengthUnit = Model.DatabaseUnits.Length
        Else
            ' A Static local in an instance method is created once per instance on first use and
            ' then reused.
            Static defaultUnits As New cUnits
            lengthUnit = defaultUnits.Length
        End If
        Select Case lengthUnit
            Case cUnits.eLength.inch, cUnits.eLength.ft
                Return cUnits.eLength.inch
            Case cUnits.eLength.mm, cUnits.eLength.cm, cUnits.eLength.m
                Return cUnits.eLength.mm
            Case cUnits.eLength.micron
                Return cUnits.eLength.micron
            Case Else
                Return cUnits.eLength.inch
        End Select
    End Function

    ''' <summary>
    ''' lb or kip gives lb; N, kN, kgf or tonf gives N; any other force gives lb.
    ''' </summary>
    Public Function DefaultForceUnit() As cUnits.eForce
        Dim forceUnit As cUnits.eForce
        If Not (Model Is Nothing) Then
            forceUnit = Model.DatabaseUnits.Force
        Else
            Static defaultUnits As New cUnits
            forceUnit = defaultUnits.Force
        End If
        Select Case forceUnit
            Case cUnits.eForce.lb, cUnits.eForce.kip
                Return cUnits.eForce.lb
            Case cUnits.eForce.N, cUnits.eForce.kN, cUnits.eForce.kgf, cUnits.eForce.tonf
                Return cUnits.eForce.N
            Case Else
                Return cUnits.eForce.lb
        End Select
    End Function

    ''' <summary>
    ''' Temperature is returned unchanged, with no mapping to a smaller unit.
    ''' </summary>
    Public Function DefaultTemperatureUnit() As cUnits.eTemperature
        If Not (Model Is Nothing) Then
            Return Model.DatabaseUnits.Temperature
        End If
        Static defaultUnits As New cUnits
        Return defaultUnits.Temperature
    End Function

    ''' <summary>
    ''' The Length and Force arguments play no part in the result, which comes only from the unit
    ''' type data, or 2 without it.
    ''' </summary>
    Private Function SetDefaultNumberDecimalPlaces(ByVal DefaultUnitsType As eDefaultUnitsSetType, ByVal Length As cUnits.eLength, ByVal Force As cUnits.eForce) As Integer
        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()
        If Not (unitTypeData Is Nothing) Then
            Return unitTypeData.DefaultNumberDecimalPlaces(Me)
        End If
        Return 2
    End Function

    Private Function SetDefaultNumberSignificantFigures() As Integer
        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()
        If Not (unitTypeData Is Nothing) Then
            Return unitTypeData.DefaultNumberSignificantFigures(Me)
        End If
        ' Fallback of 2 when no type data exists for this units type.
        Return 2
    End Function

    Private Function SetDefaultZeroTolerance() As Double
        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()
        If Not (unitTypeData Is Nothing) Then
            Return unitTypeData.DefaultZeroTolerance(Me)
        End If
        ' Fallback tolerance of 1e-10 when no type data exists for this units type.
        Return 0.0000000001
    End Function

    Private Function GetNumberCharacters() As Integer
        ' Reads the shared flag, so switching it affects every instance at once.
        If m_UseSpecifiedNumberofCharacters Then
            Return m_SpecifiedNumberofCharacters
        End If
        Return 13
    End Function

#End Region

End Class
