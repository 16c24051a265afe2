Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' A file name; the grid edits it with a file dialog.
''' </summary>
Public Class PropertyItemFile
  Inherits PropertyItemString

#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New file item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As String)
    Me.Text = text
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As String, ByVal defaultValue As String)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region
End Class
End Namespace
