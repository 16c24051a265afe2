Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Opens the line dialog on the owning graph's GraphLine and then redraws that graph.
''' </summary>
Public Class cGraphLineEditor
    Inherits cEditorBase(Of cGraphLineCollection, cGraph, fGraphPropGrid)
#Region "Public Methods"

    Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

        Dim f As fGraphLine
        If StartEditValue(context, provider, value) Then


            f = New fGraphLine(ParentObj.GraphLine)
            f.Text = context.PropertyDescriptor.DisplayName
            f.Parent = ParentForm
            ' ShowDialog blocks, so the OK/cancel handling and the redraw run only after the
            ' dialog closes.
            f.ShowDialog()

            Me.DoEditorFormOKCancel()
            f.Dispose()

            ParentObj.DrawNow(False, False)

            ' The value passed in is returned as is. The dialog works on ParentObj.GraphLine
            ' rather than on a returned copy.
            Return value
        Else
            ' When StartEditValue returns False, the base editor handles the edit.
            Return MyBase.EditValue(context, provider, value)
        End If
    End Function

#End Region

    Protected Overrides Sub DoEditorFormCancelled()

        '  Normally the property grid updates the selected object after the editing task
        '  is completed.  This also undoes any temporary changes that have been made.
        '  In the case where an editor form had to be used, the property grid object
        '  needs to be set in order to refresh any temporary changes in the object.
        OwnerGrid.SelectedObject = ParentObj

    End Sub
End Class
