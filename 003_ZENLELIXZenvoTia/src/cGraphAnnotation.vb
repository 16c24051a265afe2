' Holds the settings for one text annotation on a graph: its text and font styling, an anchor
' point for the text rectangle, an optional border, and an attachment line from a point on the
' rectangle to a free end. A new instance takes its values from the base Initialize path, or from
' another annotation through the copy constructor, which calls InitializeMeFrom, SetContainers and
' CommonToUpdate in that order. ReadSelf and WriteSelf stream every saved field in one fixed order
' behind a class version number. Two screen rectangles are kept only in memory and are cleared on
' every copy. The nested PropertyNameSorter sets the order of properties in a property grid, and
' the nested attribute classes bind descriptions, categories and display names to this type.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports ZENLELIX.MVVM
Imports System.Drawing.Design

#End Region

''' <summary>
''' DefaultProperty makes Text the property a property grid selects first. The TypeConverter points
''' at the nested PropertyNameSorter, which supplies the display order of the properties listed in
''' its SortOrder.
''' </summary>
<DefaultProperty("Text"), TypeConverter(GetType(cGraphAnnotation.PropertyNameSorter))>
Public Class cGraphAnnotation
    Inherits cModelNamed

#Region "Attributes"
    ' Current class version number
    Private Const s_ClassVersion As Integer = 1
#End Region 'Attributes

#Region "Class (Instance) Data"

    ' General section
    Private m_Visible As Boolean

    ' Text
    Private m_Text As String
    ''' <summary>
    ''' Plain Color value, so it is copied with the object. Its default is black.
    ''' </summary>
    Private m_TextColor As Color
    ''' <summary>
    ''' Font is the only reference-type style field. The copy path clones it, but the Font property
    ''' setter stores whatever instance the caller passes.
    ''' </summary>
    Private m_Font As Font
    ''' <summary>
    ''' Defaults to Transparent, so a new annotation draws no filled background behind its text.
    ''' </summary>
    Private m_BackColor As Color
    ''' <summary>
    ''' StringAlignment value, default Near. ReadSelf and WriteSelf stream it as an Integer.
    ''' </summary>
    Private m_Alignment As StringAlignment
    ''' <summary>
    ''' Maximum width of the text rectangle, default 100. Its property carries a
    ''' CanNotBeLessThanOrEqualTo 0 unit check, but the setter itself stores any integer.
    ''' </summary>
    Private m_TextMaxWidth As Integer
    ''' <summary>
    ''' Which point of the text rectangle the anchor coordinates refer to, default TopLeft. It is
    ''' streamed as an Integer.
    ''' </summary>
    Private m_TextAnchorLocation As ContentAlignment
    ''' <summary>
    ''' Anchor coordinates are Doubles, default 0, and are edited through the calculator editor. By
    ''' contrast, the attachment-line offsets are whole pixels.
    ''' </summary>
    Private m_TextAnchorHorizontalCoordinate As Double
    Private m_TextAnchorVerticalCoordinate As Double

    ' Border line
    Private m_BorderLineVisible As Boolean
    ''' <summary>
    ''' Used only when m_BorderLineVisible is set. The border defaults to hidden, with colour black
    ''' and width 1.
    ''' </summary>
    Private m_BorderLineColor As Color
    Private m_BorderLineWidth As Integer

    ' Attachment line
    Private m_AttachLineVisible As Boolean
    ''' <summary>
    ''' The attachment line defaults to visible, unlike the border, with colour black and width 1.
    ''' </summary>
    Private m_AttachLineColor As Color
    Private m_AttachLineWidth As Integer
    ''' <summary>
    ''' Point on the text rectangle where the attachment line connects, default MiddleLeft. The two
    ''' integer offsets below shift that point from this location.
    ''' </summary>
    Private m_AttachLineAnchorLocation As ContentAlignment
    ''' <summary>
    ''' Pixel offsets from the anchor location. With MiddleLeft and offsets (-5, 0), the line would
    ''' start five pixels left of the middle of the rectangle's left edge.
    ''' </summary>
    Private m_AttachLineAnchorHorizontalOffset As Integer
    Private m_AttachLineAnchorVerticalOffset As Integer
    ''' <summary>
    ''' Free-end coordinates are Doubles, like the text anchor coordinates, and are not pixel
    ''' integers. Both default to 0.
    ''' </summary>
    Private m_AttachLineFreeEndHorizontalCoordinate As Double
    Private m_AttachLineFreeEndVerticalCoordinate As Double

    ' Not saved - screen coordinates of the text rectangle and the attachment line free end
    ' These rectangles are determined each time the annotation is displayed, not saved.
    ' They are used when selecting and manipulating annotation objects on the screen.
    Private m_SavedTextRectangle As Rectangle
    ''' <summary>
    ''' Both screen rectangles are exposed only as Friend, non-browsable properties. They are never
    ''' read from or written to a stream.
    ''' </summary>
    Private m_SavedAttachmentLineFreeEndRectangle As Rectangle

#End Region 'Class (Instance) Data

#Region "Constructors"

    ''' <summary>
    ''' A plain New passes True, so it always runs Initialize through the flagged constructor,
    ''' unlike the copy constructor, which passes False to the base.
    ''' </summary>
    Public Sub New()
        Me.New(DoInitialize:=True)
    End Sub 'New

    ' Constructor with initialization flag
    Public Sub New(ByVal DoInitialize As Boolean)

        ' Call the base class to pass on the initialization flag
        MyBase.New(False)

        ' Setting initialization true will call the Initialize method
        If DoInitialize Then Initialize()

    End Sub 'New

    ' Copy constructor
    Public Sub New(ByVal value As cGraphAnnotation)

        ' Call the base class to pass on the initialization flag (false to prevent initialization)
        MyBase.New(False)

        ' Initialize this object with the input object
        InitializeMeFrom(value)

        ' Set the new object's containers
        SetContainers()

        ' Copy common properties  to update 
        ' (This class has no data that needs updates so this is not needed.
        ' It is included here because this class is derived from a class that does updates.)
        CommonToUpdate()

    End Sub 'New

#End Region 'Constructors

#Region "Methods"

    ' Return a copy of this object
    Public Overrides Function Clone() As cModelBase
        ' Cloning goes through the copy constructor, so the clone gets its own Font instance and
        ' empty screen rectangles.
        Return New cGraphAnnotation(Me)
    End Function 'Clone

    ' Initialize this object from the input object
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)

        ' Call the base class method
        Call MyBase.InitializeMeFrom(value)

        ' Set default initialize here 
        Dim [Default] As Boolean = True

        ' Initialize this object with the input object
        If value IsNot Nothing Then
            ' TryCast gives Nothing for any cModelBase that is not an annotation. Such input, like
            ' a Nothing argument, leaves [Default] True and falls through to the default block.
            Dim TypedValue As cGraphAnnotation = TryCast(value, cGraphAnnotation)
            If TypedValue IsNot Nothing Then
                ' The flag is cleared only once the source is known to be an annotation, so a
                ' partial copy never mixes with defaults.
                [Default] = False
                m_Visible = TypedValue.m_Visible
                m_Text = TypedValue.m_Text
                m_TextColor = TypedValue.m_TextColor
                ' The reference is copied first and then replaced by a clone, so the new object
                ' does not share a Font instance with the source.
                m_Font = TypedValue.m_Font
                ' A Nothing font is carried over as Nothing, with no default Font substituted.
                If m_Font IsNot Nothing Then m_Font = CType(m_Font.Clone(), Font)
                m_BackColor = TypedValue.m_BackColor
                m_Alignment = TypedValue.m_Alignment
                m_TextMaxWidth = TypedValue.m_TextMaxWidth
                m_TextAnchorLocation = TypedValue.m_TextAnchorLocation
                m_TextAnchorHorizontalCoordinate = TypedValue.m_TextAnchorHorizontalCoordinate
                m_TextAnchorVerticalCoordinate = TypedValue.m_TextAnchorVerticalCoordinate
                m_BorderLineVisible = TypedValue.m_BorderLineVisible
                m_BorderLineColor = TypedValue.m_BorderLineColor
                m_BorderLineWidth = TypedValue.m_BorderLineWidth
                m_AttachLineVisible = TypedValue.m_AttachLineVisible
                m_AttachLineColor = TypedValue.m_AttachLineColor
                m_AttachLineWidth = TypedValue.m_AttachLineWidth
                m_AttachLineAnchorLocation = TypedValue.m_AttachLineAnchorLocation
                m_AttachLineAnchorHorizontalOffset = TypedValue.m_AttachLineAnchorHorizontalOffset
                m_AttachLineAnchorVerticalOffset = TypedValue.m_AttachLineAnchorVerticalOffset
                m_AttachLineFreeEndHorizontalCoordinate = TypedValue.m_AttachLineFreeEndHorizontalCoordinate
                m_AttachLineFreeEndVerticalCoordinate = TypedValue.m_AttachLineFreeEndVerticalCoordinate
            End If
        End If
        ' Runs for Nothing or non-annotation input. For example, InitializeMeFrom(Nothing) yields
        ' the text "Annotation" in 8-point Arial black on a transparent background, anchored
        ' TopLeft at (0, 0), with a hidden border and a visible attachment line.
        If [Default] Then
            m_Visible = True
            m_Text = "Annotation"
            m_TextColor = Drawing.Color.Black
            ' With no unit given, the Font constructor measures size 8 in points, not pixels.
            m_Font = New Font("Arial", 8)
            m_BackColor = Drawing.Color.Transparent
            m_Alignment = StringAlignment.Near
            m_TextMaxWidth = 100
            ' The text anchor defaults to TopLeft while the attachment anchor defaults to
            ' MiddleLeft. With zero offsets, the line therefore leaves from the middle of the left
            ' edge.
            m_TextAnchorLocation = ContentAlignment.TopLeft
            m_TextAnchorHorizontalCoordinate = 0
            m_TextAnchorVerticalCoordinate = 0
            m_BorderLineVisible = False
            m_BorderLineColor = Drawing.Color.Black
            m_BorderLineWidth = 1
            m_AttachLineVisible = True
            m_AttachLineColor = Drawing.Color.Black
            m_AttachLineWidth = 1
            m_AttachLineAnchorLocation = ContentAlignment.MiddleLeft
            m_AttachLineAnchorHorizontalOffset = 0
            m_AttachLineAnchorVerticalOffset = 0
            m_AttachLineFreeEndHorizontalCoordinate = 0
            m_AttachLineFreeEndVerticalCoordinate = 0

        End If
        ' Initialize the not saved screen rectangles
        m_SavedTextRectangle = Nothing
        ' These resets run on every path, including copies. A clone therefore never reuses the
        ' source's hit-test rectangles, and Nothing here gives an all-zero Rectangle until the
        ' annotation is next displayed.
        m_SavedAttachmentLineFreeEndRectangle = Nothing

    End Sub 'InitializeMeFrom

    ' Set the container objects of this object
    Protected Overrides Sub SetContainers()

        ' Set the containers of the base class
        Call MyBase.SetContainers()

    End Sub 'SetContainers

    ' Fill required items 
    Protected Overrides Sub FillRequiredItems()
        ' Fill the base class items
        Call MyBase.FillRequiredItems()

    End Sub 'FillRequiredItems

#End Region 'Methods

#Region "Class (Instance) Properties"

    ' General
    <cDescription("Toggles visibility of the entire annotation object"), cCategory("Visibility"), Browsable(True), TypeConverter(GetType(cYesNoTypeConverter)), cUnit(cDisplayUnit.eType.TextYesNo), cDisplayName("Annotation Visible")>
    Public Property Visible() As Boolean
        Get
            ' Getters and setters in this class only read and write their backing field. None of
            ' them validates input or raises a change notice.
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property
    ''' <summary>
    ''' A ComponentModel ShouldSerialize method that returns False tells the property grid the value
    ''' is never changed from default, so it is not shown in bold. Persistence of every field goes
    ''' through WriteSelf instead. Each property below repeats this pattern.
    ''' </summary>
    Private Function ShouldSerializeVisible() As Boolean
        Return False
    End Function

    ' Text
    <cDescription("Annotation text"), cCategory("Annotation Text"), Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Text")>
    Public Property Text() As String
        Get
            ' Can return Nothing if a caller or stream stored Nothing. ToString covers that case,
            ' but other readers of Text get the raw value.
            Return m_Text
        End Get
        Set(ByVal value As String)
            ' Stores Nothing or an empty string as given. ToString then reports "Annotation" for
            ' either.
            m_Text = value
        End Set
    End Property
    Private Function ShouldSerializeText() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Color properties use the Text unit type with no minimum check, so any Color, including
    ''' Transparent, is accepted.
    ''' </summary>
    <cDisplayName("Text Color"), Browsable(True), cDescription("Sets text color"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cCategory("Annotation Text")>
    Public Property TextColor() As Color
        Get
            Return m_TextColor
        End Get
        Set(ByVal value As Color)
            m_TextColor = value
        End Set
    End Property

    Private Function ShouldSerializeTextColor() As Boolean
        Return False
    End Function

    <cCategory("Annotation Text"), cDisplayName("Text Font"), cDescription("Sets text font properties"), Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)>
    Public Property Font() As Font
        Get
            ' Returns the stored Font itself, not a copy, so changes made through this reference
            ' act on this annotation's Font.
            Return m_Font
        End Get
        Set(ByVal value As Font)
            ' The caller's Font instance is kept as is, unlike InitializeMeFrom, which clones it.
            ' Caller and annotation then share one Font object.
            m_Font = value
        End Set
    End Property
    Private Function ShouldSerializeFont() As Boolean
        Return False
    End Function

    <cDisplayName("Background Color"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cCategory("Annotation Text"), Browsable(True), cDescription("Sets background color of text rectangle")>
    Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
        End Set
    End Property
    Private Function ShouldSerializeBackColor() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Alignment takes any StringAlignment value. It is streamed as its Integer value.
    ''' </summary>
    <cDescription("Sets the annotation text alignment"), Browsable(True), cDisplayName("Text Alignment"), cCategory("Annotation Text"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)>
    Public Property Alignment() As StringAlignment
        Get
            Return m_Alignment
        End Get
        Set(ByVal value As StringAlignment)
            m_Alignment = value
        End Set
    End Property
    Private Function ShouldSerializeAlignment() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Unit check: values less than or equal to 0 are flagged by whatever consumes cUnit. The
    ''' setter applies no such check itself.
    ''' </summary>
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0), Browsable(True), cDisplayName("Text Maximum Width"), cCategory("Annotation Text"), cDescription("Sets the maximum width of the text rectangle in pixels")>
    Public Property TextMaxWidth() As Integer
        Get
            Return m_TextMaxWidth
        End Get
        Set(ByVal value As Integer)
            ' Stores the value unchecked, so a code caller can set 0 or a negative width.
            m_TextMaxWidth = value
        End Set
    End Property
    Private Function ShouldSerializeTextMaxWidth() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' ContentAlignment is a flags-style enum with nine named points. Any Integer read back from a
    ''' stream is cast to it without a range check.
    ''' </summary>
    <Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Text Anchor Location"), cCategory("Annotation Text"), cDescription("Sets the anchor location for the text rectangle")>
    Public Property TextAnchorLocation() As ContentAlignment
        Get
            Return m_TextAnchorLocation
        End Get
        Set(ByVal value As ContentAlignment)
            m_TextAnchorLocation = value
        End Set
    End Property
    Private Function ShouldSerializeTextAnchorLocation() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The coordinates are unitless Doubles with no minimum, so negative values are accepted. They
    ''' use the shared converter and the calculator editor for input.
    ''' </summary>
    <Browsable(True), cDisplayName("Text Anchor Horizontal Coordinate"), cCategory("Annotation Text"), cDescription("Sets the text rectangle anchor point horizontal coordinate"), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0)>
    Public Property TextAnchorHorizontalCoordinate() As Double
        Get
            Return m_TextAnchorHorizontalCoordinate
        End Get
        Set(ByVal value As Double)
            m_TextAnchorHorizontalCoordinate = value
        End Set
    End Property
    Private Function ShouldSerializeTextAnchorHorizontalCoordinate() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Vertical counterpart of the text anchor horizontal coordinate, with the same editor,
    ''' converter and unit settings.
    ''' </summary>
    <cDescription("Sets the text rectangle anchor point vertical coordinate"), Browsable(True), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Text Anchor Vertical Coordinate"), cCategory("Annotation Text"), TypeConverter(GetType(cGlobalConverter))>
    Public Property TextAnchorVerticalCoordinate() As Double
        Get
            Return m_TextAnchorVerticalCoordinate
        End Get
        Set(ByVal value As Double)
            m_TextAnchorVerticalCoordinate = value
        End Set
    End Property
    Private Function ShouldSerializeTextAnchorVerticalCoordinate() As Boolean
        Return False
    End Function

    ' Border line
    <cCategory("Border Line"), cDisplayName("Border Line Visible"), cDescription("Toggles visibility of the text rectangle border line"), Browsable(True), TypeConverter(GetType(cYesNoTypeConverter)), cUnit(cDisplayUnit.eType.TextYesNo)>
    Public Property BorderLineVisible() As Boolean
        Get
            ' Only gates the border. The colour and width are kept and saved even while the border
            ' is hidden.
            Return m_BorderLineVisible
        End Get
        Set(ByVal value As Boolean)
            m_BorderLineVisible = value
        End Set
    End Property
    Private Function ShouldSerializeBorderLineVisible() As Boolean
        Return False
    End Function

    <cCategory("Border Line"), cDescription("Sets text rectangle border line color"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Border Line Color"), Browsable(True)>
    Public Property BorderLineColor() As Color
        Get
            Return m_BorderLineColor
        End Get
        Set(ByVal value As Color)
            m_BorderLineColor = value
        End Set
    End Property
    Private Function ShouldSerializeBorderLineColor() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Width carries the same greater-than-zero unit check as TextMaxWidth. The setter accepts any
    ''' integer.
    ''' </summary>
    <cDisplayName("Border Line Width"), cDescription("Sets text rectangle border line width in pixels"), Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0), cCategory("Border Line")>
    Public Property BorderLineWidth() As Integer
        Get
            Return m_BorderLineWidth
        End Get
        Set(ByVal value As Integer)
            m_BorderLineWidth = value
        End Set
    End Property
    Private Function ShouldSerializeBorderLineWidth() As Boolean
        Return False
    End Function

    ' Attachment line
    <TypeConverter(GetType(cYesNoTypeConverter)), Browsable(True), cUnit(cDisplayUnit.eType.TextYesNo), cDisplayName("Attachment Line Visible"), cCategory("Attachment Line"), cDescription("Toggles visibility of the text rectangle attachment line")>
    Public Property AttachLineVisible() As Boolean
        Get
            ' Hiding the attachment line keeps its anchor, offsets and free end, which are still
            ' streamed.
            Return m_AttachLineVisible
        End Get
        Set(ByVal value As Boolean)
            m_AttachLineVisible = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineVisible() As Boolean
        Return False
    End Function

    <cDescription("Sets attachment line color"), Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Attachment Line Color"), cCategory("Attachment Line")>
    Public Property AttachLineColor() As Color
        Get
            Return m_AttachLineColor
        End Get
        Set(ByVal value As Color)
            m_AttachLineColor = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineColor() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Same greater-than-zero unit check as the border width, applied only by cUnit consumers.
    ''' </summary>
    <Browsable(True), cDescription("Sets attachment line width in pixels"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0), cDisplayName("Attachment Line Width"), cCategory("Attachment Line")>
    Public Property AttachLineWidth() As Integer
        Get
            Return m_AttachLineWidth
        End Get
        Set(ByVal value As Integer)
            m_AttachLineWidth = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineWidth() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Streamed as an Integer like the text anchor location. The two anchor locations are
    ''' independent, so changing one does not move the other.
    ''' </summary>
    <cDescription("Sets the anchor location for the text rectangle"), Browsable(True), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Attachment Line Anchor Location"), cCategory("Attachment Line")>
    Public Property AttachLineAnchorLocation() As ContentAlignment
        Get
            Return m_AttachLineAnchorLocation
        End Get
        Set(ByVal value As ContentAlignment)
            m_AttachLineAnchorLocation = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineAnchorLocation() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The offsets are integers, so the calculator editor's results are stored as whole pixels.
    ''' Zero means the line attaches exactly at the chosen anchor location.
    ''' </summary>
    <Browsable(True), cDisplayName("Attachment Line Anchor Point Horizontal Offset"), cCategory("Attachment Line"), cDescription("Sets the horizontal offset in pixels of the attachment line connection to the text rectangle from its specified anchor location"), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0)>
    Public Property AttachLineAnchorHorizontalOffset() As Integer
        Get
            Return m_AttachLineAnchorHorizontalOffset
        End Get
        Set(ByVal value As Integer)
            m_AttachLineAnchorHorizontalOffset = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineAnchorHorizontalOffset() As Boolean
        Return False
    End Function

    <Browsable(True), cDescription("Sets the vertical offset in pixels of the attachment line connection to the text rectangle from its specified anchor location"), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Attachment Line Anchor Point Vertical Offset"), cCategory("Attachment Line")>
    Public Property AttachLineAnchorVerticalOffset() As Integer
        Get
            Return m_AttachLineAnchorVerticalOffset
        End Get
        Set(ByVal value As Integer)
            m_AttachLineAnchorVerticalOffset = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineAnchorVerticalOffset() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Free-end coordinates are Doubles, like the text anchor, so both ends of the line are
    ''' described in the same coordinate kind.
    ''' </summary>
    <cDescription("Sets the attachment line free end anchor point horizontal coordinate"), cCategory("Attachment Line"), Browsable(True), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0), cDisplayName("Attachment Line Free End Horizontal Coordinate")>
    Public Property AttachLineFreeEndHorizontalCoordinate() As Double
        Get
            Return m_AttachLineFreeEndHorizontalCoordinate
        End Get
        Set(ByVal value As Double)
            m_AttachLineFreeEndHorizontalCoordinate = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineFreeEndHorizontalCoordinate() As Boolean
        Return False
    End Function

    <cCategory("Attachment Line"), cDescription("Sets the attachment line free end anchor point vertical coordinate"), Browsable(True), cDisplayName("Attachment Line Free End Vertical Coordinate"), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0)>
    Public Property AttachLineFreeEndVerticalCoordinate() As Double
        Get
            Return m_AttachLineFreeEndVerticalCoordinate
        End Get
        Set(ByVal value As Double)
            m_AttachLineFreeEndVerticalCoordinate = value
        End Set
    End Property
    Private Function ShouldSerializeAttachLineFreeEndVerticalCoordinate() As Boolean
        Return False
    End Function

    ' Screen coordinates
    <Browsable(False)>
    Friend Property SavedTextRectangle() As Rectangle
        Get
            ' Filled in by display code each time the annotation is drawn and read back for
            ' selecting and dragging. It is all zeros after construction or copy.
            Return m_SavedTextRectangle
        End Get
        Set(ByVal value As Rectangle)
            ' Friend access keeps display bookkeeping inside this assembly. Browsable(False) hides
            ' it from the property grid.
            m_SavedTextRectangle = value
        End Set
    End Property

    ''' <summary>
    ''' Hit-test rectangle around the attachment line's free end, with the same lifetime as
    ''' SavedTextRectangle. It is reset by InitializeMeFrom and never streamed.
    ''' </summary>
    <Browsable(False)>
    Friend Property SavedAttachmentLineFreeEndRectangle() As Rectangle
        Get
            Return m_SavedAttachmentLineFreeEndRectangle
        End Get
        Set(ByVal value As Rectangle)
            m_SavedAttachmentLineFreeEndRectangle = value
        End Set
    End Property

