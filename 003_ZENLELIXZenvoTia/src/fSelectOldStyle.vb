' A base selection dialog that lists the keys of DisplayList in ListBox1 and turns the user's
' selection back into the integers stored against those names. Subclasses fill DisplayList, for
' example by calling GetSelectList from a GetList override. Load and every Activated event copy it
' into the list box, and RefillNames keeps the earlier selection and scroll position. OK first
' runs the Apply path and calls DoFormOK only when DoSomethingForOK returned True. Each selection
' helper processes pending window messages before it reads the list box.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Windows.Forms.ListBox
Imports System.Collections.Generic

Imports ZENLELIX.UnitsSpace


' -----------------------------------------------------------------------------------  
' Class: fSelectOldStyle
' ------------------------------------------------------------------------------------  
Partial Public Class fSelectOldStyle
    Inherits ZENLELIX.ZenvoTia.fFormBase

    ''' <summary>
    ''' Each shown name maps to the integer that the selection helpers return for it. Because names
    ''' are keys, a name appears once, and rows follow the dictionary's enumeration order.
    ''' </summary>
    Public DisplayList As New Dictionary(Of String, Integer)
    Public ListBoxMouseDoubleClickActive As Boolean = True
    ''' <summary>
    ''' cmdApply_Click is a Sub, so it records its result here for cmdOK_Click to read afterwards.
    ''' </summary>
    Private mApplySucceeded As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Items are filled once here, and SetSelectedItem runs only when there is at least one row.
    ''' </summary>
    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        CenterForm(True, False)

        InitializeForm()

        ListBox1.Items.Clear()
        For Each LX As KeyValuePair(Of String, Integer) In DisplayList
            ListBox1.Items.Add(LX.Key)
        Next
        If ListBox1.Items.Count > 0 Then SetSelectedItem()

        Visible = True

    End Sub

    Protected Overridable Sub InitializeForm()

    End Sub

    Protected Overridable Sub SetSelectedItem()

        ListBox1.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' This runs each time the form is activated, so GetList can reload DisplayList and RefillNames
    ''' can rebuild the rows from it.
    ''' </summary>
    Protected Overridable Sub Me_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        '---Not logically needed, but nicer for the user
        GetList()
        RefillNames()

    End Sub

    Protected Overridable Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click

        mApplySucceeded = DoSomethingForOK(eventSender, eventArgs)
        ' When DoSomethingForOK returns False, ResetUndoGroup is skipped and the flag stays False,
        ' which stops cmdOK_Click.
        If Not mApplySucceeded Then Exit Sub
        ResetUndoGroup()

    End Sub

    Protected Overridable Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Set first so that an override of cmdApply_Click that never assigns the flag still lets
        ' OK go ahead.
        mApplySucceeded = True
        cmdApply_Click(eventSender, eventArgs)
        If Not mApplySucceeded Then Exit Sub
        DoFormOK()

    End Sub

    Protected Overridable Function DoSomethingForOK(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) As Boolean

        Return True

    End Function

    Public Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        DoFormCancelled()

    End Sub

    Protected Overridable Sub cmdDefine_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefine.Click

    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick

        ' A left double-click acts as OK unless a subclass clears ListBoxMouseDoubleClickActive.
        If ListBoxMouseDoubleClickActive And e.Button = MouseButtons.Left Then
            cmdOK_Click(sender, New EventArgs())
        End If

    End Sub

    Private Sub ListBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseUp

    End Sub

    ''' <summary>
    ''' Keeps only items that are of type T and Alive, mapping Name to the collection's Index. For
    ''' three items where the second is not Alive, two entries result. A repeated name makes
    ''' Dictionary.Add throw.
    ''' </summary>
    Protected Sub GetSelectList(Of T As cModelNamed)(ByVal namedCollection As INamedCollection)

        DisplayList.Clear()
        Dim TX As T
        For Each Obj As cModelNamed In namedCollection
            TX = TryCast(Obj, T)
            If TX IsNot Nothing Then
                If TX.Alive Then DisplayList.Add(TX.Name, namedCollection.Index(TX))
            End If
        Next Obj

    End Sub

    Protected Overridable Sub RefillNames()

        Dim Found As Boolean = False
        Dim I As Integer
        Dim J As Integer

        ' The scroll position and selected names are saved before Items.Clear wipes them.
        Dim TopOfList As Integer = ListBox1.TopIndex
        Dim SomeElements As New List(Of String)
        For Each Me1 In ListBox1.SelectedItems
            SomeElements.Add(Me1.ToString)
        Next Me1

        ListBox1.Visible = False
        ListBox1.Items.Clear()
        For Each LX As KeyValuePair(Of String, Integer) In DisplayList
            ListBox1.Items.Add(LX.Key)
        Next

        For J = 0 To SomeElements.Count - 1
            For I = 0 To ListBox1.Items.Count - 1
                ' Matching ignores case, and only the first matching row is selected for each
                ' saved name.
                If StrComp(SomeElements(J), CStr(ListBox1.Items(I)), CompareMethod.Text) = 0 Then
                    ListBox1.SetSelected(I, True)
                    Found = True
                    Exit For
                End If
            Next I
        Next J

        If TopOfList >= 0 And TopOfList < ListBox1.Items.Count Then ListBox1.TopIndex = TopOfList '---this does not have to be preserved, but looks better for the user

        ' If none of the saved names is still present, the first row is selected so the list never
        ' ends up with no selection while it has rows.
        If Not Found Then
            If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0
        Else
            If TopOfList >= 0 And TopOfList < ListBox1.Items.Count Then ListBox1.TopIndex = TopOfList '---this does not have to be preserved, but looks better for the user
        End If

        ListBox1.Visible = True

    End Sub

    Protected Overridable Sub GetList()


    End Sub

    Protected Sub ResetListBoxSelectedIndex(ByVal xname As String)

        ' An empty name is ignored, and a name with no match leaves the current selection
        ' unchanged.
        If xname = "" Then Exit Sub
        For I As Integer = 0 To ListBox1.Items.Count - 1
            If StrComp(xname, CStr(ListBox1.Items(I)), CompareMethod.Text) = 0 Then
                ListBox1.SelectedIndex = I
                Exit Sub
            End If
        Next

    End Sub

    Protected Function SomethingIsSelected() As Boolean

        ' DoEvents lets pending clicks update the selection before it is read.
        System.Windows.Forms.Application.DoEvents()

        If ListBox1.SelectedItems Is Nothing Then
            Return False
        End If
        If ListBox1.SelectedItems.Count <= 0 Then
            Return False
        End If
        Return True

    End Function

    Protected Function GetSelectedValueList() As List(Of Integer)

        System.Windows.Forms.Application.DoEvents()

        Dim L As New List(Of Integer)
        Dim Y As Integer

        If ListBox1.SelectedItems IsNot Nothing Then

            For Each X In ListBox1.SelectedItems

                ' Names missing from DisplayList are skipped, and the values come out in
                ' SelectedItems order.
                If DisplayList.TryGetValue(CStr(X), Y) Then
                    L.Add(Y)
                End If
            Next X

        End If
        Return L

    End Function

    Protected Function GetSelectedValueInteger() As Integer

        System.Windows.Forms.Application.DoEvents()

        Dim L As List(Of Integer) = GetSelectedValueList()

        If L.Count > 0 Then
            Return L(0)
        End If

        ' With nothing selected, this throws a cException instead of returning a default value.
        Throw New cException(cException.eType.MethodFailed, "Nothing is selected")

    End Function

    ''' <summary>
    ''' The array is indexed by the selected values, so it must be longer than the largest value.
    ''' Entries for rows that are not selected are left untouched. For example, selected values 0
    ''' and 3 set only IsSelected(0) and IsSelected(3).
    ''' </summary>
    Protected Sub FillIsSelected(ByRef IsSelected() As Boolean)

        If IsSelected Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim L As List(Of Integer) = GetSelectedValueList()

        Dim I As Integer
        For I = 0 To L.Count - 1
            IsSelected(L(I)) = True
        Next I

    End Sub


End Class
