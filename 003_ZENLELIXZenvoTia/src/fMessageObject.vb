''' <summary>Display Object data in a form</summary>
Public Class fMessageObject
    Inherits fPropGridBase

    Private m_Message As cMessage

    ''' <summary>Form Constructor</summary>
    ''' <param name="model">The program model</param>
    ''' <param name="message">The message object we want to display the object of</param>
    Sub New(ByVal model As cModel,
    ByVal message As cMessage)
        MyBase.New(model)

        ' Not checked here. InitializeForm throws if the message is Nothing.
        Me.m_Message = message

    End Sub
    ''' <summary>Sets the form up with controls and variables</summary>
    Protected Overrides Sub InitializeForm()

        If Me.m_Message Is Nothing Then Throw (New cException(cException.eType.Unknown, "m_Message was not specified"))
        Me.Text = "Object Data"
        Me.m_UndoText = Me.Text

        ' The grid edits the message's ItemObject, not the message itself. Edits are forwarded
        ' through PropertyValueChanged below.
        Me.PropertyGrid1.SelectedObject = m_Message.ItemObject

        '  set the form's size
        Me.Height = 450
        Me.Width = 300

        SetToolStrip()
    End Sub

    ''' <summary>Override the CollapseExpand command to have only dropdown</summary>
    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()
        ' Built after MyBase.SetToolStrip, so cmdCollapseExpand holds this drop-down with the
        ' three shared menu items.
        cmdCollapseExpand = New System.Windows.Forms.ToolStripDropDownButton
        cmdCollapseExpand.Name = "cmdCollapseExpand"
        cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
        cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fMessageObject")
        cmdCollapseExpand.DropDownItems.Add(m_CollapseAll)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandToDefaults)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandAll)
        CType(cmdCollapseExpand.DropDown, System.Windows.Forms.ToolStripDropDownMenu).ShowImageMargin = False
        m_PropertyGridToolStrip.Items.Add(cmdCollapseExpand)
        xUtilities.SetToolStripImageTransparentColorToWhite(m_PropertyGridToolStrip)
    End Sub
    ''' <summary>Pass the PropertyValueChanged to the cMessage object</summary>
    ''' <param name="s">The PropertyGrid control</param>
    ''' <param name="e"></param>
    Protected Overrides Sub PropertyValueChanged(ByVal s As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        ' Grid edits are passed on so the message object, not the form, reacts to them.
        Me.m_Message.PropertyValueChanged(s, e)
    End Sub

End Class
