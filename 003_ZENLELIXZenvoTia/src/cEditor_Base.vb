' Base classes for modal editors that open a form for one property of a cModelBase in a property
' grid. StartEditValue must run first: it stores the owning grid, that grid's form, the edited
' instance and the PropertyInfo, and the other members read these fields. After the form closes,
' DoEditorFormOKCancel uses the shared fFormBaseZero.FormCancelled flag to choose between the OK
' step and the cancel step. The OK step refreshes the parent and notifies an IPropGrid form.
' cDefineBaseEditor clones an object that is not a model object before showing the form, and on
' cancel writes that clone back into the property.
Option Strict Off
Option Explicit On
Imports System.Drawing.Design
Imports System.ComponentModel

Public MustInherit Class cDefineBaseEditor(Of TObj As {ZenvoTia.cModelBase, ZenvoTia.IBaseCollection})
    Inherits cEditorBase(Of TObj, cModelBase, fDefineBase)

    ''' <summary>
    ''' The clone taken before an edit. It stays Nothing for model objects, which then have nothing
    ''' to restore on cancel.
    ''' </summary>
    Private m_BackupObj As TObj = Nothing

    Protected MustOverride Function NewEditorForm(parentObj As cModelBase, obj As TObj) As fDefineBase

    ''' <summary>
    ''' The same value reference is returned: edits act on the object itself, and a cancel restores
    ''' it through reflection instead.
    ''' </summary>
    Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        If StartEditValue(context, provider, value) Then
            Dim editor = NewEditorForm()
            editor.Parent = ParentForm
            editor.ShowDialog()
            DoEditorFormOKCancel()
            editor.Dispose() 'Otherwise it doesn't go away until EditValue() completes.
            Return value
        End If
        Return MyBase.EditValue(context, provider, value)
    End Function

    Protected Overrides Sub DoEditorFormCancelled()
        If Not m_BackupObj Is Nothing Then
            Me.RestoreBackedUpObject(m_BackupObj)
        End If
    End Sub
    ''' <summary>
    ''' The backup is cleared first, so a clone left from an earlier edit is never restored by
    ''' mistake.
    ''' </summary>
    Private Function NewEditorForm() As fDefineBase
        m_BackupObj = Nothing
        If Not Obj.IsModelObject Then
            m_BackupObj = cObjectFactory.Clone(Obj)
        End If
        Return NewEditorForm(ParentObj, Obj)
    End Function
End Class


Public MustInherit Class cEditorBase(Of TObj As Class, TParentObj As ZenvoTia.cModelBase, TEditorForm As ZenvoTia.fFormBase)
    Inherits UITypeEditor

    Private m_ParentForm As fFormBase = Nothing
    Private m_ParentObj As TParentObj = Nothing
    Private m_OwnerGrid As System.Windows.Forms.PropertyGrid = Nothing
    Private m_pi As System.Reflection.PropertyInfo = Nothing

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        If context IsNot Nothing Then Return UITypeEditorEditStyle.Modal
        Return MyBase.GetEditStyle(context)
    End Function

    ''' <summary>
    ''' Returns False when the context, the value or the instance is Nothing, and the caller then
    ''' falls back to the base editor. The grid's form must be an fFormBase, since DirectCast does
    ''' not convert.
    ''' </summary>
    Protected Overridable Function StartEditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Boolean
        If Not context Is Nothing AndAlso Not value Is Nothing AndAlso Not context.Instance Is Nothing Then
            m_OwnerGrid = cReflectionHelper.GetOwnerGrid(context)
            m_ParentForm = DirectCast(m_OwnerGrid.ParentForm, fFormBase)
            m_ParentObj = CType(context.Instance, TParentObj)
            With context.PropertyDescriptor
                ' The PropertyInfo is looked up by name on the descriptor's component type. Obj
                ' and RestoreBackedUpObject both use it.
                m_pi = .ComponentType.GetProperty(.Name)
            End With
            Return True
        End If
        Return False
    End Function
    Protected Sub DoEditorFormOKCancel()
        If fFormBaseZero.FormCancelled = False Then
            DoEditorFormOK()
        Else
            DoEditorFormCancelled()
        End If
    End Sub
    Protected Overridable Sub DoEditorFormCancelled()
    End Sub
    ''' <summary>
    ''' Both refresh calls pass an empty name; the form is told of a change only when it implements
    ''' IPropGrid.
    ''' </summary>
    Protected Overridable Sub DoEditorFormOK()
        'Triggered by the caller when they know the value has been edited and reports OK
        ParentObj.SetAttributesForPropertyGrid("")
        ParentObj.UpdateValues("", Nothing)
        Dim ipg As IPropGrid = TryCast(ParentForm, IPropGrid)
        If ipg IsNot Nothing Then ipg.PropertyValueChanged(Nothing, Nothing)
    End Sub

    Protected Sub RestoreBackedUpObject(backupObj As TObj)
        ' Setting the property to the backup replaces the edited object with its copy from before
        ' the edit.
        m_pi.SetValue(m_ParentObj, backupObj, Nothing)
    End Sub

    Protected ReadOnly Property OwnerGrid As PropertyGrid
        Get
            Return Me.m_OwnerGrid
        End Get
    End Property


    Protected ReadOnly Property Obj As TObj
        Get
            ' The property is read again on every access, so Obj reflects any replacement made
            ' while the form was open. CurrentObj wraps this read in a delegate so it can be done
            ' later.
            Return CType(m_pi.GetValue(m_ParentObj, Nothing), TObj)
        End Get
    End Property

    Protected ReadOnly Property CurrentObj As Func(Of TObj)
        Get
            Return Function() Obj
        End Get
    End Property

    Protected ReadOnly Property ParentObj As TParentObj
        Get
            Return m_ParentObj
        End Get
    End Property

    Protected ReadOnly Property ParentForm As fFormBase
        Get
            Return m_ParentForm
        End Get
    End Property
End Class
