' Edits a model object in a modal property-grid form. Before the form opens, an object that is not
' in the model is cloned into m_BackupObj. After the dialog closes, DoEditorFormOKCancel handles
' the outcome, and on cancel DoEditorFormCancelled puts the clone back.
Imports System.ComponentModel

Public MustInherit Class cPropGridBaseEditor(Of TObj As cModelBase)
    Inherits cEditorBase(Of TObj, cModelBase, fPropGridBase)
    ''' <summary>
    ''' Holds the clone taken for the current edit. It stays Nothing for objects that are in the
    ''' model, so cancelling restores nothing for them.
    ''' </summary>
    Private m_BackupObj As TObj = Nothing
    Protected MustOverride Function NewEditorForm(ByVal parentObj As cModelBase, ByVal obj As Func(Of TObj)) As fPropGridBase

    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        If StartEditValue(context, provider, value) Then
            With NewEditorForm()
                .Parent = Me.ParentForm
                .ShowDialog()
                DoEditorFormOKCancel()
                .Dispose()
            End With
            ' The same value object is returned, because edits are made on the object itself
            ' rather than on a replacement.
            Return value
        Else
            Return MyBase.EditValue(context, provider, value)
        End If
    End Function

    Private Function NewEditorForm() As fPropGridBase
        ' Clearing the field first keeps a clone from an earlier edit from being restored by this
        ' one.
        m_BackupObj = Nothing
        With Obj
            'Items not in the model show a copy of the data when canceled
            If .IsModelObject = False Then
                'This object needs to be restored if canceled
                m_BackupObj = cObjectFactory.Clone(Of TObj)(Obj)
            End If
        End With

        Return NewEditorForm(ParentObj, CurrentObj)
    End Function

    Protected Overrides Sub DoEditorFormCancelled()
        If m_BackupObj Is Nothing = False Then
            'Put the original model object back
            Me.RestoreBackedUpObject(m_BackupObj)
        End If
    End Sub
End Class
