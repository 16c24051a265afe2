' Holds a graph's mouse crosshair settings: the user-editable type, line color, line width and
' whether the crosshairs stay shown after the mouse leaves the plot area. It also keeps hidden
' state for the current coordinates and for the point where the mouse left the picture box.
' Construction and copying work as in the other model classes, with defaults of no crosshairs,
' black, width 1, not kept visible and all coordinates 0. ReadSelf and WriteSelf stream a version,
' the base data, the type as an integer and then the remaining fields in matching order.
' InParentPlotArea is neither copied nor streamed. The nested CrossHairConverter shows the type's
' description in a property grid and sets the type from the first letter of edited text.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

''' <summary>
''' The grid uses CrossHairConverter for the row text and for the order of the four user-editable
''' properties.
''' </summary>
<TypeConverter(GetType(cGraphCrossHairs.CrossHairConverter))> _
Public Class cGraphCrossHairs
  Inherits cModelBase

  ''' <summary>
  ''' ReadSelf accepts only this exact number. Changing it requires a read branch for the old value,
  ''' or existing data fails with UnknownVersion.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1

  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' Passing False skips Initialize, so the fields must be filled by the caller, for example from a
  ''' stream.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)

    If DoInitialize Then
      Initialize()
    End If
  End Sub

  ''' <summary>
  ''' Copy constructor used by Clone. If value is Nothing, InitializeMeFrom applies the defaults.
  ''' </summary>
  Public Sub New(ByVal value As cGraphCrossHairs)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    Return New cGraphCrossHairs(Me)
  End Function

  ''' <summary>
  ''' The copy covers the four editable fields and all four coordinates, so a clone keeps the last
  ''' mouse positions. m_InParentPlotArea is not copied, so a copy starts with it False.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim SetDefaults As Boolean = True

    If Not value Is Nothing Then
      Dim CC As cGraphCrossHairs = TryCast(value, cGraphCrossHairs)

      If Not CC Is Nothing Then
        SetDefaults = False
        Me.m_CrossHairType = CC.m_CrossHairType
        Me.m_LineColor = CC.m_LineColor
        Me.m_LineWidth = CC.m_LineWidth
        Me.m_VisibleWhenMouseLeavesPlotArea = CC.m_VisibleWhenMouseLeavesPlotArea
        Me.m_CoordinateX = CC.m_CoordinateX
        Me.m_CoordinateY = CC.m_CoordinateY
        Me.m_CoordinateWhereMouseLeftPicBoxX = CC.m_CoordinateWhereMouseLeftPicBoxX
        Me.m_CoordinateWhereMouseLeftPicBoxY = CC.m_CoordinateWhereMouseLeftPicBoxY
      End If
    End If

    ' Taken for Nothing or for any cModelBase that is not a cGraphCrossHairs.
    If SetDefaults Then
      Me.m_CrossHairType = cGraph.eMouseCrossHairType.None
      Me.m_LineColor = Color.Black
      Me.m_LineWidth = 1
      Me.m_VisibleWhenMouseLeavesPlotArea = False

      Me.m_CoordinateX = 0
      Me.m_CoordinateY = 0
      Me.m_CoordinateWhereMouseLeftPicBoxX = 0
      Me.m_CoordinateWhereMouseLeftPicBoxY = 0
    End If

  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

#Region " Properties "

#Region " User Editable Crosshair Properties "

  ''' <summary>
  ''' Stored and streamed as an Int32; see ReadSelf and WriteSelf.
  ''' </summary>
  Private m_CrossHairType As cGraph.eMouseCrossHairType

  <cDescription("Sets the mouse crosshairs type."), cUnit(cDisplayUnit.eType.Text), cDisplayName("Mouse Crosshairs Type"), _
   cCategory("Default"), Browsable(True)>
  Public Property CrossHairType() As cGraph.eMouseCrossHairType
    Get
      Return m_CrossHairType
    End Get
    Set(ByVal Value As cGraph.eMouseCrossHairType)
      m_CrossHairType = Value
    End Set
  End Property

  Private m_LineColor As Color

  <cDisplayName("Line Color"), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0), _
  Browsable(True), cCategory("Default"), cDescription("Sets mouse crosshair line color")> _
  Public Property LineColor() As Color
    Get
      Return m_LineColor
    End Get
    Set(ByVal value As Color)
      m_LineColor = value
    End Set
  End Property

  Private m_LineWidth As Int32

  ''' <summary>
  ''' The cUnit attribute declares that the width must be greater than 0. The setter itself stores
  ''' any Int32.
  ''' </summary>
  <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0), Browsable(True), cDisplayName("Line Width"), cCategory("Default"), cDescription("Sets mouse crosshair line width in pixels")> _
  Public Property LineWidth() As Int32
    Get
      Return m_LineWidth
    End Get
    Set(ByVal value As Int32)
      m_LineWidth = value
    End Set
  End Property

  Private m_VisibleWhenMouseLeavesPlotArea As Boolean

  ''' <summary>
  ''' cYesNoTypeConverter makes this Boolean show as yes/no text in the grid.
  ''' </summary>
  <Browsable(True), cDisplayName("Visible After Mouse Leave"), cCategory("Default"), TypeConverter(GetType(cYesNoTypeConverter))> _
  <cDescription("True if mouse crosshairs remain visible at their last location before the mouse left the plot area."), cUnit(cDisplayUnit.eType.TextYesNo)> _
  Public Property VisibleWhenMouseLeavesPlotArea() As Boolean
    Get
      Return Me.m_VisibleWhenMouseLeavesPlotArea
    End Get
    Set(ByVal value As Boolean)
      Me.m_VisibleWhenMouseLeavesPlotArea = value
    End Set
  End Property

