Imports System.ComponentModel

''' <summary>
''' The property grid lists this class's properties in the order given by PropertyNameSorter.
''' </summary>
<TypeConverter(GetType(cTableConditionalFormat.PropertyNameSorter))>
Public MustInherit Class cTableConditionalFormat
  Inherits cModelBase

#Region " Constants / Variables "

  Private Const s_ClassVersion As Integer = 1
  ''' <summary>
  ''' Holds the Name of the form this rule was built from. It is copied from m_Form in the column
  ''' constructor, shared by copies, and set to an empty string when no source rule is given.
  ''' </summary>
  Friend m_FormName As String
  ''' <summary>
  ''' Holds the units type of the column the rule came from. GetDescriptionList reads it to choose
  ''' the operator list, and it falls back to Text when the rule is not built from a column or
  ''' another rule.
  ''' </summary>
  Friend m_ColumnUnitsType As cDisplayUnit.eType
  ''' <summary>
  ''' Refers to the editing form, which this object does not own. The copy constructor passes the
  ''' same reference on, so every copy points at one form.
  ''' </summary>
  Friend m_Form As fTableConditionalFormatting
  ''' <summary>
  ''' Holds the selected operator. SetAttributes reads it to decide which rows the grid shows, and
  ''' the value None hides every row except Operation.
  ''' </summary>
  Friend m_Operation As cTable.eTableOperation
  ''' <summary>
  ''' Holds the first operand as text. When built from a column it is already converted to table
  ''' display units, so the grid shows it in those units.
  ''' </summary>
  Friend m_Value1 As String
  ''' <summary>
  ''' Holds the second operand, which SetAttributes shows only for Between and NotBetween.
  ''' </summary>
  Friend m_Value2 As String
  ''' <summary>
  ''' Holds the flag that gates CellBackColor. The colour is shown only while this is True and the
  ''' operator is not None.
  ''' </summary>
  Friend m_ChangeCellBackColor As Boolean
  Friend m_CellBackColor As System.Drawing.Color
  ''' <summary>
  ''' Holds the flag that gates FontColor in the same way as m_ChangeCellBackColor gates
  ''' CellBackColor.
  ''' </summary>
  Friend m_ChangeFontColor As Boolean
  Friend m_FontColor As System.Drawing.Color
  ''' <summary>
  ''' Holds the four font style flags, each set independently and shown whenever an operator is
  ''' chosen.
  ''' </summary>
  Friend m_FontBold As Boolean
  Friend m_FontItalic As Boolean
  Friend m_FontUnderline As Boolean
  Friend m_FontStrikeOut As Boolean

  Private Const CategoryCondition As String = "Condition Data\2"
  Private Const CategoryConditionFormat As String = "Formatting When Condition Is Satisfied\1"

#End Region


#Region " cModelBase Methods "

  ''' <summary>
  ''' Builds the object with its defaults by routing through the Boolean constructor with True.
  ''' </summary>
  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' With DoInitialize False, Initialize is skipped and the fields keep their language defaults
  ''' (Nothing, False, 0) until the caller fills them.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)
    If DoInitialize Then Initialize()
  End Sub

  ''' <summary>
  ''' Copies rule number ConditionalFormatItemIndex from the column, with values converted to
  ''' table display units. MyForm must not be Nothing, since its Name is read.
  ''' </summary>
  Public Sub New(ByVal column As cColumn, ByVal ConditionalFormatItemIndex As Integer, ByRef MyForm As fTableConditionalFormatting)
    MyBase.New(False)
    ' The rule's container is the form's model, not the column.
    Me.Container = MyForm.Model
    ' Initialize fills the defaults first; the lines below then overwrite them.
    Initialize()
    ' The column's current units decide in GetDescriptionList whether the like operators are
    ' offered.
    m_ColumnUnitsType = column.Units.CurrentUnitsType
    ' The operator is copied unchanged, while the two values below go through the column's unit
    ' conversion for the same index.
    m_Operation = column.ConditionalFormatItem(ConditionalFormatItemIndex)
    m_Value1 = column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatItemIndex)
    m_Value2 = column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatItemIndex)
    ' The flags, colours and font styles are copied as stored on the column for this index, with
    ' no conversion.
    m_ChangeCellBackColor = column.ConditionalFormatChangeCellBackColor(ConditionalFormatItemIndex)
    m_CellBackColor = column.ConditionalFormatCellBackColor(ConditionalFormatItemIndex)
    m_ChangeFontColor = column.ConditionalFormatChangeFontColor(ConditionalFormatItemIndex)
    m_FontColor = column.ConditionalFormatFontColor(ConditionalFormatItemIndex)
    m_FontBold = column.ConditionalFormatFontBold(ConditionalFormatItemIndex)
    m_FontItalic = column.ConditionalFormatFontItalic(ConditionalFormatItemIndex)
    m_FontUnderline = column.ConditionalFormatFontUnderline(ConditionalFormatItemIndex)
    m_FontStrikeOut = column.ConditionalFormatFontStrikeOut(ConditionalFormatItemIndex)
    ' The form reference is stored last, and its Name is cached next to it in m_FormName.
    m_Form = MyForm
    m_FormName = m_Form.Name
  End Sub

  ''' <summary>
  ''' Makes a copy by running three steps in order: InitializeMeFrom copies every field from value,
  ''' then SetContainers runs, then CommonToUpdate. Initialize is not called, so nothing is reset to
  ''' defaults after the copy. If value is Nothing, InitializeMeFrom takes its default branch
  ''' instead.
  ''' </summary>
  Public Sub New(ByVal value As cTableConditionalFormat)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub


  ''' <summary>
  ''' Calls the base first, then copies this class's fields only when value is a
  ''' cTableConditionalFormat. For example, if value is Nothing or a different cModelBase subclass,
  ''' TryCast yields Nothing, DefaultInitialize stays True, and every field is reset to the defaults
  ''' below.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    Dim DefaultInitialize As Boolean = True
    MyBase.InitializeMeFrom(value)
    If Not value Is Nothing Then
      ' TryCast returns Nothing instead of throwing when value has another type, and that leads to
      ' the default branch.
      Dim MyValue As cTableConditionalFormat = TryCast(value, cTableConditionalFormat)
      If Not MyValue Is Nothing Then
        DefaultInitialize = False
        ' The copy refers to the same form object as the source.
        m_Form = MyValue.m_Form
        m_FormName = MyValue.m_FormName
        m_ColumnUnitsType = MyValue.m_ColumnUnitsType
        m_Operation = MyValue.m_Operation
        m_Value1 = MyValue.m_Value1
        m_Value2 = MyValue.m_Value2
        m_ChangeCellBackColor = MyValue.m_ChangeCellBackColor
        m_CellBackColor = MyValue.m_CellBackColor
        m_ChangeFontColor = MyValue.m_ChangeFontColor
        m_FontColor = MyValue.m_FontColor
        m_FontBold = MyValue.m_FontBold
        m_FontItalic = MyValue.m_FontItalic
        m_FontUnderline = MyValue.m_FontUnderline
        m_FontStrikeOut = MyValue.m_FontStrikeOut
      End If
    End If
    ' These defaults give Operation None, which makes SetAttributes hide every other row until an
    ' operator is picked.
    If DefaultInitialize Then
      m_Form = Nothing
      m_FormName = ""
      m_ColumnUnitsType = cDisplayUnit.eType.Text
      m_Operation = cTable.eTableOperation.None
      m_Value1 = ""
      m_Value2 = ""
      m_ChangeCellBackColor = False
      ' These colours take effect only once ChangeCellBackColor or ChangeFontColor is set to
      ' True.
      m_CellBackColor = System.Drawing.Color.Cyan
      m_ChangeFontColor = False
      m_FontColor = System.Drawing.Color.Red
      m_FontBold = False
      m_FontItalic = False
      m_FontUnderline = False
      m_FontStrikeOut = False
    End If
  End Sub

  ''' <summary>
  ''' Adds nothing to the base behaviour and only defers to it.
  ''' </summary>
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  ''' <summary>
  ''' Adds nothing to the base behaviour and only defers to it.
  ''' </summary>
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

