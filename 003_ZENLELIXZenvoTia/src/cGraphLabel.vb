' Holds the text, color, font, alignment and visibility of one graph label, and lets a property
' grid edit it. A label gets its values in one of three ways: built with defaults, copied from
' another label through InitializeMeFrom, or filled from a stream by ReadSelf. WriteSelf writes
' the same fields in the same order, after a version number and the base data. Measure turns the
' current text, font and alignment into a size on a given Graphics surface. The nested
' LabelConverter shows a label as its text and writes typed text back into the label owned by the
' graph or axis being edited. The nested attribute classes bind the property attributes to this
' type.
Imports System.ComponentModel
Imports System.Windows.Forms
''' <summary>
''' Defines text attributes for graph axis, title and legend labels
''' </summary>
<TypeConverter(GetType(cGraphLabel.LabelConverter))>
Public Class cGraphLabel
    Inherits cModelBase

    Private Const CategoryLabel As String = "Label\0"

#Region " Class version "
    ''' <summary>
    ''' WriteSelf writes this ahead of the base data, and ReadSelf accepts only the value 1, so
    ''' raising it also needs a matching read branch.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1
#End Region 'Class version

#Region " Constructors "
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Passing False skips Initialize, so the text and font stay Nothing until the caller fills
    ''' them, for example through ReadSelf.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' The fields come from value first, and only then do SetContainers and CommonToUpdate run;
    ''' Clone relies on this constructor for its copy.
    ''' </summary>
    Public Sub New(ByVal value As cGraphLabel)
        MyBase.New(False)
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Returns a separate label whose font is its own clone, so disposing one label's font leaves
    ''' the other's intact.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Return New cGraphLabel(Me)
    End Function
#End Region 'Constructors

#Region " Default by command "
    ''' <summary>
    ''' When value is a cGraphLabel, each field is copied from it. For Nothing or any other type,
    ''' the Initialized flag stays True and the defaults below apply: empty, hidden, black, centred
    ''' Arial 8 text.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim Initialized As Boolean = True
        If value IsNot Nothing Then
            Dim myType As cGraphLabel = TryCast(value, cGraphLabel)
            If myType IsNot Nothing Then
                Initialized = False
                m_Text = myType.m_Text
                m_TextColor = myType.m_TextColor
                ' Font is disposable, so the copy gets its own instance rather than sharing the
                ' source's.
                m_Font = DirectCast(myType.m_Font.Clone(), Font)
                m_Alignment = myType.m_Alignment
                m_Visible = myType.m_Visible
            End If
        End If
        If Initialized Then
            m_Text = ""
            m_TextColor = Color.Black
            m_Font = New Font("Arial", 8.0F)
            m_Alignment = StringAlignment.Center
            m_Visible = False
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
    Dim m_Text As String
    Dim m_TextColor As Color
    Dim m_Font As Font
    Dim m_Alignment As StringAlignment
#End Region 'My class variables

#Region " Properties "

    <cCategory(CategoryLabel),
    cDescription("Toggles text visibility"),
    Browsable(True),
    TypeConverter(GetType(cYesNoTypeConverter)),
     cUnit(cDisplayUnit.eType.TextYesNo),
    cDisplayName("Visible")>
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
    ''' unchanged (not bold) and stops designers from writing it. The stream serialization below
    ''' does not consult it, and every property in this class follows the same pattern.
    ''' </summary>
    Private Function ShouldSerializeVisible() As Boolean
        Return False
    End Function

    <cDescription("Sets text"),
    cDisplayName("Text"),
    cCategory(CategoryLabel),
    cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
    Browsable(True)>
    Public Property Text As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property
    Private Function ShouldSerializeText() As Boolean
        Return False
    End Function

    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
     Browsable(True),
     cDisplayName("Color"),
    cCategory(CategoryLabel),
    cDescription("Sets text color")>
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

    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
     cDescription("Sets text font properties"),
     Browsable(True),
    cDisplayName("Font"),
    cCategory(CategoryLabel)>
    Public Property Font As Font
        Get
            Return m_Font
        End Get
        Set(value As Font)
            m_Font = value
        End Set
    End Property
    Private Function ShouldSerializeFont() As Boolean
        Return False
    End Function

    <Browsable(True),
    cCategory(CategoryLabel),
    cDescription("Sets text alignment"),
     cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0),
    cDisplayName("Alignment")>
    Public Property Alignment As StringAlignment
        Get
            Return m_Alignment
        End Get
        Set(value As StringAlignment)
            m_Alignment = value
        End Set
    End Property
    Private Function ShouldSerializeAlignment() As Boolean
        Return False
    End Function

#End Region 'Properties

#Region " Serialization "

    ''' <summary>
    ''' Reads a label in exactly the order WriteSelf wrote it. A stored version of 0 or below, or
    ''' above 1, raises UnknownVersion before any field is read.
    ''' </summary>
    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        Dim myType As Integer
        ' This local hides the class constant inside ReadSelf, so the checks below test the
        ' version that came from the stream.
        Dim s_ClassVersion As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", s_ClassVersion)
            If s_ClassVersion > 1 Then Throw New cException(cException.eType.UnknownVersion)
            If s_ClassVersion = 1 Then
                ' The base data sits between the version and the label fields, matching WriteSelf.
                MyBase.ReadSelf(stream)
                .Read("m_Visible", m_Visible)
                .Read("m_Text", m_Text)
                .Read("m_TextColor", m_TextColor)
                .Read("m_Font", m_Font)
                ' Alignment is stored as its integer value and cast back here. For example, a
                ' stored 1 becomes StringAlignment.Center, 0 becomes Near and 2 becomes Far.
                .Read("m_Alignment", myType)
                m_Alignment = CType(myType, StringAlignment)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the type name, then the class version, the base data and the five label fields.
    ''' ReadSelf must consume them in this same sequence.
    ''' </summary>
    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream

            .WriteStart(Me.GetType().ToString())
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write("m_Visible", m_Visible)
            .Write("m_Text", m_Text)
            .Write("m_TextColor", m_TextColor)
            .Write("m_Font", m_Font)
            ' The enum goes out as an Integer, the form ReadSelf reads it back in.
            .Write("m_Alignment", CInt(m_Alignment))
            .WriteEnd()
        End With

    End Sub
#End Region 'Serialization

#Region " Functions to handle pixel, twip and excel font height conversions "
    ''' <summary>
    ''' Returns the height and width of string with current font and alignment
    ''' </summary>
    ''' <param name="g">The graphics surface used for measuring</param>
    ''' <param name="MaxWidth">The maximum width for wrapping the text; 0 for no limit</param>
    Public Function Measure(ByVal g As System.Drawing.Graphics, Optional ByVal MaxWidth As Integer = 0) As SizeF
        Dim mySize As SizeF
        ' The Using block disposes the StringFormat once the measurement is taken.
        Using myStringFormat As New StringFormat
            myStringFormat.Alignment = m_Alignment
            ' With MaxWidth above 0, the text wraps at that width and the StringFormat carries the
            ' alignment into the measurement. With 0 or less, the unbounded overload is used
            ' without the format. For example, a long text with MaxWidth 100 comes back at most
            ' 100 wide and several lines high, while MaxWidth 0 gives the width of the unwrapped
            ' text.
            If MaxWidth > 0 Then
                mySize = g.MeasureString(m_Text, Me.Font, MaxWidth, myStringFormat)
            Else
                mySize = g.MeasureString(m_Text, Me.Font)
            End If
        End Using
        Return mySize
    End Function


