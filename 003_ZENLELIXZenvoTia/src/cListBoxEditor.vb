' Drop-down list editor whose choices come from the shared registry fFormBase.ListBoxEditorDatas.
' Each cListBoxEditorData record pairs a class name and a property name with parallel arrays of
' display strings and stored values, and adds itself to the registry when built. EditValue
' collects the records matching the edited instance's full type name and property name, fills and
' sizes a ListBox, and preselects the row whose stored value matches the current one. It then
' waits until the selection handler closes the list and returns the stored value paired with the
' chosen string.
Option Strict Off
Option Explicit On
Option Compare Text
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class cListBoxEditor
    Inherits UITypeEditor
    ' I can't seem to make the list editor lose focus. But the real danger has been that some controls (like the materialgradeform) that deletes things
    ' while the list editor has focus. If this condition occurs again (Comes back), see if I can prevent a delete when the list editor still has focus.
    Private m_SelectedItemValue As Object
    ''' <summary>
    ''' The list from the previous edit is disposed before a new one is built for each call.
    ''' </summary>
    Private WithEvents dropDownEditor As ListBox

    Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If context IsNot Nothing Then Return UITypeEditorEditStyle.DropDown
        Return MyBase.GetEditStyle(context)
    End Function

    'Property class to display a property as a combobox.
    'See Make_Section_Database() as a reference example of implementation.
    Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim choice As String = ""
        Dim wfes As IWindowsFormsEditorService
        Dim NoOfItems, NoOfVisibleItems As Integer
        Dim select_obj As cListBoxEditorData
        Dim NewItemStrings() As String
        Dim NewItemValues() As Object
        Dim SortFlag As Integer
        If Not context Is Nothing And Not provider Is Nothing Then
            wfes = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If dropDownEditor IsNot Nothing Then dropDownEditor.Dispose()
            dropDownEditor = New ListBox
            ' Add this to the list box
            dropDownEditor.Items.Clear()
            ' Every matching record appends its strings to the list; the count and arrays kept
            ' afterwards are those of the last match.
            For Each select_obj In fFormBase.ListBoxEditorDatas
                ' A compare mode of 1 is a case-insensitive text compare, and GetType.ToString
                ' gives the namespace-qualified type name that ClassName must equal.
                If StrComp(select_obj.ClassName, context.Instance.GetType.ToString, 1) = 0 Then
                    If StrComp(select_obj.PropertyName, context.PropertyDescriptor.Name, 1) = 0 Then
                        NoOfItems = select_obj.ListUBound
                        NewItemStrings = CType(select_obj.DisplayStringList.Clone(), String())
                        NewItemValues = CType(select_obj.PropertyValueList.Clone(), Object())
                        SortFlag = select_obj.Sorted
                        ' ListUBound is an inclusive upper bound, so the loop runs to it.
                        For i As Integer = 0 To NoOfItems
                            dropDownEditor.Items.Add(NewItemStrings(i))
                        Next
                    End If
                End If
            Next
            ' Rows shown are the upper bound plus one, capped at 12. Example: ListUBound 20 gives
            ' 21 items, so 12 rows are shown, and the height is 12 × ItemHeight plus 6 pixels
            ' scaled by DPI. With no match, NoOfItems stays 0 and one row is sized.
            NoOfVisibleItems = NoOfItems + 1
            If NoOfVisibleItems > 12 Then NoOfVisibleItems = 12 ' Maximum visible items = 12
            dropDownEditor.ItemHeight *= fFormBaseZero.dpi_ScaleY
            dropDownEditor.Height = NoOfVisibleItems * dropDownEditor.ItemHeight + CInt(6 * fFormBaseZero.dpi_ScaleY)
            ' Sorted 1 uses the ListBox's own sorting, 2 uses fFormBaseZero.SortListBoxLabels, and
            ' any other value keeps the registered order.
            If SortFlag = 1 Then
                dropDownEditor.Sorted = True
            ElseIf SortFlag = 2 Then
                fFormBaseZero.SortListBoxLabels(dropDownEditor)
            End If
            dropDownEditor.Tag = wfes

            If dropDownEditor.Items.Count > 0 Then
                ' Preselection takes two steps: the stored value is mapped to its display string
                ' through the parallel arrays, then that string is found in the list, whose order
                ' may differ after sorting. Values are compared as text.
                For i As Integer = 0 To NoOfItems
                    If StrComp(NewItemValues(i), CStr(value), 1) = 0 Then
                        choice = NewItemStrings(i)
                        Exit For
                    End If
                Next
                For i As Integer = 0 To dropDownEditor.Items.Count - 1
                    If StrComp(dropDownEditor.Items(i), choice, 1) = 0 Then
                        dropDownEditor.SelectedIndex = i
                        Exit For
                    End If
                Next i
                ' With no match, the first row is selected.
                If dropDownEditor.SelectedIndex = -1 Then dropDownEditor.SelectedIndex = 0
            End If
            wfes.DropDownControl(dropDownEditor)

            ' After the drop-down closes, the selected text is mapped back to its stored value by
            ' string comparison. When no record matched, NewItemStrings is Nothing and the base
            ' editor's result is returned.
            For i As Integer = 0 To NoOfItems
                'Rem... Set the property value.
                If NewItemStrings IsNot Nothing AndAlso StrComp(dropDownEditor.Text, NewItemStrings(i), 1) = 0 Then Return NewItemValues(i)
            Next
        End If
        Return MyBase.EditValue(context, provider, value)
    End Function


    ''' <summary>
    ''' Any selection change closes the drop-down, which lets EditValue continue after
    ''' DropDownControl.
    ''' </summary>
    Private Sub dropDownEditor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dropDownEditor.SelectedIndexChanged
        Dim wfes As IWindowsFormsEditorService = CType(dropDownEditor.Tag, IWindowsFormsEditorService)
        ' Close the editor control.
        wfes.CloseDropDown()
    End Sub

End Class

''' <summary>
''' One registered choice list for a single property of a single class, kept as parallel arrays of
''' display strings and stored values.
''' </summary>
Public Class cListBoxEditorData
    Private m_ClassName, m_ClassObjectGUID As String
    Private m_PropertyName, m_FormName As String
    Private m_DisplayStringList() As String
    Private m_PropertyValueList() As Object
    ''' <summary>
    ''' m_Sorted holds the sort mode read by the editor, and m_ListUBound the highest index kept in
    ''' both arrays.
    ''' </summary>
    Private m_Sorted, m_ListUBound As Integer

    Public Property ClassName() As String
        Get
            Return m_ClassName

        End Get
        Set(ByVal value As String)
            m_ClassName = value
        End Set
    End Property

    Public Property PropertyName() As String
        Get
            Return m_PropertyName
        End Get
        Set(ByVal value As String)
            m_PropertyName = value
        End Set
    End Property

    Public Property FormName() As String
        Get
            Return m_FormName
        End Get
        Set(ByVal value As String)
            m_FormName = value
        End Set
    End Property

    Public Property DisplayStringList() As String()
        Get
            Return m_DisplayStringList
        End Get
        Set(ByVal value As String())
            m_DisplayStringList = value
        End Set
    End Property

    Public Property PropertyValueList() As Object()
        Get
            Return m_PropertyValueList
        End Get
        Set(ByVal value As Object())
            m_PropertyValueList = value
        End Set
    End Property

    Public Property Sorted() As Integer
        Get
            Return m_Sorted
        End Get
        Set(ByVal value As Integer)
            m_Sorted = value
        End Set
    End Property

    Public Property ListUBound() As Integer
        Get
            Return m_ListUBound
        End Get
        Set(ByVal value As Integer)
            m_ListUBound = value
        End Set
    End Property

    ''' <summary>
    ''' Only indices up to the smaller of the two upper bounds are kept. Example: 5 strings (UBound
    ''' 4) and 3 values (UBound 2) keep indices 0 to 2. Each construction registers a new record,
    ''' even if one for the same class and property already exists.
    ''' </summary>
    Public Sub New(ByVal ClassName As String,
                   ByVal PropertyName As String,
                   ByVal FormName As String,
                   ByVal DisplayStringList() As String, ByVal PropertyValueList() As Object,
                   Optional ByVal Sorted As Integer = 0)
        Dim Ubound1, Ubound2 As Integer
        Ubound1 = UBound(DisplayStringList)
        Ubound2 = UBound(PropertyValueList)
        m_ListUBound = Math.Min(Ubound1, Ubound2)

        m_ClassName = ClassName
        m_PropertyName = PropertyName
        m_FormName = FormName

        ' The record fills its own arrays, so later element changes in the caller's arrays do not
        ' reach it.
        ReDim m_DisplayStringList(0 To m_ListUBound)
        ReDim m_PropertyValueList(0 To m_ListUBound)
        For i As Integer = 0 To m_ListUBound
            m_DisplayStringList(i) = DisplayStringList(i)
            m_PropertyValueList(i) = PropertyValueList(i)
        Next
        m_Sorted = Sorted
        ' Adding to the shared registry is what makes the list visible to cListBoxEditor.
        fFormBase.ListBoxEditorDatas.Add(Me)
    End Sub
End Class
