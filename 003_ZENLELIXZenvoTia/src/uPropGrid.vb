Option Explicit On

Imports QuickAnalysis.Interfaces

Public Class uPropGrid

    ''' <summary>
    ''' Must be set before the control loads.
    ''' </summary>
    Public SelectedObject As Object = Nothing

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Loading without an object is refused with an exception.
        If SelectedObject Is Nothing Then
            Throw New cException(cException.eType.ErrorGeneral,
                                                          "SelectedObject is not specified")
        End If

        Me.PropertyGrid1.SelectedObject = SelectedObject
    End Sub


End Class