#End Region ' Functions to handle pixel, twip and excel font height conversions

    ''' <summary>
    ''' Returns empty text, so a plain ToString of a label shows nothing. The grid row text comes
    ''' from LabelConverter.ConvertTo instead.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    ''' <summary>
    ''' Shows a label in the grid as its Text, lets that text be typed directly, and orders the
    ''' expanded properties.
    ''' </summary>
    Friend Class LabelConverter
        Inherits cPropertyNameSorterBase

        Public Sub New()
            ' The grid lists the label properties in this order rather than alphabetically.
            ' GetPropertyName takes each name from a lambda, so a property rename stays in step
            ' with the list.
            MyBase.SortOrder = New String() {GetPropertyName(Function(obj As cGraphLabel) obj.Visible),
                                             GetPropertyName(Function(obj As cGraphLabel) obj.Text),
                                             GetPropertyName(Function(obj As cGraphLabel) obj.TextColor),
                                             GetPropertyName(Function(obj As cGraphLabel) obj.Font),
                                             GetPropertyName(Function(obj As cGraphLabel) obj.Alignment)}
        End Sub


        '''<summary> A function to request if a value can be converted for this object </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean

            ' Accepting String lets the collapsed grid row of a label be edited as plain text.
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)

        End Function


        '''<summary> Do the conversion </summary>
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

            ' The typed text becomes the Text of the label already owned by the edited object: the
            ' Title of a cGraph, or the Label of a cGraphAxis. That same object is changed in
            ' place and returned. If the instance is neither type, the text goes onto a fresh
            ' default label. If the owner's label is Nothing, the base class converts instead.
            If TypeOf value Is String Then
                ' Without a context there is no owner to update, so the string comes back
                ' unchanged.
                If context Is Nothing Then Return value
                Dim s As String = CType(value, String)

                Dim myCGraph As New cGraph
                Dim myLabel As New cGraphLabel

                myCGraph = TryCast(context.Instance, cGraph)
                If myCGraph IsNot Nothing Then
                    myLabel = myCGraph.Title
                Else
                    Dim myCGraphAxis As New cGraphAxis
                    myCGraphAxis = TryCast(context.Instance, cGraphAxis)
                    If myCGraphAxis IsNot Nothing Then myLabel = myCGraphAxis.Label
                End If

                If myLabel IsNot Nothing Then
                    myLabel.Text = s
                    Return myLabel
                End If
            End If

            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        '''<summary> Can you convert to this type </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

            ' Ignores destinationType and returns the label's Text for display in the grid.
            ' Without a context, the value comes back as it was.
            If context Is Nothing Then Return value
            Dim myValue As cGraphLabel = CType(value, cGraphLabel)
            Return myValue.Text

        End Function


        '''<summary> A function to request if a value can be converted for this object </summary>
        ''' <returns>true if conversion is possible</returns>
        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            ' Reports True for a cGraphLabel destination and defers every other type to the base
            ' class.
            If destinationType Is GetType(cGraphLabel) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
    End Class

#Region " cModelBase Descriptors "
    ''' <summary>
    ''' Inside this class these nested attribute classes hide the outer ones of the same name, so
    ''' the attributes on the properties above bind to them. Each one reports cGraphLabel as MyType
    ''' to its base class.
    ''' </summary>
    Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Sub New(Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLabel)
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
                Return GetType(cGraphLabel)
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
                Return GetType(cGraphLabel)
            End Get
        End Property
    End Class

    Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphLabel)
            End Get
        End Property
    End Class
#End Region 'cModelBase Descriptors


End Class 'cGraphLabel
