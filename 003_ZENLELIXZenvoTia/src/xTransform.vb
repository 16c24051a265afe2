''' ----------------------------------------------------------------------------
''' Class 	   : 	xTransform
''' ----------------------------------------------------------------------------
''' <summary>
''' The xTransform class is a static methods class 
''' and can not be instantiated.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
''' ----------------------------------------------------------------------------
Public Class xTransform

	''' <summary>
	''' Fills T with a 3x3 frame whose columns are the unit local x, y and z axes for the segment
	''' from i to j. T is an array reference, so the caller's array receives the result. It returns
	''' False and leaves T untouched when xMath.Vector fails or the segment is shorter than
	''' LengthTol.
	''' </summary>
	Public Shared Function FindTMatrix2(ByVal xi As Double, ByVal yi As Double, ByVal zi As Double, ByVal xj As Double, ByVal yj As Double, ByVal zj As Double, ByVal Angle As Double, ByVal T(,) As Double, ByVal LengthTol As Double) As Boolean
		' FindTmatrix returns True if successful
        ' It returns False if u or p is nearly vertical

        Dim Length As Double

        Dim Success As Boolean = False
        Dim x As Double()
        Dim y As Double() = New Double(2) {}
        Dim z As Double() = New Double(2) {}
		Dim u As Double() = New Double(2) {}
        x = New Double(2) {}

        ' Only the success flag and Length are used from this call; u is reused below as scratch
        ' for the global Z axis.
        If xMath.Vector(u, Length, xi, yi, zi, xj, yj, zj) = False Then
            Return Success
        End If

        If (Length < LengthTol) Then
            Return Success
        End If

        'Set the local x axis
        x(0) = (xj - xi) / Length
        x(1) = (yj - yi) / Length
        x(2) = (zj - zi) / Length

        Dim i As Integer
        ' If x lies within 1e-8 of a global axis, the y and z axes are fixed so that x, y and z
        ' form a right-handed set. For example, x = (0,0,1) gives y = (1,0,0) and z = (0,1,0), and
        ' x cross y equals z. This matters most for a vertical x, where crossing global Z with x
        ' would give a zero vector.
        If Math.Abs(x(0) - 1) < 0.00000001 Then
            y(0) = 0
            y(1) = 1
            y(2) = 0
            z(0) = 0
            z(1) = 0
            z(2) = 1
        ElseIf Math.Abs(x(0) + 1) < 0.00000001 Then
            y(0) = 0
            y(1) = -1
            y(2) = 0
            z(0) = 0
            z(1) = 0
            z(2) = 1
        ElseIf Math.Abs(x(1) - 1) < 0.00000001 Then
            y(0) = -1
            y(1) = 0
            y(2) = 0
            z(0) = 0
            z(1) = 0
            z(2) = 1
        ElseIf Math.Abs(x(1) + 1) < 0.00000001 Then
            y(0) = 1
            y(1) = 0
            y(2) = 0
            z(0) = 0
            z(1) = 0
            z(2) = 1
        ElseIf Math.Abs(x(2) - 1) < 0.00000001 Then
            y(0) = 1
            y(1) = 0
            y(2) = 0
            z(0) = 0
            z(1) = 1
            z(2) = 0
        ElseIf Math.Abs(x(2) + 1) < 0.00000001 Then
            y(0) = 1
            y(1) = 0
            y(2) = 0
            z(0) = 0
            z(1) = -1
            z(2) = 0
        Else
            ' In the general case y = Z cross x, so local y is horizontal, and z = x cross y. For
            ' example, x = (0.6,0.8,0) gives y = (-0.8,0.6,0) and z = (0,0,1).
            u(0) = 0
            u(1) = 0
            u(2) = 1
            xMath.CrossProduct(u, x, y, xMath.tol)
            xMath.CrossProduct(x, y, z, xMath.tol)
        End If
        ' With the axes stored as columns, T times a local vector gives the global vector
        ' (TransformCoordLtoG). T transposed gives the reverse (TransformCoordGtoL).
        For i = 0 To 2
            T(i, 0) = x(i)
            T(i, 1) = y(i)
            T(i, 2) = z(i)
        Next i
        Return True
    End Function
    ''' <summary>
    ''' T is created again as the identity, so any matrix the caller passed in is dropped. Rotations
    ''' are then applied about axis 3, then 2, then 1, and a zero angle skips its step. The order
    ''' matters, because rotations do not commute.
    ''' </summary>
    Public Shared Sub GridTransformation(ByVal a As Double, ByVal B As Double, ByVal C As Double, ByRef T As Double(,))

        T = New Double(2, 2) {}

        xMath.MatIdentity(T, 3)
        If a <> 0 Then
			xMath.RotateAboutAxis(T, a, 3)
        End If
        If B <> 0 Then
			xMath.RotateAboutAxis(T, B, 2)
        End If
        If C <> 0 Then
			xMath.RotateAboutAxis(T, C, 1)
        End If
    End Sub
    ''' <summary>
    ''' Replaces T with the transpose of TGL times T. The product goes into TM1 first and is then
    ''' copied back, so T is never read and written in the same multiply.
    ''' </summary>
    Public Shared Sub TransformT2(ByRef T As Double(,), ByVal TGL As Double(,))
		Dim TM0 As Double(,)
        Dim TM1 As Double(,)
        TM0 = New Double(2, 2) {}
        TM1 = New Double(2, 2) {}

        xMath.MatTrans(TM0, TGL, 3, 3)
        xMath.MatMul(TM0, T, TM1, 3, 3, 3)
        xMath.MatCopy(T, TM1, 3, 3)
    End Sub
    ''' <summary>
    ''' Each output is one column of T dotted with the input, which means multiplying by T
    ''' transposed. The inputs are copied first because xx, yy and zz are overwritten in place.
    ''' </summary>
    Public Shared Sub TransformCoordGtoL(ByRef xx As Double, ByRef yy As Double, ByRef zz As Double, ByVal T As Double(,))
        Dim x0 As Double
        Dim y0 As Double
        Dim z0 As Double

        x0 = xx
        y0 = yy
        z0 = zz
        xx = T(0, 0) * x0 + T(1, 0) * y0 + T(2, 0) * z0
        yy = T(0, 1) * x0 + T(1, 1) * y0 + T(2, 1) * z0
        zz = T(0, 2) * x0 + T(1, 2) * y0 + T(2, 2) * z0
    End Sub
    ''' <summary>
    ''' Multiplies by T itself, which undoes TransformCoordGtoL when T is orthonormal.
    ''' </summary>
    Public Shared Sub TransformCoordLtoG(ByRef xx As Double, ByRef yy As Double, ByRef zz As Double, ByVal T As Double(,))
        Dim x0 As Double
        Dim y0 As Double
        Dim z0 As Double

        x0 = xx
        y0 = yy
        z0 = zz
        xx = T(0, 0) * x0 + T(0, 1) * y0 + T(0, 2) * z0
        yy = T(1, 0) * x0 + T(1, 1) * y0 + T(1, 2) * z0
        zz = T(2, 0) * x0 + T(2, 1) * y0 + T(2, 2) * z0
    End Sub
    ''' <summary>
    ''' u holds six values: a translation triple and a rotation triple. Each triple is multiplied by
    ''' T transposed and written back into u. Any component below 1e-6 of its triple's largest
    ''' magnitude is set to zero. For example, (1, 2e-7, 0) becomes (1, 0, 0). An all-zero triple
    ''' skips this step, so there is no division by zero.
    ''' </summary>
    Public Shared Sub TransformGtoL(ByVal u As Double(), ByVal T As Double(,))
		Dim ue As Double() = New Double(2) {}
        Dim i As Integer
        Dim us As Double
        Dim rs As Double
        Dim re As Double() = New Double(2) {}
        i = 0
        Do
            ue(i) = u(0) * T(0, i) + u(1) * T(1, i) + u(2) * T(2, i)
            re(i) = u(3) * T(0, i) + u(4) * T(1, i) + u(5) * T(2, i)
            i += 1
        Loop While i <= 2
        '
        us = Math.Abs(ue(0))
        rs = Math.Abs(re(0))
        For i = 1 To 2
            If us < Math.Abs(ue(i)) Then
                us = Math.Abs(ue(i))
            End If
            If rs < Math.Abs(re(i)) Then
                rs = Math.Abs(re(i))
            End If
        Next i
        '
        For i = 0 To 2
            If us > 0 AndAlso Math.Abs(ue(i)) / us < 0.000001 Then ue(i) = 0
            If rs > 0 AndAlso Math.Abs(re(i)) / rs < 0.000001 Then re(i) = 0
        Next i
        '
        For i = 0 To 2
            u(i) = ue(i)
            u(i + 3) = re(i)
        Next i
    End Sub

    ''' <summary>
    ''' Works the same as TransformGtoL, but multiplies the force and moment triples of F by T
    ''' itself, local to global.
    ''' </summary>
    Public Shared Sub TransformLtoG(ByVal F As Double(), ByVal T As Double(,))

		Dim fe As Double() = New Double(2) {}

        Dim i As Integer
        Dim fs As Double
        Dim rs As Double
        Dim re As Double() = New Double(2) {}

        i = 0
        Do
            fe(i) = F(0) * T(i, 0) + F(1) * T(i, 1) + F(2) * T(i, 2)
            re(i) = F(3) * T(i, 0) + F(4) * T(i, 1) + F(5) * T(i, 2)
            i += 1
        Loop While i <= 2


        '*** normalize each force and moment by its largest component
        fs = Math.Abs(fe(0))
        rs = Math.Abs(re(0))
        For i = 1 To 2
            If fs < Math.Abs(fe(i)) Then
                fs = Math.Abs(fe(i))
            End If
            If rs < Math.Abs(re(i)) Then
                rs = Math.Abs(re(i))
            End If
        Next i
        For i = 0 To 2
            If fs > 0 AndAlso Math.Abs(fe(i)) / fs < 0.000001 Then fe(i) = 0
            If rs > 0 AndAlso Math.Abs(re(i)) / rs < 0.000001 Then re(i) = 0
        Next i

        i = 0
        Do
            F(i) = fe(i)
            F(i + 3) = re(i)
            i += 1
        Loop While i <= 2
    End Sub
    ''' <summary>
    ''' Forces are copied unchanged. Each moment becomes M + F cross d, with d = (dX, dY, dz). For
    ''' example, F = (0,0,10) with d = (2,0,0) adds 20 to the moment about y.
    ''' </summary>
    Public Shared Sub TransformLoads(ByVal f1 As Double(), ByVal F2 As Double(), ByVal dX As Double, ByVal dY As Double, ByVal dz As Double)

        F2(0) = f1(0)
        F2(1) = f1(1)
        F2(2) = f1(2)
        F2(3) = f1(3) + f1(1) * dz - f1(2) * dY
        F2(4) = f1(4) + f1(2) * dX - f1(0) * dz
        F2(5) = f1(5) + f1(0) * dY - f1(1) * dX
    End Sub
    ''' <summary>
    ''' Global to local with no translation; the same as TransformCoordGtoL, but the outputs are
    ''' separate.
    ''' </summary>
    Public Shared Sub TransformPoint(ByVal x As Double, ByVal Y As Double, ByVal z As Double, ByRef xt As Double, ByRef yt As Double, ByRef zt As Double, ByVal T As Double(,))
        xt = T(0, 0) * x + T(1, 0) * Y + T(2, 0) * z
        yt = T(0, 1) * x + T(1, 1) * Y + T(2, 1) * z
        zt = T(0, 2) * x + T(1, 2) * Y + T(2, 2) * z
    End Sub
    ''' <summary>
    ''' Subtracts the local origin (Ux, Uy, UZ) first, then multiplies by T transposed.
    ''' </summary>
    Public Shared Sub TransformPointGlobaltoLocal(ByVal Ux As Double, ByVal Uy As Double, ByVal UZ As Double, ByVal T As Double(,), ByVal gx As Double, ByVal gy As Double, ByVal gz As Double, ByRef x As Double, ByRef Y As Double, ByRef z As Double)

        Dim xT As Double
        Dim YT As Double
        Dim zt As Double

        xT = gx - Ux
        YT = gy - Uy
        zt = gz - UZ

        x = T(0, 0) * xT + T(1, 0) * YT + T(2, 0) * zt
        Y = T(0, 1) * xT + T(1, 1) * YT + T(2, 1) * zt
        z = T(0, 2) * xT + T(1, 2) * YT + T(2, 2) * zt
    End Sub
    ''' <summary>
    ''' The inverse of TransformPointGlobaltoLocal: it multiplies by T and then adds the origin
    ''' back.
    ''' </summary>
    Public Shared Sub TransformPointLocaltoGlobal(ByVal Ux As Double, ByVal Uy As Double, ByVal UZ As Double, ByVal T As Double(,), ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByRef gx As Double, ByRef gy As Double, ByRef gz As Double)

        Dim gxT As Double
        Dim gyT As Double
        Dim gzT As Double

        gxT = Ux + T(0, 0) * x + T(0, 1) * y + T(0, 2) * Z
        gyT = Uy + T(1, 0) * x + T(1, 1) * y + T(1, 2) * Z
        gzT = UZ + T(2, 0) * x + T(2, 1) * y + T(2, 2) * Z

        gx = gxT
        gy = gyT
        gz = gzT
    End Sub
    ''' <summary>
    ''' Replaces the first three entries of V with T times V, using VT as a buffer so no input is
    ''' overwritten while it is still needed.
    ''' </summary>
    Public Shared Sub TransformV(ByVal V As Double(), ByVal T As Double(,))
		Dim VT As Double() = New Double(2) {}
        Dim i As Integer = 0
        Do
            VT(i) = V(0) * T(i, 0) + V(1) * T(i, 1) + V(2) * T(i, 2)
            i += 1
        Loop While i <= 2

        i = 0
        Do
            V(i) = VT(i)
            i += 1
        Loop While i <= 2
    End Sub

    ''' <summary>
    ''' Ang is in degrees. The point is shifted so (X0, Y0) is the origin, then rotated by -Ang. For
    ''' example, with Ang = 90, the point (X0+1, Y0) maps to about (0, -1).
    ''' </summary>
    Public Shared Sub TwoDJointTransform(ByVal X0 As Double, ByVal Y0 As Double, ByVal Ang As Double, ByVal xold As Double, ByVal yold As Double, ByRef xnew As Double, ByRef ynew As Double)
        ' Transform from G to L
        Dim Theta As Double
        Dim Cx As Double
        Dim Sx As Double
        Dim XX As Double
        Dim YY As Double

        Theta = Ang * Math.PI / 180
        Cx = Math.Cos(Theta)
        Sx = Math.Sin(Theta)
        XX = xold - X0
        YY = yold - Y0
        xnew = XX * Cx + YY * Sx
        ynew = -XX * Sx + YY * Cx
    End Sub
    ''' <summary>
    ''' The inverse of TwoDJointTransform: it rotates by +Ang and then shifts by (X0, Y0). For
    ''' example, (0, -1) with Ang = 90 returns to (X0+1, Y0).
    ''' </summary>
    Public Shared Sub TwoDJointTransformLtoG(ByVal X0 As Double, ByVal Y0 As Double, ByVal ang As Double, ByVal xold As Double, ByVal yold As Double, ByRef xnew As Double, ByRef ynew As Double)
        Dim theta As Double
        Dim cx As Double
        Dim sx As Double
        Dim XX As Double
        Dim YY As Double
        Dim xT As Double
        Dim YT As Double

        theta = ang * Math.PI / 180
        cx = Math.Cos(theta)
        sx = Math.Sin(theta)
        xT = xold * cx - yold * sx
        YT = xold * sx + yold * cx
        XX = xT
        YY = YT
        xnew = XX + X0
        ynew = YY + Y0
    End Sub
End Class
