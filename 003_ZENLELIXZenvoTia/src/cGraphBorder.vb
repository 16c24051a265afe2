' Holds the border settings of a graph: whether it is visible, its line color and its line width
' in pixels, with defaults of hidden, black and 2. The constructors either run Initialize or copy
' another border through InitializeMeFrom, then SetContainers and CommonToUpdate. ReadSelf and
' WriteSelf stream a version number, then the base data, then the three fields in the same order,
' and reading throws for any version but 1. The nested BorderConverter shows a border in a
' property grid as the yes/no text of its Visible flag. It turns edited text back into the
' visibility of the matching border held by the cGraph being edited.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

''' <summary>
''' The property grid uses BorderConverter for this type, both for the row text and for the order of
''' the three child properties.
''' </summary>
<TypeConverter(GetType(cGraphBorder.BorderConverter))> _
Public Class cGraphBorder
  Inherits cModelBase

  ''' <summary>
  ''' WriteSelf writes this number first and ReadSelf accepts only an exact match. Raising it
  ''' without adding a branch for older values in ReadSelf would make every stored border fail to
  ''' load.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1

  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' Passing False skips Initialize, so the caller must fill the fields itself, for example by
  ''' reading them from a stream.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)

    If DoInitialize Then
      Initialize()
    End If
  End Sub

  ''' <summary>
  ''' Copy constructor used by Clone. If value is Nothing, InitializeMeFrom falls back to the
  ''' defaults instead of copying.
  ''' </summary>
  Public Sub New(ByVal value As cGraphBorder)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub

  ''' <summary>
  ''' All three fields are value types (Boolean, Color, Integer), so the copy shares no state with
  ''' the original border.
  ''' </summary>
  Public Overrides Function Clone() As cModelBase
    Return New cGraphBorder(Me)
  End Function

  ''' <summary>
  ''' The base part is copied first. The three fields are copied only when value is a cGraphBorder;
  ''' for Nothing or any other cModelBase type they get the defaults hidden, black and width 2.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim SetDefaults As Boolean = True

    If Not value Is Nothing Then
      Dim CC As cGraphBorder = TryCast(value, cGraphBorder)

      If Not CC Is Nothing Then
        SetDefaults = False
        Me.m_Visible = CC.m_Visible
        Me.m_LineColor = CC.m_LineColor
        Me.m_LineWidth = CC.m_LineWidth
      End If
    End If

    If SetDefaults Then
      Me.m_Visible = False
      Me.m_LineColor = Color.Black
      Me.m_LineWidth = 2
    End If

  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

