' Produces design output for a reinforced concrete column: a one-page report and a rectangular
' layout of bar points and ties. GenerateReportPages builds a page with an elevation drawing from
' GenViewElevationTypical, scaled to fit, and a summary table filled from the myRes entries.
' GenerateRectangularRebarLayout returns the bar points around a rectangle. It also rebuilds
' myTiePlines, appending each interior tie through AddTieBar. Tie geometry reads cover and section
' data from myRALDAREN, so the RALDARENBeam property must be set first.
Option Compare Text
Option Strict Off
Option Explicit On
Imports CalvoNex

Public Class cDsnObjectColumnRC
	Inherits cDsnObjectColumn

#Region "Members"
	Private myRALDAREN As sEDColumnRC
	''' <summary>
	''' Per-section report text; GenerateReportPages reads entries 1 and 2, so both must be filled
	''' before it runs.
	''' </summary>
	Private myRes() As sXSDesignOutput
	''' <summary>
	''' Tie shapes for the section: entry 1 is the outer hoop, and each AddTieBar call adds one more
	''' entry.
	''' </summary>
	Private myTiePlines As sGMPlines
#End Region 'Members

#Region "Life - Methods - Types"
	Public Sub New()
		MyBase.New()
	End Sub

	Private Structure sXSDesignOutput
		Dim AstReq As String 'required Area of steel with units
		Dim AstProv As String 'provided Area of steel with units
		Dim Bars As String 'summary of selected bars
		Dim Dist As String 'distance from start of wall
		Dim ValAstP As Double 'numerical value of Ast provided, in2
		Dim ValBarList As String 'As it came from SAFE (not expanded)
		Dim BarDesig() As String
		Dim BarDia() As Double 'diameter of each bar in BarDesig
		Dim AstVReq1 As String  'Av/s reqd 1, in2/ft
		Dim AstVReq2 As String  'Av/s reqd 2, in2/ft
		Dim AstVProv1 As String  'Av/s provided 1, in2/ft
		Dim AstVProv2 As String  'Av/s provided 2, in2/ft
		Dim Stirrups As String ' #4 @ 6"
	End Structure

#End Region 'Life - Methods - Types

#Region "Public Properties"
	''' <summary>
	''' Column data whose MatProps.CoverB and XSection set the tie rectangle in
	''' GenerateRectangularRebarLayout.
	''' </summary>
	Public Property RALDARENBeam() As sEDColumnRC
		Get
			RALDARENBeam = myRALDAREN
		End Get
		Set(ByVal Value As sEDColumnRC)
			myRALDAREN = Value
		End Set
	End Property
