' Holds a model's drawing and editing settings as plain fields behind property-grid properties:
' length and cutting-plane tolerances, grid spacing, nudge step, pixel sizes, line thickness,
' zoom, font limits and similar integers. Values come from hard defaults in InitializeMeFrom, from
' a copy of another instance, or from ReadSelf. InitializeModelDependentItems later replaces the
' four length-based values with ones derived from the model's database length unit. It does so
' only while m_InitializeModelDependentItems is set or the base forces it. WriteSelf and ReadSelf
' must list the fields in the same order, and PropertyNameSorter fixes the order in which the grid
' shows them.
Imports System
Imports System.ComponentModel

''' <summary>
''' The TypeConverter points the property grid at the nested PropertyNameSorter, so the grid uses
''' the property order set there.
''' </summary>
<TypeConverter(GetType(cDimensions.PropertyNameSorter))> Public Class cDimensions : Inherits cModelBase

    ''' <summary>
    ''' Written as the first item of every record; ReadSelf accepts only versions from 1 up to this
    ''' value, so it has to be raised, with a matching read branch, whenever the written field list
    ''' changes.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

#Region "Data"
    '---Stcode_Start
    Private m_LengthTol As Double

    Private m_CuttingPlaneTol As Double

    Private m_WorldSpacing As Double

    Private m_NudgeValue As Double

    Private m_PixelClickSize As Integer

    Private m_PixelSnapSize As Integer

    Private m_ScrLinThk As Integer

    Private m_PrtLinThk As Integer

    Private m_PanMargin As Integer

    Private m_ZoomStep As Integer

    Private m_MaxFont As Integer

    Private m_MinFont As Integer

    Private m_ShrinkFact As Integer

    Private m_AutoMeshTolerance As Double

    Private m_TextFileMaxChar As Integer

    Private m_ArcDrawingAngleIncrement As Integer
    '---Stcode_End

    Dim m_InitializeModelDependentItems As Boolean      ' Set when model dependent items should be recalculated

#End Region

#Region "Properties"
    '---Stcode_PropStart
    Private Const CategoryGeneral As String = "General\5"
    ''' <summary>
    ''' Like every property below, the setter stores the value as given, with no range check and no
    ''' update of related fields, so setting LengthTol leaves CuttingPlaneTol unchanged. The short
    ''' attribute names cCategory, cDisplayName, cDescription and cUserTable resolve to the nested
    ''' attribute classes at the end of this class.
    ''' </summary>
    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessDouble), [ReadOnly](False)> Public Property LengthTol() As Double
        Get
            Return m_LengthTol
        End Get
        Set(ByVal Value As Double)
            m_LengthTol = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessDouble), [ReadOnly](False)> Public Property CuttingPlaneTol() As Double
        Get
            Return m_CuttingPlaneTol
        End Get
        Set(ByVal Value As Double)
            m_CuttingPlaneTol = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to one quarter of cUnits.Factor.TemplateLengths for the unit in use: inch when the
    ''' hard defaults are applied, and the model's database length unit once
    ''' InitializeModelDependentItems runs.
    ''' </summary>
    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessDouble), [ReadOnly](False)> Public Property WorldSpacing() As Double
        Get
            Return m_WorldSpacing
        End Get
        Set(ByVal Value As Double)
            m_WorldSpacing = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessDouble), [ReadOnly](False)> Public Property NudgeValue() As Double
        Get
            Return m_NudgeValue
        End Get
        Set(ByVal Value As Double)
            m_NudgeValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults are PixelClickSize 3 and PixelSnapSize 12. Neither these nor any of the integer
    ''' settings below are recalculated for database units, unlike the four length-based values
    ''' above.
    ''' </summary>
    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property PixelClickSize() As Integer
        Get
            Return m_PixelClickSize
        End Get
        Set(ByVal Value As Integer)
            m_PixelClickSize = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property PixelSnapSize() As Integer
        Get
            Return m_PixelSnapSize
        End Get
        Set(ByVal Value As Integer)
            m_PixelSnapSize = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property ScrLinThk() As Integer
        Get
            Return m_ScrLinThk
        End Get
        Set(ByVal Value As Integer)
            m_ScrLinThk = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property PrtLinThk() As Integer
        Get
            Return m_PrtLinThk
        End Get
        Set(ByVal Value As Integer)
            m_PrtLinThk = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property PanMargin() As Integer
        Get
            Return m_PanMargin
        End Get
        Set(ByVal Value As Integer)
            m_PanMargin = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property ZoomStep() As Integer
        Get
            Return m_ZoomStep
        End Get
        Set(ByVal Value As Integer)
            m_ZoomStep = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property MaxFont() As Integer
        Get
            Return m_MaxFont
        End Get
        Set(ByVal Value As Integer)
            m_MaxFont = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property MinFont() As Integer
        Get
            Return m_MinFont
        End Get
        Set(ByVal Value As Integer)
            m_MinFont = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property ShrinkFact() As Integer
        Get
            Return m_ShrinkFact
        End Get
        Set(ByVal Value As Integer)
            m_ShrinkFact = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessDouble), [ReadOnly](False)> Public Property AutoMeshTolerance() As Double
        Get
            Return m_AutoMeshTolerance
        End Get
        Set(ByVal Value As Double)
            m_AutoMeshTolerance = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property TextFileMaxChar() As Integer
        Get
            Return m_TextFileMaxChar
        End Get
        Set(ByVal Value As Integer)
            m_TextFileMaxChar = Value
        End Set
    End Property

    <cCategory(""), cUserTable("", True, False), System.ComponentModel.Browsable(True), cDisplayName(""), cDescription(""), cUnit(cDisplayUnit.eType.UnitlessInteger), [ReadOnly](False)> Public Property ArcDrawingAngleIncrement() As Integer
        Get
            Return m_ArcDrawingAngleIncrement
        End Get
        Set(ByVal Value As Integer)
            m_ArcDrawingAngleIncrement = Value
        End Set
    End Property
    '---Stcode_PropEnd
