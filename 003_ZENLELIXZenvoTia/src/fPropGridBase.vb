Public Class fPropGridBase : Implements IPropGrid

#Region " Constructor/Destructor "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' m_Obj stays Nothing here, but the UndoGroup getter reads m_Obj.IsModelObject.
        Me.m_Obj = Nothing
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' obj must not be Nothing, because obj.Model is read before anything else runs.
    ''' </summary>
    Public Sub New(ByVal obj As cModelBase)
        MyBase.New(obj.Model)

        InitializeComponent()
        Me.m_Obj = obj
    End Sub
#End Region ' Constructor/Destructor

#Region " Properties "
    Private m_Obj As cModelBase
    Protected m_SaveOriginalFormHeight As Integer
    Protected m_PropertyGridToolStrip As ToolStrip
    Protected WithEvents cmdOK As cZenleLixToolStripButton
    Protected WithEvents cmdCancel As cZenleLixToolStripButton
    Protected WithEvents chkExpand As cZenleLixToolStripCheckBox
#End Region ' Properties

#Region " Override Form Events "
    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.AddZenleLixToolStripCheckBox("chkExpand", cI18N.GT("Expand Form", "fPropGridBase"), cI18N.GT("Toggles form height between default height and screen height", "fPropGridBase"), AddressOf Me.chkExpand_CheckChanged, Me.ToolStrip1, Me.chkExpand)
        Me.AddZenleLixToolStripOKandCancelButtons(Me.ToolStrip1, AddressOf cmdApply_Click, AddressOf cmdCancel_Click, Me.cmdOK, Me.cmdCancel)
        Me.CenterForm(True, False)

        ' This first sizing runs before InitializeForm, so derived forms start with the panel and
        ' grid fitted.
        Me.Me_Resize(Nothing, Nothing)
        Me.InitializeForm()

        ' The title is read after InitializeForm so that any title set by a derived form is the
        ' one used.
        m_UndoText = Me.Text

        If Me.DesignMode = False Then
            ' UndoGroup is read before the hook, which is named for running after the group is
            ' set. Keep this order.
            Dim ug As cUndoGroup = MyBase.UndoGroup
            Me.InitializeFormAfterUndoGroupIsSet()
            ' The height is saved after InitializeForm and the hook, so Expand Form restores the
            ' height derived forms chose. In design mode it stays 0.
            m_SaveOriginalFormHeight = Me.Height
        End If

        Me.SetTheme()


        Me.Visible = True
        ' Sized again once visible, after InitializeForm and SetTheme may have changed the layout.
        Me.Me_Resize(Nothing, Nothing)


    End Sub

#End Region ' Override Form Events

#Region " Abstract Methods (must implement the following method in derived classes) "
    ''' <summary>
    ''' Derived classes must implement this method to get values from the Object into the form.  Note that all initialization of combo boxes should happen here as well.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub InitializeForm()
        ' This throws only at run time, so the designer can still open derived forms.
        If Me.DesignMode = False Then
            Throw New cException(cException.eType.eInternalError, "All forms inheriting from fPropGridBase must implement InitializeForm().")
        End If
    End Sub

    Protected Overridable Sub InitializeFormAfterUndoGroupIsSet()

    End Sub

#End Region ' Abstract Methods

#Region " General methods "

    Protected Overridable Sub SetToolStrip()
        Me.PropertyGrid1.ToolbarVisible = True
        Me.PropertyGrid1.LargeButtons = False
        For Each ctrl As Control In PropertyGrid1.Controls
            If TypeOf ctrl Is ToolStrip Then
                Me.m_PropertyGridToolStrip = CType(ctrl, ToolStrip)
                Exit For
            End If
        Next
        ' This needs the grid to expose a ToolStrip child once ToolbarVisible is True. Otherwise
        ' the field is Nothing here.
        Me.m_PropertyGridToolStrip.CanOverflow = True
        Me.m_PropertyGridToolStrip.ForeColor = Drawing.Color.FromKnownColor(KnownColor.ControlText)

        ' The grid's own toolbar buttons are removed, which leaves an empty strip for derived
        ' forms.
        Me.m_PropertyGridToolStrip.Items.Clear()
    End Sub

    Protected Overrides ReadOnly Property UndoGroup() As cUndoGroup
        Get
            ' A Static local in an instance member is kept per form instance. Objects that are not
            ' model objects get this dummy instead of the base group.
            Static undoGroupDummy As New cUndoGroupDummy
            If Me.m_Obj.IsModelObject = True Then
                Return MyBase.UndoGroup
            Else
                Return undoGroupDummy
            End If
        End Get
    End Property

#End Region ' General methods

#Region " Command Handlers "

    Public Overridable Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckUndoForOK()
        DoFormOK()
    End Sub
    Public Overridable Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckUndoForCancel()
        DoFormCancelled()
    End Sub
    Protected Overrides Sub cmdCollapseExpand_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        If Me.PropertyGrid1.SelectedObject Is Nothing Then Return

        ' Buttons are matched by their text, so the captions must equal these fields exactly.
        Dim item As String = e.ClickedItem.Text

        If item = m_CollapseAll Then
            Me.PropertyGrid1.CollapseAllGridItems()
        ElseIf item = m_ExpandToDefaults Then
            ' Expand to defaults collapses everything, then opens only the root's direct children.
            Me.PropertyGrid1.CollapseAllGridItems()
            Dim x As GridItem = GetPropertyGridRoot(PropertyGrid1)
            For i As Integer = 0 To x.GridItems.Count - 1
                x.GridItems(i).Expanded = True
            Next
        ElseIf item = m_ExpandAll Then
            PropertyGrid1.ExpandAllGridItems()
        End If

    End Sub

#Region " Expand Form Checkbox "

    Public Overridable Sub chkExpand_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.chkExpand.Checked Then
            Me.Height = My.Computer.Screen.WorkingArea.Height
            Me.Top = My.Computer.Screen.WorkingArea.Top
        Else
            Me.Height = m_SaveOriginalFormHeight
            ' The form is centred vertically, e.g. top 0, area 1040, form 400 gives Top 320.
            Me.Top = CInt(My.Computer.Screen.WorkingArea.Top + (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2)
        End If
    End Sub
#End Region ' Expand Form Checkbox

#End Region ' Command Handlers

#Region " Resize "
    Protected Overridable Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If Me.Modal Then
            ' Modal forms keep a 12 pixel margin and others keep 6, scaled for DPI, so at 1.5
            ' scale 12 becomes 18.
            Me.Panel1.Width = Me.Width - CInt(12 * Me.dpiScaleX)
        Else
            Me.Panel1.Width = Me.Width - CInt(6 * Me.dpiScaleX)
        End If

        Me.PropertyGrid1.Width = Me.Panel1.Width - CInt(6 * Me.dpiScaleX)

        If Me.ToolStrip1.Visible Then
            Me.Panel1.Height = Me.ToolStrip1.Top - CInt(8 * Me.dpiScaleY)
        Else
            Me.Panel1.Height = Me.ClientRectangle.Height - CInt(6 * Me.dpiScaleY)
        End If
        Me.PropertyGrid1.Height = Me.Panel1.Height - CInt(6 * Me.dpiScaleY)
    End Sub

#End Region ' Resize

#Region " PropertyGrid events "

#Region " Implementation of PropertyValueChanged event "
    ''' <summary>
    ''' This event is called when the item has not yet been changed on the object in the PropertyGrid.
    ''' You can inspect the current value by looking at e.ChangedItem.Value and compare it to e.OldValue
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Protected Overridable Sub PropertyValueAboutToChange(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

    End Sub
    ''' <summary>
    ''' The event is handled here but must also be handled by a derived object.
    ''' A derived class will define a name like: PropertyGrid1_PropertyValueChanged which is called before the derived
    ''' class may be called.  
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Protected Overridable Sub PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

    End Sub

    Protected Overridable Sub UpdateSelectedObjectForPropertyGrid(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        If Not Me.PropertyGrid1.SelectedObject Is Nothing Then
            Dim modelObj As cModelBase = TryCast(Me.PropertyGrid1.SelectedObject, cModelBase)
            If Not modelObj Is Nothing Then
                ' Values and grid attributes are recomputed after every edit, before the grid is
                ' refreshed.
                modelObj.UpdateValues("", Nothing)
                modelObj.SetAttributesForPropertyGrid("")
                Me.PropertyGrid1.SelectedObject = modelObj   'This refreshes the property grid.  Look at the Setter for SelectedObject. 
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is handled first
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub PropertyGrid1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged
        ' On a validation error none of the three hooks run. The error is cleared so it is not
        ' shown again on the next change.
        If Me.PropertyGrid1.HasValidationError Then
            cPgmMsgBox.Display(PropertyGrid1.ValidationErrorMessage, MsgBoxStyle.Exclamation, "", False)
            Me.PropertyGrid1.ClearValidationError()
            Return
        End If

        ' Overrides of PropertyValueChanged see the object only after it has been updated and the
        ' grid refreshed.
        PropertyValueAboutToChange(s, e)
        UpdateSelectedObjectForPropertyGrid(s, e)
        PropertyValueChanged(s, e)
    End Sub

    ''' <summary>
    ''' Callers through IPropGrid get the same validation check and hooks.
    ''' </summary>
    Private Sub IPropGrid_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Implements IPropGrid.PropertyValueChanged
        PropertyGrid1_PropertyValueChanged(s, e)
    End Sub

#End Region ' Implementation of PropertyValueChanged event

#End Region ' PropertyGrid events

#Region " TabControl "
    Protected Overridable Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

    End Sub
#End Region ' TabControl

#Region " Functions for dealing with PropertyGrid "

    Public Sub SetCurrentGridItem(ByVal propertyName As String)
        ' Step 1: Get root...if the propertyGridItem is more than one level deep, some gridItems won't be in the PropertyGrid.SelectedGridItem.Parent.Gritiems collection
        Dim rootGridItem As GridItem = PropertyGrid1.SelectedGridItem
        ' SelectedGridItem must be set. The walk reaches the root because nested items are missing
        ' from the parent's collection.
        While rootGridItem.Parent IsNot Nothing
            rootGridItem = rootGridItem.Parent
        End While
        ' Step 2: call helper
        SetCurrentGridItemHelper(rootGridItem, propertyName)
    End Sub
    ''' <summary>
    ''' This is a depth-first search with a case-insensitive name match, and the first match wins.
    ''' False means nothing matched and the selection is unchanged.
    ''' </summary>
    Private Function SetCurrentGridItemHelper(ByVal gridItem As GridItem, ByVal propertyName As String) As Boolean
        For Each item As GridItem In gridItem.GridItems
            If item.PropertyDescriptor IsNot Nothing AndAlso _
               StrComp(item.PropertyDescriptor.Name, propertyName, CompareMethod.Text) = 0 Then
                PropertyGrid1.SelectedGridItem = item
                PropertyGrid1.Select()
                Return True
            End If
            If SetCurrentGridItemHelper(item, propertyName) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region ' Functions for dealing with PropertyGrid

End Class
