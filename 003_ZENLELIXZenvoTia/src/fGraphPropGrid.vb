Option Strict On
Option Explicit On

''' <summary>
''' The window of the graph's pop-up "Show Property Grid" item. cGraph sizes it, adds its property
''' grid and shows it owned by the graph's form; the graph's grid editors open their dialogs on it.
''' </summary>
''' <remarks></remarks>
Public Class fGraphPropGrid
    Inherits fFormBase

    Public Sub New( _
            ByVal graph As cGraph _
            )
        ' graph must not be Nothing, since its Model is read here; the window shares the graph's
        ' model so the editors' dialogs can take it as their parent.
        MyBase.New(graph.Model)
    End Sub
End Class
