' Provides a shared dialog for managing named sets: a sorted list of the live members of an
' INamedCollection, with toolbar buttons to open, save, delete, rename and deselect them, plus OK
' and Cancel. Subclasses supply the texts, the open action and the set to save. Because the list
' is sorted, a list position need not match a collection position, so each action maps the
' selected name back through GetIndex. Each change to the collection is first recorded in
' UndoGroup, and OK or Cancel then goes through CheckUndoForOK or CheckUndoForCancel, while
' SetButtons keeps the buttons in step with the selection.
Imports System.Text

Public MustInherit Class fNamedSet
    Inherits fFormBase

    ''' <summary>
    ''' Subclasses supply every user-visible text plus the open and save behaviour; the toolbar,
    ''' list and undo logic here is shared.
    ''' </summary>
    Protected MustOverride Function GetOpenToolTip() As String
    Protected MustOverride Function GetSaveToolTip() As String
    Protected MustOverride Function GetDeleteToolTip() As String
    Protected MustOverride Function GetRenameToolTip() As String
    Protected MustOverride Function GetDeselectToolTip() As String

    Protected MustOverride Function GetFormText() As String
    Protected MustOverride Sub DoSomethingForOpen(ByVal index As Int32)
    Protected MustOverride Function GetSavePrompt() As String
    Protected MustOverride Function GetNamedSetForSave() As cModelNamed
    Protected MustOverride Function GetRenamePrompt() As String

    Protected m_NamedCollection As INamedCollection

    ''''For Load
    Private WithEvents cmdOpen As ToolStripButton
    Private WithEvents cmdSave As ToolStripButton
    Private separator1 As ToolStripSeparator
    Private WithEvents cmdDelete As ToolStripButton
    Private WithEvents cmdRename As ToolStripButton
    Private separator2 As ToolStripSeparator
    Private WithEvents cmdDeselect As ToolStripButton

    Private cmdOK, cmdCancel As cZenleLixToolStripButton

    ''' <summary>
    ''' The collection passed in is the one whose live members are listed and edited for the form's
    ''' lifetime.
    ''' </summary>
    Public Sub New(ByVal namedCollection As INamedCollection)

        ' This call is required by the designer.
        MyBase.New(namedCollection.Model)
        InitializeComponent()

        m_NamedCollection = namedCollection
        If m_NamedCollection Is Nothing Then
            Throw New cException(cException.eType.Program, "m_NamedCollection can not be Nothing")
        End If

    End Sub

    Private Sub Me_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.ToolStrip1.Visible = True


        ' The toolbar buttons are built in code on Load, so the subclass overrides that supply
        ' tooltips and title are first called here.
        Me.cmdOpen = New ToolStripButton()
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Image = My.Resources.tsOpen16
        Me.cmdOpen.ToolTipText = GetOpenToolTip()
        Me.ToolStrip1.Items.Add(Me.cmdOpen)

        Me.cmdSave = New ToolStripButton
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Image = My.Resources.tsSaveAs16
        Me.cmdSave.ToolTipText = GetSaveToolTip()
        Me.ToolStrip1.Items.Add(Me.cmdSave)

        Me.separator1 = New ToolStripSeparator()
        Me.ToolStrip1.Items.Add(Me.separator1)

        Me.cmdDelete = New ToolStripButton()
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Image = My.Resources.tsDelete16
        Me.cmdDelete.ToolTipText = GetDeleteToolTip()
        Me.ToolStrip1.Items.Add(Me.cmdDelete)

        Me.cmdRename = New ToolStripButton()
        Me.cmdRename.Name = "cmdRename"
        Me.cmdRename.Image = My.Resources.tsSaveAs16
        Me.cmdRename.ToolTipText = GetRenameToolTip()
        Me.ToolStrip1.Items.Add(Me.cmdRename)

        Me.separator2 = New ToolStripSeparator()
        Me.ToolStrip1.Items.Add(Me.separator2)

        Me.cmdDeselect = New ToolStripButton()
        Me.cmdDeselect.Name = "cmdDeselect"
        Me.cmdDeselect.Image = My.Resources.tsDeselect
        Me.cmdDeselect.ToolTipText = GetDeselectToolTip()
        Me.ToolStrip1.Items.Add(Me.cmdDeselect)

        xUtilities.SetToolStripImageTransparentColorToWhite(Me.ToolStrip1)

        Me.AddZenleLixToolStripOKandCancelButtons(Me.ToolStrip2, AddressOf Me.cmdOK_Click, AddressOf Me.cmdCancel_Click, Me.cmdOK, Me.cmdCancel)

        Me.CenterForm(False, False)

        Me.Text = GetFormText()
        Me.m_UndoText = Me.Text

        ' Sorting makes the list order independent of the collection order, which is why every
        ' lookup goes by name.
        Me.ListBox1.Sorted = True
        Dim nmAss As cModelNamed
        ' Only live members are listed; the first one is then selected so the buttons start
        ' enabled whenever any exist.
        For Each nmAss In Me.m_NamedCollection
            If nmAss.Alive Then
                Me.ListBox1.Items.Add(nmAss.Name)
            End If
        Next
        If Me.ListBox1.Items.Count > 0 Then Me.ListBox1.SelectedIndex = 0

        SetButtons()

    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ' The changed flag is set on every OK, whether or not any edit was made.
        xGlobal.OtherModelChanged = True
        Me.CheckUndoForOK()
        Me.DoFormOK()

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.CheckUndoForCancel()
        Me.DoFormCancelled()
    End Sub


    Private Sub cmdOpen_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOpen.Click

        If Me.ListBox1.SelectedIndex >= 0 Then
            ' The sorted list position is mapped back to the collection index through the selected
            ' name.
            Dim nmAss As Int32 = Me.m_NamedCollection.GetIndex(CStr(Me.ListBox1.SelectedItem))
            DoSomethingForOpen(nmAss)
        End If

    End Sub

    Private Sub cmdSave_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim sPrompt, sDefaultName As String
        Dim msg As New StringBuilder

        msg.Append(GetSavePrompt() + vbLf + vbLf)
        msg.Append(cI18N.GT("If you enter a unique name then a new named set is saved.", "fDefineNamed") + Space(1))
        msg.Append(cI18N.GT("If you enter an existing name then the existing named set is overwritten.", "fDefineNamed") + vbLf + vbLf)
        msg.Append(cI18N.GT("If you enter a blank name or cancel this form, the save is not done.", "fDefineNamed"))

        ' The default name is the selected entry, so saving over an existing set is one step; with
        ' nothing selected the collection proposes a name.
        If Me.ListBox1.SelectedIndex >= 0 Then
            sDefaultName = CStr(Me.ListBox1.SelectedItem)
        Else
            sDefaultName = Me.m_NamedCollection.GetDefaultName()
        End If
        sPrompt = InputBox(msg.ToString(), xProject.ProgramName, sDefaultName)
        ' InputBox returns an empty string on Cancel, so a cancelled or blank entry skips the
        ' save; a non-blank name is kept as typed, untrimmed.
        If Trim(sPrompt) <> "" Then
            Dim newNamedSet As cModelNamed = GetNamedSetForSave()
            Dim nmAss As Int32
            newNamedSet.Name = sPrompt
            ' An existing name replaces that entry in place after its prior state is recorded; a
            ' new name is recorded through cUndoAdd and appended to the list.
            If Me.m_NamedCollection.IsDuplicateName(sPrompt, True) Then
                nmAss = Me.m_NamedCollection.GetIndex(sPrompt)
                Me.UndoGroup.Add(New cUndoAboutToModify(CType(Me.m_NamedCollection, IBaseCollection), nmAss))
                Me.m_NamedCollection(nmAss) = newNamedSet
            Else
                Me.UndoGroup.Add(New cUndoAdd(Me.m_NamedCollection, newNamedSet, nmAss))
                Me.ListBox1.Items.Add(sPrompt)
            End If
            ' The old multi-selection is cleared so only the saved name ends up selected, found by
            ' exact match since sorting decides its position.
            Me.ListBox1.SelectedItems.Clear()
            Me.ListBox1.SelectedItems.Add(sPrompt)
            Me.ListBox1.SelectedIndex = Me.ListBox1.FindStringExact(sPrompt)

            SetButtons()
        End If

    End Sub


    Private Sub cmdDelete_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdDelete.Click
        If Me.ListBox1.SelectedIndex >= 0 Then
            ' Selected indices are sorted so removal can run from the highest down.
            Dim SortedItemIndices As New SortedSet(Of Int32)
            Dim sInd As Int32
            Dim nmAss As Int32
            Dim nmAssCount As Int32
            For Each sInd In Me.ListBox1.SelectedIndices
                SortedItemIndices.Add(sInd)
            Next
            ' Removing from the top keeps the lower indices valid. Example: with indices 1 and 3
            ' selected among five items, 3 is removed, then 1, leaving three items; selInd 1 is
            ' still in range, so the item that moved into position 1 is selected.
            For nmAssCount = SortedItemIndices.Count - 1 To 0 Step -1
                ' Each name is mapped to its collection index before it leaves the list, and the
                ' kill is recorded in the undo group.
                nmAss = Me.m_NamedCollection.GetIndex(CStr(Me.ListBox1.Items(SortedItemIndices(nmAssCount))))
                Me.UndoGroup.Add(New cUndoKill(Me.m_NamedCollection, nmAss))
                Dim selInd As Int32 = SortedItemIndices(nmAssCount)
                Me.ListBox1.Items.RemoveAt(selInd)
                ' The new selection is set only after the last, lowest removal; if that position
                ' is past the end, the last remaining item is chosen.
                If nmAssCount = 0 Then
                    If (Me.ListBox1.Items.Count - 1) >= selInd Then
                        Me.ListBox1.SelectedIndex = selInd
                    ElseIf Me.ListBox1.Items.Count > 0 Then
                        Me.ListBox1.SelectedIndex = Me.ListBox1.Items.Count - 1
                    End If
                End If
            Next nmAssCount
            SetButtons()
        End If
    End Sub

    Private Sub cmdRename_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdRename.Click

        Dim nmAssOld As Int32
        Dim sPrompt As String
        Dim sNameOld As String
        Dim msg As New StringBuilder

        msg.Append(GetRenamePrompt())
        ' Rename is enabled only with exactly one selection, so SelectedItem is the single name to
        ' change.
        sNameOld = CStr(Me.ListBox1.SelectedItem)
        sPrompt = InputBox(msg.ToString(), xProject.ProgramName, sNameOld)
        If Trim(sPrompt) = "" Then
            Exit Sub
        End If

        nmAssOld = Me.m_NamedCollection.GetIndex(sNameOld)
        'check for duplicate name
        If Me.m_NamedCollection.IsDuplicateName(sPrompt, nmAssOld, True) Then
            cPgmMsgBox.Display(cI18N.GT("Duplicate Name", "fDefineNamed") + ":" + Space(2) + sPrompt, MsgBoxStyle.Exclamation, "", False)
            Exit Sub
        End If

        ' An unchanged name ends without adding an undo entry.
        If StrComp(sPrompt, Me.m_NamedCollection(nmAssOld).Name) = 0 Then
            Exit Sub
        Else
            ' The prior state is recorded before the name is changed, so the undo group sees the
            ' original.
            Me.UndoGroup.Add(New cUndoAboutToModify(CType(Me.m_NamedCollection, IBaseCollection), nmAssOld))
            Me.m_NamedCollection(nmAssOld).Name = sPrompt

            'Now remove the name from the list and create a new one.
            'This is the easiest way to insure that we get the ordering right.
            Me.ListBox1.Items.RemoveAt(Me.ListBox1.SelectedIndex)
            Me.ListBox1.Items.Add(sPrompt)
            Me.ListBox1.SelectedIndex = Me.ListBox1.FindStringExact(sPrompt)
        End If
    End Sub

    Private Sub cmdDeselect_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdDeselect.Click
        Me.ListBox1.SelectedIndices.Clear()
        SetButtons()
    End Sub

    Private Sub SetButtons()
        ' Open and Rename need exactly one selected entry, while Delete and Deselect work with any
        ' selection.
        Me.cmdOpen.Enabled = ((Me.ListBox1.SelectedIndex >= 0) AndAlso (Me.ListBox1.SelectedIndices.Count = 1))
        Me.cmdDelete.Enabled = (Me.ListBox1.SelectedIndex >= 0)
        Me.cmdRename.Enabled = ((Me.ListBox1.SelectedIndex >= 0) AndAlso (Me.ListBox1.SelectedIndices.Count = 1))
        Me.cmdDeselect.Enabled = (Me.ListBox1.SelectedIndex >= 0)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        SetButtons()
    End Sub
End Class
