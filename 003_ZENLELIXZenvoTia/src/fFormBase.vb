Imports System.ComponentModel

Partial Public Class fFormBase
    Inherits fFormBaseZero
    Implements IObserver

#Region "Basic Properties of fFormBase class"
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region 'Basic Properties of fFormBase class


#Region "Basic Properties of Undo System"
    '*** Undo system **********************************************************************************************************
    ' By convention we only record an undo when OK'd.  However, sometimes the form allows for changes and changes when
    '   each item is editted with a text box.  In this situation we need to underline the entire form on the first change to an 
    '   edit box and the undo (since this change may be cancelled).
    '   Fortunately, these changes will generally get bundled into one undo. However, if something else gets change during this period,
    '   this doesn't create a new undo since a new undo hasn't been stated (i.e. since this is the current undo group).
    '   In these cases we push a current Undo onto the stack and record the fact that this is needed.
    '   If a form is cancelled we then pop off the current undo resulting from this form and execute the undoes (thereby cancelling
    '   any changes to the model that have occurred).  Note, there is always a current Undo even if this recording of the form started an undo.
    '   If the form is OK'd we break the link between this undo and the object it associated itself with (done only once in this case).
    '   This breaks the link between this undo and the form.  When the form is first changed again, we again put another undo on the stack
    '   (which breaks the link formed by cancelling of the form.
    Private m_UndoGroup As cUndoGroup

    Protected m_UndoText As String
    Private m_UndoGroupDummy As New cUndoGroupDummy


    Public WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
#End Region 'Basic Properties of Undo System

#Region "Parent and Model Adjusters"
    Private m_Parent As fFormBase
    Private m_Model As cModel
#End Region 'Parent and Model Adjusters


#Region "Undo Adjusters"

