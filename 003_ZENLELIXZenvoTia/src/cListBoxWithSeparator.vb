''' <summary>
''' A list box whose items may have a separator line drawn above them. Every row is 3 pixels
''' taller than the font's item height, and rows with a separator one more.
''' </summary>
Public Class cListBoxWithSeparator
    Inherits ListBox

    Private ReadOnly m_Separated As New HashSet(Of Integer)

    Public Sub New()
        DrawMode = DrawMode.OwnerDrawVariable
    End Sub

    ''' <summary>Adds text as a new item with a separator line above it.</summary>
    Public Function AddStringWithSeparator(ByVal text As String) As Integer
        Dim index As Integer = Items.Add(text)
        m_Separated.Add(index)
        Return index
    End Function

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        e.ItemHeight = ItemHeight + 3 + If(m_Separated.Contains(e.Index), 1, 0)
        MyBase.OnMeasureItem(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Dim bounds As Rectangle = e.Bounds
            If m_Separated.Contains(e.Index) Then
                e.Graphics.DrawLine(SystemPens.ControlDark, bounds.Left, bounds.Top, bounds.Right, bounds.Top)
                bounds.Y += 1
            End If
            TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), e.Font, bounds, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        End If
        e.DrawFocusRectangle()
        MyBase.OnDrawItem(e)
    End Sub
End Class
