' Holds the settings of a graph legend: visibility, header and item fonts and colors, an optional
' fixed width and whether it overlaps the graph. The grid edits these settings through the
' attributed properties. InitializeMeFrom either copies another legend, cloning its fonts, or sets
' the defaults. WriteSelf writes the current version, the base data and every field in a fixed
' order. ReadSelf reads the same sequence back and still loads the older layout without
' HeaderVisible. The nested LegendConverter collapses the legend to a yes/no text tied to Visible
' and writes typed text back into the edited graph's own Legend.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>
''' Defines legend attributes for graph
''' </summary>
<TypeConverter(GetType(cGraphLegend.LegendConverter))>
Public Class cGraphLegend
    Inherits cModelBase

#Region " Class version "
    ''' <summary>
    ''' WriteSelf writes this ahead of the base data. ReadSelf accepts 1 and 2; version 2 added
    ''' HeaderVisible, so a version 1 stream still loads.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 2
#End Region 'Class version

    ''' <summary>
    ''' Every cCategory attribute in this class passes this string, so all legend properties share
    ''' one grid group.
    ''' </summary>
    Private Const CategoryLegend As String = "Legend\0"

#Region " Constructors "
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Passing False skips Initialize, so the fonts stay Nothing until the caller fills them, for
    ''' example through ReadSelf.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' The fields are copied from value first, and then SetContainers and CommonToUpdate run, in
    ''' that order. Clone builds its copy through this constructor.
    ''' </summary>
    Public Sub New(ByVal value As cGraphLegend)
        MyBase.New(False)
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cGraphLegend(Me)
    End Function
#End Region 'Constructors

#Region " Default by command "
    ''' <summary>
    ''' A cGraphLegend source is copied field by field. For Nothing or any other type, the defaults
    ''' apply: a hidden legend with a visible bold Arial 10 header, Arial 8 item text, black for
    ''' both, a computed width with 120 pixels kept ready as the fixed width, and no overlap.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim Initialized As Boolean = True
        If value IsNot Nothing Then
            Dim myType As cGraphLegend = TryCast(value, cGraphLegend)
            If myType IsNot Nothing Then
                Initialized = False
                m_Visible = myType.m_Visible
                ' Each font is first copied by reference and then cloned only when present. A
                ' source without a header or text font therefore yields a copy holding Nothing
                ' there instead of raising an exception, while a present font is never shared
                ' between the two legends.
                m_HeaderFont = myType.m_HeaderFont
                If m_HeaderFont IsNot Nothing Then
                    m_HeaderFont = DirectCast(m_HeaderFont.Clone(), Font)

                End If

                m_HeaderColor = myType.m_HeaderColor
                m_HeaderVisible = myType.m_HeaderVisible
                m_TextFont = myType.m_TextFont
                If m_TextFont IsNot Nothing Then
                    m_TextFont = DirectCast(m_TextFont.Clone(), Font)
                End If
                m_TextColor = myType.m_TextColor
                m_IsFixedWidth = myType.m_IsFixedWidth
                m_FixedWidthInPixels = myType.m_FixedWidthInPixels
                m_IsOverlappingGraph = myType.m_IsOverlappingGraph
            End If
        End If
        If Initialized Then
            m_Visible = False
            m_HeaderFont = New Font("Arial", 10.0F, FontStyle.Bold)
            m_HeaderColor = Color.Black
            m_HeaderVisible = True
            m_TextFont = New Font("Arial", 8.0F)
            m_TextColor = Color.Black
            m_IsFixedWidth = False
            ' This value is kept even while IsFixedWidth is False, so switching to a fixed width
            ' starts from 120 pixels.
            m_FixedWidthInPixels = 120
            m_IsOverlappingGraph = False
        End If
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region 'Default by command

