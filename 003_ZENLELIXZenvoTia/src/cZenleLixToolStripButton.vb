''' <summary>
''' Overridden so that we can do whatever we want with the button functionality
''' below.  
''' </summary>
Public Class cZenleLixToolStripButton
	Inherits System.Windows.Forms.ToolStripButton

#Region "Constructor"
	''' <summary>
	''' Constructor.  Required so that we can set the image to none in most cases.
	''' </summary>
	''' <param name="container">The container use to hold this.</param>
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New(ByVal container As System.ComponentModel.IContainer)
		MyClass.New()

		' Required for Windows.Forms Class Composition Designer support
		If (container IsNot Nothing) Then
			container.Add(Me)
		End If

	End Sub
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call.

	End Sub

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not (components Is Nothing) Then components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region
	Private _m_MouseHovering As Boolean = False
	Private Property m_MouseHovering As Boolean
		Set(ByVal value As Boolean)
			_m_MouseHovering = value
		End Set
		Get
			Return _m_MouseHovering
		End Get
	End Property
	''' <summary>
	''' Draws a rounded frame inset 2 px at left, top and right, and 4 px at the bottom. For a 40x24
	''' button the inner area is 36x18 at (2,2), with corner arcs of radius 3 (a 6x6 box).
	''' </summary>
	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

		'Call the base class 
		MyBase.OnPaint(e)

		'Get the geometry of the control
		Dim nBorderWidth As Integer = 2
		Dim nCornerWidth As Integer = 4
		Dim nCorner As Integer = 3
		Dim nCorner2 As Integer = 2 * nCorner
		Dim rControl As Rectangle = New Rectangle(0, 0, Me.Bounds.Width, Me.Bounds.Height)
		Dim aFormPoints(3) As Integer
		Dim aFormPointsy(3) As Integer

		'See if the parent form is currently active
		Dim bParentFormIsActiveForm As Boolean = False
		Dim control_ As Control
		control_ = Me.Parent
		' Walks up the parents to the first Form. It counts as active if it is the active form or
		' if its MDI parent is.
		If Form.ActiveForm IsNot Nothing Then
			Do
				If TypeOf control_ Is Form Then
					Dim form_ As Form 'Must be a form
					form_ = CType(control_, Form) 'So can do a comparison

					'This seems strange for VS2008 but can assume trouble
					If Form.ActiveForm Is Nothing Then Exit Do

					If form_ Is Form.ActiveForm Then
						bParentFormIsActiveForm = True
					ElseIf form_.ParentForm Is Form.ActiveForm Then
						'MDI Child
						bParentFormIsActiveForm = True
					End If

					'Done
					Exit Do
				End If
				control_ = control_.Parent

				If control_ Is Nothing Then Exit Do
			Loop
		End If

		'Background
		If m_MouseHovering Then
			' While hovering, paints the margin around the frame in the owner's back color. For
			' 40x24 that is a 2 px top band, a 4 px bottom band and 2 px side columns 18 px tall.
			Dim brFormBackground As SolidBrush = New SolidBrush(Me.Owner.BackColor)
			If bParentFormIsActiveForm Then
				'Do some corner cute-up
				aFormPoints(0) = rControl.X
				aFormPointsy(0) = rControl.Y
				aFormPoints(1) = rControl.X + rControl.Width
				aFormPointsy(1) = rControl.Y
				aFormPoints(2) = rControl.X + rControl.Width
				aFormPointsy(2) = rControl.Y + rControl.Height
				aFormPoints(3) = rControl.X
				aFormPointsy(3) = rControl.Y + rControl.Height
				Dim rFormBackground As Rectangle
				rFormBackground = New Rectangle(aFormPoints(0), aFormPointsy(0), aFormPoints(1) - aFormPoints(0), nBorderWidth)
				e.Graphics.FillRectangle(brFormBackground, rFormBackground)
				rFormBackground = New Rectangle(aFormPoints(0), aFormPointsy(3) - nCornerWidth, aFormPoints(1) - aFormPoints(0), nCornerWidth)
				e.Graphics.FillRectangle(brFormBackground, rFormBackground)
				rFormBackground = New Rectangle(aFormPoints(0), aFormPointsy(0) + nBorderWidth, nBorderWidth, aFormPointsy(3) - aFormPointsy(0) - nBorderWidth - nCornerWidth)
				e.Graphics.FillRectangle(brFormBackground, rFormBackground)
				rFormBackground = New Rectangle(aFormPoints(1) - nBorderWidth, aFormPointsy(0) + nBorderWidth, nBorderWidth, aFormPointsy(3) - aFormPointsy(0) - nBorderWidth - nCornerWidth)
				e.Graphics.FillRectangle(brFormBackground, rFormBackground)
			Else
				' When the form is not active, the whole item is first painted in the owner's
				' color.
				e.Graphics.FillRectangle(brFormBackground, rControl)
			End If
			brFormBackground.Dispose()
		End If

		'Create Points
		aFormPoints(0) = rControl.X + nBorderWidth
		aFormPointsy(0) = rControl.Y + nBorderWidth
		aFormPoints(1) = rControl.X + rControl.Width - nBorderWidth
		aFormPointsy(1) = rControl.Y + nBorderWidth
		aFormPoints(2) = rControl.X + rControl.Width - nBorderWidth
		aFormPointsy(2) = rControl.Y + rControl.Height - nCornerWidth
		aFormPoints(3) = rControl.X + nBorderWidth
		aFormPointsy(3) = rControl.Y + rControl.Height - nCornerWidth

		'Background
		Dim rInner As Rectangle = New Rectangle(aFormPoints(0), aFormPointsy(0), aFormPoints(1) - aFormPoints(0), aFormPointsy(3) - aFormPointsy(0))
		Dim brInner As SolidBrush
		' The highlight fill needs hover, an active form and Enabled. The border color chosen
		' below does not check Enabled.
		If m_MouseHovering And bParentFormIsActiveForm And Me.Enabled Then
			brInner = New SolidBrush(Color.FromKnownColor(KnownColor.ButtonHighlight))
		Else
			brInner = New SolidBrush(Color.FromKnownColor(KnownColor.ButtonFace))
		End If
		e.Graphics.FillRectangle(brInner, rInner)
		brInner.Dispose()

		'Draw the Lines
		Dim linePen As Pen
		If m_MouseHovering And bParentFormIsActiveForm Then
			linePen = New Pen(Color.FromKnownColor(KnownColor.Highlight))
		Else
			linePen = New Pen(Color.FromKnownColor(KnownColor.ControlDarkDark))
		End If
		' Each straight edge stops nCorner short of the corners, and the arcs below close those
		' gaps.
		e.Graphics.DrawLine(linePen, aFormPoints(0) + nCorner, aFormPointsy(0), aFormPoints(1) - nCorner, aFormPointsy(1))
		e.Graphics.DrawLine(linePen, aFormPoints(1), aFormPointsy(1) + nCorner, aFormPoints(2), aFormPointsy(2) - nCorner)
		e.Graphics.DrawLine(linePen, aFormPoints(3) + nCorner, aFormPointsy(3), aFormPoints(2) - nCorner, aFormPointsy(2))
		e.Graphics.DrawLine(linePen, aFormPoints(0), aFormPointsy(0) + nCorner, aFormPoints(3), aFormPointsy(3) - nCorner)

		'Draw Arcs
		e.Graphics.DrawArc(linePen, aFormPoints(0), aFormPointsy(0), nCorner2, nCorner2, 180, 90)
		e.Graphics.DrawArc(linePen, aFormPoints(1) - nCorner2, aFormPointsy(1), nCorner2, nCorner2, 270, 90)
		e.Graphics.DrawArc(linePen, aFormPoints(2) - nCorner2, aFormPointsy(2) - nCorner2, nCorner2, nCorner2, 0, 90)
		e.Graphics.DrawArc(linePen, aFormPoints(3), aFormPointsy(3) - nCorner2, nCorner2, nCorner2, 90, 90)
		linePen.Dispose()

		'Draw the image
		If Not Me.Image Is Nothing Then
			' Centers a 16x16 image. With a 36x18 inner area it is drawn at (12,3).
			e.Graphics.DrawImage(Me.Image, aFormPoints(0) + CInt((rInner.Width - 16) / 2), aFormPointsy(0) + CInt((rInner.Height - 16) / 2), 16, 16)
		End If

		'Draw the text.
		If Not Me.Text Is Nothing AndAlso Trim(Me.Text) <> "" Then
			' Text that is empty or only whitespace is not drawn.
			Dim sfText As SizeF = e.Graphics.MeasureString(Me.Text, Me.Font)
			If Me.Enabled Then
				brInner = New SolidBrush(Color.FromKnownColor(KnownColor.ControlText))
			Else
				brInner = New SolidBrush(Color.FromKnownColor(KnownColor.DimGray))
			End If
			e.Graphics.DrawString(Me.Text, Me.Font, brInner, CInt(aFormPoints(0) + rInner.Width / 2 - sfText.Width / 2), CInt(aFormPointsy(0) + rInner.Height / 2 - sfText.Height / 2))
			brInner.Dispose()
		End If
	End Sub

	Protected Overloads Overrides Sub OnMouseEnter(ByVal e As EventArgs)

		MyBase.OnMouseEnter(e)
		m_MouseHovering = True
		' The repaint is needed because OnPaint reads the hover flag.
		Me.Invalidate()
	End Sub

	Protected Overloads Overrides Sub OnMouseLeave(ByVal e As EventArgs)

		MyBase.OnMouseLeave(e)
		m_MouseHovering = False
		Me.Invalidate()
	End Sub

	''' <summary>
	''' Public so that FormMouseMove can set the hover state from outside.
	''' </summary>
	Public Property MouseHovering() As Boolean
		Get
			Return m_MouseHovering
		End Get
		Set(ByVal value As Boolean)
			m_MouseHovering = value
		End Set
	End Property


	''' <summary>
	''' Ugly, VERY ugly code to draw a toolstrip.
	''' </summary>
	''' <param name="myForm">The form to draw on.</param>
	Public Shared Sub FormMouseMove(ByVal myForm As Form)
		' Only scans ToolStrips that are direct children of the form. Strips nested in panels are
		' not reached.
		For Each ctrl As Control In myForm.Controls
			If TypeOf (ctrl) Is ToolStrip Then
				Dim strip As ToolStrip = CType(ctrl, ToolStrip)
				'
				' First move, set previously over to false.
				'
				For Each item As ToolStripItem In strip.Items
					If Not item Is Nothing Then
						' Only disabled buttons are handled here, because enabled ones track hover
						' through OnMouseEnter and OnMouseLeave. At most one stale hover is
						' cleared per strip.
						If Not item.Enabled Then
							If TypeOf (item) Is cZenleLixToolStripButton Then
								Dim btn As cZenleLixToolStripButton = CType(item, cZenleLixToolStripButton)
								If btn.MouseHovering Then
									btn.MouseHovering = False
									btn.Invalidate()
									Exit For
								End If
							End If
						End If
					End If
				Next

				' Converts the cursor position to the strip's coordinates for the hit test.
				Dim pt As Point = strip.PointToClient(System.Windows.Forms.Cursor.Position)
				Dim item2 As ToolStripItem = strip.GetItemAt(pt)
				If Not item2 Is Nothing Then
					If Not item2.Enabled Then
						If TypeOf (item2) Is cZenleLixToolStripButton Then
							Dim btn2 As cZenleLixToolStripButton = CType(item2, cZenleLixToolStripButton)
							btn2.MouseHovering = True
							btn2.Invalidate()
							' Stops at the first button marked, so later strips are not processed.
							Exit Sub
						End If
					End If
				End If

			End If
		Next
	End Sub

End Class
