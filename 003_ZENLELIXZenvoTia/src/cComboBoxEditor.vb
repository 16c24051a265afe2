' Shows a property's allowed choices as a drop-down list inside the property grid. The cModelBase
' being edited supplies the item strings, the sort mode and the items that get a separator line
' above them. EditValue builds a cListBoxWithSeparator, sizes it and preselects the entry matching
' the current value's display text. It then blocks in DropDownControl until the
' SelectedIndexChanged handler closes the list, and converts the chosen text back through the
' model's ConvertFrom. Without a context, a provider, a cModelBase instance or a non-empty item
' list, the base editor handles the edit. The nested attribute classes tie their base attribute
' types to this editor through MyType.
Option Strict Off
Option Explicit On
Option Compare Text
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class cComboBoxEditor
    Inherits UITypeEditor
    ' I can't seem to make the list editor lose focus. But the real danger has been that some controls (like the materialgradeform) that deletes things
    ' while the list editor has focus. If this condition occurs again (Comes back), see if I can prevent a delete when the list editor still has focus.
    Private m_SelectedItemValue As Object
    ''' <summary>
    ''' A new list is created for every edit. WithEvents lets the handler below react to it, and the
    ''' list's Tag carries the editor service that handler needs.
    ''' </summary>
    Protected WithEvents dropDownEditor As cListBoxWithSeparator

    ''' <summary>
    ''' Chosen by the model's GetDescriptionList: ControlSortBoolean turns on ListBox.Sorted,
    ''' SubSortListBoxLabels hands the list to fFormBaseZero.SortListBoxLabels, and None keeps the
    ''' order given.
    ''' </summary>
    Public Enum eSortType
        <cComboBoxEditor.cDescription("None")> None
        <cComboBoxEditor.cDescription("Use Control Sort Boolean")> ControlSortBoolean
        <cComboBoxEditor.cDescription("Use SortListBoxLabels")> SubSortListBoxLabels
    End Enum
    'Allows specification of what to use for the ItemString and the ItemValue of the combo boxes.

    Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' With a context the grid shows a drop-down arrow; without one the base style applies.
        If context IsNot Nothing Then Return UITypeEditorEditStyle.DropDown
        Return MyBase.GetEditStyle(context)
    End Function

    'Property class to display a property as a combobox.
    'See Make_Section_Database() as a reference example of implementation.
    Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim wfes As IWindowsFormsEditorService
        Dim NewItemStrings() As String = Nothing
        Dim SortType As eSortType
        Dim SeparatorAboveItemStringList As List(Of String) = Nothing

        If Not context Is Nothing And Not provider Is Nothing Then
            If Not context.Instance Is Nothing Then
                Dim parentObj = TryCast(context.Instance, cModelBase)
                If parentObj IsNot Nothing Then
                    ' NewItemStrings and SortType are read after this call, so they come back
                    ' through the arguments. A Nothing or empty list falls through to the base
                    ' editor.
                    parentObj.GetDescriptionList(context.PropertyDescriptor.Name, NewItemStrings, SortType)
                    ' The separator list must not be Nothing, because Contains and Count are
                    ' called on it below.
                    SeparatorAboveItemStringList = parentObj.GetSeparatorAboveList(context.PropertyDescriptor.Name)

                    If NewItemStrings IsNot Nothing Then
                        If NewItemStrings.Length > 0 Then
                            wfes = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                            dropDownEditor = New cListBoxWithSeparator
                            ' ItemHeight is scaled for DPI before any row heights are added up.
                            dropDownEditor.ItemHeight *= fFormBaseZero.dpi_ScaleY
                            ' Add this to the list box
                            dropDownEditor.Items.Clear()
                            Dim height As Integer = 0
                            ' Each plain row adds ItemHeight plus 3 pixels, and a row with a
                            ' separator adds one more. Example: with ItemHeight 13 and five items,
                            ' one of them with a separator, height is 4×16 + 17 = 81.
                            For i As Integer = 0 To NewItemStrings.Length - 1
                                If SeparatorAboveItemStringList.Contains(NewItemStrings(i)) Then
                                    dropDownEditor.AddStringWithSeparator(NewItemStrings(i))
                                    height += dropDownEditor.ItemHeight + 3 + 1
                                Else
                                    dropDownEditor.Items.Add(NewItemStrings(i))
                                    height += dropDownEditor.ItemHeight + 3
                                End If
                            Next

                            ' Calculate height!
                            Dim ItemCount = If(SeparatorAboveItemStringList.Count > 0, 24, 12)
                            Dim factor As Double = 1.0
                            If dropDownEditor.Items.Count > ItemCount Then
                                factor = ItemCount / dropDownEditor.Items.Count
                            End If
                            dropDownEditor.Height = CInt(height * factor) + CInt(6 * fFormBaseZero.dpi_ScaleY)

                            ' Sorting comes after sizing because it changes only the order, not
                            ' the number of rows.
                            If SortType = eSortType.ControlSortBoolean Then
                                dropDownEditor.Sorted = True
                            ElseIf SortType = eSortType.SubSortListBoxLabels Then
                                fFormBaseZero.SortListBoxLabels(dropDownEditor)
                            End If
                            ' The handler reads the service from Tag to close the drop-down.
                            dropDownEditor.Tag = wfes

                            If dropDownEditor.Items.Count > 0 Then
                                ' The current value is turned into its display text and matched
                                ' against the items without regard to case.
                                Dim currentDisplayValue = CStr(parentObj.ConvertTo(context.PropertyDescriptor.Name, value, True, True, Nothing))

                                For i As Integer = 0 To dropDownEditor.Items.Count - 1
                                    If StrComp(dropDownEditor.Items(i), currentDisplayValue, vbTextCompare) = 0 Then
                                        CType(dropDownEditor, ListBox).SelectedIndex = i
                                        Exit For
                                    End If
                                Next i
                                ' When nothing matches, the first item is preselected, so closing
                                ' the list without a click returns the first item's value.
                                If CType(dropDownEditor, ListBox).SelectedIndex = -1 Then CType(dropDownEditor, ListBox).SelectedIndex = 0
                            End If
                            ' DropDownControl blocks until CloseDropDown is called, either by the
                            ' handler below or when the user dismisses the list.
                            wfes.DropDownControl(dropDownEditor)

                            ' The selected row's text is turned back into a property value by the
                            ' model's ConvertFrom.
                            Dim NewValue = parentObj.ConvertFrom(context.PropertyDescriptor.Name, CType(dropDownEditor, ListBox).Text, True, Nothing, Nothing)
                            ' An enum property gets its own type: Mono's grid refuses the bare integer.
                            If context.PropertyDescriptor.PropertyType.IsEnum Then NewValue = [Enum].ToObject(context.PropertyDescriptor.PropertyType, NewValue)
                            Return NewValue
                        End If
                    End If
                End If
            End If
        End If
        Return MyBase.EditValue(context, provider, value)
    End Function


    ''' <summary>
    ''' Any change of selection, including a click, closes the drop-down, which lets EditValue
    ''' resume after DropDownControl.
    ''' </summary>
    Protected Overridable Sub dropDownEditor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dropDownEditor.SelectedIndexChanged
        Dim wfes As IWindowsFormsEditorService = CType(dropDownEditor.Tag, IWindowsFormsEditorService)
        ' Close the editor control.
        wfes.CloseDropDown()
    End Sub

    ''' <summary>
    ''' Each nested attribute passes its arguments to its base class and reports cComboBoxEditor
    ''' through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cComboBoxEditor)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cComboBoxEditor)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cComboBoxEditor)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        ''' <summary>
        ''' RepeatFieldAtTableBreaks is False unless given.
        ''' </summary>
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cComboBoxEditor)
            End Get
        End Property
    End Class


End Class
