' Moves tabular data from a DataTable or DataGridView into a late-bound Excel instance or into an
' Access database file, then opens the result for the user. GetExcelInstanceObject starts a hidden
' Excel with one workbook and records the row limit for its version. Each export method adds a
' worksheet to that first workbook, and ShowExcelAndCleanup then deletes leftover sheets whose
' names start with "Sheet" and makes Excel visible. Passing the same instance ByRef to several
' export calls gathers several sheets in one workbook. For Access, GetAccessDatabaseFilename asks
' for a path, ExportDataTableToAccess creates the table and inserts rows over OLE DB, and
' ShowAccessDatabase opens the file in Access.
Imports System.Windows.Forms
Imports System.Text
Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Namespace Data
Public NotInheritable Class Utilities
    ''' <summary>
    ''' Row limit of the running Excel version, set only by GetExcelInstanceObject; it stays 0 until
    ''' that method has run past its version check, and being Shared it is the same for every
    ''' caller.
    ''' </summary>
    Private Shared m_MaxNumberExcelRows As Integer

    ''' <summary>
    ''' Excel is driven through late-bound Object calls, so the enumeration values needed for
    ''' alignment, border weight and inside vertical borders are kept as local constants.
    ''' </summary>
    Private Const xlCenter As Short = -4108
    Private Const xlThin As Short = 2

    Private Const xlInsideVertical As Short = 11

    ''' <summary>
    ''' Gives the value recorded by the most recent GetExcelInstanceObject call, so reading it
    ''' before any instance was started gives 0.
    ''' </summary>
    Public Shared ReadOnly Property MaxNumberExcelRows() As Integer
        Get
            Return m_MaxNumberExcelRows
        End Get
    End Property

    ''' <summary>
    ''' Returns a value indicating whether or not Excel is installed.
    ''' </summary>
    Public Shared Function ExcelExists() As Boolean

        ' The check is delegated to TableLateBinding.ExcelExists; any exception it raises is
        ' treated as Excel being absent instead of reaching the caller.
        Try
            Return TableLateBinding.ExcelExists()
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns Excel Instance Object if it is able to be created and make workbook changes.
    ''' </summary>
    Public Shared Function GetExcelInstanceObject() As Object
        Try
            'Check to see if Excel is installed.
            If Not ExcelExists() Then
                ' Thrown only to reach the Catch below, which reports it in the same message box
                ' as any other startup failure.
                Throw New Exception("Unable to start Microsoft Excel!")
            End If

            'Create the instance
            Dim objExcel As Object
            ' Every call asks COM for a new Excel.Application object; no running instance is
            ' looked up here.
            objExcel = CreateObject("Excel.Application")

            'Determine what version of excel to generate off of
            Dim sVerEx As String = objExcel.Version
            ' The version text is passed through xMath.CDblX so it can be compared as a number
            ' below.
            Dim dVerEx As Double = xMath.CDblX(sVerEx)

            'objExcel.Version == Excel97 then 8.0
            'objExcel.Version == Excel2000 then 9.0
            'objExcel.Version == Excel2002 then 10.0
            'objExcel.Version == Excel2003 then 11.0
            'objExcel.Version == Excel2007 then 12.0
            If dVerEx > 11.995 Then
                ' A converted version of 12 passes the 11.995 test and sets 1,048,576 rows, while
                ' 11 falls to 65,536; comparing against 11.995 rather than 12 also accepts a
                ' converted value slightly below 12.
                m_MaxNumberExcelRows = 1048576
            Else
                m_MaxNumberExcelRows = 65536
            End If

            'Size the window and add workbook.
            With objExcel
                ' The window is put into a normal state with a fixed size at the left edge; it
                ' stays hidden until ShowExcelAndCleanup makes it visible.
                .WindowState = -4143   'xlNormal
                .Height = 400
                .Width = 600
                .Left = 0
                'Speed things up a bit
                .ScreenUpdating = False
                ' Screen updating stays off and the window hidden while sheets are filled; only
                ' ShowExcelAndCleanup turns both back on, so without that call Excel keeps running
                ' unseen.
                .Visible = False
            End With

            With objExcel.Workbooks
                ' The new workbook becomes Workbooks(1), which both export methods and
                ' ShowExcelAndCleanup address by that index.
                .Add()
            End With

            Return objExcel

        Catch ex As Exception
            ' Failures are shown to the user and the caller receives Nothing instead of an
            ' exception.
            MessageBox.Show("The following error occurred while trying to start Microsoft Excel." & vbLf & ex.Message, "Error Starting Microsoft Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetExcelInstanceObject = Nothing
        End Try
        ' Reached only after the Catch, since the Try block returns on success.
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns True when the Excel version parses to 12 or more, for example "12.0", and False for
    ''' lower versions such as "11.0".
    ''' </summary>
    Public Shared Function GetuseXLSXExtension(ByVal oexcel As Object) As Boolean
        Try
            ' A version that does not parse, or a missing version member on the object, throws
            ' here and ends in the False below.
            Dim excelVer As Double = Double.Parse(oexcel.version, Globalization.CultureInfo.InstalledUICulture.NumberFormat)
            If excelVer >= 12 Then
                Return True
            End If
        Catch ex As Exception
            'Nothing to do, rely on the false below
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same test as GetuseXLSXExtension applied to an Access application object: a version of 12 or
    ''' more gives True, anything lower or unparsable gives False.
    ''' </summary>
    Public Shared Function GetuseACCDBExtension(ByVal oaccess As Object) As Boolean
        Try
            Dim accessVer As Double = Double.Parse(oaccess.version, Globalization.CultureInfo.InstalledUICulture.NumberFormat)
            If accessVer >= 12 Then
                Return True
            End If
        Catch ex As Exception
            'Nothing to do, rely on the false below
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds one sheet to the first workbook of the given or newly created instance and does not
    ''' show Excel; ShowExcelAndCleanup must be called afterwards. Any error is shown in a message box.
    ''' </summary>
    Public Shared Sub ExportDataTableToExcel(ByVal tableData As DataTable, Optional ByRef excelInstanceObject As Object = Nothing, Optional ByVal excelName As String = Nothing)

        ' rangeResult is reused for every cell or block being formatted; cellRange is only cleared
        ' in Finally.
        Dim rangeResult As Object

        Dim cellRange As Object
        ' Despite the names, excelWorksheets holds the first workbook and excelBook holds the
        ' newly added worksheet.
        Dim excelWorksheets, excelBook, excelApp As Object

        Dim name As String

        Try
            ' When no instance is passed, one is started and written back through the ByRef
            ' parameter, so the caller can hand it to later exports and to ShowExcelAndCleanup.
            If excelInstanceObject Is Nothing Then
                excelInstanceObject = GetExcelInstanceObject()
            End If
            excelApp = excelInstanceObject
            excelWorksheets = excelApp.Workbooks(1)
            ' The sheet returned by Worksheets.Add receives everything written below.
            excelBook = excelWorksheets.Worksheets.Add()
            ' The title uses the requested name as given, while the sheet name is the cleaned,
            ' possibly cut and suffixed form from CheckExcelWorksheetName; with neither name nor
            ' table name, the title shows the final sheet name, such as "Table-1".
            If Not String.IsNullOrEmpty(excelName) Then
                name = excelName
                excelBook.Name = CheckExcelWorksheetName(excelName, excelWorksheets)
            ElseIf String.IsNullOrEmpty(tableData.TableName) Then
                excelBook.Name = CheckExcelWorksheetName("Table", excelWorksheets)
                name = CStr(excelBook.Name)
            Else
                excelBook.Name = CheckExcelWorksheetName(tableData.TableName, excelWorksheets)
                name = tableData.TableName
            End If

            'Situate titles and heading
            excelBook.Activate()
            ' Row 1 holds the bold title, rows 2 and 3 the two header lines, and data starts at
            ' row 4.
            rangeResult = excelBook.Range(excelBook.Cells(1, 1), excelBook.Cells(1, 1))
            rangeResult.Value = String.Format("TABLE:  {0}", name)
            rangeResult.Font.Bold = True

            'We don't need the columns in the database:  ID, SortID
            If tableData.Columns.Contains("id") Then
                ' The id and sortID columns are removed from the caller's DataTable itself, so
                ' they are gone from it after the export returns.
                tableData.Columns.Remove("id")
            End If
            If tableData.Columns.Contains("sortID") Then
                tableData.Columns.Remove("sortID")
            End If

            'Fill in column headers
            Dim column As Integer
            Dim splitArray() As String
            ' row counts columns, not rows: it is the current column number in the loop and ends
            ' as the number of exported columns, which sizes every range below.
            Dim row As Integer = 0

            For column = 0 To tableData.Columns.Count - 1
                row = row + 1

                'Account for two-row headers
                splitArray = tableData.Columns.Item(column).Caption.Split(New String() {vbLf}, StringSplitOptions.None)

                ' A caption without a line feed splits into one element, and ReDim Preserve adds
                ' an empty second slot for row 3; "Flow" & vbLf & "gpm" puts "Flow" in row 2 and
                ' "gpm" in row 3, and any third line is dropped.
                If UBound(splitArray) < 1 Then ReDim Preserve splitArray(1)

                rangeResult = excelBook.Range(excelBook.Cells(2, row), excelBook.Cells(2, row))
                rangeResult.Value = splitArray(0)
                rangeResult.Font.Bold = True

                ' The version is read and converted again for each header cell; only versions
                ' above 11.995 get thin ColorIndex 15 borders around the cell.
                Dim scVer As String = excelApp.Version
                If xMath.CDblX(scVer) > 11.995 Then
                    rangeResult.BorderAround(ColorIndex:=15, Weight:=xlThin)
                    rangeResult.Borders(xlInsideVertical).Weight = xlThin
                    rangeResult.Borders(xlInsideVertical).ColorIndex = 15
                End If

                rangeResult = excelBook.Range(excelBook.Cells(3, row), excelBook.Cells(3, row))
                ' For a single-line caption this writes Nothing, leaving the row 3 cell empty.
                rangeResult.Value = splitArray(1)

                scVer = excelApp.Version
                If xMath.CDblX(scVer) > 11.995 Then
                    rangeResult.BorderAround(ColorIndex:=15, Weight:=xlThin)
                    rangeResult.Borders(xlInsideVertical).Weight = xlThin
                    rangeResult.Borders(xlInsideVertical).ColorIndex = 15
                End If

            Next

            'Specify formatting for component table headers
            excelBook.Range(excelBook.Cells(1, 1), excelBook.Cells(1, row)).Interior.ColorIndex = 15

            'Make sure to do data formatting, call these "borders and shading"
            rangeResult = excelBook.Range(excelBook.Cells(2, 1), excelBook.Cells(2, row))
            ' Header rows 2 and 3 across all exported columns get ColorIndex 37 shading and
            ' centered text; only row 2 is bold.
            rangeResult.Interior.ColorIndex = 37
            rangeResult.Font.Bold = True
            rangeResult.HorizontalAlignment = xlCenter

            rangeResult = excelBook.Range(excelBook.Cells(3, 1), excelBook.Cells(3, row))
            rangeResult.Interior.ColorIndex = 37
            rangeResult.HorizontalAlignment = xlCenter

            ' x tracks the worksheet row of the current data row, starting one above the first
            ' data row 4.
            Dim x As Integer = 3

            ' The array is sized data rows by columns so the whole block is written to Excel in a
            ' single Value assignment; for 10 rows and 5 columns it is 10 by 5 and x ends at 13.
            Dim valueArray = New Object(tableData.Rows.Count - 1, row - 1) {}
            For Each myRow As DataRow In tableData.Rows
                x = x + 1
                For y = 1 To row
                    ' Booleans are written as the text "Yes" or "No"; every other value goes into
                    ' the array unchanged.
                    If TypeOf (myRow(y - 1)) Is Boolean Then
                        If CBool(myRow(y - 1)) Then
                            valueArray(x - 4, y - 1) = "Yes"
                        Else
                            valueArray(x - 4, y - 1) = "No"
                        End If
                    Else
                        valueArray(x - 4, y - 1) = myRow(y - 1)
                    End If
                Next

            Next

            ' The target runs from row 4 to row x and from column 1 to column row, matching the
            ' array's shape, for example rows 4 to 13 for 10 data rows.
            excelBook.Range(excelBook.Cells(4, 1), excelBook.Cells(x, row)).Value = valueArray

            ' AutoFit is applied to rows 2 through x, the headers and data, leaving the title row
            ' out of the range.
            excelBook.Range(excelBook.Cells(2, 1), excelBook.Cells(x, row)).Columns.AutoFit()

            For y = 1 To row
                Dim workbook = excelBook
                ' A cell's ColumnWidth is its whole column's width; after AutoFit any column
                ' narrower than 8 is widened to 8, so a column fitted to 3.5 ends at 8 while one
                ' fitted to 14 stays.
                Dim width = xMath.CDblXV(workbook.Range(excelBook.Cells(1, y), excelBook.Cells(1, y)).ColumnWidth)
                If width < 8 Then
                    excelBook.Range(excelBook.Cells(1, y), excelBook.Cells(1, y)).ColumnWidth = 8
                End If
            Next

        Catch ex As Exception
            ' An error at any step leaves the sheet partly filled; the message is shown and
            ' nothing is thrown to the caller.
            MessageBox.Show("The following error occurred while exporting to Microsoft Excel." & vbLf & ex.Message, "Error Exporting to Microsoft Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Clean up memory
            rangeResult = Nothing
            ' Only local references are cleared; the Excel instance stays alive through the
            ' caller's variable.
            cellRange = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Exports visible grid columns in display order and then shows Excel through
    ''' ShowExcelAndCleanup. Any error is shown in a message box.
    ''' </summary>
    Public Shared Sub ExportDataGridViewToExcel(ByVal dataGridView As DataGridView, ByVal name As String, Optional ByRef excelInstanceObject As Object = Nothing)
        Dim rangeResult As Object

        Dim cellRange As Object
        Dim excelWorksheets, excelBook, excelApp As Object

        Try
            ' As in the DataTable export, a missing instance is created and returned through the
            ' ByRef parameter, though this method then shows Excel itself at the end.
            If excelInstanceObject Is Nothing Then
                excelInstanceObject = GetExcelInstanceObject()
            End If
            excelApp = excelInstanceObject
            excelWorksheets = excelApp.Workbooks(1)
            excelBook = excelWorksheets.Worksheets.Add()
            If String.IsNullOrEmpty(name) Then
                excelBook.Name = CheckExcelWorksheetName("Table", excelWorksheets)
            Else
                excelBook.Name = CheckExcelWorksheetName(name, excelWorksheets)
            End If


            'Situate titles and heading
            excelBook.Activate()

            Dim splitArray(1) As String
            Dim row As Integer = 0

            rangeResult = excelBook.Range(excelBook.Cells(1, 1), excelBook.Cells(1, 1))
            ' With an empty name the title shows the sheet name actually assigned, for example
            ' "Table-2" when "Table" and "Table-1" already exist.
            rangeResult.Value = String.Format("TABLE:  {0}", IIf(String.IsNullOrEmpty(name), excelBook.Name, name))
            rangeResult.Font.Bold = True

            'Fill in column headers

            Dim columnIndexes(0 To (dataGridView.Columns.Count - 1)) As Integer

            For Each column As DataGridViewColumn In dataGridView.Columns
                ' columnIndexes maps display position to the column's index in the Columns
                ' collection; a column with Index 0 shown third gives columnIndexes(2) = 0, so the
                ' loops below walk columns in on-screen order.
                columnIndexes(column.DisplayIndex) = column.Index
            Next

            Dim colIndex As Integer = 0
            For colIndex = 0 To columnIndexes.GetUpperBound(0)

                ' Hidden columns are skipped here and in the data loop below, so row ends as the
                ' visible column count and headers stay aligned with data.
                If dataGridView.Columns(columnIndexes(colIndex)).Visible Then
                    row = row + 1

                    'Account for two-row headers
                    splitArray = dataGridView.Columns(columnIndexes(colIndex)).HeaderText.Split(New String() {vbLf}, StringSplitOptions.None)

                    ' HeaderText gets the same two-line handling as captions in the DataTable
                    ' export: a single line gets an empty second element for row 3.
                    If UBound(splitArray) < 1 Then ReDim Preserve splitArray(1)

                    rangeResult = excelBook.Range(excelBook.Cells(2, row), excelBook.Cells(2, row))
                    rangeResult.Value = splitArray(0)
                    rangeResult.Font.Bold = True

                    Dim scVer As String = excelApp.Version
                    If xMath.CDblX(scVer) > 11.995 Then
                        rangeResult.BorderAround(ColorIndex:=15, Weight:=xlThin)
                        rangeResult.Borders(xlInsideVertical).Weight = xlThin
                        rangeResult.Borders(xlInsideVertical).ColorIndex = 15
                    End If

                    rangeResult = excelBook.Range(excelBook.Cells(3, row), excelBook.Cells(3, row))
                    rangeResult.Value = splitArray(1)

                    scVer = excelApp.Version
                    If xMath.CDblX(scVer) > 11.995 Then
                        rangeResult.BorderAround(ColorIndex:=15, Weight:=xlThin)
                        rangeResult.Borders(xlInsideVertical).Weight = xlThin
                        rangeResult.Borders(xlInsideVertical).ColorIndex = 15
                    End If


                End If
            Next

            excelBook.Range(excelBook.Cells(1, 1), excelBook.Cells(1, row)).Interior.ColorIndex = 15

            'Make sure to do data formatting, call these "borders and shading"
            rangeResult = excelBook.Range(excelBook.Cells(2, 1), excelBook.Cells(2, row))
            rangeResult.Interior.ColorIndex = 37
            rangeResult.Font.Bold = True
            rangeResult.HorizontalAlignment = xlCenter

            rangeResult = excelBook.Range(excelBook.Cells(3, 1), excelBook.Cells(3, row))
            rangeResult.Interior.ColorIndex = 37
            rangeResult.HorizontalAlignment = xlCenter

            Dim x As Integer = 3

            ' One array row per grid row and one array column per visible column.
            Dim valueArray = New Object(dataGridView.Rows.Count - 1, row - 1) {}

            For Each dataGridViewRow As DataGridViewRow In dataGridView.Rows
                x = x + 1
                ' row is reset for each grid row and advanced only for visible columns, so it
                ' indexes the array column and, after the loop, again equals the visible column
                ' count used by the ranges below.
                row = 0

                For column = 0 To columnIndexes.GetUpperBound(0)
                    If dataGridView.Columns(columnIndexes(column)).Visible Then
                        ' Values come from each cell's Value, not its formatted display text;
                        ' Booleans become "Yes" or "No".
                        If TypeOf (dataGridViewRow.Cells(columnIndexes(column)).Value) Is Boolean Then
                            If CBool(dataGridViewRow.Cells(columnIndexes(column)).Value) Then
                                valueArray(x - 4, row) = "Yes"
                            Else
                                valueArray(x - 4, row) = "No"
                            End If
                        Else
                            valueArray(x - 4, row) = dataGridViewRow.Cells(columnIndexes(column)).Value
                        End If

                        row = row + 1
                    End If
                Next

            Next

            ' Writes rows 4 through x, where x has advanced once per grid row.
            excelBook.Range(excelBook.Cells(4, 1), excelBook.Cells(x, row)).Value = valueArray

            excelBook.Range(excelBook.Cells(2, 1), excelBook.Cells(x, row)).Columns.AutoFit()

            For column = 1 To row
                Dim workbook = excelBook
                Dim width = xMath.CDblXV(workbook.Range(excelBook.Cells(1, column), excelBook.Cells(1, column)).ColumnWidth)
                If width < 8 Then
                    excelBook.Range(excelBook.Cells(1, column), excelBook.Cells(1, column)).ColumnWidth = 8
                End If
            Next

            ' Unlike the DataTable export, this one ends by showing Excel and deleting leftover
            ' "Sheet" sheets, so a later export into the same instance adds to an already visible
            ' workbook.
            ShowExcelAndCleanup(excelApp)

        Catch ex As Exception
            MessageBox.Show("The following error occurred while exporting to Microsoft Excel." & vbLf & ex.Message, "Error Exporting to Microsoft Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Clean up memory
            rangeResult = Nothing
            cellRange = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Turns a name into one Excel accepts and that is unique in the workbook: it cuts it to 31
    ''' characters, replaces : ? * [ ] \ / with spaces, and, if a sheet already has that name
    ''' ignoring case, tries base-1 through base-99, where base is the first 28 characters.
    ''' </summary>
    Private Shared Function CheckExcelWorksheetName(ByVal name As String, ByVal workbook As Object) As String

        Dim i As Integer
        Dim validName As Boolean

        Dim newName As String = name
        Dim sheet As Object

        ' The cut comes before the replacements, which keep the length unchanged because each
        ' forbidden character becomes one space.
        If newName.Length > 31 Then newName = newName.Substring(0, 31)
        newName = newName.Replace(":"c, " "c)
        newName = newName.Replace("?"c, " "c)
        newName = newName.Replace("*"c, " "c)
        newName = newName.Replace("["c, " "c)
        newName = newName.Replace("]"c, " "c)
        newName = newName.Replace("\"c, " "c)
        newName = newName.Replace("/"c, " "c)

        'Reviews all of the worksheets within the workbook to see if [name] is already being used within the workbook.
        For i = 1 To workbook.Worksheets.Count
            sheet = workbook.Worksheets(i)

            ' ignoreCase True makes "Results" match "RESULTS"; validName True here means the name
            ' is already taken.
            If (String.Compare(newName, sheet.Name, True) = 0) Then
                validName = True
                Exit For
            End If
        Next

        If validName Then
            ' A 28-character base leaves room for "-" and up to two digits within 31; a
            ' 31-character name becomes its first 28 characters plus "-1", 30 in all.
            Dim basename As String = newName.Substring(0, Math.Min(28, newName.Length))

            Dim j As Integer = 1
            Do
                newName = basename + "-" + j.ToString
                validName = False
                'Reviews all of the worksheets within the workbook to see if [name] is already being used within the workbook.
                For i = 1 To workbook.Worksheets.Count
                    sheet = workbook.Worksheets(i)

                    If (String.Compare(newName, sheet.Name, True) = 0) Then
                        validName = True
                        Exit For
                    End If
                Next
                If Not validName Then
                    Return newName
                End If
                j = j + 1
                ' If "-99" also clashes the loop ends and the ArgumentException below is thrown,
                ' which the calling export catches and shows in a message box.
                If j > 99 Then Exit Do
            Loop
        Else
            'return the new name
            Return newName
        End If

        Throw New ArgumentException("Excel worksheet name is not valid.")

    End Function

    ''' <summary>
    ''' Deletes worksheets whose name starts with "Sheet" from the first workbook while at least one
    ''' other sheet remains, then turns screen updating on and shows Excel; an exported sheet whose
    ''' own name starts with "Sheet" is removed by the same rule.
    ''' </summary>
    Public Shared Sub ShowExcelAndCleanup(ByVal excelInstanceObject As Object)
        Try

            Dim excelBook, excelApplication As Object
            Dim i As Integer

            excelApplication = excelInstanceObject

            For i = 1 To excelApplication.Workbooks(1).Worksheets.Count

                excelBook = excelApplication.Workbooks(1).Worksheets(i)

                'Remove worksheets not needed
                If (excelApplication.Workbooks(1).Worksheets.Count > 1) AndAlso (Left(CStr(excelBook.Name), 5) = "Sheet") Then
                    excelBook.Delete()
                    ' Deleting shifts later sheets down one position, so i is stepped back to
                    ' examine the sheet that moved into the freed slot on the next pass.
                    i = i - 1
                End If

                ' The For bound was fixed at entry, so the loop exits here once i reaches the
                ' current, possibly smaller, sheet count.
                If excelApplication.Workbooks(1).Worksheets.Count = i Then Exit For
            Next i


            'Make Excel visible
            excelApplication.ScreenUpdating = True
            ' Both settings were turned off in GetExcelInstanceObject.
            excelApplication.Visible = True
        Catch ex As Exception
            MessageBox.Show("The following error occurred while trying to show Microsoft Excel." & vbLf & ex.Message, "Error Showing Microsoft Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The parameter is ByVal, so only this local copy of the reference is cleared; the
            ' caller's variable still points to Excel.
            excelInstanceObject = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a save path for an Access database and returns it, or Nothing when the dialog is
    ''' cancelled; the filter offers *.accdb when Access reports version 12 or later and *.mdb
    ''' otherwise, including when Access is not found.
    ''' </summary>
    Public Shared Function GetAccessDatabaseFilename() As String
        Dim saveFileDialog1 As New SaveFileDialog
        Dim oAccess As Object = Nothing
        Dim useACCDBExtension As Boolean

        useACCDBExtension = False

        ' When AccessExists returns True, oAccess is read as the Access application for its
        ' version, and the reference is dropped right after.
        If TableLateBinding.AccessExists(True, oAccess, False, False) Then
            Dim accessVer As Double = Double.Parse(oAccess.version, Globalization.CultureInfo.InstalledUICulture.NumberFormat)
            'oAccess.version == Access2000 then 9.0
            'oAccess.version == Access2002 then 10.0
            'oAccess.version == Access2003 then 11.0
            'oAccess.version == Access2007 then 12.0
            If accessVer >= 12 Then
                useACCDBExtension = True
            End If
        End If
        oAccess = Nothing


        With saveFileDialog1
            .DefaultExt = "mdb"
            .Title = "Save Access Database File As"
            If useACCDBExtension Then
                .Filter = "Access Files (*.accdb)|*.accdb|All files (*.*)|*.*"
            Else
                .Filter = "Access Files (*.mdb)|*.mdb|All files (*.*)|*.*"
            End If
            .FileName = ""

            'Allow the user to define the file name and path
            If .ShowDialog() = DialogResult.OK Then

                'File Selected... Save and Exit
                Return .FileName
            End If
        End With
        Return Nothing

    End Function

#Region " Access Database "

    'Access Database Structure
    Private Shared Function GetConnectionString(ByVal filename As String) As String
        ' The file name is appended as the Data Source for the Jet 4.0 OLE DB provider.
        Return "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & filename
    End Function

    'Export Data into Access Database
    Public Shared Sub ExportDataTableToAccess(ByVal tableData As DataTable, ByVal filename As String)
        Dim cmd As OleDbCommand

        ' The database file is prepared through TableLateBinding.CreateAccessDatabase before any
        ' connection is opened to it.
        TableLateBinding.CreateAccessDatabase(filename, False)

        'Obtain connection
        Dim conn As New OleDbConnection(GetConnectionString(filename))
        ' This Try only ensures the connection is closed; errors before the insert loop, such as a
        ' failing open or CREATE TABLE, reach the caller.
        Try
        conn.Open()

        'Check to see if the table already exists
        Dim dt As DataTable = conn.GetOleDbSchemaTable( _
            OleDbSchemaGuid.Tables, _
            New Object() {Nothing, Nothing, tableData.TableName, "TABLE"})
        ' The restrictions filter on table name and type TABLE, so dt has rows only when such a
        ' table already exists; in that case the export ends without writing anything, and Finally
        ' still closes the connection.
        conn.Close()

        'If table exists already then exit
        If dt.Rows.Count > 0 Then Exit Sub

        'First create the database table
        Dim createSQL As New StringBuilder
        ' The statement is built as text with bracketed names, so the table name appears inside
        ' the brackets exactly as it is.
        createSQL.Append("CREATE TABLE [")
        createSQL.Append(tableData.TableName)
        createSQL.Append("] (")

        ' firstTime is False only before the first column, so every column except the first is
        ' preceded by a comma.
        Dim firstTime As Boolean = False
        For i As Integer = 0 To tableData.Columns.Count - 1
            If firstTime Then
                createSQL.Append(", ")
            End If
            firstTime = True

            createSQL.Append("[")
            Dim myArray() As String = Nothing
            Dim myString As String = Nothing
            ' Split field name into an array using vbnewline as the delimiter
            myArray = tableData.Columns(i).ColumnName.Split(New String() {vbLf}, _
                StringSplitOptions.RemoveEmptyEntries)
            ' Trim off any leading or trailing empty spaces
            myString = CleanColumnNameForAccess(Trim(myArray(0)))
            ' Take only the value in the first element of the array
            createSQL.Append(myString)
            createSQL.Append("] ")

            'Get corresponding type for this .net data type
            If tableData.Columns(i).DataType Is GetType(Integer) Then
                ' Only Integer and Double map to numeric Access types; Long, Decimal, Date or
                ' Boolean columns fall into the MEMO branch.
                createSQL.Append("INTEGER")
            ElseIf tableData.Columns(i).DataType Is GetType(Double) Then
                createSQL.Append("DOUBLE")
            Else
                ' Types other than Integer and Double become memo columns, so text of any length fits.
                createSQL.Append("MEMO")
            End If
        Next
        createSQL.Append(")")
        cmd = New OleDbCommand(createSQL.ToString, conn)

        conn.Open()
        ' The connection is opened just for CREATE TABLE and closed again, then opened once more
        ' for all inserts.
        cmd.ExecuteNonQuery()
        conn.Close()

        'Next unpack all the data
        conn.Open()
        Dim sqlInsertHeader As StringBuilder

        Try
            ' The inner Try wraps the whole row loop, so the first failing insert shows one
            ' message and skips the remaining rows, while rows already inserted stay in the table.
            For j As Integer = 0 To tableData.Rows.Count - 1
                sqlInsertHeader = New StringBuilder
                sqlInsertHeader.Append("INSERT INTO [")
                sqlInsertHeader.Append(tableData.TableName)
                sqlInsertHeader.Append("] (")
                Dim sqlInsertValues As New StringBuilder
                sqlInsertValues.Append("VALUES (")
                Dim parameterValues As New List(Of Object)

                firstTime = False
                For i As Integer = 0 To tableData.Columns.Count - 1
                    ' A field is included only when its value is not Nothing, not DBNull and not
                    ' blank after Trim; fields left out are simply absent from that row's INSERT.
                    If Not tableData.Rows(j).Item(i) Is Nothing AndAlso _
                        Not System.DBNull.Value.Equals(tableData.Rows(j).Item(i)) AndAlso _
                        Not Trim(tableData.Rows(j).Item(i)) = String.Empty Then

                        If firstTime Then
                            sqlInsertHeader.Append(", ")
                            sqlInsertValues.Append(", ")
                        End If
                        ' firstTime, reset for each row, places commas in both the column list and
                        ' the VALUES list.
                        firstTime = True

                        sqlInsertHeader.Append("[")
                        Dim myArray() As String = Nothing
                        Dim myString As String = Nothing
                        ' Split field name into an array using vbnewline as the delimiter
                        myArray = tableData.Columns(i).ColumnName.Split(New String() {vbLf}, _
                            StringSplitOptions.RemoveEmptyEntries)
                        ' Trim off any leading or trailing empty spaces
                        myString = CleanColumnNameForAccess(Trim(myArray(0)))
                        ' Take only the value in the first element of the array
                        sqlInsertHeader.Append(myString)
                        sqlInsertHeader.Append("]")
                        ' Each value becomes a positional ? placeholder; OLE DB binds them by
                        ' order, so parameterValues must be filled in the same order as the
                        ' columns named above.
                        sqlInsertValues.Append("?")
                        If tableData.Columns(i).DataType Is GetType(Integer) OrElse _
                            tableData.Columns(i).DataType Is GetType(Double) Then
                            parameterValues.Add(tableData.Rows(j).Item(i))
                        Else
                            ' Text values are trimmed before insertion, while Integer and Double
                            ' values are passed unchanged.
                            parameterValues.Add(Trim(tableData.Rows(j).Item(i)))
                        End If
                    End If
                Next
                ' A row whose fields are all empty produces no INSERT at all.
                If Not firstTime Then Continue For
                sqlInsertValues.Append(")")

                sqlInsertHeader.Append(") ")
                sqlInsertHeader.Append(sqlInsertValues.ToString)

                cmd = New OleDbCommand(sqlInsertHeader.ToString(), conn)
                For Each parameterValue As Object In parameterValues
                    ' The parameter name "?" plays no part in binding; only the order of addition
                    ' matters.
                    cmd.Parameters.AddWithValue("?", parameterValue)
                Next

                cmd.ExecuteNonQuery()
            Next j
        Catch ex As Exception
            ' Only the table name is shown; the exception's own message is not included.
            MsgBox(String.Format("An error occurred while writing the table {0} to the Access database.", tableData.TableName))
        End Try
        Finally
            ' Runs on every exit path, including the early Exit Sub for an existing table.
            conn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces each ".", "!", "[" and "]" with an underscore and keeps every other character, so
    ''' "Flow.Rate [gpm]" becomes "Flow_Rate _gpm_"; the length never changes, and an empty input
    ''' gives an empty result.
    ''' </summary>
    Private Shared Function CleanColumnNameForAccess(ByVal myString As String) As String
        Dim myNewString As New StringBuilder
        Dim myChar As String

        For y As Integer = 1 To myString.Length
            ' Take each character out of the string one by one
            myChar = myString.Substring(y - 1, 1)
            Select Case myChar
                ' If we encounter a character that is not accepable then replace that character
                ' with an underscore
                Case ".", "!", "[", "]"
                    myNewString.Append("_")
                Case Else
                    ' If the character is not an unacceptable character them append it to myNewString
                    myNewString.Append(myChar)
            End Select
        Next

        ' Return the new string
        Return myNewString.ToString
    End Function


    ''' <summary>
    ''' Opens the database file in Access, optionally opens one table, maximizes and shows the
    ''' window, and returns True; it returns False when Access is not found, or when any step
    ''' throws, after showing the error through cPgmMsgBox.Display.
    ''' </summary>
    Public Shared Function ShowAccessDatabase(ByVal fileName As String, ByVal tableName As String) As Boolean
        Dim oAccess As Object = Nothing
        Dim oCurrAccess As Object = Nothing

        Try
            If TableLateBinding.AccessExists(True, oAccess, False, False) Then

                oCurrAccess = oAccess
                'Open the Database
                oCurrAccess.OpenCurrentDatabase(fileName)

                ' A table is opened only when tableName is neither Nothing nor blank; otherwise
                ' Access shows just the database.
                If Not tableName Is Nothing AndAlso Not Trim(tableName) = String.Empty Then
                    oCurrAccess.DoCmd.OpenTable(tableName)
                End If

                oCurrAccess.DoCmd.Maximize()
                oCurrAccess.Visible = True

                ' Only the local reference is dropped; the Access window stays open for the user.
                oCurrAccess = Nothing
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            cPgmMsgBox.Display(ex.Message, MsgBoxStyle.Exclamation, "", False)
            oCurrAccess = Nothing
            Return False
        End Try
    End Function


#End Region

End Class
End Namespace