#Region " My class variables "
    Dim m_Visible As Boolean
    Dim m_HeaderFont As Font
    Dim m_HeaderColor As Color
    Dim m_HeaderVisible As Boolean
    Dim m_TextFont As Font
    Dim m_TextColor As Color
    Dim m_IsFixedWidth As Boolean

    ''' <summary>
    ''' The user-specified fixed width of the legend in pixels
    ''' </summary>
    Dim m_FixedWidthInPixels As Integer

#End Region 'My class variables

#Region " Properties "

    <Browsable(True),
    cDescription("Toggles legend visibility"),
    TypeConverter(GetType(cYesNoTypeConverter)),
    cUnit(cDisplayUnit.eType.TextYesNo),
    cDisplayName("Visible"),
    cCategory(CategoryLegend)>
    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
        End Set
    End Property
    ''' <summary>
    ''' A ShouldSerialize method that returns False makes the property grid show the value as
    ''' unchanged (not bold) and stops designers from writing it. Every property here follows this
    ''' pattern, and the stream serialization below does not consult it.
    ''' </summary>
    Private Function ShouldSerializeVisible() As Boolean
        Return False
    End Function

    <cCategory(CategoryLegend),
    cDisplayName("Header Font"),
    Browsable(True),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
    cDescription("Sets legend header text font properties")>
    Public Property HeaderFont As Font
        Get
            Return m_HeaderFont
        End Get
        Set(value As Font)
            m_HeaderFont = value
        End Set
    End Property
    Private Function ShouldSerializeHeaderFont() As Boolean
        Return False
    End Function

    <cCategory(CategoryLegend),
    cDescription("Sets legend header text color"),
    Browsable(True),
    cDisplayName("Header Text Color"),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)>
    Public Property HeaderColor As Color
        Get
            Return m_HeaderColor
        End Get
        Set(value As Color)
            m_HeaderColor = value
        End Set
    End Property
    Private Function ShouldSerializeHeaderColor() As Boolean
        Return False
    End Function

    <Browsable(True),
    cCategory(CategoryLegend),
    cDisplayName("Legend Header Visible"),
    cDescription("Toggles legend header visibility"),
    TypeConverter(GetType(cYesNoTypeConverter)),
    cUnit(cDisplayUnit.eType.TextYesNo)>
    Public Property HeaderVisible As Boolean
        Get
            Return m_HeaderVisible
        End Get
        Set(value As Boolean)
            m_HeaderVisible = value
        End Set
    End Property
    Private Function ShouldSerializeHeaderVisible() As Boolean
        Return False
    End Function

    <Browsable(True),
    cDisplayName("Text Font"),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
    cCategory(CategoryLegend),
    cDescription("Sets legend text font properties")>
    Public Property TextFont As Font
        Get
            Return m_TextFont
        End Get
        Set(value As Font)
            m_TextFont = value
        End Set
    End Property
    Private Function ShouldSerializeTextFont() As Boolean
        Return False
    End Function

    <cDisplayName("Text Color"),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
    cDescription("Sets legend text color"),
    Browsable(True),
    cCategory(CategoryLegend)>
    Public Property TextColor As Color
        Get
            Return m_TextColor
        End Get
        Set(value As Color)
            m_TextColor = value
        End Set
    End Property
    Private Function ShouldSerializeTextColor() As Boolean
        Return False
    End Function

    <Browsable(True),
    TypeConverter(GetType(cYesNoTypeConverter)),
    cUnit(cDisplayUnit.eType.TextYesNo),
    cDisplayName("Legend Is Fixed Width"),
    cDescription("Indicates whether the legend width is a user specified fixed value or is program calculated to fit the legend text."),
    cCategory(CategoryLegend)>
    Public Property IsFixedWidth As Boolean
        Get
            Return m_IsFixedWidth
        End Get
        Set(value As Boolean)
            m_IsFixedWidth = value
        End Set
    End Property
    Private Function ShouldSerializeIsFixedWidth() As Boolean
        Return False
    End Function

    <cDisplayName("Legend Width"),
    cDescription("The user-specified fixed width of the legend in pixels"),
    Browsable(True),
    cCategory(CategoryLegend),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0, 0)>
    Public Property FixedWidthInPixels As Integer
        Get
            Return m_FixedWidthInPixels
        End Get
        Set(value As Integer)
            ' The setter stores any Integer, negatives included. The minimum of 0 is declared only
            ' in the cUnit attribute, which this setter does not check.
            m_FixedWidthInPixels = value
        End Set
    End Property
    Private Function ShouldSerializeFixedWidthInPixels() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Indicates whether this legend is then overlapping the right side of the graph (no room allocated for it) or is taking-up room in addition to that the graph size.
    ''' </summary>
    <Browsable(True),
     cDisplayName("Legend Overlaps Graph"),
     cCategory(CategoryLegend),
     cDescription("Indicates whether the overlaps the graph or is located to the right of the graph."),
     cUnit(cDisplayUnit.eType.TextYesNo),
     TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property IsOverlappingGraph As Boolean
        Get
            Return m_IsOverlappingGraph
        End Get
        Set(value As Boolean)
            m_IsOverlappingGraph = value
        End Set
    End Property
    ''' <summary>
    ''' This field is declared after its property. It is copied by InitializeMeFrom and is the last
    ''' field both written and read.
    ''' </summary>
    Dim m_IsOverlappingGraph As Boolean
    Private Function ShouldSerializeIsOverlappingGraph() As Boolean
        Return False
    End Function


#End Region 'Properties

#Region " Serialization "

    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        ' This local hides the class constant inside ReadSelf, so the checks below test the
        ' stream's version. A value of 0 or below, or above 2, raises UnknownVersion without
        ' reading any field.
        Dim s_ClassVersion As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", s_ClassVersion)
            If s_ClassVersion > 2 Then Throw New cException(cException.eType.UnknownVersion)
            If s_ClassVersion = 1 OrElse s_ClassVersion = 2 Then
                ' Reads must follow the WriteSelf order exactly: version, base data, Visible,
                ' HeaderFont, HeaderColor, HeaderVisible, TextFont, TextColor, IsFixedWidth,
                ' FixedWidthInPixels, IsOverlappingGraph.
                MyBase.ReadSelf(stream)
                .Read("m_Visible", m_Visible)
                .Read("m_HeaderFont", m_HeaderFont)
                .Read("m_HeaderColor", m_HeaderColor)
                ' HeaderVisible is not part of the version 1 layout, so loading a version 1
                ' stream leaves it at the value it had before ReadSelf.
                If s_ClassVersion > 1 Then .Read("m_HeaderVisible", m_HeaderVisible)
                .Read("m_TextFont", m_TextFont)
                .Read("m_TextColor", m_TextColor)
                .Read("m_IsFixedWidth", m_IsFixedWidth)
                .Read("m_FixedWidthInPixels", m_FixedWidthInPixels)
                .Read("m_IsOverlappingGraph", m_IsOverlappingGraph)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            ' ReadEnd closes the record opened by ReadStart, after every field the version calls
            ' for has been read.
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Always writes the current version, 2, and therefore always includes HeaderVisible, so every
    ''' stream produced here takes the version 2 branch of ReadSelf.
    ''' </summary>
    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream
            ' The type name is written first, and the class version follows it, ahead of the base
            ' data.
            .WriteStart(Me.GetType().ToString())
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write("m_Visible", m_Visible)
            .Write("m_HeaderFont", m_HeaderFont)
            .Write("m_HeaderColor", m_HeaderColor)
            .Write("m_HeaderVisible", m_HeaderVisible)
            .Write("m_TextFont", m_TextFont)
            .Write("m_TextColor", m_TextColor)
            .Write("m_IsFixedWidth", m_IsFixedWidth)
            .Write("m_FixedWidthInPixels", m_FixedWidthInPixels)
            .Write("m_IsOverlappingGraph", m_IsOverlappingGraph)
            .WriteEnd()
        End With
    End Sub
#End Region 'Serialization

    ''' <summary>
    ''' Returns empty text, so a plain ToString of a legend shows nothing. The grid row text comes
    ''' from LegendConverter.ConvertTo.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    ''' <summary>
    ''' Lets the grid show a legend as a single yes/no row driven by Visible, accept typed text for
    ''' that row, and list the expanded properties in a set order.
    ''' </summary>
    Friend Class LegendConverter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            ' Properties named here appear in this order, and cPropertyNameSorterBase decides
            ' where any other property goes. GetPropertyName reads each name from a lambda, so a
            ' property rename keeps the list in step.
            MyBase.SortOrder = New String() {GetPropertyName(Function(obj As cGraphLegend) obj.Visible),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.HeaderFont),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.HeaderColor),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.HeaderVisible),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.TextFont),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.TextColor),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.IsFixedWidth),
                                             GetPropertyName(Function(obj As cGraphLegend) obj.FixedWidthInPixels)}
        End Sub

        '''<summary> A function to request if a value can be converted for this object </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean

            ' Accepting String lets the collapsed legend row be typed into, and ConvertFrom then
            ' turns that text into a visibility change.
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)

        End Function

        '''<summary> Do the conversion </summary>
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

            ' Expects context.Instance to be a cGraph; for any other type, CType raises
            ' InvalidCastException. The graph's own Legend is changed in place and returned, and
            ' only Visible changes while the fonts, colors and widths stay as they were. For
            ' example, typing "true" or "t" shows the legend, while "false" hides it.
            If TypeOf value Is String Then
                ' Without a context there is no graph whose legend could change, so the string
                ' comes back unchanged.
                If context Is Nothing Then Return value
                Dim s As String = CType(value, String)

                Dim myCGraph As New cGraph
                myCGraph = CType(context.Instance, cGraph)
                Dim myLegend As New cGraphLegend
                myLegend = myCGraph.Legend
                ' A first character of T, compared without case, or the displayed yes text make
                ' the legend visible; other text, empty included, hides it.
                If s.StartsWith("T", StringComparison.OrdinalIgnoreCase) OrElse
                   StrComp(fFormBaseZero.DBYesNo(True), s, CompareMethod.Text) = 0 Then
                    myLegend.Visible = True
                Else
                    myLegend.Visible = False
                End If
                Return myLegend
            End If

            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        '''<summary> Can you convert to this type </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

            ' This ignores destinationType and shows Visible through fFormBaseZero.DBYesNo.
            ' ConvertFrom reads back this yes text, or a typed text whose first letter is T.
            If context Is Nothing Then Return value
            ' A value that is not a cGraphLegend makes CType raise InvalidCastException before
            ' Visible is read.
            Dim myValue As cGraphLegend = CType(value, cGraphLegend)
            Return fFormBaseZero.DBYesNo(myValue.Visible)

        End Function

        '''<summary> A function to request if a value can be converted for this object </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            ' Reports True for a cGraphLegend destination and defers every other type to the base
            ' class.
            If destinationType Is GetType(cGraphLegend) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
    End Class

#Region " cModelBase Descriptors "
    ''' <summary>
    ''' Inside this class these nested attribute classes hide the outer ones of the same name, so
    ''' the attributes on the legend properties bind to them. Each one reports cGraphLegend as
    ''' MyType to its base class.
    ''' </summary>
    Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Sub New(Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLegend)
            End Get
        End Property
    End Class

    Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Sub New(CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLegend)
            End Get
        End Property
    End Class

    Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Sub New(DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLegend)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the field name, the show flag and the optional repeat flag through to
    ''' cUserTableAttributeBase unchanged.
    ''' </summary>
    Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLegend)
            End Get
        End Property
    End Class
#End Region 'cModelBase Descriptors
End Class
