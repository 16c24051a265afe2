' Holds the display and scaling settings for one graph axis and lets them be edited in a property
' grid and saved to a stream. New() calls New(True), which calls Initialize. The copy constructor
' calls InitializeMeFrom, then SetContainers, then CommonToUpdate, so the owned label and
' secondary axis are deep copies before they are re-attached. WriteSelf writes a class version
' followed by the fields in a fixed order, and ReadSelf reads them back in that same order. The
' nested converter classes turn typed text into label edits. The nested attribute classes tie grid
' metadata lookups to this type.
Option Explicit On
Option Strict On

Imports System.Drawing

''' <summary> Axis object used to describe a graph axis </summary>
<System.ComponentModel.TypeConverter(GetType(cGraphAxis.PropertyNameSorter))> _
Public Class cGraphAxis
    Inherits cModelBase
    ''' <summary>
    ''' WriteSelf writes this version and ReadSelf rejects any stream with a higher one. If the
    ''' field list changes, raise this value and add a matching branch in ReadSelf.
    ''' </summary>
    Const s_ClassVersion As Int32 = 1
    ''' <summary>
    ''' Owned by this axis. InitializeMeFrom copies it through the cGraphLabel copy constructor, and
    ''' the Label setter assigns it through AssignProperty.
    ''' </summary>
    Private m_Label As cGraphLabel
    Private m_AxisScaleFont As Font
    Private m_AxisScaleTextColor As Color
    ''' <summary>
    ''' Owned child object, handled the same way as m_Label: deep-copied on clone and assigned
    ''' through AssignProperty.
    ''' </summary>
    Private m_SecondaryAxis As cGraphSecondaryAxis
    ''' <summary>
    ''' Persisted as an Int32 and cast back to the enum on read.
    ''' </summary>
    Private m_AxisType As cGraphAxis.eAxisType
    Private m_Min As Double
    Private m_Max As Double
    ''' <summary>
    ''' Hidden from the grid through the Friend ZoomMin and ZoomMax properties, but still copied on
    ''' clone and persisted like the other fields.
    ''' </summary>
    Private m_ZoomMin As Double
    Private m_ZoomMax As Double
    Private m_Visible As Boolean
    Private m_GridVisible As Boolean
    Private m_TicLength As Integer
    Private m_NumberIncrementsDesired As Integer
    Private m_UnitsTypeForLabels As cDisplayUnit.eType

    'Category constants
    Const CategoryAxis As String = "Graph Axis\0"

    'constructors
    Public Sub New()
        ' Passes True so a default axis gets the default values set in InitializeMeFrom's fallback
        ' branch.
        Me.New(True)
    End Sub
    ''' <summary>
    ''' With False, no Initialize call is made, so the fields keep their language defaults (Nothing,
    ''' 0, False) until something else fills them.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub
    Public Sub New(ByVal value As cGraphAxis)
        ' The base receives False here too; this constructor does its own setup through the next
        ' three calls instead.
        MyBase.New(False)
        ' Fields are copied first so that SetContainers can re-assign the freshly cloned children.
        ' CommonToUpdate runs last, once the state is complete.
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
    ''' <summary>
    ''' Returns a deep copy: label, font and secondary axis are new objects, and the remaining
    ''' fields are values.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Return New cGraphAxis(Me)
    End Function

    ''' <summary> only to be used by the public New sub and by cloning </summary>
    ''' <param name="value">value to Clone and use to initialize Me</param>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' The base class copies its own state before this class copies its fields.
        MyBase.InitializeMeFrom(value)

        Dim DoInitialize As Boolean = True
        If (value IsNot Nothing) Then
            ' If value is Nothing or not a cGraphAxis, TryCast gives Nothing and the defaults
            ' below are used instead.
            Dim mc As cGraphAxis = TryCast(value, cGraphAxis)
            If (mc Is Nothing) = False Then
                DoInitialize = False
                'set up private fields
                m_Label = mc.m_Label
                ' Cloning the label keeps edits on the copy from changing the original's label.
                If (m_Label Is Nothing) = False Then m_Label = New cGraphLabel(m_Label)
                m_AxisScaleFont = mc.m_AxisScaleFont
                ' Font implements ICloneable, so Clone gives an independent Font that must be cast
                ' back from Object.
                If (m_AxisScaleFont Is Nothing) = False Then m_AxisScaleFont = CType(m_AxisScaleFont.Clone, Font)
                ' Color is a structure, so this assignment copies the value.
                m_AxisScaleTextColor = mc.m_AxisScaleTextColor
                m_SecondaryAxis = mc.m_SecondaryAxis
                If (m_SecondaryAxis Is Nothing) = False Then m_SecondaryAxis = New cGraphSecondaryAxis(m_SecondaryAxis)
                m_AxisType = mc.m_AxisType
                m_Min = mc.m_Min
                m_Max = mc.m_Max
                m_ZoomMin = mc.m_ZoomMin
                m_ZoomMax = mc.m_ZoomMax
                m_Visible = mc.m_Visible
                m_GridVisible = mc.m_GridVisible
                m_TicLength = mc.m_TicLength
                m_NumberIncrementsDesired = mc.m_NumberIncrementsDesired
                m_UnitsTypeForLabels = mc.m_UnitsTypeForLabels
            End If
        End If
        ' Defaults for a new axis: linear scale, zero range, visible scale and grid, 5-pixel tics,
        ' 10 desired increments.
        If (DoInitialize) Then
            'set up private fields
            m_Label = New cGraphLabel
            m_AxisScaleFont = New Font("Arial", 8)
            m_AxisScaleTextColor = Color.Black
            ' Unlike m_Label above, the secondary axis is set through its property, so
            ' AssignProperty runs on it during initialization.
            SecondaryAxis = New cGraphSecondaryAxis
            m_AxisType = eAxisType.Linear
            m_Min = 0
            m_Max = 0
            m_ZoomMin = 0
            m_ZoomMax = 0
            m_Visible = True
            m_GridVisible = True
            m_TicLength = 5
            m_NumberIncrementsDesired = 10
            m_UnitsTypeForLabels = cDisplayUnit.eType.UnitlessDouble
        End If
    End Sub
    ''' <summary>
    ''' Passes each owned child back through its setter so AssignProperty is applied to the object
    ''' currently held. The copy constructor calls this after InitializeMeFrom.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
        Label = m_Label
        SecondaryAxis = m_SecondaryAxis
    End Sub
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
    ''' <summary> Contains the values that specify the axis label font, location and color values </summary>
    <ComponentModel.Browsable(True), cDisplayName("Label"), cCategory(CategoryAxis), _
       cDescription("Sets axis label properties")> _
    Public Property Label() As cGraphLabel
        Get
            Return m_Label
        End Get
        Set(ByVal Value As cGraphLabel)
            ' Child model objects go through AssignProperty, while the scalar properties of this
            ' class assign their fields directly.
            AssignProperty(m_Label, Value)
        End Set
    End Property
    ''' <summary>
    ''' Per the ComponentModel ShouldSerialize convention, returning False means the designer never
    ''' writes this property to code. Saving relies on WriteSelf instead. The same holds for each
    ''' ShouldSerialize function below.
    ''' </summary>
    Private Function ShouldSerializeLabel() As Boolean
        Return False
    End Function

    ''' <summary> Contains the values that specify the axis scale data font  </summary>
    <cDescription("Sets axis scale data font properties"), ComponentModel.Browsable(True), cCategory(CategoryAxis), _
       cDisplayName("Axis Scale Data Font"), cUnit(cDisplayUnit.eType.Text)> _
    Public Property AxisScaleFont() As Font
        Get
            Return m_AxisScaleFont
        End Get
        Set(ByVal Value As Font)
            ' Stores the caller's Font reference without cloning it, so the caller and this axis
            ' share the object until the next clone.
            m_AxisScaleFont = Value
        End Set
    End Property
    Private Function ShouldSerializeAxisScaleFont() As Boolean
        Return False
    End Function

    ''' <summary> Contains the axis scale data text color  </summary>
    <cDisplayName("Axis Scale Data Color"), cDescription("Sets axis scale data text color"), ComponentModel.Browsable(True), cCategory(CategoryAxis), _
       cUnit(cDisplayUnit.eType.Text)> _
    Public Property AxisScaleTextColor() As Color
        Get
            Return m_AxisScaleTextColor
        End Get
        Set(ByVal Value As Color)
            m_AxisScaleTextColor = Value
        End Set
    End Property
    Private Function ShouldSerializeAxisScaleTextColor() As Boolean
        Return False
    End Function

    ''' <summary> Contains the values that specify the secondary axis  </summary>
    <cCategory(CategoryAxis), ComponentModel.Browsable(True), cDescription("Sets secondary horizontal axis properties"), cDisplayName("Secondary Axis")> _
    Public Property SecondaryAxis() As cGraphSecondaryAxis
        Get
            Return m_SecondaryAxis
        End Get
        Set(ByVal Value As cGraphSecondaryAxis)
            AssignProperty(m_SecondaryAxis, Value)
        End Set
    End Property
    Private Function ShouldSerializeSecondaryAxis() As Boolean
        Return False
    End Function

    ''' <summary> Linear or Log  </summary>
    <ComponentModel.Browsable(True), cDescription("Sets the axis type to Linear or Log"), cDisplayName("Axis Type"), _
       cUnit(cDisplayUnit.eType.Text), cCategory(CategoryAxis)> _
    Public Property AxisType() As cGraphAxis.eAxisType
        Get
            Return m_AxisType
        End Get
        Set(ByVal Value As cGraphAxis.eAxisType)
            m_AxisType = Value
        End Set
    End Property
    Private Function ShouldSerializeAxisType() As Boolean
        Return False
    End Function

    ''' <summary> Minimum value of axis  </summary>
    <cDisplayName("Minimum Axis Value"), cCategory(CategoryAxis), cUnit(cDisplayUnit.eType.UnitlessDouble), System.ComponentModel.TypeConverter(GetType(cGlobalConverter)), cDescription("Sets the minimum value displayed on the axis"), ComponentModel.Browsable(True), ComponentModel.Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Min() As Double
        Get
            Return m_Min
        End Get
        Set(ByVal Value As Double)
            m_Min = Value
        End Set
    End Property
    Private Function ShouldSerializeMin() As Boolean
        Return False
    End Function

    ''' <summary> Maximum value of axis  </summary>
    <cUnit(cDisplayUnit.eType.UnitlessDouble), cDisplayName("Maximum Axis Value"), ComponentModel.Browsable(True), cDescription("Sets the maximum value displayed on the axis"), cCategory(CategoryAxis), System.ComponentModel.TypeConverter(GetType(cGlobalConverter)), ComponentModel.Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Max() As Double
        Get
            Return m_Max
        End Get
        Set(ByVal Value As Double)
            m_Max = Value
        End Set
    End Property
    Private Function ShouldSerializeMax() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Friend and hidden from the grid, so it can be set only from inside the assembly. It still
    ''' round-trips through WriteSelf and ReadSelf.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Friend Property ZoomMin() As Double
        Get
            Return m_ZoomMin
        End Get
        Set(ByVal Value As Double)
            m_ZoomMin = Value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Friend Property ZoomMax() As Double
        Get
            Return m_ZoomMax
        End Get
        Set(ByVal Value As Double)
            m_ZoomMax = Value
        End Set
    End Property

    ''' <summary> Determines whether or not the axis data is displayed as part the graph  </summary>
    <cDescription("Sets axis scale data visibility"), ComponentModel.Browsable(True), cUnit(cDisplayUnit.eType.TextYesNo), cCategory(CategoryAxis), _
       cDisplayName("Axis Scale Data Visible"), ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))> _
    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal Value As Boolean)
            m_Visible = Value
        End Set
    End Property
    Private Function ShouldSerializeVisible() As Boolean
        Return False
    End Function

    ''' <summary> Determines whether or not to plot Grid Lines for associated plot axis  </summary>
    <cDescription("Sets the the visibility of the axis grid lines"), ComponentModel.Browsable(True), cDisplayName("Grid Lines Visible"), cUnit(cDisplayUnit.eType.TextYesNo), cCategory(CategoryAxis), _
       System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))> _
    Public Property GridVisible() As Boolean
        Get
            Return m_GridVisible
        End Get
        Set(ByVal Value As Boolean)
            m_GridVisible = Value
        End Set
    End Property
    Private Function ShouldSerializeGridVisible() As Boolean
        Return False
    End Function

    ''' <summary> Determines the length of the axis tic marks in pixels  </summary>
    <cCategory(CategoryAxis), cDescription("Sets the axis tic length in pixels"), System.ComponentModel.TypeConverter(GetType(cGlobalConverter)), ComponentModel.Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)), cDisplayName("Tic Length"), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0), _
       ComponentModel.Browsable(True)> _
    Public Property TicLength() As Integer
        Get
            ' The cUnit attribute marks 0 as the lowest allowed value, but this setter itself
            ' accepts any Integer, including negatives.
            Return m_TicLength
        End Get
        Set(ByVal Value As Integer)
            m_TicLength = Value
        End Set
    End Property
    Private Function ShouldSerializeTicLength() As Boolean
        Return False
    End Function

    ''' <summary> Determines the number of increments to use when the axis type is 
    ''' Linear.  The program will internally reduce this if the
    ''' spacing is too tight.</summary>
    <ComponentModel.Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       cCategory(CategoryAxis), cDescription("Sets the number of axis increments desired when the axis type is Linear.  The program will internally reduce this if the spacing is too tight."), ComponentModel.Browsable(True), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0), cDisplayName("Number Tic Increments Desired"), _
       System.ComponentModel.TypeConverter(GetType(cGlobalConverter))> _
    Public Property NumberIncrementsDesired() As Integer
        Get
            Return m_NumberIncrementsDesired
        End Get
        Set(ByVal Value As Integer)
            ' The cUnit attribute requires a value above 0, but the setter does not check this, so
            ' 0 or negative values can still be stored in code.
            m_NumberIncrementsDesired = Value
        End Set
    End Property
    Private Function ShouldSerializeNumberIncrementsDesired() As Boolean
        Return False
    End Function

    ''' <summary> Units type used for the axis labels </summary>
    <cCategory("General"), cDescription("Sets the units type for labels"), ComponentModel.Browsable(True), cDisplayName("Units Type For Labels")> _
    Public Property UnitsTypeForLabels() As cDisplayUnit.eType
        Get
            Return m_UnitsTypeForLabels
        End Get
        Set(ByVal Value As cDisplayUnit.eType)
            m_UnitsTypeForLabels = Value
        End Set
    End Property
    Private Function ShouldSerializeUnitsTypeForLabels() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Reads the object's property values using the specified stream.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        ' A missing stream is reported as a NullPointer cException before anything is read.
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        Dim nClassVersion As Int32
        Dim key As Int32

        With stream
            .ReadStart()
            ' The version must be read before any field because it decides how the remaining
            ' fields are laid out.
            .Read("s_ClassVersion", nClassVersion)

            ' A stream from a newer class version is rejected before any field is read, so no
            ' partial state is loaded.
            If nClassVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)

            If (nClassVersion = 1) Then
                MyBase.ReadSelf(stream)
                ' The read order must exactly match the write order in WriteSelf: base, label,
                ' font, color, secondary axis, type, min, max, zoom min, zoom max, visible, grid,
                ' tic length, increments, units.
                .Read(Of cGraphLabel)("m_Label", m_Label)
                .Read("m_AxisScaleFont", m_AxisScaleFont)
                .Read("m_AxisScaleTextColor", m_AxisScaleTextColor)
                .Read(Of cGraphSecondaryAxis)("m_SecondaryAxis", m_SecondaryAxis)
                ' Enums are read through the Int32 key and cast back. A stored 2, for example,
                ' gives eAxisType.Log. CType does not check that the number is a defined member.
                .Read("m_AxisType", key)
                m_AxisType = CType(key, eAxisType)
                .Read("m_Min", m_Min)
                .Read("m_Max", m_Max)
                .Read("m_ZoomMin", m_ZoomMin)
                .Read("m_ZoomMax", m_ZoomMax)
                .Read("m_Visible", m_Visible)
                .Read("m_GridVisible", m_GridVisible)
                .Read("m_TicLength", m_TicLength)
                .Read("m_NumberIncrementsDesired", m_NumberIncrementsDesired)
                ' The key variable is reused for the second enum field. It is safe because each
                ' read overwrites it before the cast.
                .Read("m_UnitsTypeForLabels", key)
                m_UnitsTypeForLabels = CType(key, cDisplayUnit.eType)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the object's property values to a stream
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        With stream
            ' The full type name opens the block. ReadSelf's ReadStart does not check it in this
            ' code.
            .WriteStart(Me.GetType.ToString)
            ' Written before the base data so that ReadSelf can validate the version first.
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write("m_Label", m_Label)
            .Write("m_AxisScaleFont", m_AxisScaleFont)
            .Write("m_AxisScaleTextColor", m_AxisScaleTextColor)
            .Write("m_SecondaryAxis", m_SecondaryAxis)
            ' The enum is written as an Int32, so Linear is stored as 1 and Log as 2.
            .Write("m_AxisType", CType(m_AxisType, Int32))
            .Write("m_Min", m_Min)
            .Write("m_Max", m_Max)
            .Write("m_ZoomMin", m_ZoomMin)
            .Write("m_ZoomMax", m_ZoomMax)
            .Write("m_Visible", m_Visible)
            .Write("m_GridVisible", m_GridVisible)
            .Write("m_TicLength", m_TicLength)
            .Write("m_NumberIncrementsDesired", m_NumberIncrementsDesired)
            ' Last field written. Any field added later has to go after it here and after the
            ' matching read in ReadSelf, under a new version.
            .Write("m_UnitsTypeForLabels", CType(m_UnitsTypeForLabels, Int32))
            .WriteEnd()
        End With
    End Sub
    ''' <summary>
    ''' Returns an empty string. When a context is present, the text the grid shows for an axis
    ''' comes from PropertyNameSorter.ConvertTo.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function
    ''' <summary>
    ''' Linear starts at 1, so a stored 0 casts to a value that matches no named member.
    ''' </summary>
    Enum eAxisType
        Linear = 1
        Log
    End Enum

#Region " Local Classes "

#Region " CodeDomSerializers "
    ''' <summary>
    ''' Lets a grid user type plain text for a label. The text is written into the existing label
    ''' object rather than a new one.
    ''' </summary>
    Friend Class LabelConverter
        Inherits ComponentModel.ExpandableObjectConverter
        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(System.String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf (value) Is String Then
                If context Is Nothing Then Return value

                Dim Str As String = CType(value, String)
                ' The new cGraph and cGraphLabel made here are replaced straight away: the TryCast
                ' result overwrites axi. lb keeps the fresh label only while neither cast below
                ' succeeds.
                Dim axi As cGraph = New cGraph
                Dim lb As cGraphLabel = New cGraphLabel
                ' If the grid is editing a cGraph, the text goes to its Title. If it is editing a
                ' cGraphAxis, the text goes to its Label.
                axi = TryCast(context.Instance, cGraph)
                If (axi Is Nothing) = False Then
                    lb = axi.Title
                Else
                    Dim axis As New cGraphAxis
                    axis = TryCast(context.Instance, cGraphAxis)
                    If (axis Is Nothing) = False Then
                        lb = axis.Label
                    End If
                End If
                ' The same label object is returned after its Text is changed, so the edit is
                ' applied in place.
                If (lb Is Nothing) = False Then
                    lb.Text = Str
                    Return lb
                End If
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' Without a context the value is returned as is. Otherwise the label's Text is
            ' returned whatever destinationType was asked for.
            If (context Is Nothing) Then Return value
            Dim CTSize As cGraphLabel = CType(value, cGraphLabel)
            Return CTSize.Text
        End Function
        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            ' Only cGraphLabel is reported as a target here. Other types are left to the base
            ' converter.
            If destinationType Is GetType(cGraphLabel) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
    End Class
#End Region '"CodeDomSerializers"

    ''' <summary>
    ''' Serves as this class's TypeConverter. SortOrder sets the order of properties in the grid,
    ''' and ZoomMin and ZoomMax are not listed. Lambdas are used in place of literal strings so
    ''' renaming a property keeps it in the list.
    ''' </summary>
    Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
        Public Sub New()
            With Me
                ' The grid order is: type, label, units, scale visibility, grid lines, max before
                ' min, font, color, increments, tic length, and secondary axis last.
                .SortOrder = New String() _
                    {.GetPropertyName(Of cGraphAxis, eAxisType)(Function(obj) obj.AxisType), _
                     .GetPropertyName(Of cGraphAxis, cGraphLabel)(Function(obj) obj.Label), _
                     .GetPropertyName(Of cGraphAxis, cDisplayUnit.eType)(Function(obj) obj.UnitsTypeForLabels), _
                     .GetPropertyName(Of cGraphAxis, Boolean)(Function(obj) obj.Visible), _
                     .GetPropertyName(Of cGraphAxis, Boolean)(Function(obj) obj.GridVisible), _
                     .GetPropertyName(Of cGraphAxis, Double)(Function(obj) obj.Max), _
                     .GetPropertyName(Of cGraphAxis, Double)(Function(obj) obj.Min), _
                     .GetPropertyName(Of cGraphAxis, Font)(Function(obj) obj.AxisScaleFont), _
                     .GetPropertyName(Of cGraphAxis, Color)(Function(obj) obj.AxisScaleTextColor), _
                     .GetPropertyName(Of cGraphAxis, Int32)(Function(obj) obj.NumberIncrementsDesired), _
                     .GetPropertyName(Of cGraphAxis, Int32)(Function(obj) obj.TicLength), _
                     .GetPropertyName(Of cGraphAxis, cGraphSecondaryAxis)(Function(obj) obj.SecondaryAxis)}
            End With
        End Sub
        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(System.String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf (value) Is String Then
                If context Is Nothing Then Return value

                Dim Str As String = CType(value, String)
                ' The new cGraph made here is replaced by the TryCast result below. ax starts as
                ' Nothing, so a failed lookup falls through to the base converter.
                Dim gr As New cGraph
                Dim ax As cGraphAxis = Nothing
                gr = TryCast(context.Instance, cGraph)
                If (gr Is Nothing) = False Then
                    ' The property being edited decides which axis gets the text. For example,
                    ' typing "Time" on the XAxis row sets gr.XAxis.Label.Text to "Time" and
                    ' returns that same axis. Other property names leave ax as Nothing.
                    Select Case context.PropertyDescriptor.Name
                        Case "XAxis"
                            ax = gr.XAxis
                        Case "YAxis"
                            ax = gr.YAxis
                    End Select
                End If
                If (ax Is Nothing) = False Then
                    ax.Label.Text = Str
                    Return ax
                End If
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' With a context, the axis is shown by its label text, which is the text ConvertFrom
            ' writes.
            If (context Is Nothing) Then Return value
            Dim CTSize As cGraphAxis = CType(value, cGraphAxis)
            Return CTSize.Label.Text
        End Function
        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            ' Only cGraphAxis is reported as a target. Other types are left to the base converter.
            If destinationType Is GetType(cGraphAxis) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
    End Class
    ''' <summary>
    ''' Provides the description for this property
    ''' </summary>
    ''' <remarks>used by the property grid</remarks>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        ''' <summary>
        ''' Returning cGraphAxis ties description lookups done through this attribute to this class.
        ''' The other nested attribute classes below override MyType the same way.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAxis)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Provides the category for this property
    ''' </summary>
    ''' <remarks>used by the property grid</remarks>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        ''' <summary>
        ''' Used for the cCategory attributes on this class's properties, which all pass
        ''' CategoryAxis except UnitsTypeForLabels, which uses "General".
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAxis)
            End Get
        End Property
    End Class
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        ''' <summary>
        ''' Resolves the cDisplayName text on this class's properties against cGraphAxis.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAxis)
            End Get
        End Property
    End Class
    ''' <summary>used to specify how this property should be treated in Tables</summary>
    ''' <remarks></remarks>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        ''' <summary>
        ''' RepeatFieldAtTableBreaks is optional and defaults to False. All three values go to the
        ''' base unchanged.
        ''' </summary>
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAxis)
            End Get
        End Property
    End Class

#End Region

End Class