#End Region

#Region " Methods "

  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    Throw New cException(cException.eType.NotImplemented)
  End Sub

  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    Throw New cException(cException.eType.NotImplemented)
  End Sub

  ''' <summary>
  ''' An empty PropertyName refreshes every rule below. Otherwise only the rules tied to the
  ''' changed property run.
  ''' </summary>
  Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)

    ' The base rules run first, so the browsable settings made below take precedence over any the
    ' base set for these properties.
    MyBase.SetAttributes(PropertyName, setAttributesFor)

    If PropertyName = "" Or Me.ContainsProperty(PropertyName, Function(obj As cTableConditionalFormat) obj.Operation) Then
      ' With no operator chosen, every field except Operation is hidden.
      If m_Operation = cTable.eTableOperation.None Then
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value1, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value2, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.ChangeCellBackColor, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.CellBackColor, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.ChangeFontColor, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontColor, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontBold, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontItalic, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontUnderline, False)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontStrikeOut, False)
      Else
        Select Case m_Operation
          ' Null and NotNull need no value, Between and NotBetween need two, and every other
          ' operator needs one.
          Case cTable.eTableOperation.Null, cTable.eTableOperation.NotNull
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value1, False)
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value2, False)
          Case cTable.eTableOperation.None
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value1, False)
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value2, False)
          Case cTable.eTableOperation.Between, cTable.eTableOperation.NotBetween
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value1, True)
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value2, True)
          Case Else
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value1, True)
            Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.Value2, False)
        End Select
        ' Once an operator is chosen, both Change flags and all four font styles are always shown.
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.ChangeCellBackColor, True)
        ' Each colour picker shows only while its Change flag is True.
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.CellBackColor, m_ChangeCellBackColor)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.ChangeFontColor, True)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontColor, m_ChangeFontColor)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontBold, True)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontItalic, True)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontUnderline, True)
        Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontStrikeOut, True)
        ' The description is rebuilt on every call, so the wildcard hint appears only for IsLike
        ' and NotLike.
        Dim NewDescription As String = "The value used together with the operator to define the condition."
        ' For example, with IsLike the description gains the wildcard sentence. After a switch to
        ' Equals it is rebuilt from the base text alone, so the hint does not linger.
        Select Case m_Operation
          Case cTable.eTableOperation.IsLike, cTable.eTableOperation.NotLike
            NewDescription &= Space(1) & "If desired, use * or % at start and/or end of value as a wildcard."
        End Select
        ' Only Value1's description is rewritten, and Value2 keeps whatever description it already
        ' has.
        Me.ModifyAttributeDescription(Function(obj As cTableConditionalFormat) obj.Value1, NewDescription)
      End If
    End If

    If PropertyName = "" Or Me.ContainsProperty(PropertyName, Function(obj As cTableConditionalFormat) obj.ChangeCellBackColor) Then
      ' This is checked again when the flag changes. The operator test keeps the colour hidden
      ' while Operation is None.
      Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.CellBackColor, m_ChangeCellBackColor And Not (m_Operation = cTable.eTableOperation.None))
    End If

    If PropertyName = "" Or Me.ContainsProperty(PropertyName, Function(obj As cTableConditionalFormat) obj.ChangeFontColor) Then
      ' Applies the same rule to FontColor: it is visible only when ChangeFontColor is True and an
      ' operator other than None is set.
      Me.ModifyAttributeBrowsable(Function(obj As cTableConditionalFormat) obj.FontColor, m_ChangeFontColor And Not (m_Operation = cTable.eTableOperation.None))
    End If

  End Sub

  ''' <summary>
  ''' Passes the conversion to the base unchanged, so these properties use the base rules for units
  ''' and formatting.
  ''' </summary>
  Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ConvertUnits As Boolean, ShowFormatted As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
    Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
  End Function

  ''' <summary>
  ''' Passes the conversion to the base unchanged, in the same way as ConvertTo.
  ''' </summary>
  Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ConvertUnits As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing, Optional MyEnumType As Type = Nothing) As Object
    Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
  End Function

  ''' <summary>
  ''' For Operation, builds the dropdown from the eTableOperation enum in its declared order, using
  ''' each value's description text. Every other property gets its list from the base.
  ''' </summary>
  Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
    ' IsLike and NotLike are listed only when the column's units are text.
    Dim UnitsAreText As Boolean = cDisplayUnit.UnitsTypeIsText(m_ColumnUnitsType)
    Select Case True
      Case Me.ContainsProperty(PropertyName, Function(obj As cTableConditionalFormat) obj.Operation)
        ' The array starts with one entry per enum value. If the enum had 10 values on a
        ' non-text column, 8 entries would be filled, Index would end at 7, and the array would
        ' be cut to 8.
        ReDim DescriptionList(System.Enum.GetValues(GetType(cTable.eTableOperation)).Length - 1)
        ' Index starts at -1 so the first entry lands in slot 0. Index then always names the last
        ' filled slot, which lets the resize below cut the array to exactly the entries written.
        Dim Index As Integer = -1
        For Each EnumValue As cTable.eTableOperation In System.Enum.GetValues(GetType(cTable.eTableOperation))
          ' This test excludes only the two like operators. Every other enum value, None included,
          ' is always added.
          If EnumValue = cTable.eTableOperation.IsLike Or EnumValue = cTable.eTableOperation.NotLike Then
            If UnitsAreText Then
              Index += 1
              ' The text is whatever cEnumTypeConverter reports for the value, so the list holds
              ' descriptions rather than raw enum names.
              DescriptionList(Index) = cEnumTypeConverter.GetEnumDescription(EnumValue, False)
            End If
          Else
            Index += 1
            DescriptionList(Index) = cEnumTypeConverter.GetEnumDescription(EnumValue, False)
          End If
        Next
        ' Only resized when entries were skipped, so unused entries do not reach the list.
        If Not (Index = UBound(DescriptionList)) Then ReDim Preserve DescriptionList(Index)
      Case Else
        ' Any other property name falls through to the base, which fills DescriptionList and may
        ' set SortType.
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Select
  End Sub

#End Region 'Methods

#Region "Properties"

  ''' <summary>
  ''' Each property must be supplied by a subclass. SetAttributes, GetDescriptionList and
  ''' PropertyNameSorter find these properties through lambdas, so renaming one changes the name
  ''' those calls use.
  ''' </summary>
  Public MustOverride Property Operation() As cTable.eTableOperation
  Public MustOverride Property Value1() As String
  Public MustOverride Property Value2() As String
  Public MustOverride Property ChangeCellBackColor() As Boolean
  Public MustOverride Property CellBackColor() As System.Drawing.Color
  Public MustOverride Property ChangeFontColor() As Boolean
  Public MustOverride Property FontColor() As System.Drawing.Color
  Public MustOverride Property FontBold() As Boolean
  Public MustOverride Property FontItalic() As Boolean
  Public MustOverride Property FontUnderline() As Boolean
  Public MustOverride Property FontStrikeOut() As Boolean

#End Region 'Properties

#Region "Property Name Sorter"

  ''' <summary>
  ''' Referenced by the TypeConverter attribute on the class, so the grid orders rows from this
  ''' SortOrder instead of alphabetically.
  ''' </summary>
  Public Class PropertyNameSorter
    Inherits cPropertyNameSorterBase

    Public Sub New()
      MyBase.New()

      ' Rows appear in this order, so each Change flag comes just before the colour it controls.
      Me.SortOrder = {Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.Operation),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.Value1),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.Value2),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.ChangeCellBackColor),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.CellBackColor),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.ChangeFontColor),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.FontColor),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.FontBold),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.FontItalic),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.FontUnderline),
                      Me.GetPropertyName(Function(obj As cTableConditionalFormat) obj.FontStrikeOut)}
    End Sub

  End Class

#End Region

End Class
