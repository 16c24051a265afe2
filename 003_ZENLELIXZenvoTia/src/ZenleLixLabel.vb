' A Label that paints its own text instead of the base label text: a main string at the top-left
' in an 8-point font, then optional superscript and subscript strings in 5-point fonts. Each extra
' string starts where the measured main text ends horizontally and half the main text's height
' down. Both extras use that same point, and all text is black.
Imports System.Drawing
Imports System.Windows.Forms
Public Partial Class ZenleLixLabel
Inherits Label

	Public NormalText As String
	Public SubScriptText As String
	Public SuperScriptText As String

	Private NormalFont As New Font("Microsoft Sans Serif", 8.0F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
	Private SubscriptFont As New Font("Microsoft Sans Serif", 5.0F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
	Private SuperScriptFont As New Font("Microsoft Sans Serif", 5.0F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			' GenericTypographic with an unbounded layout size gives a tight measurement, which is
			' then rounded to whole pixels. For example, 40.6 by 12.4 becomes 41 by 12, so the
			' extras are drawn at x=41, y=6 (integer division of 12 by 2).
			Dim normalTextSize As Size = Size.Round(e.Graphics.MeasureString(NormalText, NormalFont, New Size(Integer.MaxValue, Integer.MaxValue), StringFormat.GenericTypographic))
			e.Graphics.DrawString(NormalText, NormalFont, Brushes.Black, 0, 0, StringFormat.GenericTypographic)
			If SuperScriptText <> "" Then
				e.Graphics.DrawString(SuperScriptText, SuperScriptFont, Brushes.Black, normalTextSize.Width, normalTextSize.Height \ 2, StringFormat.GenericTypographic)
			End If
			If SubScriptText <> "" Then
				e.Graphics.DrawString(SubScriptText, SubscriptFont, Brushes.Black, normalTextSize.Width, normalTextSize.Height \ 2, StringFormat.GenericTypographic)
			End If
		End Sub
	End Class
