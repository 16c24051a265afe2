Imports System.Windows.Forms
Partial Class ZenleLixLabel
Inherits Label

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

Public Sub New(container As System.ComponentModel.IContainer)
	MyClass.New()

	'
	'Required for Windows.Forms Class Composition Designer support
	'
	If (container IsNot Nothing) Then
		container.Add(Me)
	End If

End Sub

Public Sub New()
	MyBase.New()

	'This call is required by the Component Designer.
	InitializeComponent()

End Sub

	'Component overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			If disposing Then
				NormalFont.Dispose()
				SubscriptFont.Dispose()
				SuperScriptFont.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Component Designer
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub

End Class
