' Base for commands a presenter offers. Each action carries a description, an optional target
' object name and child actions. Its Handler sends UI events to the presenter, whose ActionHandler
' calls the action's Execute.
Option Explicit On
Option Strict On

Public MustInherit Class cAction

	Sub New(ByVal description As String)
		Me.Description = description
		Me.ObjectName = Nothing
		Me.Presenter = Nothing
	End Sub

	Sub New(ByVal description As String, ByVal presenter As IPresenter)
		Me.Description = description
		Me.ObjectName = Nothing
		Me.Presenter = presenter
	End Sub

	Property Description As String

	Protected Property Presenter As IPresenter

	ReadOnly Property Handler As EventHandler
		Get
			' A new delegate is built on each read, and it needs a presenter. The description-only
			' constructor leaves Presenter as Nothing.
			Return New EventHandler(AddressOf Presenter.ActionHandler)
		End Get
	End Property

	Property ObjectName As String

	Property SubActions As List(Of cAction) = New List(Of cAction)

	Public Function HasSubActions() As Boolean
		Return SubActions.Count > 0
	End Function

	Public MustOverride Sub Execute()

End Class
