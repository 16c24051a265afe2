Option Compare Text
Imports System.Drawing

''' <summary>
''' A text table (sTextTable) as a graphic entity, with the table-building calls passed on.
''' </summary>
Public Class cGrEntTable
    Inherits cGraphicEntity

    ''' <summary>
    ''' One row by one column in a 1 by 1 box at the origin, in the same argument order as the full
    ''' constructor: origin X and Y, width, height, rows, columns.
    ''' </summary>
    Public Sub New()
        MyBase.New(New sTextTable(0, 0, 1, 1, 1, 1))
    End Sub
    Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inWidth As Double, ByVal inHeight As Double,
                   ByVal inRows As Integer, ByVal inCols As Integer,
                   Optional ByVal ShowOutline As Boolean = True, Optional ByVal ShowVGrid As Boolean = True,
                   Optional ByVal ShowHGrid As Boolean = True, Optional ByVal BorderCode As String = "1111",
                   Optional ByVal inUseAllCapText As Boolean = True)
        ' The base gets no entity here; myEnt is set only once the table has been built and its
        ' all-caps flag applied.
        MyBase.New()
        Dim T As New sTextTable(inX0, inY0, inWidth, inHeight, inRows, inCols, ShowOutline, ShowVGrid, ShowHGrid, BorderCode)
        ' The sTextTable constructor takes no all-caps argument, so the flag is set on the built
        ' table before it is stored.
        T.AllCap = inUseAllCapText
        myEnt = T
    End Sub
    Public Property TextTable As sTextTable
        Get
            ' Every getter below reads through this cast, so myEnt must hold an sTextTable; the
            ' setter swaps in a whole table at once.
            Return CType(myEnt, sTextTable)
        End Get
        Set(value As sTextTable)
            myEnt = value
        End Set
    End Property
    Public Property HeaderLines As Integer
        Get
            Return TextTable.HeaderLines
        End Get
        Set(value As Integer)
            ' Like every setter and builder call below, this changes a local table and assigns it
            ' back to myEnt; a new member should keep that read, change, store order so the stored
            ' entity carries the change.
            Dim T As sTextTable = TextTable
            T.HeaderLines = value
            myEnt = T
        End Set
    End Property
    Public Property UseAllCapText As Boolean
        Get
            Return TextTable.AllCap
        End Get
        Set(value As Boolean)
            Dim T As sTextTable = TextTable
            T.AllCap = value
            myEnt = T
        End Set
    End Property
    ''' <summary>
    ''' The table's own caption (drawn over it).
    ''' </summary>
    Public Shadows Property Caption As String
        Get
            ' Shadows hides the base class's Caption: code holding this object as a cGraphicEntity
            ' reads and writes the base caption, not the table's.
            Return TextTable.Caption
        End Get
        Set(value As String)
            Dim T As sTextTable = TextTable
            T.Caption = value
            myEnt = T
        End Set
    End Property
    Public Property BorderFormat As sDrawProperties
        Get
            Return TextTable.BorderFmt
        End Get
        Set(value As sDrawProperties)
            Dim T As sTextTable = TextTable
            T.BorderFmt = value
            myEnt = T
        End Set
    End Property
    Default Public Property CellText(ByVal inRow As Integer, ByVal inCol As Integer) As String
        Get
            ' As the default property, a table entity can be written as Table(row, col) = text;
            ' the getter goes through sTextTable's own indexer.
            Return TextTable(inRow, inCol)
        End Get
        Set(value As String)
            Dim T As sTextTable = TextTable
            T(inRow, inCol) = value
            myEnt = T
        End Set
    End Property
    Public Sub DefineColumn(ByVal inID As Integer, ByVal inW As Double, ByVal inCap As String, ByVal inAlign As HorAlignTypes)
        Dim T As sTextTable = TextTable
        T.DefineColumn(inID, inW, inCap, inAlign)
        myEnt = T
    End Sub
    Public Sub DefineRow(ByVal inID As Integer, ByVal inH As Double, ByVal inAlign As VerAlignTypes, ByVal ParamArray inText() As String)
        Dim T As sTextTable = TextTable
        ' The ParamArray lets the row's cell texts be listed after the alignment; they reach
        ' sTextTable.DefineRow as one array.
        T.DefineRow(inID, inH, inAlign, inText)
        myEnt = T
    End Sub
    Public Sub SetRowFormat(ByVal inID As Integer, ByVal TextColor As Color, ByVal FillColor As Color,
                            Optional ByVal FontSize As Double = 8.0!, Optional ByVal IsBold As Boolean = False,
                            Optional ByVal IsItalic As Boolean = False, Optional ByVal Alignment As VerAlignTypes = VerAlignTypes.Mid,
                            Optional ByVal Filled As Boolean = False, Optional ByVal Transparency As Integer = 0)
        Dim T As sTextTable = TextTable
        ' All options pass straight through to sTextTable.SetRowFormat; the font size default 8.0!
        ' is a Single literal widened to Double.
        T.SetRowFormat(inID, TextColor, FillColor, FontSize, IsBold, IsItalic, Alignment, Filled, Transparency)
        myEnt = T
    End Sub
    Public Sub SetBorderFormat(ByVal LineColor As Color, ByVal FillColor As Color, Optional ByVal Outlined As Boolean = True,
                               Optional ByVal LineWidth As Double = 1.0, Optional ByVal Filled As Boolean = False,
                               Optional ByVal Transparency As Integer = 0)
        Dim T As sTextTable = TextTable
        T.SetBorderFormat(LineColor, FillColor, Outlined, LineWidth, Filled, Transparency)
        myEnt = T
    End Sub
    Public Sub SetVGridFormat(ByVal LineColor As Color, Optional ByVal Outlined As Boolean = True, Optional ByVal LineWidth As Double = 1.0,
                              Optional ByVal LineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        Dim T As sTextTable = TextTable
        ' Vertical and horizontal grid lines are formatted separately, each with its own colour,
        ' width and dash style.
        T.SetVGridFormat(LineColor, Outlined, LineWidth, LineStyle)
        myEnt = T
    End Sub
    Public Sub SetHGridFormat(ByVal LineColor As Color, Optional ByVal Outlined As Boolean = True, Optional ByVal LineWidth As Double = 1.0,
                              Optional ByVal LineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        Dim T As sTextTable = TextTable
        T.SetHGridFormat(LineColor, Outlined, LineWidth, LineStyle)
        myEnt = T
    End Sub
    ''' <summary>
    ''' The table's border rectangle.
    ''' </summary>
    Public Overrides Function GetBounds() As sBounds2D
        ' Only the Border rectangle is measured; cell text is not added to the bounds.
        Return New sBounds2D(TextTable.Border)
    End Function
End Class
