''' <summary>
''' Holds one straight graph line (two end points, layer, location type, dash style, width, colour,
''' visibility) as editable properties, and a named collection of such lines. The nested sorter and
''' attribute classes tie the property-grid order, captions, categories and descriptions to this
''' type. InitializeMeFrom either copies another line's fields or sets defaults, and the copy
''' constructor then hooks up containers and updates common-tos. WriteSelf and ReadSelf keep the
''' same field order inside a versioned start/end block, and GetPen turns the stored style into a
''' drawing pen. The collection adds only its own version wrapper and root name around the base
''' collection.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(ZENLELIX.ZenvoTia.cGraphLine.PropertyNameSorter))> _
Public Class cGraphLine
  Inherits cModelNamed

#Region " Class Version for Read and Write "
  ''' <summary>
  ''' Written first by WriteSelf. ReadSelf throws for any stored version above this and handles only
  ''' 1, so raising it needs a matching branch in ReadSelf.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1
#End Region

#Region "Local Variables"
  ''' <summary>
  ''' Every field here must appear in three places: both branches of InitializeMeFrom, WriteSelf and
  ''' ReadSelf, with write and read in the same order.
  ''' </summary>
  Private m_LineType As cGraph.eLineType
  Private m_LineLayer As cGraph.eLineLayer
  Private m_X1 As Double
  Private m_Y1 As Double
  Private m_X2 As Double
  Private m_Y2 As Double
  Private m_DashStyle As Drawing.Drawing2D.DashStyle
  Private m_LineWidth As Integer
  Private m_LineColor As System.Drawing.Color
  Private m_Visible As Boolean
#End Region
#Region " SortOrder Property Names "
  ''' <summary> 
  ''' Property names in the order you want them sorted.
  ''' </summary>
  Public Class PropertyNameSorter
    Inherits cPropertyNameSorterBase
    Public Sub New()
      ' Each entry takes a property's name from a lambda that selects that property, with the
      ' property's type as the second type argument. The array order is the order in which the
      ' properties are sorted.
      SortOrder = {GetPropertyName(Of cGraphLine, String)(Function(obj) obj.Name), GetPropertyName(Of cGraphLine, cGraph.eLineType)(Function(obj) obj.LineType), GetPropertyName(Of cGraphLine, cGraph.eLineLayer)(Function(obj) obj.LineLayer), _
                  GetPropertyName(Of cGraphLine, Double)(Function(obj) obj.X1), GetPropertyName(Of cGraphLine, Double)(Function(obj) obj.Y1), GetPropertyName(Of cGraphLine, Double)(Function(obj) obj.X2), GetPropertyName(Of cGraphLine, Double)(Function(obj) obj.Y2), _
                  GetPropertyName(Of cGraphLine, Drawing.Drawing2D.DashStyle)(Function(obj) obj.DashStyle), _
                    GetPropertyName(Of cGraphLine, Integer)(Function(obj) obj.LineWidth), GetPropertyName(Of cGraphLine, System.Drawing.Color)(Function(obj) obj.LineColor), GetPropertyName(Of cGraphLine, Boolean)(Function(obj) obj.Visible)}
    End Sub
  End Class
#End Region 'SortOrder Property Names
#Region " cDescriptionAttribute "
  ''' <summary>
  ''' Each nested attribute class returns cGraphLine from MyType, which ties the attribute text to
  ''' this model. The property attributes below use these nested versions, not the base ones.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(Description As String)
      MyBase.New(Description)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGraphLine) 'don't forget to set me in the Model's class name
      End Get
    End Property
  End Class
#End Region 'cDescriptionAttribute
#Region " cCategoryAttribute "
  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Public Sub New(CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGraphLine) 'don't forget to set me in the Model's class name
      End Get
    End Property
  End Class
#End Region 'cCategoryAttribute
#Region " cDisplayNameAttribute "
  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Public Sub New(DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGraphLine) 'don't forget to set me in the Model's class name
      End Get
    End Property
  End Class
