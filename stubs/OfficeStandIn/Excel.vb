' Stand-in for Microsoft Excel's automation object "Excel.Application", which 003_ZENLELIXZenvoTia starts with
' CreateObject (TableLateBinding, Data/Utilities) to export tables. There is no COM and no Office here: CreateObject
' finds this class by its ProgId. Only the members the callers use, late-bound. The workbooks keep the cells
' written (values and the interior colour index the callers read back); the rest of the formatting is accepted and
' not kept. When Excel is made visible, that is, when it would show the workbooks to the user, each sheet is saved
' as a CSV file "<book>_<sheet>.csv" in the folder named by the environment variable OFFICE_STANDIN_DIR (default:
' the temp folder's OfficeStandIn).
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Excel

    ''' <summary>
    ''' Keeps workbooks, sheets and cell values in memory for late-bound callers. Application owns
    ''' Workbooks, each Workbook owns its Sheets, and each Worksheet holds values and colour indexes
    ''' keyed by row and column, which Range and Interior read and write. Setting Visible to True
    ''' writes every sheet to a CSV file, unlike Excel, which writes no file when it is shown.
    ''' </summary>
    <ProgId("Excel.Application")>
    Public Class Application
        Private ReadOnly m_Workbooks As New Workbooks()
        Private ReadOnly m_ActiveWindow As New Window()
        Private m_Visible As Boolean

        Public ReadOnly Property Version As String
            Get
                Return "16.0"
            End Get
        End Property

        Public Property WindowState As Integer = -4143
        Public Property Height As Double
        Public Property Width As Double
        Public Property Left As Double
        Public Property ScreenUpdating As Boolean = True

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return m_Workbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return m_ActiveWindow
            End Get
        End Property

        ''' <summary>Turning Excel visible shows the workbooks: each sheet is saved as CSV.</summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If value Then
                    For i As Integer = 1 To m_Workbooks.Count
                        m_Workbooks(i).SaveAsCsv(OutputFolder())
                    Next
                End If
            End Set
        End Property

        ''' <summary>Closes the workbooks without saving.</summary>
        Public Sub Quit()
            m_Workbooks.Clear()
        End Sub

        Friend Shared Function OutputFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_DIR")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "OfficeStandIn")
            Directory.CreateDirectory(folder)
            Return folder
        End Function
    End Class

    Public Class Window
        Public Property FreezePanes As Boolean
    End Class

    Public Class Workbooks
        Private ReadOnly m_Items As New List(Of Workbook)
        Private m_Created As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Only a 1-based number is accepted here, while Excel's Workbooks also takes a workbook
        ''' name.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Workbook
            Get
                Return m_Items(index - 1)
            End Get
        End Property

        ''' <summary>A new workbook "BookN" with one sheet, as Excel 2013 and later make it.</summary>
        Public Function Add() As Workbook
            m_Created += 1
            Dim book As New Workbook("Book" & m_Created)
            m_Items.Add(book)
            Return book
        End Function

        Friend Sub Clear()
            m_Items.Clear()
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly m_Worksheets As Sheets

        Friend Sub New(name As String)
            Me.Name = name
            m_Worksheets = New Sheets(Me)
            m_Worksheets.Insert(0)
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return m_Worksheets
            End Get
        End Property

        Friend Property ActiveSheet As Worksheet

        Friend Sub SaveAsCsv(folder As String)
            For i As Integer = 1 To m_Worksheets.Count
                Dim sheet As Worksheet = m_Worksheets(i)
                Dim fileName As String = Name & "_" & sheet.Name & ".csv"
                For Each c As Char In Path.GetInvalidFileNameChars()
                    fileName = fileName.Replace(c, "_"c)
                Next
                File.WriteAllText(Path.Combine(folder, fileName), sheet.ToCsv(), New UTF8Encoding(False))
            Next
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly m_Book As Workbook
        Private ReadOnly m_Items As New List(Of Worksheet)
        Private m_Created As Integer

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return m_Items(index - 1)
            End Get
        End Property

        ''' <summary>
        ''' Adds a sheet after the given one, or with no argument before the active sheet; the new sheet
        ''' becomes the active one.
        ''' </summary>
        Public Function Add(Optional After As Object = Nothing) As Worksheet
            ' Only After is taken, while Excel's Sheets.Add also takes Before, Count and Type.
            Dim position As Integer
            If After IsNot Nothing Then
                position = m_Items.IndexOf(DirectCast(After, Worksheet)) + 1
            Else
                position = Math.Max(0, m_Items.IndexOf(m_Book.ActiveSheet))
            End If
            Return Insert(position)
        End Function

        Friend Function Insert(position As Integer) As Worksheet
            m_Created += 1
            Dim sheet As New Worksheet(m_Book, "Sheet" & m_Created)
            m_Items.Insert(position, sheet)
            m_Book.ActiveSheet = sheet
            Return sheet
        End Function

        Friend Sub Remove(sheet As Worksheet)
            m_Items.Remove(sheet)
            If m_Book.ActiveSheet Is sheet Then m_Book.ActiveSheet = If(m_Items.Count > 0, m_Items(0), Nothing)
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly m_Book As Workbook
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        Friend ReadOnly ColorIndexes As New Dictionary(Of Long, Integer)
        Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Friend ReadOnly Conditions As New List(Of FormatCondition)
        Friend SelectedRow As Integer = 1
        Friend SelectedColumn As Integer = 1

        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384
        Friend Const StandardWidth As Double = 8.43
        Friend Const ColorIndexNone As Integer = -4142

        Friend Sub New(book As Workbook, name As String)
            m_Book = book
            Me.Name = name
        End Sub

        Public Property Name As String

        Friend Shared Function Key(row As Integer, column As Integer) As Long
            Return CLng(row) * (MaxColumns + 1) + column
        End Function

        ''' <summary>Range("A1") or Range("A1:C3"), or the rectangle spanned by two ranges.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim first As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), ParseAddress(CStr(Cell1)))
            If Cell2 Is Nothing Then Return first
            Dim second As Range = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), ParseAddress(CStr(Cell2)))
            Return New Range(Me, Math.Min(first.Row1, second.Row1), Math.Min(first.Column1, second.Column1),
                             Math.Max(first.Row2, second.Row2), Math.Max(first.Column2, second.Column2))
        End Function

        Public Function Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
            Return New Range(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
        End Function

        Public Sub Activate()
            m_Book.ActiveSheet = Me
        End Sub

        Public Sub Delete()
            ' The sheet is removed even when it is the last one in the workbook, which Excel
            ' refuses to do.
            m_Book.Worksheets.Remove(Me)
        End Sub

        Private Function ParseAddress(address As String) As Range
            Dim parts() As String = address.Replace("$", "").Split(":"c)
            Dim r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer
            ParseCell(parts(0), r1, c1)
            If parts.Length > 1 Then ParseCell(parts(1), r2, c2) Else r2 = r1 : c2 = c1
            Return New Range(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Private Shared Sub ParseCell(text As String, ByRef row As Integer, ByRef column As Integer)
            Dim i As Integer = 0
            column = 0
            While i < text.Length AndAlso Char.IsLetter(text(i))
                column = column * 26 + (AscW(Char.ToUpperInvariant(text(i))) - AscW("A"c) + 1)
                i += 1
            End While
            If column = 0 OrElse i = text.Length Then Throw New COMException("Invalid cell address: " & text)
            row = Integer.Parse(text.Substring(i), CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>Removes rows first to last; the rows below move up.</summary>
        Friend Sub DeleteRows(first As Integer, last As Integer)
            ' Only values and colour indexes move up. Format conditions and column widths stay
            ' where they were, whereas Excel moves conditional formats with their cells.
            Dim count As Integer = last - first + 1
            ShiftUp(Values, first, last, count)
            ShiftUp(ColorIndexes, first, last, count)
        End Sub

        Private Shared Sub ShiftUp(Of T)(cells As Dictionary(Of Long, T), first As Integer, last As Integer, count As Integer)
            Dim moved As New Dictionary(Of Long, T)
            For Each entry As KeyValuePair(Of Long, T) In cells
                Dim row As Integer = CInt(entry.Key \ (MaxColumns + 1))
                Dim column As Integer = CInt(entry.Key Mod (MaxColumns + 1))
                If row < first Then
                    moved(entry.Key) = entry.Value
                ElseIf row > last Then
                    moved(Key(row - count, column)) = entry.Value
                End If
            Next
            cells.Clear()
            For Each entry As KeyValuePair(Of Long, T) In moved
                cells(entry.Key) = entry.Value
            Next
        End Sub

        Friend Function ToCsv() As String
            Dim lastRow As Integer = 0, lastColumn As Integer = 0
            For Each k As Long In Values.Keys
                lastRow = Math.Max(lastRow, CInt(k \ (MaxColumns + 1)))
                lastColumn = Math.Max(lastColumn, CInt(k Mod (MaxColumns + 1)))
            Next
            Dim text As New StringBuilder
            For row As Integer = 1 To lastRow
                For column As Integer = 1 To lastColumn
                    If column > 1 Then text.Append(","c)
                    Dim value As Object = Nothing
                    If Values.TryGetValue(Key(row, column), value) Then text.Append(CsvField(value))
                Next
                text.Append(vbCrLf)
            Next
            Return text.ToString()
        End Function

        Private Shared Function CsvField(value As Object) As String
            Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                s = """" & s.Replace("""", """""") & """"
            End If
            Return s
        End Function
    End Class

    Public Class Range
        Private ReadOnly m_Sheet As Worksheet
        Friend ReadOnly Row1 As Integer, Column1 As Integer, Row2 As Integer, Column2 As Integer
        Private m_Font As Font

        Friend Sub New(sheet As Worksheet, row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer)
            m_Sheet = sheet
            Me.Row1 = row1 : Me.Column1 = column1 : Me.Row2 = row2 : Me.Column2 = column2
        End Sub

        Friend ReadOnly Property Sheet As Worksheet
            Get
                Return m_Sheet
            End Get
        End Property

        ''' <summary>
        ''' Setting a scalar fills every cell; setting an array fills the cells from its first element on (a
        ''' 2-D array by rows and columns, a 1-D array along the row). Reading gives the first cell's value.
        ''' </summary>
        Public Property Value As Object
            Get
                ' Excel returns a 2-D array for a multi-cell range, but this stub never does.
                Dim v As Object = Nothing
                m_Sheet.Values.TryGetValue(Worksheet.Key(Row1, Column1), v)
                Return v
            End Get
            Set(value As Object)
                Dim values As Array = TryCast(value, Array)
                For row As Integer = Row1 To Row2
                    For column As Integer = Column1 To Column2
                        Dim v As Object = value
                        If values IsNot Nothing AndAlso values.Rank = 2 Then
                            Dim i As Integer = values.GetLowerBound(0) + row - Row1
                            Dim j As Integer = values.GetLowerBound(1) + column - Column1
                            If i > values.GetUpperBound(0) OrElse j > values.GetUpperBound(1) Then Continue For
                            v = values.GetValue(i, j)
                        ElseIf values IsNot Nothing Then
                            Dim j As Integer = values.GetLowerBound(0) + column - Column1
                            If j > values.GetUpperBound(0) Then Continue For
                            v = values.GetValue(j)
                        End If
                        SetCell(row, column, v)
                    Next
                Next
            End Set
        End Property

        Private Sub SetCell(row As Integer, column As Integer, v As Object)
            Dim k As Long = Worksheet.Key(row, column)
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                m_Sheet.Values.Remove(k)
            Else
                m_Sheet.Values(k) = v
            End If
        End Sub

        Public Function Resize(RowSize As Integer, ColumnSize As Integer) As Range
            Return New Range(m_Sheet, Row1, Column1, Row1 + RowSize - 1, Column1 + ColumnSize - 1)
        End Function

        Public ReadOnly Property Font As Font
            Get
                ' The font is kept on this Range object only, so a later Range over the same cells
                ' starts with a fresh Font. In Excel the font belongs to the cells.
                If m_Font Is Nothing Then m_Font = New Font()
                Return m_Font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                ' A new Interior is made on each call, so only ColorIndex reaches the sheet. A
                ' Color set on it is lost, unlike in Excel, which colours the cells.
                Return New Interior(Me)
            End Get
        End Property

        Public Property HorizontalAlignment As Integer

        ''' <summary>
        ''' The body is empty, so the weight and colour are ignored and no border is drawn, unlike
        ''' in Excel.
        ''' </summary>
        Public Sub BorderAround(Optional Weight As Object = Nothing, Optional ColorIndex As Object = Nothing)
        End Sub

        Public ReadOnly Property Borders(Index As Integer) As Border
            Get
                ' A fresh Border is made on each call, so nothing set on it is kept.
                Return New Border()
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Sets each column of the range as wide as its longest text in the range.</summary>
        Public Sub AutoFit()
            ' Width is the number of characters plus 0.71, not a measurement in the rendered font
            ' as in Excel; for example, a 10-character value gives 10.71.
            For column As Integer = Column1 To Column2
                Dim longest As Integer = -1
                For row As Integer = Row1 To Row2
                    Dim v As Object = Nothing
                    If m_Sheet.Values.TryGetValue(Worksheet.Key(row, column), v) Then
                        longest = Math.Max(longest, Convert.ToString(v, CultureInfo.InvariantCulture).Length)
                    End If
                Next
                If longest >= 0 Then m_Sheet.ColumnWidths(column) = longest + 0.71
            Next
        End Sub

        ''' <summary>Width of the first column (characters); setting it sets every column of the range.</summary>
        Public Property ColumnWidth As Double
            Get
                Dim w As Double
                If m_Sheet.ColumnWidths.TryGetValue(Column1, w) Then Return w
                Return Worksheet.StandardWidth
            End Get
            Set(value As Double)
                For column As Integer = Column1 To Column2
                    m_Sheet.ColumnWidths(column) = value
                Next
            End Set
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(m_Sheet, Row1, 1, Row2, Worksheet.MaxColumns)
            End Get
        End Property

        ''' <summary>Deletes whole rows (a range from EntireRow); the rows below move up.</summary>
        Public Sub Delete()
            ' Excel's Range.Delete can also shift partial ranges of cells, but here only whole
            ' rows can be deleted.
            If Column1 <> 1 OrElse Column2 <> Worksheet.MaxColumns Then Throw New COMException("Only whole rows can be deleted.")
            m_Sheet.DeleteRows(Row1, Row2)
        End Sub

        Public Sub [Select]()
            m_Sheet.SelectedRow = Row1
            m_Sheet.SelectedColumn = Column1
        End Sub

        Public ReadOnly Property FormatConditions As FormatConditions
            Get
                Return New FormatConditions(Me)
            End Get
        End Property
    End Class

    Public Class Font
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
        Public Property Strikethrough As Boolean
        Public Property Color As Integer
    End Class

    Public Class Border
        Public Property Weight As Integer
        Public Property ColorIndex As Integer
    End Class

    ''' <summary>A range's interior (the colour index of its cells) or a format condition's interior.</summary>
    Public Class Interior
        Private ReadOnly m_Range As Range

        Friend Sub New(range As Range)
            m_Range = range
        End Sub

        Public Property Color As Integer

        Public Property ColorIndex As Integer
            Get
                Dim index As Integer = Worksheet.ColorIndexNone
                m_Range.Sheet.ColorIndexes.TryGetValue(Worksheet.Key(m_Range.Row1, m_Range.Column1), index)
                Return index
            End Get
            Set(value As Integer)
                For row As Integer = m_Range.Row1 To m_Range.Row2
                    For column As Integer = m_Range.Column1 To m_Range.Column2
                        m_Range.Sheet.ColorIndexes(Worksheet.Key(row, column)) = value
                    Next
                Next
            End Set
        End Property
    End Class

    ''' <summary>The conditional formats of one range, kept with its sheet.</summary>
    Public Class FormatConditions
        Private ReadOnly m_Range As Range

        Friend Sub New(range As Range)
            m_Range = range
        End Sub

        Private Function OfRange() As List(Of FormatCondition)
            Return m_Range.Sheet.Conditions.FindAll(Function(c) c.Row1 = m_Range.Row1 AndAlso c.Column1 = m_Range.Column1 AndAlso c.Row2 = m_Range.Row2 AndAlso c.Column2 = m_Range.Column2)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return OfRange().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As FormatCondition
            Get
                Return OfRange()(Index - 1)
            End Get
        End Property

        Public Function Add([Type] As Integer, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing) As FormatCondition
            Dim condition As New FormatCondition With {
                .Type = [Type], .[Operator] = [Operator], .Formula1 = Formula1, .Formula2 = Formula2,
                .Row1 = m_Range.Row1, .Column1 = m_Range.Column1, .Row2 = m_Range.Row2, .Column2 = m_Range.Column2}
            m_Range.Sheet.Conditions.Add(condition)
            Return condition
        End Function
    End Class

    Public Class FormatCondition
        Friend Row1 As Integer, Column1 As Integer, Row2 As Integer, Column2 As Integer
        Public Property Type As Integer
        Public Property [Operator] As Object
        Public Property Formula1 As Object
        Public Property Formula2 As Object
        Public ReadOnly Property Interior As New Interior(Nothing)
        Public ReadOnly Property Font As New Font()
    End Class

End Namespace
