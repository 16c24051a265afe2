Public Class xMath
	''' <summary>
	''' tol is an absolute length below which Vector treats a vector as zero. It is also the sine
	''' below which FindIntersection and several CrossProduct calls treat directions as parallel.
	''' </summary>
	Public Const tol As Double = 0.000001 '.000001
	''' <summary>
	''' atol is compared with determinants and denominators, so in practice it only rejects values
	''' that are exactly or almost exactly zero.
	''' </summary>
	Public Const atol As Double = 1.0E-20
	Public Enum eArcSide
		Left = 1
		Right = 2
	End Enum
	'************************************************************************************************
	Public Shared Function ALog10(ByRef x As Double) As Double
		Return Math.Log(x) / Math.Log(10)
	End Function
	'************************************************************************************************
	Public Shared Function AngleBeteweenTwoLines(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, ByRef angleInDegrees As Double) As Boolean
		Dim DpAB As Double
		Dim V2(2) As Double
		Dim V3(2) As Double
		Dim v As Double

		' Angle at the vertex (x2, y2, z2) between the rays to points 1 and 3. It returns False,
		' with angle 0, when either ray is shorter than tol.
		angleInDegrees = 0

		If Vector(V2, v, x2, y2, z2, x1, y1, z1) = False Then Return (False)
		If Vector(V3, v, x2, y2, z2, x3, y3, z3) = False Then Return (False)

		DpAB = DotProduct(V2, V3)

		' Rounding can push the dot product of two unit vectors slightly past 1, and Acos would
		' then return NaN.
		If Math.Abs(DpAB) > 1 Then DpAB = System.Math.Sign(DpAB)

		angleInDegrees = Math.Acos(DpAB) * 180.0 / Math.PI
		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Sub TransformGlobalCoordinates(inx As Double, iny As Double, inz As Double, ByRef outx As Double, ByRef outy As Double, ByRef outz As Double, OriantationInDeg As Double)
		Dim OriantationInRad As Double

		' This expresses the point in axes turned by +OriantationInDeg about Z. For example, (1,
		' 0) at 90 degrees gives (0, -1).
		OriantationInRad = (OriantationInDeg * Math.PI) / 180.0
		outx = (inx * Math.Cos(OriantationInRad)) + (iny * Math.Sin(OriantationInRad))
		outy = (-inx * Math.Sin(OriantationInRad)) + (iny * Math.Cos(OriantationInRad))
		outz = inz
	End Sub
	'************************************************************************************************
	Public Shared Function ArcCos(ByRef x As Double) As Double
		Dim AngleInRadians As Double

		' x is ByRef, so the clamp to [-1, 1] also changes the caller's variable.
		If x > 1.0 Then x = 1.0
		If x < -1.0 Then x = -1.0

		AngleInRadians = 0

		If x = -1.0 Then AngleInRadians = Math.PI

		If Math.Abs(x) = 1.0 Then
			Return (AngleInRadians)
		End If

		' Atan(-x / Sqrt(1 - x^2)) + pi/2 equals Acos(x) for |x| < 1. For example, x = 0.5 gives
		' -pi/6 + pi/2 = pi/3.
		AngleInRadians = Math.Atan((-x) / Math.Sqrt((-x * x) + 1.0)) + Math.PI / 2.0

		Return (AngleInRadians)
	End Function
	'************************************************************************************************
	Public Shared Function ArcSin(ByRef x As Double, ByRef asin As Double) As Boolean
		Dim arcTol As Double = 0.0000000001   'Use 10 ^ (-10)

		' Values past 1 by up to 1E-10 snap to +-pi/2. Beyond that the result is False, and asin
		' is left as the caller had it.
		ArcSin = True
		If Math.Abs(x) < 1# Then
			asin = Math.Atan(x / Math.Sqrt((-x * x) + 1.0))
			Exit Function
		End If

		If Math.Abs(x) <= 1# + arcTol Then
			asin = System.Math.Sign(x) * (Math.PI / 2.0)
			Exit Function
		End If

		ArcSin = False
	End Function
	'************************************************************************************************
	Public Shared Function ArcTan(ByRef y As Double, ByRef x As Double) As Double
		Dim Angle As Double

		' Returns the angle of (x, y) from +X in [0, 2*pi), and (0, 0) gives 0. The y < 0 cases
		' add 2*pi or pi to Atan so the result never goes negative.
		If x = 0 Then   'x = 0
			If y > 0 Then   'x = 0, y > 0
				Angle = Math.PI / 2.0
			ElseIf y = 0 Then ' x = 0, y = 0
				Angle = 0.0
			Else    ' x = 0, y < 0
				Angle = 1.5 * Math.PI
			End If

		ElseIf y = 0 Then   'x <> 0, y = 0
			If x > 0 Then   'x > 0, y = 0
				Angle = 0.0
			ElseIf x = 0 Then
				Angle = 0.0
			Else    'x < 0, y = 0
				Angle = Math.PI
			End If
		Else    'x <> 0, y <> 0
			Angle = Math.Atan(y / x)

			If y > 0 Then   'x <> 0, y > 0
				If x <= 0 Then  'x < 0, y > 0
					Angle = Math.PI + Angle
				End If
			Else    'x <> 0, y < 0
				If x > 0 Then   'x > 0, y <> 0
					Angle = 2.0 * Math.PI + Angle
				Else    'x < 0, y <> 0
					Angle = Math.PI + Angle
				End If
			End If
		End If

		Return (Angle)
	End Function
	'************************************************************************************************
	Public Shared Function AreMatricesEqual(ByRef A(,) As Double, ByRef B(,) As Double) As Boolean
		Dim i As Integer, j As Integer
		AreMatricesEqual = True
		If A.GetLength(0) = B.GetLength(0) And A.GetLength(1) = B.GetLength(1) Then
			For i = 0 To A.GetLength(0) - 1
				For j = 0 To A.GetLength(1) - 1
					If A(i, j) <> B(i, j) Then
						AreMatricesEqual = False
						Exit Function
					End If
				Next j
			Next i
		Else
			AreMatricesEqual = False
		End If
	End Function
	'************************************************************************************************
	Public Shared Function ATN2(ByVal x As Double, ByVal Y As Double) As Double
		Dim Angle As Double

		' This is equivalent to Math.Atan2(x, Y): the first argument is the numerator. Callers
		' pass (dy, dx) to get the usual angle from +X. The result is in (-pi, pi], and (0, 0)
		' gives 0. For example, ATN2(1, -1) = 3*pi/4.
		If Y = 0.0 Then
			If x > 0.0 Then
				Angle = Math.PI / 2.0
			ElseIf x < 0 Then
				Angle = -Math.PI / 2.0
			Else
				Angle = 0.0
			End If
		ElseIf x = 0.0 Then
			'm = infinity
			If Y > 0.0 Then
				Angle = 0.0
			Else
				Angle = Math.PI
			End If
		Else    'Neither Y=0.0 nor x=0.0
			Angle = Math.Atan(x / Y)
			If (x > 0.0) And (Angle < 0.0) Then
				Angle = Angle + Math.PI
			ElseIf (x < 0.0) And (Angle > 0.0) Then
				Angle = Angle - Math.PI
			End If
		End If

		Return (Angle)
	End Function
	'************************************************************************************************
	Public Shared Function ATN3(ByRef X As Double, ByRef Y As Double) As Double
		Dim Angle As Double

		' Same as ATN2, but negative results are moved up by 2*pi, so the range is [0, 2*pi).
		' GetPolarFromCartesian relies on this for 0..360 degrees.
		If Y = 0.0 Then
			If X > 0.0 Then
				Angle = Math.PI / 2.0
			ElseIf X < 0 Then
				Angle = -Math.PI / 2.0
			Else
				Angle = 0.0
			End If
		ElseIf X = 0.0 Then
			'm = infinity
			If Y > 0.0 Then
				Angle = 0.0
			Else
				Angle = Math.PI
			End If
		Else    'Neither Y=0.0 nor X=0.0
			Angle = Math.Atan(X / Y)
			If (X > 0.0) And (Angle < 0.0) Then
				Angle = Angle + Math.PI
			ElseIf (X < 0.0) And (Angle > 0.0) Then
				Angle = Angle - Math.PI
			End If
		End If

		If Angle < 0.0 Then Angle = Angle + 2.0 * Math.PI

		Return (Angle)
	End Function
	'************************************************************************************************
	Public Shared Function CalCulateAngle(ByVal xDiff As Double, ByVal yDiff As Double) As Double
		Dim NewAngle As Double

		' When both differences are zero, the yDiff branch runs last and sets 0. A zero xDiff with
		' negative yDiff gives -pi/2, while every other direction falls in [0, 2*pi).
		If xDiff = 0 Then
			If yDiff >= 0 Then NewAngle = Math.PI / 2.0 Else NewAngle = -Math.PI / 2.0
		End If
		If yDiff = 0 Then
			If xDiff >= 0 Then NewAngle = 0 Else NewAngle = Math.PI
		End If

		If (xDiff <> 0) And (yDiff <> 0) Then
			NewAngle = Math.Atan(yDiff / xDiff)
			If (xDiff > 0) And (yDiff > 0) Then NewAngle = Math.Abs(NewAngle)
			If (xDiff < 0) And (yDiff > 0) Then NewAngle = (180 / 180 * Math.PI) - Math.Abs(NewAngle)
			If (xDiff < 0) And (yDiff < 0) Then NewAngle = (180 / 180 * Math.PI) + Math.Abs(NewAngle)
			If (xDiff > 0) And (yDiff < 0) Then NewAngle = (360 / 180 * Math.PI) - Math.Abs(NewAngle)
		End If

		Return (NewAngle)
	End Function
	'************************************************************************************************
	Public Shared Function CalCulateAngle2(ByVal xDiff As Double, ByVal yDiff As Double) As Double
		Dim NewAngle As Double

		' Same as CalCulateAngle, except that straight down gives 1.5*pi, so every result is in
		' [0, 2*pi).
		If xDiff = 0 Then
			If yDiff >= 0 Then NewAngle = Math.PI / 2.0 Else NewAngle = 1.5 * Math.PI
		End If
		If yDiff = 0 Then
			If xDiff >= 0 Then NewAngle = 0 Else NewAngle = Math.PI
		End If

		If (xDiff <> 0) And (yDiff <> 0) Then
			NewAngle = Math.Atan(yDiff / xDiff)

			If (xDiff > 0) And (yDiff > 0) Then NewAngle = Math.Abs(NewAngle)
			If (xDiff < 0) And (yDiff > 0) Then NewAngle = (180 / 180 * Math.PI) - Math.Abs(NewAngle)
			If (xDiff < 0) And (yDiff < 0) Then NewAngle = (180 / 180 * Math.PI) + Math.Abs(NewAngle)
			If (xDiff > 0) And (yDiff < 0) Then NewAngle = (360 / 180 * Math.PI) - Math.Abs(NewAngle)
		End If

		Return (NewAngle)
	End Function
	'************************************************************************************************
	Public Shared Function CChk(ByRef B As Boolean) As Integer
		Dim temp As Integer = 0
		If (B) Then temp = 1
		Return temp
	End Function
	'************************************************************************************************
	Public Shared Function CDblX(ByRef X As String) As Double
		If IsNumeric(X) Then Return (CDbl(X)) Else Return (0.0)
	End Function
	'************************************************************************************************
	Public Shared Function CDblXV(ByRef x As Object) As Double
		If x Is Nothing Then Return (0.0)

		If IsNumeric(x) Then Return (CDbl(x)) Else Return (0.0)
	End Function
	'************************************************************************************************
	Public Shared Sub ChangePointCoord(ByRef n As Integer, ByRef i As Integer)
		'n = Point that does not change
		'i = Point that becomes zero
		If i = 0 Then Exit Sub
	End Sub
	'************************************************************************************************
	Public Shared Function CLngX(ByRef X As String) As Integer
		If IsNumeric(X) Then Return (CInt(X)) Else Return 0
	End Function
	'************************************************************************************************
	Public Shared Function CLngXV(ByRef x As Object) As Integer
		If x Is Nothing Then Return 0
		If IsNumeric(x) Then Return (CInt(x))
		Return 0
	End Function
	'************************************************************************************************
	Public Shared Function Combinations(ByRef k As Integer, ByRef n As Integer) As Double
		' Past 170, n! overflows Double, so Factorial and Factorial2 return 0 there.
		If n > 170 Then Return 0.0

		' C(n, k) = (n!/k!) / (n - k)!. For example, k = 2 and n = 4 give 12 / 2 = 6.
		Return (Factorial2(k, n) / Factorial(n - k))
	End Function
	'************************************************************************************************
	Public Shared Function CrossProduct(ByRef a() As Double, ByRef b As Double(), ByRef c As Double(), ByRef CPtol As Double) As Boolean
		Dim t As Double
		' c receives a x b, normalized. When |a x b| < CPtol the result is False, and c keeps the
		' unnormalized product. Only elements 0..2 are used.
		CrossProduct = False
		c(0) = ((a(1) * b(2)) - (a(2) * b(1)))
		c(1) = ((a(2) * b(0)) - (a(0) * b(2)))
		c(2) = ((a(0) * b(1)) - (a(1) * b(0)))
		t = Math.Sqrt(c(0) * c(0) + c(1) * c(1) + c(2) * c(2))
		If (t < CPtol) Then
			Exit Function
		End If
		c(0) = c(0) / t
		c(1) = c(1) / t
		c(2) = c(2) / t
		CrossProduct = True
	End Function
	'************************************************************************************************
	Public Shared Function CrossProduct2(ByRef a() As Double, ByRef B() As Double, ByRef c() As Double, ByRef CPtol As Double, ByRef t As Double) As Boolean
		CrossProduct2 = False
		c(0) = ((a(1) * B(2)) - (a(2) * B(1)))
		c(1) = ((a(2) * B(0)) - (a(0) * B(2)))
		c(2) = ((a(0) * B(1)) - (a(1) * B(0)))
		' t returns |a x b|, which is the product of the lengths and the sine of the angle between
		' a and b. It is returned before normalizing, even on failure.
		t = Math.Sqrt(c(0) * c(0) + c(1) * c(1) + c(2) * c(2))

		If (t < CPtol) Then
			Exit Function
		End If

		c(0) /= t
		c(1) /= t
		c(2) /= t
		CrossProduct2 = True
	End Function
	'************************************************************************************************
	Public Shared Function CylCylIntersectionLength(ByRef R1 As Double, ByRef R2 As Double, ByRef Phi As Double, ByRef Offset As Double) As Double
		Dim alpha As Double             'parameter with 0 ° < alpha < 2*Pi = 360°
		Dim Length As Double            'Total Lentgh of contact area
		' Phi is folded into [0, 90]. For example, -250 becomes 250, then 70; 120 becomes 60.
		Phi = Math.Abs(Phi)
		Do While Not (Phi >= 0 And Phi <= 180)
			Phi -= 180.0
		Loop
		If Phi > 90 Then Phi = 180 - Phi

		'Discretization of the intersected region into nalpha-1 parts
		Dim nalpha As Integer = 16              'number of intersections
		' The contact curve is sampled at 16 steps of 22.5 degrees around the smaller cylinder.
		' Index 17 is alpha = 360, which closes the loop. Index 0 is unused.
		Dim x(nalpha + 1) As Double             'x local coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)
		Dim Y(nalpha + 1) As Double             'y local coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)
		Dim z(nalpha + 1) As Double             'z local coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)
		Dim LengthPart As Double = 0            'Total length of the intersected region

		alpha = 0.0
		x(1) = R1                            'local x coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)
		Y(1) = 0.0                           'local y coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)
		z(1) = CylCylIntersectionPoint(R1, R2, Offset, alpha, Phi)   'local z coordinate of the intersection point between cyl 1 and cyl 2 (smaller cyl)

		For index As Integer = 2 To nalpha + 1
			alpha = (index - 1) * 360.0 / nalpha
			x(index) = R1 * Math.Cos(alpha * Math.PI / 180.0)
			Y(index) = R1 * Math.Sin(alpha * Math.PI / 180.0)
			z(index) = CylCylIntersectionPoint(R1, R2, Offset, alpha, Phi)
			LengthPart = LengthPart + Math.Sqrt(Math.Pow(x(index) - x(index - 1), 2.0) + Math.Pow(Y(index) - Y(index - 1), 2.0) + Math.Pow(z(index) - z(index - 1), 2.0))
		Next index

		' When Phi = 0, every z is 1E+30, so the z differences are 0. The length is then the
		' 16-gon perimeter, about 6.24 * R1.
		Length = LengthPart

		Return (Length)
	End Function
	'************************************************************************************************************
	Public Shared Function CylCylIntersectionPoint(ByRef R1 As Double, ByRef R2 As Double, ByRef a As Double, ByRef alpha As Double, ByRef Phi As Double) As Double
		Dim zal As Double      'local z coordinate of the intersection point
		Dim z As Double        'z coordinate of the intersection point along the longitudinal axe of the smaller cylinder
		Dim y As Double        'y coordinate of the intersection point along the longitudinal axe of the smaller cylinder
		Dim Divident As Double 'the distance tangentiel between y and the border of the smaller cyl r2

		Dim CosAlpha As Double = Math.Cos(alpha * Math.PI / 180.0)
		Dim SinAlpha As Double = Math.Sin(alpha * Math.PI / 180.0)

		' Tan(90 degrees) is unbounded, so y is taken as 0 there.
		If Math.Abs(Phi) <> 90 Then
			Dim TanPhi As Double = Math.Tan(Math.Abs(Phi) * Math.PI / 180.0)
			y = R1 * (1 - CosAlpha) / TanPhi
		Else
			y = 0.0
		End If

		' With Phi = 0, y above came from dividing by Tan(0). It is discarded here in favor of
		' 1E+30.
		If Phi <> 0 Then
			'if phi is not equal 0 then
			Dim SinPhi As Double = Math.Sin(Math.Abs(Phi) * Math.PI / 180.0)
			' Distance is the lateral offset of this contact point from the second cylinder's
			' axis. Past R2 the point misses that cylinder, and the cap R2 / SinPhi is used.
			Dim Distance As Double = Math.Abs(a - (R1 * SinAlpha))
			If R2 >= Distance Then
				Divident = ((R2 - Math.Sqrt(R2 * R2 - Distance * Distance)) / SinPhi)
			Else
				Divident = R2 / SinPhi
			End If
			z = Divident + y
		Else
			'if phi = 0 then chose a very large value
			z = 1.0E+30
		End If

		zal = z

		Return (zal)
	End Function
	'************************************************************************************************
	Public Shared Function DistanceBetweenLineAndPoint(ByRef XI As Double, ByRef YI As Double, ByRef xj As Double, ByRef yj As Double, ByRef x As Double, ByRef y As Double) As Double
		Dim a As Double
		Dim b As Double
		Dim c As Double

		a = -(yj - YI)
		b = xj - XI
		c = -((((xj - XI) * YI) - ((yj - YI) * XI)))

		If a = 0.0 And b = 0.0 Then Return (0.0)

		Return Math.Abs(((a * x) + (b * y) + c) / (Math.Sqrt(a ^ 2.0 + b ^ 2.0)))
	End Function
	'************************************************************************************************
	Public Shared Function DistanceFromPointToLine(px As Double, py As Double, pz As Double, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, ByRef dist As Double, ByRef rd As Double) As Boolean
		Dim V21(2) As Double
		Dim AP1(2) As Double
		Dim w(2) As Double
		Dim dp As Double
		Dim lengthOf21 As Double

		' dist is the distance to the infinite line through points 1 and 2. rd is the unclamped
		' projection fraction, 0 at point 1 and 1 at point 2. For example, line (0,0,0)-(2,0,0)
		' and P(1,1,0) give dist 1 and rd 0.5.
		DistanceFromPointToLine = False
		dist = 0.0
		rd = 0.0

		V21(0) = x2 - x1
		V21(1) = y2 - y1
		V21(2) = z2 - z1

		AP1(0) = px - x1
		AP1(1) = py - y1
		AP1(2) = pz - z1

		lengthOf21 = Math.Sqrt(V21(0) ^ 2 + V21(1) ^ 2 + V21(2) ^ 2)

		If (lengthOf21 < xMath.atol) Then Exit Function

		w(0) = V21(1) * AP1(2) - V21(2) * AP1(1)
		w(1) = V21(2) * AP1(0) - V21(0) * AP1(2)
		w(2) = V21(0) * AP1(1) - V21(1) * AP1(0)

		dp = Math.Sqrt(w(0) * w(0) + w(1) * w(1) + w(2) * w(2))

		dist = dp / lengthOf21
		rd = xMath.DotProduct(V21, AP1) / (lengthOf21 * lengthOf21)
		Return (True)
	End Function
	'************************************************************************************************************
	Public Shared Function DotProduct(ByRef a() As Double, ByRef b As Double()) As Double
		' Only the first three elements are read, so longer arrays are accepted.
		Return (a(0) * b(0) + a(1) * b(1) + a(2) * b(2))
	End Function
	'************************************************************************************************************
	Public Shared Function DotProductfromTs(ByRef T1(,) As Double, ByRef t2(,) As Double, ByRef dirr1 As Integer, ByRef dirr2 As Integer) As Double
		Dim dp As Double = 0.0
		Dim i As Integer

		For i = 0 To 2
			' dirr1 and dirr2 are 1-based column numbers, 1..3.
			dp = dp + T1(i, dirr1 - 1) * t2(i, dirr2 - 1)
		Next i
		DotProductfromTs = dp
	End Function
	'************************************************************************************************************
	Public Shared Function Factorial(ByRef n As Integer) As Double
		Dim i As Integer
		Dim product As Double = 1.0

		If n > 170 Then
			Return 0.0
		Else
			For i = 1 To n
				product = product * CDbl(i)
			Next i
			Return product
		End If
	End Function
	'************************************************************************************************************
	Public Shared Function Factorial2(ByRef k As Integer, ByRef n As Integer) As Double
		Dim i As Integer
		Dim Factorial As Double = 1.0

		If n > 170 Then
			Return 0.0
		Else
			' This is the product (k+1)..n, which is n!/k!. It is 1 when k >= n.
			For i = k + 1 To n
				Factorial = Factorial * CDbl(i)
			Next i
			Return Factorial
		End If
	End Function
	'************************************************************************************************************
	Public Shared Sub FillCombinations(ByRef c As Boolean(,), ByRef nc As Integer, ByRef cc As Boolean(), ByVal currentk As Integer, ByVal n As Integer, ByVal currentj As Integer)
		Dim i As Integer, i1 As Integer, d As Boolean()

		ReDim d(n)

		For i = 0 To n - 1
			d(i) = cc(i)
		Next i

		If currentk = 0 Then
			For i = currentj To n - 1
				nc = nc + 1
				For i1 = 0 To currentj
					c(i1, nc) = cc(i1)
				Next i1
				c(i, nc) = True
			Next i
		Else
			For i = currentj To n - currentk
				d(i) = True
				Call FillCombinations(c, nc, d, currentk - 1, n, i)
				d(i) = False
			Next i
		End If
	End Sub
	'************************************************************************************************************
	Public Shared Function FindArcArcIntersection2D(ByRef xi1 As Double, ByRef yi1 As Double,
								   ByRef xj1 As Double, ByRef yj1 As Double,
								   ByRef radius1 As Double,
								   ByRef ArcSide1 As Integer,
								   ByRef xi2 As Double, ByRef yi2 As Double,
								   ByRef xj2 As Double, ByRef yj2 As Double,
								   ByRef radius2 As Double,
								   ByRef ArcSide2 As Integer,
								   ByRef MyTol As Double,
								   ByRef nPoints As Integer,
								   ByRef ArcDist1() As Double, ByRef xr1() As Double, ByRef yr1() As Double,
								   ByRef ArcDist2() As Double, ByRef xr2() As Double, ByRef yr2() As Double
								   ) As Boolean

		'   return success as true when arcs come tangent to each other and there is just one intersection point
		'   return success as false when arcs do not come together
		'   return success as false when only one arc is outside other arc but there is no intersection point


		Dim a As Double
		Dim d As Double             'distance between two centers of circle
		Dim L1 As Double            'radius of a larger circle
		Dim L2 As Double            'radius of a smaller circle
		Dim h As Double
		Dim ArcSide() As Double = Nothing
		Dim nFound As Integer
		' Intersects two arcs, each given by chord ends, radius and ArcSide, in 2D. It returns
		' True only when nPoints > 0. Points go in slots 1 and 2 of the six output arrays, and
		' slot 0 is unused.
		FindArcArcIntersection2D = False

		If Math.Sqrt((xj1 - xi1) ^ 2 + (yj1 - yi1) ^ 2) < MyTol Then Exit Function
		If Math.Sqrt((xj2 - xi2) ^ 2 + (yj2 - yi2) ^ 2) < MyTol Then Exit Function

		nPoints = 0

		' The outputs are resized to three elements here, so any arrays the caller passed in are
		' replaced.
		ReDim ArcDist1(2)
		ReDim xr1(2)
		ReDim yr1(2)

		ReDim ArcDist2(2)
		ReDim xr2(2)
		ReDim yr2(2)

		'Coordinates of the first center
		Dim x1 As Double
		Dim x2 As Double
		Dim y1 As Double
		Dim y2 As Double
		Dim coord(3) As Double
		Dim normal(3) As Double

		Dim Lcoord As Double
		Dim ShortSide As Integer
		Dim tx As Double
		Dim ty As Double
		Dim h1 As Double
		Dim h2 As Double
		Dim XCenter1 As Double
		Dim YCenter1 As Double
		Dim XCenter2 As Double
		Dim YCenter2 As Double
		Dim xEnd As Double
		Dim yEnd As Double
		Dim xMid As Double
		Dim yMid As Double
		Dim xPt As Double
		Dim yPt As Double
		Dim s As Double
		Dim temp As Double

		'FIND COORDINATES OF ARC 1
		If Not Vector(coord, Lcoord, xi1, yi1, 0.0, xj1, yj1, 0.0) Then Exit Function

		' An arc whose radius is no more than half its chord plus tol is rejected. Semicircles
		' cannot be intersected here.
		If radius1 <= Lcoord / 2.0 + xMath.tol Then Exit Function

		x1 = (xi1 + xj1) / 2.0
		y1 = (yi1 + yj1) / 2.0

		' h1 is the offset from the chord midpoint to the center along the normal. For example,
		' chord 6 and radius 5 give h1 = 4.
		h1 = Math.Sqrt(radius1 ^ 2 - (Lcoord / 2.0) ^ 2)

		tx = coord(0)
		ty = coord(1)

		' ArcSide 2 and 1 put the center on opposite sides of the chord. Any other value leaves
		' normal at zero, which places the center on the chord midpoint.
		If ArcSide1 = eArcSide.Right Then   'right 

			If Math.Abs(tx) < MyTol Then        'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points left -> center to the left
					normal(1) = -1.0
				Else                            'arc cord points down -> right normal points right -> center to the right
					normal(1) = 1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points down -> center below arc
					normal(2) = 1.0
				Else                            'arc cord points left -> right normal points up -> center up to arc
					normal(2) = -1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = -ty
				normal(2) = tx
			End If

		ElseIf ArcSide1 = eArcSide.Left Then     'left
			If Math.Abs(tx) < MyTol Then            'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points right -> center to the left 
					normal(1) = 1.0
				Else                            'arc cord points down -> right normal points left -> center to the right 
					normal(1) = -1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points up -> center above below arc
					normal(2) = -1.0
				Else                            'arc cord points left -> right normal points down -> center down to arc
					normal(2) = 1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = ty
				normal(2) = -tx
			End If
		End If
		XCenter1 = x1 + h1 * normal(1)
		YCenter1 = y1 + h1 * normal(2)

		'FIND CO0RDINATES OF ARC 2
		If Not Vector(coord, Lcoord, xi2, yi2, 0.0, xj2, yj2, 0.0) Then Exit Function
		If radius2 <= Lcoord / 2.0 + xMath.tol Then Exit Function

		x2 = (xi2 + xj2) / 2.0
		y2 = (yi2 + yj2) / 2.0

		h2 = Math.Sqrt(radius2 ^ 2 - (Lcoord / 2.0) ^ 2)

		tx = coord(0)
		ty = coord(1)

		If ArcSide2 = eArcSide.Right Then   'right 

			If Math.Abs(tx) < MyTol Then        'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points left -> center to the left
					normal(1) = -1.0
				Else                            'arc cord points down -> right normal points right -> center to the right
					normal(1) = 1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points down -> center below arc
					normal(2) = 1.0
				Else                            'arc cord points left -> right normal points up -> center up to arc
					normal(2) = -1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = -ty
				normal(2) = tx
			End If

		ElseIf ArcSide2 = eArcSide.Left Then     'left
			If Math.Abs(tx) < MyTol Then            'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points right -> center to the left 
					normal(1) = 1.0
				Else                            'arc cord points down -> right normal points left -> center to the right 
					normal(1) = -1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points up -> center above below arc
					normal(2) = -1.0
				Else                            'arc cord points left -> right normal points down -> center down to arc
					normal(2) = 1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = ty
				normal(2) = -tx
			End If
		End If
		XCenter2 = x2 + h2 * normal(1)
		YCenter2 = y2 + h2 * normal(2)

		'   Calculate the distance d between two centers and find smaller circle
		d = Math.Sqrt(Math.Pow((XCenter2 - XCenter1), 2.0) + Math.Pow((YCenter2 - YCenter1), 2.0))
		' Concentric circles are rejected, because they either coincide or never meet.
		If d < MyTol Then Exit Function

		If radius1 < radius2 Then
			L1 = radius2
			L2 = radius1
			ShortSide = 1
		Else
			L1 = radius1
			L2 = radius2
			ShortSide = 2
		End If

		'   When the distance between two centers d is larger than sum of radiuses there is no intrsection between circles - exit function
		If d > radius1 + radius2 + MyTol Then Exit Function

		'   When the distance between two centers d is larger than difference of radiuses there is no contact between BIG circle and arc of SMALL circle - exit function
		If d + L2 < L1 - MyTol Then Exit Function

		' This is the external tangency band, d within MyTol of r1 + r2. The single contact lies
		' on the line joining the centers, so that line must cut each arc exactly once.
		If d > radius1 + radius2 - MyTol Then
			'  Exteral tangent Alarcs come tangent to each other and they have only one intersection point
			If FindLineArcIntersection2D(XCenter1, YCenter1, XCenter2, YCenter2,
															  xi1, yi1, xj1, yj1, radius1, ArcSide1,
															  MyTol, nFound, ArcDist1, xr1, yr1, ArcSide) Then
				If nFound = 1 Then
					If FindLineArcIntersection2D(XCenter1, YCenter1, XCenter2, YCenter2,
											xi2, yi2, xj2, yj2, radius2, ArcSide2,
											MyTol, nFound, ArcDist2, xr2, yr2, ArcSide) Then
						If nFound = 1 Then
							'  Arcs have exactly one common point
							nPoints = 1
						End If
					End If
				End If
			End If
		ElseIf d + L2 < L1 + MyTol Then
			'  They touch each other internally; the distance d from lower circle centre to tangent contact point is d M L2/L1
			If ShortSide = 1 Then
				' This is internal tangency. The test segment runs from the larger circle's center
				' through the smaller one's center to a length of d + 2 * r_small. It therefore
				' passes the contact point, which lies at r_big = d + r_small from the larger
				' center.
				x1 = XCenter2 : y1 = YCenter2
				x2 = XCenter1 : y2 = YCenter1
				xEnd = x1 + (x2 - x1) * (d + (2.0 * radius1)) / d
				yEnd = y1 + (y2 - y1) * (d + (2.0 * radius1)) / d

				'   testing point is for arc No.1
				If FindLineArcIntersection2D(x1, y1, xEnd, yEnd,
																  xi1, yi1, xj1, yj1, radius1, ArcSide1,
																  MyTol, nFound, ArcDist1, xr1, yr1, ArcSide) Then
					If nFound = 1 Then
						'   testing point is on arc No.1 - test if it is on arc No.2
						If FindLineArcIntersection2D(x1, y1, xEnd, yEnd,
											   xi2, yi2, xj2, yj2, radius2, ArcSide2,
											   MyTol, nFound, ArcDist2, xr2, yr2, ArcSide) Then
							If nFound = 1 Then
								'  Arcs have exactly one common point
								nPoints = 1
							End If
						End If
					End If
				End If
			Else
				x1 = XCenter1 : y1 = YCenter1
				x2 = XCenter2 : y2 = YCenter2
				xEnd = x1 + (x2 - x1) * (d + (2.0 * radius2)) / d
				yEnd = y1 + (y2 - y1) * (d + (2.0 * radius2)) / d
				'   testing point is for arc No.1
				If FindLineArcIntersection2D(x1, y1, xEnd, yEnd,
																  xi1, yi1, xj1, yj1, radius1, ArcSide1,
																  MyTol, nFound, ArcDist1, xr1, yr1, ArcSide) Then
					If nFound = 1 Then
						'   testing point is on arc No.1 - test if it is on arc No.2
						If FindLineArcIntersection2D(x1, y1, xEnd, yEnd,
											   xi2, yi2, xj2, yj2, radius2, ArcSide2,
											   MyTol, nFound, ArcDist2, xr2, yr2, ArcSide) Then
							If nFound = 1 Then
								'  Arcs have exactly one common point
								nPoints = 1
							End If
						End If
					End If
				End If
			End If
		Else
			'   INTERNAL INTERSECTION OF ARCS : FIND INTERSECTION POINTS
			a = d
			h = radius1
			L2 = radius2
			x1 = XCenter1
			x2 = XCenter2
			y1 = YCenter1
			y2 = YCenter2

			'   Distance from the first center to the cord connecting the intersection points
			s = ((h ^ 2) - (L2 ^ 2) + (a ^ 2)) / (2.0 * a)
			' s is the distance from center 1 to the common chord, measured along the center line.
			' temp is the squared half-chord. For example, r1 = r2 = 5 and d = 6 give s = 3 and a
			' half-chord of 4.
			temp = h ^ 2 - s ^ 2

			' This keeps Sqrt from receiving a negative value.
			If temp < 0.0 Then Exit Function

			h1 = Math.Sqrt(temp)

			'   mid-point of the cord on the center line:
			xMid = x1 + s * (x2 - x1) / a
			yMid = y1 + s * (y2 - y1) / a
			'   first intersection point:
			xPt = xMid + h1 * (y2 - y1) / a
			yPt = yMid - h1 * (x2 - x1) / a
			' Each candidate is written into slot nPoints + 1. A rejected candidate's slot is
			' overwritten by the next candidate, so only accepted points remain in slots
			' 1..nPoints.
			If PointOnArc2D(xPt, yPt,
												  xi1, yi1, xj1, yj1, radius1, ArcSide1,
												  MyTol, ArcDist1(nPoints + 1), xr1(nPoints + 1), yr1(nPoints + 1)) _
												  AndAlso
												PointOnArc2D(xPt, yPt,
												  xi2, yi2, xj2, yj2, radius2, ArcSide2,
												  MyTol, ArcDist2(nPoints + 1), xr2(nPoints + 1), yr2(nPoints + 1)) Then
				nPoints = nPoints + 1
			End If
			'   second intersection point:
			xPt = xMid - h1 * (y2 - y1) / a
			yPt = yMid + h1 * (x2 - x1) / a
			If PointOnArc2D(xPt, yPt,
												  xi1, yi1, xj1, yj1, radius1, ArcSide1,
												  MyTol, ArcDist1(nPoints + 1), xr1(nPoints + 1), yr1(nPoints + 1)) _
											AndAlso
											   PointOnArc2D(xPt, yPt,
												  xi2, yi2, xj2, yj2, radius2, ArcSide2,
												  MyTol, ArcDist2(nPoints + 1), xr2(nPoints + 1), yr2(nPoints + 1)) Then
				nPoints = nPoints + 1
			End If
		End If
		If nPoints <> 0 Then
			FindArcArcIntersection2D = True
		End If
	End Function
	'************************************************************************************************
	Public Shared Function FindAreaClick(ByRef x As Double, ByRef Y As Double,
									ByRef x1 As Double, ByRef y1 As Double,
									ByRef x2 As Double, ByRef y2 As Double,
									ByRef x3 As Double, ByRef y3 As Double,
									ByRef x4 As Double, ByRef y4 As Double,
									ByRef distance As Double,
									Optional ByRef dM As Double = 0.0) As Boolean
		'   Finds the possible click on an elements boundary line. EasyClick
		Dim cp As Integer

		FindAreaClick = False
		distance = 0.0

		Dim numP As Integer = 0
		Dim numM As Integer = 0

		cp = Math.Sign(GetAreaCross(x, Y, x1, y1, x2, y2))
		If cp > 0 Then numP = numP + 1
		If cp < 0 Then numM = numM + 1

		cp = Math.Sign(GetAreaCross(x, Y, x2, y2, x3, y3))
		If cp > 0 Then numP = numP + 1
		If cp < 0 Then numM = numM + 1

		' Not binds looser than =, so this means corners 3 and 4 differ. Equal corners skip that
		' edge, which lets a triangle be passed.
		If Not x3 = x4 Or Not y3 = y4 Then
			cp = Math.Sign(GetAreaCross(x, Y, x3, y3, x4, y4))
			If cp > 0 Then numP = numP + 1
			If cp < 0 Then numM = numM + 1
		End If

		cp = Math.Sign(GetAreaCross(x, Y, x4, y4, x1, y1))
		If cp > 0 Then numP = numP + 1
		If cp < 0 Then numM = numM + 1

		Dim rd As Double
		' And binds tighter than Or, so this reads (all positive) Or (all negative). A zero cross
		' product, meaning the point lies on an edge's line, counts for neither side.
		If numP > 0 And numM = 0 Or numP = 0 And numM > 0 Then
			FindAreaClick = True
		ElseIf FindLineClick(x, Y, x1, y1, x2, y2, distance, rd, dM) Then
			FindAreaClick = True
		ElseIf FindLineClick(x, Y, x2, y2, x3, y3, distance, rd, dM) Then
			FindAreaClick = True
		ElseIf FindLineClick(x, Y, x3, y3, x4, y4, distance, rd, dM) Then
			FindAreaClick = True
		ElseIf FindLineClick(x, Y, x4, y4, x1, y1, distance, rd, dM) Then
			FindAreaClick = True
		End If

	End Function
	'************************************************************************************************
	Public Shared Function FindIntersection(ByRef xi1 As Double, ByRef yi1 As Double,
		ByRef xj1 As Double, ByRef yj1 As Double,
		ByRef xi2 As Double, ByRef yi2 As Double,
		ByRef xj2 As Double, ByRef yj2 As Double,
		ByRef r As Double, ByRef S As Double) As Boolean
		Dim d As Double     'Determinant
		Dim dcheck As Double

		FindIntersection = False
		d = (xj1 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yj1 - yi1)
		' |d| / dcheck is the sine of the angle between the lines, and values under tol are
		' treated as parallel. The atol check below catches a zero-length line, where dcheck is 0.
		dcheck = Math.Sqrt((xj1 - xi1) ^ 2 + (yj1 - yi1) ^ 2) * Math.Sqrt((xj2 - xi2) ^ 2 + (yj2 - yi2) ^ 2)
		If dcheck > 0 AndAlso (Math.Abs(d / dcheck) < tol) Then Exit Function
		If System.Math.Abs(d) < atol Then Exit Function

		r = ((xi2 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yi2 - yi1)) / d
		S = ((xi2 - xi1) * (yj1 - yi1) - (xj1 - xi1) * (yi2 - yi1)) / d

		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function FindIntersectionPoint(ByRef xi1 As Double, ByRef yi1 As Double, ByRef xj1 As Double, ByRef yj1 As Double, ByRef xi2 As Double, ByRef yi2 As Double, ByRef xj2 As Double, ByRef yj2 As Double, ByRef r As Double, ByRef s As Double) As Boolean
		Dim d As Double     'Determinant

		FindIntersectionPoint = False
		d = (xj1 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yj1 - yi1)
		' Only an exactly zero determinant is rejected here. r and s are written even when the
		' range test below fails.
		If d = 0.0 Then Exit Function
		r = ((xi2 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yi2 - yi1)) / d
		s = ((xi2 - xi1) * (yj1 - yi1) - (xj1 - xi1) * (yi2 - yi1)) / d

		If r >= 0.0# And r <= 1.0# And s >= 0.0# And s <= 1.0# Then
			FindIntersectionPoint = True
		End If

	End Function
	'************************************************************************************************
	Public Shared Function FindIntersectionPointInOrOut(ByRef xi1 As Double, ByRef yi1 As Double, ByRef xj1 As Double, ByRef yj1 As Double, ByRef xi2 As Double, ByRef yi2 As Double, ByRef xj2 As Double, ByRef yj2 As Double, ByRef r As Double, ByRef s As Double) As Boolean
		Dim d As Double     'Determinant

		FindIntersectionPointInOrOut = False
		d = (xj1 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yj1 - yi1)
		If Math.Abs(d) < atol Then Exit Function

		r = ((xi2 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yi2 - yi1)) / d
		s = ((xi2 - xi1) * (yj1 - yi1) - (xj1 - xi1) * (yi2 - yi1)) / d

		FindIntersectionPointInOrOut = True

	End Function
	'************************************************************************************************
	Public Shared Function FindIntersectionPointWithTol(ByRef xi1 As Double, ByRef yi1 As Double, ByRef xj1 As Double, ByRef yj1 As Double, ByRef xi2 As Double, ByRef yi2 As Double, ByRef xj2 As Double, ByRef yj2 As Double, DistTol As Double, ByRef r As Double, ByRef s As Double) As Boolean
		Dim d As Double     'Determinant
		Dim rTol As Double
		Dim sTol As Double

		FindIntersectionPointWithTol = False
		d = (xj1 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yj1 - yi1)
		If d = 0.0 Then Exit Function
		r = ((xi2 - xi1) * (yj2 - yi2) - (xj2 - xi2) * (yi2 - yi1)) / d
		s = ((xi2 - xi1) * (yj1 - yi1) - (xj1 - xi1) * (yi2 - yi1)) / d

		' The distance tolerance becomes a parameter tolerance on each line. For example, length
		' 10 and DistTol 0.01 give 0.001. A zero-length line already exits above, because then d =
		' 0.
		rTol = DistTol / Math.Sqrt(((xj1 - xi1) ^ 2 + (yj1 - yi1) ^ 2))
		sTol = DistTol / Math.Sqrt(((xj2 - xi2) ^ 2 + (yj2 - yi2) ^ 2))

		If r >= -rTol And r <= 1.0 + rTol And s >= -sTol And s <= 1.0 + sTol Then
			FindIntersectionPointWithTol = True
			If r < 0.0 Then r = 0.0
			If r > 1.0 Then r = 1.0
			If s < 0.0 Then s = 0.0
			If s > 1.0 Then s = 1.0
		End If

	End Function
	'************************************************************************************************
	Public Shared Function FindIntersectionPoint3D(ByRef xi1 As Double, ByRef yi1 As Double, ByRef zi1 As Double, ByRef xj1 As Double, ByRef yj1 As Double, ByRef zj1 As Double, ByRef xi2 As Double, ByRef yi2 As Double, ByRef zi2 As Double, ByRef xj2 As Double, ByRef yj2 As Double, ByRef zj2 As Double, ByRef rd1 As Double, ByRef rd2 As Double) As Boolean
		Dim V1(3) As Double
		Dim V2(3) As Double
		Dim v3(3) As Double
		Dim l1 As Double
		Dim l2 As Double
		Dim DistTol As Double
		Dim AngTol As Double
		Dim l As Integer
		Dim r As Double
		Dim maxp As Double
		Dim minp As Double
		Dim PT0(3) As Double
		Dim PT1(3) As Double

		DistTol = xApplication.ObjectModel.Dimensions.LengthTol
		AngTol = 90.0
		FindIntersectionPoint3D = False
		rd1 = 0.0
		rd2 = 0.0

		maxp = xi1
		If xj1 < xi1 Then
			maxp = xj1
			minp = xi1
		Else
			minp = xj1
		End If
		maxp = maxp - xApplication.ObjectModel.Dimensions.LengthTol
		minp = minp + xApplication.ObjectModel.Dimensions.LengthTol

		If xi2 < maxp And xj2 < maxp Then Exit Function
		If xi2 > minp And xj2 > minp Then Exit Function

		maxp = yi1
		If yj1 < yi1 Then
			maxp = yj1
			minp = yi1
		Else
			minp = yj1
		End If
		maxp = maxp - xApplication.ObjectModel.Dimensions.LengthTol
		minp = minp + xApplication.ObjectModel.Dimensions.LengthTol

		If yi2 < maxp And yj2 < maxp Then Exit Function
		If yi2 > minp And yj2 > minp Then Exit Function

		maxp = zi1
		If zj1 < zi1 Then
			maxp = zj1
			minp = zi1
		Else
			minp = zj1
		End If
		maxp = maxp - xApplication.ObjectModel.Dimensions.LengthTol
		minp = minp + xApplication.ObjectModel.Dimensions.LengthTol

		If zi2 < maxp And zj2 < maxp Then Exit Function
		If zi2 > minp And zj2 > minp Then Exit Function

		If PointOnLine(xi2, yi2, zi2, xi1, yi1, zi1, xj1, yj1, zj1, AngTol, DistTol, rd1) Then
			rd2 = 0.0
			FindIntersectionPoint3D = True
			Exit Function
		End If

		If PointOnLine(xj2, yj2, zj2, xi1, yi1, zi1, xj1, yj1, zj1, AngTol, DistTol, rd1) Then
			rd2 = 1.0
			FindIntersectionPoint3D = True
			Exit Function
		End If

		If Not Vector(V1, l1, xi1, yi1, zi1, xj1, yj1, zj1) Then GoTo NoIntersection
		If Not Vector(V2, l2, xi2, yi2, zi2, xj2, yj2, zj2) Then GoTo NoIntersection
		If Not CrossProduct(V1, V2, v3, xMath.tol) Then GoTo NoIntersection
		l = 1
		If Math.Abs(v3(1)) > Math.Abs(v3(0)) Then
			l = 2
		ElseIf Math.Abs(v3(2)) > Math.Abs(v3(0)) And Math.Abs(v3(2)) > Math.Abs(v3(1)) Then
			l = 3
		End If

		If l = 1 Then
			If Not FindIntersectionPoint(yi1, zi1, yj1, zj1, yi2, zi2, yj2, zj2, rd1, rd2) Then GoTo NoIntersection
		ElseIf l = 2 Then
			If Not FindIntersectionPoint(xi1, zi1, xj1, zj1, xi2, zi2, xj2, zj2, rd1, rd2) Then GoTo NoIntersection
		Else
			If Not FindIntersectionPoint(xi1, yi1, xj1, yj1, xi2, yi2, xj2, yj2, rd1, rd2) Then GoTo NoIntersection
		End If

		PT0(0) = xi1 + V1(0) * rd1 * l1
		PT0(1) = yi1 + V1(1) * rd1 * l1
		PT0(2) = zi1 + V1(2) * rd1 * l1

		PT1(0) = xi2 + V2(0) * rd2 * l2
		PT1(1) = yi2 + V2(1) * rd2 * l2
		PT1(2) = zi2 + V2(2) * rd2 * l2

		r = (PT1(0) - PT0(0)) ^ 2 + (PT1(1) - PT0(1)) ^ 2 + (PT1(2) - PT0(2)) ^ 2

		If r <= xApplication.ObjectModel.Dimensions.LengthTol Then FindIntersectionPoint3D = True
		Exit Function

