' An owner-drawn combo box for a DataGridView that paints each item in black text on the grid's
' current cell background color.
Imports System.Windows.Forms
Imports System.Drawing
Public Class cComboBox
  Inherits System.Windows.Forms.ComboBox
  ''' <summary>
  ''' The datagridview the combo box is in
  ''' </summary>
  ''' 
  Dim m_DatGrid As DataGridView
  Sub New(datGrid As DataGridView)
    m_DatGrid = datGrid
    AddHandler DrawItem, AddressOf ComboBox_DrawItem
    MyBase.DrawMode = DrawMode.OwnerDrawFixed
  End Sub
  Private Sub ComboBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
    Dim g = e.Graphics
    If e.Index >= 0 Then
      Dim s As String = Items(e.Index).ToString()
      ' The grid must have a current cell whenever items are drawn, because its inherited style
      ' supplies the background.
      Dim backBrushColor As Color = m_DatGrid.CurrentCell.InheritedStyle.BackColor
      BackColor = backBrushColor
      Dim bkBrush As New SolidBrush(backBrushColor)
      e.Graphics.FillRectangle(bkBrush, e.Bounds)
      bkBrush.Dispose()
      g.DrawString(s, e.Font, Brushes.Black, e.Bounds)
      e.DrawFocusRectangle()

    End If
  End Sub
End Class