#End Region 'Class (Instance) Properties

#Region "Serialization"


    ' Read this object from the input stream
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

        ' Verify the stream is defined
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        ' Current read item name
        Dim item As String

        ' Current class version - the version that produced the data stream
        ' being read and hence the version which will perform the de-serialization
        ' of the input object data stream.
        Dim semanticVersion As Integer

        ' Temporary variable to help with enum serialization
        Dim tempInt As Integer

        ' Reads must follow WriteSelf's order exactly: start tag, version, base class data, then
        ' the fields in the same sequence, and finally the end tag.
        With stream

            ' Starting tag
            Call .ReadStart()

            ' Read class version number
            item = "s_ClassVersion"
            ' The version comes before the base data because WriteSelf writes it before calling
            ' MyBase.WriteSelf.
            Call .Read(item, semanticVersion)

            ' Version check to limit crashes caused by attempting to read 
            ' bad file. Should never occur, but just in case.
            If semanticVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)

            ' De-serialize from the stream based on the version number
            If semanticVersion = 1 Then

                ' One time read stuff (stuff defined in constructors which is 
                ' read from the stream here and not changed afterwards
                Call MyBase.ReadSelf(stream)

                ' General section
                Call .Read("m_Visible", m_Visible)

                ' Text
                Call .Read("m_Text", m_Text)
                ' Colors and the Font go through the stream's own Read overloads. The order here
                ' must match the matching Write calls.
                Call .Read("m_TextColor", m_TextColor)
                ' The stream supplies the Font instance here, replacing the one set by
                ' construction without cloning.
                Call .Read("m_Font", m_Font)
                Call .Read("m_BackColor", m_BackColor)
                ' Enums come back as Integers through tempInt and are cast with CType. A value
                ' outside StringAlignment's named members is stored unchanged rather than
                ' rejected.
                Call .Read("m_Alignment", tempInt) : m_Alignment = CType(tempInt, StringAlignment)
                Call .Read("m_TextMaxWidth", m_TextMaxWidth)
                ' Same Integer round trip as the alignment. tempInt is reused, which is safe
                ' because each value is consumed before the next read.
                Call .Read("m_TextAnchorLocation", tempInt) : m_TextAnchorLocation = CType(tempInt, ContentAlignment)
                ' The anchor coordinates are read as Doubles, matching the Double writes. Changing
                ' the field type would change what the stream expects at this position.
                Call .Read("m_TextAnchorHorizontalCoordinate", m_TextAnchorHorizontalCoordinate)
                Call .Read("m_TextAnchorVerticalCoordinate", m_TextAnchorVerticalCoordinate)

                ' Border line
                Call .Read("m_BorderLineVisible", m_BorderLineVisible)
                ' Border fields follow the visibility flag in the same order as in WriteSelf.
                Call .Read("m_BorderLineColor", m_BorderLineColor)
                Call .Read("m_BorderLineWidth", m_BorderLineWidth)

                ' Attachment line
                Call .Read("m_AttachLineVisible", m_AttachLineVisible)
                Call .Read("m_AttachLineColor", m_AttachLineColor)
                Call .Read("m_AttachLineWidth", m_AttachLineWidth)
                ' The third enum read through tempInt, cast to ContentAlignment without a range
                ' check.
                Call .Read("m_AttachLineAnchorLocation", tempInt) : m_AttachLineAnchorLocation = CType(tempInt, ContentAlignment)
                Call .Read("m_AttachLineAnchorHorizontalOffset", m_AttachLineAnchorHorizontalOffset)
                Call .Read("m_AttachLineAnchorVerticalOffset", m_AttachLineAnchorVerticalOffset)
                Call .Read("m_AttachLineFreeEndHorizontalCoordinate", m_AttachLineFreeEndHorizontalCoordinate)
                ' The last field read before ReadEnd. A new field added to WriteSelf must be read
                ' at the matching position, or every later read shifts.
                Call .Read("m_AttachLineFreeEndVerticalCoordinate", m_AttachLineFreeEndVerticalCoordinate)

            Else

                ' Unknown semantic version
                Throw New cException(cException.eType.UnknownVersion)

            End If

            ' Ending tag
            Call .ReadEnd()

        End With

    End Sub 'ReadSelf

    ' Write this object to the output stream
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

        ' Verify the stream is defined
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        ' Writes the runtime type name as the start tag, then the version, base data and fields in
        ' the order ReadSelf expects.
        With stream

            ' Starting tag
            Call .WriteStart(Me.GetType.ToString)

            ' Write class version number
            Call .Write("s_ClassVersion", s_ClassVersion)

            ' Serialize deeper classes
            Call MyBase.WriteSelf(stream)

            ' General section
            Call .Write("m_Visible", m_Visible)

            ' Text
            Call .Write("m_Text", m_Text)
            ' The write order for these fields is fixed. ReadSelf reads by the same names in this
            ' sequence, and the screen rectangles are deliberately left out.
            Call .Write("m_TextColor", m_TextColor)
            ' The Font is written as whatever the stream's Font overload produces. A Nothing font
            ' is passed through to that overload.
            Call .Write("m_Font", m_Font)
            Call .Write("m_BackColor", m_BackColor)
            ' Enums are written as their Integer values so that ReadSelf's tempInt reads match.
            Call .Write("m_Alignment", CType(m_Alignment, Integer))
            Call .Write("m_TextMaxWidth", m_TextMaxWidth)
            Call .Write("m_TextAnchorLocation", CType(m_TextAnchorLocation, Integer))
            Call .Write("m_TextAnchorHorizontalCoordinate", m_TextAnchorHorizontalCoordinate)
            Call .Write("m_TextAnchorVerticalCoordinate", m_TextAnchorVerticalCoordinate)

            ' Border line
            Call .Write("m_BorderLineVisible", m_BorderLineVisible)
            ' Border colour and width are written even while the border is hidden.
            Call .Write("m_BorderLineColor", m_BorderLineColor)
            Call .Write("m_BorderLineWidth", m_BorderLineWidth)

            ' Attachment line
            Call .Write("m_AttachLineVisible", m_AttachLineVisible)
            Call .Write("m_AttachLineColor", m_AttachLineColor)
            Call .Write("m_AttachLineWidth", m_AttachLineWidth)
            ' The attachment anchor location is written as an Integer, matching the cast in
            ' ReadSelf.
            Call .Write("m_AttachLineAnchorLocation", CType(m_AttachLineAnchorLocation, Integer))
            Call .Write("m_AttachLineAnchorHorizontalOffset", m_AttachLineAnchorHorizontalOffset)
            Call .Write("m_AttachLineAnchorVerticalOffset", m_AttachLineAnchorVerticalOffset)
            Call .Write("m_AttachLineFreeEndHorizontalCoordinate", m_AttachLineFreeEndHorizontalCoordinate)
            ' The last field before the end tag. It mirrors the final read in ReadSelf.
            Call .Write("m_AttachLineFreeEndVerticalCoordinate", m_AttachLineFreeEndVerticalCoordinate)

            ' Ending tag
            Call .WriteEnd()

        End With

    End Sub 'WriteSelf

