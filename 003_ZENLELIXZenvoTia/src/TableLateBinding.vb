Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Module TableLateBinding

    ''' <summary>
    ''' Late binding has no type library, so the Excel enumeration values used here are declared as
    ''' constants.
    ''' </summary>
    Private Const xlCenter As Short = -4108
    Private Const xlThin As Short = 2
    Private Const xlInsideVertical As Short = 11
    Private Const xlDown As Short = -4121
    Private Const xlUp As Short = -4162

    ' Constants used for setting conditional formatting in excel
    Private Const xlCellValue As Integer = 1
    Private Const xlExpression As Integer = 2
    Private Const xlBetween As Integer = 1
    Private Const xlNotBetween As Integer = 2
    Private Const xlEqual As Integer = 3
    Private Const xlNotEqual As Integer = 4
    Private Const xlGreater As Integer = 5
    Private Const xlLess As Integer = 6
    Private Const xlGreaterEqual As Integer = 7
    Private Const xlLessEqual As Integer = 8


    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   EXCEL
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private oExcel As Object
    Private oBook As Object
    Private oSheet As Object
    Private oRange As Object
    Private MaxExcelRows As Integer
    Private CurrentExcelWorkSheetNumber As Integer
    Private m_Table As cTable
    Private ConditionalFormattingExists As Boolean

    Friend Function InitializeExcelForExport(ByRef MaxAllowedDataRows As Integer) As Boolean
        Try
            If Not ExcelExists(True, oExcel) Then
                Throw New Exception("Unable to start Microsoft Excel!")
            End If

            MaxExcelRows = 256 * 256  ' 65536
            ' Version 12 and later allow 1048576 rows, while earlier versions allow 65536. The
            ' threshold sits just under 12 so that a reported 12.0 passes.
            If oExcel.version > 11.995 Then MaxExcelRows = 256 * 4096     ' 1048576
            ' The window is restored first so the size and position set below apply to a normal
            ' window.
            oExcel.WindowState = -4143  '   Values Are:  -4137 Maximize  -4140 Minimize  -4143 Restore
            ' KEEP EXCEL WINDOW HEADER OFF OF THE TOP OF THE MONITOR.
            oExcel.height = 400
            oExcel.Width = 600
            oExcel.left = 0
            ' Screen updating stays off while tables are written. ShowExcelAndKillExcelObjects
            ' turns it back on.
            oExcel.ScreenUpdating = False
            oBook = oExcel.Workbooks.Add
            CurrentExcelWorkSheetNumber = 0
            ' Data starts on sheet row 4, after the title row and two header rows. The returned
            ' limit is four below the sheet's row count, for example 1048576 - 4 = 1048572.
            MaxAllowedDataRows = MaxExcelRows - 4
            Return True

        Catch ex As Exception
            cPgmMsgBox.Display(ex.Message, MsgBoxStyle.Exclamation)
            ' Clearing both references makes AddTableToExcel return False until Excel is
            ' initialised again.
            oBook = Nothing
            oExcel = Nothing
            Return False

        End Try
    End Function

    Friend Function AddTableToExcel(ByVal TableName As String, ByRef ExcelArray(,) As Object) As Boolean
        If oExcel Is Nothing Or oBook Is Nothing Then Return False

        Try
            Dim nCurrentWorkSheets As Integer = oBook.Worksheets.Count
            ' The name is checked before the reused sheet is renamed, so that sheet's current
            ' default name still takes part in the uniqueness test.
            Dim ExcelTableName As String = GetExcelTableName(TableName)
            Dim r As Integer
            Dim c As Integer

            ' A new workbook may already hold several sheets. Those are reused in order, and a new
            ' sheet is added after the last one only once they run out.
            CurrentExcelWorkSheetNumber += 1
            If CurrentExcelWorkSheetNumber > nCurrentWorkSheets Then
                oBook.Worksheets.Add(after:=oBook.Worksheets(oBook.Worksheets.Count))
            End If
            oSheet = oBook.Worksheets(CurrentExcelWorkSheetNumber)
            If ExcelTableName = Nothing Then
                oSheet.Name = "Excel Table " & CurrentExcelWorkSheetNumber
            ElseIf Trim(ExcelTableName) = "" Then
                oSheet.Name = "Excel Table " & CurrentExcelWorkSheetNumber
            Else
                oSheet.Name = ExcelTableName
            End If

            oRange = oSheet.Range("A1")
            oRange.Value = "TABLE:  " & TableName
            oRange.Font.Bold = True

            oRange = oSheet.Range("A2")
            ' The array starts at A2, so array row r sits on sheet row r + 2. Example:
            ' UBound(ExcelArray, 1) = 9 gives ten array rows on sheet rows 2 to 11.
            oRange.Resize(UBound(ExcelArray, 1) + 1, UBound(ExcelArray, 2) + 1).Value = ExcelArray

            ' SET HEADING FORMATTING.
            oRange = oSheet.Range(oSheet.Cells(1, 1), oSheet.Cells(1, UBound(ExcelArray, 2) + 1))
            ' ShowExcelAndKillExcelObjects recognises exported sheets by ColorIndex 42 in A1.
            ' Changing it here stops the panes being frozen on that sheet.
            oRange.Interior.ColorIndex = 42

            ' SET UNIT FORMATTING.
            oRange = oSheet.Range(oSheet.Cells(2, 1), oSheet.Cells(2, UBound(ExcelArray, 2) + 1))
            oRange.Interior.ColorIndex = 6 '  color yellow
            oRange.Font.Bold = True

            oRange.HorizontalAlignment = xlCenter
            oRange.BorderAround(ColorIndex:=15, weight:=xlThin)
            If UBound(ExcelArray, 2) > 0 Then oRange.Borders(xlInsideVertical).weight = xlThin
            If UBound(ExcelArray, 2) > 0 Then oRange.Borders(xlInsideVertical).ColorIndex = 15

            ' SET WORK FORMATTING.
            oRange = oSheet.Range(oSheet.Cells(3, 1), oSheet.Cells(3, UBound(ExcelArray, 2) + 1))
            ' ShowExcelAndKillExcelObjects checks this yellow ColorIndex 6 on row 3 to choose the
            ' first data cell. If the row is deleted below, row 3 then holds the first data row
            ' instead.
            oRange.Interior.ColorIndex = 6
            oRange.HorizontalAlignment = xlCenter
            oRange.BorderAround(ColorIndex:=15, weight:=xlThin)
            If UBound(ExcelArray, 2) > 0 Then oRange.Borders(xlInsideVertical).weight = xlThin
            If UBound(ExcelArray, 2) > 0 Then oRange.Borders(xlInsideVertical).ColorIndex = 15

            oRange = oSheet.Range(oSheet.Cells(2, 1), oSheet.Cells(UBound(ExcelArray, 1) + 2, UBound(ExcelArray, 2) + 1))
            ' AutoFit starts at row 2 so the long title in A1 does not widen column A.
            oRange.Columns.AutoFit()

            For c = 1 To UBound(ExcelArray, 2) + 1
                oRange = oSheet.Range(oSheet.Cells(1, c), oSheet.Cells(1, c))
                ' 8.43 is the standard Excel column width. AutoFit can leave narrow columns below
                ' it, so they are widened back.
                If oRange.ColumnWidth < 8.43 Then oRange.ColumnWidth = 8.43
            Next

            If ConditionalFormattingExists Then SetExcelConditionalFormatting(ExcelArray)

            ' Test for no blank rows.  If there are blank rows, delete them.
            Dim bBlank As Boolean = False
            ' r walks the columns of array row 1, which is sheet row 3. bBlank turns True at the
            ' first non-blank cell, and sheet row 3 is deleted only when every cell in it is
            ' blank.
            For r = 0 To UBound(ExcelArray, 2)
                If Trim(ExcelArray(1, r)) <> "" Then
                    bBlank = True
                    Exit For
                End If
            Next
            ' Deleting sheet row 3 moves the data, and any conditional formats already added, up
            ' by one row.
            If bBlank = False Then
                oRange = oSheet.Range(oSheet.Cells(3, 1), oSheet.Cells(3, 1))
                oRange.EntireRow.Delete()
            End If

            oRange = Nothing
            '
            ' TURN OFF CONDITIONAL FORMATTING.
            '
            ConditionalFormattingExists = False
            Return True

        Catch ex As Exception
            oRange = Nothing
            ConditionalFormattingExists = False
            Return False

        End Try

    End Function

    Private Sub SetExcelConditionalFormatting(ByRef ExcelArray(,) As Object)
        If Not ConditionalFormattingExists Then Exit Sub

        Dim nCol As Integer = 0
        Dim sColumnName As String
        Dim iFormatCol As Integer
        Dim c As Integer
        Dim formula1 As String
        Dim sReplaceWith As String
        Dim bStartsWithAsterisk As Boolean
        Dim bEndsWithAsterisk As Boolean
        Dim sSearchFor As String


        For r = nCol To UBound(ExcelArray, 2)
            ' r walks the columns. Array row 0 holds the column names, and each must name a column
            ' of m_Table. That column's settings drive up to three conditions (options 0 to 2).
            sColumnName = ExcelArray(0, r)

            iFormatCol = 0

            With m_Table.Column(sColumnName)
                For c = 0 To 2
                    If .ConditionalFormattingOption(c) <> cTable.eTableOperation.None Then
                        ' iFormatCol counts the conditions added to this column's range, so
                        ' FormatConditions(iFormatCol) below refers to the one just added. The
                        ' collection index is 1-based, like the count.
                        iFormatCol += 1
                        ' Sheet row = array row + 2, so array rows 2 to UBound land on sheet rows
                        ' 4 to UBound + 2. Only those data rows get the condition.
                        oRange = oSheet.Range(oSheet.Cells(4, r + 1), oSheet.Cells(UBound(ExcelArray, 1) + 2, r + 1))

                        Select Case .ConditionalFormattingOption(c)
                            Case cTable.eTableOperation.Equal
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlEqual, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.NotEqual
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlNotEqual, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.GreaterThan
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlGreater, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.LessThan
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlLess, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.GreaterThanOrEqualTo
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlGreaterEqual, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.LessThanOrEqualTo
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlLessEqual, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.Between
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlBetween, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c), Formula2:=.ConditionalFormatValue2ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.NotBetween
                                oRange.FormatConditions.Add(Type:=xlCellValue, Operator:=xlNotBetween, Formula1:=.ConditionalFormatValue1ConvertedToTableDisplayUnits(c), Formula2:=.ConditionalFormatValue2ConvertedToTableDisplayUnits(c))
                            Case cTable.eTableOperation.IsLike, cTable.eTableOperation.NotLike
                                ' this one requires creating a formula for Excel, not just setting properties.
                                ' Note, vbTextCompare is case-insensitive, so we do not need two formulas to catch upper and lower case possibilities.
                                'https://support.office.com/en-us/article/Excel-functions-by-category-5f91f4e9-7b42-46d2-9bd1-63f26a86c0eb
                                sReplaceWith = Trim(.ConditionalFormatValue1ConvertedToTableDisplayUnits(c))
                                formula1 = ""
                                If sReplaceWith <> "" Then
                                    ' A lone "*" or "%" has to be handled here. Stripping it as a
                                    ' leading wildcard would leave an empty string, and the
                                    ' trailing check below would then call Substring(-1, 1) and
                                    ' throw.
                                    If sReplaceWith.Length = 1 AndAlso (sReplaceWith = "*" Or sReplaceWith = "%") Then
                                        ' used for the "=isNOTblank" condition.  For the "=isBLANK" condition, we come in as "notNULL".
                                        formula1 = "=LEN(TRIM(A1))>=0"
                                    End If
                                    ' Leading and trailing "*" or "%" act as wildcards and pick
                                    ' the formula. "abc*" means starts with, "*abc" means ends
                                    ' with, "*abc*" means contains, and "abc" means the whole
                                    ' value equals. "**" strips to empty and counts as always
                                    ' true.
                                    If formula1 = "" Then
                                        bStartsWithAsterisk = False
                                        bEndsWithAsterisk = False
                                        sSearchFor = sReplaceWith.Substring(0, 1)
                                        If sSearchFor = "*" Or sSearchFor = "%" Then
                                            bStartsWithAsterisk = True
                                            sReplaceWith = sReplaceWith.Substring(1, sReplaceWith.Length - 1)
                                        End If
                                        sSearchFor = sReplaceWith.Substring(sReplaceWith.Length - 1, 1)
                                        If sSearchFor = "*" Or sSearchFor = "%" Then
                                            bEndsWithAsterisk = True
                                            sReplaceWith = sReplaceWith.Substring(0, sReplaceWith.Length - 1)
                                        End If
                                        If bStartsWithAsterisk And bEndsWithAsterisk Then
                                            If sReplaceWith.Length = 0 Then
                                                formula1 = "=LEN(TRIM(A1))>=0"    ' we return this as true in this case
                                            Else
                                                ' first constraint:  sReplaceWith can be found anywhere in the string
                                                formula1 = "=ISNUMBER(SEARCH(""" & sReplaceWith & """,A1))"
                                            End If
                                        ElseIf bStartsWithAsterisk Then
                                            ' Second contraint:  the string specified by replacewith must be found at the end of the string
                                            Dim n3 As String
                                            n3 = sReplaceWith.Length
                                            ' For "*abc", n3 is 3. The rule is true when TRIM(A1)
                                            ' is exactly "abc", or is longer than 3 characters and
                                            ' ends in "abc".
                                            formula1 = "=IF(LEN(TRIM(A1)) = " & n3 & ", IF(TRIM(A1) = """ & sReplaceWith & """, TRUE, FALSE), " &
                                                "IF(LEN(TRIM(A1)) > " & n3 & ", IF(RIGHT(TRIM(A1)," & n3 & ") = """ & sReplaceWith & """, TRUE, FALSE), FALSE))"
                                        ElseIf bEndsWithAsterisk Then
                                            ' Third Contraint:  the string specified by replacewith must be found at the beginning of the string
                                            Dim n3 As String
                                            n3 = sReplaceWith.Length
                                            formula1 = "=IF(LEN(TRIM(A1)) = " & n3 & ", IF(TRIM(A1) = """ & sReplaceWith & """, TRUE, FALSE), " &
                                                "IF(LEN(TRIM(A1)) > " & n3 & ", IF(LEFT(TRIM(A1)," & n3 & ") = """ & sReplaceWith & """, TRUE, FALSE), FALSE))"
                                        Else
                                            ' Fourth Constraint:  neither the beginning nor end of the string can have characters beyond the specified ones.
                                            formula1 = "=IF(A1 = """ & sReplaceWith & """, TRUE, FALSE)"
                                        End If
                                    End If
                                    If formula1 <> "" Then
                                        If .ConditionalFormattingOption(c) = cTable.eTableOperation.NotLike Then
                                            ' reverse the condition by taking the NOT of the original formula1 string
                                            ' original is "=Fomula", so formula1 = "NOT(Formula)" after erasing the "=":
                                            formula1 = "=NOT(" & formula1.Substring(1) & ")"
                                        End If
                                        oRange.FormatConditions.Add(Type:=xlExpression, Formula1:=formula1)
                                    End If
                                End If
                            Case cTable.eTableOperation.Null
                                oRange.FormatConditions.Add(Type:=xlExpression, Formula1:="=ISBLANK(A1)")
                            Case cTable.eTableOperation.NotNull
                                oRange.FormatConditions.Add(Type:=xlExpression, Formula1:="=NOT(ISBLANK(A1))")
                        End Select

                        If oRange.FormatConditions.Count < iFormatCol Then
                            iFormatCol -= 1
                            Continue For
                        End If

                        '
                        ' Add Formatting
                        '
                        If .ConditionalFormatChangeCellBackColor(c) Then
                            ' RGB puts red in the low byte (R + G*256 + B*65536), which is the
                            ' order the Excel Color property reads. RGB(255, 0, 0) = 255.
                            oRange.FormatConditions(iFormatCol).Interior.Color = RGB(.ConditionalFormatCellBackColor(c).R, .ConditionalFormatCellBackColor(c).G, .ConditionalFormatCellBackColor(c).B)
                        End If
                        If .ConditionalFormatChangeFontColor(c) Then
                            oRange.FormatConditions(iFormatCol).Font.Color = RGB(.ConditionalFormatFontColor(c).R, .ConditionalFormatFontColor(c).G, .ConditionalFormatFontColor(c).B)
                        End If
                        If .ConditionalFormatFontBold(c) Then
                            oRange.FormatConditions(iFormatCol).Font.Bold = True
                        End If
                        If .ConditionalFormatFontItalic(c) Then
                            oRange.FormatConditions(iFormatCol).Font.Italic = True
                        End If
                        If .ConditionalFormatFontUnderline(c) Then
                            oRange.FormatConditions(iFormatCol).Font.Underline = True
                        End If
                        If .ConditionalFormatFontStrikeOut(c) Then
                            oRange.FormatConditions(iFormatCol).Font.Strikethrough = True
                        End If

                    End If
                Next
            End With
        Next
    End Sub

    Private Function GetExcelTableName(ByVal TableName As String) As String
        Dim BaseName As String

        ' Excel limits sheet names to 31 characters and compares them without regard to case,
        ' hence the truncation and vbTextCompare.
        If TableName.Length > 31 Then TableName = TableName.Substring(0, 31)
        Dim bUnique = True
        For k = 1 To oBook.Worksheets.Count
            If StrComp(TableName, oBook.Worksheets(k).Name, vbTextCompare) = 0 Then bUnique = False
        Next
        If bUnique Then Return TableName
        ' TRY TO FIND A UNIQUE WORKSHEET NAME.
        BaseName = TableName.Substring(0, Math.Min(28, TableName.Length))
        ' Once all 99 suffixes are taken, the method throws.
        For n = 1 To 99
            TableName = BaseName & "-" & n
            bUnique = True
            For k = 1 To oBook.Worksheets.Count
                If StrComp(TableName, oBook.Worksheets(k).Name, vbTextCompare) = 0 Then bUnique = False
            Next
            If bUnique Then Return TableName
        Next
        ' COULD NOT FIND A UNIQUE WORKSHEET NAME.
        Throw New cException(cException.eType.CodingError, "Excel name for table has a problem")

    End Function

    Friend Function ShowExcelAndKillExcelObjects() As Boolean
        Try
            For n = 1 To oBook.Worksheets.Count
                oSheet = oBook.Worksheets(n)
                oSheet.Activate()
                oRange = oSheet.Range(oSheet.Cells(1, 1), oSheet.Cells(1, 1))

                ' SET START CELL
                If oRange.Interior.ColorIndex = 42 Then     '  42 Is for the multi-line heading
                    oRange = oSheet.Range(oSheet.Cells(3, 1), oSheet.Cells(3, 1))
                    ' If the yellow row 3 is still there, data starts on row 4; otherwise that row
                    ' was deleted and data starts on row 3. Freezing panes at the selected cell
                    ' keeps the rows above it on screen while scrolling.
                    If oRange.Interior.ColorIndex = 6 Then  '  Yellow.  Is for the data
                        oSheet.Cells(4, 1).Select()
                    Else
                        oSheet.Cells(3, 1).Select()
                    End If
                    oExcel.ActiveWindow.FreezePanes = True
                End If

            Next

            ' MAKE FIRST SHEET ACTIVE
            oSheet = oBook.Worksheets(1)
            oSheet.Activate()
            ' The references released below leave Excel running and visible for the user, and
            ' nothing here closes the workbook.
            oExcel.ScreenUpdating = True ' will force repaint.
            oExcel.Visible = True
            oRange = Nothing
            oSheet = Nothing
            oBook = Nothing

            oExcel = Nothing

            Return True
        Catch ex As Exception
            cPgmMsgBox.Display("An error occurred while displaying Microsoft Excel!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
    End Function

    Friend Sub SetExcelConditionalFormattingParametersForCurrentTable(ByRef myTable As cTable)
        m_Table = myTable
        ConditionalFormattingExists = True
    End Sub

    Private Sub KillExcelConditionalFormattingData()
        ConditionalFormattingExists = False
    End Sub
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   ACCESS DATABASE
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private oAccess As Object

    Friend Function GetAccessDatabaseName(ByRef FileName As String) As Boolean
        Dim SaveDialog As New SaveFileDialog()

        With SaveDialog
            .DefaultExt = "mdb"
            .Title = "Save Access Database File As"
            ' An unsaved model shows as "(Untitled)". Otherwise the model's file name is suggested
            ' with an .mdb extension.
            If xApplication.ObjectModel.FileName <> "(Untitled)" Then
                .FileName = xGlobal.RemoveExtension(xApplication.ObjectModel.FileName) & ".mdb"
            Else
                .FileName = ""
            End If
            .Filter = "Access Files (*.mdb)|*.mdb|All files (*.*)|*.*"
            If .ShowDialog() = DialogResult.OK Then
                FileName = .FileName
                Return True
            Else
                Return False
            End If
        End With

    End Function

    Friend Function CreateAccessDatabase(ByVal DatabaseFullPath As String, Optional ByVal NoMessages As Boolean = False) As Boolean
        Try
            Dim comCat = CreateObject("ADOX.Catalog")
            Dim sDatabasePath As String
            sDatabasePath = xGlobal.GetFilePath(DatabaseFullPath)
            If Trim(sDatabasePath) = "" Then
                If Not NoMessages Then cPgmMsgBox.Display("No database path specified:" & Space(1) & DatabaseFullPath & "!", MsgBoxStyle.Exclamation)
                Return False
            ElseIf My.Computer.FileSystem.DirectoryExists(sDatabasePath) = False Then
                If Not NoMessages Then cPgmMsgBox.Display("Database path not found:" & Space(1) & DatabaseFullPath & "!", MsgBoxStyle.Exclamation)
                Return False
            Else
                Dim dInfo = My.Computer.FileSystem.GetDirectoryInfo(sDatabasePath)
                If ((dInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly) Then
                    If Not NoMessages Then cPgmMsgBox.Display("Database path is read only:" & Space(1) & DatabaseFullPath & "!", MsgBoxStyle.Exclamation)
                    Return False
                End If
            End If

            ' ADOX Catalog.Create fails when the file already exists, so any earlier file at this
            ' path is deleted and replaced.
            If My.Computer.FileSystem.FileExists(DatabaseFullPath) = True Then My.Computer.FileSystem.DeleteFile(DatabaseFullPath)

            ' The Jet 4.0 provider writes an .mdb file and is only available to 32-bit processes.
            Dim Argument20 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DatabaseFullPath
            comCat.Create(Argument20)
            comCat.ActiveConnection.Close()
            Return True

        Catch comEx As COMException
            ' Only COM errors reach this handler, so a file system error from the delete above
            ' propagates to the caller.
            If Not NoMessages Then cPgmMsgBox.Display("Could not create the database named" & Space(1) & DatabaseFullPath & "!", MsgBoxStyle.Exclamation)
            Return False

        End Try
    End Function

    Friend Function CreateAndFillAccessTable(ByVal FileName As String, ByVal TableName As String, ByRef MyDataTable As System.Data.DataTable) As Boolean
        'BTW, if you want to CREATE (or remodel) tables, you could do it with pure SQL.
        Dim DbCon As New System.Data.OleDb.OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source = " & FileName)
        DbCon.Open()

        'Check our table list for our expected table.
        Dim tl As DataTable = DbCon.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, TableName, "TABLE"})

        DbCon.Close()

        ' If the table already exists, the method returns False without a message.
        If tl.Rows.Count > 0 Then
            ' fail; table already exists
            Return False
        End If

        Dim CommandText As System.Text.StringBuilder = New System.Text.StringBuilder
        ' Table and column names are bracketed so names with spaces are accepted.
        CommandText.Append("CREATE TABLE [")
        CommandText.Append(TableName)
        CommandText.Append("] (")

        Dim ColumnAdded As Boolean = False

        Dim iDataCol As Integer
        For iDataCol = 0 To MyDataTable.Columns.Count - 1
            If ColumnAdded = True Then
                CommandText.Append(", ")
            End If

            ColumnAdded = True

            CommandText.Append("[")
            CommandText.Append(MyDataTable.Columns(iDataCol).ColumnName)
            CommandText.Append("] ")

            ' Integer maps to INTEGER and Double to DOUBLE. Every other column type becomes memo,
            ' so text of any length fits.
            If MyDataTable.Columns(iDataCol).DataType Is GetType(Integer) Then    '  or define long
                CommandText.Append("INTEGER")
            ElseIf MyDataTable.Columns(iDataCol).DataType Is GetType(Double) Then
                CommandText.Append("DOUBLE")
            Else
                CommandText.Append("MEMO")
            End If
        Next

        CommandText.Append(")")

        ' RUN THE CREATE AN EMPTY TABLE COMMAND
        Dim DbCmd As New System.Data.OleDb.OleDbCommand(CommandText.ToString, DbCon)
        DbCon.Open()
        DbCmd.ExecuteNonQuery()
        DbCon.Close()

        ' FILL THE TABLE
        DbCon.Open()
        Try
            '
            ' ADD DATA
            '
            For iDataRow As Integer = 0 To MyDataTable.Rows.Count - 1
                CommandText = New System.Text.StringBuilder
                CommandText.Append("INSERT INTO [")
                CommandText.Append(TableName)
                CommandText.Append("] (")

                Dim DataText As System.Text.StringBuilder = New System.Text.StringBuilder
                DataText.Append("VALUES (")
                Dim DataValues As New List(Of Object)

                ColumnAdded = False

                For iDataCol = 0 To MyDataTable.Columns.Count - 1

                    ' Cells that are Nothing, DBNull or blank text are left out of both the column
                    ' list and the values, so the database stores NULL for them.
                    If MyDataTable.Rows(iDataRow).Item(iDataCol) IsNot Nothing AndAlso Not System.DBNull.Value.Equals(MyDataTable.Rows(iDataRow).Item(iDataCol)) AndAlso Trim(MyDataTable.Rows(iDataRow).Item(iDataCol)) <> "" Then
                        If ColumnAdded = True Then
                            CommandText.Append(", ")
                            DataText.Append(", ")
                        End If

                        ColumnAdded = True

                        CommandText.Append("[")
                        CommandText.Append(MyDataTable.Columns(iDataCol).ColumnName)
                        CommandText.Append("]")

                        ' OleDb parameters are positional. The ? markers are filled in the order
                        ' DataValues is built, which follows the column order appended to
                        ' CommandText, and the "?" names passed to AddWithValue play no part in
                        ' matching.
                        DataText.Append("?")
                        If MyDataTable.Columns(iDataCol).DataType Is GetType(Integer) Then    '  or define long
                            DataValues.Add(MyDataTable.Rows(iDataRow).Item(iDataCol))
                        ElseIf MyDataTable.Columns(iDataCol).DataType Is GetType(Double) Then
                            DataValues.Add(MyDataTable.Rows(iDataRow).Item(iDataCol))
                        Else
                            ' Text values are stored trimmed.
                            DataValues.Add(Trim(MyDataTable.Rows(iDataRow).Item(iDataCol)))
                        End If
                    End If
                Next

                If Not ColumnAdded Then Continue For
                DataText.Append(")")
                CommandText.Append(") ")
                CommandText.Append(DataText.ToString)

                ' RUN THE INSERT COMMAND TO ADD DATA
                DbCmd = New System.Data.OleDb.OleDbCommand(CommandText.ToString, DbCon)
                For Each DataValue As Object In DataValues
                    DbCmd.Parameters.AddWithValue("?", DataValue)
                Next
                DbCmd.ExecuteNonQuery()
            Next
            '
            ' CANNOT FILL THE TABLE
            '
        Catch ex As Exception
            cPgmMsgBox.Display(ex.Message.ToString, MsgBoxStyle.Exclamation)
            Return False
        Finally
            DbCon.Close()
        End Try
        '
        ' IF WE GOT HERE, SUCCESS
        '
        Return True
    End Function

    Friend Function OpenAccessDatabase(ByVal FileName As String, Optional TableName As String = "") As Boolean
        Try
            If Not AccessExists(True, oAccess) Then
                Throw New Exception("Unable to start Microsoft Access!")
            End If

            oAccess.OpenCurrentDatabase(FileName)
            If Trim(TableName) <> "" Then oAccess.DoCmd.OpenTable(TableName)
            oAccess.DoCmd.Maximize()
            oAccess.Visible = True
            ' Releasing the reference leaves Access open and visible with the database loaded.
            oAccess = Nothing
            Return True

        Catch ex As Exception
            cPgmMsgBox.Display(ex.Message, MsgBoxStyle.Exclamation)
            oAccess = Nothing
            Return False

        End Try
    End Function

    Friend Sub SetAccessColumnCaptionsOld(ByVal FileName As String, ByVal TableName As String, ByRef MyDataTable As DataTable)
        'This sub-routine reads in a selection of access table column names and re-sets these column names
        'to be different then the original names.  The advantage of this is twofold.  First, the new names 
        'can include spaces, which will be displayed when the tables are loaded in Access.  Second, the original 
        'field names can be \included in the table if needed (or
        'sorting later in Access.)  Note that in Excel (and Sap) these column names will appear as the 
        'headings without the spaces and without the difference in field type during sorting.
        Dim Caption As String
        Dim engine As Object
        Dim DB As Object
        Dim DBTender As Object
        Dim AccessUnitName As String
        Dim nField As Integer = 10
        Dim FieldName() As String      'report names
        Dim nFieldNameMax As Integer
        Dim bUseDisplayUnits() As Boolean
        Dim eUpgradeType() As cDisplayUnit.eType
        Dim eLengthUnits() As cUnits.eLength
        Dim eForceUnits() As cUnits.eForce
        Dim eTemperatureUnits() As cUnits.eTemperature
        Dim eLengthSpecial() As cDisplayUnit.eLengthSpecial
        Dim nSpecial() As Integer
        Dim FieldNumber() As Integer
        Dim iFieldNumber As Integer
        Dim iDataCol As Integer
        Dim ii As Integer

        Try
            FieldName = MyDataTable.ExtendedProperties("FieldName")
            If FieldName Is Nothing Then Exit Sub
            nFieldNameMax = UBound(FieldName)
            bUseDisplayUnits = MyDataTable.ExtendedProperties("UseDisplayUnits")
            eUpgradeType = MyDataTable.ExtendedProperties("FieldUnitsType")
            eLengthUnits = MyDataTable.ExtendedProperties("CurrentLengthUnit")
            eForceUnits = MyDataTable.ExtendedProperties("CurrentForceUnit")
            eTemperatureUnits = MyDataTable.ExtendedProperties("CurrentTemperatureUnit")
            eLengthSpecial = MyDataTable.ExtendedProperties("CurrentLengthUnitSpecial")
            nSpecial = MyDataTable.ExtendedProperties("CurrentSpecialUnitName")
            ' Each DataTable column is matched, ignoring case, to its index in FieldName. The
            ' extended properties are parallel arrays read with that index, and a column with no
            ' match keeps index 0.
            ReDim FieldNumber(MyDataTable.Columns.Count - 1)
            For iDataCol = 0 To MyDataTable.Columns.Count - 1
                For ii = 0 To nFieldNameMax
                    If StrComp(MyDataTable.Columns(iDataCol).ColumnName, FieldName(ii), vbTextCompare) = 0 Then
                        FieldNumber(iDataCol) = ii
                        Exit For
                    End If
                Next
            Next

        Catch ex As Exception
            ' Any missing or wrongly typed extended property ends the method without captions or a
            ' message.
            Exit Sub
        End Try

        'Attach to database and read the table
        Try
            engine = CreateObject("DAO.DBEngine.36")
            DB = engine.Workspaces(0)

            DBTender = DB.OpenDatabase(FileName) 'DBTender is the database that is opened or attached.

            'Read each column one at a time from the temp access database & change column names
            Try
                For iDataCol = 0 To MyDataTable.Columns.Count - 1
                    iFieldNumber = FieldNumber(iDataCol)
                    If cDisplayUnit.UnitsTypeIsText(eUpgradeType(iFieldNumber)) Then
                        Continue For
                    ElseIf eUpgradeType(iFieldNumber) = cDisplayUnit.eType.UnitlessInteger Then
                        Continue For
                    ElseIf bUseDisplayUnits(iFieldNumber) = True Then
                        AccessUnitName = cDisplayUnit.Name(eUpgradeType(iFieldNumber), True)
                    Else
                        AccessUnitName = cDisplayUnit.Name(eUpgradeType(iFieldNumber), eLengthUnits(iFieldNumber), eForceUnits(iFieldNumber), eTemperatureUnits(iFieldNumber), eLengthSpecial(iFieldNumber), nSpecial(iFieldNumber), True)
                    End If
                    If Trim(AccessUnitName) <> "" Then
                        Caption = FieldName(iFieldNumber) & Space(1) & "(" & AccessUnitName & ")"
                    Else
                        Continue For
                    End If
                    'TO ADD CAPTIONS TO THE HEADINGS FOR THE CURRENT TABLE.
                    SetPropertyDAO(DBTender.TableDefs(TableName).Fields(FieldName(iFieldNumber)), "Caption", nField, Caption)

                Next
            Catch ex As Exception
                DBTender.Close()
                Exit Sub
            End Try

            'Close the DB object and get on with life.
            DBTender.Close()
        Catch ex As Exception
            'Can't open database
        End Try
    End Sub

    Friend Sub SetAccessColumnCaptions(ByVal FileName As String, ByVal myTable As cTable)
        'This sub-routine reads in a selection of access table column names and re-sets these column names
        'to be different then the original names.  The advantage of this is twofold.  First, the new names 
        'can include spaces, which will be displayed when the tables are loaded in Access.  Second, the original 
        'field names can be \included in the table if needed (or
        'sorting later in Access.)  Note that in Excel (and Sap) these column names will appear as the 
        'headings without the spaces and without the difference in field type during sorting.
        Dim Caption As String
        Dim engine As Object
        Dim DB As Object
        Dim DBTender As Object
        Dim AccessUnitName As String
        Dim nField As Integer = 10
        Dim col As cColumn

        'Attach to database and read the table
        Try
            ' DAO 3.6 is the engine that opens Jet 4.0 .mdb files.
            engine = CreateObject("DAO.DBEngine.36")
            DB = engine.Workspaces(0)

            DBTender = DB.OpenDatabase(FileName) 'DBTender is the database that is opened or attached.

            'Read each column one at a time from the temp access database & change column names
            Try
                For Each col In myTable.ColumnCollection
                    ' Text columns and unitless integers get no caption, and neither does a column
                    ' whose unit name is blank.
                    If cDisplayUnit.UnitsTypeIsText(col.Units.CurrentUnitsType) Then
                        Continue For
                    ElseIf col.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        Continue For
                    ElseIf col.UseDisplayUnits Then
                        AccessUnitName = cDisplayUnit.Name(col.Units.CurrentUnitsType, True)
                    Else
                        AccessUnitName = cDisplayUnit.Name(col.Units.CurrentUnitsType, col.CurrentLengthUnit, col.CurrentForceUnit, col.CurrentTemperatureUnit, col.CurrentLengthUnitSpecial, col.CurrentSpecialUnitName, True)
                    End If
                    If Trim(AccessUnitName) <> "" Then
                        ' Example: a column "Span" with unit name "m" gets the caption "Span (m)".
                        ' The field name itself is unchanged.
                        Caption = col.Name & Space(1) & "(" & AccessUnitName & ")"
                    Else
                        Continue For
                    End If
                    'TO ADD CAPTIONS TO THE HEADINGS FOR THE CURRENT TABLE.
                    SetPropertyDAO(DBTender.TableDefs(myTable.TableName).Fields(col.Name), "Caption", nField, Caption)

                Next
            Catch ex As Exception
                ' The first field that fails closes the database and leaves the remaining fields
                ' without captions. An error opening the database is ignored.
                DBTender.Close()
                Exit Sub
            End Try

            'Close the DB object and get on with life.
            DBTender.Close()
        Catch ex As Exception
            'Can't open database
        End Try
    End Sub

    Public Function SetPropertyDAO(ByVal obj As Object, ByVal PropertyName As String, ByVal MyType As Integer, ByVal Value As Object) As Boolean
        'NOTE:  adPropColumnDefault can't be set for a TableDef.
        'ALSO SEE THE HasProperty METHOD OF THIS MODULE.  IT IS COMPLEMENTARY TO THIS METHOD.
        'NOTE:  I DON'T THINK YOU CAN ASSIGN BROWSABLE HEADINGS TO INDIVIDUAL FIELDS USING THIS CODE!!.  FIELD NAMES SHOULD NOT HAVE SPACES IN THEM
        'THIS ALLOWS THE EXPANSION OF FIELDS VIA ESPLORER SCREEN FORMAT AND SAVING AS ROW HEADINGS.
        Try
            ' A new field has no Caption property until one is created and appended, while an
            ' existing one is overwritten.
            If HasProperty(obj, PropertyName) Then
                obj.Properties(PropertyName) = Value
            Else
                obj.Properties.Append(obj.CreateProperty(PropertyName, MyType, Value))
            End If
            Return True
            'ERROR EXIT
        Catch ex As Exception
            ' Failures are reported only by the return value.
            Return False
        End Try
    End Function
    Friend Function HasProperty(ByVal obj As Object, ByVal strPropName As String) As Boolean
        Try
            ' DAO raises an error when the property is not in the collection, and that error is
            ' read as False.
            Dim ptn As Object = obj.Properties(strPropName)
            HasProperty = True
        Catch ex As Exception
            HasProperty = False
        End Try
    End Function

    '+++++++++++++++++ Check to see if Excel and Access exist on this machine +++++++++++++++++++

    Dim cu As Integer   ' 0=Access check Not done  ' 1=Access Check done
    Dim cv As Integer   ' 0=Excel check Not done  ' 1=Excel check done
    Dim cw As Integer   ' 0=Access file does Not exist  ' 1=Access file exists
    Dim cz As Integer   ' 0=Excel file does Not exist '  1=Excel file exists

    ''' <summary>
    ''' Results are cached in the ByRef flags passed by AccessExists and ExcelExists. Once checked,
    ''' the application is not probed again, and a failed start stays failed.
    ''' </summary>
    Private Function ObjectExists(ByRef sname As String, ByRef kChecked As Integer, ByRef kExists As Integer, _
                                  ByVal bGet As Boolean, ByRef rObject As Object, _
                                  ByVal bSetExists As Boolean, ByVal bExists As Boolean) As Boolean
        ' 0=application check Not done  ' 1=application check done
        On Error GoTo Cannot_Create
        '
        ' Set class variables if given.
        Dim pObjectString As String = sname & ".Application"
        ' bSetExists lets a caller record the outcome directly instead of probing.
        If bSetExists Then
            kChecked = 1
            If bExists Then
                kExists = 1
            Else
                kExists = 0
            End If
        End If
        '
        ' Create and return the object
        If kChecked Then    '  app has already been checked.
            If kExists Then  '  app has already been checked as exists
                ' With bGet, every call after a passed check creates a new application instance.
                If bGet Then
                    rObject = CreateObject(pObjectString)
                End If
                Return True
            Else                    '  app has already been checked as NOT exists
                rObject = Nothing
                Return False
            End If
        Else                '  app has never been checked
            rObject = CreateObject(pObjectString)
            ' A probe without bGet starts the application only to test it, then quits it right
            ' away.
            If Not bGet Then
                rObject.Quit()
                rObject = Nothing
            End If
            kExists = 1
            kChecked = 1
            Return True
        End If
        '
Cannot_Create:
        ' Any failure to create the object lands here and is cached as not existing.
        rObject = Nothing
        kExists = 0
        kChecked = 1
        Return False
    End Function

    Friend Function AccessExists(Optional ByVal bGetObject As Boolean = False, Optional ByRef rObject As Object = Nothing, Optional ByVal bSetExists As Boolean = False, Optional ByVal bExists As Boolean = False) As Boolean
        Return ObjectExists("Access", cu, cw, bGetObject, rObject, bSetExists, bExists)
    End Function
    Friend Function ExcelExists(Optional ByVal bGetObject As Boolean = False, Optional ByRef rObject As Object = Nothing, Optional ByVal bSetExists As Boolean = False, Optional ByVal bExists As Boolean = False) As Boolean
        Return ObjectExists("Excel", cv, cz, bGetObject, rObject, bSetExists, bExists)
    End Function

End Module
