' Edits a table's sort string in a three-row grid, where each row holds a sort level, a column
' name and an order. SetTable must run before the form loads, because loading reads m_Table and
' Cancel restores the string that SetTable saved. On load, InitializeDatGrid fills the two combo
' columns, and FillDatGrid uses ParseInitialSortString to place up to three valid "Column
' ASC/DESC" parts into the rows. OK rebuilds the string from the rows. The nested attribute
' classes report fTableSort as their MyType to their base classes.
Partial Public Class fTableSort
    Inherits fFormBase

    Public Sub New(model As cModel)

        MyBase.New(model)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The cDescription texts are shown in the order combo, and OK and the parser compare cell text
    ''' against them.
    ''' </summary>
    Public Enum eSortOrder
        <cDescription("Ascending")> Ascending = 1
        <cDescription("Descending")> Descending = 2
    End Enum

    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(fTableSort)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(fTableSort)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(fTableSort)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(fTableSort)
            End Get
        End Property
    End Class


    Private m_Table As cTable
    ''' <summary>
    ''' The sort string as it was when SetTable ran; Cancel writes it back.
    ''' </summary>
    Private m_SaveSortString As String

    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(False, False)

        ' The grid's columns and combo items must be set up before the rows are added.
        Me.InitializeDatGrid()
        Me.FillDatGrid()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim I As Integer
        Dim strColumnName As String
        Dim strSortString As String
        Dim strSortOrder As String

        'Set the Table SortString Property value and close
        strSortString = ""
        ' Rows 0 to 2 are read, with column name in cell 1 and order in cell 2, and rows set to
        ' "None" are skipped. For example, rows (Name, Ascending), (None), (Age, Descending) give
        ' "Name ASC, Age DESC". Any order text other than the Ascending description becomes DESC.
        For I = 0 To 2
            strColumnName = datGrid.Item(1, I).Value
            If StrComp(strColumnName, "None", CompareMethod.Text) <> 0 Then
                If strSortString <> "" Then strSortString = strSortString & "," & Space(1)
                strSortString = strSortString & strColumnName & Space(1)
                strSortOrder = datGrid.Item(2, I).Value
                If StrComp(strSortOrder, cEnumTypeConverter.GetEnumDescription(eSortOrder.Ascending, False), CompareMethod.Text) = 0 Then
                    strSortString = strSortString & "ASC"
                Else
                    strSortString = strSortString & "DESC"
                End If
            End If
        Next
        ' If all three rows are "None", the table gets an empty sort string.
        m_Table.SortString = strSortString

        Me.DoFormOK()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        'reset the sort string from what it was when we started
        m_Table.SortString = m_SaveSortString

        DoFormCancelled()

    End Sub

    Private Sub InitializeDatGrid()
        Dim col As System.Windows.Forms.DataGridViewColumn

        'Initialize the DataGrid
        With datGrid

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowDrop = False


            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText


            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ' The fill weights are set while auto-size is off and then applied by switching to
            ' Fill, which splits the width 75:100:75.
            .Columns("txtSortNumber").FillWeight = 75.0!
            .Columns("cboColumnName").FillWeight = 100.0!
            .Columns("cboSortOrder").FillWeight = 75.0!
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        End With

        For i As Integer = 0 To datGrid.Columns.Count - 1
            col = datGrid.Columns(i)

            col.DefaultCellStyle.ForeColor = SystemColors.WindowText
            col.SortMode = DataGridViewColumnSortMode.NotSortable

            ' The sort-number column is read-only and takes the form's background colour.
            If i = datGrid.Columns("txtSortNumber").Index Then
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = Me.BackColor
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
        Next i


        'Set up the Column Name combo box
        cboColumnName.Items.Clear()
        cboColumnName.Items.Add("None")

        Dim tableColumn As cColumn
        ' For each display index from 0 up, the first column with that index is listed, so names
        ' appear in display order. A column whose index is out of range, or repeats an earlier
        ' index, is not listed.
        For displayIndex As Integer = 0 To m_Table.ColumnCollection.Count - 1
            For Each tableColumn In m_Table.ColumnCollection
                If tableColumn.ColumnDisplayIndex = displayIndex Then
                    cboColumnName.Items.Add(tableColumn.Name)
                    Exit For
                End If
            Next
        Next

        'Set up the Sort Order combo box
        Dim eSortorderValue As eSortOrder
        cboSortOrder.Items.Clear()
        ' Adds the Ascending description and then the Descending description, in enum order.
        For Each eSortorderValue In [Enum].GetValues(GetType(eSortOrder))
            cboSortOrder.Items.Add(cEnumTypeConverter.GetEnumDescription(eSortorderValue, False))
        Next

    End Sub

    Private Sub FillDatGrid()
        Dim strColumnName As String
        Dim strSortOrder As String
        Dim strSortNumber As String
        ' Each array has slots 0 to 3; slots 1 to 3 match grid rows 1 to 3, and slot 0 is not
        ' used.
        Dim MyColumnName(3) As String
        Dim MySortOrder(3) As String
        Dim I As Integer

        'Parse m_Table.SortString and load it into the DataGrid
        For I = 1 To 3
            MyColumnName(I) = "None"
            MySortOrder(I) = cEnumTypeConverter.GetEnumDescription(eSortOrder.Ascending, False)
        Next

        ' A null sort string is changed to "" on the table itself before parsing.
        If m_Table.SortString Is Nothing Then m_Table.SortString = ""
        ParseInitialSortString(MyColumnName, MySortOrder)

        datGrid.Rows.Clear()
        For I = 1 To 3
            strSortNumber = I
            strColumnName = MyColumnName(I)
            strSortOrder = MySortOrder(I)
            datGrid.Rows.Add(strSortNumber, strColumnName, strSortOrder)
        Next

    End Sub

    ''' <summary>
    ''' The arrays are passed ByVal, but they are references, so the values written here reach
    ''' FillDatGrid.
    ''' </summary>
    Private Sub ParseInitialSortString(ByVal MyColumnName As String(), ByVal MySortOrder As String())
        Dim I As Integer
        Dim K As Integer
        Dim strSortString As String
        Dim strColumnName As String
        Dim strSortOrder As String
        Dim ContinueParsing As Boolean
        Dim SortElement(3) As String

        I = 0

        ' With an empty string, every row keeps "None" and Ascending.
        If m_Table.SortString = "" Then Exit Sub

        strSortString = m_Table.SortString
        For K = 1 To 3
            ContinueParsing = False
            ' Splits at the first comma. For "Name ASC, Age DESC", the comma is at J=9, so the
            ' element is "Name ASC" and " Age DESC" remains.
            For J = 1 To strSortString.Length
                If Mid(strSortString, J, 1) = "," Then

                    ContinueParsing = True
                    I = I + 1
                    SortElement(I) = strSortString.Substring(0, J - 1)
                    strSortString = strSortString.Substring(J, strSortString.Length - J)
                    Exit For
                End If
            Next J
            ' With no comma left, the rest of the string is the last element.
            If Not ContinueParsing Then
                I = I + 1
                SortElement(I) = strSortString
                strSortString = ""
            End If

            SortElement(I) = Trim(SortElement(I))
            strColumnName = ""
            strSortOrder = ""
            ' The suffix match ignores case. An element with neither suffix gets no order and is
            ' dropped.
            If StrComp(Microsoft.VisualBasic.Right(SortElement(I), 3), "ASC", CompareMethod.Text) = 0 Then
                strSortOrder = cEnumTypeConverter.GetEnumDescription(eSortOrder.Ascending, False)
                SortElement(I) = Trim(SortElement(I).Substring(0, SortElement(I).Length - 3))
            ElseIf StrComp(Microsoft.VisualBasic.Right(SortElement(I), 4), "DESC", CompareMethod.Text) = 0 Then
                strSortOrder = cEnumTypeConverter.GetEnumDescription(eSortOrder.Descending, False)
                SortElement(I) = Trim(SortElement(I).Substring(0, SortElement(I).Length - 4))
            End If
            ' The name left after the suffix is removed must be in the table's ColumnCollection.
            If strSortOrder <> "" AndAlso m_Table.ColumnCollection.Contains(SortElement(I)) Then
                strColumnName = SortElement(I)
            End If

            If strSortOrder = "" Or strColumnName = "" Then
                ' A rejected element gives back its slot, so the next valid element fills the same
                ' row and that row otherwise keeps its defaults.
                I = I - 1
            Else
                MyColumnName(I) = strColumnName
                MySortOrder(I) = strSortOrder
            End If

            ' Stops when nothing is left; any text after a third element is never read.
            If Trim(strSortString) = "" Then Exit For
        Next K

    End Sub

    Public Sub SetTable(ByVal myTable As cTable)
        m_Table = myTable
        ' Saves the current string so that Cancel can restore it.
        m_SaveSortString = m_Table.SortString
    End Sub
End Class
