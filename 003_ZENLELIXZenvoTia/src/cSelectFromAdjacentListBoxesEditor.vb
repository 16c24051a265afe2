' Offers a modal form with two adjacent list boxes for picking strings from a full list.
' Subclasses supply the full list, the current selection and the form. EditValue fills both lists
' and shows the form, then passes the outcome to DoEditorFormOKCancel. If there is nothing to
' show, the default editor behaviour is used.
Imports System.ComponentModel

Public MustInherit Class cSelectFromAdjacentListBoxesEditor(Of TParentObj As cModelBase, TObj As cModelBase)
    Inherits cEditorBase(Of TObj, TParentObj, fSelectFromAdjacentListBoxes)

    ''' <summary>
    ''' One list instance lives for the whole life of the editor and is emptied at the start of
    ''' every edit.
    ''' </summary>
    Private m_SelectedList As New List(Of String)

    Protected MustOverride Function FillFullList(ByVal fullList As List(Of String)) As Boolean
    Protected MustOverride Sub FillSelectedList(ByVal selectedList As List(Of String))
    Protected MustOverride Function NewEditorForm() As fSelectFromAdjacentListBoxes

    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

        If StartEditValue(context, provider, value) Then
            Dim fullList As New List(Of String)
            Me.SelectedList.Clear()

            ' When FillFullList returns False, no form is shown and control falls through to the
            ' base EditValue.
            If FillFullList(fullList) Then
                FillSelectedList(Me.SelectedList)
                With NewEditorForm()
                    .FullList = fullList
                    ' The form receives the editor's own list object, not a copy, so it is the
                    ' same list that SelectedList exposes.
                    .SelectedList = Me.SelectedList
                    .ShowDialog()
                    DoEditorFormOKCancel()
                    .Dispose()
                End With
                Return value
            End If
        End If
        Return MyBase.EditValue(context, provider, value)
    End Function

    Protected ReadOnly Property SelectedList() As List(Of String)
        Get
            Return m_SelectedList
        End Get
    End Property

    Protected Overrides Sub DoEditorFormOK()
        MyBase.DoEditorFormOK()
    End Sub
End Class
