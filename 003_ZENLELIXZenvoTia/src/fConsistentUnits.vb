''' <summary>
''' Two forms for unit settings. One shows a consistent-units object in a compact property grid. The
''' other adapts the generic named-set form to display unit sets by supplying its captions, prompts
''' and tool tips and the actions for opening and saving a set. Opening replaces the model's current
''' display unit set with a new instance built from the chosen named set, recording an undo entry
''' first.
''' </summary>
Public Class fConsistentUnits
    Inherits fPropGridBase

    Dim m_ConsistentUnits As cConsistentUnits

    Public Sub New(model As cModel, consistentUnits As cConsistentUnits)
        MyBase.New(model)

        'Throws an exception if ConsistentUnits is Nothing on entry
        m_ConsistentUnits = consistentUnits
        If m_ConsistentUnits Is Nothing Then Throw New cException(cException.eType.CanNotBeNothing, "ConsistentUnits can not be Nothing")

        ' A caller that assigns its own Text after construction keeps it, because InitializeForm
        ' fills in the translated title only while Text is still empty.
        Me.Text = ""    'Text is only set in InitializeForm if the value is the default
    End Sub

    Protected Overrides Sub InitializeForm()
        'Assure that Help is connected to the External Help file and not the Internal Help
        Me.SetHelpExternal()

        'Set selected object
        PropertyGrid1.SelectedObject = m_ConsistentUnits

        'Set Form
        If Me.Text = "" Then Me.Text = cI18N.GT("Consistent Units", "fConsistentUnits")
        ' The base size is multiplied by the dpi scale factors; at a horizontal scale of 1.5 the
        ' width becomes 450.
        Me.Height = CInt(140 * dpiScaleY)
        Me.Width = CInt(300 * dpiScaleX)

        'Set ToolStrip
        SetToolStrip()

        'Set PropertyGrid 
        chkExpand.Visible = False
        PropertyGrid1.PropertySort = PropertySort.NoSort
        PropertyGrid1.HelpVisible = False
        PropertyGrid1.ToolbarVisible = False
    End Sub

    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()
    End Sub
End Class

Public Class fNamedSetUnits
    Inherits fNamedSet

    Public Sub New(displayUnitSets As cDisplayUnitSetCollection)
        MyBase.New(displayUnitSets)

        'Assure that Help is connected to the External Help file and not the Internal Help
        Me.SetHelpExternal()
    End Sub

    Protected Overrides Function GetOpenToolTip() As String
        Return cI18N.GT("Make the selected named units set the current display units set", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetSaveToolTip() As String
        Return cI18N.GT("Save the current display units set", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetDeleteToolTip() As String
        Return cI18N.GT("Delete the selected named units set", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetRenameToolTip() As String
        Return cI18N.GT("Rename the selected named units set", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetDeselectToolTip() As String
        Return cI18N.GT("Deselect the selected named units set", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetFormText() As String
        Return cI18N.GT("Named Units Sets", "fNamedSetUnits")
    End Function

    Protected Overrides Sub DoSomethingForOpen(index As Integer)
        ' The undo record is given the current set before it is replaced, so it receives the set
        ' being discarded; the new instance is then linked to the model before SetListContainers
        ' runs.
        UndoGroup.Add(New cUndoAboutToModify(Model.CurrentDisplayUnitSet))
        Model.CurrentDisplayUnitSet = New cDisplayUnitSet(Model.DisplayUnitSets(index))
        Model.CurrentDisplayUnitSet.Container = Model
        Model.CurrentDisplayUnitSet.SetListContainers()
        'fUnitsSet management:
        Dim f As fUnitsSet = TryCast(Me.Parent, fUnitsSet)
        ' The parent grid is refreshed only when this form is hosted inside an fUnitsSet;
        ' otherwise nothing else is updated.
        If f IsNot Nothing Then f.FillDataGrid()
    End Sub

    Protected Overrides Function GetSavePrompt() As String
        Return cI18N.GT("Enter a name to use for the saved named units set.", "fNamedSetUnits")
    End Function

    Protected Overrides Function GetNamedSetForSave() As cModelNamed
        ' Hands back a new instance built from the current set rather than the current set object
        ' itself.
        Return New cDisplayUnitSet(Model.CurrentDisplayUnitSet)
    End Function

    Protected Overrides Function GetRenamePrompt() As String
        Return cI18N.GT("Enter a new, unique name for the selected named units set.", "fNamedSetUnits")
    End Function
End Class
