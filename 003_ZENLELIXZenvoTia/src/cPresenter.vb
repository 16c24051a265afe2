' Generic base presenter that links a view of type T to an object model and observes changes to
' the model. UI controls send events through ActionHandler, which runs the action carried by the
' sender. The IObserver members are private shims that forward to protected overridable hooks, all
' empty here. Subclasses react to common-to updates by overriding those hooks, and Display is
' likewise a no-op for them to fill.
Option Explicit On
Option Strict On

Public MustInherit Class cPresenter(Of T As IView)
	Implements IPresenter, IObserver

#Region " private attributes and internal variables"

	Public Property Model As cObjectModel Implements IPresenter.Model

	Protected Property View As T

#End Region

#Region " constructors and destructors"

	Public Sub New(ByVal view As T, ByVal model As cObjectModel)
		Me.View = view
		Me.Model = model
	End Sub

#End Region

#Region "Methods"

	Public MustOverride Function GetActions(ByVal objectName As String) As List(Of cAction)

	Private Function GetModel() As cObjectModel Implements IPresenter.GetModel
		Return Model
	End Function

	''' <summary>
	''' Display the data in the Model from the view
	''' </summary>
	''' <param name="doPartial">TRUE = Only update values in the view, do not update/create controls, FALSE = do everything</param>
	Public Overridable Sub Display(Optional ByVal doPartial As Boolean = False) Implements IPresenter.Display

	End Sub

#Region "Respond To Commands"
	Protected Sub ActionHandler(sender As Object, e As EventArgs)

		Dim acInt As IActionContainer = TryCast(sender, IActionContainer)
		If acInt IsNot Nothing Then
			' Senders that are not IActionContainer are ignored silently. For a container, the
			' action's Execute runs synchronously inside the event.
			acInt.Action.Execute()
		End If

	End Sub

	Private Sub IPresenter_ActionHandler(sender As Object, e As EventArgs) Implements IPresenter.ActionHandler
		Me.ActionHandler(sender, e)
	End Sub

	''' <summary>
	''' The observer answers are fixed: it is always alive, always allows observing and deleting the
	''' subject, and reports an info message built from an empty string.
	''' </summary>
	Private ReadOnly Property IsAlive As Boolean Implements IObserver.IsAlive
		Get
			Return True
		End Get
	End Property
	Private Function ObserverInfo() As cMessageInfo Implements IObserver.ObserverInfo
		Return New cMessageInfo("")
	End Function

	Private Function OkToDeleteSubject() As Boolean Implements IObserver.OkToDeleteSubject
		Return True
	End Function

	Private Function OkToObserveSubject() As Boolean Implements IObserver.OkToObserveSubject
		Return True
	End Function

	''' <summary>
	''' Reached through IObserver.OnCommonToChange. The base does nothing, so overrides need not
	''' call it.
	''' </summary>
	Protected Overridable Sub OnCommonToChange(changedObj As cModelBase, args As cCommonToChangeArgs)

	End Sub

	Private Sub IObserver_OnCommonToChange(changedObj As cModelBase, args As cCommonToChangeArgs) Implements IObserver.OnCommonToChange
		Me.OnCommonToChange(changedObj, args)
	End Sub
	Protected Overridable Sub CommonToUpdateRemoveAndAdd()
	End Sub

	Private Sub IObserver_CommonToUpdateRemoveAndAdd() Implements IObserver.CommonToUpdateRemoveAndAdd
		Me.CommonToUpdateRemoveAndAdd()

	End Sub

	Protected Overridable Sub CommonToUpdateRemoveOnly()

	End Sub

	Private Sub IObserver_CommonToUpdateRemoveOnly() Implements IObserver.CommonToUpdateRemoveOnly
		Me.CommonToUpdateRemoveOnly()
	End Sub

	Protected Overridable Sub CommonToUpdateAddOnly()

	End Sub

	Private Sub IObserver_CommonToUpdateAddOnly() Implements IObserver.CommonToUpdateAddOnly
		Me.CommonToUpdateAddOnly()
	End Sub

#End Region

#End Region


End Class
