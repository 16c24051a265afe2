' Edits a collection as rows in a modal table form. FillList turns the collection into an item
' list for the form. After the dialog closes, the form's item list is kept in m_ItemList. On OK,
' DoEditorFormOK may sort that list and then writes it back with FillCollection. When the model
' was locked as editing began, no OK or cancel handling runs, so the collection is left as it was.
Imports System.ComponentModel

Public MustInherit Class cTableListEditor(Of TObj As {cModelBase, IBaseCollection})
    Inherits cEditorBase(Of TObj, cModelBase, fTableList)

    ''' <summary>
    ''' Set after each dialog closes and read by DoEditorFormOK, so it must be assigned before
    ''' DoEditorFormOKCancel runs.
    ''' </summary>
    Private m_ItemList As fTableList.cItemList = Nothing

    Protected MustOverride Function FillList(ByVal collection As TObj) As fTableList.cItemList
    Protected MustOverride Sub FillCollection(ByVal collection As TObj, ByVal itemList As fTableList.cItemList)
    Protected MustOverride Function NewEditorForm(ByVal obj As cModelBase) As fTableList

    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        If StartEditValue(context, provider, value) Then
            'Read the lock state before starting the form because it may be locked later
            Dim isLocked As Boolean = Obj.Model.IsLocked
            With NewEditorForm(ParentObj)
                .Parent = Me.ParentForm
                .ItemList = FillList(Obj)
                .ShowDialog()

                ' The form's ItemList is read back after ShowDialog, because the form may hold a
                ' different list from the one it was given.
                m_ItemList = .ItemList

                ' A locked model skips both OK and cancel handling.
                If isLocked = False Then
                    DoEditorFormOKCancel()
                End If
                .Dispose()
            End With
            Return value
        Else
            Return MyBase.EditValue(context, provider, value)
        End If
    End Function

    Protected Overrides Sub DoEditorFormCancelled()
        MyBase.DoEditorFormCancelled()
    End Sub

    Protected Overrides Sub DoEditorFormOK()
        ' Sorting happens only when the item list asks for it, before the rows are written back.
        If m_ItemList.ReturnDataSortedByFirstColumn Then
            m_ItemList.SortByFirstColumn()
        End If

        ' The collection is refilled before the base OK step runs.
        FillCollection(Obj, m_ItemList)
        MyBase.DoEditorFormOK()
    End Sub

End Class
