' Paints a property's value in the grid as a check box, checked when the value is true and
' unchecked otherwise, and leaves editing to the base UITypeEditor.
Imports System.Drawing.Design

Namespace Common
Public Class cCheckBoxInPropertyGridEditor
    Inherits UITypeEditor


    Public Overrides Function GetPaintValueSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Sub PaintValue(e As System.Drawing.Design.PaintValueEventArgs)
        ControlPaint.DrawCheckBox(e.Graphics, e.Bounds, IIf(e.Value, ButtonState.Checked, ButtonState.Normal))
    End Sub

End Class
End Namespace
