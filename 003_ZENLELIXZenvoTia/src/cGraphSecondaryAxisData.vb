' Represents one entry on a secondary axis: a position measured on the primary axis and the text
' shown there. It follows the same model-object pattern as the axis that owns it. Construction
' either runs Initialize or copies another entry through InitializeMeFrom, and WriteSelf and
' ReadSelf handle the version, the base data and both fields in one fixed order. ToString returns
' the text, so the entry shows its label wherever it is displayed as a string.
Imports System.ComponentModel


''' <summary>
''' Expandable in the property grid, so AxisValue and TextValue can be edited as child rows.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class cGraphSecondaryAxisData
    Inherits cModelBase
    '  This class defines all of the information necessary to plot the graphs

#Region " Class Variables and Constants "

    ''' <summary>
    ''' Stream format version; ReadSelf accepts only this exact number.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' Position on the primary axis at which TextValue is placed, in primary-axis units.
    ''' </summary>
    Private m_AxisValue As Double
    Private m_TextValue As String

#End Region ' Class Variables and Constants

#Region " Class Interface Descriptor Classes "


#Region "Class Interface Descriptor Classes"

    ''' <summary>
    ''' Local attribute classes, so the short attribute names on this class's properties resolve
    ''' here and report cGraphSecondaryAxisData through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphSecondaryAxisData)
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
                Return GetType(cGraphSecondaryAxisData)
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
                Return GetType(cGraphSecondaryAxisData)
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
                Return GetType(cGraphSecondaryAxisData)
            End Get
        End Property

    End Class
#End Region


#End Region ' Class Interface Descriptor Classes

#Region " Class Constructor "

    ''' <summary>
    ''' The parameterless form always runs Initialize; New(False) skips it.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone; it copies both values from value, or sets defaults when
    ''' value is Nothing.
    ''' </summary>
    Public Sub New(ByVal value As cGraphSecondaryAxisData)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cGraphSecondaryAxisData(Me)
    End Function

#End Region ' Class Constructor

#Region " Class Initialize "

    ''' <summary>
    ''' Copies AxisValue and TextValue from another entry, or resets them to 0 and an empty text
    ''' when Value is Nothing or of another type. The fields are a Double and an immutable String,
    ''' so plain assignment gives an independent copy.
    ''' </summary>
    Protected Overloads Overrides Sub InitializeMeFrom(ByVal Value As cModelBase)

        Dim bDefault As Boolean = True

        ' Base fields are copied before this type's own.
        MyBase.InitializeMeFrom(Value)
        If Value IsNot Nothing Then
            Dim LocalValue As cGraphSecondaryAxisData = TryCast(Value, cGraphSecondaryAxisData)
            If LocalValue IsNot Nothing Then
                bDefault = False
                m_AxisValue = LocalValue.m_AxisValue
                m_TextValue = LocalValue.m_TextValue
            End If
        End If

        If bDefault Then
            m_AxisValue = 0
            m_TextValue = ""
        End If

    End Sub

#End Region

#Region " Set Containers "

    ''' <summary>
    ''' This type has only a Double and a String, with no child objects to attach, so only the base
    ''' work runs.
    ''' </summary>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

#End Region

#Region " Required Items "
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region

#Region " Class Interface Properties "
    '*****************************************************************************
    '  Primary axis value at which the secondary axis text is located
    '*****************************************************************************

    <TypeConverter(GetType(cGlobalConverter)), cCategory("General"), cDisplayName("Axis Value"), cDescription("Primary axis value at which the secondary axis text is located"), cUnit(cDisplayUnit.eType.UnitlessDouble), Browsable(True), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property AxisValue() As Double
        Get
            Dim Result As Double
            Result = Me.m_AxisValue
            Return Result
        End Get
        Set(ByVal value As Double)
            Me.m_AxisValue = value
        End Set
    End Property


    '*****************************************************************************
    '  This property allows the user to set the secondary axis text
    '*****************************************************************************
    <cCategory("General"), cDisplayName("Text"), cDescription("Text shown on the secondary axis"), cUnit(cDisplayUnit.eType.Text), Browsable(True)> Public Property TextValue() As String
        Get
            Dim Result As String
            Result = Me.m_TextValue
            Return Result
        End Get
        Set(ByVal value As String)
            Me.m_TextValue = value
        End Set
    End Property


#End Region ' Class Interface Properties

#Region " Stream Functions "
    ''' <summary>
    ''' Mirrors WriteSelf: version, base data, AxisValue, TextValue. Any version other than
    ''' s_ClassVersion throws UnknownVersion: higher ones through the early check and lower ones
    ''' through the Else branch.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        Dim localClassVersion As Integer
        Dim pStream As ZENLELIX.ZenvoTia.IStreamRead
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        pStream = stream

        With pStream
            .ReadStart()
            .Read("s_ClassVersion", localClassVersion)
            If localClassVersion > cGraphSecondaryAxisData.s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
            If localClassVersion = cGraphSecondaryAxisData.s_ClassVersion Then
                MyBase.ReadSelf(stream)
                .Read("m_AxisValue", m_AxisValue)
                .Read("m_TextValue", m_TextValue)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the type name, the version, the base data and the two fields; the names and their
    ''' order must match ReadSelf.
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        Dim pStream As ZENLELIX.ZenvoTia.IStreamWrite

        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        pStream = stream
        With pStream
            Call .WriteStart(Me.GetType.ToString())
            Call .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            Call .Write("m_AxisValue", m_AxisValue)
            Call .Write("m_TextValue", m_TextValue)
            .WriteEnd()
        End With
    End Sub

#End Region ' Stream Functions

    ''' <summary>
    ''' Returns the label text, so each entry is listed by what it shows on the axis; a TextValue
    ''' set to Nothing passes through as Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return m_TextValue

    End Function

End Class
