''' <summary>
''' Re-raises each PropertyValueChanged event from its PropertyGridX1 control as its own public
''' event, passing the sender and arguments unchanged, so that containing code can react to grid
''' edits.
''' </summary>
Public Class fPropGridXBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Event PropertyGridX1PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

    Private Sub PropertyGridX1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGridX1.PropertyValueChanged
        RaiseEvent PropertyGridX1PropertyValueChanged(s, e)
    End Sub
End Class