#End Region 'cDisplayNameAttribute
#Region " cUserTableAttribute "
  ''' <summary>
  ''' The third argument is optional and defaults to False.
  ''' </summary>
  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGraphLine) 'don't forget to set me in the Model's class name
      End Get
    End Property
  End Class
#End Region 'cUserTableAttribute

#Region " Constructor "
  ''' <summary>
  ''' The parameterless form always initializes.
  ''' </summary>
  Public Sub New()
    Me.New(True)
  End Sub
  ''' <summary>
  ''' With False, Initialize is skipped, so the fields keep their language defaults (0.0
  ''' coordinates, width 0, Color.Empty, Visible False) until something assigns them.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)
    If DoInitialize Then
      Initialize()
    End If
  End Sub
#End Region 'Constructor
#Region " Copy Constructor "
  ''' <summary>
  ''' Order matters: the fields are copied first, then containers are hooked up, then common-tos are
  ''' updated. A Nothing argument gives a default line, not an exception from this class.
  ''' </summary>
  Public Sub New(value As cGraphLine)
    MyBase.New(False)

    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub
  ''' <summary>
  ''' All the fields are value types (Double, Integer, enums, Color, Boolean), so the clone shares
  ''' none of its own field state with the original.
  ''' </summary>
  Public Overrides Function Clone() As cModelBase
    Return New cGraphLine(Me)
  End Function
  ''' <summary>
  ''' The base part is copied first. The own fields are then copied only when value is a cGraphLine.
  ''' For Nothing or any other model type, such as a cGraphLineCollection, the result is the default
  ''' line: User type, static layer, solid black, width 1, visible, both points at (0,0).
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim LInitializeMe As Boolean = True
    If value IsNot Nothing Then
      Dim LValue = TryCast(value, cGraphLine)
      If LValue IsNot Nothing Then
        LInitializeMe = False

        Me.m_LineType = LValue.m_LineType
        Me.m_LineLayer = LValue.m_LineLayer
        Me.m_X1 = LValue.m_X1
        Me.m_Y1 = LValue.m_Y1
        Me.m_X2 = LValue.m_X2
        Me.m_Y2 = LValue.m_Y2
        Me.m_DashStyle = LValue.m_DashStyle
        Me.m_LineWidth = LValue.m_LineWidth
        Me.m_LineColor = LValue.m_LineColor
        Me.m_Visible = LValue.m_Visible
      End If
    End If

    'Using Initialize, Assign core values here
    If LInitializeMe Then
      Me.m_LineType = cGraph.eLineType.User
      Me.m_LineLayer = cGraph.eLineLayer.StaticLayer
      ' With all four coordinates at zero, the default line has zero length until its points are
      ' set.
      Me.m_X1 = 0.0
      Me.m_Y1 = 0.0
      Me.m_X2 = 0.0
      Me.m_Y2 = 0.0
      Me.m_DashStyle = Drawing.Drawing2D.DashStyle.Solid
      Me.m_LineWidth = 1
      Me.m_LineColor = System.Drawing.Color.Black
      Me.m_Visible = True
    End If
  End Sub
#End Region 'Copy Constructor
#Region " Hook Up Lower Containers "
  ''' <summary>
  ''' No child containers exist, so this override and FillRequiredItems only defer to the base.
  ''' </summary>
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub
#End Region 'Hook Up Lower Containers
#Region " Fill Required Items "
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()

  End Sub
#End Region 'Fill Required Items
#Region " Properties "
#Region "LineType"
  ''' <summary>
  ''' The browsable flag and the nested attributes give the caption, category and help text shown in
  ''' the property grid.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cGraphLine.cDisplayNameAttribute("Line Location Type")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Sets the line location type.")> _
  Public Property LineType() As cGraph.eLineType
    Get
      Return m_LineType
    End Get
    Set(ByVal Value As cGraph.eLineType)
      m_LineType = Value
    End Set
  End Property
  ''' <summary>
  ''' Under the component-model ShouldSerialize&lt;Name&gt; convention, False marks the value as not
  ''' needing designer serialization. The line is persisted through WriteSelf instead, and the same
  ''' holds for each ShouldSerialize function below.
  ''' </summary>
  Private Function ShouldSerializeLineType() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function

#End Region 'LineType
#Region "LineLayer"
  <System.ComponentModel.Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cGraphLine.cDisplayNameAttribute("Line Layer")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Sets the line layer. Static layer is for lines whose position and visibility doesn't change. Dynamic layer is for others.")> _
  Public Property LineLayer() As cGraph.eLineLayer
    Get
      Return m_LineLayer
    End Get
    Set(ByVal Value As cGraph.eLineLayer)
      m_LineLayer = Value
    End Set
  End Property
  Private Function ShouldSerializeLineLayer() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'LineLayer
#Region "X1"
  ''' <summary>
  ''' The value is edited through the global converter and calculator editor as a unitless double.
  ''' The setter accepts any Double, so X1 may be greater than X2.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(ZENLELIX.ZenvoTia.cGlobalConverter))> _
  <System.ComponentModel.Editor(GetType(ZENLELIX.ZenvoTia.cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <cUnit(cDisplayUnit.eType.UnitlessDouble)> _
  <cGraphLine.cDisplayNameAttribute("X1")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("The X (horizontal) coordinate at point 1.")> _
  Public Property X1() As Double
    Get
      Return m_X1
    End Get
    Set(ByVal Value As Double)
      m_X1 = Value
    End Set
  End Property
  Private Function ShouldSerializeX1() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'X1
#Region "Y1"
  ''' <summary>
  ''' Same editing path as X1. No check ties Y1 to Y2.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(ZENLELIX.ZenvoTia.cGlobalConverter))> _
  <System.ComponentModel.Editor(GetType(ZENLELIX.ZenvoTia.cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <cUnit(cDisplayUnit.eType.UnitlessDouble)> _
  <cGraphLine.cDisplayNameAttribute("Y1")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("The Y (horizontal) coordinate at point 1.")> _
  Public Property Y1() As Double
    Get
      Return m_Y1
    End Get
    Set(ByVal Value As Double)
      m_Y1 = Value
    End Set
  End Property
  Private Function ShouldSerializeY1() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'Y1
#Region "X2"
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(ZENLELIX.ZenvoTia.cGlobalConverter))> _
  <System.ComponentModel.Editor(GetType(ZENLELIX.ZenvoTia.cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <cUnit(cDisplayUnit.eType.UnitlessDouble)> _
  <cGraphLine.cDisplayNameAttribute("X2")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("The X (horizontal) coordinate at point 2.")> _
  Public Property X2() As Double
    Get
      Return m_X2
    End Get
    Set(ByVal Value As Double)
      m_X2 = Value
    End Set
  End Property
  Private Function ShouldSerializeX2() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'X2
#Region "Y2"
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(ZENLELIX.ZenvoTia.cGlobalConverter))> _
  <System.ComponentModel.Editor(GetType(ZENLELIX.ZenvoTia.cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <cUnit(cDisplayUnit.eType.UnitlessDouble)> _
  <cGraphLine.cDisplayNameAttribute("Y2")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("The Y (horizontal) coordinate at point 2.")> _
  Public Property Y2() As Double
    Get
      Return m_Y2
    End Get
    Set(ByVal Value As Double)
      m_Y2 = Value
    End Set
  End Property
  Private Function ShouldSerializeY2() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'Y2
#Region "DashStyle"
  ''' <summary>
  ''' The value is applied to the pen in GetPen and stored as its integer value, e.g. Dash is
  ''' written as 1 and read back as Dash.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cGraphLine.cDisplayNameAttribute("Line Location Type")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Sets the line type (solid, dashed, etc.).")> _
  Public Property DashStyle() As Drawing.Drawing2D.DashStyle
    Get
      Return m_DashStyle
    End Get
    Set(ByVal Value As Drawing.Drawing2D.DashStyle)
      m_DashStyle = Value
    End Set
  End Property
  Private Function ShouldSerializeDashStyle() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function

#End Region 'DashStyle

#Region "LineWidth"
  ''' <summary>
  ''' The unit attribute carries a minimum check that rejects values of 0 or less. The setter itself
  ''' stores any Integer assigned in code.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0.0, 0)> _
  <cGraphLine.cDisplayNameAttribute("Line Width")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Sets the line width in pixels")> _
  Public Property LineWidth() As Integer
    Get
      Return m_LineWidth
    End Get
    Set(ByVal Value As Integer)
      m_LineWidth = Value
    End Set
  End Property
  Private Function ShouldSerializeLineWidth() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'LineWidth

#Region "LineColor"
  ''' <summary>
  ''' The Color structure is written and read directly through the stream's Color overloads, not as
  ''' an integer.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)> _
  <cGraphLine.cDisplayNameAttribute("Line Color")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Sets the line color")> _
  Public Property LineColor() As System.Drawing.Color
    Get
      Return m_LineColor
    End Get
    Set(ByVal Value As Drawing.Color)
      m_LineColor = Value
    End Set
  End Property
  Private Function ShouldSerializeLineColor() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'LineColor
