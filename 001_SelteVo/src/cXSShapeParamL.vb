' Builds an L section with the flange at the top, or at the bottom when myUpturn is set. The two
' constructors differ only in whether a separate BwB web width is recorded. Both set myUpturn
' before GenPolygons, because it chooses the branch.
Imports CSINADLL
Public Class cXSShapeParamL
	Inherits cXSShapeParametric
	Public Sub New()

	End Sub
	Public Sub New(ByVal inWeb As Double, ByVal inH As Double, ByVal inTopB As Double, ByVal inHf As Double, Optional ByVal isUpturn As Boolean = False)
		AddParameter("B", "B", inTopB, "Top Width")
		AddParameter("H", "H", inH, "Height")
		AddParameter("Bw", "Bw", inWeb, "Web Width")
		AddParameter("Hf", "Hf", inHf, "Flange Thickness")
		myUpturn = isUpturn
		GenPolygons()
	End Sub
	Public Sub New(ByVal inTopB As Double, ByVal inH As Double, ByVal inWebTop As Double, ByVal inHf As Double, ByVal inWebBot As Double, Optional ByVal isUpturn As Boolean = False)
		AddParameter("B", "B", inTopB, "Top Width")
		AddParameter("H", "H", inH, "Height")
		AddParameter("Bw", "Bw", inWebTop, "Top Web Width")
		AddParameter("BwB", "BwB", inWebBot, "Bot Web Width")
		AddParameter("Hf", "Hf", inHf, "Flange Thickness")
		myUpturn = isUpturn
		GenPolygons()
	End Sub
	Private Sub GenPolygons()
		Dim nPolys As Short = 1
		Dim cp As sPolygons2D
		ReDim cp.Polygons(nPolys)
		Dim B As Double = Me("B")
		Dim H As Double = Me("H")
		Dim Bw As Double = Me("Bw")
		Dim BwB As Double = Me("BwB")
		Dim Hf As Double = Me("Hf")
		' A zero BwB falls back to Bw, which gives a web with straight vertical sides.
		If BwB = 0 Then
			BwB = Bw
		End If
		cp.Polygons(1) = New sPolygon2D(7)
		' Upturned: the flange lies along y=0..Hf out to B, and the web is Bw wide at y=Hf and BwB
		' wide at y=H.
		If myUpturn Then
			With cp.Polygons(1).Points
				.Points(1) = New sPoint2D(0, 0)
				.Points(2) = New sPoint2D(0, H)
				.Points(3) = New sPoint2D(BwB, H)
				.Points(4) = New sPoint2D(Bw, Hf)
				.Points(5) = New sPoint2D(B, Hf)
				.Points(6) = New sPoint2D(B, 0)
				.Points(7) = New sPoint2D(0, 0)
			End With
		Else
			' Default: the flange lies along y=H-Hf..H, and the web slopes from Bw at y=H-Hf to
			' BwB at y=0. E.g. Bw=200 and BwB=150 narrow the web by 50 at the base.
			With cp.Polygons(1).Points
				.Points(1) = New sPoint2D(0, 0)
				.Points(2) = New sPoint2D(0, H)
				.Points(3) = New sPoint2D(B, H)
				.Points(4) = New sPoint2D(B, H - Hf)
				.Points(5) = New sPoint2D(Bw, H - Hf)
				.Points(6) = New sPoint2D(BwB, 0)
				.Points(7) = New sPoint2D(0, 0)
			End With

		End If
		Polygons = cp

	End Sub
End Class
