' Holds the display settings for a graph's secondary axis: a label, the font and colour of the
' scale text, a collection of primary-axis positions paired with text, visibility, whether it
' stands in for the primary axis, tic length and mouse tolerance. Objects are built either by
' Initialize or as deep copies of another axis through InitializeMeFrom. In the copy path,
' SetContainers then pushes the two child objects back through their property setters. Persistence
' is symmetric: WriteSelf emits a version number, then the base data, then each field, and
' ReadSelf must consume them in that same order. AddAxisData appends a default item to the axis
' data collection.
Imports System.ComponentModel

''' <summary>
''' ExpandableObjectConverter lets the property grid open this object as a node whose child
''' properties are edited in place, and the text on the collapsed row comes from ToString.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class cGraphSecondaryAxis
    Inherits cModelBase

    '  This class defines all of the information necessary to plot the graphs
#Region "Class Variables and Constants"

    ''' <summary>
    ''' Stream format version, written ahead of the fields; ReadSelf throws for any other number,
    ''' whether higher or lower.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    Private m_Label As cGraphLabel
    ''' <summary>
    ''' Font for the scale text; copying an axis clones it, while the AxisScaleFont setter keeps the
    ''' caller's instance as given.
    ''' </summary>
    Private m_AxisScaleFont As System.Drawing.Font
    Private m_AxisScaleTextColor As System.Drawing.Color
    ''' <summary>
    ''' Pairs of primary-axis value and text; copying an axis builds a new collection through the
    ''' collection's copy constructor.
    ''' </summary>
    Private m_AxisData As cGraphSecondaryAxisDataCollection
    Private m_Visible As Boolean
    Private m_ReplacesPrimaryAxis As Boolean
    ''' <summary>
    ''' Tic length in pixels, per the property description; the default is 5.
    ''' </summary>
    Private m_TicLength As Integer
    ''' <summary>
    ''' Distance in axis units within which the mouse counts as over an axis item, per the property
    ''' description; the default is 0.
    ''' </summary>
    Private m_MouseTolerance As Double

#End Region ' Class Variables and Constants


#Region " Class Interface Descriptor Classes"


#Region "Class Interface Descriptor Classes"

    ''' <summary>
    ''' These nested attribute classes make the short names cDescription, cCategory, cDisplayName
    ''' and cUserTable used on this class's properties resolve to them. Each one only forwards its
    ''' argument to its base and reports cGraphSecondaryAxis through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphSecondaryAxis)
            End Get
        End Property

    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphSecondaryAxis)
            End Get
        End Property

    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphSecondaryAxis)
            End Get
        End Property

    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphSecondaryAxis)
            End Get
        End Property

    End Class
#End Region


#End Region ' Class Interface Descriptor Classes

#Region " Class Constructor "


    ''' <summary>
    ''' The parameterless form always runs Initialize; New(False) skips it and leaves the fields at
    ''' their language defaults until something else sets them.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone: deep-copies value's fields, then runs SetContainers and
    ''' CommonToUpdate on the result. If value is Nothing, this type's InitializeMeFrom falls back
    ''' to its defaults.
    ''' </summary>
    Public Sub New(ByVal value As cGraphSecondaryAxis)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cGraphSecondaryAxis(Me)
    End Function

#End Region ' Class Constructor

#Region " Class Initialization "

    ''' <summary>
    ''' Copies another axis into this one, or sets defaults when Value is Nothing or of another
    ''' type. Label and AxisData get new objects built by their copy constructors and the font is
    ''' cloned, so later edits to the copy do not reach the source. The colour is a value type and
    ''' copies directly. If the source's label, font or data collection is Nothing, the same field
    ''' stays Nothing here rather than being defaulted.
    ''' </summary>
    Protected Overloads Overrides Sub InitializeMeFrom(ByVal Value As cModelBase)

        Dim bDefault As Boolean = True

        ' Base fields are copied first, whatever type Value turns out to be.
        MyBase.InitializeMeFrom(Value)
        If Value IsNot Nothing Then
            Dim LocalValue As cGraphSecondaryAxis = TryCast(Value, cGraphSecondaryAxis)
            If LocalValue IsNot Nothing Then
                bDefault = False
                m_Label = LocalValue.m_Label
                If m_Label IsNot Nothing Then m_Label = New cGraphLabel(m_Label)
                m_AxisScaleFont = LocalValue.m_AxisScaleFont
                If m_AxisScaleFont IsNot Nothing Then m_AxisScaleFont = CType(m_AxisScaleFont.Clone, Font)
                m_AxisScaleTextColor = LocalValue.m_AxisScaleTextColor
                m_AxisData = LocalValue.m_AxisData
                If m_AxisData IsNot Nothing Then m_AxisData = New cGraphSecondaryAxisDataCollection(m_AxisData)
                m_Visible = LocalValue.m_Visible
                m_ReplacesPrimaryAxis = LocalValue.m_ReplacesPrimaryAxis
                m_TicLength = LocalValue.m_TicLength
                m_MouseTolerance = LocalValue.m_MouseTolerance
            End If
        End If

        ' Defaults: a new label, 8-point Arial, black text, an empty data collection, hidden,
        ' primary axis kept, 5-pixel tics and zero mouse tolerance.
        If bDefault Then
            m_Label = New cGraphLabel
            m_AxisScaleFont = New System.Drawing.Font("Arial", 8)
            m_AxisScaleTextColor = System.Drawing.Color.Black
            m_AxisData = New cGraphSecondaryAxisDataCollection
            m_Visible = False
            m_ReplacesPrimaryAxis = False
            m_TicLength = 5
            m_MouseTolerance = 0
        End If

    End Sub

