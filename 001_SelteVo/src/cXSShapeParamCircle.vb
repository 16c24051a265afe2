' Builds a circular section from a diameter parameter as a polygon with a chosen number of points.
' It also supplies one dimension line that labels the diameter in working units.
Imports CSINADLL

Public Class cXSShapeParamCircle
	Inherits cXSShapeParametric

	Public Sub New()

	End Sub
	Public Sub New(ByVal inDia As Double, Optional ByVal inNPoints As Integer = 16)
		AddParameter("D", "D", inDia, "Diameter")
		GenPolygons(0, 0, inNPoints)
	End Sub
	Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inDia As Double, Optional ByVal inNPoints As Integer = 16)
		AddParameter("D", "D", inDia, "Diameter")
		GenPolygons(inX0, inY0, inNPoints)
	End Sub

	Private Sub GenPolygons(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inNpts As Integer)
		Dim nPolys As Short = 1
		Dim cp As sPolygons2D
		ReDim cp.Polygons(nPolys)

		cp.Polygons(nPolys) = New sPolygon2D(5)
		Dim D As Double = Me("D")
		' The radius is D/2 about (inX0, inY0). The diameter-only constructor passes (0,0), and
		' inNpts defaults to 16.
		cp.Polygons(nPolys) = New sPolygon2D(New sCircle2D(D / 2, inX0, inY0), inNpts)
		Polygons = cp

	End Sub

	''' <summary>
	''' The diameter line is drawn at x = -inGap from y=0 to y=D, so its length equals D.
	''' </summary>
	Public Overrides Function GetDimLines(ByVal inGap As Double) As sDimLines2D
		Dim returnValue As sDimLines2D = New sDimLines2D(1)
		Dim D As Double = Me("D")
		Dim strD As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(D, DataTypes.XSSize)
		returnValue.DimLines(1) = New sDimLine2D(strD, _
				New sPoint2D(-inGap, 0), _
				New sPoint2D(-inGap, D), _
				New sPoint2D(0, 0))
		Return returnValue
	End Function
End Class