#Region " Properties "

  Private m_Visible As Boolean

  ''' <summary>
  ''' Visible is the only property that BorderConverter reads or sets from row text.
  ''' cYesNoTypeConverter shows it as yes/no text rather than True/False.
  ''' </summary>
  <Browsable(True), cDescription("Toggles border visibility"), System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter)), cDisplayName("Visible"), _
    cCategory("Default")>
  <cUnit(cDisplayUnit.eType.TextYesNo)> _
  Public Property Visible() As Boolean
    Get
      Return m_Visible
    End Get
    Set(ByVal Value As Boolean)
      m_Visible = Value
    End Set
  End Property

  Private m_LineColor As Color

  <Browsable(True), cDescription("Sets border line color"), cDisplayName("Line Color"), cCategory("Default")>
  <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)>
  Public Property LineColor() As Color
    Get
      Return m_LineColor
    End Get
    Set(ByVal value As Color)
      m_LineColor = value
    End Set
  End Property

  Private m_LineWidth As Integer

  ''' <summary>
  ''' The cUnit attribute declares that the width must be greater than 0. The setter itself accepts
  ''' any Integer, including 0 and negative values.
  ''' </summary>
  <Browsable(True), cDescription("Sets border line width in pixels"), cDisplayName("Line Width"), cCategory("Default")>
  <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0, 0)>
  Public Property LineWidth() As Integer
    Get
      Return m_LineWidth
    End Get
    Set(ByVal Value As Integer)
      m_LineWidth = Value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' The read order must mirror WriteSelf: version, base data, Visible, LineColor, LineWidth. For
  ''' example, a stored version of 2 or 0 throws UnknownVersion before any field is read, and
  ''' ReadEnd is then not reached.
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

        ' Read member variables here.
        .Read("m_Visible", Me.m_Visible)
        .Read("m_LineColor", Me.m_LineColor)
        .Read("m_LineWidth", Me.m_LineWidth)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()

    End With

  End Sub

  ''' <summary>
  ''' The section is opened with the runtime type name, so a subclass would write its own name here.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    With stream
      .WriteStart(Me.GetType.ToString())

      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)

      .Write("m_Visible", Me.m_Visible)
      .Write("m_LineColor", Me.m_LineColor)
      .Write("m_LineWidth", Me.m_LineWidth)


      .WriteEnd()

    End With

  End Sub

  ''' <summary>
  ''' Returns empty text. The grid row text comes from BorderConverter.ConvertTo, not from this
  ''' method.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return ""
  End Function

#Region " Type Converter "

  Friend Class BorderConverter
    Inherits cPropertyNameSorterBase


    ''' <summary>
    ''' The property names come from lambdas, so a renamed property stays in the list. The grid
    ''' order is Visible, LineColor, LineWidth.
    ''' </summary>
    Public Sub New()
      SortOrder = New String() {
        GetPropertyName(Of cGraphBorder, Boolean)(Function(obj) obj.Visible),
        GetPropertyName(Of cGraphBorder, Color)(Function(obj) obj.LineColor),
        GetPropertyName(Of cGraphBorder, Int32)(Function(obj) obj.LineWidth)
      }
    End Sub

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
      If (sourceType Is GetType(System.String)) Then
        Return True
      End If
      Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    ''' <summary>
    ''' Case is ignored. Text starting with "T" (such as "True" or "t") or equal to the row's own
    ''' yes text shows the border. Any other text, empty included, hides it. The border already
    ''' held by the graph is changed in place and returned, not a copy.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

      If TypeOf (value) Is String Then
        ' There is no context so just evaluate straight value
        If context Is Nothing Then
          ' Without a context there is no graph to look in, so the raw string comes back rather
          ' than a cGraphBorder.
          Return value
        End If

        Dim BorderString As String = CType(value, System.String)
        ' The new cGraph is discarded at once. context.Instance must be a cGraph or the CType
        ' throws InvalidCastException.
        Dim GraphItem As New cGraph
        GraphItem = CType(context.Instance, cGraph)

        ' When the property name matches none of the three cases, this fresh default border is the
        ' one changed and returned, and no graph border is touched.
        Dim Border As New cGraphBorder

        Select Case context.PropertyDescriptor.Name
          Case "Border"
            Border = GraphItem.Border
          Case "PlotBorder"
            Border = GraphItem.PlotBorder
          Case "LegendBorder"
            Border = GraphItem.LegendBorder
        End Select

        ' Examples: "t" or "TRUE" give visible, "False" and "" give hidden, and text equal to
        ' DBYesNo(True), compared ignoring case, gives visible.
        If BorderString.StartsWith("T", StringComparison.OrdinalIgnoreCase) OrElse _
          StrComp(BorderString, fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then
          Border.Visible = True
        Else
          Border.Visible = False
        End If

        Return Border
      Else
        Return MyBase.ConvertFrom(context, culture, value)
      End If

    End Function

    ' This function will handle the conversion of the object to a string for the PropertyGrid
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
      ' Without a context the value passes through unchanged. Otherwise value must be a
      ' cGraphBorder, destinationType is ignored, and the result is always the yes/no text for
      ' Visible.
      If context Is Nothing Then
        Return value
      End If
      Dim Border As cGraphBorder = CType(value, cGraphBorder)
      Return fFormBaseZero.DBYesNo(Border.Visible)
    End Function

    ' This function specifies that conversion to the destination type is possible.
    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
      If destinationType Is GetType(cGraphBorder) Then
        Return True
      End If
      Return MyBase.CanConvertTo(context, destinationType)
    End Function

  End Class

#End Region

#Region "Attribute Classes"

  ''' <summary>
  ''' Each nested attribute class passes its argument to its base class and reports cGraphBorder
  ''' through MyType. Inside this class, the short names used on the properties (cDescription,
  ''' cCategory, cDisplayName) resolve to these nested classes.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase

    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphBorder))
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
        Return (GetType(cGraphBorder))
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
        Return (GetType(cGraphBorder))
      End Get
    End Property

  End Class

  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase

    ''' <summary>
    ''' RepeatFieldAtTableBreaks is optional and defaults to False.
    ''' </summary>
    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return (GetType(cGraphBorder))
      End Get
    End Property

  End Class

#End Region

End Class
