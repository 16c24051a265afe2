' Builds a rectangular section from width B and height H with one corner at the origin. It also
' supplies two dimension lines labeled in working units.
Imports CSINADLL

Public Class cXSShapeParamRect
	Inherits cXSShapeParametric

	Public Sub New()

	End Sub
	Public Sub New(ByVal inB As Double, ByVal inH As Double)
		AddParameter("B", "B", inB, "Width")
		AddParameter("H", "H", inH, "Height")
		GenPolygons()
	End Sub

	Private Sub GenPolygons()
		Dim nPolys As Short = 1
		Dim cp As sPolygons2D
		ReDim cp.Polygons(nPolys)

		cp.Polygons(nPolys) = New sPolygon2D(5)


		Dim B As Double = Me("B")
		Dim H As Double = Me("H")
		cp.Polygons(nPolys) = New sPolygon2D(New sRectangle2D(0, 0, B, H))
		Polygons = cp

	End Sub

	''' <summary>
	''' The height line sits inGap to the left (x=-inGap, y 0..H). The width line sits inGap above
	''' the top edge (y=H+inGap, x 0..B). The labels come from converting B and H to working units.
	''' </summary>
	Public Overrides Function GetDimLines(ByVal inGap As Double) As sDimLines2D
		Dim returnValue As sDimLines2D = New sDimLines2D(2)
		Dim B As Double = Me("B")
		Dim H As Double = Me("H")
		Dim strB As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(B, DataTypes.XSSize)
		Dim strH As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(H, DataTypes.XSSize)
		returnValue.DimLines(1) = New sDimLine2D(strH, _
				New sPoint2D(-inGap, 0), _
				New sPoint2D(-inGap, H), _
				New sPoint2D(0, 0))
		returnValue.DimLines(2) = New sDimLine2D(strB, _
				New sPoint2D(0, H + inGap), _
				New sPoint2D(B, H + inGap), _
				New sPoint2D(0, 0))

		Return returnValue
	End Function


End Class
