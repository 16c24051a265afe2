' Lays out a grid of cell texts inside a border rectangle and outputs it in several ways: drawing
' through a GDI viewer, writing to a graphic file writer, XML, a delimited text file, or a grid
' editor. Row heights and column widths are relative weights. GenerateRowColCords scales them to
' the border and applies the local and global transforms, producing the boundary arrays myRowY and
' myColX. Drawing, graphic-file output, bounds and cell text boxes all read those arrays, so it
' must run before any of them. Rows, Cols, Text and the boundary arrays are indexed from 1 and
' slot 0 is left unused. Because of Option Compare Text, every string comparison here ignores
' case, including cell IDName lookups and the XML tag matching in ReadFromXML.
Option Compare Text
Imports CalvoNex

Public Structure sTextTable
    Implements iGraphicEntity2D

    ''' <summary>
    ''' Table name, written to and read from XML. Cell lookups by name use each cell's own IDName
    ''' instead.
    ''' </summary>
    Public IDName As String
    Public Caption As String
    ''' <summary>
    ''' Target size of the table. GenerateRowColCords scales the row weights to fill Height and the
    ''' column weights to fill Width. Its X1 and Y1 do not enter the drawn coordinates, which start
    ''' at 0 and are placed by the transforms. Only UpdateBounds reads the corner, and only before
    ''' the first layout.
    ''' </summary>
    Public Border As sRectangle2D
    ''' <summary>
    ''' Per-row settings, from index 1. Height is a relative weight, and NoLine suppresses the
    ''' horizontal grid line below the row.
    ''' </summary>
    Public Rows() As sTableRow
    ''' <summary>
    ''' Per-column settings, from index 1. Width is a relative weight, and Align is copied into each
    ''' cell's horizontal alignment when drawing.
    ''' </summary>
    Public Cols() As sTableCol
    ''' <summary>
    ''' Cell contents indexed (row, column), both from 1. A cell whose NRows or NCols is above 1 is
    ''' drawn across that many rows or columns.
    ''' </summary>
    Public Text(,) As sCellText
    Public BorderFmt As sDrawProperties
    Public VGridFmt As sDrawProperties
    Public HGridFmt As sDrawProperties
    ''' <summary>
    ''' Set to "1111" by the constructor and round-tripped through XML. The drawing and writing code
    ''' here does not read it.
    ''' </summary>
    Public BorderCode As String
    ''' <summary>
    ''' Number of top rows framed by the header box. The outer box is drawn from the bottom of these
    ''' rows down to the table's bottom edge.
    ''' </summary>
    Public HeaderLines As Integer
    Public UseStyle As Boolean
    ''' <summary>
    ''' When true, Draw2D shrinks every cell's font by one shared factor so the tightest cell fits.
    ''' ReadFromXML sets it true before reading any tags.
    ''' </summary>
    Public ScaleFontToFit As Boolean
    Public MembTag As String
    ''' <summary>
    ''' Copied into each cell's AllCaps by the CellText(row, col) setter, CellFormat,
    ''' SetColumnFormat and SetRowFormat. Draw2D then overrides it from the view options.
    ''' </summary>
    Public AllCap As Boolean
    ''' <summary>
    ''' Draw2D returns at once when this is false. A default-constructed structure has it false, and
    ''' both the constructor and ReadFromXML set it true.
    ''' </summary>
    Public Alive As Boolean
    ''' <summary>
    ''' Applied after TransLocal in GenerateRowColCords: each coordinate gets Dx or Dy added, then
    ''' is multiplied by Sx or Sy. Move adds to its offsets.
    ''' </summary>
    Public TransGlobal As sTransforms2D
    Public TransLocal As sTransforms2D
    ''' <summary>
    ''' Views drawn inside ranges of cells. The loops here index it from 1 to Count.
    ''' </summary>
    Public CellViews As sCellViews2D

    ''' <summary>
    ''' Column boundaries, colCount + 1 entries from index 1. Only GenerateRowColCords fills it, so
    ''' it stays Nothing until the table is first laid out.
    ''' </summary>
    Private myColX() As Double
    ''' <summary>
    ''' Row boundaries from the top down: entry 1 is the top edge and entry rowCount + 1 is the
    ''' bottom edge, before the transforms are applied.
    ''' </summary>
    Private myRowY() As Double

#Region "XCrap"
    ''' <summary>
    ''' constructor for the table
    ''' </summary>
    ''' <param name="inX0"></param>
    ''' <param name="inY0"></param>
    ''' <param name="inWidth"></param>
    ''' <param name="inHeight"></param>
    ''' <param name="inRows"></param>
    ''' <param name="inCols"></param>
    ''' <param name="ShowOutline"></param>
    ''' <param name="ShowVGrid"></param>
    ''' <param name="ShowHGrid"></param>
    Public Sub New(ByRef inX0 As Double, ByRef inY0 As Double, ByRef inWidth As Double,
              ByRef inHeight As Double, ByRef inRows As Integer, ByRef inCols As Integer,
              Optional ByRef ShowOutline As Boolean = True,
              Optional ByRef ShowVGrid As Boolean = True,
              Optional ByRef ShowHGrid As Boolean = True,
              Optional ByRef BorderCode As String = "1111")

        ' The ByRef parameters are only read, never changed. The border corner is stored but does
        ' not affect the drawn position, which comes from the transforms.
        Border.X1 = inX0
        Border.Y1 = inY0
        Border.Width = inWidth
        Border.Height = inHeight

        ' ReDim with the count as upper bound gives inCols + 1 slots, and slot 0 is never used.
        ' Every column gets weight 1, so the columns start with equal widths.
        ReDim Cols(inCols)
        'fields in table rows
        Dim idx As Integer = 0
        For idx = 1 To inCols
            Cols(idx).Width = 1.0
        Next
        ' Row weights also start at 1, so the rows split the border height evenly until DefineRow
        ' or SetRowFormat changes them.
        ReDim Rows(inRows)
        For idx = 1 To inRows
            Rows(idx).Height = 1.0
        Next
        ' Sized to the same upper bounds as Rows and Cols. The other members rely on these bounds
        ' matching.
        ReDim Text(inRows, inCols)
        ' By default the first row is treated as a header and framed by its own box.
        HeaderLines = 1

        HGridFmt = New sDrawProperties(System.Drawing.Color.Black,
                                   1.0, System.Drawing.Color.White, True, False)

        VGridFmt = New sDrawProperties(System.Drawing.Color.Black,
                                   1.0, System.Drawing.Color.White, True, False)
        BorderFmt = New sDrawProperties(System.Drawing.Color.Black,
                                    1.0, System.Drawing.Color.White, True, False)

        ' The three flags override the outline setting from the constructor calls above, so a
        ' caller can hide the border or either set of grid lines.
        BorderFmt.Outlined = ShowOutline ' ShowOutline
        BorderFmt.LineWidth = 1.0
        HGridFmt.Outlined = ShowHGrid 'ShowHGrid
        HGridFmt.LineWidth = 1.0
        VGridFmt.Outlined = ShowVGrid 'ShowVGrid
        VGridFmt.LineWidth = 1.0
        ' Me is required here because the BorderCode parameter hides the field of the same name.
        Me.BorderCode = BorderCode
        Alive = True


    End Sub
    Public Sub DefineColumn(ByVal inID As Integer, ByVal inW As Double,
                        ByVal inCap As String, ByVal inAlign As HorAlignTypes)
        ' Only the upper bound is checked: an inID above it is ignored without any signal, while 0
        ' would write the unused slot.
        Dim NCol As Integer = Cols.GetUpperBound(0)

        If inID <= NCol Then
            Cols(inID).Align = inAlign
            Cols(inID).Width = inW
            Cols(inID).Caption.Text = inCap
        End If

    End Sub
    Public Sub DefineRow(ByVal inID As Integer, ByVal inH As Double, ByVal inAlign As VerAlignTypes,
                     ByVal ParamArray inText() As String)

        ' The row must already exist; an inID above the upper bound changes nothing.
        Dim NRow As Integer = Rows.GetUpperBound(0)
        Dim NCol As Integer = Cols.GetUpperBound(0)
        Dim nText As Integer = inText.GetUpperBound(0)
        Dim idx As Integer

        If inID <= NRow Then
            Rows(inID).Align = inAlign
            Rows(inID).Height = inH
            ' Strings map to columns 1..NCol, and any extras are dropped. For example, with 3
            ' columns and 5 strings, nText = Min(4, 2) = 2, so columns 1 to 3 are filled. An empty
            ' ParamArray gives an upper bound of -1 and the loop does not run.
            nText = Math.Min(nText, NCol - 1)
            For idx = 0 To nText
                Text(inID, idx + 1).Text = inText(idx)
                ' Each filled cell gets a fresh Arial 8 black format with AllCaps forced true,
                ' which replaces any earlier format and ignores the AllCap field. The cell's
                ' IDName and span are kept.
                Text(inID, idx + 1).Fmt = New sTextProperties(System.Drawing.Color.Black,
                                                          "Arial", 8.0)
                Text(inID, idx + 1).Fmt.AllCaps = True
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same as the overload above, and also sets NoLine. Draw2D and WriteToGraphicFile then skip
    ''' the horizontal line at the bottom of this row.
    ''' </summary>
    Public Sub DefineRow(ByVal inID As Integer, ByVal inH As Double, ByVal inAlign As VerAlignTypes, ByVal inNoLine As Boolean, ByVal ParamArray inText() As String)

        Dim NRow As Integer = Rows.GetUpperBound(0)
        Dim NCol As Integer = Cols.GetUpperBound(0)
        Dim nText As Integer = inText.GetUpperBound(0)
        Dim idx As Integer

        If inID <= NRow Then
            Rows(inID).Align = inAlign
            Rows(inID).Height = inH
            Rows(inID).NoLine = inNoLine
            nText = Math.Min(nText, NCol - 1)
            For idx = 0 To nText
                Text(inID, idx + 1).Text = inText(idx)
                Text(inID, idx + 1).Fmt = New sTextProperties(System.Drawing.Color.Black,
                                                          "Arial", 8.0)
                Text(inID, idx + 1).Fmt.AllCaps = True
            Next
        End If
    End Sub

    Default Public Property CellText(ByVal inIDName As String) As String

        Get
            ' An empty name returns "" without searching. Otherwise rows are scanned top to bottom
            ' and columns left to right, and the first matching cell wins. The match ignores case
            ' because of Option Compare Text.
            If inIDName <> "" Then
                ' Reading NRows and NCols here can allocate a single-slot Rows or Cols array when
                ' it is Nothing, in which case the loops do not run.
                For iRow = 1 To NRows
                    For iCol = 1 To NCols
                        If (Text(iRow, iCol).IDName = inIDName) Then
                            Return Text(iRow, iCol).Text
                        End If
                    Next
                Next

            End If
            Return ""
        End Get
        Set(ByVal value As String)
            ' Only the first matching cell is changed, and its format is left as is. An empty or
            ' unknown name changes nothing.
            If inIDName <> "" Then
                For iRow = 1 To NRows
                    For iCol = 1 To NCols
                        If (Text(iRow, iCol).IDName = inIDName) Then
                            Text(iRow, iCol).Text = value
                            Exit Property
                        End If

                    Next
                Next

            End If

        End Set
    End Property

    Public Function GetCellTextBox(inRow As Integer, inCol As Integer) As sTextBox
        ' Only upper bounds are checked. It reads the boundary arrays, so GenerateRowColCords must
        ' have run first, through Draw2D, WriteToGraphicFile or UpdateBounds. Out-of-range
        ' requests return an empty text box.
        If inRow <= NRows And inCol <= NCols Then
            Dim pt As sPoint2D
            ' The anchor point is the cell centre, halfway between its two column boundaries and
            ' its two row boundaries.
            Dim cx As Double = (myColX(inCol) + myColX(inCol + 1)) / 2
            Dim cy As Double = (myRowY(inRow) + myRowY(inRow + 1)) / 2
            pt = New sPoint2D(cx, cy)
            Dim inst As sTextBox
            inst = New sTextBox(Me.Text(inRow, inCol).Text, pt, 0)
            inst.TextProps = Me.Text(inRow, inCol).Fmt
            inst.FitInRect = True
            inst.Rectangle = New sRectangle2D(myColX(inCol), myRowY(inRow), myColX(inCol + 1) - myColX(inCol), myRowY(inRow + 1) - myRowY(inRow))
            Return inst
        End If
        ' Returned when the requested cell is past the last row or column.
        Return New sTextBox
    End Function

    Default Public Property CellText(ByVal inRow As Integer, ByVal inCol As Integer) As String
        Get
            ' No bounds check here: an index past the Text array raises the usual out-of-range
            ' exception.
            Return Text(inRow, inCol).Text
        End Get
        Set(ByVal value As String)
            Text(inRow, inCol).Text = value
            ' A font size of 0 marks a cell that has never been formatted. Only such a cell gets
            ' the default Arial 8 format, so formats set earlier by SetRowFormat, SetColumnFormat
            ' or CellFormat survive a text change.
            If Text(inRow, inCol).Fmt.Size = 0 Then
                Text(inRow, inCol).Fmt = New sTextProperties(System.Drawing.Color.Black,
                                                            "Arial", 8.0)
                Text(inRow, inCol).Fmt.AllCaps = AllCap
            End If
        End Set
    End Property

    Public Property CellFormat(ByVal inRow As Integer, ByVal inCol As Integer) As sTextProperties
        Get
            Return Text(inRow, inCol).Fmt
        End Get
        Set(ByVal Value As sTextProperties)
            ' Whatever AllCaps the caller passes in is replaced by the table's AllCap setting.
            Text(inRow, inCol).Fmt = Value
            Text(inRow, inCol).Fmt.AllCaps = AllCap
        End Set
    End Property
    Public Property BorderFormat() As sDrawProperties
        Get
            ' Returns a copy of the format. To change it in place, set the whole value back or use
            ' SetBorderFormat.
            Return BorderFmt
        End Get
        Set(ByVal Value As sDrawProperties)
            BorderFmt = Value
        End Set
    End Property

    Public Sub SetBorderFormat(ByVal LineColor As System.Drawing.Color,
                               ByVal FillColor As System.Drawing.Color,
                               Optional ByVal Outlined As Boolean = True,
                               Optional ByVal LineWidth As Double = 1.0,
                               Optional ByVal Filled As Boolean = False,
                               Optional ByVal Transparency As Integer = 0)
        ' Defaults give an outline with no fill. The fill colour and transparency only matter when
        ' Filled is true.
        With BorderFmt
            .Filled = Filled
            .FillColor1 = FillColor
            .LineColor = LineColor
            .LineWidth = LineWidth
            .Outlined = Outlined
            .Transparancy = Transparency
        End With

    End Sub
    Public Sub SetVGridFormat(ByVal LineColor As System.Drawing.Color,
                        Optional ByVal Outlined As Boolean = True,
                        Optional ByVal LineWidth As Double = 1.0,
                         Optional ByVal LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
        ' Visible follows Outlined, so calling with Outlined false hides the vertical lines as
        ' well as un-outlining them.
        With VGridFmt
            .LineColor = LineColor
            .LineWidth = LineWidth
            .Outlined = Outlined
            .LineStyle = LineStyle
            .Visible = Outlined
        End With

    End Sub
    Public Sub SetHGridFormat(ByVal LineColor As System.Drawing.Color,
                         Optional ByVal Outlined As Boolean = True,
                         Optional ByVal LineWidth As Double = 1.0,
                         Optional ByVal LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
        ' Same coupling as SetVGridFormat: Outlined false also clears Visible for the horizontal
        ' lines.
        With HGridFmt
            .LineColor = LineColor
            .LineWidth = LineWidth
            .Outlined = Outlined
            .LineStyle = LineStyle
            .Visible = Outlined
        End With

    End Sub


    Public Sub SetColumnFormat(inID As Integer, ByVal TextColor As System.Drawing.Color,
                               ByVal FillColor As System.Drawing.Color,
                     Optional ByVal FontSize As Double = 8.0!, Optional ByVal IsBold As Boolean = False,
                     Optional ByVal IsItalic As Boolean = False,
                               Optional ByVal Alignment As HorAlignTypes = HorAlignTypes.Left,
                               Optional ByVal Filled As Boolean = False,
                               Optional ByVal Transparency As Integer = 0)
        '12-16-2015
        Dim n As Integer = Rows.GetUpperBound(0)
        ' The column fill is painted over the full table height, in Draw2D after the row fills.
        ' The loop below then restyles every cell in the column.
        With Cols(inID)
            .Align = Alignment
            .FillColor = FillColor
            .Filled = Filled
            .Transparancy = Transparency
        End With
        ' Only bold, italic, size, colour and caps are changed; the font name is kept. Because the
        ' size becomes non-zero, a later CellText(row, col) assignment will not reset these cells
        ' to the default format.
        For R As Integer = 1 To n
            With Text(R, inID).Fmt
                .Bold = IsBold
                .Italic = IsItalic
                .Size = FontSize
                .Color = TextColor
                .AllCaps = AllCap
            End With
        Next
    End Sub

    Public Sub SetRowFormat(inID As Integer, ByVal TextColor As System.Drawing.Color,
                             ByVal FillColor As System.Drawing.Color,
                     Optional ByVal FontSize As Double = 8.0!, Optional ByVal IsBold As Boolean = False,
                     Optional ByVal IsItalic As Boolean = False,
                               Optional ByVal Alignment As VerAlignTypes = VerAlignTypes.Mid,
                               Optional ByVal Filled As Boolean = False,
                               Optional ByVal Transparency As Integer = 0)
        '12-16-2015
        Dim iCol As Integer
        ' The vertical alignment is stored on the row. Draw2D copies it into each cell's VAlign at
        ' draw time, so setting VAlign on a cell directly has no lasting effect.
        Dim n As Integer = Cols.GetUpperBound(0)
        With Rows(inID)
            .Align = Alignment
            .FillColor = FillColor
            .Filled = Filled
            .Transparancy = Transparency
        End With
        ' Each cell in the row gets the same font changes; the column loop runs from 1 to the Cols
        ' upper bound.
        For iCol = 1 To n
            With Text(inID, iCol).Fmt
                .Bold = IsBold
                .Italic = IsItalic
                .Size = FontSize
                .Color = TextColor
                .AllCaps = AllCap
            End With
        Next
    End Sub

#End Region

    Public Function Duplicate() As sTextTable
        ' Copying the structure by plain assignment would leave both tables sharing the Rows,
        ' Cols, Text and CellViews references. Instead the copy is delegated to cApp.CloneObject,
        ' which writes into the boxed new table held in inst.
        Dim inst As iGraphicEntity2D = New sTextTable
        cApp.CloneObject(Me, inst)
        ' If the clone leaves inst as Nothing, a default empty table is returned in place of a
        ' copy.
        If inst Is Nothing Then Return New sTextTable
        Return CType(inst, sTextTable)
    End Function
    ''' <summary>
    ''' Function to trim the rows in a table so that they only wrap content
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TrimRowsWrapContent() As FunctionResponse
        ' r is never assigned, so callers receive a default FunctionResponse.
        Dim r As FunctionResponse
        Dim nrow As Integer = Rows.GetUpperBound(0)
        Dim ncol As Integer = Cols.GetUpperBound(0)
        Dim lastrow As Integer
        Dim larry(,) As sCellText
        Dim topy As Double
        Dim iRow As Integer
        Dim iCol As Integer


        ' lastrow ends as the last row holding any text, and one more row is kept below it when
        ' the table has one. With no text at all, only row 1 is kept.
        For iRow = 1 To nrow
            For iCol = 1 To ncol
                ' In VB a Nothing string equals "", so cells that were never given text count as
                ' empty.
                If Not Text(iRow, iCol).Text = "" Then
                    lastrow = iRow
                End If
            Next
        Next
        ' For example, with 10 rows and the last text in row 4, rows 1 to 5 are kept. With text in
        ' row 10, all 10 are kept.
        lastrow = Math.Min(lastrow + 1, nrow)

        ' Drops the trailing row entries. ReDim Preserve works here because Rows is
        ' one-dimensional.
        ReDim Preserve Rows(lastrow)
        ' ReDim Preserve can only resize the last dimension of a two-dimensional array, and rows
        ' are the first dimension of Text. So the kept cells are copied into a new array.
        ReDim larry(lastrow, ncol)

        For iRow = 1 To lastrow
            For iCol = 1 To ncol
                larry(iRow, iCol) = Text(iRow, iCol)

                ' Spans are clipped so they do not pass lastrow. This uses the cell's stored
                ' RowID, not the loop index. For example, RowID 3 with NRows 4 and lastrow 5 gives
                ' 3 + 4 > 5, so NRows becomes 5 - 3 = 2.
                If larry(iRow, iCol).RowID + larry(iRow, iCol).NRows > lastrow Then
                    larry(iRow, iCol).NRows = lastrow - larry(iRow, iCol).RowID
                End If
            Next
        Next
        Text = larry

        ' The new height is the raw sum of the kept row weights, not a share of the old border
        ' height. For example, five kept rows of weight 1 give Border.Height 5, which makes the
        ' scale in GenerateRowColCords equal to 1.
        topy = 0
        For iRow = 1 To lastrow
            topy += Rows(iRow).Height
        Next

        Border.Height = topy

        Return r
    End Function

    ''' <summary>
    ''' Function to trim the rows and columns in a table so that they only to the area of the content
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TrimAllToWrapContent() As FunctionResponse
        Dim r As FunctionResponse
        ' Works like TrimRowsWrapContent, but trims the columns as well. Both the height and the
        ' width of the border are reset to the raw sums of the kept weights.
        Dim nrow As Integer = Rows.GetUpperBound(0)
        Dim ncol As Integer = Cols.GetUpperBound(0)
        Dim lastrow As Integer
        Dim lastcol As Integer
        Dim larry(,) As sCellText
        Dim topy As Double
        Dim topx As Double
        Dim iRow As Integer
        Dim iCol As Integer


        For iRow = 1 To nrow
            For iCol = 1 To ncol
                If Not Text(iRow, iCol).Text = "" Then
                    lastrow = iRow
                End If
            Next
        Next

        ' Walks column by column so that lastcol ends as the right-most column holding any text.
        ' With no text at all it stays 0, and only column 1 is kept.
        For iCol = 1 To ncol
            For iRow = 1 To nrow
                If Not Text(iRow, iCol).Text = "" Then
                    lastcol = iCol
                End If
            Next
        Next
        ' One extra row and one extra column are kept past the last text where the table has them.
        lastcol = Math.Min(lastcol + 1, ncol)
        lastrow = Math.Min(lastrow + 1, nrow)

        ' Cols and Rows are one-dimensional, so ReDim Preserve keeps their leading entries. Text
        ' is rebuilt into larry below because both of its dimensions shrink.
        ReDim Preserve Cols(lastcol)
        ReDim Preserve Rows(lastrow)
        ReDim larry(lastrow, lastcol)

        For iRow = 1 To lastrow
            For iCol = 1 To lastcol
                larry(iRow, iCol) = Text(iRow, iCol)

                ' Column spans are clipped the same way as row spans. For example, ColID 2 with
                ' NCols 3 and lastcol 3 gives NCols = 1.
                If larry(iRow, iCol).ColID + larry(iRow, iCol).NCols > lastcol Then
                    larry(iRow, iCol).NCols = lastcol - larry(iRow, iCol).ColID
                End If

                If larry(iRow, iCol).RowID + larry(iRow, iCol).NRows > lastrow Then
                    larry(iRow, iCol).NRows = lastrow - larry(iRow, iCol).RowID
                End If
            Next
        Next
        Text = larry

        topy = 0
        For iRow = 1 To lastrow
            topy += Rows(iRow).Height
        Next

        ' The border width becomes the plain sum of the kept column weights. For example, kept
        ' widths 1, 2 and 1 give Border.Width 4.
        topx = 0
        For iCol = 1 To lastcol
            topx += Cols(iCol).Width
        Next

        Border.Width = topx
        Border.Height = topy

        Return r

    End Function

    ''' <summary>
    ''' Function to update the display of cell x and y coordinates on an xyGridEntry object
    ''' </summary>
    ''' <param name="inGrid">The grid to updaet</param>
    ''' <remarks></remarks>
    Public Sub UpdateGridDisplay(ByVal inGrid As ZENLELIXGridEditor)
        ' Sizes the editor to the table: nrow + 1 grid rows and ncol grid columns. The editor's
        ' columns are 0-based, so table column iCol maps to grid column iCol - 1.
        Dim nrow As Integer = Rows.GetUpperBound(0)
        Dim ncol As Integer = Cols.GetUpperBound(0)
        Dim iCol As Integer
        Dim tw As Double
        Dim f As Double

        With inGrid
            ' Selecting everything and then clearing the selection leaves the editor with nothing
            ' selected before it is resized.
            .SelectAll()
            .ClearSelection()
            .RowCount = nrow + 1
            .ColumnCount = ncol
            ' These settings apply to the first grid column and grid row. The scaling loop below
            ' then replaces the first column's width of 50.
            .Columns(0).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomRight
            .Columns(0).Width = 50
            .Rows(0).Height = 24

            'compute overall width to scale to
            For iCol = 1 To ncol
                tw += Cols(iCol).Width
            Next
            ' f maps the total column weight to the editor's pixel width. For example, a width of
            ' 600 with weights 1, 2 and 3 gives tw = 6 and f = 100, so the columns become 100, 200
            ' and 300.
            f = inGrid.Width / tw

            'scale column widths
            For iCol = 1 To ncol
                inGrid.Columns(iCol - 1).Width = CInt(Cols(iCol).Width * f)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Function to update the text in a row
    ''' </summary>
    ''' <param name="inRow">The row ID to update</param>
    ''' <param name="inText">The data to place in the row</param>
    ''' <remarks></remarks>
    Public Sub DefineRowText(ByVal inRow As Integer, ByVal ParamArray inText() As String)


        ' Each string replaces the whole cell with a new sCellText, which discards that cell's
        ' format, IDName and span; DefineRow keeps these. Strings beyond NCols are skipped, and
        ' the row index is not checked.
        Dim nText As Integer = inText.GetUpperBound(0)
        Dim ncol As Integer = NCols
        Dim iText As Integer
        Dim ic As Integer
        For iText = 0 To nText
            ic = iText + 1

            If ic <= ncol Then
                Me.Text(inRow, ic) = New sCellText(inText(iText))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Function to add a cell view to the table
    ''' </summary>
    ''' <param name="inRow1">The minimum row</param>
    ''' <param name="inRow2">The maximum row</param>
    ''' <param name="inCol1">The minimum column</param>
    ''' <param name="inCol2">The maximum column</param>
    ''' <param name="inView">The pre configured view to use</param>
    ''' <param name="inMar"> The Margins object</param>
    ''' <remarks></remarks>
    Public Sub AddCellView(ByVal inRow1 As Integer, ByVal inRow2 As Integer,
                         ByVal inCol1 As Integer, ByVal inCol2 As Integer, inView As sView2D, inMar As sMargins2D)

        ' Row2 and Col2 are used as boundary indices by GetRectFromTableCells in Draw2D, so they
        ' mark the end of the range. For example, a view over columns 1 and 2 needs Col1 = 1 and
        ' Col2 = 3. The margins shrink that rectangle before the view is fitted.
        Dim inst As sCellView2D = New sCellView2D(inRow1, inRow2, inCol1, inCol2, inView)
        inst.Margins = inMar
        CellViews.Add(inst)


    End Sub

    ''' <summary>
    ''' Function to return the X  coordinates for the start of the columns
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ColXCords() As Double()
        Get
            ' Returns the cached array itself, not a copy, so changes made by a caller show up
            ' until the next layout. It is Nothing before the first GenerateRowColCords, and entry
            ' 0 is unused.
            Return myColX
        End Get
    End Property

    ''' <summary>
    ''' Function to get the Y coordinates for the start of the rows
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property RowYCords() As Double()
        Get
            ' Same as ColXCords, for the row boundaries, which are ordered from the top edge down.
            Return myRowY
        End Get
    End Property

    Public Property NCols() As Integer
        Get
            ' A read can allocate a one-slot Cols array when it is Nothing, and then returns 0.
            If Not Cols Is Nothing Then
                Return Cols.GetUpperBound(0)
            Else
                ReDim Cols(0)
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' Grows or shrinks Cols and keeps existing entries. Text is not resized, so callers
            ' must keep it in step; ReadFromXML allocates Text only after these counts are known.
            ReDim Preserve Cols(value)

        End Set
    End Property

    Public Property NRows() As Integer
        Get
            If Not Rows Is Nothing Then
                ' A read can allocate a one-slot Rows array when it is Nothing, and then returns
                ' 0.
                Return Rows.GetUpperBound(0)
            Else
                ReDim Rows(0)
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' Resizes only Rows. Text keeps its old bounds until it is reallocated.
            ReDim Preserve Rows(value)

        End Set
    End Property

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML

        ' Defaults to true, so the flag stays on unless a ScaleFontToFit tag in the file turns it
        ' off.
        ScaleFontToFit = True
        ' Reads one line at a time until EOF, the table's closing tag or inEndTag. Each element
        ' reader below consumes lines up to its own end tag, so the loop resumes after that
        ' element.
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case Is = "Caption"
                    Caption = inFile.ValString '1/6/2016

                Case Is = "IDName"
                    IDName = inFile.ValString
                Case Is = "NCols"
                    ' Uses the NCols property setter, which resizes Cols while keeping existing
                    ' entries.
                    NCols = inFile.ValInteger
                Case Is = "NRows"
                    NRows = inFile.ValInteger
                Case Is = "Border"
                    ' The Border tag's comma-separated attributes are parsed as doubles and passed
                    ' to the sRectangle2D constructor.
                    Border = New sRectangle2D(inFile.AttributesDouble(","))
                Case Is = "HeaderLines"
                    HeaderLines = inFile.ValInteger '1/6/2016
                Case Is = "MembTag"
                    MembTag = inFile.ValString
                Case Is = "UseStyle"
                    UseStyle = inFile.ValBool
                Case Is = "ScaleFontToFit"
                    ScaleFontToFit = inFile.ValBool
                Case Is = "BorderCode"
                    BorderCode = inFile.ValString
                Case Is = "TableRow"
                    Dim trow As sTableRow = New sTableRow
                    ' The row reader consumes lines up to "/TableRow". A RowID past the current
                    ' bound grows Rows first. For example, with NRows 3, a row with RowID 5
                    ' resizes Rows to 5 and leaves row 4 at its default.
                    trow.ReadFromXML(inFile, "/TableRow")
                    If trow.RowID > NRows Then NRows = trow.RowID
                    Rows(trow.RowID) = trow
                Case Is = "TableColumn"
                    Dim tcol As sTableCol = New sTableCol
                    ' Same as for rows: a ColID beyond NCols enlarges Cols before the column is
                    ' stored.
                    tcol.ReadFromXML(inFile, "/TableColumn")
                    If tcol.ColID > NCols Then NCols = tcol.ColID
                    Cols(tcol.ColID) = tcol
                Case Is = "CellText"
                    ' Text is allocated at the first cell using the counts known at that moment.
                    ' This is why WriteToXML writes the counts, rows and columns before any cell
                    ' text.
                    If Text Is Nothing Then ReDim Text(NRows, NCols)
                    Dim cTxt As New sCellText
                    cTxt.ReadFromXML(inFile, "/CellText")
                    ' Cells that fall outside the allocated grid are read and then dropped.
                    If cTxt.ColID <= NCols And cTxt.RowID <= NRows Then
                        Text(cTxt.RowID, cTxt.ColID) = cTxt
                    End If
                Case Is = "CellView"
                    'for table cells control 04-17-2016
                    Dim cv As sCellView2D = New sCellView2D
                    ' The view reader consumes lines up to the end tag that the file reports for
                    ' the current element.
                    cv.ReadFromXML(inFile, inFile.TagTextEnd)
                    CellViews.Add(cv)


                Case Is = "BorderFormat"
                    BorderFmt = New sDrawProperties(inFile.AttributesString(","))
                Case Is = "VGridFormat"
                    VGridFmt = New sDrawProperties(inFile.AttributesString(","))
                Case Is = "HGridFormat"
                    HGridFmt = New sDrawProperties(inFile.AttributesString(","))
                Case Is = "TransGlobal"
                    TransGlobal.ReadFromXML(inFile, inFile.TagTextEnd)
                Case Is = "TransLocal"
                    TransLocal.ReadFromXML(inFile, inFile.TagTextEnd)
                Case Is = "DrawProperties"
                    ' The DrawProperties setter discards its value, so this tag is read but has no
                    ' effect.
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                ' Matches either the table's own closing tag or the caller's end tag. A table
                ' without any cell text still gets a correctly sized Text array here.
                Case Is = "/TextTable", inEndTag
                    '1/6/2016
                    If Text Is Nothing Then ReDim Text(NRows, NCols)
                    Alive = True
                    Exit Do
            End Select
        Loop

    End Function

    ''' <summary>
    ''' Function to split a table equally by height
    ''' </summary>
    ''' <param name="inHeight">The maximum height of any schedule</param>
    ''' <returns>A structure containing the array of new  tables</returns>
    ''' <remarks></remarks>
    Public Function SplitByHeight(ByVal inHeight As Double) As sTextTables
        ' r starts as Nothing, and its Tables array is allocated with upper bound ntbl, so pieces
        ' are stored from index 1.
        Dim r As sTextTables = Nothing
        Dim th As Double
        Dim ntbl As Integer
        Dim iFirst As Integer = 1
        Dim iLast As Integer = 1
        Dim newtbl As sTextTable
        Dim row As Integer
        Dim col As Integer
        Dim ndx As Integer
        Dim newRow As Integer
        Dim ih As Double = 0
        Dim ts As Double
        Dim ic As Integer
        th = Border.Height
        If th > inHeight Then
            ' The number of pieces is rounded up. For example, a border height of 25 with inHeight
            ' 10 gives Ceiling(2.5) = 3 pieces.
            ntbl = Math.Ceiling(th / inHeight)
            ReDim r.Tables(ntbl)
            iFirst = 1
            iLast = 1

            For ndx = 1 To NRows
                ih += Rows(ndx).Height
            Next
            ' ts converts row weights into drawn heights. For example, weights summing to 50 with
            ' Border.Height 25 give ts = 0.5.
            ts = Border.Height / ih

            For idx = 1 To ntbl
                'need to find row offset - iLast is next row to capture
                ih = 0
                ' Scaled heights are added from iFirst until the total passes inHeight. The row
                ' that crosses the limit becomes iLast and is included in this piece. For example,
                ' with scaled heights of 4 and inHeight 10, rows 1 to 3 total 12 and iLast becomes
                ' 3.
                For row = iFirst To NRows
                    ih += Rows(row).Height * ts
                    If ih > inHeight Then
                        iLast = row
                        Exit For
                    End If
                Next row
                ' If no row passes the limit, iLast keeps a value below iFirst, and the piece
                ' takes every remaining row. The same happens when the first row alone passes the
                ' limit.
                If iLast <= iFirst Then
                    iLast = NRows
                End If
                ' Each piece is placed at the origin with height ih, which includes the crossing
                ' row. Only the outline flag is carried over. Grid formats, caption and views take
                ' the constructor defaults.
                newtbl = New sTextTable(0.0, 0.0, Border.Width, ih, iLast - iFirst + 1, NCols, BorderFmt.Outlined)

                newRow = 0
                For row = iFirst To iLast
                    newRow += 1
                    For col = 1 To NCols
                        newtbl.Text(newRow, col) = Text(row, col)
                    Next col
                    newtbl.Rows(newRow) = Rows(row)
                Next row

                ' The next piece starts on the row after this piece's last row. Column settings
                ' are copied to every piece, so all pieces keep the same column layout.
                iFirst = iLast + 1
                For ic = 1 To Me.NCols
                    newtbl.Cols(ic) = Cols(ic)
                Next

                r.Tables(idx) = newtbl
            Next idx

        Else
            ' When the table already fits within inHeight, a single duplicate is returned at index
            ' 1.
            ReDim r.Tables(1)
            r.Tables(1) = Me.Duplicate()
        End If
        Return r
    End Function

    ''' <summary>
    ''' Function to split a table into a number of equal parts
    ''' </summary>
    ''' <param name="inNos">Number of tables to return</param>
    ''' <returns>A structure containing the array of new tables</returns>
    ''' <remarks></remarks>
    Public Function SplitEqually(ByVal inNos As Integer) As sTextTables
        Dim r As sTextTables = Nothing
        Dim th As Double
        Dim newtbl As sTextTable
        Dim row As Integer
        Dim col As Integer
        Dim ic As Integer
        Dim ncol As Integer
        th = Border.Height

        If inNos > 1 Then
            ' An even row count gets one more row, copied from the last row's settings but with no
            ' text. This changes the table itself, because the method runs on Me. Text is not
            ' resized for the added row.
            If IsEven(Me.NRows) Then
                Me.NRows += 1
                ReDim Preserve Me.Rows(NRows)
                Rows(Me.NRows) = Rows(Me.NRows - 1)
            End If

            Dim idx As Integer
            Dim iFirst As Integer = 1
            Dim iLast As Integer = 1
            ReDim r.Tables(inNos)
            Dim newRow As Integer
            Dim ih As Integer
            ' ih is the number of rows per piece, rounded up. For example, 9 rows in 3 pieces
            ' gives ih = 3, and each piece gets height th / inNos.
            ih = CInt(Math.Ceiling(CDbl(NRows) / CDbl(inNos)))
            Dim hnew As Double = th / inNos

            For idx = 1 To inNos
                ' Windows are ih rows wide: piece 1 covers 1..3 and piece 2 covers 4..6. From the
                ' third piece on, each window is moved back by idx - 2 rows, so piece 3 covers
                ' 6..8 rather than 7..9.
                iFirst = CInt((idx - 1) * ih + 1)
                iLast = CInt(idx * ih)
                If idx > 2 Then
                    iFirst = iFirst - (idx - 2)
                    iLast = iLast - (idx - 2)
                End If

                ' The new table has one slot per row in the window. For pieces after the first,
                ' the repeated row 1 takes the first slot, and the check at the copy loop drops
                ' any row that no longer fits.
                newtbl = New sTextTable(0.0, 0.0, Border.Width, hnew, iLast - iFirst + 1, NCols, BorderFmt.Outlined)
                newRow = 0
                iLast = Math.Min(iLast, NRows)
                ''this is a screen for table caption

                If idx > 1 Then
                    ' Pieces after the first start with a copy of row 1's texts and settings. Only
                    ' the first piece receives the caption.
                    newRow += 1
                    For col = 1 To Me.NCols
                        newtbl.Text(newRow, col) = Me.Text(1, col)
                    Next

                    newtbl.Rows(newRow) = Me.Rows(1)
                Else
                    newtbl.Caption = Me.Caption

                End If

                ' ncol holds the upper bound of Text's first dimension, its row count. Rows added
                ' to Rows without resizing Text, such as the one appended above, get settings but
                ' no texts.
                ncol = Me.Text.GetUpperBound(0)
                For row = iFirst To iLast
                    newRow += 1
                    If newRow <= newtbl.NRows Then
                        If row <= ncol Then
                            For col = 1 To NCols
                                newtbl.Text(newRow, col) = Me.Text(row, col)
                            Next col
                        End If
                        newtbl.Rows(newRow) = Rows(row)
                    End If
                Next row

                For ic = 1 To Me.NCols
                    newtbl.Cols(ic) = Me.Cols(ic)
                Next

                If Me.CellViews.Count > 0 Then
                    For ic = 1 To Me.CellViews.Count
                        Dim cv As sCellView2D
                        ' Only views lying wholly inside the window and starting after its first
                        ' row are copied. They are renumbered so that iFirst becomes 1, or 2 when
                        ' row 1 has been put in front.
                        If Me.CellViews(ic).Row1 > iFirst And Me.CellViews(ic).Row2 <= iLast Then
                            cv = Me.CellViews(ic)
                            ' For example, with iFirst 4 in piece 2, a view over rows 5..6 becomes
                            ' rows 3..4: 5 - 4 + 2 = 3 and 6 - 4 + 2 = 4.
                            cv.Row1 = cv.Row1 - iFirst + If(idx > 1, 2, 1)
                            cv.Row2 = cv.Row2 - iFirst + If(idx > 1, 2, 1)
                            newtbl.CellViews.Add(cv)
                        End If
                    Next
                End If

                r.Tables(idx) = newtbl
            Next idx
        Else
            ' inNos of 1 or less returns a single duplicate at index 1.
            ReDim r.Tables(1)
            r.Tables(1) = Me.Duplicate
        End If

        Return r

    End Function

