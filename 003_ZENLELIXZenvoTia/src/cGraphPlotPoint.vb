#Region "Option, Import ..."

Option Strict On
Option Explicit On
Option Infer Off

#End Region

''' <summary>
''' Holds data for a cartesian point in a cGraph 
''' </summary>
''' <remarks></remarks>
''' <summary>
''' A single X/Y pair. Its only saved fields are X and Y, which come after the base data.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Class cGraphPlotPoint
    Inherits cModelBase

#Region "cGraphPlotPoint Fields"

    ''' <summary>
    ''' Written before the base data. ReadSelf accepts only this number.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' The horizontal axis coordinate of this point
    ''' </summary>
    ''' <remarks></remarks>
    Private m_X As Double
    ''' <summary>
    ''' The vertical axis coordinate of this point
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Y As Double

#End Region

#Region "cGraphPlotPoint Constructors"

    ''' <summary>
    ''' Constructor for cGraphPlotPoint
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Constructor for cGraphPlotPoint
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' The base is always built with False. Initialize runs only when DoInitialize is True.
        MyBase.New(False)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Copy Constructor for cGraphPlotPoint
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal value As cGraphPlotPoint)
        MyBase.New(False)

        ' A Nothing argument sets X and Y to 0.0. CommonToUpdate runs only after the values and
        ' containers are in place.
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Clone this cGraphPlotPoint
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As cModelBase
        Return New cGraphPlotPoint(Me)
    End Function

    ''' <summary>
    ''' Initialize from another cGraphPlotPoint
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim DoDefault As Boolean = True

        ' Anything that is not a cGraphPlotPoint, including Nothing, falls through to the 0.0
        ' defaults.
        If (value IsNot Nothing) Then
            Dim typedvalue As cGraphPlotPoint

            typedvalue = TryCast(value, cGraphPlotPoint)
            If (typedvalue IsNot Nothing) Then
                'do not default if all is well
                DoDefault = False

                m_X = typedvalue.m_X
                m_Y = typedvalue.m_Y
            End If
        End If

        If DoDefault Then
            m_X = 0.0
            m_Y = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Set the container for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    ''' <summary>
    ''' Fill the required item collections for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region

#Region "cGraphPlotPoint Properties"

    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cGlobalConverter)), System.ComponentModel.Editor( _
        GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0.0)>
    <cGraphPlotPoint.cDisplayName("X")>
    <cGraphPlotPoint.cCategory("General")>
    <cGraphPlotPoint.cDescription("Horizontal axis coordinate")>
    Public Property X() As Double
        Get
            Return m_X
        End Get
        Set(ByVal value As Double)
            m_X = value
        End Set
    End Property
    ''' <summary>
    ''' Returning False means the grid never shows X as changed from a default, so it is not drawn
    ''' in bold. The same applies to Y below.
    ''' </summary>
    Private Function ShouldSerializeX() As Boolean
        Return False
    End Function

    <System.ComponentModel.Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cGlobalConverter))>
    <cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0.0)>
    <cGraphPlotPoint.cDisplayName("Y")>
    <cGraphPlotPoint.cCategory("General")>
    <cGraphPlotPoint.cDescription("Vertical axis coordinate")>
    Public Property Y() As Double
        Get
            Return m_Y
        End Get
        Set(ByVal value As Double)
            m_Y = value
        End Set
    End Property
    Private Function ShouldSerializeY() As Boolean
        Return False
    End Function

#End Region

#Region "cGraphPlotPoint Read\Write"

    ''' <summary>
    ''' Reads the data for a cModelBase from a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim thisVersion As Integer

        With stream
            .ReadStart()
            .Read("s_ClassVersion", thisVersion)
            ' Both newer and older versions throw, so version 1 is the only layout that loads.
            If thisVersion > s_ClassVersion Then
                'this version of cis is trying to read a file from a more future rev
                Throw New cException(cException.eType.UnknownVersion)
            End If

            If thisVersion = s_ClassVersion Then
                ' The base data sits between the version number and X/Y. Reads must keep the
                ' WriteSelf order.
                MyBase.ReadSelf(stream)

                .Read("m_X", m_X)
                .Read("m_Y", m_Y)

            ElseIf thisVersion < s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the data for a cModelBase to a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        Else

            With stream
                ' The block is tagged with the runtime type name, so a subclass writes its own
                ' name here.
                .WriteStart(Me.GetType.ToString)
                .Write("s_ClassVersion", s_ClassVersion)
                Call MyBase.WriteSelf(stream)

                .Write("m_X", m_X)
                .Write("m_Y", m_Y)

                .WriteEnd()
            End With
        End If
    End Sub

#End Region

#Region "cGraphPlotPoint Functions"

    ''' <summary>
    ''' Returns a description of this cGraphPlotPoint
    ''' </summary>
    ''' <returns>String containing a description of this cGraphPlotPoint</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Joins the X= and Y= parts with a semicolon and two spaces. Both values use the
        ' unitless-double display format with no unit conversion.
        Return "X=" & cDisplayUnit.GetDisplayValueWithNoConversion(Me.X, cDisplayUnit.eType.UnitlessDouble) & _
            ";" & Space(2) & "Y=" & cDisplayUnit.GetDisplayValueWithNoConversion(Me.Y, cDisplayUnit.eType.UnitlessDouble)
    End Function

#End Region

#Region "Custom Property Attribute Types"

    ''' <summary>
    ''' Each nested attribute type returns cGraphPlotPoint from MyType. This is how
    ''' cGraphPlotPoint.cDisplayName and the other attributes on X and Y are tied to this class.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotPoint)
            End Get
        End Property

    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotPoint)
            End Get
        End Property

    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotPoint)
            End Get
        End Property

    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String,
                       ByVal ShowField As Boolean,
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotPoint)
            End Get
        End Property

    End Class

#End Region

End Class