#End Region 'Serialization

#Region "To String"
    ''' <summary>
    ''' Gives the label used wherever the annotation is shown as a string, for example in lists.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' In VB, Nothing compares equal to an empty string. A Nothing Text and an empty Text
        ' therefore both return "Annotation", while " " is returned as a single space.
        Return If(m_Text <> "", m_Text, "Annotation")
    End Function

#End Region 'To String

#Region "Property Name Sorter"

    ''' <summary>
    ''' The class-level TypeConverter attribute uses this sorter, so its SortOrder sets the order
    ''' the property grid lists the properties in.
    ''' </summary>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        Sub New()
            ' All 21 browsable properties are listed. The typed lambdas name each one, so renaming
            ' or removing a property breaks compilation instead of silently dropping it from the
            ' order.
            MyBase.SortOrder = {
                GetPropertyName(Of cGraphAnnotation, String)(Function(obj) obj.Text),
                GetPropertyName(Of cGraphAnnotation, ContentAlignment)(Function(obj) obj.AttachLineAnchorLocation),
                GetPropertyName(Of cGraphAnnotation, Font)(Function(obj) obj.Font),
                GetPropertyName(Of cGraphAnnotation, Boolean)(Function(obj) obj.Visible),
                GetPropertyName(Of cGraphAnnotation, Color)(Function(obj) obj.BackColor),
                GetPropertyName(Of cGraphAnnotation, StringAlignment)(Function(obj) obj.Alignment),
                GetPropertyName(Of cGraphAnnotation, Color)(Function(obj) obj.TextColor),
                GetPropertyName(Of cGraphAnnotation, Integer)(Function(obj) obj.TextMaxWidth),
                GetPropertyName(Of cGraphAnnotation, ContentAlignment)(Function(obj) obj.TextAnchorLocation),
                GetPropertyName(Of cGraphAnnotation, Double)(Function(obj) obj.TextAnchorHorizontalCoordinate),
                GetPropertyName(Of cGraphAnnotation, Double)(Function(obj) obj.TextAnchorVerticalCoordinate),
                GetPropertyName(Of cGraphAnnotation, Integer)(Function(obj) obj.AttachLineAnchorHorizontalOffset),
                GetPropertyName(Of cGraphAnnotation, Integer)(Function(obj) obj.AttachLineAnchorVerticalOffset),
                GetPropertyName(Of cGraphAnnotation, Boolean)(Function(obj) obj.AttachLineVisible),
                GetPropertyName(Of cGraphAnnotation, Color)(Function(obj) obj.AttachLineColor),
                GetPropertyName(Of cGraphAnnotation, Integer)(Function(obj) obj.AttachLineWidth),
                GetPropertyName(Of cGraphAnnotation, Double)(Function(obj) obj.AttachLineFreeEndHorizontalCoordinate),
                GetPropertyName(Of cGraphAnnotation, Double)(Function(obj) obj.AttachLineFreeEndVerticalCoordinate),
                GetPropertyName(Of cGraphAnnotation, Boolean)(Function(obj) obj.BorderLineVisible),
                GetPropertyName(Of cGraphAnnotation, Color)(Function(obj) obj.BorderLineColor),
                GetPropertyName(Of cGraphAnnotation, Integer)(Function(obj) obj.BorderLineWidth)
            }
        End Sub
    End Class