#End Region 'Undo Adjusters
    Public UseCHMHelpOnly As Boolean

    Public Shared ListBoxEditorDatas As New List(Of cListBoxEditorData)
    Public Shared CurrentProgramIcon As System.Drawing.Icon = Nothing

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        components = New System.ComponentModel.Container

        'Add this after the components variable is created.  ***

        HelpProvider1 = New System.Windows.Forms.HelpProvider
        ToolTip1 = New System.Windows.Forms.ToolTip
        ' Adding the tooltip to components makes Dispose release it along with the form.
        components.Add(ToolTip1)

        ' The icon is changed only when a shared program icon has been set.
        If (Nothing Is CurrentProgramIcon) = False Then
            Icon = CurrentProgramIcon
            ShowIcon = True
        End If

        m_Parent = Nothing
        m_Model = Nothing

        m_UndoGroup = Nothing
        m_UndoText = ""

        ' For this program name, help requests are left to the default handling of the CHM file,
        ' as Me_HelpRequested shows.
        If xProject.ProgramName = "SAP2000" Then
            UseCHMHelpOnly = True
        End If

        SkipEvent = False
        CurrentTextBoxValue = ""
        CurrentTextBox = Nothing
        ValidationWasSuccessful = False
        SkipValidated = False

    End Sub

    ''' <summary>
    ''' A missing model is allowed only while the application has no model set.
    ''' </summary>
    Public Sub New(ByVal model As cModel)
        ' The default constructor runs first, so every field already has its default before the
        ' model is stored.
        Me.New()  'Call the default constructor

        If model Is Nothing AndAlso xApplication.ModelIsSet Then
            Throw New cException(cException.eType.NullPointer)
        End If

        m_Model = model
    End Sub

    '***********************************************************************************************
    '* fFormBase.Parent                                                                            *
    '*  PURPOSE: Used only for "subform", i.e. a form associated with another form               *
    '*           In this case, the model is inherited from the parent.
    '*  INPUT:  m_Parent                                                                         *
    '*  OUTPUT: m_Model                                                                          *
    '*  OTHER:   Call this explicitly (cannot be called from new) since the form fields
    '*              need to be defined.
    '***********************************************************************************************
    Public Property Parent() As fFormBase
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As fFormBase)
            m_Parent = Value
            ' A form that already has a model must share it with its parent. A form without one
            ' takes the parent's model.
            If Not m_Model Is Nothing AndAlso Not m_Model Is Value.m_Model Then
                Throw New cException(cException.eType.General, "Parent form cannot belong to a different model")
            End If
            m_Model = m_Parent.m_Model
        End Set
    End Property

    Public ReadOnly Property Model() As cModel
        Get
            Return m_Model
        End Get
    End Property

#Region "Undo system"
    '*** Undo system ********************************************************************************************
    'Setup undo for the fFormBase class only if we have a model and the undo is not to be suppressed.
    Protected Overridable ReadOnly Property UndoGroup() As cUndoGroup
        Get
            ' With no model there is nothing to undo into, so a dummy group is handed back and
            ' callers can record without checking for Nothing.
            If Me.Model Is Nothing Then Return m_UndoGroupDummy
            If m_UndoGroup Is Nothing Then
                ' An empty undo text falls back to "Undo". Outside release builds it also throws,
                ' but only on the first access, because the text is already set by the time of the
                ' throw.
                If m_UndoText = "" Then
                    m_UndoText = "Undo"
                    If Not xGlobal.ProgramForRelease Then Throw New cException(cException.eType.Programming, "Undo text not set")
                End If
                ' A subform always uses this text, even if the form set its own.
                If Not m_Parent Is Nothing Then
                    m_UndoText = "Secondary Form Undo"
                End If


                ' The group is started lazily on the first access and then reused until
                ' ResetUndoGroup. A form that never records anything therefore never starts an
                ' undo.
                m_UndoGroup = Model.StartNextUndo(New cUndoGroupForm(m_UndoText))

            End If
            Return m_UndoGroup
        End Get
    End Property

    ''' <summary>
    ''' The delegate defers the call, so passing it along does not start a group; only invoking it
    ''' does.
    ''' </summary>
    Protected ReadOnly Property UndoGroupDelegate() As Func(Of cUndoGroup)
        Get
            Return Function() UndoGroup()
        End Get
    End Property

    ''' <summary>
    ''' This form's group is made current before UndoForm, so the undo acts on this form's changes
    ''' and not on whatever group happens to be current. A form that never touched the undo system
    ''' does nothing here.
    ''' </summary>
    Protected Sub CheckUndoForCancel()
        If Not m_UndoGroup Is Nothing AndAlso Not Model Is Nothing Then
            Me.Model.SetCurrentUndo(m_UndoGroup)

            Model.UndoForm()

        End If

    End Sub

    ''' <summary>
    ''' Only a form without a parent drops its group when the group is empty; a subform leaves its
    ''' group in place.
    ''' </summary>
    Protected Sub CheckUndoForOK()
        'Erase the undos recorded to this point for this form.
        If Not m_UndoGroup Is Nothing AndAlso Not Model Is Nothing Then
            Me.Model.SetCurrentUndo(m_UndoGroup)
            If Parent Is Nothing Then
                Model.RemoveCurrentUndoIfEmpty()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The next access to UndoGroup starts a new group.
    ''' </summary>
    Protected Sub ResetUndoGroup()
        m_UndoGroup = Nothing
    End Sub

#End Region 'Undo system ***********************************************************************************

#Region "IObserver Implementation"
    Private ReadOnly Property IAlive() As Boolean Implements IObserver.IsAlive
        Get
            Return True
        End Get
    End Property


    Private Function ISubjectMustDie() As Boolean Implements IObserver.OkToDeleteSubject
        Return True
    End Function


    Overridable Sub CommonToUpdateRemoveAndAdd() Implements IObserver.CommonToUpdateRemoveAndAdd


    End Sub

    Overridable Sub CommonToUpdateRemoveOnly() Implements IObserver.CommonToUpdateRemoveOnly


    End Sub

    Overridable Sub CommonToUpdateAddOnly() Implements IObserver.CommonToUpdateAddOnly


    End Sub

    Public Overridable Sub OnCommonToChange(ByVal changedObj As cModelBase, ByVal args As cCommonToChangeArgs) _
                 Implements IObserver.OnCommonToChange
        ' Both arguments can be Nothing, so overrides should guard the same way.
        If changedObj Is Nothing OrElse args Is Nothing Then
            Return  'could occur with validation setting
        End If
    End Sub

    Protected Overridable Sub CommonToUpdate()


    End Sub
#End Region 'IObserver Implementation

#Region "IObserver Functions"
    Public Overridable Function OkToObserveSubject() As Boolean _
                        Implements IObserver.OkToObserveSubject
        Return True
    End Function

    Public Function ObserverInfo() As cMessageInfo Implements IObserver.ObserverInfo
        Return Nothing
    End Function
#End Region 'IObserver Functions

#Region "Text Double Click Functions"
    Public Shared Function TextBoxDoubleClickShared(ByVal myModel As cModel, ByRef EventSender As System.Windows.Forms.TextBox, Optional ByVal SkipShiftKeyDownCheck As Boolean = False) As Boolean

        ' Without Shift held, False is returned so the caller can treat this as an ordinary
        ' double-click.
        If (False = SkipShiftKeyDownCheck) AndAlso (My.Computer.Keyboard.ShiftKeyDown = False) Then
            Return False
        End If

        Dim DisplayTypeEnum As cDisplayUnit.eType

        Try
            ' The Tag must hold an eType name or number. Enum.Parse also accepts any numeric
            ' string, e.g. "999", hence the IsDefined check.
            DisplayTypeEnum = CInt(System.Enum.Parse(GetType(cDisplayUnit.eType), CStr(EventSender.Tag)))
            If (False = System.Enum.IsDefined(GetType(cDisplayUnit.eType), DisplayTypeEnum)) Then
                Return False
            ElseIf (cDisplayUnit.UnitsTypeIsText(DisplayTypeEnum) = True) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Dim SimpleValue_INT As Integer
        Try
            ' Text that is not a number opens the calculator at 0.
            xApplication.Calculator.Settings.CalculatorInput = xMath.CDblX(EventSender.Text)
        Catch ex As Exception
            xApplication.Calculator.Settings.CalculatorInput = 0
        End Try

        xApplication.Calculator.Settings.CalculatorUnitType = DisplayTypeEnum

        Dim CurrentDisplayUnitSet As cDisplayUnitSet
        If myModel IsNot Nothing Then
            CurrentDisplayUnitSet = myModel.CurrentDisplayUnitSet
        Else
            ' A single default unit set is shared by every call that has no model.
            Static Dummy As New cDisplayUnitSet
            CurrentDisplayUnitSet = Dummy
        End If


        ' The calculator works in the units the current display set uses for this type.
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = CurrentDisplayUnitSet(DisplayTypeEnum).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = CurrentDisplayUnitSet(DisplayTypeEnum).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = CurrentDisplayUnitSet(DisplayTypeEnum).Temperature
        xApplication.Calculator.Settings.LengthUnitSpecial = CurrentDisplayUnitSet(DisplayTypeEnum).LengthUnitSpecial

        ' When only units are wanted the calculator is not shown, but the result is still written
        ' back below unless FormCancelled is set.
        If xApplication.Calculator.GettingUnitsOnly = False Then
            xApplication.Calculator.ShowCalculator()
        End If

        If (FormCancelled = False) Then

            ' An integer box gets the result as a whole number, put back as text.
            If (DisplayTypeEnum = cDisplayUnit.eType.UnitlessInteger) Then
                SimpleValue_INT = xMath.SetDoubleToInt32(xMath.CDblX(xApplication.Calculator.Settings.CalculatorResult))
                xApplication.Calculator.Settings.CalculatorResult = CStr(SimpleValue_INT)
            End If

            EventSender.Text = xApplication.Calculator.Settings.CalculatorResult
            xGlobal.SapDoEvents()

            'Remove selection, otherwise it looks weird
            EventSender.SelectionStart = 0
            EventSender.SelectionLength = 0
        End If

        ' True means the double-click was consumed, even when the calculator was cancelled.
        Return True

    End Function

    ''' <summary>
    ''' A form with no model falls back to the application's object model.
    ''' </summary>
    Public Function TextBoxDoubleClick(ByRef EventSender As System.Windows.Forms.TextBox, Optional ByVal SkipShiftKeyDownCheck As Boolean = False) As Boolean
        Dim myModel As cModel = Me.Model
        If myModel Is Nothing Then
            myModel = xApplication.ObjectModel
        End If
        Return TextBoxDoubleClickShared(myModel, EventSender, SkipShiftKeyDownCheck)
    End Function
#End Region 'Text Double Click Functions

#Region "Help for ToolTips"
    Private Sub Me_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Leaving Handled False lets the request go on to the default help handling.
        If UseCHMHelpOnly = True Then
            hlpevent.Handled = False
            Return
        End If
        ' The help keyword must be integer text, otherwise CInt throws. Handled is set only when
        ' the online help was shown.
        If modHelpViewer.OnLineURL(CInt(Me.HelpProvider1.GetHelpKeyword(Me))) = True Then
            hlpevent.Handled = True
        End If
    End Sub

    Protected Sub SetHelpExternal()
        xApplication.ProgramControl.SetHelpExternal(Me, Me.HelpProvider1)
    End Sub

#End Region '

End Class 'fFormBase
