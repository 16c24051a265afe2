Public Class fSelectFromAdjacentListBoxes
    Inherits ZENLELIX.ZenvoTia.fFormBase

    Public FullList As List(Of String)
    Public SelectedList As List(Of String)
    Public ShowAddAndRemoveDisabledAlways As Boolean = False
    Public SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None
    Dim cmdOK As cZenleLixToolStripButton ' ToolStrip
    Dim cmdCancel As cZenleLixToolStripButton ' ToolStrip

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New(CType(xApplication.ObjectModel, ZENLELIX.ZenvoTia.cModel))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The OK and Cancel buttons go onto ToolStrip1, which exists only after
        ' InitializeComponent.
        AddZenleLixToolStripOKandCancelButtons(ToolStrip1, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)

    End Sub

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        AddZenleLixToolStripOKandCancelButtons(ToolStrip1, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)

    End Sub
#End Region




    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The checks are skipped in the designer, where no list is supplied. An empty FullList is
        ' rejected, not shown as an empty dialog.
        If Not Me.DesignMode Then
            If FullList Is Nothing Then
                Throw New cException(cException.eType.Failure, "Available list is not defined")
            End If
            If FullList.Count = 0 Then
                Throw New cException(cException.eType.Invalid, "Available list is empty")
            End If
        End If

        CenterForm(False, False)

        Dim sFoo As String
        Dim sFoo2 As String

        ' This guarantees a list for the OK handler to clear and refill.
        If SelectedList Is Nothing Then
            SelectedList = New List(Of String)
        End If

        ListBox1.SelectionMode = SelectionMode.MultiExtended
        ListBox2.SelectionMode = SelectionMode.MultiExtended

        ' SubSortListBoxLabels keeps Sorted off, so the control's own ordering cannot override
        ' SortListBoxLabels. Any other value keeps the designer default.
        Select Case Me.SortType
            Case cComboBoxEditor.eSortType.None
                ListBox1.Sorted = False
                ListBox2.Sorted = False
            Case cComboBoxEditor.eSortType.ControlSortBoolean
                ListBox1.Sorted = True
                ListBox2.Sorted = True
            Case cComboBoxEditor.eSortType.SubSortListBoxLabels
                ListBox1.Sorted = False
                ListBox2.Sorted = False
        End Select


        ' add the full list to the available item listbox
        ListBox1.Items.Clear()
        If Not Me.DesignMode Then
            For Each sFoo In Me.FullList
                ListBox1.Items.Add(CType(sFoo, Object))
            Next
        End If

        ' add the selected list to the selected items listbox
        ListBox2.Items.Clear()
        ' Items.Remove does nothing when the string is not in the available list, so a selected
        ' entry missing from FullList still appears on the right. For duplicates, only the first
        ' match is removed.
        For Each sFoo2 In Me.SelectedList
            ' set the available listbox
            ListBox1.Items.Remove(CType(sFoo2, Object))


            ' set the selected listbox
            ListBox2.Items.Add(CType(sFoo2, Object))

        Next

        ' resort the subsorted items if nessesary.
        If Me.SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            fFormBaseZero.SortListBoxLabels(ListBox1)
            fFormBaseZero.SortListBoxLabels(ListBox2)
        End If

        ' Nothing is selected after loading, so both arrows start disabled.
        DisableButtons()

    End Sub


    Protected Overridable Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

        ' hoses the selected list, then recreates it
        Me.SelectedList.Clear()

        Dim o As Object
        ' move the selected items list to the selectedlist
        For Each o In ListBox2.Items
            ' Every item came from FullList or SelectedList, so each one is a string.
            Me.SelectedList.Add(CStr(o))
        Next

        MyBase.DoFormOK()

    End Sub

    Protected Overridable Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

        MyBase.DoFormCancelled()

    End Sub


    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim o As Object
        Dim oList As New List(Of Object)

        ' Add the items in the available listbox
        ' to the selected list box
        For Each o In ListBox1.SelectedItems
            ListBox2.Items.Add(o)
            oList.Add(o)
        Next


        ' resort the subsorted items if nessesary.
        If Me.SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            fFormBaseZero.SortListBoxLabels(ListBox2)
        End If

        ' Remove the items from the available list box
        For Each o In oList
            ' Removal happens in a second pass over the oList copy, because removing from ListBox1
            ' while enumerating its SelectedItems would change the collection being enumerated.
            ListBox1.Items.Remove(o)
        Next

        ' resort the subsorted items if nessesary.
        If Me.SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            fFormBaseZero.SortListBoxLabels(ListBox1)
        End If

        DisableButtons()

    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click

        Dim o As Object
        Dim oList As New List(Of Object)


        ' Add the items in the selected listbox
        ' to the available list box
        For Each o In ListBox2.SelectedItems
            ListBox1.Items.Add(o)
            oList.Add(o)
        Next

        ' resort the subsorted items if nessesary.
        If Me.SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            fFormBaseZero.SortListBoxLabels(ListBox1)
        End If

        ' Remove the items from the selected list box
        For Each o In oList
            ListBox2.Items.Remove(o)
        Next

        ' resort the subsorted items if nessesary.
        If Me.SortType = cComboBoxEditor.eSortType.SubSortListBoxLabels Then
            fFormBaseZero.SortListBoxLabels(ListBox1)
        End If

        DisableButtons()


    End Sub

    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        ' unselect the other list box items
        ListBox2.SelectedItems.Clear()
        SetButtonsEnabled()
    End Sub

    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        ' unselect the other list box items
        ListBox1.SelectedItems.Clear()
        SetButtonsEnabled()
    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick

        ' serves to move one from the available list to the selected list 
        Dim index As Integer = ListBox1.IndexFromPoint(e.X, e.Y)

        ' IndexFromPoint gives a negative index when the click is below the last item.
        If index < 0 Then
            Exit Sub
        End If
        ' The selection is cleared first so that, under MultiExtended, only the double-clicked row
        ' moves.
        ListBox1.SelectedItems.Clear()
        ListBox1.SelectedIndex = index

        ' add it
        Me.cmdAdd_Click(Nothing, Nothing)


    End Sub

    Private Sub ListBox2_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDoubleClick

        ' serves to move one from the selected list to the available list 
        Dim index As Integer = ListBox2.IndexFromPoint(e.X, e.Y)

        If index < 0 Then
            Exit Sub
        End If
        ListBox2.SelectedItems.Clear()
        ListBox2.SelectedIndex = index

        ' remove it
        Me.cmdRemove_Click(Nothing, Nothing)


    End Sub

    Private Sub SetButtonsEnabled()
        ' When set, the arrows stay disabled after clicks, but double-click still moves items
        ' because it calls the handlers directly.
        If Me.ShowAddAndRemoveDisabledAlways Then
            Return
        End If
        cmdAdd.Enabled = ListBox1.SelectedItems.Count > 0
        cmdRemove.Enabled = ListBox2.SelectedItems.Count > 0
    End Sub

    Private Sub DisableButtons()
        cmdAdd.Enabled = False
        cmdRemove.Enabled = False
    End Sub
    Public Sub DisableCmdOK()
        cmdOK.Enabled = False
    End Sub

End Class