#Region "Visible"
  ''' <summary>
  ''' The yes/no converter and TextYesNo unit display the Boolean as text rather than True/False.
  ''' </summary>
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))> _
  <cUnit(cDisplayUnit.eType.TextYesNo)> _
  <cGraphLine.cDisplayNameAttribute("Visible")> _
  <cGraphLine.cCategoryAttribute("Default")> _
  <cGraphLine.cDescriptionAttribute("Toggles line visibility")> _
  Public Property Visible() As Boolean
    Get
      Return m_Visible
    End Get
    Set(ByVal Value As Boolean)
      m_Visible = Value
    End Set
  End Property
  Private Function ShouldSerializeVisible() As Boolean
    Return False 'allows other tabs (Me.ShouldSerialize<table objects> to trigger serialization of their own
  End Function
#End Region 'Visible
#End Region 'Properties
#Region " Read "
  ''' <summary>
  ''' Reads back what WriteSelf wrote, in the same order: version, base data, then own fields. Enum
  ''' fields come back as integers and are cast by number, so a stored 2 for m_DashStyle becomes
  ''' DashStyle.Dot.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
    Dim LVersion As Integer
    Dim LEnumAsInt As Integer
    With stream
      ' ReadStart and ReadEnd bracket the block that WriteStart and WriteEnd wrote.
      .ReadStart()

      'Version Number
      .Read("s_ClassVersion", LVersion)
      'Unknown Version
      If (LVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)

      ' Versions above 1 were rejected just above. A stored 0 or a negative value falls through to
      ' the Else branch and also throws.
      If (LVersion = 1) Then
        ' The base data sits between the version and the own fields in the stream, so it must be
        ' read at exactly this point.
        MyBase.ReadSelf(stream)
        .Read("m_LineType", LEnumAsInt) : Me.m_LineType = CType(LEnumAsInt, cGraph.eLineType)
        .Read("m_LineLayer", LEnumAsInt) : Me.m_LineLayer = CType(LEnumAsInt, cGraph.eLineLayer)
        .Read("m_X1", Me.m_X1)
        .Read("m_Y1", Me.m_Y1)
        .Read("m_X2", Me.m_X2)
        .Read("m_Y2", Me.m_Y2)
        .Read("m_DashStyle", LEnumAsInt) : Me.m_DashStyle = CType(LEnumAsInt, Drawing.Drawing2D.DashStyle)
        .Read("m_LineWidth", Me.m_LineWidth)
        .Read("m_LineColor", Me.m_LineColor)
        .Read("m_Visible", Me.m_Visible)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()
    End With
  End Sub
#End Region
#Region " Write "
  ''' <summary>
  ''' Writes the runtime type name, the version, the base data, then each field. The enums are
  ''' written through CInt so ReadSelf can cast them back.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
    With stream
      ' The block is tagged with the runtime type name, so a subclass instance writes its own name
      ' here.
      .WriteStart(Me.GetType().ToString)
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)
      .Write("m_LineType", CInt(m_LineType))
      .Write("m_LineLayer", CInt(m_LineLayer))
      .Write("m_X1", m_X1)
      .Write("m_Y1", m_Y1)
      .Write("m_X2", m_X2)
      .Write("m_Y2", m_Y2)
      .Write("m_DashStyle", CInt(m_DashStyle))
      .Write("m_LineWidth", m_LineWidth)
      .Write("m_LineColor", m_LineColor)
      .Write("m_Visible", m_Visible)

      .WriteEnd()
    End With
  End Sub
