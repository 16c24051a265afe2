' Declares the designer half of a table display form: disposal of the component container, menu
' items and controls declared WithEvents so handlers can attach to them, and private state about a
' data set, table, filter and sort strings, column menus, undo grouping and editing.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Microsoft.VisualBasic.CompilerServices
Imports ZENLELIX.CStr
Imports ZENLELIX.MainModule


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fTableDisplay
    Inherits ZENLELIX.ZenvoTia.fFormBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form's disposal run even if disposing the component
        ' container throws.
        Try
            ' The container is only released on explicit disposal, and the null check keeps this
            ' from failing when no container was assigned.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The same disposing flag is passed on so fFormBase runs its own cleanup.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private FormLoading As Boolean
    Friend WithEvents FormatApplyConditionalFormat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormatRemoveConditionalFormat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FilterSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FilterApplyPercentageFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FilterRemovePercentageFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditEditingEnabled As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditAddNewRow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditAddCopyOfRow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditDeleteRow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkEdit As System.Windows.Forms.CheckBox
    Friend WithEvents FileSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdCommit As System.Windows.Forms.Button
    Friend WithEvents EditSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditCommitChanges As System.Windows.Forms.ToolStripMenuItem

    Private m_DataSet As cDataSet
    Private m_Table As cTable
    Private FilterString As String
    Private SortString As String
    ''' <summary>
    ''' Both flags are Shared, so a value set by one fTableDisplay instance is seen by every other
    ''' instance, open now or created later.
    ''' </summary>
    Private Shared m_AutoSizeColumns As Boolean
    Private Shared m_RowHeadersVisible As Boolean
    Private m_CurrentRightClickedColumnIndex As Integer
    Private m_CurrentColumnIndexForUnitsMenu As Integer
    Private m_CurrentColumnNameForUnitsMenu As String
    ''' <summary>
    ''' This holds a function rather than a group, so the cUndoGroup is produced only when the
    ''' delegate is invoked.
    ''' </summary>
    Private m_UndoGroupDelegate As System.Func(Of cUndoGroup)
    ''' <summary>
    ''' The list is created with the form, so it starts empty and is never Nothing.
    ''' </summary>
    Private m_AddedIndexList As New System.Collections.Generic.List(Of Integer())
    Private m_PreviousTableName As String
    Private m_LblInfoToolTip As String
    Friend WithEvents cboBox As cComboBox
    Private m_EditOption As eEditOption
End Class