#Region "Draw"
    ''' <summary>
    ''' Function to display me to the device
    ''' </summary>
    ''' <param name="inPaper">The graphics device to draw to</param>
    ''' <param name="inViewer">the viewer to use in conversion</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D

        If Not Alive Then GoTo ExitHere
        ' With ForRelease set, runtime errors jump to the handler, which calls GetFWError;
        ' otherwise they propagate to the caller.
        If ForRelease Then On Error GoTo ErrorHandler
        ' The boundaries are rebuilt on every draw, so changes to the weights, the border or the
        ' transforms take effect at once.
        GenerateRowColCords()
        Dim rowCount As Integer = Rows.GetUpperBound(0) ' UBound(Rows)
        Dim colCount As Integer = Cols.GetUpperBound(0) ' UBound(Rows)
        Dim irow As Integer
        Dim icol As Integer
        Dim tr As Integer
        Dim tc As Integer
        Dim x1 As Double = myColX(1)
        Dim x2 As Double = myColX(colCount + 1)
        Dim y1 As Double
        Dim y2 As Double = myRowY(HeaderLines + 1)
        Dim t1 As Double

        Dim br As sRectangle2D
        Dim did As sDrawProperties

        '1/4/2016
        'draw caption
        If Not Caption = "" Then
            ' The caption is centred across the table. It sits above the top edge by a quarter of
            ' row 1's raw height weight, not its scaled drawn height.
            Dim p1 As sPoint2D = New sPoint2D((x1 + x2) / 2.0, (myRowY(1) + Rows(1).Height * 0.25))
            Dim inst As sTextBox
            inst = New sTextBox(Caption, p1, 0.0)
            inst.TextProperties = New sTextProperties(System.Drawing.Color.Black, "Arial",
                                                     15, 0, VerAlignTypes.Top,
                                                     HorAlignTypes.Mid, True, False, 20)
            inst.TextProps.AllCaps = True
            inst.Draw2D(inPaper, inViewer)

        End If

        Dim y3 As Double
        ' Row fills are painted first and column fills over them, so a filled column covers a
        ' filled row where they cross. Lines and text are drawn later, on top of both.
        For irow = 1 To rowCount
            If Rows(irow).Filled Then
                y1 = myRowY(irow)
                y3 = myRowY(irow + 1)
                did = New sDrawProperties(Rows(irow).FillColor, 1.0, Rows(irow).FillColor, False, True)
                did.Transparancy = Rows(irow).Transparancy
                inViewer.DrawRectangle(inPaper, did, x1, y1, x2, y3)
            End If
        Next

        'draw filled columns
        y1 = myRowY(1)
        y3 = myRowY(rowCount + 1)
        For icol = 1 To colCount
            If Cols(icol).Filled Then
                x1 = myColX(icol)
                x2 = myColX(icol + 1)
                did = New sDrawProperties(Cols(icol).FillColor, 1.0, Cols(icol).FillColor, False, True)
                did.Transparancy = Cols(icol).Transparancy
                inViewer.DrawRectangle(inPaper, did, x1, y1, x2, y3)
            End If
        Next

        'draw header box
        If HeaderLines > 0 Then
            x1 = myColX(1)
            x2 = myColX(colCount + 1)
            y1 = myRowY(HeaderLines + 1)
            y2 = myRowY(1)
            inViewer.DrawRectangle(inPaper, BorderFmt, x1, y1, x2, y2)
        End If

        'draw outer box
        x1 = myColX(1)
        ' The outer box spans from the bottom of the header rows to the table bottom. With
        ' HeaderLines 0 its top is myRowY(1), so it frames the whole table.
        x2 = myColX(colCount + 1)
        y1 = myRowY(rowCount + 1)
        y2 = myRowY(HeaderLines + 1)
        inViewer.DrawRectangle(inPaper, BorderFmt, x1, y1, x2, y2)

        ' The line at the top of row irow is skipped when the row above has NoLine. Horizontal
        ' lines span the full width, whatever the cell spans are.
        For irow = 2 To rowCount
            If Not Rows(irow - 1).NoLine Then
                y1 = myRowY(irow)
                inViewer.DrawLine(inPaper, HGridFmt, x1, y1, x2, y1)
            End If
        Next

        y1 = myRowY(rowCount + 1)
        y2 = myRowY(1)
        ' Same rule for vertical lines: the boundary left of column icol is skipped when column
        ' icol - 1 has NoLine. The lines run the full table height.
        For icol = 2 To colCount
            If Not Cols(icol - 1).NoLine Then
                x1 = myColX(icol)
                inViewer.DrawLine(inPaper, VGridFmt, x1, y1, x1, y2)
            End If
        Next

        '4/21/2016
        'first compute the best fit
        '5-7-2016
        Dim ScaleP As Double = 1.0
        ' The caps setting comes from the view options for "TableText" and is written into every
        ' drawn cell's format. It replaces whatever AllCap or CellFormat set earlier.
        Dim AllCapsText As Boolean = GetTextPropertiesFromViewOpts("TableText", OutputDevice).AllCaps

        ' First pass: the shared factor starts at 1.0 and takes the smallest per-cell fit above
        ' 0.001, so text is only ever shrunk, never enlarged. For example, fits of 1.4, 0.8 and
        ' 0.6 give 0.6.
        If ScaleFontToFit Then
            For irow = 1 To rowCount
                If Rows(irow).Height > 0 Then
                    For icol = 1 To colCount
                        If Cols(icol).Width > 0 Then
                            If Text(irow, icol).Text IsNot Nothing Then
                                If Text(irow, icol).Text <> "" Then
                                    ' A span of 0 counts as 1. The rectangle runs from boundary
                                    ' irow to irow + tr, and from icol to icol + tc. For example,
                                    ' NCols 2 at column 3 covers boundaries 3 to 5, which is
                                    ' columns 3 and 4.
                                    tr = Math.Max(Text(irow, icol).NRows, 1)
                                    tc = Math.Max(Text(irow, icol).NCols, 1)
                                    br = GetRectFromTableCells(irow, irow + tr, icol, icol + tc)
                                    br.Inflate(-0.05, -0.05, True)
                                    ' The column and row alignments are written into the cell's
                                    ' stored format on every draw, so they override any alignment
                                    ' set on the cell itself.
                                    Text(irow, icol).Fmt.HAlign = Cols(icol).Align
                                    Text(irow, icol).Fmt.VAlign = Rows(irow).Align

                                    Text(irow, icol).Fmt.AllCaps = AllCapsText
                                    t1 = ComputeFontScaleToFit(inPaper, inViewer, Text(irow, icol).Text, Text(irow, icol).Fmt, br)

                                    If t1 > 0.001 Then
                                        ScaleP = Math.Min(t1, ScaleP)
                                    End If

                                End If
                            End If
                        End If

                    Next
                End If

            Next
        Else
            ScaleP = 1.0
        End If

        ' Second pass: the same rectangle, alignment and caps are used as in the measuring pass,
        ' so each cell is drawn as it was measured, scaled by the shared factor.
        For irow = 1 To rowCount
            If Rows(irow).Height > 0 Then
                For icol = 1 To colCount
                    If Cols(icol).Width > 0 Then
                        If Not Text(irow, icol).Text Is Nothing Then
                            If Not Text(irow, icol).Text = "" Then
                                'get the ranges
                                tr = Math.Max(Text(irow, icol).NRows, 1)
                                tc = Math.Max(Text(irow, icol).NCols, 1)
                                br = GetRectFromTableCells(irow, irow + tr, icol, icol + tc)
                                br.Inflate(-0.05, -0.05, True)
                                Text(irow, icol).Fmt.HAlign = Cols(icol).Align
                                Text(irow, icol).Fmt.VAlign = Rows(irow).Align

                                Text(irow, icol).Fmt.AllCaps = AllCapsText
                                DrawTextInRectangle(inPaper, inViewer, Text(irow, icol).Text, Text(irow, icol).Fmt, br, ScaleP)

                            End If
                        End If
                    End If

                Next
            End If

        Next


        Dim cv As sCellView2D
        Dim minsize As Double

        ' Views whose rectangle, after margins, is no larger than Tol.MinLength in either
        ' direction are skipped.
        minsize = Tol.MinLength
        tr = CellViews.Count
        For irow = 1 To tr
            cv = CellViews(irow)
            'drawing code 3/22/2016
            If CellViews.Items(irow).View2D.ScaleX = 0 Then CellViews.Items(irow).View2D.ScaleX = 1.0
            br = GetRectFromTableCells(cv.Row1, cv.Row2, cv.Col1, cv.Col2)
            br.AdjustByMargins(cv.Margins)
            If br.Width > minsize And br.Height > minsize Then 'By adjusting Rect then view nor adjusting view'
                ' The view is fitted to the cell rectangle first, then its image is drawn, and
                ' then its entities on top.
                CellViews.Items(irow).ScaleToFitRectangle(br, True)
                CellViews(irow).DrawImage(br, inPaper, inViewer, True)
                CellViews(irow).Draw2D(inPaper, inViewer)
                ' When the view's first row has NoLine, the view's top and bottom boundaries are
                ' drawn with the horizontal grid format, spanning its columns.
                If Rows(cv.Row1).NoLine Then
                    x1 = myColX(cv.Col1)
                    x2 = myColX(cv.Col2)
                    y1 = myRowY(cv.Row1)
                    y2 = myRowY(cv.Row2)
                    inViewer.DrawLine(inPaper, HGridFmt, x1, y1, x2, y1)
                    inViewer.DrawLine(inPaper, HGridFmt, x1, y2, x2, y2)
                End If
            End If
            cv = New sCellView2D
        Next


ExitHere:
        Exit Function

ErrorHandler:
        GetFWError()
    End Function

    ''' <summary>
    ''' Function to compute the scale factor for text to fit in rectangle
    ''' </summary>
    ''' <param name="inPaper">The graphics device</param>
    ''' <param name="inViewer">The viewer to use in the conversion</param>
    ''' <param name="inText">The text</param>
    ''' <param name="inTProps">The text properties</param>
    ''' <param name="inRect">The rectangle</param>
    ''' <returns>The scale factor</returns>
    ''' <remarks></remarks>
    Private Function ComputeFontScaleToFit(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inText As String, inTProps As sTextProperties, inRect As sRectangle2D) As Double
        'compute the text string after replacing variables
        Dim slabel As String = inText
        ' Applies the same caps, tab stops and alignments as DrawTextInRectangle, so the measured
        ' size matches the drawn text. The result is the largest factor by which the unscaled font
        ' fits the rectangle.
        Dim lfont As System.Drawing.Font
        Dim rf As System.Drawing.RectangleF
        Dim mybrush As System.Drawing.Brush
        Dim fmt As System.Drawing.StringFormat
        lfont = inTProps.GetFont
        Dim fbold As Boolean = inTProps.Bold
        Dim fitalic As Boolean = inTProps.Italic
        ' Upper-casing comes before measuring because capitals usually take more room than lower
        ' case.
        If inTProps.AllCaps Then
            slabel = slabel.ToUpper
        End If
        rf = inViewer.DeviceRectFromRect2D(inRect)

        mybrush = New System.Drawing.SolidBrush(inTProps.Color)
        fmt = New System.Drawing.StringFormat

        'check for tabs
        If Not inTProps.TabWidths Is Nothing Then
            ' TabWidths is read from index 1. For example, an upper bound of 3 fills tc(0..2) from
            ' TabWidths(1..3), and FirstTab gives the offset of the first stop.
            Dim ntabs As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
            Dim tc() As Single
            ReDim tc(ntabs)
            Dim i As Integer
            For i = 0 To ntabs
                tc(i) = CSng(inTProps.TabWidths(i + 1))
            Next i
            fmt.SetTabStops(CSng(inTProps.FirstTab), tc)
        End If

        Select Case inTProps.VAlign
            Case VerAlignTypes.Mid
                fmt.LineAlignment = System.Drawing.StringAlignment.Center
            Case VerAlignTypes.Top
                fmt.LineAlignment = System.Drawing.StringAlignment.Near
            Case VerAlignTypes.Bot
                fmt.LineAlignment = System.Drawing.StringAlignment.Far
            Case Else
                'default to mid
                fmt.LineAlignment = System.Drawing.StringAlignment.Center
        End Select
        Select Case inTProps.HAlign
            Case HorAlignTypes.Mid
                fmt.Alignment = System.Drawing.StringAlignment.Center
            Case HorAlignTypes.Left
                fmt.Alignment = System.Drawing.StringAlignment.Near
            Case HorAlignTypes.Right
                fmt.Alignment = System.Drawing.StringAlignment.Far
            Case Else
                'default to left
                fmt.Alignment = System.Drawing.StringAlignment.Near
        End Select
        Dim mySize As System.Drawing.SizeF
        mySize = New System.Drawing.SizeF(rf.Width, rf.Height)

        ' Passing the device rectangle's size as the layout area lets MeasureString wrap the text
        ' to that width before reporting its size.
        mySize = inPaper.MeasureString(slabel, lfont, mySize, fmt)
        ' Each factor is the room available over the room used, taken as absolute values. For
        ' example, a 100 by 20 device rectangle and a measured 80 by 40 give 1.25 and 0.5, and the
        ' smaller, 0.5, is returned.
        Dim tx As Double = Math.Abs(rf.Width / mySize.Width)
        Dim ty As Double = Math.Abs(rf.Height / mySize.Height)
        ' The font, format and brush are GDI objects, so they are disposed of here rather than
        ' left to the garbage collector.
        lfont.Dispose()
        fmt.Dispose()

        mybrush.Dispose()
        Return Math.Min(tx, ty)
    End Function

    ''' <summary>
    ''' Function to draw text in a table cell rectangle
    ''' </summary>
    ''' <param name="inPaper">The graphics device to draw to</param>
    ''' <param name="inViewer">the viewer to use in the conversion</param>
    ''' <param name="inText">The text</param>
    ''' <param name="inTProps">The text properties</param>
    ''' <param name="inRect">The rectangle to draw the text in</param>
    ''' <param name="inFact">The scale multiplier</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DrawTextInRectangle(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inText As String, inTProps As sTextProperties, inRect As sRectangle2D, inFact As Double) As Double
        'compute the text string after replacing variables
        Dim slabel As String = inText
        Dim lfont As System.Drawing.Font
        Dim rf As System.Drawing.RectangleF
        Dim mybrush As System.Drawing.Brush
        Dim fmt As System.Drawing.StringFormat
        ' The font comes from the cell format with the shared factor passed in, which is how every
        ' cell in the table ends up shrunk by the same amount.
        lfont = inTProps.GetFont(inFact)
        Dim fbold As Boolean = inTProps.Bold
        Dim fitalic As Boolean = inTProps.Italic

        rf = inViewer.DeviceRectFromRect2D(inRect)

        mybrush = New System.Drawing.SolidBrush(inTProps.Color)
        fmt = New System.Drawing.StringFormat

        'check for tabs
        If Not inTProps.TabWidths Is Nothing Then
            Dim ntabs As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
            Dim tc() As Single
            ReDim tc(ntabs)
            Dim i As Integer
            For i = 0 To ntabs
                tc(i) = CSng(inTProps.TabWidths(i + 1))
            Next i
            fmt.SetTabStops(CSng(inTProps.FirstTab), tc)
        End If

        Select Case inTProps.VAlign
            Case VerAlignTypes.Mid
                fmt.LineAlignment = System.Drawing.StringAlignment.Center
            Case VerAlignTypes.Top
                fmt.LineAlignment = System.Drawing.StringAlignment.Near
            Case VerAlignTypes.Bot
                fmt.LineAlignment = System.Drawing.StringAlignment.Far
            Case Else
                'default to mid
                fmt.LineAlignment = System.Drawing.StringAlignment.Center
        End Select
        Select Case inTProps.HAlign
            Case HorAlignTypes.Mid
                fmt.Alignment = System.Drawing.StringAlignment.Center
            Case HorAlignTypes.Left
                fmt.Alignment = System.Drawing.StringAlignment.Near
            Case HorAlignTypes.Right
                fmt.Alignment = System.Drawing.StringAlignment.Far
            Case Else
                'default to left
                fmt.Alignment = System.Drawing.StringAlignment.Near
        End Select

        '7/15/2014
        slabel = inText 'slabel originally found from text box list
        If inTProps.AllCaps Then
            slabel = slabel.ToUpper
        End If
        ' Exceptions from DrawString are swallowed, so one cell that cannot be drawn does not stop
        ' the rest of the table.
        Try
            inPaper.DrawString(slabel, lfont, mybrush, rf, fmt)
        Catch ex As Exception
            'do not throw an error here
        End Try

        'clean up brushes
        mybrush.Dispose()
        lfont.Dispose()
        fmt.Dispose()
    End Function

    ''' <summary>
    ''' Function to generate the row and Column coordinates based upon current Table settings
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GenerateRowColCords() As FunctionResponse
        ' Builds myRowY and myColX from the weights, the border size and the two transforms. Every
        ' member that reads the boundaries depends on it, and it also writes corrected scale
        ' values back into the transforms.
        Dim rowCount As Integer
        Dim colCount As Integer
        Dim irow As Integer
        Dim icol As Integer
        Dim sum As Double
        Dim scl As Double
        Dim tx As Double
        If ForRelease Then On Error GoTo ErrorHandler
        rowCount = UBound(Me.Rows)
        colCount = UBound(Me.Cols)

        '3-27-2016
        If TransGlobal.Sx = 0 Then TransGlobal.Sx = 1.0
        If TransGlobal.Sy = 0 Then TransGlobal.Sy = 1.0

        If TransLocal.Sx = 0 Then TransLocal.Sx = 1.0
        If TransLocal.Sy = 0 Then TransLocal.Sy = 1.0

        ' Both arrays are sized to count + 1 so that entry count + 1 holds the closing boundary,
        ' and entry 0 is unused.
        ReDim myRowY(rowCount + 1)
        ReDim myColX(colCount + 1)

        For irow = 1 To rowCount
            sum += Rows(irow).Height
        Next
        ' scl turns row weights into heights that fill the border. For example, Border.Height 30
        ' with weights 1, 2 and 3 gives scl = 5 and boundaries 30, 25, 15 and 0. A total weight of
        ' 0 is not guarded against here.
        scl = Border.Height / sum
        sum = Border.Height
        myRowY(1) = sum
        For irow = 1 To rowCount - 1
            sum -= Rows(irow).Height * scl
            myRowY(irow + 1) = sum
        Next
        ' The last boundary is set exactly, so rounding in the running subtraction cannot leave a
        ' gap at the bottom.
        myRowY(rowCount + 1) = 0

        'get column settings
        For icol = 1 To colCount
            tx += Cols(icol).Width
        Next
        ' For example, Border.Width 8 with widths 1, 1 and 2 gives scl = 2 and boundaries 0, 2, 4
        ' and 8. The last one is set to the exact width for the same reason as the rows.
        scl = Border.Width / tx
        tx = 0
        myColX(1) = tx
        For icol = 1 To colCount - 1
            tx += Cols(icol).Width * scl
            myColX(icol + 1) = tx
        Next
        myColX(colCount + 1) = Border.Width

        '3-27-2016 add local transforms
        For irow = 1 To (rowCount + 1)
            myRowY(irow) += TransLocal.Dy
            myRowY(irow) *= TransLocal.Sy
        Next
        For icol = 1 To (colCount + 1)
            myColX(icol) += TransLocal.Dx
            myColX(icol) *= TransLocal.Sx
        Next

        'add global transforms
        For irow = 1 To (rowCount + 1)
            myRowY(irow) += TransGlobal.Dy
            myRowY(irow) *= TransGlobal.Sy
        Next
        For icol = 1 To (colCount + 1)
            myColX(icol) += TransGlobal.Dx
            myColX(icol) *= TransGlobal.Sx
        Next

