''' <summary>
''' One column of a cTable. Its Name is the field name of the DataTable column; it holds the path of
''' property names that leads from the row object to the shown value, the units the column is shown
''' in, three conditional-format slots, the filter-helper entry and the display state.
''' </summary>
Public Class cColumn
    Inherits cModelNamed

    ''' <summary>Number of conditional-format slots of a column.</summary>
    Public Const ConditionalFormatCount As Integer = 3

    Private m_PropertyNames As List(Of String)
    Private m_PropertyNamePointer As Integer

    ''' <summary>One conditional-format slot: the operation, its values and the cell style it sets.</summary>
    Private Structure sConditionalFormat
        Dim Item As cTable.eTableOperation
        Dim Value1 As String
        Dim Value2 As String
        Dim Value1ConvertedToTableDisplayUnits As String
        Dim Value2ConvertedToTableDisplayUnits As String
        Dim ChangeCellBackColor As Boolean
        Dim CellBackColor As Color
        Dim ChangeFontColor As Boolean
        Dim FontColor As Color
        Dim FontBold As Boolean
        Dim FontItalic As Boolean
        Dim FontUnderline As Boolean
        Dim FontStrikeOut As Boolean
    End Structure
    Private m_ConditionalFormats() As sConditionalFormat

#Region "Methods_New"
    Public Sub New()
        MyClass.New(True)
    End Sub

    Public Sub New(DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' A column of the table type tableType that shows propertyName under the field name fieldName.
    ''' The field name is translated in the context of the table type, as cTable does with its name.
    ''' </summary>
    Public Sub New(tableType As Type, propertyName As String, fieldName As String)
        MyClass.New(True)
        m_PropertyNames.Add(propertyName)
        Name = cI18N.GT(fieldName, If(tableType Is Nothing, "", tableType.FullName))
    End Sub

    Public Sub New(value As cColumn)
        MyBase.New(False)
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cColumn(Me)
    End Function

    Protected Overrides Sub InitializeMeFrom(value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim source As cColumn = TryCast(value, cColumn)
        If source IsNot Nothing Then
            m_PropertyNames = New List(Of String)(source.m_PropertyNames)
            m_PropertyNamePointer = source.m_PropertyNamePointer
            Units = source.Units
            UseDisplayUnits = source.UseDisplayUnits
            CurrentLengthUnit = source.CurrentLengthUnit
            CurrentForceUnit = source.CurrentForceUnit
            CurrentTemperatureUnit = source.CurrentTemperatureUnit
            CurrentLengthUnitSpecial = source.CurrentLengthUnitSpecial
            CurrentSpecialUnitName = source.CurrentSpecialUnitName
            CurrentNumberDecimalPlaces = source.CurrentNumberDecimalPlaces
            CurrentNumberSignificantFigures = source.CurrentNumberSignificantFigures
            CurrentZeroTolerance = source.CurrentZeroTolerance
            m_ConditionalFormats = CType(source.m_ConditionalFormats.Clone, sConditionalFormat())
            FilterHelperOperator = source.FilterHelperOperator
            FilterHelperValue = source.FilterHelperValue
            ColumnVisible = source.ColumnVisible
            ColumnDisplayIndex = source.ColumnDisplayIndex
            DefaultColumnDisplayIndex = source.DefaultColumnDisplayIndex
            ValueWasFilledInColumn = source.ValueWasFilledInColumn
            IsReadOnly = source.IsReadOnly
            Browsable = source.Browsable
            Importable = source.Importable
            RepeatAtBreaks = source.RepeatAtBreaks
            Calculator = source.Calculator
            IsTypeChangerColumn = source.IsTypeChangerColumn
            Description = source.Description
            PropertyType = source.PropertyType
            ConverterType = source.ConverterType
            ClassType = source.ClassType
            Return
        End If

        m_PropertyNames = New List(Of String)
        m_PropertyNamePointer = 0
        ' Units stay Nothing until cTable.CreateTable finds the property's cUnit attribute.
        Units = Nothing
        UseDisplayUnits = True
        CurrentLengthUnit = cUnits.eLength.NotApplicable
        CurrentForceUnit = cUnits.eForce.NotApplicable
        CurrentTemperatureUnit = cUnits.eTemperature.NotApplicable
        CurrentLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
        CurrentSpecialUnitName = 0
        CurrentNumberDecimalPlaces = 0
        CurrentNumberSignificantFigures = 0
        CurrentZeroTolerance = 0

        ReDim m_ConditionalFormats(ConditionalFormatCount - 1)
        ' The same defaults as "Remove conditional format" in fTableDisplay: no operation, values
        ' "0", back colour off (cyan, yellow, pink), font colour on (red, blue, green).
        Dim backColors() As Color = {Color.Cyan, Color.Yellow, Color.Pink}
        Dim fontColors() As Color = {Color.Red, Color.Blue, Color.Green}
        For i As Integer = 0 To ConditionalFormatCount - 1
            m_ConditionalFormats(i).Item = cTable.eTableOperation.None
            m_ConditionalFormats(i).Value1 = "0"
            m_ConditionalFormats(i).Value2 = "0"
            m_ConditionalFormats(i).Value1ConvertedToTableDisplayUnits = "0"
            m_ConditionalFormats(i).Value2ConvertedToTableDisplayUnits = "0"
            m_ConditionalFormats(i).ChangeCellBackColor = False
            m_ConditionalFormats(i).CellBackColor = backColors(i)
            m_ConditionalFormats(i).ChangeFontColor = True
            m_ConditionalFormats(i).FontColor = fontColors(i)
        Next

        FilterHelperOperator = cEnumTypeConverter.GetEnumDescription(cTable.eTableOperation.None, False)
        FilterHelperValue = ""

        ColumnVisible = True
        ' -1 until CreateTable gives the column its DataTable ordinal, so a column without a
        ' DataTable column takes no display position.
        ColumnDisplayIndex = -1
        DefaultColumnDisplayIndex = -1
        ValueWasFilledInColumn = False
        IsReadOnly = False
        Browsable = True
        Importable = True
        RepeatAtBreaks = False
        Calculator = False
        IsTypeChangerColumn = False
        Description = ""
        PropertyType = Nothing
        ConverterType = Nothing
        ClassType = Nothing
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region

#Region "Property path"
    ''' <summary>
    ''' Adds the next part of the property path (user-defined tables: a property of the object
    ''' that the previous part returns, or "Inherited TypeName").
    ''' </summary>
    Public Sub AddSubPropertyNameForUserTable(propertyName As String)
        m_PropertyNames.Add(propertyName)
    End Sub

    ''' <summary>Starts the walk through the property path again at its first part.</summary>
    Public Sub ResetPropertyNamePointer()
        m_PropertyNamePointer = 0
    End Sub

    ''' <summary>
    ''' The next part of the property path; "" once every part has been returned.
    ''' </summary>
    Public Function NextPropertyName() As String
        If m_PropertyNamePointer >= m_PropertyNames.Count Then Return ""
        m_PropertyNamePointer += 1
        Return m_PropertyNames(m_PropertyNamePointer - 1)
    End Function

    ''' <summary>The last part of the property path: the property that holds the shown value.</summary>
    Public ReadOnly Property LastPropertyName() As String
        Get
            If m_PropertyNames.Count = 0 Then Return ""
            Return m_PropertyNames(m_PropertyNames.Count - 1)
        End Get
    End Property
