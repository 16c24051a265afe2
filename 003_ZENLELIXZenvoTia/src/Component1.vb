Imports System.ComponentModel

Class Component1
    Inherits System.ComponentModel.Component

    Private components As IContainer

    ''' <summary>
    ''' Adding the component to the container lets the container dispose it.
    ''' </summary>
    Public Sub New(container As IContainer)
		MyClass.New()

		If container IsNot Nothing Then
			container.Add(Me)
		End If
	End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose runs in Finally, so it still runs if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    'Do not modify the following procedure
    'Component can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
