' Holds the state and geometry helpers shared by shapes: material, position, a 2D screen extent, a
' 3D extent, three reference points and a local coordinate frame. Derived shapes supply
' CalculateLimits and Intersect. They use the extent helpers to grow Limits and RealLimits one
' point at a time, and InsideLimits tests a screen point against Limits. The no-argument
' FindPlaneEquation must run first to build matrix T from pt1, pt2 and pt3, and the transform
' methods then use T to move points between global coordinates and that frame. Arrays in these
' helpers are indexed from 1, so index 0 is unused.
Imports System.Math

Namespace RayTracer


Public MustInherit Class BaseShape
    Implements IShape

    Private m_position As Vector = New Vector(0, 0, 0)
    Private m_material As IMaterial
    ''' <summary>
    ''' Two-dimensional extent checked by InsideLimits and grown by CheckLimitsForOnePoint; only its
    ''' x and y bounds are read here.
    ''' </summary>
    Private m_Limits As Extent
    ''' <summary>
    ''' Three-dimensional extent grown by CheckRealLimitsForOnePoint; Scene tests it against rays to
    ''' drop PlaneQuad shapes a ray cannot reach.
    ''' </summary>
    Private m_RealLimits As Extent
    Private m_MaterialTexture As IMaterial

    ''' <summary>
    ''' The three points that define the shape's plane and local frame; pt1 is also the origin used
    ''' by TransformLocalToGlobalCoordinates and TransformGlobalToLocalCoordinates.
    ''' </summary>
    Public pt1 As Vector
    Public pt2 As Vector
    Public pt3 As Vector

    Public MustOverride Function CalculateLimits(ByVal Camera As Camera3, ByVal viewportW As Double, ByVal viewportH As Double, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal ZoomFactor As Double) As Boolean Implements IShape.CalculateLimits
    Public MustOverride Function Intersect(ByVal ray As Ray) As IntersectInfo Implements IShape.Intersect


    Public Property Material() As IMaterial Implements IShape.Material
        Get
            Return m_material
        End Get
        Set(ByVal value As IMaterial)
            m_material = value
        End Set
    End Property

    Public Property MaterialTexture() As IMaterial Implements IShape.MaterialTexture
        Get
            Return m_MaterialTexture
        End Get
        Set(ByVal value As IMaterial)
            m_MaterialTexture = value
        End Set
    End Property


    Public Property Position() As Vector Implements IShape.Position
        Get
            Return m_position
        End Get
        Set(ByVal value As Vector)
            m_position = value
        End Set
    End Property
    Public Property Limits() As Extent Implements IShape.Limits
        Get
            Return m_Limits
        End Get
        Set(ByVal value As Extent)
            m_Limits = value
        End Set
    End Property

    Public Property RealLimits() As Extent Implements IShape.RealLimits
        Get
            Return m_RealLimits
        End Get
        Set(ByVal value As Extent)
            m_RealLimits = value
        End Set
    End Property

    Public Sub New()
        ' Gives every shape a default solid material, so Material is set even if the caller never
        ' assigns one.
        Material = New SolidMaterial(New Color(1, 0, 1), 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Bounds are inclusive, so with Limits x from 10 to 20, an inX of exactly 20 still counts as
    ''' inside.
    ''' </summary>
    Public Function InsideLimits(ByVal inX As Double, ByVal inY As Double) As Boolean Implements IShape.InsideLimits

        If inX < Limits.xmin Then Return False
        If inX > Limits.xmax Then Return False
        If inY < Limits.ymin Then Return False
        If inY > Limits.ymax Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Widens Limits just enough to contain the point; the extent only grows, so Limits must
    ''' already be assigned and seeded before the first call.
    ''' </summary>
    Public Sub CheckLimitsForOnePoint(ByVal Pt1 As Vector)
        If Pt1.x < Limits.xmin Then Limits.xmin = Pt1.x
        If Pt1.x > Limits.xmax Then Limits.xmax = Pt1.x
        If Pt1.y < Limits.ymin Then Limits.ymin = Pt1.y
        If Pt1.y > Limits.ymax Then Limits.ymax = Pt1.y
    End Sub

    ''' <summary>
    ''' Same as CheckLimitsForOnePoint but for all three axes of RealLimits.
    ''' </summary>
    Public Sub CheckRealLimitsForOnePoint(ByVal Pt1 As Vector)
        If Pt1.x < RealLimits.xmin Then RealLimits.xmin = Pt1.x
        If Pt1.x > RealLimits.xmax Then RealLimits.xmax = Pt1.x
        If Pt1.y < RealLimits.ymin Then RealLimits.ymin = Pt1.y
        If Pt1.y > RealLimits.ymax Then RealLimits.ymax = Pt1.y
        If Pt1.z < RealLimits.zmin Then RealLimits.zmin = Pt1.z
        If Pt1.z > RealLimits.zmax Then RealLimits.zmax = Pt1.z
    End Sub
    ''' <summary>
    ''' Converts NumPoints local points to global ones using Position as the frame origin, which
    ''' differs from TransformLocalToGlobalCoordinates, which uses pt1; T must already be built by
    ''' FindPlaneEquation.
    ''' </summary>
    Friend Function GetLocalToGlobal(ByVal NumPoints As Integer, _
      ByVal inXl() As Double, ByVal inYl() As Double, ByVal InZl() As Double, ByRef outXg() As Double, ByRef outYg() As Double, ByRef outZg() As Double) As Boolean

        ' ReDim replaces the caller's arrays with new ones of NumPoints + 1 elements, so that
        ' indices 1 to NumPoints match the input arrays.
        ReDim outXg(NumPoints)
        ReDim outYg(NumPoints)
        ReDim outZg(NumPoints)

        For i As Integer = 1 To NumPoints
            TransformPointLocaltoGlobal(Position.x, Position.y, Position.z, _
            T, inXl(i), inYl(i), InZl(i), _
            outXg(i), outYg(i), outZg(i))
        Next i


        Return True
    End Function
    ''' <summary>
    ''' Inverse of GetLocalToGlobal, also using Position as the origin; input arrays must hold
    ''' indices 1 to NumPoints.
    ''' </summary>
    Friend Function GetGlobalToLocal(ByVal NumPoints As Integer, _
       ByVal inXg() As Double, ByVal inYg() As Double, ByVal InZg() As Double, ByRef outXl() As Double, ByRef outYl() As Double, ByRef outZl() As Double) As Boolean

        ReDim outXl(NumPoints)
        ReDim outYl(NumPoints)
        ReDim outZl(NumPoints)

        For i As Integer = 1 To NumPoints
            TransformPointGlobaltoLocal(Position.x, Position.y, Position.z, _
            T, inXg(i), inYg(i), InZg(i), _
            outXl(i), outYl(i), outZl(i))
        Next i


        Return True
    End Function

    ''' <summary>
    ''' Builds an orthonormal frame from pt1, pt2 and pt3. Local x points from pt1 toward pt2, local
    ''' z is the unit normal of the plane, and local y lies in the plane at right angles to x.
    ''' Returns False when pt2 or pt3 coincides with pt1 or the points are collinear; T is then left
    ''' unchanged.
    ''' </summary>
    Friend Function FindPlaneEquation() As Boolean

        Dim OK As Boolean
        Dim vctr1(), vctr2(), ncap() As Double
        Dim mg1, mg2 As Double
        Dim m(3), n(3) As Double

        OK = False

        ReDim vctr1(3)
        ReDim vctr2(3)
        ReDim ncap(3)

        'vcrt1
        vctr1(1) = pt2.x - pt1.x
        vctr1(2) = pt2.y - pt1.y
        vctr1(3) = pt2.z - pt1.z

        vctr2(1) = pt3.x - pt1.x
        vctr2(2) = pt3.y - pt1.y
        vctr2(3) = pt3.z - pt1.z

        ' Vector lengths; a zero length means two points coincide and no direction can be formed.
        mg1 = Sqrt(vctr1(1) ^ 2 + vctr1(2) ^ 2 + vctr1(3) ^ 2)
        mg2 = Sqrt(vctr2(1) ^ 2 + vctr2(2) ^ 2 + vctr2(3) ^ 2)

        If mg1 > 0 And mg2 > 0 Then

            'normalize the vectors
            vctr1(1) = vctr1(1) / mg1
            vctr1(2) = vctr1(2) / mg1
            vctr1(3) = vctr1(3) / mg1

            vctr2(1) = vctr2(1) / mg2
            vctr2(2) = vctr2(2) / mg2
            vctr2(3) = vctr2(3) / mg2
            ' ncap becomes the unit normal of the plane; CrossProduct fails when the edges are
            ' parallel.
            OK = CrossProduct(vctr1, vctr2, ncap, tol)

            If OK = True Then

                ' Overwrites vctr2 with normal × x, which replaces the second edge by an in-plane
                ' direction exactly at right angles to x. Example: pt1 (0,0,0), pt2 (2,0,0), pt3
                ' (1,1,0) give x (1,0,0), edge (0.707,0.707,0), normal (0,0,1) and new y (0,1,0).
                OK = CrossProduct(ncap, vctr1, vctr2, tol)

                If OK = True Then

                    '3d transformation matrix for this solid 
                    '(local to global coordinate transformation matrix)
                    '--------------------------------------------------
                    '     3d coordinate transformation matrix "T"
                    '    |Xg|         |Xl|
                    '    |Yg|  =  T * |Yl|
                    '    |Zg|         |Zl|
                    '        Xg = T11(xl) + T12(yl) + T13(zl)
                    '        Yg = T21(xl) + T22(yl) + T23(zl)
                    '        Zg = T31(xl) + T32(yl) + T33(zl)

                    ReDim T(3, 3)

                    ' row vector 1  local x converted to global
                    T(1, 1) = vctr1(1)
                    T(2, 1) = vctr1(2)
                    T(3, 1) = vctr1(3)
                    ' row vector 2  local y converted to global
                    T(1, 2) = vctr2(1)
                    T(2, 2) = vctr2(2)
                    T(3, 2) = vctr2(3)
                    ' row vector 3
                    T(1, 3) = ncap(1)
                    T(2, 3) = ncap(2)
                    T(3, 3) = ncap(3)
                End If
            End If
        Else : OK = False
        End If

        Return OK

    End Function

    ''' <summary>
    ''' Maps a point from the frame built by FindPlaneEquation to global coordinates, with pt1 as
    ''' origin; always returns True.
    ''' </summary>
    Friend Function TransformLocalToGlobalCoordinates(ByVal Xl As Double, ByVal Yl As Double, ByVal Zl As Double, _
                                            ByRef Xg As Double, ByRef Yg As Double, ByRef Zg As Double) As Boolean

        TransformPointLocaltoGlobal(pt1.x, pt1.y, pt1.z, _
                        T, Xl, Yl, Zl, _
                        Xg, Yg, Zg)

        Return True
    End Function

    ''' <summary>
    ''' Maps a global point into the frame whose origin is pt1; always returns True.
    ''' </summary>
    Friend Function TransformGlobalToLocalCoordinates(ByVal Xg As Double, ByVal Yg As Double, ByVal Zg As Double, _
                                                     ByRef Xl As Double, ByRef Yl As Double, ByRef Zl As Double) As Boolean

        TransformPointGlobaltoLocal(pt1.x, pt1.y, pt1.z, _
                        T, Xg, Yg, Zg, _
                        Xl, Yl, Zl)

        Return True
    End Function

    ''' <summary>
    ''' Multiplies by the transpose of T, which equals its inverse because FindPlaneEquation builds
    ''' orthonormal columns. For example, with the frame from (0,0,0), (2,0,0), (1,1,0), the global
    ''' point (3,4,5) maps to (3,4,5), and pt1 + x maps to (1,0,0).
    ''' </summary>
    Friend Sub TransformPointGlobaltoLocal(ByRef UX As Double, ByRef UY As Double, ByRef UZ As Double, _
                                           ByRef T(,) As Double, _
                                           ByRef gx As Double, ByRef gy As Double, ByRef gz As Double, _
                                           ByRef x As Double, ByRef y As Double, ByRef z As Double)
        'This subroutine returns the coordinates of point (gx,gy,gz) in local coordinate system
        'UX,UY,UZ are global coordinates of the origin of local cordinates.
        'T is local_to_global coordinate transformation matrix computed from matrix "a" 

        Dim x1, y1, z1 As Double

        x1 = gx - UX
        y1 = gy - UY
        z1 = gz - UZ

        x = T(1, 1) * x1 + T(2, 1) * y1 + T(3, 1) * z1
        y = T(1, 2) * x1 + T(2, 2) * y1 + T(3, 2) * z1
        z = T(1, 3) * x1 + T(2, 3) * y1 + T(3, 3) * z1

    End Sub

    ''' <summary>
    ''' Applies T then adds the origin, the exact reverse of TransformPointGlobaltoLocal.
    ''' </summary>
    Friend Sub TransformPointLocaltoGlobal(ByRef UX As Double, ByRef UY As Double, ByRef UZ As Double, _
                                            ByRef T(,) As Double, _
                                            ByRef x As Double, ByRef y As Double, ByRef z As Double, _
                                            ByRef gx As Double, ByRef gy As Double, ByRef gz As Double)
        'This subroutine returns the coordinates of point (x,y,z) in global coordinate system
        'UX,UY,UZ are global coordinates of the origin of local cordinates.
        'T is local_to_global coordinate transformation matrix computed from matrix "a" 

        Dim gx1, gy1, gz1 As Double

        ' Results go to temporaries first because all parameters are ByRef, so a caller passing
        ' the same variables as input and output still gets every axis computed from the original
        ' x, y, z.
        gx1 = UX + T(1, 1) * x + T(1, 2) * y + T(1, 3) * z
        gy1 = UY + T(2, 1) * x + T(2, 2) * y + T(2, 3) * z
        gz1 = UZ + T(3, 1) * x + T(3, 2) * y + T(3, 3) * z

        gx = gx1
        gy = gy1
        gz = gz1

    End Sub

    ''' <summary>
    ''' Local-to-global matrix shared by all transform helpers; it is Nothing until
    ''' FindPlaneEquation succeeds.
    ''' </summary>
    Public T(,) As Double
    ''' <summary>
    ''' Smallest cross-product length treated as a real direction by FindPlaneEquation.
    ''' </summary>
    Public Const tol As Double = 1.0E-09
    ''' <summary>
    ''' Puts a × b into c, normalized to unit length. When the length is below CPtol, c keeps the
    ''' raw, unscaled product and False is returned. All three arrays must have indices 1 to 3.
    ''' </summary>
    Public Function CrossProduct(ByRef a() As Double, ByRef B() As Double, ByRef c() As Double, ByRef CPtol As Double) As Boolean

        CrossProduct = False
        c(1) = a(2) * B(3) - a(3) * B(2)
        c(2) = a(3) * B(1) - a(1) * B(3)
        c(3) = a(1) * B(2) - a(2) * B(1)
        Dim mg As Double
        mg = Math.Sqrt(c(1) * c(1) + c(2) * c(2) + c(3) * c(3))
        If mg < CPtol Then
            ' no action
        Else
            ' normalize the outputs (1,2 are off plane 3 is normal)
            c(1) = c(1) / mg
            c(2) = c(2) / mg
            c(3) = c(3) / mg
            CrossProduct = True
        End If

    End Function

    ''' <summary>
    ''' Gives the coefficients of the plane A x + B y + C z + D = 0 through three points. For
    ''' (0,0,0), (1,0,0), (0,1,0) it yields A 0, B 0, C 1, D 0, which is the plane z = 0. Collinear
    ''' points give all zero coefficients, but it still returns True.
    ''' </summary>
    Public Function FindPlaneEquation(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
                        ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, _
                        ByVal x3 As Double, ByVal y3 As Double, ByVal Z3 As Double, _
                        ByRef conA As Double, _
                        ByRef conB As Double, _
                        ByRef conC As Double, _
                        ByRef conD As Double) As Boolean

        'This function finds the equation of a plan given three points
        conA = y1 * (z2 - Z3) + y2 * (Z3 - z1) + y3 * (z1 - z2)
        conB = z1 * (x2 - x3) + z2 * (x3 - x1) + Z3 * (x1 - x2)
        conC = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)
        conD = -x1 * (y2 * Z3 - y3 * z2) - x2 * (y3 * z1 - y1 * Z3) - x3 * (y1 * z2 - y2 * z1)

        Return True


    End Function
    Public Scene As Scene
End Class

End Namespace
