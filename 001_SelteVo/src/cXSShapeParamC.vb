' Builds a C-shaped section outline. The constructor stores six named parameters, then GenPolygons
' reads them back by name and assigns one closed polygon to the inherited Polygons. inHf sets both
' flange thicknesses and inTopB sets both flange widths.
Imports CSINADLL

Public Class cXSShapeParamC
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

		' The ninth point repeats the first to close the loop. The web spans x=0..Bw and the
		' flanges open toward +x; e.g. B=300, H=500, Bw=100, Hf=50 puts the inner corners at
		' (100,450) and (100,50).
		cp.Polygons(1) = New sPolygon2D(9)
		With cp.Polygons(1).Points
			.Points(1) = New sPoint2D(0, 0)
			.Points(2) = New sPoint2D(0, H)
			.Points(3) = New sPoint2D(B, H)
			.Points(4) = New sPoint2D(B, H - HfT)
			.Points(5) = New sPoint2D(Bw, H - HfT)
			.Points(6) = New sPoint2D(Bw, HfB)
			.Points(7) = New sPoint2D(BfB, HfB)
			.Points(8) = New sPoint2D(BfB, 0)
			.Points(9) = New sPoint2D(0, 0)

		End With

		Polygons = cp

	End Sub
End Class