#End Region
#Region " GetPen "
  ''' <summary>
  ''' A new Pen is built on each call from the colour, the width (converted from Integer) and the
  ''' dash style. Pen is disposable, so the caller owns it and should dispose it after drawing.
  ''' </summary>
  Public Function GetPen() As Drawing.Pen
    Dim LPen As New Drawing.Pen(m_LineColor, m_LineWidth)
    LPen.DashStyle = m_DashStyle
    Return LPen
  End Function
#End Region

End Class 'cGraphLine

''' <summary>
''' The expandable converter lets the property grid open the collection and show its contents.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class cGraphLineCollection
  Inherits cModelNamedCollection(Of cGraphLine)

#Region " Class Version for Read and Write "
  ''' <summary>
  ''' Versions the collection's own wrapper separately from the item version in cGraphLine.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1
#End Region
#Region " Collection Commands "
  ''' <summary>
  ''' Both flags go to the base constructor in every constructor, so the deletion rules are the same
  ''' however the collection is created.
  ''' </summary>
  Private Const s_OKToDeleteLastItem As Boolean = True
  Private Const s_OKToDeleteWithCommonTos As Boolean = False
#End Region

#Region " Constructor "
  Public Sub New()
    Me.New(True)
  End Sub
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)
    If (DoInitialize) Then
      Initialize()
    End If
  End Sub
