Imports CSINADLL

Public Class cXSShapeParamI
	Inherits cXSShapeParametric
	Public Sub New()

	End Sub

	Public Sub New(ByVal inTopB As Double, ByVal inH As Double, ByVal inWeb As Double, ByVal inHf As Double)
		AddParameter("B", "B", inTopB, "Top Width")
		AddParameter("H", "H", inH, "Height")
		AddParameter("HfT", "HfT", inHf, "Top Flange Thickness")
		AddParameter("Bw", "Bw", inWeb, "Web Width")
		AddParameter("HfB", "HfB", inHf, "Bot Flange Thickness")
		AddParameter("BfB", "BfB", inTopB, "Bot Flange Width")
		GenPolygons()
	End Sub

	Private Sub GenPolygons()
		Dim nPolys As Short = 1
		Dim cp As sPolygons2D
		ReDim cp.Polygons(nPolys)
		Dim B As Double = Me("B")
		Dim H As Double = Me("H")
		Dim HfT As Double = Me("HfT")
		Dim Bw As Double = Me("Bw")
		Dim HfB As Double = Me("HfB")
		Dim BfB As Double = Me("BfB")
		Dim bf2 As Double = BfB / 2
		Dim bf As Double = B / 2
		' Shifting by half the narrower flange puts that flange's left edge at x=0. E.g. B=400,
		' BfB=300 gives cx=150, so the bottom flange spans 0..300 and the top flange spans
		' -50..350.
		Dim cx As Double = Math.Min(B, BfB) / 2
		cp.Polygons(1) = New sPolygon2D(13)
		With cp.Polygons(1).Points
			.Points(1) = New sPoint2D(-bf2, 0)
			.Points(2) = New sPoint2D(-bf2, HfB)
			.Points(3) = New sPoint2D(-0.5 * Bw, HfB)
			.Points(4) = New sPoint2D(-0.5 * Bw, H - HfT)
			.Points(5) = New sPoint2D(-bf, H - HfT)
			.Points(6) = New sPoint2D(-bf, H)
			.Points(7) = New sPoint2D(bf, H)
			.Points(8) = New sPoint2D(bf, H - HfT)
			.Points(9) = New sPoint2D(Bw * 0.5, H - HfT)
			.Points(10) = New sPoint2D(Bw * 0.5, HfB)
			.Points(11) = New sPoint2D(bf2, HfB)
			.Points(12) = New sPoint2D(bf2, 0)
			.Points(13) = New sPoint2D(-bf2, 0)
		End With
		cp.Move(cx, 0)
		Polygons = cp

	End Sub

End Class
