Public Class fSelect

    'Constructors
    '------------
    Public Sub New()
        'This call Is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal model As cModel)
        ' This call is required by the Windows Form Designer.
        MyBase.New(model)
        InitializeComponent()
    End Sub

    Public DisplayList As New Dictionary(Of String, Integer)
    Public ListBoxMouseDoubleClickActive As Boolean = True
    Public TableDisplayTypeProgramDefined As Type = Nothing
    Private m_ShowAssignSet As Boolean = False

    'Form Level Toolbar Buttons
    Protected cmdOK As cZenleLixToolStripButton
    Protected cmdCancel As cZenleLixToolStripButton

    Private m_ActivatedCount As Integer = 0
    Private Sub Me_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load

        'Dialog boxes need to preserve the last location on the user's screen
        CenterForm(False, False)

        'Configure the form
        If Me.Modal = False Then ToolStrip2.Visible = False

        AddZenleLixToolStripOKandCancelButtons(ToolStrip2, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)
        ' Runs before the list is filled so an override can load DisplayList and choose the
        ' selection.
        InitializeForm()

        'Populate the names
        ListBox1.Items.Clear()

        ' ListBox1 is Sorted, so display order is alphabetical, not dictionary order; values are
        ' looked up by name.
        For Each kvp As KeyValuePair(Of String, Integer) In DisplayList
            ' Use list item
            ListBox1.Items.Add(kvp.Key)
        Next

        'Select item 0 (or whatever was set during the InitializeForm call above
        If ListBox1.Items.Count > 0 Then SetSelectedItem()

    End Sub
    Protected Overridable Sub InitializeForm()

    End Sub
    Protected Overridable Sub SetSelectedItem()
        'Default is to take the first item
        ListBox1.SelectedIndex = 0
    End Sub
    Private Sub Me_Activated(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Activated

        'MOUSING AROUND CAUSES ACTIVATION WHEN MODELESS AND HIGHJACKS THE
        'MOUSE DOWN PROCESSING !!!

        m_ActivatedCount += 1
        ' Wraps long before the Integer limit of 2147483647 so the count cannot overflow; it
        ' resets to 3, not 0, so it stays above 2 and modeless refreshing keeps running.
        If m_ActivatedCount > 2000000000 Then m_ActivatedCount = 3

        'Add method specific calls for the form activation below
        GetList()
        ' The first two activations are skipped because Load has just filled the list; only
        ' modeless forms refill on activation.
        If Me.Modal = False AndAlso m_ActivatedCount > 2 Then

            RefillNames()

            ' Replays the click for whichever visible, enabled ToolStrip1 button lies under the
            ' cursor.
            For Each tsb As System.Windows.Forms.ToolStripItem In ToolStrip1.Items
                If TypeOf tsb Is System.Windows.Forms.ToolStripButton Then
                    Dim tsbutton As System.Windows.Forms.ToolStripButton = DirectCast(tsb, System.Windows.Forms.ToolStripButton)
                    If tsbutton.Visible AndAlso tsbutton.Enabled Then
                        ' Item Bounds are in the ToolStrip's client coordinates, so the screen
                        ' cursor position is converted first.
                        Dim p As System.Drawing.Point = ToolStrip1.PointToClient(System.Windows.Forms.Cursor.Position)
                        If tsbutton.Bounds.Contains(p) Then
                            tsbutton.PerformClick()
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    Protected Overridable Sub cmdOK_Click(eventSender As Object, eventArgs As System.EventArgs)

        'Call the organizing overridable method
        If DoSomethingForOK(eventSender, eventArgs) = True Then
            DoFormOK()
        End If
        ' Runs whether or not OK succeeded.
        ResetUndoGroup()

    End Sub
    ''' <summary>
    ''' With no Return this yields False, so the base OK never calls DoFormOK.
    ''' </summary>
    Protected Overridable Function DoSomethingForOK(eventSender As Object, eventArgs As System.EventArgs) As Boolean


    End Function
    Public Sub cmdCancel_Click(eventSender As Object, eventArgs As EventArgs)
        DoFormCancelled()
    End Sub


    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        If ListBoxMouseDoubleClickActive = True And e.Button = System.Windows.Forms.MouseButtons.Left Then cmdOK_Click(sender, New EventArgs())
    End Sub

    Protected Sub GetSelectList(Of T As cModelNamed)(ByVal namedCollection As INamedCollection)
        Dim item As T
        DisplayList.Clear()
        For Each namedItem As cModelNamed In namedCollection
            item = TryCast(namedItem, T)
            If item IsNot Nothing AndAlso item.Alive = True Then
                ' Names are dictionary keys, so a second live item with the same name makes Add
                ' throw.
                DisplayList.Add(item.Name, namedCollection(item))
            End If
        Next
    End Sub
    Protected Overridable Sub RefillNames()

        Dim selectedMemberNames As List(Of String)
        Dim selected As Boolean = False
        Dim TopElement As Integer = ListBox1.TopIndex
        Dim obj As Object

        selectedMemberNames = New List(Of String)

        'Save the current selection
        For Each obj In ListBox1.SelectedItems
            selectedMemberNames.Add(obj.ToString())
        Next

        'Turn off the drawing stuff
        ListBox1.Visible = False

        'Clear the list and collection
        ListBox1.Items.Clear()

        For Each kvp As KeyValuePair(Of String, Integer) In DisplayList
            ' Use list item
            ListBox1.Items.Add(kvp.Key)
        Next

        'Reselect items based on member name
        For i As Integer = 0 To selectedMemberNames.Count - 1
            For j As Integer = 0 To ListBox1.Items.Count - 1
                ' Text comparison ignores case, so "Beam" reselects "beam"; Exit For keeps only
                ' the first match in sorted order.
                If StrComp(selectedMemberNames(i), CStr(ListBox1.Items.Item(j)), CompareMethod.Text) = 0 Then
                    Me.ListBox1.SetSelected(j, True)
                    selected = True
                    Exit For
                End If
            Next
        Next

        'Reset the Top Element
        If TopElement >= 0 And TopElement < ListBox1.Items.Count Then
            ListBox1.TopIndex = TopElement
        End If

        'If nothing was selected then select the first item
        If Not selected Then
            If ListBox1.Items.Count > 0 Then
                ListBox1.SelectedIndex = 0
            End If
        Else
            'Reset the Top Element AGAIN - because the above select will change the top element
            If TopElement >= 0 And TopElement < ListBox1.Items.Count Then
                ListBox1.TopIndex = TopElement
            End If
        End If

        'Turn the drawing stuff back on
        ListBox1.Visible = True

    End Sub
    Protected Overridable Sub GetList()

    End Sub

    Protected Function SomethingIsSelected() As Boolean
        If Not ListBox1.SelectedItems Is Nothing Then 'We should always check this
            If ListBox1.SelectedItems.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Values come back in ListBox order, alphabetical by name; names missing from DisplayList are
    ''' skipped, and that lookup is case-sensitive.
    ''' </summary>
    Protected Function GetSelectedValueList() As List(Of Integer)
        Dim retList As New List(Of Integer)
        Dim tmp As Integer
        If Not ListBox1.SelectedItems Is Nothing Then 'We should always check this
            For Each obj As Object In ListBox1.SelectedItems
                If DisplayList.TryGetValue(CStr(obj), tmp) Then
                    retList.Add(tmp)
                End If
            Next
        End If
        Return retList
    End Function
    ''' <summary>
    ''' Throws when nothing is selected; with several selected, returns the value of the
    ''' alphabetically first name.
    ''' </summary>
    Protected Function GetSelectedValueInteger() As Integer
        Dim retList As List(Of Integer)
        retList = GetSelectedValueList()
        If retList.Count > 0 Then
            Return retList(0)
        Else
            Throw New cException(cException.eType.Programming, "Nothing is selected")
        End If
    End Function

    ''' <summary>
    ''' The array must be longer than the largest selected value or this throws; entries are only
    ''' set True, never cleared.
    ''' </summary>
    Protected Sub FillIsSelected(ByRef IsSelected() As Boolean)
        Dim TopList As List(Of Integer)
        If IsSelected Is Nothing Then Throw New cException(cException.eType.NullPointer)
        TopList = GetSelectedValueList()
        For index As Integer = 0 To TopList.Count - 1
            IsSelected(TopList(index)) = True
        Next
    End Sub

    ''' <summary>
    ''' Virtual private routine to show the tables dialog.  This is called by the Me.ShowTables() and can be overridden
    ''' in a child form to provide conditions necessary for determining which object is selected in the listbox and should/should
    ''' not be shown as opposed to the current selected item in the Current Unit.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub ShowTables(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Me.Model Is Nothing Then Return
        Dim tablist As New cTableCollection()
        tablist.Container = Me.Model
        ' Tables open only when a type is set here; otherwise the user gets a notice.
        If TableDisplayTypeProgramDefined IsNot Nothing Then
            tablist.DisplayTables(TableDisplayTypeProgramDefined, cUserTableItemCollection.eTableType.AllTables, UndoGroupDelegate, True)
        Else
            cPgmMsgBox.Display("Under construction!" & ControlChars.Lf _
                   & ControlChars.Lf _
                   & "Tables have not yet been implemented for this item.", MsgBoxStyle.Exclamation, "", False)
        End If
    End Sub


End Class
