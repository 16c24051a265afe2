' Represents a working plane through three points and converts between global coordinates and the
' plane's local frame. NewX stores the points, builds orthonormal axes and the transform matrix T,
' fills the plane constants A to D and builds a SharpDX Plane. The transforms, the grid lines, the
' point test and both intersection methods all read that shared state, so NewX, or Initialize,
' must run before any of them. Screen picking also needs the Graphics reference that only
' Initialize sets. Arrays are indexed from 1 to 3, and index 0 is unused.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports SharpDX
Namespace DX11.Graphics
    Partial Public Structure StrWorkingPlane
        Public Point1X As Double
        Public Point1Y As Double
        Public Point1Z As Double
        Public Point2X As Double
        Public Point2Y As Double
        Public Point2Z As Double
        Public Point3X As Double
        Public Point3Y As Double
        Public Point3Z As Double
        Public ConstA As Double
        Public ConstB As Double
        Public ConstC As Double
        Public ConstD As Double
        Public Axis1() As Double
        Public Axis2() As Double
        Public Axis3() As Double
        Public isValidPlane As Boolean
        Public T As Double(,)
        Public NumXDiV As Integer
        Public NUmYDiv As Integer
        Public XSpacing As Double
        Public YSpacing As Double
        Public ShowWorkingPlane As Boolean
        Friend grap As Graphics
        Friend DXPlane As Plane

        ''' <summary>
        ''' With the default points, (0,0,0), (1,0,0) and (0,0,1), the plane is the global X-Z
        ''' plane. Axis1 is (1,0,0), Axis3 is (0,-1,0) and Axis2 is (0,0,1), so the plane equation
        ''' is -y = 0. The default grid is 10 by 10 cells with spacing 10.
        ''' </summary>
        Public Sub Initialize(ByVal inGraphics As Graphics)
            NewX(0, 0, 0, 1, 0, 0, 0, 0, 1)
            ShowWorkingPlane = False

            NumXDiV = 10
            NUmYDiv = 10
            XSpacing = 10
            YSpacing = 10
            grap = inGraphics
        End Sub

        ''' <summary>
        ''' Sets the plane through three points: Point1 is the local origin, Point2 lies on local x and
        ''' Point3 in the local x-y plane. Builds the axes, T, the plane constants and DXPlane.
        ''' </summary>
        Public Sub NewX(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double)
            Point1X = x1 : Point1Y = y1 : Point1Z = z1
            Point2X = x2 : Point2Y = y2 : Point2Z = z2
            Point3X = x3 : Point3Y = y3 : Point3Z = z3
            ReDim Axis1(3)
            ReDim Axis2(3)
            ReDim Axis3(3)
            ' isValidPlane is True only when both edge vectors are non-zero and the three points
            ' are not collinear. When it is False, T keeps whatever value it had before. The
            ' overload with arguments always returns True, so its result is not needed.
            isValidPlane = FindPlaneEquation()
            FindPlaneEquation(x1, y1, z1, x2, y2, z2, x3, y3, z3, ConstA, ConstB, ConstC, ConstD)
            ' DXPlane is the plane that FindGlobalCoordinateFromScreenCoordinate casts rays
            ' against.
            DXPlane = New Plane(New Vector3(CSng(x1), CSng(y1), CSng(z1)), New Vector3(CSng(x2), CSng(y2), CSng(z2)), New Vector3(CSng(x3), CSng(y3), CSng(z3)))
        End Sub

        Public Function CreateLines() As Lines.ModelFormat()
            ' Each grid line takes two vertices. The defaults (10,10) give ar = 22, an array of 44
            ' vertices and 22 line segments.
            Dim ar As Integer = NumXDiV + 1 + (NUmYDiv + 1)
            Dim LineArray(((ar * 2) - 1)) As Lines.ModelFormat
            Dim clr As New SharpDX.Color4(1.0F, 0.0F, 0.0F, 1.0F)
            Dim count As Integer = -1
            Dim x1, y1 As Single
            Dim xOut1, yOut1, zOut1 As Double
            Dim x2, y2 As Single
            Dim xOut2, yOut2, zOut2 As Double
            Dim z1, z2 As Single
            ' These are lines of constant local x running from local y = 0 to NUmYDiv*YSpacing,
            ' mapped to global coordinates through T.
            For i As Integer = 0 To NumXDiV
                x1 = CSng(i * XSpacing)
                y1 = 0
                z1 = 0

                x2 = CSng(i * XSpacing)
                y2 = CSng(NUmYDiv * YSpacing)
                z2 = 0

                TransformLocalToGlobalCoordinates(x1, y1, z1, xOut1, yOut1, zOut1)
                TransformLocalToGlobalCoordinates(x2, y2, z2, xOut2, yOut2, zOut2)

                count += 1

                LineArray(count).x = CSng(xOut1)
                LineArray(count).y = CSng(yOut1)
                LineArray(count).z = CSng(zOut1)
                LineArray(count).clr = clr

                count += 1

                LineArray(count).x = CSng(xOut2)
                LineArray(count).y = CSng(yOut2)
                LineArray(count).z = CSng(zOut2)
                LineArray(count).clr = clr
            Next
            ' These are lines of constant local y running across the full local x extent.
            For i As Integer = 0 To NUmYDiv
                y1 = CSng(i * YSpacing)
                x1 = 0
                z1 = 0

                y2 = CSng(i * YSpacing)
                x2 = CSng(NumXDiV * XSpacing)
                z2 = 0

                TransformLocalToGlobalCoordinates(x1, y1, z1, xOut1, yOut1, zOut1)
                TransformLocalToGlobalCoordinates(x2, y2, z2, xOut2, yOut2, zOut2)

                count += 1

                LineArray(count).x = CSng(xOut1)
                LineArray(count).y = CSng(yOut1)
                LineArray(count).z = CSng(zOut1)
                LineArray(count).clr = clr

                count += 1

                LineArray(count).x = CSng(xOut2)
                LineArray(count).y = CSng(yOut2)
                LineArray(count).z = CSng(zOut2)
                LineArray(count).clr = clr
            Next
            Return LineArray
        End Function

        Public Function TransformLocalToGlobalCoordinates(ByVal Xl As Double, ByVal Yl As Double, ByVal Zl As Double, ByRef Xg As Double, ByRef Yg As Double, ByRef Zg As Double) As Boolean

            ' The result is always True. The output depends on T, which NewX must have set with a
            ' valid plane.
            TransformPointLocaltoGlobal(Point1X, Point1Y, Point1Z, T, Xl, Yl, Zl, Xg, Yg, Zg)

            Return True
        End Function

        Public Function TransformGlobalToLocalCoordinates(ByVal Xg As Double, ByVal Yg As Double, ByVal Zg As Double, ByRef Xl As Double, ByRef Yl As Double, ByRef Zl As Double) As Boolean

            TransformPointGlobaltoLocal(Point1X, Point1Y, Point1Z, T, Xg, Yg, Zg, Xl, Yl, Zl)

            Return True
        End Function
        ''' <summary>
        ''' The difference from the origin is multiplied by the transpose of T. This inverts the
        ''' local-to-global mapping because T's columns are orthonormal axes.
        ''' </summary>
        Public Sub TransformPointGlobaltoLocal(ByRef UX As Double, ByRef UY As Double, ByRef UZ As Double, ByRef T(,) As Double, ByRef gx As Double, ByRef gy As Double, ByRef gz As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double)
            Dim dx, dy, dz As Double
            dx = gx - UX
            dy = gy - UY
            dz = gz - UZ
            x = T(1, 1) * dx + T(2, 1) * dy + T(3, 1) * dz
            y = T(1, 2) * dx + T(2, 2) * dy + T(3, 2) * dz
            z = T(1, 3) * dx + T(2, 3) * dy + T(3, 3) * dz
        End Sub

        Public Sub TransformPointLocaltoGlobal(ByRef UX As Double, ByRef UY As Double, ByRef UZ As Double, ByRef T(,) As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef gx As Double, ByRef gy As Double, ByRef gz As Double)
            Dim tempX, tempY, tempZ As Double

            ' The global point is Point1 plus T times the local vector, where the columns of T are
            ' the local x, y and z axes.
            tempX = UX + T(1, 1) * x + T(1, 2) * y + T(1, 3) * z
            tempY = UY + T(2, 1) * x + T(2, 2) * y + T(2, 3) * z
            tempZ = UZ + T(3, 1) * x + T(3, 2) * y + T(3, 3) * z
            gx = tempX
            gy = tempY
            gz = tempZ
        End Sub
        Private Function FindPlaneEquation(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal Z3 As Double, ByRef conA As Double, ByRef conB As Double, ByRef conC As Double, ByRef conD As Double) As Boolean

            ' (A,B,C) equals (P2-P1)×(P3-P1), which is not normalised, and D equals minus its dot
            ' product with P1. For the default plane this gives (0,-1,0) and D = 0.
            conA = y1 * (z2 - Z3) + y2 * (Z3 - z1) + y3 * (z1 - z2)
            conB = z1 * (x2 - x3) + z2 * (x3 - x1) + Z3 * (x1 - x2)
            conC = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)
            conD = -x1 * (y2 * Z3 - y3 * z2) - x2 * (y3 * z1 - y1 * Z3) - x3 * (y1 * z2 - y2 * z1)
            Return True
        End Function

        Public Function PointInPlane(ByVal inx As Double, ByVal iny As Double, ByVal inz As Double, ByVal LengthTol As Double) As Boolean
            'Check if a point with coordinates inx,iny,inz is in the current working plane with tolerance set by lengthtol
            Dim distance As Double
            ' The signed value A*x+B*y+C*z+D is divided by the length of the normal to give the
            ' true distance. Example: with the default plane and point (5,0.0005,5), the distance
            ' is 0.0005, so a tolerance of 0.001 accepts the point. A zero normal from collinear
            ' points always returns False.
            Dim dotproduct As Double = ConstA * inx + ConstB * iny + ConstC * inz + ConstD
            distance = Global.System.Math.Sqrt(Global.System.Math.Pow(ConstA, 2) + Global.System.Math.Pow(ConstB, 2.0) + Global.System.Math.Pow(ConstC, 2))
            If distance > 0 Then
                Dim NewDist As Double = Global.System.Math.Abs(dotproduct / distance)
                If NewDist <= LengthTol Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public Function FindGlobalCoordinateFromScreenCoordinate(ByVal xs As Double, ByVal ys As Double, ByRef outXg As Double, ByRef outYg As Double, ByRef outZg As Double) As Boolean
            Dim Xn, yn, zn As Double
            Dim xf, yf, zf As Double
            ' The screen point is unprojected at depths -1 and 1 to get two points on the view
            ' ray, and the ray direction is normalised between them. Ray.Intersects returns False
            ' when the ray misses the plane, for example when it runs parallel to it.
            grap.TransformScreenToReal(xs, ys, -1.0, Xn, yn, zn)
            grap.TransformScreenToReal(xs, ys, 1.0, xf, yf, zf)
            Dim rayLength As Single = CSng(Global.System.Math.Sqrt((xf - Xn) ^ 2 + (yf - yn) ^ 2 + (zf - zn) ^ 2))
            Dim originVec As Vector3

            Dim dirVec As Vector3


            originVec = New Vector3(CSng(Xn), CSng(yn), CSng(zn))
            dirVec = New Vector3(CSng((xf - Xn) / rayLength), CSng((yf - yn) / rayLength), CSng((zf - zn) / rayLength))

            Dim SharpRay As New Ray(originVec, dirVec)

            Dim outV As Vector3

            If SharpRay.Intersects(DXPlane, outV) Then
                outXg = outV.X
                outYg = outV.Y
                outZg = outV.Z
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Point2 sets the direction of local x. Axis3 is the unit normal Axis1×Axis2. Axis2 is
        ''' then rebuilt as Axis3×Axis1, which makes it exactly perpendicular to Axis1 even when
        ''' Point3 is not at a right angle. Example: for P1 (0,0,0), P2 (1,0,0) and P3 (1,1,0),
        ''' Axis2 starts at (0.707,0.707,0), Axis3 becomes (0,0,1) and Axis2 becomes (0,1,0). The
        ''' axes then become the columns of T.
        ''' </summary>
        Private Function FindPlaneEquation() As Boolean
            Dim BB As Boolean
            Dim l1, l2 As Double
            Dim CPtol As Double = 0.000001
            Dim a() As Double
            ReDim a(3)
            Dim b() As Double
            ReDim b(3)
            BB = False
            Axis1(1) = Point2X - Point1X
            Axis1(2) = Point2Y - Point1Y
            Axis1(3) = Point2Z - Point1Z
            Axis2(1) = Point3X - Point1X
            Axis2(2) = Point3Y - Point1Y
            Axis2(3) = Point3Z - Point1Z
            l1 = Global.System.Math.Sqrt(Global.System.Math.Pow(Axis1(1), 2) + Global.System.Math.Pow(Axis1(2), 2) + Global.System.Math.Pow(Axis1(3), 2))
            l2 = Global.System.Math.Sqrt(Global.System.Math.Pow(Axis2(1), 2) + Global.System.Math.Pow(Axis2(2), 2) + Global.System.Math.Pow(Axis2(3), 2))
            If (l1 > 0) And (l2 > 0) Then
                Axis1(1) = Axis1(1) / l1
                Axis1(2) = Axis1(2) / l1
                Axis1(3) = Axis1(3) / l1
                Axis2(1) = Axis2(1) / l2
                Axis2(2) = Axis2(2) / l2
                Axis2(3) = Axis2(3) / l2
                BB = CrossProduct(Axis1, Axis2, Axis3, CPtol)
                If BB = True Then

                    BB = CrossProduct(Axis3, Axis1, Axis2, CPtol)
                    If BB = True Then


                        ReDim T(3, 3)
                        T(1, 1) = Axis1(1)
                        T(2, 1) = Axis1(2)
                        T(3, 1) = Axis1(3)
                        T(1, 2) = Axis2(1)
                        T(2, 2) = Axis2(2)
                        T(3, 2) = Axis2(3)
                        T(1, 3) = Axis3(1)
                        T(2, 3) = Axis3(2)
                        T(3, 3) = Axis3(3)
                    End If
                End If
            Else
                BB = False
            End If
            Return BB
        End Function
        Public Function CrossProduct(ByRef a() As Double, ByRef b() As Double, ByRef c() As Double, ByRef CPtol As Double) As Boolean
            Dim cpval As Boolean = False
            Dim Ln As Double = 0
            c(1) = a(2) * b(3) - a(3) * b(2)
            c(2) = a(3) * b(1) - a(1) * b(3)
            c(3) = a(1) * b(2) - a(2) * b(1)
            Ln = Global.System.Math.Sqrt(c(1) * c(1) + c(2) * c(2) + c(3) * c(3))
            ' A result shorter than CPtol (1e-6) means the inputs are parallel, so False is
            ' returned and c holds the unnormalised product. Otherwise c becomes a unit vector.
            If Ln < CPtol Then Return False
            c(1) = c(1) / Ln
            c(2) = c(2) / Ln
            c(3) = c(3) / Ln
            cpval = True
            Return cpval
        End Function

        Public Function FindIntersectionOfLineWithPlane(ByVal Px1 As Double, ByVal pY1 As Double, ByVal Pz1 As Double, ByVal Px2 As Double, ByVal Py2 As Double, ByVal Pz2 As Double, ByRef OutPx As Double, ByRef outPy As Double, ByRef outPz As Double) As Boolean
            'refer to http://mathworld.wolfram.com/line-PlaneIntersection.html
            'Finds the Point at which a line defined by two points(px1,py1,pz1) & (Px2,Py2,Pz2) Intersects the defined Working plane
            Dim a1, b1 As Double
            Dim t1 As Double
            'Find the intersection of a line that passes through two points and a plane
            a1 = ConstA * (Px1 - Px2) + ConstB * (pY1 - Py2) + ConstC * (Pz1 - Pz2)
            If a1 <> 0 Then
                b1 = ConstA * Px1 + ConstB * pY1 + ConstC * Pz1 + ConstD
                t1 = b1 / a1
                OutPx = Px1 + t1 * (Px2 - Px1)
                outPy = pY1 + t1 * (Py2 - pY1)
                outPz = Pz1 + t1 * (Pz2 - Pz1)
            Else
                Return False
            End If

            Return True

        End Function

    End Structure
End Namespace