#End Region 'Property Name Sorter

#Region "Custom Attributes"
    ' Local class attributes data overrides
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        ''' <summary>
        ''' Inside this class, the short name cDescription on the properties binds to this nested
        ''' class before any outer one. Each description is therefore tied to cGraphAnnotation
        ''' through MyType.
        ''' </summary>
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub 'New
        ''' <summary>
        ''' Tells the base attribute which class owns the text. Each nested attribute below returns
        ''' the same type.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraphAnnotation)
            End Get
        End Property 'MyType

    End Class 'cDescriptionAttribute

    ''' <summary>
    ''' The nested category attribute, which groups properties under names such as "Annotation
    ''' Text", "Border Line" and "Attachment Line" for this type.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub 'New
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAnnotation)
            End Get
        End Property 'MyType

    End Class 'cCategoryAttribute

    ''' <summary>
    ''' The nested display-name attribute, which supplies the grid labels, such as "Text Maximum
    ''' Width", used on the properties above.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub 'New
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cGraphAnnotation)
            End Get
        End Property 'MyType

    End Class 'cDisplayNameAttribute

    ''' <summary>
    ''' Passes the default field name, the show flag and the optional repeat-at-breaks flag, which
    ''' defaults to False, through to the base user-table attribute.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub 'New

        ''' <summary>
        ''' Reports cGraphAnnotation as the owning type, in the same way as the other nested
        ''' attributes.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraphAnnotation)
            End Get
        End Property 'MyType
    End Class 'cUserTableAttribute

#End Region 'Custom Attributes

End Class 'cGraphAnnotation
