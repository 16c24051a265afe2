' Runs a two-list picker in which the caller fills FullList, optionally SelectedList and SortType,
' and the user moves strings between ListBox1 (available) and ListBox2 (selected). Load checks
' FullList, arranges the buttons for modal or modeless use and calls FillListBoxes. Add and Remove
' move the selected items across and disable both buttons until the next click. Apply, and OK
' through it, clears SelectedList and refills it from ListBox2.
Imports System.ComponentModel

Public Class fSelectFromAdjacentListBoxesOldStyle
    Inherits fFormBase

    ''' <summary>
    ''' Must be set and non-empty before the form loads, or Load throws.
    ''' </summary>
    Public FullList As List(Of String)
    ''' <summary>
    ''' Apply clears and refills this same list object, so a caller holding the reference sees the
    ''' result. Load creates an empty list when it is Nothing.
    ''' </summary>
    Public SelectedList As List(Of String)
    ''' <summary>
    ''' When True, SetButtonsEnabled returns at once, so Add and Remove stay as DisableButtons left
    ''' them: disabled.
    ''' </summary>
    Public ShowAddAndRemoveDisabledAlways As Boolean = False
    Public SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None

    Public Sub New()
        MyBase.New(xApplication.ObjectModel)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    'New that will pass down a model
    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overridable Sub Me_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub Me_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load


        'If we are modal, then hide the Apply button
        If Me.Modal = True Then
            Me.cmdApply.Visible = False
        Else
            Me.cmdCancel.Text = "Close"
            Me.cmdCancel.Left = (Me.GroupBox1.Width - Me.cmdCancel.Width) / 2
            Me.cmdOK.Left = Me.cmdCancel.Left - CInt(80 * dpiScaleX)
            Me.cmdApply.Left = Me.cmdCancel.Left + CInt(80 * dpiScaleX)
        End If

        ' Skipped in the designer, where FullList is never set.
        If Not Me.DesignMode Then
            If FullList Is Nothing Then Throw New cException(cException.eType.Internal, "Available list is not defined")
            If FullList.Count = 0 Then Throw New cException(cException.eType.None, "Available list is empty")
        End If
        Me.CenterForm(True, False)

        If SelectedList Is Nothing Then SelectedList = New List(Of String)

        Me.ListBox1.SelectionMode = SelectionMode.MultiExtended
        Me.ListBox2.SelectionMode = SelectionMode.MultiExtended

        ' ControlSortBoolean uses the ListBox's own sorting. SubSortListBoxLabels leaves Sorted
        ' off and instead calls SortListBoxLabels after each fill or move.
        Select Case SortType
            Case cComboBoxEditor.eSortType.None
                Me.ListBox1.Sorted = False
                Me.ListBox2.Sorted = False
            Case cComboBoxEditor.eSortType.ControlSortBoolean
                Me.ListBox1.Sorted = True
                Me.ListBox2.Sorted = True
            Case cComboBoxEditor.eSortType.SubSortListBoxLabels
                Me.ListBox1.Sorted = False
                Me.ListBox2.Sorted = False
        End Select

        Me.FillListBoxes()
        Me.Visible = True
    End Sub

    Protected Overridable Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Runs Apply first so SelectedList is up to date before DoFormOK.
        Me.cmdApply_Click(Nothing, Nothing)
        Me.DoFormOK()
    End Sub

    Protected Overridable Sub cmdApply_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdApply.Click

        Me.SelectedList.Clear()
        Dim item As Object
        For Each item In Me.ListBox2.Items
            Me.SelectedList.Add(item)
        Next

    End Sub

    Protected Overridable Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdCancel.Click

        Me.DoFormCancelled()

    End Sub

    Private Sub cmdAdd_Click(sender As System.Object, e As System.EventArgs) Handles cmdAdd.Click

        Dim item As Object
        ' Moved items are gathered first and removed after the loop, because removing them from
        ' ListBox1 while enumerating its SelectedItems would change that collection mid-loop.
        Dim newItems As New List(Of Object)
        For Each item In ListBox1.SelectedItems
            ListBox2.Items.Add(item)
            newItems.Add(item)
        Next
        If SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then Call fFormBaseZero.SortListBoxLabels(Me.ListBox2)
        For Each item In newItems
            ListBox1.Items.Remove(item)
        Next
        If SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then Call fFormBaseZero.SortListBoxLabels(Me.ListBox1)
        ' Moved items leave no selection behind, so both buttons are disabled until the next
        ' click.
        DisableButtons()

    End Sub

    Private Sub cmdRemove_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemove.Click

        Dim item As Object
        Dim newItems As New List(Of Object)
        For Each item In ListBox2.SelectedItems
            ListBox1.Items.Add(item)
            newItems.Add(item)
        Next
        If SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then Call fFormBaseZero.SortListBoxLabels(Me.ListBox1)
        For Each item In newItems
            ListBox2.Items.Remove(item)
        Next
        If SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then Call fFormBaseZero.SortListBoxLabels(Me.ListBox1)
        DisableButtons()

    End Sub

    Private Sub ListBox1_Click(sender As System.Object, e As System.EventArgs) Handles ListBox1.Click
        ' Clearing the other box's selection means only one move direction can be enabled at a
        ' time.
        Me.ListBox2.SelectedItems.Clear()
        SetButtonsEnabled()
    End Sub

    Private Sub ListBox2_Click(sender As System.Object, e As System.EventArgs) Handles ListBox2.Click
        Me.ListBox1.SelectedItems.Clear()
        SetButtonsEnabled()
    End Sub

    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick

        ' IndexFromPoint returns -1 when the point is not over an item, so a double-click on empty
        ' space moves nothing. Otherwise the clicked item becomes the only selection and is moved.
        Dim iIndex As Integer = ListBox1.IndexFromPoint(e.X, e.Y)
        If iIndex >= 0 Then
            Me.ListBox1.SelectedItems.Clear()
            Me.ListBox1.SelectedIndex = iIndex
            cmdAdd_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub ListBox2_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDoubleClick

        Dim iIndex As Integer = Me.ListBox2.IndexFromPoint(e.X, e.Y)
        If iIndex >= 0 Then
            Me.ListBox2.SelectedItems.Clear()
            Me.ListBox2.SelectedIndex = iIndex
            cmdRemove_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub SetButtonsEnabled()
        If Me.ShowAddAndRemoveDisabledAlways = True Then Exit Sub
        Me.cmdAdd.Enabled = Me.ListBox1.SelectedItems.Count > 0
        Me.cmdRemove.Enabled = Me.ListBox2.SelectedItems.Count > 0
    End Sub

    Private Sub DisableButtons()
        Me.cmdAdd.Enabled = False
        Me.cmdRemove.Enabled = False
    End Sub

    Public Sub DisableCmdOK()
        Me.cmdOK.Enabled = False
    End Sub
    ''' <summary>
    ''' Puts every FullList entry in ListBox1, then moves each SelectedList entry across. A selected
    ''' string missing from FullList is still added to ListBox2, since Remove on an absent item does
    ''' nothing. When FullList holds a duplicate, Remove takes out only the first occurrence.
    ''' </summary>
    Protected Sub FillListBoxes()

        Dim txt As String
        Me.ListBox1.Items.Clear()
        If Not Me.DesignMode Then
            For Each txt In Me.FullList
                Me.ListBox1.Items.Add(txt)
            Next
        End If
        Me.ListBox2.Items.Clear()
        For Each txt In Me.SelectedList
            Me.ListBox1.Items.Remove(txt)
            Me.ListBox2.Items.Add(txt)
        Next
        If SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            Call fFormBaseZero.SortListBoxLabels(Me.ListBox1)
            Call fFormBaseZero.SortListBoxLabels(Me.ListBox2)
        End If
        Me.DisableButtons()

    End Sub

End Class