#End Region

#Region " Base Class Implementation "

    ''' <summary>
    ''' Parameterless construction always runs Initialize through the Boolean overload.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    '! Use this constructor to prevent the call of Initialize.   Initialize will get called in constructor of derived class.
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' This is the copy constructor that Clone uses. It copies fields from value and then runs
    ''' SetContainers and CommonToUpdate, in that order, on the new instance. Initialize is not
    ''' called, so defaults are applied here only when InitializeMeFrom finds no cDimensions to
    ''' copy.
    ''' </summary>
    Public Sub New(ByVal value As cDimensions)
        MyBase.New(False)

        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        ' The clone gets the same field values and the same m_InitializeModelDependentItems flag
        ' as this instance.
        Return New cDimensions(Me)
    End Function

    ''' <summary>
    ''' Copies every setting from value when it is a cDimensions and otherwise applies the hard
    ''' defaults; the base part is copied first either way.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim DoDefault As Boolean = True
        ' Starts True so that an instance filled with defaults has its length values recomputed
        ' for the model's units on the next InitializeModelDependentItems; a copy takes the
        ' source's flag instead.
        m_InitializeModelDependentItems = True

        If value IsNot Nothing Then
            Dim xRev As cDimensions

            ' TryCast yields Nothing for any other cModelBase subtype, which keeps DoDefault True
            ' and sends that case to the defaults as well.
            xRev = TryCast(value, cDimensions)

            If xRev IsNot Nothing Then
                DoDefault = False
                ' Carrying the flag over means a clone of an instance already adjusted to database
                ' units is not reset again, while a clone of a fresh instance still is.
                m_InitializeModelDependentItems = xRev.m_InitializeModelDependentItems
                '---Stcode_Initstart
                m_LengthTol = xRev.m_LengthTol
                m_CuttingPlaneTol = xRev.m_CuttingPlaneTol
                m_WorldSpacing = xRev.m_WorldSpacing
                m_NudgeValue = xRev.m_NudgeValue
                m_PixelClickSize = xRev.m_PixelClickSize
                m_PixelSnapSize = xRev.m_PixelSnapSize
                m_ScrLinThk = xRev.m_ScrLinThk
                m_PrtLinThk = xRev.m_PrtLinThk
                m_PanMargin = xRev.m_PanMargin
                m_ZoomStep = xRev.m_ZoomStep
                m_MaxFont = xRev.m_MaxFont
                m_MinFont = xRev.m_MinFont
                m_ShrinkFact = xRev.m_ShrinkFact
                m_AutoMeshTolerance = xRev.m_AutoMeshTolerance
                m_TextFileMaxChar = xRev.m_TextFileMaxChar
                m_ArcDrawingAngleIncrement = xRev.m_ArcDrawingAngleIncrement
                '---Stcode_Initend
            End If
        End If


        ' Defaults assume inch. LengthTol 0.1 gives CuttingPlaneTol 100 * 0.1 = 10, and
        ' CuttingPlaneTol has to be assigned after LengthTol because it reads m_LengthTol.
        ' WorldSpacing and NudgeValue are each the inch template length divided by 4.
        If DoDefault Then

            '---Stcode_Isetstart
            m_LengthTol = 0.1
            m_CuttingPlaneTol = 100 * m_LengthTol
            m_WorldSpacing = cUnits.Factor.TemplateLengths(cUnits.eLength.inch) / 4.0
            m_NudgeValue = cUnits.Factor.TemplateLengths(cUnits.eLength.inch) / 4.0

            m_PixelClickSize = 3
            m_PixelSnapSize = 12
            m_ScrLinThk = 1
            m_PrtLinThk = 4
            m_PanMargin = 0
            m_ZoomStep = 10
            m_MaxFont = 8
            m_MinFont = 3
            m_ShrinkFact = 70
            m_AutoMeshTolerance = 0
            m_TextFileMaxChar = 240
            m_ArcDrawingAngleIncrement = 3
            '---Stcode_Isetend
        End If

    End Sub

    ''' <summary>
    ''' Rewrites only LengthTol, CuttingPlaneTol, WorldSpacing and NudgeValue from
    ''' Model.DatabaseUnits.Length, and every other setting keeps its value. It runs after the base
    ''' version and does nothing unless the flag is set or ForceInitializeModelDependentItems is
    ''' True.
    ''' </summary>
    Protected Overrides Sub InitializeModelDependentItems()
        MyBase.InitializeModelDependentItems()

        ' Update defaults based on database units

        If m_InitializeModelDependentItems OrElse ForceInitializeModelDependentItems Then

            ' Clearing the flag first means later calls leave these four values alone unless the
            ' base forces a reset.
            m_InitializeModelDependentItems = False     ' Since values are just being set, it is no longer valid
            '---Stcode_Iunitsstart
            If Model.DatabaseUnits.Length = cUnits.eLength.inch Then
                m_LengthTol = 0.1
            ElseIf Model.DatabaseUnits.Length = cUnits.eLength.ft Then
                ' Equals 0.1 / 12, so CuttingPlaneTol below becomes about 0.8333.
                m_LengthTol = 0.008333333333333333
            Else
                ' Any other unit uses 0.001 times that unit's template length factor.
                m_LengthTol = 0.001 * cUnits.Factor.TemplateLengths(Model.DatabaseUnits.Length)
            End If

            ' Recomputed after the branch so the 100-times relation holds for whichever LengthTol
            ' was chosen, e.g. 100 * 0.1 = 10 for inch.
            m_CuttingPlaneTol = 100 * m_LengthTol
            ' Same quarter-of-template-length formula as the defaults, but now with the database
            ' unit in place of inch; for an inch model the result equals the default.
            m_WorldSpacing = cUnits.Factor.TemplateLengths(Model.DatabaseUnits.Length) / 4.0
            m_NudgeValue = cUnits.Factor.TemplateLengths(Model.DatabaseUnits.Length) / 4.0
            '---Stcode_Iunitsend
        End If

    End Sub

    ''' <summary>
    ''' Only defers to the base, because every field of this class is a plain number.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()

    End Sub


#Region " Read/Write "

    ''' <summary>
    ''' Reads the record that WriteSelf produces: the version first, then the base part, then the
    ''' sixteen fields in the same order.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim Version As Integer
        With stream
            .ReadStart()

            .Read("s_ClassVersion", Version)
            ' A stored version of 0 or below, or one newer than s_ClassVersion, is rejected with
            ' UnknownVersion before any field is read, so version 1 is the only one accepted now.
            If Version <= 0 OrElse Version > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf Version <= 1 Then

                ' Base data sits between the version and this class's fields, matching the order
                ' in WriteSelf.
                MyBase.ReadSelf(stream)

                '---Stcode_Readstart
                .Read("m_LengthTol", m_LengthTol)
                .Read("m_CuttingPlaneTol", m_CuttingPlaneTol)
                .Read("m_WorldSpacing", m_WorldSpacing)
                .Read("m_NudgeValue", m_NudgeValue)
                .Read("m_PixelClickSize", m_PixelClickSize)
                .Read("m_PixelSnapSize", m_PixelSnapSize)
                .Read("m_ScrLinThk", m_ScrLinThk)
                .Read("m_PrtLinThk", m_PrtLinThk)
                .Read("m_PanMargin", m_PanMargin)
                .Read("m_ZoomStep", m_ZoomStep)
                .Read("m_MaxFont", m_MaxFont)
                .Read("m_MinFont", m_MinFont)
                .Read("m_ShrinkFact", m_ShrinkFact)
                .Read("m_AutoMeshTolerance", m_AutoMeshTolerance)
                .Read("m_TextFileMaxChar", m_TextFileMaxChar)
                .Read("m_ArcDrawingAngleIncrement", m_ArcDrawingAngleIncrement)
                '---Stcode_Readend
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the type name through WriteStart, then s_ClassVersion, the base data and the sixteen
    ''' fields. m_InitializeModelDependentItems is not written, so it is not part of the stored
    ''' record.
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        With stream
            .WriteStart(Me.GetType.ToString)

            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)

            '---Stcode_Writestart
            .Write("m_LengthTol", m_LengthTol)
            .Write("m_CuttingPlaneTol", m_CuttingPlaneTol)
            .Write("m_WorldSpacing", m_WorldSpacing)
            .Write("m_NudgeValue", m_NudgeValue)
            .Write("m_PixelClickSize", m_PixelClickSize)
            .Write("m_PixelSnapSize", m_PixelSnapSize)
            .Write("m_ScrLinThk", m_ScrLinThk)
            .Write("m_PrtLinThk", m_PrtLinThk)
            .Write("m_PanMargin", m_PanMargin)
            .Write("m_ZoomStep", m_ZoomStep)
            .Write("m_MaxFont", m_MaxFont)
            .Write("m_MinFont", m_MinFont)
            .Write("m_ShrinkFact", m_ShrinkFact)
            .Write("m_AutoMeshTolerance", m_AutoMeshTolerance)
            .Write("m_TextFileMaxChar", m_TextFileMaxChar)
            .Write("m_ArcDrawingAngleIncrement", m_ArcDrawingAngleIncrement)
            '---Stcode_Writeend
            .WriteEnd()
        End With
    End Sub