#End Region

#Region " Private appearance variables "

  ''' <summary>
  ''' Coordinate fields are Friend and hidden from the grid, yet they are copied and streamed like
  ''' the editable settings.
  ''' </summary>
  Private m_CoordinateX As Double

  <Browsable(False)> _
  Friend Property CoordinateX() As Double
    Get
      Return Me.m_CoordinateX
    End Get
    Set(ByVal value As Double)
      Me.m_CoordinateX = value
    End Set
  End Property

  Private m_CoordinateY As Double

  <Browsable(False)> _
  Friend Property CoordinateY() As Double
    Get
      Return Me.m_CoordinateY
    End Get
    Set(ByVal value As Double)
      Me.m_CoordinateY = value
    End Set
  End Property

  ''' <summary>
  ''' Paired with the Y value below; both are set to 0 by the defaults.
  ''' </summary>
  Private m_CoordinateWhereMouseLeftPicBoxX As Double

  <Browsable(False)> _
  Friend Property CoordinateWhereMouseLeftPicBoxX() As Double
    Get
      Return Me.m_CoordinateWhereMouseLeftPicBoxX
    End Get
    Set(ByVal value As Double)
      Me.m_CoordinateWhereMouseLeftPicBoxX = value
    End Set
  End Property

  Private m_CoordinateWhereMouseLeftPicBoxY As Double

  <Browsable(False)> _
  Friend Property CoordinateWhereMouseLeftPicBoxY() As Double
    Get
      Return Me.m_CoordinateWhereMouseLeftPicBoxY
    End Get
    Set(ByVal value As Double)
      Me.m_CoordinateWhereMouseLeftPicBoxY = value
    End Set
  End Property

  ''' <summary>
  ''' Unlike the other fields, this one is outside InitializeMeFrom, ReadSelf and WriteSelf. Every
  ''' new, cloned or loaded instance therefore has False here until it is set.
  ''' </summary>
  Private m_InParentPlotArea As Boolean

#End Region

  <Browsable(False)> _
  Public Property InParentPlotArea As Boolean
    Get
      Return Me.m_InParentPlotArea
    End Get
    Set(ByVal value As Boolean)
      Me.m_InParentPlotArea = value
    End Set
  End Property


#End Region

  ''' <summary>
  ''' Reads in exactly the order WriteSelf writes. Any version other than 1 throws before a field is
  ''' read.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    With stream
      .ReadStart()

      Dim ThisVersion As Integer
      .Read("s_ClassVersion", ThisVersion)

      If ThisVersion > s_ClassVersion Then
        Throw New cException(cException.eType.UnknownVersion)
      ElseIf ThisVersion = s_ClassVersion Then
        ' Read the items from cModelBase level of the class here.
        MyBase.ReadSelf(stream)

        Dim TheType As Int32

        ' Read member variables here.
        .Read("m_CrossHairType", TheType)
        ' CType does not check the number against the enum's members, so whatever Int32 was stored
        ' ends up in the field.
        m_CrossHairType = CType(TheType, cGraph.eMouseCrossHairType)

        .Read("m_LineColor", Me.m_LineColor)
        .Read("m_LineWidth", Me.m_LineWidth)
        .Read("m_VisibleWhenMouseLeavesPlotArea", Me.m_VisibleWhenMouseLeavesPlotArea)
        .Read("m_CoordinateX", Me.m_CoordinateX)
        .Read("m_CoordinateY", Me.m_CoordinateY)
        .Read("m_CoordinateWhereMouseLeftPicBoxX", Me.m_CoordinateWhereMouseLeftPicBoxX)
        .Read("m_CoordinateWhereMouseLeftPicBoxY", Me.m_CoordinateWhereMouseLeftPicBoxY)
       
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()

    End With

  End Sub

  ''' <summary>
  ''' The type is written with CInt so that it matches the Int32 read in ReadSelf.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    With stream
      .WriteStart(Me.GetType.ToString())

      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)

      .Write("m_CrossHairType", CInt(m_CrossHairType))

      .Write("m_LineColor", Me.m_LineColor)
      .Write("m_LineWidth", Me.m_LineWidth)
      .Write("m_VisibleWhenMouseLeavesPlotArea", Me.m_VisibleWhenMouseLeavesPlotArea)
      .Write("m_CoordinateX", Me.m_CoordinateX)
      .Write("m_CoordinateY", Me.m_CoordinateY)

      .Write("m_CoordinateWhereMouseLeftPicBoxX", Me.m_CoordinateWhereMouseLeftPicBoxX)
      .Write("m_CoordinateWhereMouseLeftPicBoxY", Me.m_CoordinateWhereMouseLeftPicBoxY)

      .WriteEnd()

    End With

  End Sub

  ''' <summary>
  ''' Returns empty text. The grid row text comes from CrossHairConverter.ConvertTo.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return ""
  End Function

