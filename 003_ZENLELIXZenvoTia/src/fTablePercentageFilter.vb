''' <summary>
''' Edits a table's percentage filter in a property grid. The constructor stores the table and
''' passes its model to the base form. InitializeForm checks that a table is set, sizes and titles
''' the form, builds the toolbar and binds the table's filter object to the grid. SetToolStrip adds
''' a collapse/expand drop-down to the base toolbar. PropertyValueChanged sends each grid edit to
''' the filter object.
''' </summary>
Public Class fTablePercentageFilter
    Inherits fPropGridBase

    ''' <summary>
    ''' The table whose PercentageFilter is shown; it is assigned only after MyBase.New has
    ''' returned.
    ''' </summary>
    Private m_Table As cTable

    Sub New(table As cTable)

        MyBase.New(table.Model)

        m_Table = table

    End Sub

    Protected Overrides Sub InitializeForm()
        ' Fails early when no table has been assigned, because every later step reads m_Table.
        If m_Table Is Nothing Then Throw New cException(cException.eType.General, "m_Table was not specified")

        Text = cI18N.GT("Percentage Filter Data", "fTablePercentageFilter")
        ' The undo text reuses the translated window title.
        m_UndoText = Text

        Height = 320
        Width = 450

        chkExpand.Visible = False
        SetToolStrip()

        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid1, 60)

        ' A filter type of None is replaced with TopPercent on the table's own filter object, so
        ' the grid opens on a real filter type.
        If m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None Then
            m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.TopPercent
        End If
        ' The filter is given its table before its grid attributes are set and before it becomes
        ' the grid's selected object.
        m_Table.PercentageFilter.SetTable(m_Table)
        m_Table.PercentageFilter.SetAttributesForPropertyGrid("")
        PropertyGrid1.SelectedObject = m_Table.PercentageFilter


    End Sub

    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()

        cmdCollapseExpand = New System.Windows.Forms.ToolStripDropDownButton()
        cmdCollapseExpand.Name = "cmdCollapseExpand"
        cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
        cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fTablePercentageFilter")
        cmdCollapseExpand.DropDownItems.Add(m_CollapseAll)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandToDefaults)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandAll)

        ' Hides the image column of the drop-down, so the three menu items show as text only.
        DirectCast(cmdCollapseExpand.DropDown, System.Windows.Forms.ToolStripDropDownMenu).ShowImageMargin = False

        m_PropertyGridToolStrip.Items.Add(cmdCollapseExpand)

        ' Runs after the drop-down has been added, so the new button's image is covered too.
        xUtilities.SetToolStripImageTransparentColorToWhite(m_PropertyGridToolStrip)

    End Sub

    ''' <summary>
    ''' Grid edits are handled by the filter object, not by the form.
    ''' </summary>
    Protected Overrides Sub PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs)
        m_Table.PercentageFilter.PropertyValueChanged(s, e)
    End Sub

End Class