#End Region

#Region " Class Set Containers "

    ''' <summary>
    ''' Sends the current label and data collection back through their property setters, so
    ''' AssignProperty is applied to objects that InitializeMeFrom wrote straight into the fields;
    ''' the copy constructor calls this right after InitializeMeFrom.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()

        Me.Label = m_Label
        Me.AxisData = m_AxisData

    End Sub

#End Region

#Region " Class Required Items "
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region


#Region " Class Interface Properties "


    '*****************************************************************************
    '  This property allows the user to set the secondary axis label properties
    '*****************************************************************************
    <cDescription("Sets secondary axis label properties"), Browsable(True), cDisplayName("Label"), cCategory("Default")>
    Public Property Label() As cGraphLabel
        Get
            Dim Result As cGraphLabel
            Result = Me.m_Label
            Return Result
        End Get
        Set(ByVal value As cGraphLabel)
            ' Goes through AssignProperty instead of writing the field, unlike the simple value
            ' properties below; AxisData does the same.
            Me.AssignProperty(Of cGraphLabel)(Me.m_Label, value)
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis scale data font
    '*****************************************************************************
    <Browsable(True), cDescription("Sets secondary axis scale data font properties"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None), cDisplayName("Axis Scale Data Font"), cCategory("Default")>
    Public Property AxisScaleFont() As System.Drawing.Font
        Get
            Dim Result As System.Drawing.Font
            Result = Me.m_AxisScaleFont
            Return Result
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Stores the caller's Font instance itself; only the copy path clones the font.
            Me.m_AxisScaleFont = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis scale data text color
    '*****************************************************************************
    <cCategory("Default"), cDisplayName("Axis Scale Data Color"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None), cDescription("Sets secondary axis scale data text color"), Browsable(True)>
    Public Property AxisScaleTextColor() As System.Drawing.Color
        Get
            Dim Result As System.Drawing.Color
            Result = Me.m_AxisScaleTextColor
            Return Result
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.m_AxisScaleTextColor = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis data
    '*****************************************************************************
    <cCategory("Default"), Browsable(True), cUnit(cDisplayUnit.eType.Text), cDisplayName("Axis Data"), cDescription("Sets secondary axis data which consists of pairs of primary axis values and text labels")>
    Public Property AxisData() As cGraphSecondaryAxisDataCollection
        Get
            Dim Result As cGraphSecondaryAxisDataCollection
            Result = Me.m_AxisData
            Return Result
        End Get
        Set(value As cGraphSecondaryAxisDataCollection)
            Me.AssignProperty(Of cGraphSecondaryAxisDataCollection)(Me.m_AxisData, value)
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis data visibility
    '*****************************************************************************
    <cDisplayName("Visible"), cCategory("Default"), cDescription("Sets secondary axis scale data visibility"), cUnit(cDisplayUnit.eType.TextYesNo)> _
<Browsable(True), TypeConverter(GetType(cYesNoTypeConverter))> Public Property Visible() As Boolean
        Get
            Dim Result As Boolean
            Result = Me.m_Visible
            Return Result
        End Get
        Set(ByVal value As Boolean)
            Me.m_Visible = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to determine whether to replace the primary axis.
    '*****************************************************************************
    <cDisplayName("Replaces Primary Axis"), cCategory("Default"), cDescription("If True then the secondary axis replaces the primary axis"), cUnit(cDisplayUnit.eType.TextYesNo)> _