#Region " Type Converter "

  Friend Class CrossHairConverter
    Inherits cPropertyNameSorterBase


    ''' <summary>
    ''' The order is CrossHairType, LineColor, LineWidth, VisibleWhenMouseLeavesPlotArea. The names
    ''' come from lambdas, so renames stay in step.
    ''' </summary>
    Public Sub New()
      SortOrder = New String() {
        GetPropertyName(Of cGraphCrossHairs, cGraph.eMouseCrossHairType)(Function(obj) obj.CrossHairType),
        GetPropertyName(Of cGraphCrossHairs, Color)(Function(obj) obj.LineColor),
        GetPropertyName(Of cGraphCrossHairs, Int32)(Function(obj) obj.LineWidth),
        GetPropertyName(Of cGraphCrossHairs, System.Boolean)(Function(obj) obj.VisibleWhenMouseLeavesPlotArea)
      }
    End Sub

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
      If (sourceType Is GetType(System.String)) Then
        Return True
      End If
      Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    ''' <summary>
    ''' Only the first letter counts, ignoring case. "horizontal" gives Horizontal, "v" gives
    ''' Vertical, "Both" gives Both, and "", "None" or "X" give None. For the property
    ''' "MouseCrossHairs" the graph's own object is changed in place and returned; any other name
    ''' changes a fresh default object.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

      If TypeOf (value) Is String Then
        ' There is no context so just evaluate straight value
        If context Is Nothing Then
          Return value
        End If

        Dim CrossHairString As String = CType(value, System.String)
        Dim GraphItem As New cGraph
        ' context.Instance must be a cGraph or this cast throws; the new cGraph created on the
        ' line above is discarded.
        GraphItem = CType(context.Instance, cGraph)

        Dim CHair As New cGraphCrossHairs

        Select Case context.PropertyDescriptor.Name
          Case "MouseCrossHairs"
            CHair = GraphItem.MouseCrossHairs
        End Select

        ' The length test comes first because Substring(0, 1) throws on an empty string, and
        ' OrElse skips it when the string is empty.
        If CrossHairString.Length = 0 OrElse StrComp("N", CrossHairString.Substring(0, 1), CompareMethod.Text) = 0 Then
          CHair.CrossHairType = cGraph.eMouseCrossHairType.None
        ElseIf StrComp("H", CrossHairString.Substring(0, 1), CompareMethod.Text) = 0 Then
          CHair.CrossHairType = cGraph.eMouseCrossHairType.Horizontal
        ElseIf StrComp("V", CrossHairString.Substring(0, 1), CompareMethod.Text) = 0 Then
          CHair.CrossHairType = cGraph.eMouseCrossHairType.Vertical
        ElseIf StrComp("B", CrossHairString.Substring(0, 1), CompareMethod.Text) = 0 Then
          CHair.CrossHairType = cGraph.eMouseCrossHairType.Both
        Else
          CHair.CrossHairType = cGraph.eMouseCrossHairType.None
        End If

        Return CHair
      Else
        Return MyBase.ConvertFrom(context, culture, value)
      End If

    End Function

    ' This function will handle the conversion of the object to a string for the PropertyGrid
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
      ' Without a context the value is returned unchanged. Otherwise the value must be a
      ' cGraphCrossHairs, destinationType is ignored, and the result is the description of its
      ' type.
      If context Is Nothing Then
        Return value
      End If
      Dim CHair As cGraphCrossHairs = CType(value, cGraphCrossHairs)
      Return cEnumTypeConverter.GetEnumDescription(CHair.CrossHairType, False)
    End Function

    ' This function specifies that conversion to the destination type is possible.
    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
      ' Reports True for a cGraphCrossHairs destination and defers every other type to the base.
      If destinationType Is GetType(cGraphCrossHairs) Then
        Return True
      End If
      Return MyBase.CanConvertTo(context, destinationType)
    End Function

  End Class

#End Region

#Region "Attribute Classes"

  ''' <summary>
  ''' Each nested attribute class passes its argument to its base class and reports cGraphCrossHairs
  ''' through MyType. Inside this class, the short attribute names on the properties resolve to
  ''' these nested classes.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase

    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphCrossHairs))
      End Get
    End Property

  End Class

  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase

    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphCrossHairs))
      End Get
    End Property

  End Class

  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase

    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphCrossHairs))
      End Get
    End Property

  End Class

  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase

    ''' <summary>
    ''' RepeatFieldAtTableBreaks defaults to False when omitted.
    ''' </summary>
    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphCrossHairs))
      End Get
    End Property

  End Class

#End Region

End Class