ExitHere:
        Exit Function

ErrorHandler:
        GetFWError()

    End Function

    ''' <summary>
    ''' Function to get the rectangle defined by inputs
    ''' </summary>
    ''' <param name="inR1">The minimum row</param>
    ''' <param name="inR2">The maximum row</param>
    ''' <param name="inC1">The minimum column</param>
    ''' <param name="inC2">The maximum column</param>
    ''' <returns>The rectangle in project coordinates</returns>
    ''' <remarks></remarks>
    Private Function GetRectFromTableCells(inR1 As Integer, inR2 As Integer, inC1 As Integer, inC2 As Integer) As sRectangle2D
        Dim br As sRectangle2D
        ' inR2 and inC2 are boundary indices, not the last row and column. Y1 takes the lower
        ' boundary, and Height is the absolute difference, so the result holds in either
        ' direction. For example, with boundaries 30, 25, 15 and 0, inR1 = 2 and inR2 = 4 give Y1
        ' = 0 and Height = 25.
        br.X1 = myColX(inC1)
        br.Width = myColX(inC2) - myColX(inC1)
        br.Y1 = myRowY(inR2)
        br.Height = Math.Abs(myRowY(inR1) - myRowY(inR2))
        Return br
    End Function

    Public Function WriteToTextFile(ByRef inFile As String, ByVal inSep As String) As Boolean


        ' Uses the VB runtime's numbered file I/O. Output mode replaces any existing file, and
        ' each Print call writes the text as given.
        Dim ff As Integer = FreeFile()
        Dim rowCount As Integer
        Dim colCount As Integer
        Dim iRow As Integer
        Dim iCol As Integer
        Dim str As String
        FileOpen(ff, inFile, OpenMode.Output)
        rowCount = Rows.GetUpperBound(0)
        colCount = Cols.GetUpperBound(0)
        ' The caption comes first, followed by one line per row. Columns are joined with inSep and
        ' there is no trailing separator. Text that contains inSep is written unchanged.
        Print(ff, Caption & vbCrLf)
        For iRow = 1 To rowCount
            str = ""
            For iCol = 1 To colCount - 1
                str = str & Text(iRow, iCol).Text & inSep
            Next
            str = str & Text(iRow, colCount).Text & vbCrLf
            Print(ff, str)
        Next

        FileClose(ff)

    End Function

#End Region

#Region "INTERFACE"


    ''' <summary>
    ''' The getter returns a default value and the setter discards its input, so the table keeps no
    ''' separate drawing properties.
    ''' </summary>
    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get

        End Get
        Set(ByVal Value As sDrawProperties)

        End Set
    End Property


    ''' <summary>
    ''' Returns a default sBounds2D. UpdateBounds is the member that actually reports the extent.
    ''' </summary>
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function


    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        ' The offset is added to TransGlobal, which is applied before its scale. So the drawn
        ' shift is inDx * Sx; with Sx = 2, Move(1, 0) shifts the table by 2.
        TransGlobal.Dx += inDx
        TransGlobal.Dy += inDy
        Border.Move(inDx, inDy)

    End Sub


    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate

    End Sub


    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub


    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        ' A zero factor in either direction makes the call do nothing.
        If Not inDx = 0 And Not inDy = 0 Then
            ' The weights are multiplied along with the border. GenerateRowColCords divides them
            ' by their total, so their proportions stay the same and the new drawn size comes from
            ' the border. For example, widths 1 and 3 scaled by 2 still split the width 1 to 3.
            Border.Scale(inDx, inDy)
            TransGlobal.Dx *= inDx
            TransGlobal.Dy *= inDy
            Dim i As Integer
            If Not (Rows Is Nothing) Then
                For i = 1 To Rows.GetUpperBound(0)
                    Rows(i).Height *= inDy
                Next
            End If
            If Not (Cols Is Nothing) Then
                For i = 1 To Cols.GetUpperBound(0)
                    Cols(i).Width *= inDx
                Next
            End If
        End If

    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle


    End Sub


    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        ' Point selection never selects the table.
        Return False
    End Function


    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        ' Rectangle selection never selects the table either.
        Return False
    End Function


    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    End Function


    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get

        End Get
        Set(ByVal Value As sTextProperties)

        End Set
    End Property


    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

        ' Once the boundaries exist, they are rebuilt and their extremes merged into inBound.
        ' Before the first layout, the border corners are used instead.
        If Not myColX Is Nothing AndAlso Not myRowY Is Nothing Then
            GenerateRowColCords()
            Dim xb As New sBounds1D(0)
            xb.UpdateFromValue(myColX)
            Dim yb As New sBounds1D(0)
            yb.UpdateFromValue(myRowY)
            inBound.MinX = Math.Min(xb.Min, inBound.MinX)
            inBound.MinY = Math.Min(yb.Min, inBound.MinY)
            inBound.MaxX = Math.Max(xb.Max, inBound.MaxX)
            inBound.MaxY = Math.Max(yb.Max, inBound.MaxY)
        Else
            'no plot has been done yet so just on the border
            inBound.MinX = Math.Min(Border.X1, inBound.MinX)
            inBound.MinY = Math.Min(Border.Y1, inBound.MinY)
            inBound.MaxX = Math.Max(Border.GetX2, inBound.MaxX)
            inBound.MaxY = Math.Max(Border.GetY2, inBound.MaxY)
        End If

    End Sub

    ''' <summary>
    ''' Function to write the table contents to the specified Xml file
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ' 03-31-2016
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        'start table tag

        inTabs -= 1
        ' Nothing is written when either array is missing. Child lines are indented one tab deeper
        ' than the TextTable node.
        If Cols Is Nothing Or Rows Is Nothing Then Exit Function
        'Start Table node
        inFile.WriteNodeStart("TextTable", inTabs + 1)

        '1/4/2016 add Caption and IDName
        inFile.WriteValueLine("IDName", IDName, inTabs + 2)
        inFile.WriteValueLine("Caption", Caption, inTabs + 2)

        'write out table level variables
        inFile.WriteValueLine("NCols", UBound(Cols), inTabs + 2)
        inFile.WriteValueLine("NRows", UBound(Rows), inTabs + 2)
        inFile.WriteValueLine("HeaderLines", HeaderLines, inTabs + 2) '1/6/2016

        ' These tags are written only when they differ from empty or false. On reading, a missing
        ' ScaleFontToFit tag leaves it true.
        If UseStyle Then inFile.WriteValueLine("UseStyle", UseStyle.ToString, inTabs + 2)
        If BorderCode <> "" Then inFile.WriteValueLine("BorderCode", BorderCode, inTabs + 2)
        If ScaleFontToFit Then inFile.WriteValueLine("ScaleFontToFit", ScaleFontToFit.ToString, inTabs + 2)
        If MembTag <> "" Then inFile.WriteValueLine("MembTag", MembTag, inTabs + 2)
        'Write out border box
        inFile.WriteAttributeLine("Border", inTabs + 2,
                                  "X1", DblToStr(Border.X1),
                                  "Y1", DblToStr(Border.Y1),
                                  "Width", DblToStr(Border.Width),
                                  "Height", DblToStr(Border.Height)
                                  )
        BorderFmt.WriteToXML(inFile, inTabs + 2, "BorderFormat")
        VGridFmt.WriteToXML(inFile, inTabs + 2, "VGridFormat")
        HGridFmt.WriteToXML(inFile, inTabs + 2, "HGridFormat")

        ' Transforms are written only when not at their defaults, each under its own tag.
        If Not TransGlobal.IsDefault Then
            TransGlobal.XMLTag = "TransGlobal"
            TransGlobal.WriteToXML(inFile, inTabs + 2)
        End If
        If Not TransLocal.IsDefault Then
            TransLocal.XMLTag = "TransLocal"
            TransLocal.WriteToXML(inFile, inTabs + 2)
        End If
        Dim nCol As Integer = Cols.GetUpperBound(0)
        Dim nrow As Integer = Rows.GetUpperBound(0)
        Dim iRow As Integer
        Dim iCol As Integer


        ' Columns are written before rows, and both before any cell text, so the reader can size
        ' Text before cells arrive.
        For iCol = 1 To nCol
            inFile.WriteNodeStart("TableColumn", inTabs + 2)
            inFile.WriteAttributeLine("Attributes", inTabs + 3,
                        "ColID", iCol,
                        "Width", DblToStr(Cols(iCol).Width),
                        "Align", Cols(iCol).Align.ToString,
                        "Filled", Cols(iCol).Filled.ToString,
                        "FillColor", cApp.ColorARGBToStr(Cols(iCol).FillColor),
                        "Transparency", Cols(iCol).Transparancy,
                        "NoLine", Cols(iCol).NoLine.ToString
                        )
            inFile.WriteNodeEnd("TableColumn", inTabs + 2)

        Next

        For iRow = 1 To nrow
            inFile.WriteNodeStart("TableRow", inTabs + 2)
            inFile.WriteAttributeLine("Attributes", inTabs + 3,
                        "RowID", iRow,
                        "Height", DblToStr(Rows(iRow).Height),
                        "Align", Rows(iRow).Align.ToString,
                        "Filled", Rows(iRow).Filled.ToString,
                        "FillColor", cApp.ColorARGBToStr(Rows(iRow).FillColor),
                        "Transparency", Rows(iRow).Transparancy,
                "NoLine", Rows(iRow).NoLine.ToString
                        )
            inFile.WriteNodeEnd("TableRow", inTabs + 2)

        Next

        'write out cell text

        For iRow = 1 To nrow
            For iCol = 1 To nCol
                With Text(iRow, iCol)
                    ' Empty cells are not written, so after a reload they keep their default
                    ' values.
                    If Not .Text = "" Then
                        inFile.WriteNodeStart("CellText", inTabs + 2)
                        inFile.WriteValueLine("Text", .Text, inTabs + 3)
                        If Not .IDName = "" Then
                            inFile.WriteValueLine("IDName", .IDName, inTabs + 3)
                        End If
                        ' The span counts are written only for cells that cover more than one row
                        ' or column.
                        If .NCols > 1 Or .NRows > 1 Then
                            inFile.WriteAttributeLine("Attributes", inTabs + 3,
                                             "RowID", iRow,
                                             "ColID", iCol,
                                             "NRows", .NRows,
                                             "NCols", .NCols
                                             )
                        Else
                            inFile.WriteAttributeLine("Attributes", inTabs + 3,
                                                 "RowID", iRow,
                                                 "ColID", iCol
                                                 )
                        End If
                        ' Only colour, bold, italic and size are saved. Font name, alignment and
                        ' caps are not written.
                        inFile.WriteAttributeLine("Format", inTabs + 3,
                                                 "Color", ColorRGBToStr(.Fmt.Color),
                                                 "Bold", .Fmt.Bold,
                                                 "Italic", .Fmt.Italic,
                                                 "Size", .Fmt.Size
                                                 )
                        inFile.WriteNodeEnd("CellText", inTabs + 2)
                    End If
                End With
            Next
        Next

        '03-31-2016 
        'gather Cells
        nCol = CellViews.Count

        ' nCol now holds the number of cell views, and each view writes its own element.
        For iCol = 1 To nCol
            CellViews(iCol).WriteToXML(inFile, inTabs + 2)
        Next

        'End Table node
        inFile.WriteNodeEnd("TextTable", inTabs + 1)

    End Function


