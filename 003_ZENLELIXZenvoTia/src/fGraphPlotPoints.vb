Option Strict On
Option Explicit On

''' <summary>
''' This form edits the X and Y values of a plot function's points as a table.
''' </summary>
''' <remarks></remarks>
Public Class fGraphPlotPoints
    Inherits fTableList

    Public Sub New( _
            ByVal model As cModel _
            )
        MyBase.New(model)
    End Sub

    Protected Overrides Sub InitializeForm()
        Me.Text = cI18N.GT("Graph Plot Points", "fGraphPlotPoints")
    End Sub
End Class
