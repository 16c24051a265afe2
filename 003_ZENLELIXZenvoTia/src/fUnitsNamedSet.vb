' Manages named display unit sets in a sorted list box. The user can make a named set current,
' save the current set under a new or existing name, delete or rename a named set, and clear the
' selection. Each change to the model is preceded by an undo entry in UndoGroup, and OK or Cancel
' later settles those entries through CheckUndoForOK or CheckUndoForCancel. Because the list is
' sorted, list positions do not match collection positions, so every handler finds the set by its
' displayed name.
Partial Public Class fUnitsNamedSet

    ''' <summary>
    ''' Tool strip buttons, assigned when Me_Load creates them.
    ''' </summary>
    Private cmdOpen As cZenleLixToolStripButton
    Private cmdSave As cZenleLixToolStripButton
    Private cmdDelete As cZenleLixToolStripButton
    Private cmdRename As cZenleLixToolStripButton
    Private cmdDeselect As cZenleLixToolStripButton
    Private cmdOK As cZenleLixToolStripButton
    Private cmdCancel As cZenleLixToolStripButton

    Public Sub New(model As cModel)
        MyBase.New(model)
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Me_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Form Initialization
        CenterForm(False, False)

        'Assure that Help is connected to the External Help file and not the Internal Help
        Me.SetHelpExternal()

        Me.Text = cI18N.GT("Named Units Sets", "fUnitsNamedSet")
        m_UndoText = Text

        ' Sorting keeps names alphabetical, so items added by Save and Rename land in order rather
        ' than at the end.
        ListBox1.Sorted = True

        AddZenleLixToolStripTextButton("cmdOpen", cI18N.GT("Open", "fUnitsNamedSet"), cI18N.GT("Make the selected named units set the current display units set", "fUnitsNamedSet"), AddressOf cmdOpen_Click, ToolStrip1, cmdOpen)
        AddZenleLixToolStripTextButton("cmdSave", cI18N.GT("Save", "fUnitsNamedSet"), cI18N.GT("Save the current display units set", "fUnitsNamedSet"), AddressOf cmdSave_Click, ToolStrip1, cmdSave)
        AddZenleLixToolStripTextButton("cmdDelete", cI18N.GT("Delete", "fUnitsNamedSet"), cI18N.GT("Delete the selected named units set", "fUnitsNamedSet"), AddressOf cmdDelete_Click, ToolStrip1, cmdDelete)
        AddZenleLixToolStripTextButton("cmdRename", cI18N.GT("Rename", "fUnitsNamedSet"), cI18N.GT("Rename the selected named units set", "fUnitsNamedSet"), AddressOf cmdRename_Click, ToolStrip1, cmdRename)
        AddZenleLixToolStripTextButton("cmdDeselect", cI18N.GT("Deselect", "fUnitsNamedSet"), cI18N.GT("Deselect the selected named units set", "fUnitsNamedSet"), AddressOf cmdDeselect_Click, ToolStrip2, cmdDeselect)
        AddZenleLixToolStripOKandCancelButtons(ToolStrip2, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)

        'Fill the List Boxes
        For Each displayUnitSet As cDisplayUnitSet In Model.DisplayUnitSets
            ' Sets whose Alive flag is False are not listed.
            If displayUnitSet.Alive Then ListBox1.Items.Add(displayUnitSet.Name)
        Next

        ' Runs after the buttons are created, because the SelectedIndexChanged handler calls
        ' SetButtons, which uses them.
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0

        SetButtons()
    End Sub


    Private Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        ' Flags the model as changed before the undo entries are checked and the form closes.
        OtherModelChanged = True
        CheckUndoForOK()
        DoFormOK()
    End Sub

    Private Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        CheckUndoForCancel()
        DoFormCancelled()
    End Sub

    Private Sub cmdOpen_Click(eventSender As System.Object, eventArgs As System.EventArgs)

        If ListBox1.SelectedIndex >= 0 Then
            Dim Index As Integer = Model.DisplayUnitSets.GetIndex(CStr(ListBox1.SelectedItem))
            ' Same steps as opening in fNamedSetUnits: an undo record, a new instance built from
            ' the named set, a link to the model, then a refresh of the parent fUnitsSet grid if
            ' there is one.
            UndoGroup.Add(New cUndoAboutToModify(Model.CurrentDisplayUnitSet))
            Model.CurrentDisplayUnitSet = New cDisplayUnitSet(Model.DisplayUnitSets(Index))
            Model.CurrentDisplayUnitSet.Container = Model
            Model.CurrentDisplayUnitSet.SetListContainers()
            Dim f As fUnitsSet = TryCast(Me.Parent, fUnitsSet)
            If f IsNot Nothing Then f.FillDataGrid()
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strName As String
        Dim s As New System.Text.StringBuilder()
        Dim Index As Integer

        s.Append(cI18N.GT("Enter a name to use for the saved named units set.", "fUnitsNamedSet") & vbLf & vbLf)
        s.Append(cI18N.GT("If you enter a unique name then a new named set is saved.", "fUnitsNamedSet") & Space(1))
        s.Append(cI18N.GT("If you enter an existing name then the existing named set is overwritten.", "fUnitsNamedSet") & vbLf & vbLf)
        s.Append(cI18N.GT("If you enter a blank name or cancel this form, the save is not done.", "fUnitsNamedSet"))
        If ListBox1.SelectedIndex >= 0 Then
            strName = CStr(ListBox1.SelectedItem)
        Else
            ' With nothing selected, the prompt starts from the collection's default name;
            ' otherwise it starts from the selected name, so pressing OK overwrites that set.
            strName = Model.DisplayUnitSets.GetDefaultName()
        End If
        strName = InputBox(s.ToString(), xProject.ProgramName, strName)

        ' InputBox returns an empty string on Cancel, so cancelling and entering only spaces both
        ' end the save here.
        If Trim(strName) = vbNullString Then Exit Sub

        Dim NamedSet As New cDisplayUnitSet(Model.CurrentDisplayUnitSet)

        NamedSet.Name = strName
        ' An existing name replaces that entry in place after it is recorded for undo; the list
        ' already shows that name, so it is not added again. A new name is passed with the set to
        ' cUndoAdd and added to the list.
        If Model.DisplayUnitSets.IsDuplicateName(strName, True) Then
            Index = Model.DisplayUnitSets.GetIndex(strName)
            UndoGroup.Add(New cUndoAboutToModify(Model.DisplayUnitSets, Index))
            Model.DisplayUnitSets(Index) = NamedSet
        Else
            UndoGroup.Add(New cUndoAdd(Model.DisplayUnitSets, NamedSet, Index))
            ListBox1.Items.Add(strName)
        End If
        ' Clears any previous selection and selects the saved name at its sorted position.
        ListBox1.SelectedItems.Clear()
        ListBox1.SelectedItems.Add(strName)
        ListBox1.SelectedIndex = ListBox1.FindStringExact(strName)

        SetButtons()
    End Sub


    Private Sub cmdDelete_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        If ListBox1.SelectedIndex >= 0 Then
            Dim Index As Integer = Model.DisplayUnitSets.GetIndex(CStr(ListBox1.SelectedItem))
            UndoGroup.Add(New cUndoKill(Model.DisplayUnitSets, Index))
            Dim Position As Integer = ListBox1.SelectedIndex
            ListBox1.Items.RemoveAt(Position)
            ' Keeps the selection at the same position when an item remains there, otherwise moves
            ' it to the last item. For example, deleting position 2 of 3 items leaves 2 items and
            ' selects position 1. An emptied list leaves nothing selected.
            If ListBox1.Items.Count - 1 >= Position Then
                ListBox1.SelectedIndex = Position
            ElseIf ListBox1.Items.Count > 0 Then
                ListBox1.SelectedIndex = ListBox1.Items.Count - 1
            End If
            SetButtons()
        End If
    End Sub

    Private Sub cmdRename_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        Dim strName As String
        Dim OldName As String
        Dim s As New System.Text.StringBuilder()
        Dim Index As Integer

        s.Append(cI18N.GT("Enter a new, unique name for the selected named units set.", "fUnitsNamedSet"))

        OldName = CStr(ListBox1.SelectedItem)
        strName = InputBox(s.ToString(), xProject.ProgramName, OldName)

        If Trim(strName) = vbNullString Then Exit Sub

        Index = Model.DisplayUnitSets.GetIndex(OldName)

        If Model.DisplayUnitSets.IsDuplicateName(strName, Index, True) Then
            cPgmMsgBox.Display(cI18N.GT("Duplicate Name", "fUnitsNamedSet") & ":" & Space(2) & strName, MsgBoxStyle.Exclamation, "", False)
        Else
            ' Nothing is recorded when the new name equals the current name as StrComp compares
            ' it, so an unchanged rename adds no undo entry.
            If StrComp(strName, Model.DisplayUnitSets(Index).Name) <> 0 Then
                UndoGroup.Add(New cUndoAboutToModify(Model.DisplayUnitSets, Index))
                Model.DisplayUnitSets(Index).Name = strName
                ' The item is removed and re-added so that the sorted list places the new name
                ' correctly before it is selected again.
                ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
                ListBox1.Items.Add(strName)
                ListBox1.SelectedIndex = ListBox1.FindStringExact(strName)
            End If
        End If
    End Sub

    Private Sub cmdDeselect_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        ListBox1.SelectedIndices.Clear()
        SetButtons()
    End Sub

    Private Sub SetButtons()
        ' Each selection-dependent button follows whether an item is selected; Save is not changed
        ' here, so it stays usable without a selection.
        cmdOpen.Enabled = ListBox1.SelectedIndex >= 0
        cmdDelete.Enabled = ListBox1.SelectedIndex >= 0
        cmdRename.Enabled = ListBox1.SelectedIndex >= 0
        cmdDeselect.Enabled = ListBox1.SelectedIndex >= 0
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        SetButtons()
    End Sub

End Class