#End Region 'Public Properties

	Public Overrides Function GenerateReportPages() As cReportPages
		Dim xTL As Double
		Dim yTL As Double
		Dim dX As Double
		Dim dY As Double
		Dim yBL As Double
		Dim i As Integer
		Dim Pages As New cReportPages
		Dim TemplatePage As cReportPage = Pages.NewDesignOutPage
		Dim CliA As sRectangle2D = TemplatePage.ClientArea
		xTL = CliA.X1
		yTL = CliA.Y1
		dX = CliA.Width
		dY = CliA.Height
		' yBL is the far y edge of the client area (Y1 plus height); every placement below is
		' relative to this area.
		yBL = yTL + dY
		Dim AView As New cGrView2D
		' The elevation takes 30% of the width starting at 68%, and the full height less the
		' 2-unit header band. Inflate with negative amounts shrinks it to leave a margin before
		' scaling.
		Dim RectVElevationTy As New sRectangle2D(CSng(xTL + 0.68 * dX), yTL, CSng(0.3 * dX), dY - 2.0#)
		RectVElevationTy.Inflate(-0.1, -0.05, True)
		AView.View2D = Me.GenViewElevationTypical
		AView.ScaleToFitRectangle(RectVElevationTy, False)
		TemplatePage.GrViews.Add(AView, "")


		' The header table fills the last 2 units of height (yBL - 2 to yBL), with 2 rows and 3
		' columns. Its x offset and width come from xTL, not dX.
		Dim HeaderTitleTable As cGrEntTable = TemplatePage.Tables.AddNew(CSng(xTL + 0.25 * xTL), yBL - 2.0#, CSng(dX - 0.5 * xTL), 2.0#, 2, 3)
		HeaderTitleTable.SetBorderFormat(Color.Black, Color.Wheat, False, 1, False, 0)
		HeaderTitleTable.SetVGridFormat(Color.Black, False, 1, Drawing2D.DashStyle.Solid)
		HeaderTitleTable.SetHGridFormat(Color.Black, False, 1, Drawing2D.DashStyle.Solid)

		' The summary table fills the left 65% of the width above the header band; row 1 holds the
		' captions and rows 2 and 3 hold the two sections.
		Dim RcInfoTa As cGrEntTable = TemplatePage.Tables.AddNew(xTL, yTL, CSng(0.65 * dX), yBL - yTL - 2.0#, 3, 3)
		RcInfoTa.DefineColumn(1, 0.2, "", HorAlignTypes.FullAuto)
		RcInfoTa.DefineRow(1, 0.12, VerAlignTypes.Mid, New String() {"", "Section", "Summary"})
		RcInfoTa.SetRowFormat(1, Color.Black, Color.FromArgb(100, 200, 200, 200), 9.0#, True, False, VerAlignTypes.Mid, True, 40)
		For i = 1 To 2
			' Row i+1, column 3 gets section i, one item per line: longitudinal distance, steel
			' and bars, then transverse requirements and stirrups.
			RcInfoTa(i + 1, 3) = "Longitudinal:" & VbLf & myRes(i).Dist & VbLf & myRes(i).AstReq & VbLf & myRes(i).Bars & VbLf & myRes(i).AstProv & VbLf & VbLf & "Transverse:" & VbLf & myRes(i).AstVReq1 & VbLf & myRes(i).AstVReq2 & VbLf & myRes(i).Stirrups
		Next
		RcInfoTa = Nothing

		Pages.Add(TemplatePage, "")

		GenerateReportPages = Pages
	End Function
	''' <summary>
	''' Builds a fixed elevation drawing, returned through the function name. GenerateReportPages
	''' scales it to fit, and index 0 of Lines is left unused.
	''' </summary>
	Private Function GenViewElevationTypical() As sView2D

		GenViewElevationTypical = New sView2D("Typical Column Elevation")
		With GenViewElevationTypical.Lines
			ReDim .Lines(19)
			.Lines(1) = New sLine2D(0, -2, 0, 11)
			With .Lines(1)
				.DispTag = RCDetViewItems.GridLine.ToString
			End With
			' Faces at x = ±0.5 come in three pieces, leaving gaps at y -1..0 and 9..10; the
			' horizontal lines below bound those gaps out to ±1.5.
			.Lines(2) = New sLine2D(-0.5, -2.0#, -0.5, -1.0#)
			.Lines(3) = New sLine2D(0.5, -2.0#, 0.5, -1.0#)
			.Lines(4) = New sLine2D(-0.5, 0, -0.5, 9)
			.Lines(5) = New sLine2D(0.5, 0, 0.5, 9)
			.Lines(6) = New sLine2D(-0.5, 10.0#, -0.5, 11.0#)
			.Lines(7) = New sLine2D(0.5, 10.0#, 0.5, 11.0#)

			.Lines(8) = New sLine2D(-1.5, -1.0#, -0.5, -1.0#)
			.Lines(9) = New sLine2D(0.5, -1.0#, 1.5, -1.0#)
			.Lines(10) = New sLine2D(-1.5, 0, -0.5, 0)
			.Lines(11) = New sLine2D(0.5, 0, 1.5, 0)
			.Lines(12) = New sLine2D(-1.5, 9.0#, -0.5, 9.0#)
			.Lines(13) = New sLine2D(0.5, 9.0#, 1.5, 9.0#)
			.Lines(14) = New sLine2D(-1.5, 10.0#, -0.5, 10.0#)
			.Lines(15) = New sLine2D(0.5, 10.0#, 1.5, 10.0#)

			' Inner lines at x = ±0.35 run from y 0.1 to 11 and are crossed by short lines at y
			' 0.3 and 8.7.
			.Lines(16) = New sLine2D(-0.35, 0.1, -0.35, 11.0#)
			.Lines(17) = New sLine2D(0.35, 0.1, 0.35, 11.0#)
			.Lines(18) = New sLine2D(-0.38, 0.3, 0.38, 0.3)
			.Lines(19) = New sLine2D(-0.38, 8.7, 0.38, 8.7)

		End With

		Dim Dimens(6) As String

	End Function


	''' <summary>
	''' Corners come first, counter-clockwise from the origin (indices 1 to 4). X bars follow in
	''' bottom/top pairs, then Y bars in left/right pairs.
	''' </summary>
	Private Function GenerateRectangularRebarLayout(ByVal inLX As Double, ByVal inLY As Double, ByVal inXBars As String, ByVal inYBars As String, Optional ByVal inCornerBars As String = "") As sEDPointRebars
		'........................generate all rebars in order in a closed rectangular shape. a closed rectangula shape has 2 bars on every side, so the total nunmber of rebars will be 2 * (Nx + Ny + 2')
		'............................................first generate all x,y coordinates for all rebars in the layout
		Dim RebLayout As sEDPointRebars = Nothing
		Dim NX As Integer
		Dim NY As Integer
		Dim XBars() As String
		Dim YBars() As String
		XBars = cApp.RebarSet.ExpandBarListToArray(inXBars)
		YBars = cApp.RebarSet.ExpandBarListToArray(inYBars)
		' Expanded bar lists are 1-based, so each upper bound is that side's bar count.
		NX = XBars.GetUpperBound(0)
		NY = YBars.GetUpperBound(0)
		' Without a corner list, each side list is taken to include both end bars. The corners
		' become four bars of the first X designation, and two bars are dropped from each count.
		' For example, 4 X bars and 3 Y bars give NX = 2 and NY = 1.
		If inCornerBars = "" Then
			inCornerBars = "4-" & XBars(1)
			NX = NX - 2
			NY = NY - 2
		End If
		Dim CornerBars() As String
		CornerBars = cApp.RebarSet.ExpandBarListToArray(inCornerBars)
		Dim NC As Integer
		NC = CornerBars.GetUpperBound(0)
		' Any non-empty corner list counts as four corners, and CornerBars(1) to (4) are read
		' below, so it must expand to at least four bars.
		If NC > 0 Then NC = 4
		Dim NR As Integer
		' For example, NX = 2, NY = 1 and NC = 4 give NR = 2*3 + 4 = 10.
		NR = 2 * (NX + NY) + NC
		ReDim RebLayout.Rebars(NR)
		Dim SelBarDsg() As String
		ReDim SelBarDsg(NR)

		'add corner bars
		RebLayout(1) = New sEDPointRebar(CornerBars(1), 0, 0)
		RebLayout(2) = New sEDPointRebar(CornerBars(2), inLX, 0)
		RebLayout(3) = New sEDPointRebar(CornerBars(3), inLX, inLY)
		RebLayout(4) = New sEDPointRebar(CornerBars(4), 0, inLY)
		Dim i As Integer
		Dim j As Integer
		j = 4
		Dim dx As Double
		' Intermediate bars are evenly spaced between corners. With inLX = 20 and NX = 2, dx =
		' 20/3, which puts bars at about 6.67 and 13.33 on both y = 0 and y = inLY.
		dx = inLX / (NX + 1)
		For i = 1 To j
			SelBarDsg(i) = CornerBars(i)
		Next i
		For i = 1 To NX
			j = j + 1
			RebLayout(j) = New sEDPointRebar(XBars(i), i * dx, 0)
			SelBarDsg(j) = XBars(i)
			j = j + 1
			RebLayout(j) = New sEDPointRebar(XBars(i), i * dx, inLY)
			SelBarDsg(j) = XBars(i)
		Next
		Dim dy As Double
		dy = inLY / (NY + 1)
		For i = 1 To NY
			j = j + 1
			RebLayout(j) = New sEDPointRebar(YBars(i), 0, i * dy)
			SelBarDsg(j) = YBars(i)
			j = j + 1
			RebLayout(j) = New sEDPointRebar(YBars(i), inLX, i * dy)
			SelBarDsg(j) = YBars(i)
		Next


		'...............................................................................now the cearndel bars
		Dim cov As Double : cov = myRALDAREN.MatProps.CoverB
		Dim StirRect As sRectangle2D
		' Tie offsets below run from 0 to this cover-reduced rectangle's Width and Height, not the
		' bar coordinates above.
		StirRect = myRALDAREN.XSection.GetStirrupRect(cov, cov, cov)

		Dim Tie As sGMPline = Nothing
		Dim t As Integer
		Dim dxll As Double

		' dsi is the smallest spacing that gets an interior tie. cr and d = 2*cr feed every tie
		' shape and pad tie offsets. Above rz, two overlapping U ties replace a hoop or L tie.
		Dim dsi As Double = 3.0#
		Dim cr As Double = 5.0# / 4
		Dim d As Double = cr * 2
		Dim wtb As Double
		Dim dytb As Double
		Dim rz As Double = 60.0#


		t = 1
		' Resetting to one entry discards ties from any earlier call.
		ReDim myTiePlines.Plines(t)
		myTiePlines.Plines(t).MakeRectRoundLiped45XY(StirRect.Width, StirRect.Height, d, cr)
		Dim bDoSingleCross As Boolean
		' A section counts as square when its sides are within 1% of the width. Only square
		' sections with one or three intermediate bars per side get a single diamond tie, and with
		' one bar the width must exceed 2*dsi = 6.
		If Math.Abs(StirRect.Width - StirRect.Height) <= StirRect.Width * 0.01 Then
			bDoSingleCross = False
			If NX = 1 And NY = 1 Then
				If StirRect.Width > 2 * dsi Then
					bDoSingleCross = True
				Else
					bDoSingleCross = False
				End If
			ElseIf NX = 3 And NY = 3 Then
					bDoSingleCross = True
			End If
			If bDoSingleCross Then
				t = t + 1
				ReDim Preserve myTiePlines.Plines(t)
				' With side 0.707*Height, the tie's diagonal is about Height. It is turned by the
				' (-0.707, -0.707) cosine/sine pair and moved to (Width, Height/2).
				wtb = StirRect.Height * 0.707
				dytb = wtb
				myTiePlines.Plines(t).MakeRectRoundLiped45XY(wtb, dytb, d, cr)
				myTiePlines.Plines(t).RotateAboutZ(-0.707, -0.707)
				myTiePlines.Plines(t).Move(StirRect.Width, StirRect.Height / 2, 0)
			End If
		End If
		' Otherwise each direction is handled independently and skipped when its spacing is not
		' above dsi. For example, Width 20 with NX = 2 gives dxll ≈ 6.67 and Case 2.
		If bDoSingleCross = False Then
			dxll = StirRect.Width / (NX + 1)
			If dxll > dsi Then
				Select Case NX
					Case 1, 3 'X bars: one ort two (end bars are the same. Only one tie plin=ne is needed.
						' One L tie through the middle bar at Width/2 suffices; it starts at
						' Width/2 - cr on the top edge.
						Tie.MakeLRoundLippedXY(StirRect.Height, 2 * d, d, cr)
						wtb = 0.5 * StirRect.Width - cr
						AddTieBar(Tie, wtb, StirRect.Height, 90)
					Case 2
						' The hoop is dxll+cr wide and turned 180 degrees at 2*dxll+0.5*cr, so it
						' spans back to dxll-0.5*cr. It encloses the bars at dxll and 2*dxll over
						' the full height.
						If StirRect.Height <= rz Then
							Tie.MakeRectRoundLiped45XY(dxll + cr, StirRect.Height, d, cr)
							AddTieBar(Tie, 2 * dxll + 0.5 * cr, StirRect.Height, 180)
						Else
							' Deeper sections get two 24-unit U ties, one from the top edge and
							' one from the bottom.
							Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
							AddTieBar(Tie, dxll - 0.5 * cr, StirRect.Height, 90)
							AddTieBar(Tie, 2 * dxll + 0.5 * cr, 0, -90)
						End If
					Case 4
						If StirRect.Height <= rz Then
							' The same hoop, shifted one spacing, encloses the two middle bars at
							' 2*dxll and 3*dxll.
							Tie.MakeRectRoundLiped45XY(dxll + cr, StirRect.Height, d, cr)
							AddTieBar(Tie, 3 * dxll + 0.5 * cr, StirRect.Height, 180)
						Else
							Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
							AddTieBar(Tie, 2 * dxll - 0.5 * cr, StirRect.Height, +90)
							AddTieBar(Tie, 3 * dxll + cr, 0, -90)
						End If
					Case 5
						If StirRect.Height <= rz Then
							' The double-width hoop spans 2*dxll-0.5*cr to 4*dxll+0.5*cr,
							' enclosing the three middle bars.
							Tie.MakeRectRoundLiped45XY(2.0# * dxll + cr, StirRect.Height, d, cr)
							AddTieBar(Tie, 4 * dxll + 0.5 * cr, StirRect.Height, 180)
						Else
							Tie.MakeURoundLippedXY(24.0#, 2.0# * dxll + cr, d, cr)
							AddTieBar(Tie, 2 * dxll - 0.5 * cr, StirRect.Height, 90)
							AddTieBar(Tie, 4 * dxll + cr, 0, -90)
						End If
					Case Else
						If StirRect.Height <= rz Then
							' L ties alternate edges: from the top at bars 2, 6, 10 and from the
							' bottom at bars 4, 8. For NX = 6, that gives top ties at 2 and 6 and
							' a bottom tie at 4.
							For i = 2 To NX Step 4
								Tie.MakeLRoundLippedXY(StirRect.Height, 2 * d, d, cr)
								wtb = dxll * i - cr
								AddTieBar(Tie, wtb, StirRect.Height, +90)
							Next
							For i = 4 To NX Step 4
								Tie.MakeLRoundLippedXY(StirRect.Height, 2 * d, d, cr)
								wtb = dxll * i + cr
								AddTieBar(Tie, wtb, 0, 270)
							Next
						Else
							' U ties pair bars i and i+1 for i = 2, 5, 8, up to NX-1, one from
							' each edge.
							For i = 2 To NX - 1 Step 3
								Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
								wtb = dxll * i '												---) (---
								Dim wtb1 As Double : wtb1 = dxll + wtb '							) (
								AddTieBar(Tie, wtb, StirRect.Height, +90)
								AddTieBar(Tie, wtb1, 0, -90)
							Next
						End If
				End Select
			End If
			' The Y direction repeats the X rules along the height, with y offsets and rotations
			' of 0 and 180 degrees.
			dxll = StirRect.Height / (NY + 1)
			If dxll > dsi Then
				Select Case NY
					Case 1, 3 'Y bars: one ort two (end bars are the same. Only one tie plin=ne is needed.
						Tie.MakeLRoundLippedXY(StirRect.Width, 2 * d, d, cr)
						dytb = 0.5 * StirRect.Height - cr
						AddTieBar(Tie, 0, dytb, 0)
					Case 2
						If StirRect.Width <= rz Then
							Tie.MakeRectRoundLiped45XY(StirRect.Width, dxll + cr, d, cr)
							AddTieBar(Tie, 0, dxll - 0.5 * cr, 0)
						Else
							Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
							AddTieBar(Tie, 0, dxll - 0.5 * cr, 0)
							AddTieBar(Tie, StirRect.Width, 2 * dxll + cr, 180)
						End If
					Case 4
						If StirRect.Width <= rz Then
							Tie.MakeRectRoundLiped45XY(StirRect.Width, dxll + cr, d, cr)
							AddTieBar(Tie, 0, 2 * dxll - 0.5 * cr, 0)
						Else
							Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
							AddTieBar(Tie, 0, 2 * dxll - 0.5 * cr, 0)
							AddTieBar(Tie, StirRect.Width, 3 * dxll + cr, 180)
						End If
					Case 5
						If StirRect.Width <= rz Then
							Tie.MakeRectRoundLiped45XY(StirRect.Width, 2 * dxll + cr, d, cr)
							AddTieBar(Tie, 0, 2 * dxll - 0.5 * cr, 0)
						Else
							Tie.MakeURoundLippedXY(24.0#, 2 * dxll + cr, d, cr)
							AddTieBar(Tie, 0, 2 * dxll - 0.5 * cr, 0)
							AddTieBar(Tie, StirRect.Width, 4 * dxll + cr, 180)
						End If
					Case Else
						If StirRect.Width <= rz Then
							For i = 2 To NY Step 4
								Tie.MakeLRoundLippedXY(StirRect.Width, 2 * d, d, cr)
								dytb = dxll * i - cr
								AddTieBar(Tie, 0, dytb, 0)
							Next
							For i = 4 To NY Step 4
								Tie.MakeLRoundLippedXY(StirRect.Width, 2 * d, d, cr)
								dytb = dxll * i + cr
								AddTieBar(Tie, StirRect.Width, dytb, 180)
							Next
						Else
							For i = 2 To NY - 1 Step 3
								Tie.MakeURoundLippedXY(24.0#, dxll + cr, d, cr)
								dytb = dxll * i '												---) (---
								Dim dytv1 As Double : dytv1 = dxll + dytb '							) (
								AddTieBar(Tie, 0, dytb, 0)
								AddTieBar(Tie, StirRect.Width, dytv1, 180)
							Next
						End If
				End Select
			End If
		End If
		' Only bar points are returned; the ties stay in myTiePlines.
		Return RebLayout
	End Function

	''' <summary>
	''' Appends a duplicate of inTie, rotated inRz degrees about the origin and then moved. Rotating
	''' first makes (inDx, inDy) the final position of the tie's origin. The new index is Count+1,
	''' so Count must match the highest filled index.
	''' </summary>
	Private Function AddTieBar(ByVal inTie As sGMPline, ByVal inDx As Double, ByVal inDy As Double, ByVal inRz As Double) As Boolean
		Dim t As Integer
		t = myTiePlines.Count
		Dim c As Double : c = Math.Cos(cApp.DegToRadDouble(inRz))
		Dim S As Double : S = Math.Sin(cApp.DegToRadDouble(inRz))
		t = t + 1
		With myTiePlines
			ReDim Preserve .Plines(t)
			.Plines(t) = inTie.Duplicate
			.Plines(t).RotateAboutZ(c, S)
			.Plines(t).Move(inDx, inDy, 0)
		End With
	End Function

End Class