#End Region

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Function to write the table contents to the specified graphic file
    ''' </summary>
    ''' <param name="inGRF">The graphic file to write to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ' 03-31-2016
    '4/21/2016
    '1/4/2017
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        ' Follows the same order as Draw2D, but sends the output to the graphic file writer. The
        ' boxes are written only when BorderFmt.Visible is set, and no caption or cell views are
        ' written.
        Dim rowCount As Integer
        Dim colCount As Integer
        Dim irow As Integer
        Dim icol As Integer
        Dim tr As Integer
        Dim tc As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim br As sRectangle2D
        Dim did As sDrawProperties
        did = New sDrawProperties

        ' The boundaries are rebuilt here too, so the written geometry matches the current weights
        ' and transforms.
        GenerateRowColCords()
        rowCount = UBound(Me.Rows)
        colCount = UBound(Me.Cols)

        'draw filled rows
        x1 = myColX(1)
        ' Row fills come before column fills here as well, so in the written file a filled column
        ' lies over a filled row.
        x2 = myColX(colCount + 1)
        For irow = 1 To rowCount
            If Rows(irow).Filled Then
                y1 = myRowY(irow)
                y2 = myRowY(irow + 1)
                did = New sDrawProperties(Rows(irow).FillColor, 1.0, Rows(irow).FillColor, False, True)
                did.Transparancy = Rows(irow).Transparancy
                inGRF.WriteRectangle(did, x1, y1, x2, y2)
            End If
        Next

        'draw filled columns
        y1 = myRowY(1)
        y2 = myRowY(rowCount + 1)
        For icol = 1 To colCount
            If Cols(icol).Filled Then
                x1 = myColX(icol)
                x2 = myColX(icol + 1)
                did = New sDrawProperties(Cols(icol).FillColor, 1.0, Cols(icol).FillColor, False, True)
                did.Transparancy = Cols(icol).Transparancy
                inGRF.WriteRectangle(did, x1, y1, x2, y2)
            End If
        Next

        'draw header box
        If HeaderLines > 0 Then
            ' The header box is written only when there are header rows and the border format is
            ' visible.
            x1 = myColX(1)
            x2 = myColX(colCount + 1)
            y1 = myRowY(HeaderLines + 1)
            y2 = myRowY(1)
            If BorderFmt.Visible Then
                inGRF.WriteRectangle(BorderFmt, x1, y1, x2, y2)
            End If

        End If

        'draw outer box
        x1 = myColX(1)
        x2 = myColX(colCount + 1)
        y1 = myRowY(rowCount + 1)
        y2 = myRowY(HeaderLines + 1)
        If BorderFmt.Visible Then
            inGRF.WriteRectangle(BorderFmt, x1, y1, x2, y2)
        End If


        'draw horizontal lines
        Dim L As sLine2D
        ' The same NoLine rules as Draw2D apply: a row or column with NoLine suppresses the line
        ' below it or to its right.
        x1 = myColX(1)
        x2 = myColX(colCount + 1)

        For irow = 2 To rowCount
            '1/5/2017 don't draw top of cell lines
            If Not Rows(irow - 1).NoLine Then
                y1 = myRowY(irow)
                L = New sLine2D(x1, y1, x2, y1)
                L.DrawProps = HGridFmt
                inGRF.WriteLine2D(L)
            End If
        Next

        'draw vertical lines
        y1 = myRowY(rowCount + 1)
        y2 = myRowY(1)
        For icol = 2 To colCount
            '1/5/2017 don't draw left side of cell lines
            If Not Cols(icol - 1).NoLine Then
                x1 = myColX(icol)
                L = New sLine2D(x1, y1, x1, y2)
                L.DrawProps = VGridFmt
                inGRF.WriteLine2D(L)
            End If

        Next

        'draw each table line
        'first compute the best fit
        Dim NewFontScale As Double = 1
        ' The saved flag is restored after the first pass, so a fit scale is computed for the file
        ' even when ScaleFontToFit is off.
        Dim WitherFlag As Boolean = ScaleFontToFit
        Dim WitherScale As Double

        '2016-12-16
        'First pass compute the size best fit - change font height for the entire table (WitherSizing)
        ScaleFontToFit = True
        '12-16-2016
        If ScaleFontToFit Then
            For irow = 1 To rowCount
                If Rows(irow).Height > 0 Then
                    For icol = 1 To colCount
                        If Cols(icol).Width > 0 Then
                            If Text(irow, icol).Text <> "" Then
                                'get the ranges
                                tr = Math.Max(Text(irow, icol).NRows, 1)
                                tc = Math.Max(Text(irow, icol).NCols, 1)
                                br = GetRectFromTableCells(irow, irow + tr, icol, icol + tc)
                                ' The inset is 0.1 here rather than the 0.05 used in Draw2D, so
                                ' written text gets a slightly wider margin.
                                br.Inflate(-0.1, -0.1, True)
                                Text(irow, icol).Fmt.HAlign = Cols(icol).Align
                                Text(irow, icol).Fmt.VAlign = Rows(irow).Align
                                ' The writer measures the fit itself. As in Draw2D, only factors
                                ' above 0.001 count, and the shared factor never goes above 1.
                                WitherScale = inGRF.ComputeTextScaleToFitRectangle(Text(irow, icol).Text, Text(irow, icol).Fmt, br)

                                If WitherScale > 0.001 Then
                                    NewFontScale = Math.Min(WitherScale, NewFontScale)
                                End If

                            End If
                        End If

                    Next
                End If

            Next
        Else
            NewFontScale = 1.0
        End If
        ScaleFontToFit = WitherFlag

        ' common DrawProperties
        Dim myProps As sTextBox = New sTextBox("")

        ' A single text box is reused: every field is set again for each cell before it is
        ' written.
        For irow = 1 To rowCount
            If Rows(irow).Height > 0 Then
                For icol = 1 To colCount
                    If Cols(icol).Width > 0 Then
                        If Not Text(irow, icol).Text = "" Then
                            'get the ranges
                            tr = Math.Max(Text(irow, icol).NRows, 1)
                            tc = Math.Max(Text(irow, icol).NCols, 1)
                            br = GetRectFromTableCells(irow, irow + tr, icol, icol + tc)
                            br.Inflate(-0.1, -0.1, True)
                            Text(irow, icol).Fmt.HAlign = Cols(icol).Align
                            Text(irow, icol).Fmt.VAlign = Rows(irow).Align

                            ' This replaces the column alignment set just above, so every written
                            ' cell is left-aligned, and the change stays in the stored format.
                            Text(irow, icol).Fmt.HAlign = HorAlignTypes.Left

                            myProps.Text = Text(irow, icol).Text
                            myProps.TextProps = Text(irow, icol).Fmt
                            ' For example, Size 8, a fit scale of 0.5 and CurrentTextSizeInInch of
                            ' 1 give 0.8 * 8 * 0.5 * 1 / 10 = 0.32.
                            myProps.TextProps.Size = 0.8 * myProps.TextProps.Size * NewFontScale * CurrentTextSizeInInch / 10
                            myProps.Rectangle = br
                            myProps.FitInRect = True
                            inGRF.WriteTextBox2D(myProps)
                        End If
                    End If

                Next
            End If

        Next
    End Function
#Region "Clipping"
    ''' <summary>
    ''' Clipping does not change the table.
    ''' </summary>
    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    ''' <summary>
    ''' Clipping to a polygon does not change the table.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    ''' <summary>
    ''' Clipping to a rectangle does not change the table.
    ''' </summary>
    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
#End Region

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        ' The type name comes from the GrEntityTypes enum value.
        Return GrEntityTypes.sTextTable.ToString
    End Function

    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            ' Nothing converts to False for a Boolean, so this reports False whatever the Alive
            ' field holds, and the setter discards its value.
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Flipping has no effect on the table.
    ''' </summary>
    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
    End Sub


    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
    End Sub


    ''' <summary>
    ''' Tag reads "" and discards any value assigned to it.
    ''' </summary>
    Public Property Tag() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property Edited() As Boolean
        Get
            ' 0 converts to False, so Edited reads false and the setter discards its value.
            Return 0
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Makes no change to the table.
    ''' </summary>
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub


    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            ' Tables have no arrowheads: both arrow properties read Nothing and ignore
            ' assignments.
            Return Nothing
        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return Nothing
        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

End Structure
