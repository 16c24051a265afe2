' Shows a dialog for choosing which columns in a cColumnCollection are visible. The caller must
' pass the collection through SetInitializingData before the form loads, because Load builds the
' grid from m_Columns. Each grid row pairs a column name with a checkbox. The check and uncheck
' buttons only change grid cells, and nothing reaches the collection until OK copies every row's
' checkbox into that column's ColumnVisible.
Imports System.ComponentModel

Public Class fTableColumnVisibility
    Inherits ZENLELIX.ZenvoTia.fFormBase

    ''' <summary>
    ''' Supplied by the caller. OK writes ColumnVisible on its items, and Cancel writes nothing to
    ''' it.
    ''' </summary>
    Private m_Columns As cColumnCollection

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Center Form
        CenterForm(False, False)

        InitializeForm()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        For myRow As Integer = 0 To datGrid.Rows.Count - 1
            ' Each row is matched back to its column by the name shown in the grid, so names must
            ' work as keys in the collection.
            m_Columns(CStr(datGrid(datGrid.Columns("txtColumnName").Index, myRow).Value)).ColumnVisible = CBool(datGrid(datGrid.Columns("chkVisible").Index, myRow).Value)
        Next

        DoFormOK()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        DoFormCancelled()
    End Sub

    Private Sub InitializeForm()
        InitializeDatGrid()
        FillDatGrid()

    End Sub

    Private Sub InitializeDatGrid()
        With datGrid
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowDrop = False

            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText

            'Set column width
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ' These weights only take effect once Fill mode is switched on below. With 150 and 50,
            ' the name column gets three quarters of the grid width.
            .Columns("txtColumnName").FillWeight = 150
            .Columns("chkVisible").FillWeight = 50

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With

        For myColumn As Integer = 0 To datGrid.Columns.Count - 1
            With datGrid.Columns(myColumn)
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable

                ' Only the name column is read-only and painted in the form's background colour,
                ' leaving the checkbox as the only editable cell.
                If myColumn = datGrid.Columns("txtColumnName").Index Then
                    .ReadOnly = True
                    .DefaultCellStyle.BackColor = Me.BackColor
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End If

            End With
        Next

    End Sub

    Private Sub FillDatGrid(Optional ByVal AddNewLastRow As Boolean = False, Optional ByVal ModifyThisRow As Integer = -1)
        Dim myColumn As cColumn

        ' Rows are added in display order. For each index from 0 upward, the collection is scanned
        ' for the column with that ColumnDisplayIndex. An index with no match adds no row, and
        ' only the first match is added for a duplicate.
        For index As Integer = 0 To m_Columns.Count - 1
            For Each myColumn In m_Columns
                If myColumn.ColumnDisplayIndex = index Then
                    datGrid.Rows.Add(myColumn.Name, myColumn.ColumnVisible)
                    Exit For
                End If
            Next
        Next

    End Sub

    Private Sub cmdCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click
        For index As Integer = 0 To datGrid.Rows.Count - 1
            datGrid(datGrid.Columns("chkVisible").Index, index).Value = True
        Next
    End Sub

    Private Sub cmdUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUncheckAll.Click
        For index As Integer = 0 To datGrid.Rows.Count - 1
            datGrid(datGrid.Columns("chkVisible").Index, index).Value = False
        Next
    End Sub
    Private Sub cmdCheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckSelected.Click
        ' Works per selected cell, so selecting either cell of a row marks that row. A row with
        ' both cells selected is simply set twice.
        For index As Integer = 0 To datGrid.SelectedCells.Count - 1
            datGrid(datGrid.Columns("chkVisible").Index, datGrid.SelectedCells(index).RowIndex).Value = True
        Next
    End Sub

    Private Sub cmdUncheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUncheckSelected.Click
        For index As Integer = 0 To datGrid.SelectedCells.Count - 1
            datGrid(datGrid.Columns("chkVisible").Index, datGrid.SelectedCells(index).RowIndex).Value = False
        Next
    End Sub

    ''' <summary>
    ''' Must be called before the form is shown, since Load fills the grid from this collection.
    ''' </summary>
    Public Sub SetInitializingData(ByVal columns As cColumnCollection)
        m_Columns = columns
    End Sub
End Class