#End Region
#Region " Copy Constructor "
  Public Sub New(ByVal value As cGraphLineCollection)
    MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)

    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub
  Public Overrides Function Clone() As cModelBase
    Return New cGraphLineCollection(Me)
  End Function
  ''' <summary>
  ''' No item fields are copied here. When value is not a cGraphLineCollection (including Nothing),
  ''' only the root name is set to "GraphLine". When it is one, m_RootName is left as the base copy
  ''' produced it.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim LInitializeMe As Boolean = True
    If value IsNot Nothing Then
      Dim LValue = TryCast(value, cGraphLineCollection)
      If LValue IsNot Nothing Then LInitializeMe = False
    End If

    If (LInitializeMe) Then
      Me.m_RootName = "GraphLine"
    End If
  End Sub
#End Region
#Region " Hook Up Containers "
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()

  End Sub
#End Region
#Region " Fill Required Items "
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()

  End Sub
#End Region
#Region " Read "
  ''' <summary>
  ''' Same version gate as cGraphLine: above 1 throws, and only 1 is handled. The base then reads
  ''' the items between ReadStart and ReadEnd.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
    Dim LVersion As Integer
    With stream
      .ReadStart()

      'Version Number
      .Read("s_ClassVersion", LVersion)
      'Unknown Version
      If LVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)

      If LVersion = 1 Then
        MyBase.ReadSelf(stream)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()
    End With
  End Sub
#End Region
#Region " Write "
  ''' <summary>
  ''' The layout is the type name, the version, then the base collection's data. ReadSelf must
  ''' consume it in that order.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)
    With stream
      .WriteStart(Me.GetType().ToString)
      .Write("s_ClassVersion", s_ClassVersion)

      MyBase.WriteSelf(stream)

      .WriteEnd()
    End With
  End Sub
#End Region


End Class