<Browsable(True), TypeConverter(GetType(cYesNoTypeConverter))> Public Property ReplacesPrimaryAxis() As Boolean
        Get
            Dim Result As Boolean
            Result = Me.m_ReplacesPrimaryAxis
            Return Result
        End Get
        Set(ByVal value As Boolean)
            Me.m_ReplacesPrimaryAxis = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis tic length
    '*****************************************************************************
    <cDisplayName("Tic Length"), cCategory("Default"), cDescription("Sets the secondary axis tic length in pixels"), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0), Browsable(True)> _
<TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property TicLength() As Integer
        Get
            Dim Result As Integer
            Result = Me.m_TicLength
            Return Result
        End Get
        Set(ByVal value As Integer)
            ' The minimum of 0 is declared by the cUnit attribute for the grid; the setter itself
            ' stores any integer.
            Me.m_TicLength = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis mouse tolerance
    '*****************************************************************************
    <cDisplayName("Mouse Tolerance"), cCategory("Default"), cDescription("Sets the secondary axis mouse tolerance in the axis units.  When moving the mouse over the graph, if it is within this tolerance of a secondary axis item, it will display that item in the coordinates label"), cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0), Browsable(True), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property MouseTolerance() As Double
        Get
            Dim Result As Double
            Result = Me.m_MouseTolerance
            Return Result
        End Get
        Set(ByVal value As Double)
            ' As with TicLength, the non-negative rule is declared only in the attribute, and the
            ' setter stores any Double.
            Me.m_MouseTolerance = value
        End Set
    End Property

#End Region ' Class Interface Properties

#Region " Class Stream Functions "
    ''' <summary>
    ''' Reads the fields written by WriteSelf in the same order: version, base data, then each
    ''' field. Any version above s_ClassVersion and any lower one both throw UnknownVersion, so only
    ''' version 1 data loads. A Nothing stream throws NullPointer before anything is read.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        Dim localClassVersion As Integer
        Dim pStream As ZENLELIX.ZenvoTia.IStreamRead
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        pStream = stream

        With pStream
            .ReadStart()
            .Read("s_ClassVersion", localClassVersion)
            If localClassVersion > cGraphSecondaryAxis.s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
            If localClassVersion = cGraphSecondaryAxis.s_ClassVersion Then
                ' In the stream the base data sits between the version and the fields, so it has
                ' to be read at exactly this point.
                MyBase.ReadSelf(stream)
                .Read("m_Label", m_Label)
                .Read("m_AxisScaleFont", m_AxisScaleFont)
                .Read("m_AxisScaleTextColor", m_AxisScaleTextColor)
                .Read("m_AxisData", m_AxisData)
                .Read("m_Visible", m_Visible)
                .Read("m_ReplacesPrimaryAxis", m_ReplacesPrimaryAxis)
                .Read("m_TicLength", m_TicLength)
                .Read("m_MouseTolerance", m_MouseTolerance)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the type name as the record start, then the version, the base data and each field.
    ''' ReadSelf depends on this exact order and on these names.
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        Dim pStream As ZENLELIX.ZenvoTia.IStreamWrite
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        pStream = stream

        With pStream
            Call .WriteStart(Me.GetType.ToString())
            Call .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            Call .Write("m_Label", m_Label)
            Call .Write("m_AxisScaleFont", m_AxisScaleFont)
            Call .Write("m_AxisScaleTextColor", m_AxisScaleTextColor)
            Call .Write("m_AxisData", m_AxisData)
            Call .Write("m_Visible", m_Visible)
            Call .Write("m_ReplacesPrimaryAxis", m_ReplacesPrimaryAxis)
            Call .Write("m_TicLength", m_TicLength)
            Call .Write("m_MouseTolerance", m_MouseTolerance)

            .WriteEnd()
        End With
    End Sub

#End Region ' Class Stream Functions


#Region "Class Methods"

    ''' <summary>
    ''' Appends a new default data item to AxisData and passes back through n the value that Add
    ''' returns; the result is always True.
    ''' </summary>
    Public Function AddAxisData(ByRef n As Integer) As Boolean

        Dim d As cGraphSecondaryAxisData
        '*****************************************************************************
        '  This function adds an axis data item
        '*****************************************************************************
        d = New cGraphSecondaryAxisData
        n = Me.AxisData.Add(d)
        Return True

    End Function


#End Region ' Class Methods

    ''' <summary>
    ''' Returns no text, so the collapsed row for this object in the property grid shows no summary.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return ""

    End Function


End Class