#End Region

#Region "Units"
    ''' <summary>The cUnit attribute of the column's property (its units type and limits).</summary>
    Public Property Units As cUnitAttribute

    ''' <summary>
    ''' True: the column follows the model's current display unit set. False: it is shown in the
    ''' Current* units of this column.
    ''' </summary>
    Public Property UseDisplayUnits As Boolean

    Public Property CurrentLengthUnit As cUnits.eLength

    Public Property CurrentForceUnit As cUnits.eForce

    Public Property CurrentTemperatureUnit As cUnits.eTemperature

    Public Property CurrentLengthUnitSpecial As cDisplayUnit.eLengthSpecial

    Public Property CurrentSpecialUnitName As Integer

    Public Property CurrentNumberDecimalPlaces As Integer

    Public Property CurrentNumberSignificantFigures As Integer

    Public Property CurrentZeroTolerance As Double
#End Region

#Region "Conditional format"
    ''' <summary>The operation of conditional-format slot index (0 to 2).</summary>
    Default Public Property Item(index As Integer) As cTable.eTableOperation
        Get
            Return m_ConditionalFormats(index).Item
        End Get
        Set(value As cTable.eTableOperation)
            m_ConditionalFormats(index).Item = value
        End Set
    End Property

    ''' <summary>The operation of conditional-format slot index; the same value as Item(index).</summary>
    Public Property ConditionalFormatItem(index As Integer) As cTable.eTableOperation
        Get
            Return Item(index)
        End Get
        Set(value As cTable.eTableOperation)
            Item(index) = value
        End Set
    End Property

    ''' <summary>The operation of conditional-format slot index; the same value as Item(index).</summary>
    Public Property ConditionalFormattingOption(index As Integer) As cTable.eTableOperation
        Get
            Return Item(index)
        End Get
        Set(value As cTable.eTableOperation)
            Item(index) = value
        End Set
    End Property

    ''' <summary>First value of slot index, in database units.</summary>
    Public Property ConditionalFormatValue1(index As Integer) As String
        Get
            Return m_ConditionalFormats(index).Value1
        End Get
        Set(value As String)
            m_ConditionalFormats(index).Value1 = value
        End Set
    End Property

    ''' <summary>Second value of slot index (Between, Not Between), in database units.</summary>
    Public Property ConditionalFormatValue2(index As Integer) As String
        Get
            Return m_ConditionalFormats(index).Value2
        End Get
        Set(value As String)
            m_ConditionalFormats(index).Value2 = value
        End Set
    End Property

    Public Property ConditionalFormatValue1ConvertedToTableDisplayUnits(index As Integer) As String
        Get
            Return m_ConditionalFormats(index).Value1ConvertedToTableDisplayUnits
        End Get
        Set(value As String)
            m_ConditionalFormats(index).Value1ConvertedToTableDisplayUnits = value
        End Set
    End Property

    Public Property ConditionalFormatValue2ConvertedToTableDisplayUnits(index As Integer) As String
        Get
            Return m_ConditionalFormats(index).Value2ConvertedToTableDisplayUnits
        End Get
        Set(value As String)
            m_ConditionalFormats(index).Value2ConvertedToTableDisplayUnits = value
        End Set
    End Property

    Public Property ConditionalFormatChangeCellBackColor(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).ChangeCellBackColor
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).ChangeCellBackColor = value
        End Set
    End Property

    Public Property ConditionalFormatCellBackColor(index As Integer) As Color
        Get
            Return m_ConditionalFormats(index).CellBackColor
        End Get
        Set(value As Color)
            m_ConditionalFormats(index).CellBackColor = value
        End Set
    End Property

    Public Property ConditionalFormatChangeFontColor(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).ChangeFontColor
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).ChangeFontColor = value
        End Set
    End Property

    Public Property ConditionalFormatFontColor(index As Integer) As Color
        Get
            Return m_ConditionalFormats(index).FontColor
        End Get
        Set(value As Color)
            m_ConditionalFormats(index).FontColor = value
        End Set
    End Property

    Public Property ConditionalFormatFontBold(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).FontBold
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).FontBold = value
        End Set
    End Property

    Public Property ConditionalFormatFontItalic(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).FontItalic
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).FontItalic = value
        End Set
    End Property

    Public Property ConditionalFormatFontUnderline(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).FontUnderline
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).FontUnderline = value
        End Set
    End Property

    Public Property ConditionalFormatFontStrikeOut(index As Integer) As Boolean
        Get
            Return m_ConditionalFormats(index).FontStrikeOut
        End Get
        Set(value As Boolean)
            m_ConditionalFormats(index).FontStrikeOut = value
        End Set
    End Property
#End Region

#Region "Filter helper"
    ''' <summary>The operator text (an eTableOperation description) chosen in fTableFilter's helper.</summary>
    Public Property FilterHelperOperator As String

    Public Property FilterHelperValue As String
#End Region

#Region "Display and property information"
    Public Property ColumnVisible As Boolean

    Public Property ColumnDisplayIndex As Integer

    Public Property DefaultColumnDisplayIndex As Integer

    ''' <summary>Set when a row written to the table put non-blank text in this column.</summary>
    Public Property ValueWasFilledInColumn As Boolean

    Public Property IsReadOnly As Boolean

    Public Property Browsable As Boolean

    Public Property Importable As Boolean

    Public Property RepeatAtBreaks As Boolean

    ''' <summary>True when the property's editor is cCalculatorEditor.</summary>
    Public Property Calculator As Boolean

    ''' <summary>True for the column whose value changes the row object's type (cTable.ImportTable).</summary>
    Public Property IsTypeChangerColumn As Boolean

    Public Property Description As String

    Public Property PropertyType As Type

    Public Property ConverterType As Type

    ''' <summary>The class the column's property was found on.</summary>
    Public Property ClassType As Type
#End Region

End Class
