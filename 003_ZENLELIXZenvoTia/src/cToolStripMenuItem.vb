Imports System.Drawing

''' <summary>
''' This class is used for holding extra info on MenuItem
''' </summary>
Public Class cToolStripMenuItem
	Inherits ToolStripMenuItem
	Implements IActionContainer

#Region "Action container  interface implementation"

	''' <summary>
	''' Reference to assigned cAction
	''' </summary>
	Private _Action As cAction
	''' <summary>
	''' Action assigned to this item through IActionContainer.
	''' </summary>
	Public Property Action() As cAction Implements IActionContainer.Action
		Get
			Return Me._Action
		End Get
		Set
			Me._Action = value
		End Set
	End Property

#End Region

	''' <summary>
	''' Default constructor.
	''' </summary>
	Public Sub New()
		MyBase.New()
		' Action starts as Nothing until it is assigned.
		Me.Action = Nothing
	End Sub

	''' <summary>
	''' Constructor. Initializes menu item fields.
	''' </summary>
	''' <param name="name">Item text</param>
	''' <param name="img">Item image (optional)</param>
	''' <param name="handler">Item click handler</param>
	Public Sub New(name As String, img As Image, handler As EventHandler)
		' Action is not set here and stays Nothing.
		MyBase.New(name, img, handler)
	End Sub

End Class
