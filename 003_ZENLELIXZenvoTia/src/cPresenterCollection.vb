' Presenter for collection views. When built, it registers itself as a common-to observer of both
' the model and its collection, and it redraws when the collection changes. It also provides
' nested actions that add, copy or delete items. Each action records its change as a new undo step
' on the model and then redraws the presenter fully.
Option Explicit On
Option Strict On

Public MustInherit Class cPresenterCollection(Of T As IViewCollection)
	Inherits cPresenter(Of T)
	Implements IPresenterCollection

	Sub New(ByVal view As T, ByVal model As cObjectModel)
		MyBase.New(view, model)
		' Registration runs inside the base constructor. Because of that, a subclass's Collection
		' override executes before the subclass's own field initializers and constructor body, and
		' it must not depend on them.
		CommonToUpdateAddOnly()
	End Sub

	Public Function GetObject(ByVal name As String) As cModelNamed
		' A negative index from GetIndex means the name is not present, and the method returns
		' Nothing.
		Dim index As Integer = Me.Collection.GetIndex(name)
		If index >= 0 Then
			Return Collection.Item(index)
		End If
		Return Nothing
	End Function

	Public MustOverride ReadOnly Property Collection As INamedCollection Implements IPresenterCollection.Collection

	Public MustOverride Function IsMainCategory(category As String) As Boolean Implements IPresenterCollection.IsMainCategory

	Protected Overrides Sub OnCommonToChange(changedObj As cModelBase, args As cCommonToChangeArgs)

		If changedObj Is Nothing Then Return
		If args Is Nothing Then Return

		' Only collection-level change args trigger a redraw: a partial pass that refreshes
		' values, then a full pass that rebuilds controls.
		If TypeOf (args) Is cCommonToChangeArgsCollectionBase Then
			Me.Display(True)
			Me.Display(False)
		End If

	End Sub

	Protected Overrides Sub CommonToUpdateRemoveOnly()
		Me.Model.CommonToRemove(Me)
		Me.Collection.CommonToRemove(Me)
	End Sub

	Protected Overrides Sub CommonToUpdateAddOnly()
		Me.Model.CommonToAdd(Me)
		Me.Collection.CommonToAdd(Me)
	End Sub

	Public MustInherit Class cActionCollection
		Inherits cAction


		Protected Overloads Property Presenter As IPresenterCollection
			Get
				Return CType(MyBase.Presenter, IPresenterCollection)
			End Get
			Set(value As IPresenterCollection)
				MyBase.Presenter = value
			End Set
		End Property

		Public Sub New(ByVal description As String, ByVal presenter As IPresenterCollection)
			MyBase.New(description, presenter)
		End Sub
	End Class

	Public MustInherit Class cActionAddNew
		Inherits cActionCollection


		Sub New(ByVal description As String, ByVal presenter As IPresenterCollection)
			MyBase.New(description, presenter)
		End Sub

		Public Overrides Sub Execute()
			Dim newIndex As Integer = -1
			' The undo step is started and the add is recorded in one chain, which makes the
			' insertion undoable. The object comes from the subclass's GetNewObject, and newIndex
			' is passed as -1 for cUndoAdd to handle.
			Me.Presenter.GetModel.StartNextUndo(cI18N.GT("Add New from Model Explorer")).Add(New cUndoAdd(Me.Presenter.Collection, Me.GetNewObject, newIndex))
			CType(Me.Presenter, IPresenter).Display(False)
		End Sub

		Public MustOverride Function GetNewObject() As cModelNamed

	End Class

	Public Class cActionDelete
		Inherits cActionCollection


		Sub New(ByVal presenter As IPresenterCollection)
			MyBase.New(cI18N.GT("Delete"), presenter)
		End Sub

		Public Overrides Sub Execute()
			' If ObjectName is not in the collection, the index is negative and nothing happens,
			' not even a redraw.
			Dim Index As Integer = Me.Presenter.Collection.GetIndex(Me.ObjectName)
			If Index >= 0 Then
				Me.Presenter.GetModel.StartNextUndo(cI18N.GT("Delete from Model Explorer")).Add(New cUndoKill(Me.Presenter.Collection, Index))
				CType(Me.Presenter, IPresenter).Display(False)
			End If
		End Sub
	End Class

	Public Class cActionAddCopy
		Inherits cActionCollection


		Sub New(ByVal presenter As IPresenterCollection)
			MyBase.New(cI18N.GT("Add Copy"), presenter)
		End Sub

		Public Overrides Sub Execute()
			Dim Index As Integer = Me.Presenter.Collection.GetIndex(Me.ObjectName)
			If Index >= 0 Then
				' The item at Index is cloned, and the clone is handed to cUndoAdd together with
				' that same Index.
				Me.Presenter.GetModel.StartNextUndo(cI18N.GT("Add Copy from Model Explorer")).Add(New cUndoAdd(Me.Presenter.Collection, cObjectFactory.Clone(Of cModelNamed)(Me.Presenter.Collection.Item(Index)), Index))
				CType(Me.Presenter, IPresenter).Display(False)
			End If
		End Sub
	End Class

End Class
