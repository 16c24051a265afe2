Option Strict Off
Option Explicit On

''' <summary>
''' 3D point with its model position and its projected position (Model * view matrix). Matrices are
''' applied to row vectors, as sMatrix holds them: p' = p * M.
''' </summary>
Public Structure sGMPoint
    ''' <summary>
    ''' Model is the geometry that edits change; Proj is derived from it by ProjectByMatrix or
    ''' CopyModelToProj and is what projected drawing and picking read.
    ''' </summary>
    Public Model As sPoint3D
    Public Proj As sPoint3D
    Public Tag As String

    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double, Optional ByVal inTag As String = "")
        Model = New sPoint3D(inX, inY, inZ)
        ' Proj starts equal to Model, so a point not yet projected draws at its model position.
        Proj = Model
        Tag = inTag
    End Sub

    ''' <summary>
    ''' {0, X, Y, Z}: index 0 is skipped.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        ' Tag is left unset by this overload and the sPoint3D one.
        Model = New sPoint3D(inVars)
        Proj = Model
    End Sub

    Public Sub New(ByVal inPt As sPoint3D)
        Model = inPt
        Proj = inPt
    End Sub

    ''' <summary>
    ''' X, Y and Z are those of the model position.
    ''' </summary>
    Public Property X() As Double
        Get
            ' Setting X, Y or Z leaves Proj unchanged until the point is projected again.
            Return Model.X
        End Get
        Set(ByVal value As Double)
            Model.X = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return Model.Y
        End Get
        Set(ByVal value As Double)
            Model.Y = value
        End Set
    End Property

    Public Property Z() As Double
        Get
            Return Model.Z
        End Get
        Set(ByVal value As Double)
            Model.Z = value
        End Set
    End Property

    Public Function CheckOnPoint(ByVal inPt As sGMPoint, Optional ByVal inTol As Double = -1) As Boolean
        ' A negative inTol selects the shared merge tolerance; the test is inclusive, so inTol 0
        ' matches only identical positions.
        If inTol < 0 Then inTol = cApp.Tol.PointMerge
        Return Model.DistanceFromPoint(inPt.Model) <= inTol
    End Function

    Public Function Duplicate() As sGMPoint
        Return Me
    End Function

    Public Function GetPoint(ByVal inCoord As CoordinateTypes) As sPoint3D
        If inCoord = CoordinateTypes.Model Then Return Model
        Return Proj
    End Function

    Public Shared Function Transform(ByVal inPt As sPoint3D, ByVal inMat As sMatrix) As sPoint3D
        With inMat.MatDx
            ' Row vector (X, Y, Z, 1) times the matrix: the fourth row adds the translation and
            ' the fourth column is not read, so there is no perspective divide; e.g. identity with
            ' M41 = 10 takes (1, 2, 3) to (11, 2, 3).
            Return New sPoint3D(inPt.X * .M11 + inPt.Y * .M21 + inPt.Z * .M31 + .M41,
                                inPt.X * .M12 + inPt.Y * .M22 + inPt.Z * .M32 + .M42,
                                inPt.X * .M13 + inPt.Y * .M23 + inPt.Z * .M33 + .M43)
        End With
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Model.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        ' Scaling is about the origin, e.g. (2, 3, 4) scaled by (2, 2, 1) gives (4, 6, 4).
        Model = New sPoint3D(Model.X * inSx, Model.Y * inSy, Model.Z * inSz)
    End Sub

    ''' <summary>
    ''' inCX, inCY: cosine and sine, as sPoint3D.RotateAboutZ.
    ''' </summary>
    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        Model.RotateAboutZ(inCX, inCY)
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        ' This changes Model only; Proj is stale until ProjectByMatrix or CopyModelToProj runs.
        Model = Transform(Model, inMat)
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        ' Proj is rebuilt from Model on each call, so repeating it with the same matrix does not
        ' compound.
        Proj = Transform(Model, inMat)
    End Sub

    Public Sub CopyModelToProj()
        Proj = Model
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        Dim p As sPoint3D = GetPoint(inCoord)
        ' The bound only grows through Min and Max, so the caller seeds it; a bound starting at
        ' zero would always take in the origin.
        inBound.MinX = Math.Min(inBound.MinX, p.X) : inBound.MaxX = Math.Max(inBound.MaxX, p.X)
        inBound.MinY = Math.Min(inBound.MinY, p.Y) : inBound.MaxY = Math.Max(inBound.MaxY, p.Y)
        inBound.MinZ = Math.Min(inBound.MinZ, p.Z) : inBound.MaxZ = Math.Max(inBound.MaxZ, p.Z)
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        ' Only X and Y are used, and the default here is the projected position, unlike
        ' UpdateBounds3D.
        Dim p As sPoint3D = GetPoint(inCoord)
        inBound.MinX = Math.Min(inBound.MinX, p.X) : inBound.MaxX = Math.Max(inBound.MaxX, p.X)
        inBound.MinY = Math.Min(inBound.MinY, p.Y) : inBound.MaxY = Math.Max(inBound.MaxY, p.Y)
    End Sub
End Structure