NoIntersection:
		' Every failure after the end-point tests resets both fractions to 0.
		rd1 = 0.0
		rd2 = 0.0
	End Function
	'************************************************************************************************
	Public Shared Function FindIntersectionPoint3D2(ByRef xi1 As Double, ByRef yi1 As Double, ByRef zi1 As Double,
							 ByRef xj1 As Double, ByRef yj1 As Double, ByRef zj1 As Double,
							 ByRef xi2 As Double, ByRef yi2 As Double, ByRef zi2 As Double,
							 ByRef xj2 As Double, ByRef yj2 As Double, ByRef zj2 As Double,
							 ByRef rd1 As Double, ByRef rd2 As Double) As Boolean
		'find intersection between two lines constructed by four points: I1, J1 from one line  I2, J2
		'Four points define lines that newer intersect each other and result errors
		Static PT0(3) As Double
		Static PT1(3) As Double
		Static V3(3) As Double
		Dim l As Integer
		Dim length As Double
		FindIntersectionPoint3D2 = False
		rd1 = 0.0

		rd2 = 0.0

		If Not Vector(PT0, length, xi1, yi1, zi1, xj1, yj1, zj1) Then Exit Function

		If Not Vector(PT1, length, xi2, yi2, zi2, xj2, yj2, zj2) Then Exit Function

		If Not CrossProduct(PT0, PT1, V3, xMath.tol) Then Exit Function

		l = 1
		If Math.Abs(V3(1)) > Math.Abs(V3(0)) Then
			l = 2
		Else
			If Math.Abs(V3(2)) > Math.Abs(V3(0)) And
			   Math.Abs(V3(2)) > Math.Abs(V3(1)) Then
				l = 3
			End If
		End If

		If l = 1 Then
			If Not FindIntersectionPoint(yi1, zi1, yj1, zj1, yi2, zi2, yj2, zj2, rd1, rd2) Then Exit Function

		Else
			If l = 2 Then
				If Not FindIntersectionPoint(xi1, zi1, xj1, zj1, xi2, zi2, xj2, zj2, rd1, rd2) Then Exit Function

			Else
				If Not FindIntersectionPoint(xi1, yi1, xj1, yj1, xi2, yi2, xj2, yj2, rd1, rd2) Then Exit Function

			End If
		End If
		FindIntersectionPoint3D2 = True
	End Function
	'************************************************************************************************
	Public Shared Function FindLineArcIntersection2D(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double,
								   ByRef XI As Double, ByRef yi As Double,
								   ByRef xj As Double, ByRef Yj As Double,
								   ByRef Radius As Double,
								   ByRef ArcSide As Integer,
								   ByRef MyTol As Double,
								   ByRef nPoints As Integer,
								   ByRef ArcDist() As Double, ByRef xr() As Double, ByRef yr() As Double,
								   ByRef RD() As Double) As Boolean
		'Find the intersection(s) between the line and the arc. Only arc, not element
		'All coordinates are local to the arc's Tcs.
		'Finds at most 2 intersections.
		Dim l_i As Double       'length of arc arcord
		Dim d As Double         'Determinant
		Dim har As Double
		Dim s As Double
		Dim sy As Double
		Dim rdM As Double
		Dim lx1 As Double
		Dim ly1 As Double
		Dim lx2 As Double
		Dim ly2 As Double

		' Intersects the segment (x1,y1)-(x2,y2) with the arc. It returns True only when nPoints >
		' 0. Results go in slots 1 and 2 of ArcDist, xr, yr and RD. RD is the fraction along the
		' segment, clamped to [0, 1].
		FindLineArcIntersection2D = False

		If Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) < MyTol Then Exit Function

		nPoints = 0

		' The four output arrays are replaced by new three-element arrays on every call that gets
		' past the length check.
		ReDim ArcDist(2)
		ReDim xr(2)
		ReDim yr(2)
		ReDim RD(2)

		'Coordinates of the center
		Dim CX As Double
		Dim CY As Double
		Dim coord(3) As Double
		Dim Lcoord As Double
		Dim normal(3) As Double
		Dim tx As Double
		Dim ty As Double
		Dim h As Double
		Dim XCenter As Double
		Dim YCenter As Double

		If Not xMath.Vector(coord, Lcoord, XI, yi, 0.0, xj, Yj, 0.0) Then Exit Function
		If Radius <= Lcoord / 2.0 + xMath.tol Then Exit Function

		CX = (XI + xj) / 2.0
		CY = (yi + Yj) / 2.0

		h = Math.Sqrt(Radius ^ 2 - (Lcoord / 2.0) ^ 2)

		tx = coord(0)
		ty = coord(1)

		If ArcSide = eArcSide.Right Then   'right 

			If Math.Abs(tx) < MyTol Then        'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points left -> center to the left
					normal(1) = -1.0
				Else                            'arc cord points down -> right normal points right -> center to the right
					normal(1) = 1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points down -> center below arc
					normal(2) = 1.0
				Else                            'arc cord points left -> right normal points up -> center up to arc
					normal(2) = -1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = -ty
				normal(2) = tx
			End If

		ElseIf ArcSide = eArcSide.Left Then     'left
			If Math.Abs(tx) < MyTol Then            'arc cord is vertical -> normal is horizontal
				If ty > 0.0 Then                'arc cord points up -> right normal points right -> center to the left 
					normal(1) = 1.0
				Else                            'arc cord points down -> right normal points left -> center to the right 
					normal(1) = -1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(ty) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If tx > 0.0 Then                'arc cord points right -> right normal points up -> center above below arc
					normal(2) = -1.0
				Else                            'arc cord points left -> right normal points down -> center down to arc
					normal(2) = 1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = ty
				normal(2) = -tx
			End If
		End If
		XCenter = CX + h * normal(1)
		YCenter = CY + h * normal(2)

		'Translate the line ends to a local csys with its origin at the arc center (XCenter, YCenter)
		lx1 = x1 - XCenter
		ly1 = y1 - YCenter
		lx2 = x2 - XCenter
		ly2 = y2 - YCenter
		l_i = Math.Sqrt(Math.Pow(lx2 - lx1, 2.0) + (Math.Pow(ly2 - ly1, 2.0)))
		' rdM converts MyTol into a fraction of the segment. For example, length 100 and MyTol
		' 0.01 give 1E-4, so a hit up to MyTol past either end still counts.
		rdM = MyTol / l_i

		'The vertical line
		If Math.Abs(lx2 - lx1) < atol Then
			d = Math.Pow(Radius, 2.0) - Math.Pow(lx1, 2.0)
			If d >= 0.0 Then
				s = Math.Sqrt(d)
				RD(nPoints + 1) = (s - ly1) / (ly2 - ly1)
				If RD(nPoints + 1) > -rdM And RD(nPoints + 1) < 1 + rdM Then
					If PointOnArc2D(lx1 + XCenter, s + YCenter, XI, yi, xj, Yj, Radius, ArcSide,
									  MyTol, ArcDist(nPoints + 1), xr(nPoints + 1), yr(nPoints + 1)) Then
						nPoints = nPoints + 1
						If RD(nPoints) < 0.0 Then RD(nPoints) = 0.0
						If RD(nPoints) > 1.0 Then RD(nPoints) = 1.0
					End If
				End If

				s = -s
				RD(nPoints + 1) = (s - ly1) / (ly2 - ly1)
				If RD(nPoints + 1) > -rdM And RD(nPoints + 1) < 1 + rdM Then
					If PointOnArc2D(lx1 + XCenter, s + YCenter, XI, yi, xj, Yj, Radius, ArcSide,
									  MyTol, ArcDist(nPoints + 1), xr(nPoints + 1), yr(nPoints + 1)) Then
						' The second hit is kept only if it is at least MyTol from the first, so a
						' tangent line yields one point. When the first hit was rejected, nPoints
						' = 0 and this one takes slot 1.
						If Math.Sqrt(Math.Pow(xr(2) - xr(1), 2.0) + (Math.Pow(yr(2) - yr(1), 2.0))) >= MyTol _
											   Or nPoints = 0 Then
							nPoints = nPoints + 1
							If RD(nPoints) < 0.0 Then RD(nPoints) = 0.0
							If RD(nPoints) > 1.0 Then RD(nPoints) = 1.0
						End If
					End If
				End If
			End If
		Else
			'    Other Lines
			'    Line: y = ax + b
			Dim a As Double     'Slope
			Dim b As Double     'Constant
			' The line ends were moved so that the arc center is the origin. The line becomes y =
			' a*x + b, and the circle becomes x^2 + y^2 = R^2.
			a = (ly2 - ly1) / (lx2 - lx1)
			b = ly1 - a * lx1

			' Substituting gives (1 + a^2)x^2 + 2abx + b^2 - R^2 = 0. d is a quarter of its
			' discriminant, R^2(1 + a^2) - b^2, and d < 0 means the line misses the circle.
			d = (Math.Pow(Radius, 2.0) + (Math.Pow(Radius, 2.0)) * (Math.Pow(a, 2.0)) - (Math.Pow(b, 2.0)))
			If d < 0.0 Then Exit Function
			har = Math.Sqrt(d)
			har = d

			If har < -0.000001 Then Exit Function
			'  If har is slightly negative, assume 0
			If har < 0.0 Then har = 0.0
			' The roots are x = (-ab +- Sqrt(d)) / (1 + a^2) and y = (b +- a*Sqrt(d)) / (1 + a^2).
			' For example, R = 5, a = 0 and b = 3 give (4, 3) and (-4, 3).
			s = (((-a * b + Math.Sqrt(har))) / (1.0 + (Math.Pow(a, 2.0))))
			sy = (b + a * Math.Sqrt(har)) / (1.0 + (Math.Pow(a, 2.0)))
			RD(nPoints + 1) = (s - lx1) / (lx2 - lx1)
			If RD(nPoints + 1) > -rdM And RD(nPoints + 1) < 1 + rdM Then
				If PointOnArc2D(s + XCenter, sy + YCenter, XI, yi, xj, Yj, Radius, ArcSide,
								  MyTol, ArcDist(nPoints + 1), xr(nPoints + 1), yr(nPoints + 1)) Then
					nPoints = nPoints + 1
					If RD(nPoints) < 0.0 Then RD(nPoints) = 0.0
					If RD(nPoints) > 1.0 Then RD(nPoints) = 1.0
				End If
			End If

			s = (((-a * b - Math.Sqrt(har))) / (1.0 + (Math.Pow(a, 2.0))))
			sy = (b - a * Math.Sqrt(har)) / (1.0 + (Math.Pow(a, 2.0)))
			RD(nPoints + 1) = (s - lx1) / (lx2 - lx1)
			If RD(nPoints + 1) > -rdM And RD(nPoints + 1) < 1 + rdM Then
				If PointOnArc2D(s + XCenter, sy + YCenter, XI, yi, xj, Yj, Radius, ArcSide,
								  MyTol, ArcDist(nPoints + 1), xr(nPoints + 1), yr(nPoints + 1)) Then
					If Math.Sqrt(Math.Pow(xr(2) - xr(1), 2.0) + (Math.Pow(yr(2) - yr(1), 2.0))) >= MyTol _
										   Or nPoints = 0 Then
						nPoints = nPoints + 1
						If RD(nPoints) < 0.0 Then RD(nPoints) = 0.0
						If RD(nPoints) > 1.0 Then RD(nPoints) = 1.0
					End If
				End If
			End If
		End If

		If nPoints <> 0 Then FindLineArcIntersection2D = True
	End Function
	'************************************************************************************************
	Public Shared Function FindLineClick(ByRef xp As Double, ByRef yp As Double,
												  ByRef XI As Double, ByRef yi As Double,
												  ByRef xj As Double, ByRef Yj As Double,
												  ByRef distance As Double, ByRef RD As Double,
												  Optional ByRef db As Double = 0.0) As Boolean
		'   Determines if point P is a control point. Return the rd and distance
		'   If inside returns true
		Dim x21 As Double
		Dim y21 As Double
		Dim l21 As Double
		Dim xP1 As Double
		Dim yP1 As Double
		Dim lp1 As Double
		Dim minp As Double
		Dim maxp As Double

		FindLineClick = False
		distance = 0.0
		RD = 0.0

		minp = XI
		If xj < XI Then minp = xj
		maxp = xj
		If xj < XI Then maxp = XI
		minp = minp - db
		maxp = maxp + db

		' The box widened by db is checked first, so points far from the segment skip the square
		' roots.
		If xp < minp Then Exit Function
		If xp > maxp Then Exit Function

		minp = yi
		If Yj < yi Then minp = Yj
		maxp = Yj
		If Yj < yi Then maxp = yi
		minp = minp - db
		maxp = maxp + db

		If yp < minp Then Exit Function
		If yp > maxp Then Exit Function

		x21 = xj - XI
		y21 = (Yj - yi)
		l21 = Math.Sqrt(x21 * x21 + y21 * y21)

		xP1 = xp - XI
		yP1 = yp - yi
		lp1 = Math.Sqrt(xP1 * xP1 + yP1 * yP1)

		If l21 = 0.0 Then
			distance = lp1      'If the line has zero length, then assume the distance is just to 
		Else
			distance = Math.Abs(x21 * yP1 - xP1 * y21) / l21
		End If
		' distance is measured to the infinite line. The box above is what limits hits near the
		' ends.
		If distance > db Then Exit Function

		FindLineClick = True

		' A zero-length line returns True with RD 0.
		If l21 = 0.0 Then Exit Function

		RD = (x21 * xP1 + y21 * yP1) / (l21 * l21)
		If (RD < 0.0) Then
			RD = 0.0
		ElseIf (RD > 1.0) Then
			RD = 1.0
		End If
		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function FindLineIntersection2D(ByRef xia As Double, ByRef yia As Double,
												  ByRef xja As Double, ByRef yja As Double,
												  ByRef xib As Double, ByRef yib As Double,
												  ByRef xjb As Double, ByRef yjb As Double,
												  ByRef RDA As Double, ByRef RDB As Double) As Boolean
		'   Finds the intersection of 2 infinite (not necessarily normal to one another) lines
		Dim D As Double     'Determinant

		FindLineIntersection2D = False
		D = (xja - xia) * (yjb - yib) - (xjb - xib) * (yja - yia)
		If System.Math.Abs(D) < atol Then Exit Function
		' RDA and RDB are unbounded fractions on the two infinite lines.
		RDA = ((xib - xia) * (yjb - yib) - (xjb - xib) * (yib - yia)) / D
		RDB = ((xib - xia) * (yja - yia) - (xja - xia) * (yib - yia)) / D

		Return True
	End Function
	'************************************************************************************************
	Public Shared Function FindLineIntersection2DLong(ByRef xia As Integer, ByRef yia As Integer, ByRef xja As Integer, ByRef yja As Integer, ByRef xib As Integer, ByRef yib As Integer, ByRef xjb As Integer, ByRef yjb As Integer, ByRef RDA As Double, ByRef RDB As Double) As Boolean
		Dim D As Integer     'Determinant

		FindLineIntersection2DLong = False
		' Every product is formed in Integer, so coordinate differences must be small enough for
		' each product and D to fit in Int32.
		D = (xja - xia) * (yjb - yib) - (xjb - xib) * (yja - yia)
		If D = 0 Then Exit Function
		RDA = CDbl((xib - xia) * (yjb - yib) - (xjb - xib) * (yib - yia)) / CDbl(D)
		RDB = CDbl((xib - xia) * (yja - yia) - (xja - xia) * (yib - yia)) / CDbl(D)

		Return True
	End Function
	'************************************************************************************************
	Public Shared Function FindLineIntersectionXGivenY(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Y As Double, ByRef xx As Double) As Boolean
		FindLineIntersectionXGivenY = False

		' A horizontal segment returns False and leaves xx unchanged. The x is on the segment's
		' infinite line, so it is not limited to its ends.
		If (Math.Abs(y2 - y1) > 0.0) Then
			xx = x1 + (Y - y1) * (x2 - x1) / (y2 - y1)
			Return (True)
		End If

	End Function
	'************************************************************************************************
	Public Shared Sub FindPerpendicularSnap(xp As Double, yp As Double,
										   xi As Double, YI As Double,
										   xj As Double, yj As Double,
										   ByRef X As Double, ByRef y As Double)
		Dim lineX As Double
		Dim lineY As Double
		Dim lx As Double
		Dim ly As Double
		Dim vi As Double
		Dim lp As Double

		X = xp
		y = yp

		'Construct Vectors from one Line Point to the other
		lineX = xj - xi
		lineY = yj - YI

		'Find (by Pythagoras) the Line Length
		vi = Math.Sqrt(lineX * lineX + lineY * lineY)
		If vi = 0.0 Then Exit Sub

		'Construct Vectors from one Line Point to the P Point
		lx = xp - xi
		ly = yp - YI

		'Find the dot Product
		lp = (lineX * lx + lineY * ly) / (vi * vi)

		'Find the Perpendicular Intersection
		X = xi + lp * (xj - xi)
		y = YI + lp * (yj - YI)

	End Sub
	'************************************************************************************************
	Public Shared Function FindPointinPoly1Based(ByRef xp As Double, ByRef yp As Double,
													 ByRef numpnts As Integer,
													 ByRef x() As Double, ByRef Y() As Double,
													 ByRef xpp As Double) As Boolean
		'   for 1 based arrarys.
		Dim true_x As Double    'X coord of line crossing.
		Dim xmax As Double      'Maximum X value.
		Dim xmin As Double      'Minimum X value.
		Dim ymax As Double      'Maximum Y value.
		Dim ymin As Double      'Minimum Y value.
		Dim j As Integer          'Point index.
		Dim i As Integer          'Point index.
		Dim n As Integer
		Dim xi As Double        'X coord of polygon corner.
		Dim yi As Double        'Y coord of polygon corner.
		Dim xj As Double        'X coord of next polygon corner.
		Dim yj As Double        'Y coord of next polygon corner.
		Dim xint() As Double    'X coord of line crossings.

		' Even-odd test on a 1-based polygon of numpnts corners. A point outside the bounding box
		' returns False at once, with xpp equal to xp.
		FindPointinPoly1Based = False
		xpp = xp

		'Find the X bounds.
		xmax = x(1)
		xmin = x(1)

		'Find the y bounds
		ymax = Y(1)
		ymin = Y(1)

		For i = 2 To numpnts
			If (xmax < x(i)) Then xmax = x(i)
			If (ymax < Y(i)) Then ymax = Y(i)
			If (xmin > x(i)) Then xmin = x(i)
			If (ymin > Y(i)) Then ymin = Y(i)
		Next i

		'See if the X is inside the X bounds.
		If (xp > xmax) Then Exit Function
		If (xp < xmin) Then Exit Function

		'See if the Y is inside the Y bounds.
		If (yp > ymax) Then Exit Function
		If (yp < ymin) Then Exit Function

		'Find the X value where line given by
		'Y=Yi intersects the polygon. Start
		'with no line crossings.
		n = 0

		'Look at each polygon point.
		ReDim xint(numpnts)
		' Each edge crossing the horizontal line y = yp is found from its upper endpoint only, so
		' it is counted once. A corner exactly at yp is neither above nor below and adds nothing.
		' xint sized numpnts holds at most one crossing per edge.
		For i = 1 To numpnts
			'Get the next point.
			xi = x(i)
			yi = Y(i)

			'See if the Y coordinates cross the line
			'such that y1 < yp < y0.
			If (yi > yp) Then
				'The point is above the line. Find
				'the other point with a smaller Y
				j = i + 1
				' The indices wrap, so the last corner's neighbor is corner 1 and corner 1's
				' neighbor is corner numpnts.
				If (j > numpnts) Then j = 1
				xj = x(j)
				yj = Y(j)
				If (yj < yp) Then
					'The next point is also below the
					'line. Find the true X value for
					'the line & this segment.

					If FindLineIntersectionXGivenY(xi, yi, xj, yj, yp, true_x) Then
						'Save the true X.
						n += 1
						xint(n) = true_x
					End If
				End If

				'Find the other point with a smaller Y
				j = i - 1
				If j < 1 Then j = numpnts
				xj = x(j)
				yj = Y(j)
				If (yj < yp) Then
					'The next point is also below the
					'line. Find the true X value for
					'the line & this segment.
					If FindLineIntersectionXGivenY(xi, yi, xj, yj, yp, true_x) Then
						'Save the true X.
						n += 1
						xint(n) = true_x
					End If
				End If
			End If
		Next i

		'If n = 0 then the point Is Not In the polygon.
		If (n = 0) Then
			FindPointinPoly1Based = False
			Exit Function
		End If

		'An odd number of crossings is rejected.
		If Not (n = 2 * CShort(n / 2)) Then
			' For odd n, n/2 ends in .5, and CShort rounds that to an even integer. 2*CShort(n/2)
			' then never equals n. For example, n = 3 gives 2*2 = 4, and n = 5 gives 2*2 = 4.
			FindPointinPoly1Based = False
			Exit Function
		End If

		'Sort the points.
		SortNumeric1Based(xint, n)

		'See if the point is in the intervals.
		'The list is now sorted from smallest to
		'largest, so between each ordered pair
		'of points we are inside the polygon.
		j = 0
		For i = 1 To n
			If (xp < xint(i)) Then
				j = i - 1
				Exit For
			End If
		Next i

		If j = 0 And n >= 2 Then
			xpp = (xint(j + 1) + xint(j + 2)) / 2.0
		ElseIf (j = 2 * CShort(j / 2)) Then
			xpp = (xint(j) + xint(j - 1)) / 2.0
		Else
			Return (True)
		End If
	End Function
	'************************************************************************************************
	Public Shared Sub FrameAngfromT2(ByRef TSAP(,) As Double, ByRef Ang As Double, LinePrimaryDir As Integer, LineSecondaryDir As Integer)
		Dim a As Double
		Dim b As Double
		Dim c As Double
		Dim d As Double
		Dim e As Double
		Dim i As Integer
		Dim imin As Integer
		Dim small As Double
		Dim f As Double

		Dim T(2, 2) As Double

		' Row imin is the global axis least present in TSAP's second column. Comparing that row in
		' TSAP and in the untwisted frame T gives the twist.
		imin = 0
		small = 1.0
		For i = 0 To 2
			If Math.Abs(TSAP(i, 1)) < small Then
				small = Math.Abs(TSAP(i, 1))
				imin = i
			End If
		Next i

		a = TSAP(imin, 1)
		b = TSAP(imin, 2)

		If Not LineLocalxyz(0.0, 0.0, 0.0, TSAP(0, 0), TSAP(1, 0), TSAP(2, 0), 0.0, 0.0, T, LinePrimaryDir, LineSecondaryDir) Then Exit Sub

		c = T(imin, 1)
		e = T(imin, 2)

		d = (a * c + b * e) / (c * c + e * e)
		' Near-zero cosine and sine parts are zeroed, so twists close to a multiple of 90 degrees
		' come out exact.
		If Math.Abs(d) < xMath.tol Then d = 0.0
		f = (a * e - b * c) / (c * c + e * e)
		If Math.Abs(f) < xMath.tol Then f = 0.0

		Ang = xMath.ATN2(f, d) * 180.0 / Math.PI
	End Sub
	'************************************************************************************************
	Public Shared Sub GetIsometricCoordinates(x1 As Double, y1 As Double, z1 As Double,
											  x As Double, y As Double, z As Double,
											  ByRef xp As Double, ByRef yp As Double, ByRef zp As Double)
		Dim VL As Double
		Dim v2(2) As Double
		Dim v1(2) As Double
		Dim InPlaneX(2) As Double
		Dim InPlaneY(2) As Double

		'*************First compute a rotated Csys where the local Z points in the direction of view.
		VL = Math.Sqrt(x1 * x1 + y1 * y1 + z1 * z1)
		' A zero view vector falls back to the direction (-1, -1, 1).
		If VL = 0 Then
			y1 = -1
			x1 = -1
			z1 = 1
			VL = Math.Sqrt(x1 * x1 + y1 * y1 + z1 * z1)
		End If
		v1(0) = x1 / VL
		v1(1) = y1 / VL
		v1(2) = z1 / VL

		' Define the global down global direction
		v2(0) = 0.0
		v2(1) = 0.0
		v2(2) = 1.0

		' Do a Right Hand Cross product of v2 into v1 for the InPlanex direction.
		If Not CrossProduct(v2, v1, InPlaneX, xMath.tol) Then
			InPlaneX(0) = 1.0
			InPlaneX(1) = 0.0
			InPlaneX(2) = 0.0
		End If
		' Do a Right Hand Cross product of v1 Into Inplanx For the InPlaney direction.
		' n has points down
		CrossProduct(v1, InPlaneX, InPlaneY, xMath.tol)

		' xp and yp are screen axes, and zp is the depth along the view direction.
		xp = x * InPlaneX(0) + y * InPlaneX(1) + z * InPlaneX(2)
		yp = x * InPlaneY(0) + y * InPlaneY(1) + z * InPlaneY(2)
		zp = x * v1(0) + y * v1(1) + z * v1(2)
	End Sub
	'************************************************************************************************
	Public Shared Sub GetIsometricCoordinates(x As Double, y As Double, z As Double,
											  ByRef xp As Double, ByRef yp As Double, ByRef zp As Double)
		GetIsometricCoordinates(-1.0, -2.0, 0.8, x, y, z, xp, yp, zp)
	End Sub
	'************************************************************************************************
	Public Shared Function GetAlignPointonLineXY(ByRef x As Double, ByRef Y As Double, ByRef z As Double, ByRef px As Double, ByRef PY As Double, ByRef pz As Double,
										ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double,
										 ByRef V() As Double, ByRef RD As Double) As Boolean
		Dim t As Double
		GetAlignPointonLineXY = False
		x = px
		Y = PY
		z = pz
		Dim v2(2) As Double
		Dim Lv2 As Double
		' This casts a ray from P along V in XY onto the infinite line (x1,y1)-(x2,y2). z follows
		' the same ray fraction. V only needs a nonzero XY part, because its length is scaled by
		' Lv2.
		If Vector(v2, Lv2, x1, y1, z1, x2, y2, z2) Then
			Dim XI As Double = px
			Dim yi As Double = PY
			Dim zi As Double = pz
			Dim xj As Double = px + V(0) * Lv2
			Dim Yj As Double = PY + V(1) * Lv2
			Dim zj As Double = pz + V(2) * Lv2
			If xMath.FindIntersectionPointInOrOut(x1, y1, x2, y2, XI, yi, xj, Yj, RD, t) Then
				x = px + t * (xj - XI)
				Y = PY + t * (Yj - yi)
				z = pz + t * (zj - zi)
				GetAlignPointonLineXY = True
			End If

		End If

	End Function
	'************************************************************************************************
	Public Shared Function GetAreaCross(x As Double, Y As Double, XI As Double, yi As Double, xj As Double, Yj As Double) As Double
		Dim x21 As Double
		Dim y21 As Double
		Dim xP1 As Double
		Dim yP1 As Double

		x21 = xj - XI
		y21 = (Yj - yi)

		xP1 = x - XI
		yP1 = Y - yi

		Return x21 * yP1 - xP1 * y21
	End Function
	'************************************************************************************************
	Public Shared Sub GetCartesianFromPolar(ByRef r As Double, ByRef theta As Double, ByRef xx As Double, ByRef yy As Double)
		Dim ThetaInRadians As Double
		ThetaInRadians = theta * Math.PI / 180.0
		xx = r * Math.Cos(ThetaInRadians) 'x
		yy = r * Math.Sin(ThetaInRadians) 'y
	End Sub
	'************************************************************************************************
	Public Shared Sub GetBilinearCurve(ByRef ff() As Double, ByRef dd() As Double, ByRef nn As Integer,
										ByRef dc As Double, ByRef alpha As Double,
										ByRef fy As Double, ByRef dy As Double, ByRef fc As Double)
		'   Obtains a bilinear curve that goes thru read data and is limited by dc, the target curvature.
		'   Modifications: If required curvature DC. < UC use the first curve segment.

		Dim totenergy As Double
		Dim fi() As Double      'Increasing curvatures of the curve
		Dim c As Double         'Target curvature
		Dim dFF1 As Double      'Curvature at FF1
		Dim DSlopeE As Double   'Elastic slope
		Dim DSlopeP As Double   'Previous elastic slope
		Dim dp() As Double      'Values at the increasing curvatures
		Dim dSign As Integer
		Dim ffSign As Integer
		Dim FF1 As Double       'Value on the curve at alpha * fy
		Dim k As Integer
		Dim j As Integer
		Dim lastdp As Integer
		Dim lasp As Integer
		Dim spacing As Double = xMath.atol

		'   We assume that each curve comes in as a positive curve. So we flip it!
		dSign = 1
		ffSign = 1
		If dd(2) < dd(1) Then dSign = -1
		If ff(2) < ff(1) Then ffSign = -1

		'Keep only the points where the curvature increases
		ReDim fi(nn)
		ReDim dp(nn)

		'DSign is ether 1 or -1, whether the d's are negative or not. FFSign whether the FF is negative or not
		lastdp = 1
		' fi keeps only points whose flipped dd strictly increases. dp carries the matching ff
		' values, and lastdp counts the kept points.
		fi(lastdp) = dSign * dd(1)
		dp(lastdp) = ffSign * ff(1)
		For k = 2 To nn
			'Sign correction
			If dSign * dd(k) > fi(lastdp) Then
				lastdp = lastdp + 1
				fi(lastdp) = dSign * dd(k)
				dp(lastdp) = ffSign * ff(k)
			End If
		Next k

		fy = 0.0
		dy = 0.0
		fc = 0.0

		'   Correct signs of dc for comparing.
		c = dSign * dc

		' At least two increasing points and a positive target are needed. Otherwise fy, dy and fc
		' stay 0.
		If lastdp < 2 Then Exit Sub
		If c <= 0.0 Then Exit Sub       'Curvature of zero or less makes no sense.

		'   Find the last point to comparison (k)
		lasp = 0
		For k = 2 To lastdp
			'    Find the first point >= to the input curvature
			If c <= fi(k) Then
				lasp = k
				Exit For
			End If
		Next k
		' The target lies beyond the data, so the last kept point becomes the end of the curve.
		If lasp = 0 Then
			'   If all the curve is less than the input curvature, use at least the first positive segment.
			lasp = lastdp
			c = fi(lastdp)
			fc = dp(lastdp)
		Else
			' Find the proper curvature on that segment to use, c
			c = dc  'Carefully find f, limited by allowable dc.
			' fc is the curve value at the target, interpolated linearly on segment lasp. When the
			' two abscissas are within xMath.atol, the lower value is taken to avoid dividing by
			' about zero.
			If (fi(lasp) - fi(lasp - 1)) > spacing Then
				fc = dp(lasp - 1) + (dp(lasp) - dp(lasp - 1)) * (dc - fi(lasp - 1)) / (fi(lasp) - fi(lasp - 1))
			Else
				fc = dp(lasp - 1)
			End If
		End If

		'   Use at least the first positive part of the curve.
		If c <= fi(3) Then
			fy = ffSign * dp(2)
			dy = dSign * fi(2)
			fc = ffSign * fc
			dc = dSign * c
			Exit Sub
		End If

		'	Find the Area up to c
		totenergy = 0
		' totenergy is the trapezoid area under the kept points up to fi(lasp - 1). The following
		' line adds the partial segment up to c.
		For k = 2 To lasp - 1
			totenergy = totenergy + (0.5 * (fi(k) - fi(k - 1)) * (dp(k) + dp(k - 1)))
		Next k
		totenergy = totenergy + (0.5 * (c - fi(lasp - 1)) * (fc + dp(lasp - 1)))

		'	Find the Bilinear Curve that has the same area as the original curve up to c
		If (fi(2) - fi(1) > spacing) And (dp(2) - dp(1) > spacing) Then
			DSlopeE = (dp(2) - dp(1)) / (fi(2) - fi(1))
			If Math.Abs((dp(1) / DSlopeE - fi(1) - (fc / DSlopeE) + c)) > spacing Then
				' fy is chosen so that the area under (fi(1),dp(1)) to (fy/E, fy) to (c, fc)
				' equals totenergy, where E = DSlopeE. Expanding both trapezoids and solving for
				' fy gives this quotient.
				fy = ((2 * totenergy) + (fi(1) * dp(1)) - (c * fc)) / (dp(1) / DSlopeE - fi(1) - (fc / DSlopeE) + c)
				dy = fy / DSlopeE
			Else
				fy = ffSign * fc
				dy = dSign * c
				fc = fy
				dc = dy
				Exit Sub
			End If

			' With alpha < 1, the elastic slope is retaken as the secant from the origin to where
			' the data reaches alpha*fy. fy is then re-solved. The loop stops once the slope
			' changes by under 1 percent, or after 100 passes.
			If (alpha < 1.0) Then
				For j = 1 To 100
					DSlopeP = DSlopeE
					FF1 = alpha * fy
					For k = 2 To lasp
						If (FF1 <= dp(k)) Then
							dFF1 = fi(k - 1) + (fi(k) - fi(k - 1)) * (FF1 - dp(k - 1)) / (dp(k) - dp(k - 1))
							Exit For
						End If
					Next k
					DSlopeE = FF1 / dFF1
					If Math.Abs(DSlopeE / DSlopeP - 1.0) < 0.01 Then Exit Sub
					fy = ((2 * totenergy) + (fi(1) * dp(1)) - (c * fc)) / ((dp(1) / DSlopeE) - fi(1) - (fc / DSlopeE) + c)
					dy = fy / DSlopeE
				Next j
			End If
			fy = ffSign * fy
			dy = dSign * dy
			fc = ffSign * fc
			dc = dSign * c
		End If
	End Sub
	'************************************************************************************************
	Public Shared Sub GetColumnTfromAng(ByRef T As Double(,), ByRef Ang As Double)
		'   This sub computes the T matrix of a local Tcs when given only the
		'   angle of twist of the csys. It assumes that the direction cosine of
		'   local x is (1,0,0), local y is (0,1,0) and local z is (0,0,1)

		MatZero(T, 3, 3)
		' Before the twist, local x is global Z, local y is global X and local z is global Y.
		T(2, 0) = 1.0
		T(0, 1) = 1.0
		T(1, 2) = 1.0

		RotateAboutAxis(T, Ang, 1.0)
	End Sub
	'************************************************************************************************
	Public Shared Sub GetCombinations(ByRef c As Boolean(,), ByRef nc As Integer, k As Integer, n As Integer)
		Dim i As Integer, cc() As Boolean
		Dim j As Integer

		' k is clamped to [0, n] before counting.
		If k > n Then k = n
		If k < 0 Then k = 0

		nc = CInt(Combinations(k, n))
		ReDim c(n, nc)
		If k = 0 Then Exit Sub       '1 combination

		If k = 1 Then
			For i = 1 To n
				c(i, i) = True      'n combinations
			Next i
		ElseIf k = n Then
			For i = 1 To n
				c(i, 1) = True      '1 combination
			Next i
		Else
			nc = 0
			j = 0
			ReDim cc(n)
			Call FillCombinations(c, nc, cc, k, n, j)
		End If
	End Sub
	'************************************************************************************************
	Public Shared Function GetLineIntersectionatAngle(ByRef x As Double, ByRef y As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef Ang As Double, ByRef RD As Double, ByRef dis As Double) As Boolean
		Dim co As Double
		Dim so As Double
		Dim x1p As Double
		Dim x2p As Double
		Dim y1p As Double
		Dim y2p As Double
		Dim dis1 As Double
		Dim dis2 As Double
		Dim proj1 As Double
		Dim proj2 As Double

		GetLineIntersectionatAngle = False
		co = Math.Cos((Ang * Math.PI) / 180.0)
		so = Math.Sin((Ang * Math.PI) / 180.0)

		x1p = x1 - x
		y1p = y1 - y
		' dis is the signed offset from the line through (x, y) at Ang, and proj is the position
		' along it. RD is where proj = 0, which is the segment's crossing of the perpendicular
		' through (x, y).
		dis1 = so * x1p - co * y1p
		proj1 = co * x1p + so * y1p
		x2p = x2 - x
		y2p = y2 - y
		dis2 = so * x2p - co * y2p
		proj2 = co * x2p + so * y2p

		If Math.Abs(proj2 - proj1) < xMath.atol Then Exit Function
		' For example, Ang 0, origin, and segment (-1,2)-(1,2) give RD 0.5 and dis -2.
		RD = -proj1 / (proj2 - proj1)
		dis = dis1 + RD * (dis2 - dis1)

		If RD >= 0.0# And RD <= 1.0# Then
			GetLineIntersectionatAngle = True
		End If
	End Function
	'************************************************************************************************
	Public Shared Function GetMatrixAbsMinNonZeroDiagonalValue(ByRef OneMatrix(,) As Double, ByRef n As Integer) As Double
		Dim fMin As Double = 0.0
		Dim fMinSet As Boolean = False
		Dim i As Integer

		For i = 0 To n - 1
			If OneMatrix(i, i) <> 0.0 Then
				If fMinSet Then
					If Math.Abs(OneMatrix(i, i)) < fMin Then
						fMin = Math.Abs(OneMatrix(i, i))
					End If
				Else
					fMin = Math.Abs(OneMatrix(i, i))
					fMinSet = True
				End If
			End If
		Next i

		' Returns 0 when every diagonal term is zero.
		Return fMin
	End Function
	'************************************************************************************************
	Public Shared Function GetPerpendicularLineBetweenPointAndLine(ByRef XI As Double, ByRef YI As Double, ByRef xj As Double, ByRef yj As Double, ByRef x As Double, ByRef y As Double, ByRef XK As Double, ByRef yk As Double) As Boolean
		Dim L As Double     'Distance from point (x,y) to line 1,2
		Dim x3 As Double    'Shortest distance between line and point 
		Dim L12 As Double
		Dim L13 As Double
		Dim L23 As Double
		Dim X11 As Double
		Dim y11 As Double
		Dim X22 As Double
		Dim y22 As Double

		L = DistanceBetweenLineAndPoint((XI), (YI), (xj), (yj), (x), (y))
		' It also returns False for a degenerate line, since DistanceBetweenLineAndPoint gives 0
		' there too.
		If (L = 0.0) Then Return (False)    'Perpendicular from line does not exist.

		L12 = (Math.Sqrt(Math.Pow(((xj) - (XI)), 2.0) + (Math.Pow(((yj) - (YI)), 2.0))))
		L13 = (Math.Sqrt(Math.Pow(((x) - (XI)), 2.0) + Math.Pow(((y) - (YI)), 2.0)))
		L23 = (Math.Sqrt(Math.Pow(((xj) - (x)), 2.0) + Math.Pow(((yj) - (y)), 2.0)))
		' The foot is measured from the end farther from P, toward the other end. That direction
		' is correct whether the foot lies inside the segment or beyond the nearer end.
		If (L13 > L23) Then
			' Abs keeps rounding from giving Sqrt a small negative number.
			x3 = Math.Sqrt(Math.Abs(L13 ^ 2 - L ^ 2))
			X11 = (XI)
			y11 = (YI)
			X22 = (xj)
			y22 = (yj)
		Else
			x3 = Math.Sqrt(Math.Abs(L23 ^ 2 - L ^ 2))
			X11 = (xj)
			y11 = (yj)
			X22 = (XI)
			y22 = (YI)
		End If

		If (L12 = 0.0) Then Return (False)
		XK = X11 + (X22 - X11) * x3 / L12
		yk = y11 + (y22 - y11) * x3 / L12
		Return (True)

	End Function
	'************************************************************************************************
	Public Shared Sub GetPolarFromCartesian(ByRef r As Double, ByRef theta As Double, ByRef xx As Double, ByRef yy As Double)
		r = Math.Sqrt((xx * xx) + (yy * yy)) 'R
		theta = (xMath.ATN3(yy, xx) * 180.0 / Math.PI)
	End Sub
	'************************************************************************************************
	Public Shared Function Interpolate(ByRef x As Double, ByRef V1 As Double, ByRef d1 As Double, ByRef V2 As Double, ByRef d2 As Double) As Double
		Dim a1 As Double
		Dim a2 As Double

		Interpolate = V1

		' Extrapolates outside [d1, d2]. For example, x = 2, d1 = 0, d2 = 4, V1 = 10 and V2 = 20
		' give 15. Equal d1 and d2 return V1.
		If Math.Abs(d2 - d1) > atol Then
			a1 = (d2 - x) / (d2 - d1)     'The closest point yields the higher weight
			a2 = (x - d1) / (d2 - d1)

			Interpolate = V1 * a1 + V2 * a2
		End If
	End Function
	'************************************************************************************************
	Public Shared Function IsAlpha(ByVal stringToCheck As String) As Boolean

		Dim objAlphaPattern As New System.Text.RegularExpressions.Regex("[^a-zA-Z]")

		' Only ASCII letters count. An empty string has no disallowed character, so it returns
		' True.
		Return Not objAlphaPattern.IsMatch(stringToCheck)

	End Function
	'************************************************************************************************
	Public Shared Function IsAlphaNumeric(ByVal stringToCheck As String) As Boolean

		Dim objAlphaNumericPattern As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")

		Return Not objAlphaNumericPattern.IsMatch(stringToCheck)

	End Function
	'************************************************************************************************
	Public Shared Function IsIdentity(ByRef T As Double(,), n As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim rval As Double

		For i = 0 To n - 1
			For j = 0 To n - 1
				rval = 0.0      'Off-diagonal terms
				If i = j Then rval = 1.0    'Diagonal term
				' The comparison is exact, with no tolerance.
				If T(i, j) <> rval Then
					IsIdentity = False
					Exit Function
				End If
			Next j
		Next i
		IsIdentity = True
	End Function
	'************************************************************************************************
	Public Shared Function IsIdentity(ByRef T As Integer(,), n As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim rval As Integer

		For i = 0 To n - 1
			For j = 0 To n - 1
				rval = 0            'Off-diagonal terms
				If i = j Then rval = 1      'Diagonal term
				If T(i, j) <> rval Then
					IsIdentity = False
					Exit Function
				End If
			Next j
		Next i
		IsIdentity = True
	End Function
	'************************************************************************************************
	Public Shared Function IsInteger(ByVal stringToCheck As String) As Boolean

		Dim objNotIntPattern As New System.Text.RegularExpressions.Regex("[^0-9]")

		' This allows digits only, so a sign or spaces fail. An empty string returns True.
		Return Not objNotIntPattern.IsMatch(stringToCheck)

	End Function
	'************************************************************************************************
	Public Shared Sub LinInter(ByRef XValues() As Double, ByRef YValues(,) As Double, ByRef Numvalues As Integer, ByRef YColumn As Integer, ByRef x As Double, ByRef Y As Double)
		'   Peforms simple Linear Interpolation on a table of numbers
		'   Errors: Numvalues > than the actual number of values in XValues, YValues
		Dim i As Integer
		Dim a1 As Double
		Dim a2 As Double
		Dim x1 As Double
		Dim X2 As Double
		Dim Y1 As Double
		Dim Y2 As Double

		' Tables are 1-based, and XValues must be ascending. An x outside the table takes the end
		' value.
		If Numvalues = 1 Then
			Y = YValues(1, YColumn)
			Exit Sub
		End If

		For i = 2 To Numvalues
			x1 = XValues(i - 1)
			X2 = XValues(i)
			Y1 = YValues(i - 1, YColumn)
			Y2 = YValues(i, YColumn)
			If x <= X2 And x >= x1 Then
				GoTo FoundSpot  'Leave when found
			End If
		Next i

		If x > XValues(Numvalues) Then
			Y = YValues(Numvalues, YColumn)     'THE VALUE OF X IS GREATER THEN THE LARGEST VALUE WE HAVE.
		End If

		If (x < XValues(1)) Then
			Y = YValues(1, YColumn)
			Exit Sub
		End If
		Exit Sub

FoundSpot:
		a1 = (X2 - x) / (X2 - x1)     'THE CLOSEST POINT GIVES THE HIGHER WEIGHT
		a2 = (x - x1) / (X2 - x1)

		Y = Y1 * a1 + Y2 * a2

	End Sub
	'************************************************************************************************
	Public Shared Function LineLength(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As Double
		Return Math.Sqrt(Math.Pow(((x2) - (x1)), 2.0) + (Math.Pow(((y2) - (y1)), 2.0)) + (Math.Pow(((z2) - (z1)), 2.0)))
	End Function
	'************************************************************************************************
	Public Shared Function LineLocalxyz(ByVal xi As Double, ByVal yi As Double, ByVal zi As Double, ByVal xj As Double, ByVal yj As Double, ByVal zj As Double, ByVal Ang As Double, ByRef XL As Double, ByRef T(,) As Double, ByVal LinePrimaryDir As Integer, LineSecondaryDir As Integer) As Boolean
		'   Fills the LocalTcs(,) for a 2 or 3 point line.
		'   Special indicated that it was possible that the LocalTcs was 2 or 3 points.  With the
		'   3 point line, the m_Tcs pointed in the direction for the second point.
		Dim V(2) As Double
		Dim u(2) As Double
		Dim w(2) As Double

		LineLocalxyz = False
		If Not Vector(V, XL, xi, yi, zi, xj, yj, zj) Then Exit Function

		u(0) = 0.0      'Nothing goes back, X points out
		u(1) = 0.0
		u(2) = 0.0

		' LinePrimaryDir is +-1..+-3 and picks a global axis and its sign. Zero would index -1.
		u(Math.Abs(LinePrimaryDir) - 1) = System.Math.Sign(LinePrimaryDir) * 1.0

		' A line within a sine of 0.001 of the primary axis, about 0.057 degrees, falls back to
		' the secondary axis.
		If Not CrossProduct(V, u, w, 0.001) Then
			u(Math.Abs(LinePrimaryDir) - 1) = 0.0   'Nothing goes back, X points out
			u(Math.Abs(LineSecondaryDir) - 1) = System.Math.Sign(LineSecondaryDir) * 1.0    'Y points up

			If Not xMath.CrossProduct(V, u, w, xMath.tol) Then Exit Function
		End If

		'   In-plane crossproduct to get Y*****************************
		If Not xMath.CrossProduct(w, V, u, xMath.tol) Then Exit Function

		T(0, 0) = V(0)
		T(1, 0) = V(1)
		T(2, 0) = V(2)

		T(0, 1) = u(0)
		T(1, 1) = u(1)
		T(2, 1) = u(2)

		T(0, 2) = w(0)
		T(1, 2) = w(1)
		T(2, 2) = w(2)

		If (Not (Ang = 0.0)) Then
			Call RotateAboutAxis(T, Ang, 1.0)   'X is the axis of rotation
		End If

		'   Success!*****************************
		LineLocalxyz = True
	End Function
	'************************************************************************************************
	Public Shared Function LineLocalxyz2(ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, ByRef xj As Double, ByRef Yj As Double, ByRef zj As Double, ByRef tin(,) As Double, ByRef T(,) As Double) As Boolean
		'   Sets a trasformation matrix of an element that is detaled at 2 points only.
		Dim v(2) As Double
		Dim toplate(2) As Double
		Dim tocross(2) As Double
		Dim l As Double

		LineLocalxyz2 = False

		If Not xMath.Vector(v, l, xi, yi, zi, xj, Yj, zj) Then Exit Function
		toplate(0) = tin(0, 2)
		toplate(1) = tin(1, 2)
		toplate(2) = tin(2, 2)

		' Local y = tin's third column times the line, so the plate normal projected square to the
		' line becomes local z.
		If Not xMath.CrossProduct(toplate, v, tocross, xMath.tol) Then Exit Function
		If Not xMath.CrossProduct(v, tocross, toplate, xMath.tol) Then Exit Function

		T(0, 0) = v(0)
		T(1, 0) = v(1)
		T(2, 0) = v(2)
		T(0, 1) = tocross(0)
		T(1, 1) = tocross(1)
		T(2, 1) = tocross(2)
		T(0, 2) = toplate(0)
		T(1, 2) = toplate(1)
		T(2, 2) = toplate(2)

		'   Success!*****************************
		LineLocalxyz2 = True
	End Function
	'************************************************************************************************
	Public Shared Function LinesColinearXYZ(ByRef xi1 As Single, ByRef yi1 As Single, ByRef zi1 As Single,
			ByRef xi2 As Single, ByRef yi2 As Single, ByRef zi2 As Single,
			ByRef xj1 As Single, ByRef yj1 As Single, ByRef zj1 As Single,
			ByRef xj2 As Single, ByRef yj2 As Single, ByRef zj2 As Single) As Boolean
		Dim v1(2) As Single
		Dim v2(2) As Single
		Dim li1 As Single
		Dim cp As Single

		LinesColinearXYZ = True
		If Not VectorS(v1, li1, xi1, yi1, zi1, xi2, yi2, zi2) Then Exit Function
		If Not VectorS(v2, li1, xj1, yj1, zj1, xj2, yj2, zj2) Then Exit Function
		cp = v1(0) * v2(0) + v1(1) * v2(1) + v1(2) * v2(2)
		' The test is parallel within 0.99 of the cosine, about 8.1 degrees, in either direction.
		' A line shorter than tol also returns True.
		If Math.Abs(cp) < 0.99 Then
			LinesColinearXYZ = False
		End If
	End Function
	'************************************************************************************************
	Public Shared Function LocalsParallel(ByRef a(,) As Double, ByRef B(,) As Double) As Boolean
		Dim i As Integer

		LocalsParallel = True
		For i = 0 To 2
			Dim cp As Double = a(0, i) * B(0, i) + a(1, i) * B(1, i) + a(2, i) * B(2, i)
			' Every column pair must point the same way, so opposite axes fail.
			If cp < 0.99 Then
				LocalsParallel = False
				Exit Function
			End If
		Next i
	End Function
	'************************************************************************************************
	Public Shared Function MatAdd(ByRef A(,) As Double, ByRef B(,) As Double, ByRef C(,) As Double, ByRef rows As Integer, ByRef columns As Integer) As Boolean
		Dim i As Integer, j As Integer
		For i = 0 To rows - 1
			For j = 0 To columns - 1
				C(i, j) = A(i, j) + B(i, j)
			Next j
		Next i
		MatAdd = True       'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatAdd(ByRef A(,) As Double, ByRef B(,) As Double, ByRef C(,) As Double) As Boolean

		' Dimensions are compared but not required to be nonempty. C is reallocated to A's shape.
		If (A.GetLength(0) = B.GetLength(0)) And (A.GetLength(1) = B.GetLength(1)) Then
			Dim i As Integer, j As Integer
			ReDim C(A.GetLength(0) - 1, A.GetLength(1) - 1)
			For i = 0 To A.GetLength(0) - 1
				For j = 0 To A.GetLength(1) - 1
					C(i, j) = A(i, j) + B(i, j)
				Next j
			Next i
			Return (True)
		Else
			Throw New cException(cException.eType.BadInputArgs, "Matrices A and B must have the same dimensions")
		End If

	End Function
	'************************************************************************************************
	Public Shared Sub MatCheckDiagonal(ByRef a(,) As Double, ByRef n As Integer, ByRef tol As Double, ByRef diagonal As Boolean)
		'   Checks if the held matrix is a diagonal matrix.
		Dim D1 As Double
		Dim i As Integer
		Dim j As Integer

		diagonal = False
		D1 = 0.0
		For i = 0 To n - 1
			D1 = D1 + Math.Abs(a(i, i))
		Next i
		For i = 0 To n - 1
			For j = 0 To n - 1
				If (i = j) Then GoTo NextJ
				If (D1 > 0.0) Then
					If (Math.Abs(a(i, j)) / D1 > tol) Then Exit Sub
				Else
					If (a(i, j) <> 0.0) Then Exit Sub
				End If
NextJ:
			Next j
		Next i
		diagonal = True     'FINISH AND EXIT
	End Sub
	'************************************************************************************************
	Public Shared Function MatCondenseToColumns(ByRef A(,) As Double, ByRef B() As Double, ByRef n As Integer) As Boolean
		Dim l As Integer
		Dim i As Integer
		Dim j As Integer

		l = -1
		For i = 0 To n - 1
			' This packs the upper triangle column by column: A(0,0), A(0,1), A(1,1), A(0,2), and
			' so on.
			For j = 0 To i
				l = l + 1
				B(l) = A(j, i)
			Next j
		Next i

		MatCondenseToColumns = True
	End Function
	'************************************************************************************************
	Public Shared Function MatCondenseToColumns(ByRef A(,) As Double, ByRef B() As Double) As Boolean
		Dim l As Integer = 0
		Dim c(,) As Double = Nothing
		Dim j As Integer
		Dim i As Integer

		ReDim c(A.GetLength(1) - 1, A.GetLength(0) - 1)
		MatTrans(c, A, A.GetLength(1), A.GetLength(0))
		' Only an exactly symmetric A is packed.
		If xMath.AreMatricesEqual(A, c) Then
			ReDim B(A.GetLength(0) * (A.GetLength(0) + 1) \ 2 - 1)
			For j = 0 To A.GetLength(0) - 1
				For i = 0 To j
					B(l) = A(i, j)
					l = l + 1
				Next i
			Next j
			Return (True)
		Else
			Throw New cException(cException.eType.BadInputArgs, "Matrix A must be symmetric")
		End If

	End Function
	'************************************************************************************************
	Public Shared Function MatCopy(ByRef a(,) As Double, ByRef B(,) As Double, ByRef rows As Integer, ByRef columns As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer

		For i = 0 To (rows - 1)
			For j = 0 To (columns - 1)
				a(i, j) = (B(i, j))
			Next j
		Next i

		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function MatEqual(ByRef a(,) As Double, ByRef B(,) As Double, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		For i = 0 To (n1 - 1)
			For j = 0 To (n2 - 1)
				' Copies B into a over n1 rows and n2 columns, despite the name.
				a(i, j) = (B(i, j))
			Next j
		Next i
		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function MatExpandfromColumns(ByRef a() As Double, ByRef B(,) As Double, ByRef n As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim litt As Integer

		For i = 0 To n - 1
			For j = 0 To n - 1
				If i > j Then
					litt = CInt(i * (i + 1) / 2.0 + j)
				Else
					litt = CInt(j * (j + 1) / 2.0 + i)
				End If
				B(i, j) = a(litt)
			Next j
		Next i

		MatExpandfromColumns = True
	End Function
	'************************************************************************************************
	Public Shared Function MatFill(ByRef a(,) As Double, ByRef B(,) As Double, ByRef n1 As Integer, ByRef n2 As Integer, ByRef n3 As Integer, ByRef n4 As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		For i = 0 To n1 - 1
			For j = 0 To n2 - 1
				' n3 and n4 are 1-based row and column offsets, so 1, 1 fills from a(0, 0).
				a(n3 + i - 1, n4 + j - 1) = B(i, j)
			Next j
		Next i
		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function MatIdentity(ByRef t(,) As Double, ByRef n As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		For i = 0 To n - 1
			For j = 0 To n - 1
				t(i, j) = 0.0
				If (i = j) Then t(i, j) = 1.0
			Next j
		Next i
		Return (True)       'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatMul(ByRef a(,) As Double, ByRef B(,) As Double, ByRef c(,) As Double, ByRef rows As Integer, ByRef columns As Integer, ByRef n As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim L As Integer
		Dim total As Double

		' c must be a different array from a and B, because it is written while they are still
		' read. RotateAboutAxis uses mr for this reason.
		For i = 0 To rows - 1
			For j = 0 To columns - 1
				total = 0.0
				For L = 0 To n - 1      'We must be able to accumulate data in an array for the next pass
					total = total + (a(i, L) * B(L, j))
				Next L
				c(i, j) = total
			Next j
		Next i
		Return True     'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatNegative(ByRef a(,) As Double, ByRef n As Integer, ByRef m As Integer) As Boolean

		Dim i As Integer, j As Integer
		For i = 0 To n - 1
			For j = 0 To m - 1
				a(i, j) = -a(i, j)
			Next j
		Next i
		Return (True)       'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatTrans(ByVal A(,) As Double, ByVal B(,) As Double, ByVal rows As Integer, ByVal columns As Integer) As Boolean
		Dim i As Integer, j As Integer
		For i = 0 To rows - 1 'Transpose check
			For j = 0 To columns - 1 'Transpose check
				' A is passed ByVal, but element writes still reach the caller's array.
				A(i, j) = B(j, i)
			Next j
		Next i
		Return (True)       'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatTrans(ByRef A(,) As Double, ByVal B(,) As Double) As Boolean
		Dim j As Integer, i As Integer

		ReDim A(B.GetLength(1) - 1, B.GetLength(0) - 1) 'Transpose check
		For i = 0 To B.GetLength(0) - 1      'Transpose check
			For j = 0 To B.GetLength(1) - 1  'Transpose check
				A(j, i) = B(i, j)
			Next j
		Next i
		Return (True)       'Success
	End Function
	'************************************************************************************************
	Public Shared Function MatZero(ByRef a(,) As Double, ByRef rows As Integer, ByRef columns As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer

		For i = 0 To rows - 1           'Transpose check
			For j = 0 To columns - 1    'Transpose check
				a(i, j) = 0.0
			Next j
		Next i
		Return True     'Success
	End Function
	'************************************************************************************************
	Public Shared Sub NLLinkAngfromT(ByRef TSAP() As Double, ByRef r As Integer)

	End Sub
	'************************************************************************************************
	Public Shared Sub PointAngfromT(ByRef T(,) As Double, ByRef a As Double, ByRef B As Double, ByRef c As Double)
		'   Computes the Euler angles in xyz notation from a 3x3 Tcs
		Dim SinB As Double
		Dim CosB As Double

		SinB = -T(3, 1)
		If Math.Abs(SinB) > 1 Then SinB = System.Math.Sign(SinB)
		CosB = Math.Sqrt(1 - SinB * SinB)

		If CosB = 0.0 Then  'Special case:
			a = xMath.ATN2(T(2, 2), -T(1, 2)) * 180.0 / Math.PI
			B = 90.0
			c = 0.0
		Else
			a = xMath.ATN2(T(2, 1), T(1, 1)) * 180.0 / (Math.PI)
			B = xMath.ATN2(SinB, CosB) * 180.0 / (Math.PI)
			c = xMath.ATN2(T(3, 2), T(3, 3)) * 180.0 / (Math.PI)
		End If
	End Sub
	'************************************************************************************************
	Public Shared Function PointOnArc2D(ByRef x As Double, ByRef Y As Double,
										   ByRef XI As Double, ByRef yi As Double,
										   ByRef xj As Double, ByRef Yj As Double,
										   ByRef Radius As Double,
										   ByRef ArcSide As Integer,
										   ByRef MyTol As Double,
										   ByRef ArcDist As Double,
										   ByRef xr As Double, ByRef yr As Double) As Boolean
		'All coordinates are local to the arc's Tcs.

		Dim XCenter As Double
		Dim YCenter As Double
		Dim rD As Double        'intersection fraction on computer plane
		Dim s As Double         'intersection fraction on arc plane
		Dim angle1 As Double
		Dim angle2 As Double
		Dim aa As Double        'Angle between two points of arc cord
		Dim tempang As Double
		Dim DistFromArcCenter As Double
		Dim FullArcDist As Double
		Dim normal(3) As Double
		Dim v(3) As Double
		Dim Lcoord As Double
		' Tests whether (x, Y) lies on the arc with chord ends i and j, the given radius and
		' ArcSide. On success it returns the arc length from end i in ArcDist and the snapped
		' point on the circle in xr and yr. On failure the outputs may hold partial values.
		PointOnArc2D = False

		If Not Vector(v, Lcoord, XI, yi, 0.0, xj, Yj, 0.0) Then Exit Function

		' A radius no larger than half the chord plus tol cannot span the chord with the center
		' off to one side, so such arcs are rejected. This includes the exact semicircle.
		If Radius <= Lcoord / 2.0 + xMath.tol Then Exit Function

		Dim x1C As Double = (XI + xj) / 2.0
		Dim y1C As Double = (yi + Yj) / 2.0
		' TempHeight is the distance from the chord midpoint to the center. For example, chord 8
		' and radius 5 give 3.
		Dim TempHeight As Double = Math.Sqrt(Radius ^ 2 - (Lcoord / 2.0) ^ 2)
		Dim baseCoord1 As Double = v(0)
		Dim baseCoord2 As Double = v(1)

		If ArcSide = eArcSide.Right Then   'right 
			If Math.Abs(baseCoord1) < MyTol Then        'arc cord is vertical -> normal is horizontal
				If baseCoord2 > 0.0 Then                'arc cord points up -> right normal points left -> center to the left
					normal(1) = -1.0
				Else                            'arc cord points down -> right normal points right -> center to the right
					normal(1) = 1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(baseCoord2) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If baseCoord1 > 0.0 Then                'arc cord points right -> right normal points down -> center below arc
					normal(2) = 1.0
				Else                            'arc cord points left -> right normal points up -> center up to arc
					normal(2) = -1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = -baseCoord2
				normal(2) = baseCoord1
			End If

		ElseIf ArcSide = eArcSide.Left Then     'left
			If Math.Abs(baseCoord1) < MyTol Then        'arc cord is vertical -> normal is horizontal
				If baseCoord2 > 0.0 Then                'arc cord points up -> right normal points right -> center to the left 
					normal(1) = 1.0
				Else                            'arc cord points down -> right normal points left -> center to the right 
					normal(1) = -1.0
				End If
				normal(2) = 0.0
			ElseIf Math.Abs(baseCoord2) < MyTol Then        'arc cord is horizontal -> normal is vertical
				If baseCoord1 > 0.0 Then                'arc cord points right -> right normal points up -> center above below arc
					normal(2) = -1.0
				Else                            'arc cord points left -> right normal points down -> center down to arc
					normal(2) = 1.0
				End If
				normal(1) = 0.0
			Else
				normal(1) = baseCoord2
				normal(2) = -baseCoord1
			End If
		End If
		XCenter = x1C + TempHeight * normal(1)
		YCenter = y1C + TempHeight * normal(2)

		' The point must lie on the full circle within MyTol before any angular test is made.
		Dim dist = Math.Sqrt((x - XCenter) ^ 2.0 + (Y - YCenter) ^ 2.0)
		'Point should be on the radius of arc. If not exit function
		If Math.Abs(dist - Radius) > MyTol Then Exit Function

		'  Find the ARGUMENT for two arc points
		angle1 = ATN2((yi - YCenter), (XI - XCenter))
		angle2 = ATN2((Yj - YCenter), (xj - XCenter))

		' ATN2 returns angles in (-pi, pi]. An end-to-end difference above pi therefore means the
		' arc crosses the +-pi seam, and one end angle is shifted by 2*pi before the span is
		' measured.
		If Math.Abs(angle2 - angle1) <= Math.PI + xMath.tol Then
			'   Arc < PI rad
			aa = Math.Abs(angle2 - angle1)
			FullArcDist = Radius * aa
		Else
			'   Arc > PI rad: change sign of angle1
			'   Compute the Length of the CURVED LINE
			If angle1 >= 0.0 Then
				tempang = angle1 - 2.0 * Math.PI
			Else
				tempang = angle1 + 2.0 * Math.PI
			End If
			If Math.Abs(angle2 - tempang) > (Math.PI + xMath.tol) Then
				'   Arc Is < 0 Or > 360: most probably Radius < Half the line
				Exit Function
			Else
				aa = Math.Abs(angle2 - tempang)
				FullArcDist = Radius * aa
			End If
		End If


		'3  Find Coordinates of point on line that passes through (x, y)
		'The point that Is On the (x1y1-x2y2) line as well as (x-y) perpendicular
		If FindIntersectionPointInOrOut(XCenter, YCenter, x, Y, XI, yi, xj, Yj, rD, s) Then
			'   Intersection found
			If rD < 0.0 Or rD > 1.0 Then Exit Function

			'   Find Arc fraction
			DistFromArcCenter = ATN2(Y - YCenter, x - XCenter)
			' Reaching this point means rD is in [0, 1]: the chord line lies between the center
			' and the point. On this circle, that holds only for points on the short arc beyond
			' the chord, so s is not needed.
			xr = XCenter + (Radius * (Math.Cos(DistFromArcCenter)))
			yr = YCenter + (Radius * (Math.Sin(DistFromArcCenter)))

			' The same seam rule as above applies. For example, angle1 = 170 degrees and a point
			' at -170 degrees differ by 340 degrees. The point is shifted to 190 degrees, giving
			' 20 degrees and ArcDist = Radius * 0.349.
			If Math.Abs(DistFromArcCenter - angle1) <= Math.PI + xMath.tol Then
				'   Arc < PI rad
				'Aa is the Angle of between two points of arq line IJ
				aa = Math.Abs(DistFromArcCenter - angle1)
				ArcDist = Radius * aa
			Else
				'   Arc > PI rad: change sign of angle1
				If DistFromArcCenter >= 0.0 Then
					tempang = DistFromArcCenter - 2.0 * Math.PI
				Else
					tempang = DistFromArcCenter + 2.0 * Math.PI
				End If

				If Math.Abs(tempang - angle1) > (Math.PI + xMath.tol) Then
					Exit Function
				Else
					aa = Math.Abs(tempang - angle1)
					ArcDist = Radius * aa

				End If
			End If
		Else
			'   Intersection Not found: Point (x1,y1) and (x2, y2) are not linear independent...perhaps On the norm
			'   IJ or KH Then.test the ends in Case the point Is outside the arc ..Set FracMotion at 0.0 Or L_i.
			If Math.Sqrt(((x - XI) ^ 2.0) + ((Y - yi) ^ 2.0)) <= MyTol Then
				' The center-to-point line is parallel to the chord, so the only points accepted
				' are those within MyTol of either end. FullArcDist is used here only.
				ArcDist = 0.0
				xr = XI
				yr = yi
			ElseIf Math.Sqrt(((x - xj) ^ 2.0) + ((Y - Yj) ^ 2.0)) <= MyTol Then
				ArcDist = FullArcDist
				xr = xj
				yr = Yj
			Else
				Exit Function
			End If
		End If

		PointOnArc2D = True
	End Function
	'************************************************************************************************
	Public Shared Function PointOnLine(ByRef x As Double, ByRef Y As Double, ByRef z As Double, ByRef XI As Double, ByRef yi As Double, ByRef zi As Double, ByRef xj As Double, ByRef Yj As Double, ByRef zj As Double, ByRef angletol As Double, ByRef DistTol As Double, ByRef RD As Double, Optional ByRef allowoutside As Boolean = False) As Boolean
		'Computes RD and t when P is on the line
		Dim dist1 As Double
		Dim v1(3) As Double
		Dim v2(3) As Double
		Dim va(3) As Double
		Dim Lva As Double
		Dim Dist As Double
		Dim t As Double

		PointOnLine = False
		RD = 0.0

		' DistTol is the perpendicular limit. Outside the segment, only DistTol * 0.1 of overshoot
		' is allowed, in fraction units. For example, length 10 and DistTol 0.01 give RD in
		' [-0.0001, 1.0001].
		If Not xMath.DistanceFromPointToLine(x, Y, z, XI, yi, zi, xj, Yj, zj, Dist, RD) Then Exit Function       'first find the offset from the (x,y) to the line
		If Dist > DistTol Then Exit Function    'now check if the offset< dtol

		If Not xMath.Vector(va, Lva, XI, yi, zi, xj, Yj, zj) Then Exit Function         '  find vector of line XI xj
		If Not allowoutside AndAlso (RD < -DistTol * 0.1 / Lva Or RD > 1.0 + DistTol * 0.1 / Lva) Then Exit Function
		' An angletol of 90 skips the angle test. Otherwise both end-to-point directions must be
		' within angletol of the line, in either sense.
		If (angletol = 90.0) Then
			PointOnLine = True
		Else
			xMath.Vector(v1, dist1, XI, yi, zi, x, Y, z)        'get local form start of arcord to point
			xMath.Vector(v2, dist1, xj, Yj, zj, x, Y, z)        'get local form start to point
			t = Math.Abs(1.0 - Math.Cos(Math.Abs((angletol * Math.PI / 180.0))))
			'Check to see if the p seems to be on the line within the angle tolerance
			If 1 - (Math.Abs(xMath.DotProduct(v1, va))) > t Then Exit Function
			If 1 - (Math.Abs(xMath.DotProduct(v2, va))) > t Then Exit Function
			PointOnLine = True
		End If
	End Function
	'***************************************************************************
	'***************************************************************************
	Public Shared Function PointOnLine2(X As Double, Y As Double, z As Double, XI As Double, YI As Double, zi As Double, xj As Double, yj As Double, zj As Double, angletol As Double, disttol As Double, ByRef RD As Double, ByRef dist As Double, Optional ByVal allowoutside As Boolean = False) As Boolean

		Dim va(2) As Double
		Dim v1(2) As Double
		Dim v2(2) As Double

		Dim lva As Double
		Dim dist1 As Double
		Dim height As Double
		Dim dum As Integer

		PointOnLine2 = False

		RD = 0.0

		If Not DistanceFromPointToLine(X, Y, z, XI, YI, zi, xj, yj, zj, dist, RD) Then Exit Function

		If dist > disttol Then Exit Function

		If Not Vector(va, lva, XI, YI, zi, xj, yj, zj) Then Exit Function

		If Not allowoutside AndAlso (RD < -disttol * 0.1 / lva Or RD > 1.0 + disttol * 0.1 / lva) Then Exit Function

		If angletol = 90.0 Then PointOnLine2 = True : Exit Function

		dum = Vector(v1, dist1, XI, YI, zi, X, Y, z)
		dum = Vector(v2, dist1, xj, yj, zj, X, Y, z)

		height = Math.Abs(1.0 - Math.Cos(Math.Abs((angletol * Math.PI / 180.0))))

		If Math.Abs(1.0 - Math.Abs(DotProduct(v1, va))) > height Then Exit Function

		If Math.Abs(1.0 - Math.Abs(DotProduct(v2, va))) > height Then Exit Function

		PointOnLine2 = True
	End Function
	'************************************************************************************************
	Public Shared Function PointOnLine4(ByRef x As Double, ByRef Y As Double, ByRef z As Double, ByRef XI As Double, ByRef yi As Double, ByRef zi As Double, ByRef xj As Double, ByRef Yj As Double, ByRef zj As Double, ByRef RD As Double) As Boolean
		'Computes RD and t when P is on the line
		Dim DistTol As Double
		Dim AngTol As Double

		DistTol = xApplication.ObjectModel.Dimensions.LengthTol
		AngTol = 90.0

		' With allowoutside True, points on the line's extension past either end also return True.
		Return PointOnLineSAP(x, Y, z, XI, yi, zi, xj, Yj, zj, AngTol, DistTol, RD, True)

	End Function
	'************************************************************************************************
	Public Shared Function PointOnLineConstr(ByRef x As Double, ByRef Y As Double, ByRef z As Double,
											 ByRef XI As Double, ByRef yi As Double, ByRef zi As Double,
											 ByRef xj As Double, ByRef Yj As Double, ByRef zj As Double,
											 ByRef RD As Double) As Boolean
		'Computes RD when point is on the line
		Dim a As Double             'non-normalized dot product of vectors
		Dim b As Double             'non-normalized dot product of vectors
		Dim v1(3) As Double
		Dim Dist1 As Double
		Dim v2(3) As Double
		Dim Dist2 As Double
		Dim vL(3) As Double
		Dim LenV As Double

		PointOnLineConstr = False
		RD = 0.0

		If Not xMath.Vector(v1, Dist1, XI, yi, zi, x, Y, z) Then Exit Function      'get local form start of arcord to point
		' Points within 0.1 LengthTol of an end snap to that end.
		If Dist1 < xApplication.ObjectModel.Dimensions.LengthTol * 0.1 Then PointOnLineConstr = True : RD = 0.0 : Exit Function
		If Not xMath.Vector(v2, Dist2, xj, Yj, zj, x, Y, z) Then Exit Function      'get local form start to point
		If Dist2 < xApplication.ObjectModel.Dimensions.LengthTol * 0.1 Then PointOnLineConstr = True : RD = 1.0 : Exit Function
		If Not xMath.Vector(vL, LenV, XI, yi, zi, xj, Yj, zj) Then Exit Function        '  find vector of line XI xj

		a = xMath.DotProduct(vL, v1)
		If Math.Abs(a) > 1.0 Then
			a = System.Math.Sign(a)
		End If

		' RD is the projection of (P - I) on the line divided by its length. a is clamped to [-1,
		' 1], so 1 - a^2 below is never negative.
		RD = a * Dist1 / LenV

		If RD > 1.0 Or RD < 0.0 Then Exit Function      '	Check to see if the p is on the arc

		On Error Resume Next
		If (Math.Sqrt(1.0 - (a * a)) * Dist1) > (xApplication.ObjectModel.Dimensions.LengthTol) Then Exit Function      'point is off the vector THROUGH the line: e.g the point J is before I
		b = xMath.DotProduct(vL, v2)
		If Math.Abs(b) > 1.0 Then
			b = System.Math.Sign(b)
		End If
		If (Math.Sqrt(1.0 - (b * b)) * Dist2) > (xApplication.ObjectModel.Dimensions.LengthTol) Then Exit Function      'point 
		If Dist1 < xApplication.ObjectModel.Dimensions.LengthTol Then RD = 0.0
		If Dist2 < xApplication.ObjectModel.Dimensions.LengthTol Then RD = 1.0

		PointOnLineConstr = True
	End Function
	'************************************************************************************************
	Public Shared Function PointOnLineOld(ByVal x As Double, ByVal Y As Double, ByVal z As Double, ByVal XI As Double, ByVal yi As Double, ByVal zi As Double, ByVal xj As Double, ByVal Yj As Double, ByVal zj As Double, ByRef RD As Double) As Boolean
		'Computes RD when point is on the line
		Dim a As Double             'length of the line
		Dim v1(3) As Double
		Dim Dist1 As Double
		Dim v2(3) As Double
		Dim Dist2 As Double

		PointOnLineOld = False
		RD = 0.0

		xMath.Vector(v1, Dist1, XI, yi, zi, x, Y, z)        'get local form start of arcord to point
		If Dist1 < xApplication.ObjectModel.Dimensions.LengthTol Then
			PointOnLineOld = True
			RD = 0.0
			Exit Function
		End If

		xMath.Vector(v2, Dist2, xj, Yj, zj, x, Y, z)        'get local form start to point
		If Dist2 < xApplication.ObjectModel.Dimensions.LengthTol Then
			PointOnLineOld = True
			RD = 1.0
			Exit Function
		End If

		If Not xMath.Vector(v2, a, XI, yi, zi, xj, Yj, zj) Then Exit Function        '  find vector of line XI xj
		RD = Dist1 / a
		If (RD > 1.0) Then Exit Function        '	Check to see if the p is on the arc

		If (Math.Abs(1.0 - xMath.DotProduct(v1, v2)) > xMath.tol) Then Exit Function
		PointOnLineOld = True
	End Function
	'************************************************************************************************
	Public Shared Function PointOnLineSAP(ByRef x As Double, ByRef Y As Double, ByRef z As Double, ByRef XI As Double, ByRef yi As Double, ByRef zi As Double, ByRef xj As Double, ByRef Yj As Double, ByRef zj As Double, ByRef angletol As Double, ByRef DistTol As Double, ByRef RD As Double, Optional ByRef allowoutside As Boolean = False) As Boolean
		'Computes RD and t when P is on the line
		Dim dist1 As Double
		Dim v1(3) As Double
		Dim v2(3) As Double
		Dim LV(3) As Double
		Dim LenV As Double
		Dim Dist As Double
		Dim t As Double
		PointOnLineSAP = False
		RD = 0.0
		If Not xMath.DistanceFromPointToLine(x, Y, z, XI, yi, zi, xj, Yj, zj, Dist, RD) Then Exit Function 'first find the offset from the (x,y) to the line
		If Dist > DistTol Then Exit Function    'now check if the offset< dtol
		If Not xMath.Vector(LV, LenV, XI, yi, zi, xj, Yj, zj) Then Exit Function
		If Not allowoutside AndAlso (RD < -DistTol * 0.1 / LenV Or RD > 1.0 + DistTol * 0.1 / LenV) Then Exit Function
		If (angletol = 90) Then
			PointOnLineSAP = True
		Else
			xMath.Vector(v1, dist1, XI, yi, zi, x, Y, z) 'get local form start of arcord to point
			xMath.Vector(v2, dist1, xj, Yj, zj, x, Y, z)      'get local form start to point
			t = Math.Abs(1.0 - Math.Cos(Math.Abs((angletol * Math.PI / 180.0))))
			'Check to see if the p seems to be on the line within the angle tolerance
			If 1 - (Math.Abs(xMath.DotProduct(v1, LV))) > t Then Exit Function
			If 1 - (Math.Abs(xMath.DotProduct(v2, LV))) > t Then Exit Function
			PointOnLineSAP = True
		End If
	End Function
	'************************************************************************************************
	Public Shared Function PointonLinexy(ByRef xp As Double, ByRef yp As Double, ByRef XI As Double, ByRef yi As Double, ByRef xj As Double, ByRef Yj As Double, ByRef db As Double, ByRef RD As Double) As Boolean
		'   Determines if point P is a control point. Return the rd and distance
		'   If inside returns true
		Dim x21 As Double
		Dim y21 As Double
		Dim l21 As Double
		Dim xp1 As Double
		Dim yP1 As Double
		Dim lp1 As Double
		Dim Dist As Double

		PointonLinexy = False
		Dist = 0.0
		RD = 0.0

		x21 = xj - XI
		y21 = Yj - yi
		l21 = Math.Sqrt(x21 * x21 + y21 * y21)

		xp1 = xp - XI
		yP1 = yp - yi
		lp1 = Math.Sqrt(xp1 * xp1 + yP1 * yP1)

		If l21 = 0.0 Then   'If the line has zero length, then assume the distance is just to 
			Dist = lp1
		Else
			Dist = Math.Abs(x21 * yP1 - xp1 * y21) / l21
		End If

		If Dist > db Then Exit Function

		PointonLinexy = True
		If l21 = 0.0 Then
			Exit Function
		End If

		' RD is not clamped, and the ends are not checked, so any point on the infinite line
		' within db returns True.
		RD = (x21 * xp1 + y21 * yP1) / (l21 * l21)
	End Function
	'************************************************************************************************
	Public Shared Function PointonLineXYWithTol(xp As Double, yp As Double, xi As Double, yi As Double, xj As Double, Yj As Double, ByRef DB As Double, ByRef RD As Double) As Boolean
		'   Determines if point P is a control point. Return the rd and distance
		'   If inside returns true
		Dim x21 As Double
		Dim y21 As Double
		Dim l21 As Double
		Dim xp1 As Double
		Dim yP1 As Double
		Dim lp1 As Double
		Dim Dist As Double

		Dist = 0.0
		RD = 0.0
		x21 = xj - xi
		y21 = Yj - yi
		l21 = Math.Sqrt(x21 * x21 + y21 * y21)

		xp1 = xp - xi
		yP1 = yp - yi
		lp1 = Math.Sqrt(xp1 * xp1 + yP1 * yP1)

		'If the line has zero length, then assume the distance is just to 
		If l21 = 0.0 Then
			Dist = lp1
		Else
			Dist = Math.Abs(x21 * yP1 - xp1 * y21) / l21
		End If

		If Dist > DB Then Return False

		'here If the line has zero length, return t as 0.0
		If l21 = 0.0 Then Return True

		PointonLineXYWithTol = True
		RD = (x21 * xp1 + y21 * yP1) / (l21 * l21)
		' Overshoot past either end is allowed up to DB in length. For example, length 10, DB 0.1
		' and RD -0.005 give 0.05, which returns True. RD is left unclamped.
		If RD < 0.0 Then
			If Math.Abs(RD * l21) > DB Then PointonLineXYWithTol = False
		ElseIf RD > 1.0 Then
			If (RD - 1.0) * l21 > DB Then PointonLineXYWithTol = False
		End If

	End Function
	'************************************************************************************************
	Public Shared Sub ReplicateLinearPoint(increment As Integer,
											 dX As Double, dy As Double, dz As Double,
											 ByRef X As Double, ByRef y As Double, ByRef z As Double,
											 inx As Double, iny As Double, inz As Double)
		'   Computes the new location of a linear copy point
		X = inx + increment * dX
		y = iny + increment * dy
		z = inz + increment * dz
	End Sub
	'************************************************************************************************
	Public Shared Sub ReplicateMirrorPoint(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef X As Double, ByRef y As Double, ByRef z As Double, inx As Double, iny As Double, inz As Double)
		'(x1, y1) & (x2, y2): ends of Radius of Symmetry (INz)
		'(inx, iny, INz):: point to be replicated
		Dim xp As Double
		Dim yp As Double
		Dim px As Double
		Dim A As Double
		Dim b As Double
		Dim C As Double
		Dim d As Double
		Dim lineLength As Double
		Dim RD As Double

		xp = inx
		yp = iny
		px = inz

		'Initialize the X, y and z at the end of the operation
		X = xp
		y = yp
		z = px

		'Construct Vectors from one Line Point to the other
		A = x2 - x1
		C = y2 - y1

		'Find (by Pythagoras) the Line Length
		lineLength = Math.Sqrt(A * A + C * C)
		If lineLength = 0.0 Then Exit Sub    'Conic Mirrors in a line do not exist

		b = xp - x1
		d = yp - y1

		'Find the dot Product
		RD = (A * b + C * d) / (lineLength * lineLength)

		'Find the Perpendicular Intersection
		X = x1 + RD * (x2 - x1)
		y = y1 + RD * (y2 - y1)

		'Find the Mirror Point
		X = 2.0 * X - xp
		' This reflects across the line, keeping z. For example, the line (0,0)-(1,1) maps (1, 0)
		' to (0, 1). A zero-length line leaves the point.
		y = 2.0 * y - yp
	End Sub
	'************************************************************************************************
	Public Shared Sub ReplicateRadialPoint(ByRef inc As Integer,
												   ByRef xp As Double, ByRef yp As Double,
												   ByRef dang As Double,
												   ByRef xr As Double, ByRef yr As Double, ByRef ZR As Double,
												   inx As Double, iny As Double, inz As Double)
		Dim R As Double
		Dim cosf As Double
		Dim sinf As Double
		Dim AxisLength As Double
		Dim wold As Double
		Dim x1 As Double
		Dim y1 As Double
		Dim z1 As Double
		Dim x2 As Double
		Dim y2 As Double
		Dim z2 As Double
		Dim pt(2) As Double
		Dim R_I As Double
		Dim R_J As Double
		Dim J(2) As Double
		Dim K(2) As Double
		' Rotates the input point by dang*inc degrees about the vertical axis through (xp, yp).
		' The point keeps its z. A point on the axis, or at its base, is returned unchanged.
		x1 = inx
		y1 = iny
		z1 = inz
		xr = x1
		yr = y1
		ZR = z1
		x2 = xp
		y2 = yp
		z2 = 0.0
		R = dang * (inc)      'angle to current base point
		'find the axis vector from (x2,y2,z2) to (x2,y2,1000)
		If Not xMath.Vector(pt, AxisLength, x2, y2, z2, x2, y2, 1000.0) Then Exit Sub

		'find the vector from (x2,y2,z2) to (x1,y1,z1)
		If Not xMath.Vector(J, R_I, x2, y2, z2, x1, y1, z1) Then Exit Sub

		'Find the line perpendicular to both lines lines*****************************
		K(0) = pt(1) * J(2) - pt(2) * J(1)
		K(1) = pt(2) * J(0) - pt(0) * J(2)
		K(2) = pt(0) * J(1) - pt(1) * J(0)
		R_J = Math.Sqrt((K(0) * K(0)) + (K(1) * K(1)) + (K(2) * K(2)))
		If (R_J < xMath.tol) Then Exit Sub

		K(0) /= R_J
		K(1) /= R_J
		K(2) /= R_J
		' K = Z x J is horizontal, so |point - base| times R_J is the point's horizontal distance
		' to the axis. J is then rebuilt as the horizontal unit vector toward the point.
		wold = R_I * R_J
		'In- plane crossproduct to get the line perpendicular to the x-direction
		If Not xMath.CrossProduct(K, pt, J, xMath.tol) Then Exit Sub

		'********* find the new coordinate from the angle
		pt(0) = x1 - J(0) * wold
		' pt is the axis point at the point's own height, and the rotated point is placed on a
		' circle around it.
		pt(1) = y1 - J(1) * wold
		pt(2) = z1 - J(2) * wold
		' For example, axis at the origin, point (1, 0, 5) and 90 degrees give (0, 1, 5). Positive
		' angles turn counterclockwise when viewed from +Z.
		cosf = Math.Cos(R * Math.PI / 180.0)
		sinf = Math.Sin(R * Math.PI / 180.0)
		'find new x
		xr = pt(0) + (wold * cosf * J(0)) + (wold * sinf * K(0))
		'find new y
		yr = pt(1) + (wold * cosf * J(1)) + (wold * sinf * K(1))
		'find new z
		ZR = pt(2) + (wold * cosf * J(2)) + (wold * sinf * K(2))
	End Sub
	'************************************************************************************************
	Public Shared Sub RGBColorsDivide(ByRef clr As Integer, ByRef r As Integer, ByRef G As Integer, ByRef B As Integer)
		'Splits a color into its red, green and blue components.
		'clr&: Color
		Dim temp As Integer

		' The layout is B*65536 + G*256 + R. For example, 16744512 gives B 255, G 128 and R 64.
		B = clr \ 65536
		temp = clr - B * 65536
		G = temp \ 256
		temp = temp - G * 256
		r = temp
	End Sub
	'************************************************************************************************
	Public Shared Sub RotateAboutAxis(ByRef T As Double(,), ByVal Ang As Double, ByVal axis As Double)
		'   Given: a row or column transformation and angle, Ang.
		'	Action: The transformation is pre-rotated about to it's A local Tcs direction by Ang degrees
		Dim R(2, 2) As Double
		Dim cosA As Double
		Dim sinA As Double
		Dim mr(2, 2) As Double  'm_Tcs
		If (Not Ang = 0.0) Then     'Get the Rotation Matrix
			MatZero(R, 3, 3)
			cosA = Math.Cos(Ang * Math.PI / 180.0)
			sinA = Math.Sin(Ang * Math.PI / 180.0)
			If (axis = 1.0) Then  'x
				R(0, 0) = 1.0
				R(1, 1) = cosA
				R(2, 2) = cosA
				R(1, 2) = -sinA
				R(2, 1) = sinA
			ElseIf (axis = 2.0) Then  'y
				R(0, 0) = cosA
				R(1, 1) = 1.0
				R(2, 2) = cosA
				R(0, 2) = sinA
				R(2, 0) = -sinA
			Else                'z
				R(0, 0) = cosA
				R(1, 1) = cosA
				R(2, 2) = 1.0
				R(0, 1) = -sinA
				R(1, 0) = sinA
			End If
			' mr = T * R, so with T's columns as local axes, the turn is about T's own axis. Axis
			' values other than 1 and 2 mean z.
			MatMul(T, R, mr, 3, 3, 3)   'pre-multiply by the append member
			MatCopy(T, mr, 3, 3)
		End If
	End Sub
	'************************************************************************************************
	Public Shared Sub RotateAboutAxisTriple(ByVal a As Double, ByVal B As Double, ByVal c As Double, ByVal T(,) As Double)
		'Initialize the rotation matrix
		MatIdentity(T, 3)

		If a <> 0.0 Then
			RotateAboutAxis(T, (a), 3.0)
		End If

		If B <> 0.0 Then
			RotateAboutAxis(T, (B), 2.0)
		End If

		If c <> 0.0 Then
			RotateAboutAxis(T, (c), 1.0)
		End If
	End Sub
	'************************************************************************************************
	Public Shared Function SetDoubleToInt32(ByRef x As Double) As Integer
		' The value is clamped to the Int32 range, then rounded by CInt, with halves going to
		' even. For example, 2.5 gives 2.
		If x > 2147483647 Then Return 2147483647
		If x < -2147483648 Then Return CLngX(CStr(-2147483648.0))
		Return (CLngX(CStr(x)))
	End Function
	'************************************************************************************************
	Public Shared Function SolveQuadratic(ByRef a As Double, ByRef B As Double, ByRef c As Double, ByRef Root1 As Double, ByRef Root2 As Double, ByRef IsReal As Boolean) As Boolean
		Dim det As Double
		SolveQuadratic = False
		If Math.Abs(a) > xMath.atol Then     'Do the general quadratic (including intersections)
			det = B * B - 4.0 * (a) * (c)
			' IsReal is set from the sign of det. When det < 0, Root1 is the real part and Root2
			' the imaginary part.
			If (det >= 0.0) Then IsReal = True Else IsReal = False
			If IsReal Then
				Root1 = (-B + Math.Sqrt(det)) / (2.0 * a)
				Root2 = (-B - Math.Sqrt(det)) / (2.0 * a)

			Else
				Root1 = -B / (2.0 * a)
				Root2 = Math.Sqrt(Math.Abs(det)) / (2.0 * a)
			End If
		Else
			' When |a| is at most atol, the equation is linear, and both roots equal -c/B.
			If Not (Math.Abs(B) > xMath.atol) Then Exit Function    'Getting an obvious
			Root1 = -c / B
			Root2 = Root1
		End If
		SolveQuadratic = True       'Success!
	End Function
	'************************************************************************************************
	Public Shared Function Sort2Numeric(ByRef a(,) As Double, ByRef NR As Integer, ByRef nc As Integer, ByRef m As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim min As Double
		Dim temp As Double
		Dim it As Integer
		' Columns are ordered ascending by row m, which is 1-based, using a selection sort.
		For i = 0 To nc - 1
			min = a(m - 1, i)

			it = i
			For k = i To nc - 1
				If (min > a(m - 1, k)) Then
					min = a(m - 1, k)
					it = k
				End If
			Next k
			For j = 0 To NR - 1
				temp = a(j, it)
				a(j, it) = a(j, i)
				a(j, i) = temp  'swap a(i) and a(it)
			Next j
		Next i
		Sort2Numeric = True     'Success!
	End Function
	'************************************************************************************************
	Public Shared Sub SortBinarytoInsertLast(ByRef z() As Double, ByRef b() As Integer, ByRef n As Integer)
		'   This uses an array to sort Binary Method
		'   z(n) is a number to be inserted in between items of z abd b( the sort array ) using binary search method.
		'   n is the length of the sort array at this point
		Dim down As Integer
		Dim spot As Integer
		Dim j As Integer
		Dim up As Integer
		Dim k As Integer
		Dim d As Double

		' b(0..n-1) already holds indices sorted by z. Index n is added by binary search. An equal
		' value goes before existing equals, and z is not changed.
		b(n) = n    'new item
		down = 0    'Start the search
		up = n
		For k = 0 To n     'This loop garanties a way out
			j = (down + up) \ 2   'Look half way from down to up
			d = z(b(j))     'Compare to the jth item

			If z(n) > d Then
				down = j + 1    'Look in the top half
			Else
				up = j              'Look in the bottom half
			End If
			If down = up Then    'We must be there
				Exit For            'Out of the loop
			End If
		Next k

		spot = down     'Now put in item n in the sorted array

		If spot < n Then       'Accomodate the spot for the data
			For j = n To (spot + 1) Step -1
				b(j) = b(j - 1) 'move the next higher by one
			Next j
		End If

		b(spot) = n     'rearrange the index array
	End Sub
	'************************************************************************************************
	Public Shared Sub Sorter1(ByRef z() As Double, ByRef b() As Integer, ByVal n As Integer)
		'   Sorter1 orders two arrays from small to larger numeric z() along with b().
		Dim j As Integer
		Dim k As Integer
		Dim Last As Integer = 0
		Dim Min As Double
		Dim temp As Integer

		If n <= 0 Then Exit Sub
		For j = 0 To n - 1
			'initialize the array b to 0,1,...,n-1 : b[j] = j
			b(j) = j
		Next j
		For j = 0 To n - 1
			Min = 1.0E+30        'large number
			For k = j To n - 1
				If z(k) < Min Then
					Min = z(k)
					Last = k
				End If
			Next k

			'Swap positions Last and j
			temp = b(Last)
			b(Last) = b(j)
			z(Last) = z(j)
			b(j) = temp
		Next j
	End Sub
	'************************************************************************************************
	Public Shared Sub Sorter2(ByRef z() As Double, ByRef b() As Integer, n As Integer)
		'   Sorter2 orders the index array b() from small to larger on numeric z(). The array z
		'   isn't changed in anyway
		Dim j As Integer

		If n <= 0 Then Exit Sub     'nothing to sort 
		' b ends as the indices of z in ascending order. On ties, the later index comes first.
		b(0) = 0
		For j = 1 To n - 1
			SortBinarytoInsertLast(z, b, j)
		Next j
	End Sub                                                                 'Sort binary method
	'************************************************************************************************
	Public Shared Sub SortLong(ByRef a() As Integer, ByRef n As Integer)
		'   Sorts the first N items from smallest to largest.
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim min As Integer

		' This is an ascending selection sort of a(0..n-1), O(n^2).
		For i = 0 To n - 1
			min = a(i)
			k = i    'k contains the index of the smallest so far
			For j = i To (n - 1) Step 1   'Find the smallest from i to N orderwise
				If min > a(j) Then
					min = a(j)
					k = j   'k is the index of the smallest a(k)
				End If
			Next j
			a(k) = a(i)     'Swap positions a(k) and a(i)
			a(i) = min
		Next i
	End Sub
	'************************************************************************************************
	Public Shared Sub SortNumeric(ByRef a() As Double, ByRef n As Integer)
		'   Sorts the first N items from smallest to largest.
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim min As Double

		For i = 0 To n - 1
			min = a(i)
			k = i    'k contains the index of the smallest so far
			For j = i To n - 1 'Find the smallest from i to N orderwise
				If min > a(j) Then
					min = a(j)
					k = j   'k is the index of the smallest a(k)
				End If
			Next j
			a(k) = a(i)     'Swap positions a(k) and a(i)
			a(i) = min
		Next i
	End Sub
	'************************************************************************************************
	Public Shared Sub SortNumeric1Based(ByRef a() As Double, ByRef n As Integer)
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim min As Double
		For i = 1 To n
			min = a(i)
			k = i    'k contains the index of the smallest so far
			For j = i To n 'Find the smallest from i to N orderwise
				If min > a(j) Then
					min = a(j)
					k = j   'k is the index of the smallest a(k)
				End If
			Next j
			a(k) = a(i)     'Swap positions a(k) and a(i)
			a(i) = min
		Next i
	End Sub
	'************************************************************************************************
	Public Shared Function SphericalToCartesian(inTheta As Double, inFi As Double, INR As Double,
												ByRef outX As Double, ByRef outY As Double, ByRef outZ As Double) As Object
		'	Trig transformation from spherical coordinate system to Cartesian system
		On Error Resume Next
		' inTheta is the angle from X in the XY plane, and inFi is measured from +Z. Both are in
		' degrees.
		outX = INR * Math.Cos(inTheta / 180.0 * Math.PI) * Math.Sin(inFi / 180.0 * Math.PI)
		outY = INR * Math.Sin(inTheta / 180.0 * Math.PI) * Math.Sin(inFi / 180.0 * Math.PI)
		outZ = INR * Math.Cos(inFi / 180.0 * Math.PI)
	End Function
	'************************************************************************************************
	Public Shared Function Vector(ByRef v() As Double, ByRef length As Double, XI As Double, YI As Double, zi As Double, xj As Double, yj As Double, zj As Double) As Boolean
		Dim xp As Double
		Dim yP As Double
		Dim z As Double
		Vector = False

		xp = xj - XI
		yP = yj - YI
		z = zj - zi
		' length is set even when the result is False. v receives a unit vector in elements 0..2
		' only.
		length = Math.Sqrt(xp * xp + yP * yP + z * z)

		If length < xMath.tol Then Exit Function

		v(0) = xp / length
		v(1) = yP / length
		v(2) = z / length
		Return (True)
	End Function
	'************************************************************************************************
	Public Shared Function VectorS(ByRef v() As Single, ByRef length As Single, XI As Single, YI As Single, zi As Single, xj As Single, yj As Single, zj As Single) As Boolean
		Dim xp As Double
		Dim yP As Double
		Dim z As Double
		VectorS = False

		xp = xj - XI
		yP = yj - YI
		z = zj - zi
		' The sum is formed in Double and narrowed to Single afterwards.
		length = CSng(Math.Sqrt(xp * xp + yP * yP + z * z))
		If length < xMath.tol Then Exit Function
		v(0) = CSng(xp / length)
		v(1) = CSng(yP / length)
		v(2) = CSng(z / length)
		VectorS = True
	End Function
	'************************************************************************************************
	Public Shared Function VectorWithTol(ByRef v() As Double, ByRef length As Double, ByRef XI As Double, ByRef YI As Double, ByRef zi As Double, ByRef xj As Double, ByRef yj As Double, ByRef zj As Double, MyTol As Double) As Boolean
		Dim xp As Double
		Dim yP As Double
		Dim z As Double
		VectorWithTol = False

		xp = xj - XI
		yP = yj - YI
		z = zj - zi
		length = Math.Sqrt(xp * xp + yP * yP + z * z)

		If length < MyTol Then Exit Function
		v(0) = xp / length
		v(1) = yP / length
		v(2) = z / length
		VectorWithTol = True
	End Function
	'************************************************************************************************
	Public Shared Function IsEqualTo(array1() As Double, array2() As Double) As Boolean

		If array1.Count <> array2.Count Then Return False

		Dim i As Integer

		For i = 0 To array1.Count - 1
			If array1(i) <> array2(i) Then Return False
		Next i

		Return True

	End Function
	'************************************************************************************************
	Public Shared Sub InitializeWith(Of T)(obj() As T, value As T)
		Dim i As Integer
		For i = 0 To obj.Count - 1
			obj(i) = value
		Next i
	End Sub
	'************************************************************************************************
	Public Shared Sub InitializeWith2(Of T)(obj(,) As T, value As T)
		Dim i As Integer
		Dim j As Integer
		For i = 0 To obj.GetUpperBound(0)
			For j = 0 To obj.GetUpperBound(1)
				obj(i, j) = value
			Next
		Next
	End Sub
	'************************************************************************************************
	Public Shared Function IsInitializedWith(array1() As Double, value As Double) As Boolean
		' An empty array returns False.
		If array1.Count > 0 Then
			Dim i As Integer

			For i = 0 To array1.Count - 1
				If array1(i) <> value Then Return False
			Next i

			Return True
		Else
			Return False
		End If
	End Function
	'************************************************************************************************
	Public Shared Function IsInitializedWith2(array1(,) As Double, value As Double) As Boolean
		Dim i As Double
		Dim e As System.Collections.IEnumerator = array1.GetEnumerator
		While e.MoveNext
			i = CType(e.Current, Double)
			' Returns False as soon as any element differs from value. It returns True when all
			' elements match, and False when the array is empty.
			If i <> value Then Return False
		End While
		Return array1.Length > 0
	End Function
	'************************************************************************************************

End Class
