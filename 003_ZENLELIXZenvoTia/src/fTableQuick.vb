' Shows a DataTable read-only in a grid with record navigation, and adds toolbar buttons that
' export the same table to Excel or Access. The table passed to the constructor is kept in
' m_TableData, checked when the form loads, and bound through BindingSource1, which both the grid
' and the navigator share. The export handlers read that same field, so they always export the
' table being shown.
Option Explicit On
Option Strict On
Option Infer On

Public Class fTableQuick
    Inherits fFormBase

    ''' <summary>
    ''' Set only by the constructor; Load throws if it is still Nothing.
    ''' </summary>
    Private m_TableData As DataTable = Nothing

    Public Sub New(ByVal model As cModel, ByVal tableData As DataTable)
        MyBase.New(model)

        ' This call is required by the designer.
        InitializeComponent()

        m_TableData = tableData

    End Sub

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The check runs at Load rather than in the constructor, so a Nothing table fails when the
        ' form is shown, not when it is created.
        If m_TableData Is Nothing Then Throw New cException(cException.eType.General, "m_TableData can not be Nothing")

        CenterForm(False, False)

        Text = m_TableData.TableName

        With BindingNavigator1
            .DeleteItem.Visible = False
            .AddNewItem.Visible = False
            .GripStyle = ToolStripGripStyle.Hidden
            .BindingSource = BindingSource1
        End With

        With DataGridView1
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True ' user cannot change underlying data
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .DataSource = BindingSource1
        End With

        With BindingSource1
            ' The data source is set last, after both the navigator and the grid point at
            ' BindingSource1, so they share one current-row position over the same rows.
            .DataSource = m_TableData
        End With

        ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        ToolStrip1.ShowItemToolTips = True

        excelButton = New System.Windows.Forms.ToolStripButton(My.Resources.msFileExportXLS20)
        excelButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        excelButton.ToolTipText = "Export to Microsoft Excel"
        ToolStrip1.Items.Add(excelButton)
        ' AddressOf binds to the overridable method, so a derived form's override runs on click.
        AddHandler excelButton.Click, AddressOf ToExcel

        accessButton = New System.Windows.Forms.ToolStripButton(My.Resources.msFileExportMDB20)
        accessButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        accessButton.ToolTipText = "Export to Microsoft Access"
        ToolStrip1.Items.Add(accessButton)
        AddHandler accessButton.Click, AddressOf ToAccess

    End Sub

    Protected Overridable Sub ToExcel(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim xl As Object = Nothing
        Data.Utilities.ExportDataTableToExcel(m_TableData, xl, Nothing)
        Data.Utilities.ShowExcelAndCleanup(xl)

    End Sub

    Protected Overridable Sub ToAccess(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim accessFilename As String = Data.Utilities.GetAccessDatabaseFilename()

        ' A Nothing or all-blank name skips both the export and the display.
        If Not accessFilename Is Nothing AndAlso accessFilename.Trim() <> "" Then

            Data.Utilities.ExportDataTableToAccess(m_TableData, accessFilename)
            ' The table is opened by its TableName, the same name used as the form caption.
            Data.Utilities.ShowAccessDatabase(accessFilename, m_TableData.TableName)

        End If

    End Sub

    ''' <summary>
    ''' Created in Load rather than by the designer, and kept as fields that reference the added
    ''' toolbar items.
    ''' </summary>
    Private excelButton As System.Windows.Forms.ToolStripButton
    Private accessButton As System.Windows.Forms.ToolStripButton

End Class