#End Region

#End Region

#Region " Property Implementation "

    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)


        ' This should be used to turn on/off properties based on the mode
    End Sub

    ''' <summary>
    ''' Defers to the base; no property in this class has dependent defaults to refresh here.
    ''' </summary>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)
        ' This should be called by every access function to get the default values right.  PropertyName should be set if possible.
    End Sub

    ''' <summary>
    ''' Display conversion is left entirely to the base, and every property here carries a unitless
    ''' cUnit type.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        Dim Value As Object

        Value = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)

        Return Value
    End Function

    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object

        Dim newVal As Object
        newVal = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

        Return newVal
    End Function

    ''' <summary>
    ''' No property here supplies its own list of choices, so only the base is consulted.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub


#End Region


    ''' <summary>
    ''' Sets the grid order to the sixteen properties in field order. GetPropertyName takes a lambda
    ''' rather than a string, so renaming a property breaks the build here instead of leaving a
    ''' stale name.
    ''' </summary>
    Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
        Public Sub New()
            SortOrder = New String() {
                GetPropertyName(Of cDimensions, Double)(Function(obj) obj.LengthTol),
                GetPropertyName(Of cDimensions, Double)(Function(obj) obj.CuttingPlaneTol),
                GetPropertyName(Of cDimensions, Double)(Function(obj) obj.WorldSpacing),
                GetPropertyName(Of cDimensions, Double)(Function(obj) obj.NudgeValue),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.PixelClickSize),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.PixelSnapSize),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.ScrLinThk),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.PrtLinThk),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.PanMargin),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.ZoomStep),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.MaxFont),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.MinFont),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.ShrinkFact),
                GetPropertyName(Of cDimensions, Double)(Function(obj) obj.AutoMeshTolerance),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.TextFileMaxChar),
                GetPropertyName(Of cDimensions, Integer)(Function(obj) obj.ArcDrawingAngleIncrement)
            }
        End Sub
    End Class

#Region " Base Class Implementation "

    ''' <summary>
    ''' Each nested attribute class only forwards its constructor arguments to its base and reports
    ''' cDimensions through MyType; the properties above use them under short names such as
    ''' cDescription.
    ''' </summary>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cDimensions)
            End Get
        End Property

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
    End Class

    Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cDimensions)
            End Get
        End Property

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
    End Class

    Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cDimensions)
            End Get
        End Property

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
    End Class

    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cDimensions)
            End Get
        End Property

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
    End Class

#End Region
End Class
