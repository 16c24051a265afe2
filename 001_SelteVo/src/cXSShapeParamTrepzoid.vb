' Builds a trapezoid section from top width B1, bottom width B2 and height H, centering the
' narrower edge over the wider one. It also supplies dimension lines for H and B1 in working
' units.
Imports CSINADLL

Public Class cXSShapeParamTrepzoid
	Inherits cXSShapeParametric

	Public Sub New()

	End Sub
	Public Sub New(ByVal inTopB As Double, ByVal inBotB As Double, ByVal inH As Double)
		AddParameter("B1", "B1", inTopB, "Width Top")
		AddParameter("B2", "B2", inBotB, "Width Bot")
		AddParameter("H", "H", inH, "Height")
		GenPolygons()
	End Sub

	Private Sub GenPolygons()
		Dim nPolys As Short = 1
		Dim cp As sPolygons2D
		ReDim cp.Polygons(nPolys)

		cp.Polygons(nPolys) = New sPolygon2D(5)


		Dim B1 As Double = Me("B1")
		Dim B2 As Double = Me("B2")
		Dim H As Double = Me("H")

		' The wider edge starts at x=0. E.g. B1=400, B2=200, H=300 gives dx=100, a bottom edge
		' from 100 to 300 and a top edge from 0 to 400.
		If B1 > B2 Then
			Dim dx As Double = (B1 - B2) / 2
			With cp.Polygons(1).Points
				.Points(1) = New sPoint2D(dx, 0)
				.Points(2) = New sPoint2D(0, H)
				.Points(3) = New sPoint2D(B1, H)
				.Points(4) = New sPoint2D(dx + B2, 0)
				.Points(5) = New sPoint2D(dx, 0)
			End With
		Else
			Dim dx As Double = (B2 - B1) / 2
			With cp.Polygons(1).Points
				.Points(1) = New sPoint2D(0, 0)
				.Points(2) = New sPoint2D(dx, H)
				.Points(3) = New sPoint2D(dx + B1, H)
				.Points(4) = New sPoint2D(B2, 0)
				.Points(5) = New sPoint2D(0, 0)
			End With
		End If
		Polygons = cp

	End Sub

	Public Overrides Function GetDimLines(ByVal inGap As Double) As sDimLines2D
		Dim returnValue As sDimLines2D = New sDimLines2D(2)
		Dim B1 As Double = Me("B1")
		Dim B2 As Double = Me("B2")
		Dim H As Double = Me("H")
		Dim strB As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(B1, DataTypes.XSSize)
		Dim strH As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(H, DataTypes.XSSize)
		' When the bottom is wider, dx matches the top edge's offset, so the B1 line at y=H+inGap
		' spans exactly the top edge. E.g. B1=200, B2=400 gives a line from 100 to 300. B2 gets no
		' dimension line.
		Dim dx As Double = 0
		If B2 > B1 Then
			dx = (B2 - B1) / 2
		End If

		returnValue.DimLines(1) = New sDimLine2D(strH, _
				New sPoint2D(-inGap, 0), _
				New sPoint2D(-inGap, H), _
				New sPoint2D(0, 0))
		returnValue.DimLines(2) = New sDimLine2D(strB, _
				New sPoint2D(dx, H + inGap), _
				New sPoint2D(dx + B1, H + inGap), _
				New sPoint2D(0, 0))

		Return returnValue
	End Function


End Class
