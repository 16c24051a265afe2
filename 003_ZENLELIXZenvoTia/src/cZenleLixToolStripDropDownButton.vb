' A ToolStripDropDownButton that paints itself: a rounded border, a face fill, a drop arrow, a
' centered 16x16 image and text. OnMouseEnter and OnMouseLeave set a hover flag and invalidate the
' button. Painting first walks up to the containing form and uses hover colours only when that
' form, or its parent form, is the active form. Arrow and text offsets are scaled by
' fFormBaseZero.dpi_ScaleX and dpi_ScaleY. A shared FormMouseMove helper sets the same kind of
' hover flag on disabled cZenleLixToolStripButton items.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Public Class cZenleLixToolStripDropDownButton
	Inherits ToolStripDropDownButton

	Private components As System.ComponentModel.IContainer

	Public Sub New(container As System.ComponentModel.IContainer)
		MyClass.New()

		'
		'Required for Windows.Forms Class Composition Designer support
		'
		If (container IsNot Nothing) Then
			container.Add(Me)
		End If

	End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

	End Sub


	'Component overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Component Designer
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub

	Private _m_MouseHovering As Boolean = False
	Private Property m_MouseHovering() As Boolean
		Get
			Return _m_MouseHovering
		End Get
		Set(value As Boolean)
			_m_MouseHovering = value
		End Set
	End Property
	Protected Overrides Sub OnPaint(e As PaintEventArgs)
		' The base paint runs first, so everything below is drawn on top of it.
		MyBase.OnPaint(e)

        Dim i2, i4 As Integer

		Dim brush As SolidBrush
		Dim pn As Pen
		Dim tempControl As Control
		Dim foundForm As Form
        Dim iX(3), iY(3) As Integer
		Dim TextRect, PaintArea As Rectangle
		Dim Points(2) As Point
        Dim i, wDiameter As Integer
		Dim FoundChildActiveForm As Boolean

		' i4 is the top and side margin, i2 the bottom margin, and i the corner radius, so each
		' corner arc is 6 pixels across.
		i4 = 2
		i2 = 2
		i = 3

		wDiameter = 2 * i

		' The item's Graphics origin is its own top-left corner, so the paint area starts at 0,0
		' rather than at Bounds.Location.
		PaintArea.X = 0
		PaintArea.Y = 0
		PaintArea.Width = Bounds.Width
		PaintArea.Height = Bounds.Height


		FoundChildActiveForm = False

		' Walks from the owning strip up the parent chain to the first Form and then stops. The
		' flag is set only if that form is the active form or its ParentForm is.
		tempControl = Parent
		If Form.ActiveForm IsNot Nothing Then
			Do
				If TypeOf tempControl Is Form Then
					foundForm = CType(tempControl, Form)
					' ActiveForm is read again on each pass, and the loop exits if it has become
					' Nothing.
					If Form.ActiveForm Is Nothing Then
						Exit Do
					End If
					If foundForm Is Form.ActiveForm Then
						FoundChildActiveForm = True
					ElseIf foundForm.ParentForm Is Form.ActiveForm Then
						FoundChildActiveForm = True
                    End If
                    Exit Do
                End If
                tempControl = tempControl.Parent
				If tempControl Is Nothing Then
					Exit Do
				End If
			Loop
		End If

		If m_MouseHovering Then
            brush = New SolidBrush(Owner.BackColor)
            ' Paints four margin strips in the owner's back colour around the face. For a 50x24
            ' button these are: top 50x2 at y=0, bottom 50x2 at y=22, left 2x20 at (0,2) and right
            ' 2x20 at (48,2).
            If FoundChildActiveForm Then
                iX(0) = PaintArea.X
                iY(0) = PaintArea.Y
                iX(1) = PaintArea.X + PaintArea.Width
                iY(1) = PaintArea.Y
                iX(2) = PaintArea.X + PaintArea.Width
                iY(2) = PaintArea.Y + PaintArea.Height
                iX(3) = PaintArea.X
                iY(3) = PaintArea.Y + PaintArea.Height

            TextRect = New System.Drawing.Rectangle(iX(0), iY(0), iX(1) - iX(0), i4)
			e.Graphics.FillRectangle(brush, TextRect)
			TextRect = New System.Drawing.Rectangle(iX(0), iY(3) - i2, iX(1) - iX(0), i2)
			e.Graphics.FillRectangle(brush, TextRect)
			TextRect = New System.Drawing.Rectangle(iX(0), iY(0) + i4, i4, iY(3) - iY(0) - i4 - i2)
			e.Graphics.FillRectangle(brush, TextRect)
			TextRect = New System.Drawing.Rectangle(iX(1) - i4, iY(0) + i4, i4, iY(3) - iY(0) - i4 - i2)
			e.Graphics.FillRectangle(brush, TextRect)
		Else
			' When hovering outside the active form, the whole area takes the owner's back colour.
			e.Graphics.FillRectangle(brush, PaintArea)
		End If
			brush.Dispose()
        End If

        ' The inner corners are inset by i4 on the left, right and top, and by i2 at the bottom.
        ' For 50x24 they are (2,2), (48,2), (48,22) and (2,22), which gives a 46x20 face.
        iX(0) = PaintArea.X + i4
		iY(0) = PaintArea.Y + i4
		iX(1) = PaintArea.X + PaintArea.Width - i4
		iY(1) = PaintArea.Y + i4
		iX(2) = PaintArea.X + PaintArea.Width - i4
		iY(2) = PaintArea.Y + PaintArea.Height - i2
		iX(3) = PaintArea.X + i4
		iY(3) = PaintArea.Y + PaintArea.Height - i2

		TextRect = New System.Drawing.Rectangle(iX(0), iY(0), iX(1) - iX(0), iY(3) - iY(0))
		' The face is highlighted only when hovering, in the active form and enabled; the border
		' colour below does not check Enabled.
		If m_MouseHovering And FoundChildActiveForm And Enabled Then
			brush = New SolidBrush(Color.FromKnownColor(KnownColor.ButtonHighlight))
		Else
			brush = New SolidBrush(Color.FromKnownColor(KnownColor.ButtonFace))
		End If
		e.Graphics.FillRectangle(brush, TextRect)
		brush.Dispose()

		If m_MouseHovering And FoundChildActiveForm Then
            pn = New Pen(Color.FromKnownColor(KnownColor.Highlight))
            brush = New SolidBrush(Color.FromKnownColor(KnownColor.Highlight))
        Else
			pn = New Pen(Color.FromKnownColor(KnownColor.ControlDarkDark))
			brush = New SolidBrush(Color.FromKnownColor(KnownColor.ControlDarkDark))
		End If
		' Each edge stops i pixels short of its corners, and the arcs of diameter 2*i close the
		' gaps. Their start angles, 180, 270, 0 and 90, select the top-left, top-right,
		' bottom-right and bottom-left quarters.
		e.Graphics.DrawLine(pn, iX(0) + i, iY(0), iX(1) - i, iY(1))
        e.Graphics.DrawLine(pn, iX(1), iY(1) + i, iX(2), iY(2) - i)
        e.Graphics.DrawLine(pn, iX(3) + i, iY(3), iX(2) - i, iY(2))
        e.Graphics.DrawLine(pn, iX(0), iY(0) + i, iX(3), iY(3) - i)

		e.Graphics.DrawArc(pn, iX(0), iY(0), wDiameter, wDiameter, 180, 90)
		e.Graphics.DrawArc(pn, iX(1) - wDiameter, iY(1), wDiameter, wDiameter, 270, 90)
		e.Graphics.DrawArc(pn, iX(2) - wDiameter, iY(2) - wDiameter, wDiameter, wDiameter, 0, 90)
		e.Graphics.DrawArc(pn, iX(3), iY(3) - wDiameter, wDiameter, wDiameter, 90, 90)
		pn.Dispose()
		brush.Dispose()

		' The arrow's base runs from 17 to 9 scaled pixels left of the inner right edge, 1 pixel
		' above the vertical middle, with its tip 4 down. At scale 1 with the 50x24 example this
		' gives (31,11), (39,11) and (35,15).
		Points(0).X = iX(1) - CInt(17 * fFormBaseZero.dpi_ScaleX)
		Points(0).Y = CInt((iY(1) + iY(2)) / 2 - 1 * fFormBaseZero.dpi_ScaleY)
		Points(1).X = iX(1) - CInt(9 * fFormBaseZero.dpi_ScaleX)
		Points(1).Y = Points(0).Y
		Points(2).X = CInt((Points(0).X + Points(1).X) / 2)
        Points(2).Y = Points(0).Y + CInt(4 * fFormBaseZero.dpi_ScaleY)

        If Enabled Then
            pn = New Pen(Color.FromKnownColor(KnownColor.ControlText))
            brush = New SolidBrush(Color.FromKnownColor(KnownColor.ControlText))
        Else
			pn = New Pen(Color.FromKnownColor(KnownColor.DimGray))
			brush = New SolidBrush(Color.FromKnownColor(KnownColor.DimGray))
		End If
		e.Graphics.FillPolygon(brush, Points)
		e.Graphics.DrawPolygon(pn, Points)
		pn.Dispose()
		brush.Dispose()

		' The image is always drawn at 16x16, centered in the face; for a 46x20 face it lands at
		' (17,4).
		If Image IsNot Nothing Then
			e.Graphics.DrawImage(Image, iX(0) + CInt((TextRect.Width - 16) / 2), iY(0) + CInt((TextRect.Height - 16) / 2), 16, 16)
		End If

		' Text that is only whitespace is skipped.
		If Text IsNot Nothing AndAlso Trim(Text) <> "" Then
			Dim TextSize As SizeF = e.Graphics.MeasureString(Text, Font)
			If Enabled Then
				brush = New SolidBrush(Color.FromKnownColor(KnownColor.ControlText))
			Else
				brush = New SolidBrush(Color.FromKnownColor(KnownColor.DimGray))
			End If
			' The text is centered in the face, then shifted 5 scaled pixels left, away from the
			' arrow.
			e.Graphics.DrawString(Text, Font, brush, CInt(iX(0) - 5 * fFormBaseZero.dpi_ScaleX + TextRect.Width / 2 - TextSize.Width / 2), CInt(iY(0) + TextRect.Height / 2 - TextSize.Height / 2))
			brush.Dispose()
		End If

	End Sub

	Protected Overrides Sub OnMouseEnter(e As EventArgs)
		MyBase.OnMouseEnter(e)

		m_MouseHovering = True
		' Invalidate makes the hover change show on the next paint.
		Invalidate()

	End Sub

	Protected Overrides Sub OnMouseLeave(e As EventArgs)
		MyBase.OnMouseLeave(e)

		m_MouseHovering = False
		Invalidate()

	End Sub

	''' <summary>
	''' Setting this property does not repaint, so the caller must call Invalidate, as FormMouseMove
	''' does.
	''' </summary>
	Public Property MouseHovering() As Boolean
		Get
			Return m_MouseHovering
		End Get
		Set(value As Boolean)
			m_MouseHovering = value
		End Set
	End Property

	''' <summary>
	''' Only looks at ToolStrips placed directly in myForm.Controls and only at disabled
	''' cZenleLixToolStripButton items. It returns as soon as one item is marked, so later strips are
	''' not scanned in that call.
	''' </summary>
	Public Shared Sub FormMouseMove(myForm As System.Windows.Forms.Form)

		Dim newS As cZenleLixToolStripButton
		Dim tempItem As System.Windows.Forms.ToolStripItem
		Dim activeItem As System.Windows.Forms.ToolStripItem
		For Each myControl As System.Windows.Forms.Control In myForm.Controls
			If TypeOf myControl Is System.Windows.Forms.ToolStrip Then
				Dim ts As System.Windows.Forms.ToolStrip = CType(myControl, System.Windows.Forms.ToolStrip)
				' Clears a hover flag left on a disabled button and repaints it. Only the first
				' such button in each strip is cleared.
				For Each tempItem In ts.Items
					If tempItem IsNot Nothing AndAlso tempItem.Enabled = False AndAlso TypeOf tempItem Is cZenleLixToolStripButton = True Then
						newS = CType(tempItem, cZenleLixToolStripButton)
						If newS.MouseHovering Then
							newS.MouseHovering = False
							newS.Invalidate()
							Exit For
						End If
					End If
				Next
				' The cursor's screen position is converted to the strip's client coordinates, so
				' GetItemAt can find the item under it, or Nothing.
				Dim location As Point = ts.PointToClient(System.Windows.Forms.Cursor.Position)
				activeItem = ts.GetItemAt(location)
				If activeItem IsNot Nothing AndAlso activeItem.Enabled = False AndAlso TypeOf activeItem Is cZenleLixToolStripButton = True Then
					newS = CType(activeItem, cZenleLixToolStripButton)
					newS.MouseHovering = True
					newS.Invalidate()
					Exit Sub
				End If
			End If
		Next

	End Sub

End Class
