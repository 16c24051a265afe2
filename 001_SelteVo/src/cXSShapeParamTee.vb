' Builds a T section with its web centered under or over a flange of width B. myUpturn, set before
' GenPolygons, puts the flange at the bottom instead of the top. The five-argument constructor
' adds a BwB web width, and a zero BwB falls back to Bw so the web sides are vertical.
Imports CSINADLL

Public Class cXSShapeParamTee
	Inherits cXSShapeParametric

	Public Sub New()

	End Sub

	Public Sub New(ByVal inTopB As Double, ByVal inH As Double, ByVal inWeb As Double, ByVal inHf As Double, Optional ByVal isUpturn As Boolean = False)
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
		Dim Hf As Double = Me("Hf")
		Dim Bw As Double = Me("Bw")
		Dim BwB As Double = Me("BwB")
		If BwB = 0 Then
			BwB = Bw
		End If
		' dx is the flange overhang at the flange-web junction, and dx2 is the overhang at the
		' web's far end. E.g. B=800, Bw=300, BwB=200 gives dx=250 and dx2=300, so the web narrows
		' from 300 to 200.
		Dim dx As Double = (B - Bw) / 2
		Dim dx2 As Double = (B - BwB) / 2
		cp.Polygons(1) = New sPolygon2D(9)
		If myUpturn Then
			With cp.Polygons(1).Points
				.Points(1) = New sPoint2D(0, 0)
				.Points(2) = New sPoint2D(0, Hf)
				.Points(3) = New sPoint2D(dx, Hf)
				.Points(4) = New sPoint2D(dx2, H)
				.Points(5) = New sPoint2D(B - dx2, H)
				.Points(6) = New sPoint2D(B - dx, Hf)
				.Points(7) = New sPoint2D(B, Hf)
				.Points(8) = New sPoint2D(B, 0)
				.Points(9) = New sPoint2D(0, 0)
			End With
		Else
			With cp.Polygons(1).Points
				' Default branch: the flange spans y=H-Hf..H, and the web runs down to y=0 between
				' dx2 and B-dx2.
				.Points(1) = New sPoint2D(dx2, 0)
				.Points(2) = New sPoint2D(dx, H - Hf)
				.Points(3) = New sPoint2D(0, H - Hf)
				.Points(4) = New sPoint2D(0, H)
				.Points(5) = New sPoint2D(B, H)
				.Points(6) = New sPoint2D(B, H - Hf)
				.Points(7) = New sPoint2D(B - dx, H - Hf)
				.Points(8) = New sPoint2D(B - dx2, 0)
				.Points(9) = New sPoint2D(dx2, 0)
			End With
		End If
		Polygons = cp

	End Sub

End Class
