' Generates quad surface meshes for plates, pipes, tubes, bends, discs and junctions through a
' short chain of steps. GenerateRegularInterval gives evenly spaced fractions, and the path
' functions place points at those fractions along lines, arcs or a cylinder cut.
' GenPointsInRegionFromBoundary fills the area inside four such paths by Coons interpolation, and
' GenerateMeshFromPointArray turns the resulting grid into four-point areas. The composite meshers
' build several such patches and place them with Move, TransformByMatrix, RotateAboutZ and
' AddAreas on sGMAreas collections. Arrays are used from index 1 with slot 0 left empty, and
' angles are passed in degrees.
Imports System.Math

Partial Module mMeshing

#Region " Extrude Generators "

    ''' <summary>
    ''' Sweeps a cross-section profile along a polyline and returns the quad bands between
    ''' successive placed copies of it. Each copy is the profile turned from global Z onto a
    ''' direction by TransformPointsFromGlobalZToLine and then moved to a path point. The first copy
    ''' uses inPath.StartVect at the first path point, each interior copy uses the direction of the
    ''' segment starting there, and the last uses inPath.EndVect at the final path point. Profile
    ''' points k and k+1 on two neighbouring sections form one quad, giving NDivs-1 quads per band.
    ''' </summary>
    Public Function ExtrudePointPathToAreas(inPts() As sGMPoint, inPath As sGMCLPath, Optional inDispTag As String = "") As sGMArea()

        Dim NDivs As Integer = inPts.GetUpperBound(0)
        Dim Lins() As sGMLine
        Dim i, j, k, NSegs As Integer
        Dim Lin1 As sGMLine
        Dim Pts1, Pts2 As sGMPoints

        NSegs = inPath.CLPoints.GetUpperBound(0)

        ' The upper bound is sized from the path point count, which leaves room for one band more
        ' than is built. With 4 path points and a 5-point profile it reserves up to slot 16 and
        ' fills 12; the ReDim Preserve at the end trims the rest.
        j = (NDivs - 1) * NSegs
        Dim sGMAreas(j) As sGMArea

        j = 0

        ' There is one line per pair of consecutive path points, stored at 1..NSegs-1; slot 0
        ' stays unused.
        ReDim Lins(NSegs - 1)

        For i = 1 To NSegs - 1
            Lins(i) = New sGMLine(inPath.CLPoints(i).Point, inPath.CLPoints(i + 1).Point)
        Next

        ' From here on NSegs counts segments rather than path points, so Lins(NSegs) is the last
        ' segment.
        NSegs -= 1

        ' The first section is oriented by a line built from the first path point and
        ' inPath.StartVect, not by Lins(1) itself, and is then moved to that point.
        Lin1 = New sGMLine(Lins(1).Pt1, inPath.StartVect)

        ' Each section starts from its own clone of inPts, because
        ' TransformPointsFromGlobalZToLine passes the array it receives straight into the
        ' sGMPoints it transforms.
        Pts1.Points = inPts.Clone

        Pts1.Points = TransformPointsFromGlobalZToLine(Lin1, Pts1.Points)

        Pts1.Move(Lins(1).Pt1.Model.X, Lins(1).Pt1.Model.Y, Lins(1).Pt1.Model.Z)

        ' Sections for segments 2..NSegs sit at each segment's start point and follow its
        ' direction. Each pass joins the previous section (Pts1) to the new one (Pts2).
        For i = 2 To NSegs

            Pts2.Points = inPts.Clone

            Pts2.Points = inPts.Clone
            Pts2.Points = TransformPointsFromGlobalZToLine(Lins(i), Pts2.Points)
            Pts2.Move(Lins(i).Pt1.Model.X, Lins(i).Pt1.Model.Y, Lins(i).Pt1.Model.Z)

            For k = 1 To NDivs - 1
                j += 1
                sGMAreas(j) = New sGMArea(Pts1.Points(k), Pts1.Points(k + 1), Pts2.Points(k), Pts2.Points(k + 1), inDispTag, True)
            Next

            ' The new section becomes the previous one for the next band; the clone gives Pts1 its
            ' own copy of these points.
            Pts1.Points = Pts2.Points.Clone

        Next

        ' The closing section sits at the end of the last segment, is oriented by inPath.EndVect,
        ' and adds the final band.
        Lin1 = New sGMLine(Lins(NSegs).Pt2, inPath.EndVect)

        Pts2.Points = inPts.Clone
        Pts2.Points = TransformPointsFromGlobalZToLine(Lin1, Pts2.Points)
        Pts2.Move(Lins(NSegs).Pt2.Model.X, Lins(NSegs).Pt2.Model.Y, Lins(NSegs).Pt2.Model.Z)

        For k = 1 To NDivs - 1
            j += 1
            sGMAreas(j) = New sGMArea(Pts1.Points(k), Pts1.Points(k + 1), Pts2.Points(k), Pts2.Points(k + 1), inDispTag, True)
        Next

        ' Cuts the array down to the filled slots; slot 0 stays empty, so the areas run from 1 to
        ' j.
        ReDim Preserve sGMAreas(j)

        ExtrudePointPathToAreas = sGMAreas

    End Function

    ''' <summary>
    ''' Revolves a segment about the global Z axis between two angles in degrees and returns the
    ''' swept quads. Each end becomes a circular arc at its own distance from the Z axis and at its
    ''' own Z. Both arcs start at inStartAng whatever the end points' own XY angle, so only the
    ''' radius and height of each end carry over.
    ''' </summary>
    Public Function ExtrudeLineToQuadsInPolarZ(inLin As sGMLine, inStartAng As Double, inEndAng As Double, inDTheta As Double,
                                               inDispTag As String, Optional isWindingPositive As Boolean = True) As sGMArea()

        Dim ndivs As Long
        Dim i As Long

        ' Int truncates only the angular range, before the division, and assigning the result to a
        ' Long rounds the quotient. For 0 to 90 with a step of 10 this gives 9 divisions, which
        ' means 10 points per arc and 9 quads.
        ndivs = Int(inEndAng - inStartAng) / inDTheta

        Dim pts1() As sGMPoint
        Dim pts2() As sGMPoint

        pts1 = GenPathCircleArcXY(Sqrt(inLin.Pt1.Model.X ^ 2 + inLin.Pt1.Model.Y ^ 2), inStartAng, inEndAng, ndivs)

        ' GenPathCircleArcXY leaves Z unset, so the heights are written here over indices
        ' 1..ndivs+1.
        For i = 1 To UBound(pts1)
            pts1(i).Model.Z = inLin.Pt1.Model.Z
        Next

        pts2 = GenPathCircleArcXY(Sqrt(inLin.Pt2.Model.X ^ 2 + inLin.Pt2.Model.Y ^ 2), inStartAng, inEndAng, ndivs)

        For i = 1 To UBound(pts2)
            pts2(i).Model.Z = inLin.Pt2.Model.Z
        Next

        ExtrudeLineToQuadsInPolarZ = MakeQuadsFromTwoPaths(pts1, pts2, inDispTag, isWindingPositive)

    End Function

    ''' <summary>
    ''' Joins two 1-based paths into a strip of quads, using points i and i+1 on the first path and
    ''' the same indices on the second. The upper bound of inPath1 fixes the count, so inPath2 needs
    ''' at least as many points; n points give n-1 quads in slots 1..n-1. The winding flag only
    ''' reverses the corner order, which flips the orientation of every quad.
    ''' </summary>
    Public Function MakeQuadsFromTwoPaths(inPath1() As sGMPoint, inPath2() As sGMPoint,
                                            inDispTag As String, Optional isWindingPositive As Boolean = True) As sGMArea()

        Dim ndivs, NPtPerQuad, i As Long

        ndivs = UBound(inPath1)

        Dim sGMAreas(ndivs - 1) As sGMArea

        NPtPerQuad = 4

        If isWindingPositive Then

            For i = 1 To ndivs - 1

                sGMAreas(i) = New sGMArea(NPtPerQuad)
                With sGMAreas(i)
                    .Points(1) = inPath1(i)
                    .Points(2) = inPath1(i + 1)
                    .Points(3) = inPath2(i + 1)
                    .Points(4) = inPath2(i)
                    .DispTag = inDispTag
                End With


            Next

        Else

            ' Uses the same four corners as above, listed in the opposite cyclic order.
            For i = 1 To ndivs - 1

                sGMAreas(i) = New sGMArea(NPtPerQuad)
                With sGMAreas(i)
                    .Points(1) = inPath1(i + 1)
                    .Points(2) = inPath1(i)
                    .Points(3) = inPath2(i)
                    .Points(4) = inPath2(i + 1)
                    .DispTag = inDispTag
                End With

            Next


        End If


        MakeQuadsFromTwoPaths = sGMAreas


    End Function

#End Region

#Region " Generate Paths "

    ''' <summary>
    ''' Builds a closed loop of points around a W by H rectangle centred on the origin in the XY
    ''' plane, walking the bottom, right, top and left edges in turn. Each edge drops its last
    ''' point, which is the next edge's first point. The left edge is the exception: it keeps its
    ''' last point, which repeats the first corner and closes the loop.
    ''' </summary>
    Public Function GenPathRectangleXY(inW As Double, inH As Double, inDivW As Integer, inDivH As Integer) As sGMPoint()
        Dim r() As sGMPoint

        Dim i, j, n1, n2, NSegs As Integer
        Dim udiv(), vdiv() As Double

        udiv = GenerateRegularInterval(0, 1, inDivW)
        vdiv = GenerateRegularInterval(0, 1, inDivH)

        Dim p1() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, -inH / 2, 0, inW / 2, -inH / 2, 0), udiv)
        Dim p2() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(inW / 2, -inH / 2, 0, inW / 2, inH / 2, 0), vdiv)
        Dim p3() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(inW / 2, inH / 2, 0, -inW / 2, inH / 2, 0), udiv)
        Dim p4() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, inH / 2, 0, -inW / 2, -inH / 2, 0), vdiv)

        n1 = p1.GetUpperBound(0)
        n2 = p2.GetUpperBound(0)

        ' The loop has 2*(n1-1) + 2*(n2-1) + 1 points. With inDivW = 2 and inDivH = 1 (n1 = 3, n2
        ' = 2) that is 2+1+2+2 = 7 points, and the 7th equals the 1st.
        NSegs = 2 * (n1 - 1 + (n2 - 1)) + 1

        ReDim r(NSegs)

        j = 0

        For i = 1 To n1 - 1
            j += 1
            r(j) = p1(i)
        Next

        For i = 1 To n2 - 1
            j += 1
            r(j) = p2(i)
        Next

        For i = 1 To n1 - 1
            j += 1
            r(j) = p3(i)
        Next

        For i = 1 To n2
            j += 1
            r(j) = p4(i)
        Next
        Return r
    End Function

    ''' <summary>
    ''' Places points along a segment at the fractions in inDiv (index 1 upward), interpolating
    ''' linearly from Pt1. A fraction of 0 lands on Pt1 and 1 lands on Pt2. The result has the same
    ''' upper bound as inDiv, so edges sampled with the same interval line up index by index.
    ''' </summary>
    Public Function PathFromLineUsingUnitInterval(inLin As sGMLine, inDiv() As Double) As sGMPoint()

        Dim ndiv As Integer
        Dim i As Integer
        Dim DX, DY, Dz As Double
        Dim sGMPoints() As sGMPoint

        ndiv = UBound(inDiv)

        ReDim sGMPoints(ndiv)

        DX = inLin.Pt2.Model.X - inLin.Pt1.Model.X
        DY = inLin.Pt2.Model.Y - inLin.Pt1.Model.Y
        Dz = inLin.Pt2.Model.Z - inLin.Pt1.Model.Z

        For i = 1 To ndiv
            sGMPoints(i).Model.X = inLin.Pt1.Model.X + DX * inDiv(i)
            sGMPoints(i).Model.Y = inLin.Pt1.Model.Y + DY * inDiv(i)
            sGMPoints(i).Model.Z = inLin.Pt1.Model.Z + Dz * inDiv(i)
        Next

        PathFromLineUsingUnitInterval = sGMPoints

    End Function

    ''' <summary>
    ''' Traces, in an unrolled plane, the curve where a plane tilted by inAngle degrees cuts a
    ''' cylinder of radius inR. Y holds the angle in degrees from inT1 to inT2, and X holds the
    ''' axial offset R(1 - cos y)tan(inAngle). With R = 10 and 45 degrees, X is 0 at y = 0, 10 at y
    ''' = 90 and 20 at y = 180. Z is not set.
    ''' </summary>
    Public Function PathFromCylinderCut(inR As Double, inAngle As Double, inT1 As Double, inT2 As Double, inDiv() As Double) As sGMPoint()
        Dim r() As sGMPoint

        Dim i, ndiv As Long
        Dim x, y, z, t, DTheta As Double

        ndiv = UBound(inDiv)
        ReDim r(ndiv)

        DTheta = inT2 - inT1

        For i = 1 To ndiv
            y = inT1 + DTheta * inDiv(i)
            x = inR * (1 - Cos(cApp.DegToRadDouble(y)))
            t = cApp.DegToRadDouble(inAngle)
            z = x * Tan(t)
            r(i).Model.X = z
            r(i).Model.Y = y

        Next
        Return r
    End Function

    ''' <summary>
    ''' Places points on an ellipse centred on the origin with semi-axes inRx and inRy, at angles
    ''' inT1 + (inT2 - inT1)*fraction in degrees. Each angle is divided by cApp.PI180, the same
    ''' factor that turns Atan results into degrees elsewhere in this module, before Cos and Sin.
    ''' inT2 may be below inT1, in which case the points run the other way round; Z is left unset.
    ''' </summary>
    Public Function PathFromArcUsingUnitInterval(inRx As Double, inRy As Double, inT1 As Double, inT2 As Double, inDiv() As Double) As sGMPoint()
        Dim r() As sGMPoint
        Dim i, ndiv As Long
        Dim DTheta, angle As Double

        ndiv = UBound(inDiv)
        ReDim r(ndiv)

        DTheta = inT2 - inT1

        For i = 1 To ndiv
            angle = inT1 + DTheta * inDiv(i)
            angle /= cApp.PI180
            r(i).Model.X = inRx * Cos(angle)
            r(i).Model.Y = inRy * Sin(angle)
        Next
        Return r
    End Function

    ''' <summary>
    ''' Returns inNdiv+1 evenly spaced values from inT1 to inT2 in slots 1..inNdiv+1, with slot 0
    ''' unused; (0, 1, 4) gives 0, 0.25, 0.5, 0.75, 1. Every path and mesh routine here samples this
    ''' grid, and the UBound of the result is the point count. inNdiv must be positive, because 0
    ''' makes dt infinite and the values non-finite.
    ''' </summary>
    Public Function GenerateRegularInterval(inT1 As Double, inT2 As Double, inNdiv As Integer) As Double()

        Dim i As Integer
        Dim dt As Double
        Dim Interval() As Double

        ReDim Interval(inNdiv + 1)

        dt = (inT2 - inT1) / inNdiv

        For i = 1 To inNdiv + 1
            Interval(i) = inT1 + (i - 1) * dt
        Next

        GenerateRegularInterval = Interval

    End Function

    ''' <summary>
    ''' Uses the same spacing to make points instead: inNdiv+1 points on a circle of radius inR
    ''' about the origin, from inStartAng to inEndAng in degrees, in slots 1..inNdiv+1. Only X and Y
    ''' are written.
    ''' </summary>
    Public Function GenPathCircleArcXY(inR As Double, inStartAng As Double, inEndAng As Double, inNdiv As Integer) As sGMPoint()

        Dim i As Integer
        Dim CircArcPoints() As sGMPoint
        Dim DTheta As Double
        Dim Theta As Double

        ReDim CircArcPoints(inNdiv + 1)

        DTheta = (inEndAng - inStartAng) / inNdiv

        For i = 1 To inNdiv + 1

            Theta = inStartAng + (i - 1) * DTheta
            Theta = cApp.DegToRadDouble(Theta)

            CircArcPoints(i).Model.X = inR * Cos(Theta)
            CircArcPoints(i).Model.Y = inR * Sin(Theta)

        Next

        GenPathCircleArcXY = CircArcPoints

    End Function

#End Region

#Region " Generate Meshed Points Mapped On Geometry "

    ''' <summary>
    ''' Fills a grid of points inside four boundary paths by Coons interpolation, one coordinate at
    ''' a time. inP12 and inP34 are the v = 0 and v = 1 edges indexed by u, and inP13 and inP24 are
    ''' the u = 0 and u = 1 edges indexed by v. The corners are read as inP12(1), inP24(1), inP34(1)
    ''' and inP24(ub2), so the paths must meet at shared corners and run in matching directions for
    ''' the grid to pass through its boundary.
    ''' </summary>
    Public Function GenPointsInRegionFromBoundary(inP12() As sGMPoint, inP34() As sGMPoint, inP13() As sGMPoint, inP24() As sGMPoint,
                                                  inUDiv() As Double, inVDiv() As Double) As sGMPoint(,)
        Dim ub1, ub2, i, j As Long
        Dim sGMPoints(,) As sGMPoint

        ub1 = UBound(inUDiv)
        ub2 = UBound(inVDiv)

        ' If any length differs from its interval, the grid is a single (0, 0) slot, so
        ' GenerateMeshFromPointArray fills no quads from it instead of raising an error.
        If UBound(inP12) = ub1 And UBound(inP34) = ub1 And UBound(inP13) = ub2 And UBound(inP24) = ub2 Then

            ReDim sGMPoints(ub1, ub2)

            For i = 1 To ub1
                For j = 1 To ub2
                    sGMPoints(i, j).Model.X = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).Model.X, inP34(i).Model.X, inP13(j).Model.X, inP24(j).Model.X, inP12(1).Model.X, inP24(1).Model.X, inP34(1).Model.X, inP24(ub2).Model.X)
                    sGMPoints(i, j).Model.Y = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).Model.Y, inP34(i).Model.Y, inP13(j).Model.Y, inP24(j).Model.Y, inP12(1).Model.Y, inP24(1).Model.Y, inP34(1).Model.Y, inP24(ub2).Model.Y)
                    sGMPoints(i, j).Model.Z = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).Model.Z, inP34(i).Model.Z, inP13(j).Model.Z, inP24(j).Model.Z, inP12(1).Model.Z, inP24(1).Model.Z, inP34(1).Model.Z, inP24(ub2).Model.Z)
                Next
            Next

        Else

            i = 0
            ReDim sGMPoints(i, i)

        End If

        GenPointsInRegionFromBoundary = sGMPoints.Clone

    End Function

    ''' <summary>
    ''' Computes the bilinear Coons blend of one coordinate: the two linear blends between opposite
    ''' edges, minus the bilinear blend of the corners so the corners are not counted twice.
    ''' inP1..inP4 are the corners at (u, v) = (0,0), (1,0), (0,1) and (1,1). For a square whose x
    ''' edges are 0 and 10, u = 0.3 gives x = 3 on every row.
    ''' </summary>
    Public Function InterpolatePointInRegionFromBoudary(inV As Double, inU As Double, inP12 As Double, inP34 As Double, inP13 As Double, inP24 As Double,
                                                         inP1 As Double, inP2 As Double, inP3 As Double, inP4 As Double) As Double

        Dim sum As Double

        sum = (1 - inV) * inP12 + inV * inP34 + (1 - inU) * inP13 + inU * inP24 - (1 - inU) * (1 - inV) * inP1 - (1 - inU) * inV * inP3 - inU * inV * inP4 - inU * (1 - inV) * inP2

        InterpolatePointInRegionFromBoudary = sum

    End Function

#End Region

#Region " Generate Mesh "

    ''' <summary>
    ''' Turns an nX by nY grid of 1-based points into (nX-1)*(nY-1) four-point areas numbered from
    ''' 1, with j changing fastest; a 3 by 3 grid gives 4 quads. isCCW = True lists each cell as
    ''' (i,j), (i+1,j), (i+1,j+1), (i,j+1), and False walks the same cell the other way round.
    ''' </summary>
    Public Function GenerateMeshFromPointArray(inPts(,) As sGMPoint, Optional isCCW As Boolean = True, Optional inDispTag As String = "") As sGMArea()

        Dim nX, nY, nP, i, j As Long

        nX = UBound(inPts, 1)
        nY = UBound(inPts, 2)

        nP = 4

        Dim sGMAreas((nX - 1) * (nY - 1)) As sGMArea
        ' k starts at 0 and is raised before each write, so slot 0 stays unused.
        Dim k As Long

        For i = 1 To nX - 1
            For j = 1 To nY - 1
                k += 1
                sGMAreas(k) = New sGMArea(nP)

                If isCCW Then

                    With sGMAreas(k)
                        .Points(1) = inPts(i, j)
                        .Points(2) = inPts(i + 1, j)
                        .Points(3) = inPts(i + 1, j + 1)
                        .Points(4) = inPts(i, j + 1)
                        .DispTag = inDispTag
                    End With

                Else

                    With sGMAreas(k)
                        .Points(1) = inPts(i, j)
                        .Points(2) = inPts(i, j + 1)
                        .Points(3) = inPts(i + 1, j + 1)
                        .Points(4) = inPts(i + 1, j)
                        .DispTag = inDispTag
                    End With

                End If

            Next
        Next

        GenerateMeshFromPointArray = sGMAreas

    End Function

    ''' <summary>
    ''' Builds one quad from four corners given as two pairs along opposite edges: inPt1 and inPt2
    ''' on one edge, and inPt3 and inPt4 on the other in the same direction. That is why the order
    ''' is 1, 2, 4, 3, or 1, 3, 4, 2 for the other winding.
    ''' </summary>
    Public Function GenerateMeshFrom4Points(inPt1 As sGMPoint, inPt2 As sGMPoint, inPt3 As sGMPoint, inPt4 As sGMPoint,
                                            Optional isCCW As Boolean = True) As sGMArea

        Dim sGMArea As sGMArea
        Dim NPts As Long

        NPts = 4
        ReDim sGMArea.Points.Points(NPts)

        If isCCW Then
            sGMArea.Points(1) = inPt1
            sGMArea.Points(2) = inPt2
            sGMArea.Points(3) = inPt4
            sGMArea.Points(4) = inPt3
        Else
            sGMArea.Points(1) = inPt1
            sGMArea.Points(2) = inPt3
            sGMArea.Points(3) = inPt4
            sGMArea.Points(4) = inPt2
        End If

        GenerateMeshFrom4Points = sGMArea

    End Function

#End Region

#Region " Pipe And Tube Meshing Functions "

    ''' <summary>
    ''' Meshes a mitred pipe bend made of two straight legs of radius inR, each cut at half the bend
    ''' angle. The first leg is shifted by -inL1 along X. The second is built the same way, given
    ''' half turns about X and Z, shifted by +inL2 and then rotated by -inAngle degrees about Z.
    ''' Both legs use the same NCapDiv, so both cut ends carry the same number of points around the
    ''' circumference.
    ''' </summary>
    Public Function MeshPipeSharpBend(inR As Double, inL1 As Double, inL2 As Double, inAngle As Double,
                                      inLMesh As Double, inDMesh As Double, Optional inDispTag As String = "",
                                      Optional inCloseEnds As Boolean = False) As sGMArea()

        Dim DTheta As Double
        Dim NCapDiv As Long
        Dim i As Long
        Dim RMat As sMatrix

        ' Axial divisions are inL1/inLMesh, rounded on assignment to a Long and never below 3; a
        ' leg 100 long with a mesh length of 30 gets 3.
        i = inL1 / inLMesh
        If i < 3 Then i = 3

        ' Circumferential divisions come from the full circumference at size inDMesh, with at
        ' least 16 and rounded up to a multiple of 8. Radius 10 with size 5 gives 62.8/5, which
        ' rounds to 13 and then up to 16.
        NCapDiv = CalculateDivTForMeshSize(inR, 0, 360, inDMesh, 16, 8)
        DTheta = inAngle / 2

        Dim GMAs As New sGMAreas

        GMAs.Areas = MeshPipeCutOnRightEnd(inR, inL1, DTheta, NCapDiv, i, inDispTag)
        GMAs.Move(-inL1, 0, 0)

        Dim GMAs2 As New sGMAreas

        GMAs2.AddAreas(GMAs.Areas)

        i = inL2 / inLMesh
        If i < 3 Then i = 3

        GMAs.Areas = MeshPipeCutOnRightEnd(inR, inL2, DTheta, NCapDiv, i, inDispTag)
        ' Half turns about X and then Z reverse the second leg before it is moved out along +X and
        ' swung by the bend angle.
        RMat = sMatrix.RotationX(PI)
        RMat = sMatrix.Multiply(RMat, sMatrix.RotationZ(PI))
        GMAs.TransformByMatrix(RMat)
        GMAs.Move(inL2, 0, 0)
        RMat = sMatrix.RotationZ(cApp.DegToRadDouble(-inAngle))
        GMAs.TransformByMatrix(RMat)
        GMAs2.AddAreas(GMAs.Areas)

        MeshPipeSharpBend = GMAs2.Areas

    End Function

    ''' <summary>
    ''' Meshes a pipe of radius inR whose right end is cut by a plane tilted inAngle degrees. The
    ''' surface is first built flat, with X along the axis and Y as the angle from 0 to 360 degrees.
    ''' Its right edge is the cut curve, its left edge is X = 0, and the other two edges are
    ''' straight lines at the seam angles. The flat grid is Coons-filled and meshed, scaled so that
    ''' Y becomes arc length, passed to WrapMeshOnCylinder, and given a quarter turn about X.
    ''' </summary>
    Public Function MeshPipeCutOnRightEnd(inR As Double, inL As Double, inAngle As Double, inDivT As Long,
                                          inDivL As Long, Optional inDispTag As String = "",
                                          Optional CloseEnds As Boolean = False,
                                          Optional inT1 As Double = 0,
                                          Optional inT2 As Double = 360) As sGMArea()

        Dim DX, Pt2 As Double
        Dim i As Long
        Dim LSeg As sGMLine
        Dim p1, p2, p3, p4 As sGMPoint()

        Dim udiv() As Double = GenerateRegularInterval(0, 1, inDivL)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, inDivT)

        ' DX is half the axial spread of the cut. With R = 10, 45 degrees and L = 100, the shifted
        ' cut curve runs from X = 90 at 0 degrees to X = 110 at 180 degrees, that is from L - DX
        ' to L + DX.
        DX = inR * Tan(cApp.DegToRadDouble(inAngle))
        p1 = PathFromCylinderCut(inR, inAngle, 0, 360, vdiv)
        Dim pts As New sGMPoints
        With pts

            .Points = p1
            .Move((inL - DX), 0, 0)
            p1 = .Points

        End With

        ' i is the last index of the cut curve, inDivT + 1, which is the point at 360 degrees.
        i = UBound(p1)

        ' The bottom and top edges run from X = 0 to the cut curve's first and last points, each
        ' at that point's angle.
        LSeg.Pt2 = p1(1)
        LSeg.Pt1.Model.X = 0
        LSeg.Pt1.Model.Y = LSeg.Pt2.Model.Y
        p2 = PathFromLineUsingUnitInterval(LSeg, udiv)
        LSeg.Pt2 = p1(i)
        LSeg.Pt1.Model.X = 0
        LSeg.Pt1.Model.Y = LSeg.Pt2.Model.Y
        p3 = PathFromLineUsingUnitInterval(LSeg, udiv)
        ' The left edge lies at X = 0 from the first angle to the last and is sampled with vdiv,
        ' so it matches the cut curve point for point.
        LSeg.Pt1.Model.X = 0
        LSeg.Pt1.Model.Y = p1(1).Model.Y
        LSeg.Pt2.Model.X = 0
        LSeg.Pt2.Model.Y = p1(i).Model.Y

        p4 = PathFromLineUsingUnitInterval(LSeg, vdiv)

        ' This argument order makes the bottom and top the v = 0 and v = 1 edges, and the left
        ' edge and the cut curve the u = 0 and u = 1 edges.
        Dim ps(,) As sGMPoint = GenPointsInRegionFromBoundary(p2, p3, p4, p1, udiv, vdiv)
        Dim ars As New sGMAreas

        ars.Areas = GenerateMeshFromPointArray(ps, True, inDispTag)

        Dim Sy As Double

        ' Y holds degrees, and cApp.PI180 turns radians into degrees elsewhere in this module.
        ' Dividing by it and multiplying by inR therefore turns degrees into arc length, so 360
        ' becomes 2*pi*inR.
        Sy = (inR / cApp.PI180)
        ars.Scale(1.0, Sy, 1.0)

        ' The axial extent passed to WrapMeshOnCylinder is L + DX, the far tip of the cut.
        Pt2 = (inL + DX)
        ars.Areas = WrapMeshOnCylinder(ars.Areas, inR, 0, 360, 0, Pt2)
        ars.TransformByMatrix(sMatrix.RotationX(PI / 2))

        MeshPipeCutOnRightEnd = ars.Areas

    End Function

    ''' <summary>
    ''' Builds a mitred bend of a rectangular tube of width inXW and height inXH from two
    ''' MeshTubeCutByPlane legs, each cut at half of inAngle degrees. The first leg is shifted by
    ''' -inL1. The second gets half turns about Z and X, is shifted by +inL2, and is rotated about Z
    ''' by -2*DTheta, which is -inAngle in radians.
    ''' </summary>
    Public Function MeshRectangularTubeBend(inL1 As Double, inL2 As Double, inAngle As Double, inXW As Double,
                                            inXH As Double, inDivW As Long, inDivH As Long, inDivL1 As Long,
                                            inDivL2 As Long, Optional inDispTag As String = "") As sGMArea()

        Dim DX, DTheta, CapShift2, CapShift1 As Double
        Dim RMat As sMatrix

        ' DTheta is half the bend angle in radians: the degrees divided by cApp.PI180.
        DTheta = inAngle / (2 * cApp.PI180)

        DX = inXW * Tan(DTheta)

        CapShift1 = DX / 2
        CapShift2 = DX / 2

        Dim sGMAreas1, sGMAreas2 As sGMAreas

        sGMAreas1.Areas = MeshTubeCutByPlane(inXW, inXH, inL1, 0.5 * inAngle, inDivW,
                                             inDivH, inDivL1, inDispTag)

        sGMAreas1.Move(-inL1, 0, 0)
        sGMAreas2.AddAreas(sGMAreas1.Areas)

        sGMAreas1.Areas = MeshTubeCutByPlane(inXW, inXH, inL2, 0.5 * inAngle, inDivW,
                                             inDivH, inDivL2, inDispTag)

        RMat = sMatrix.RotationZ(PI)
        RMat = sMatrix.Multiply(RMat, sMatrix.RotationX(PI))
        sGMAreas1.TransformByMatrix(RMat)
        sGMAreas1.Move(inL2, 0, 0)
        RMat = sMatrix.RotationZ(-2 * DTheta)
        sGMAreas1.TransformByMatrix(RMat)
        sGMAreas2.AddAreas(sGMAreas1.Areas)

        MeshRectangularTubeBend = sGMAreas2.Areas

    End Function

    ''' <summary>
    ''' Meshes the four walls of a rectangular tube whose right end is cut at inAngle degrees across
    ''' its width. The top and bottom walls are trapezoids that lose DX = inXW tan(inAngle) along
    ''' one long edge. Of the two side walls, one has the full length Dx1 and the other is DX
    ''' shorter. With width 20, 45 degrees and L = 100, the tube starts at X = 0 and its two sides
    ''' end at 110 and 90.
    ''' </summary>
    Public Function MeshTubeCutByPlane(inXW As Double, inXH As Double, inL As Double, inAngle As Double,
                                       inDivW As Long, inDivH As Long, inDivL As Long,
                                       Optional inDispTag As String = "") As sGMArea()


        Dim DX, Dx1, Dx2 As Double
        Dim DX0 As Double
        Dim GMAs As New sGMAreas
        Dim GMAs2 As New sGMAreas
        Dim RMat As sMatrix

        DX = inXW * Tan(inAngle / cApp.PI180)

        ' Dx1 = L + DX/2 is the long-side length, and Dx2 = 0 leaves the other end square.
        Dx1 = inL + DX / 2
        Dx2 = 0

        GMAs.Areas = MeshTrepezoidInQuads(Dx1, inXW, Dx2, DX, inDivL, inDivW, inDispTag)

        GMAs.Move(0, 0, 0.5 * inXH)
        GMAs2.AddAreas(GMAs.Areas)

        ' This wall is shortened at the other end, so after the half turn about Y it matches the
        ' first wall.
        GMAs.Areas = MeshTrepezoidInQuads(Dx1, inXW, DX, Dx2, inDivL, inDivW, inDispTag)

        RMat = sMatrix.RotationY(PI)
        GMAs.TransformByMatrix(RMat)

        GMAs.Move(0, 0, -0.5 * inXH)
        GMAs2.AddAreas(GMAs.Areas)

        GMAs.Areas = MeshRectangleInQuads(Dx1, inXH, inDivL, inDivH, inDispTag)

        RMat = sMatrix.RotationX(PI / 2)
        RMat = sMatrix.Multiply(RMat, sMatrix.RotationX(PI))

        GMAs.TransformByMatrix(RMat)
        GMAs.Move(0, -0.5 * inXW, 0)
        GMAs2.AddAreas(GMAs.Areas)

        ' The opposite wall is DX shorter and is re-centred by DX0 = -DX/2, so its square end
        ' lines up with the others.
        GMAs.Areas = MeshRectangleInQuads(Dx1 - (Dx2 + DX), inXH, inDivL, inDivH, inDispTag)

        ' A further half turn about X is added to the previous rotation, so this wall faces the
        ' opposite way.
        RMat = sMatrix.Multiply(RMat, sMatrix.RotationX(PI))

        GMAs.TransformByMatrix(RMat)

        DX0 = (Dx2 - DX) / 2
        GMAs.Move(DX0, 0.5 * inXW, 0)
        GMAs2.AddAreas(GMAs.Areas)

        ' The faces were built centred on X = 0; shifting by Dx1/2 puts the square end at X = 0.
        GMAs2.Move(0.5 * Dx1, 0, 0)

        MeshTubeCutByPlane = GMAs2.Areas

    End Function

    ''' <summary>
    ''' Meshes a trapezoid centred on the origin. Its bottom edge is inW long at y = -inH/2, and its
    ''' top edge at y = +inH/2 is shortened by inTopW1 on the left and inTopW2 on the right.
    ''' Opposite sides share a sampling interval, and the Coons fill gives inDivX by inDivY quads.
    ''' </summary>
    Public Function MeshTrepezoidInQuads(inW As Double, inH As Double, inTopW1 As Double, inTopW2 As Double,
                                         inDivX As Long, inDivY As Long, Optional inDispTAg As String = "") As sGMArea()

        Dim udiv() As Double = GenerateRegularInterval(0, 1, inDivX)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, inDivY)

        Dim p1() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, -inH / 2, 0, inW / 2, -inH / 2, 0), udiv)
        Dim p2() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2 + inTopW1, inH / 2, 0, inW / 2 - inTopW2, inH / 2, 0), udiv)
        Dim p3() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, -inH / 2, 0, -inW / 2 + inTopW1, inH / 2, 0), vdiv)
        Dim p4() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(inW / 2, -inH / 2, 0, inW / 2 - inTopW2, inH / 2, 0), vdiv)

        Dim ps(,) As sGMPoint = GenPointsInRegionFromBoundary(p1, p2, p3, p4, udiv, vdiv)


        MeshTrepezoidInQuads = GenerateMeshFromPointArray(ps, True, inDispTAg)

    End Function

    ''' <summary>
    ''' Meshes an inW by inH rectangle centred on the origin in the XY plane. Straight, evenly
    ''' sampled edges give a regular grid of inDivX by inDivY quads.
    ''' </summary>
    Public Function MeshRectangleInQuads(inW As Double, inH As Double, inDivX As Long, inDivY As Long,
                                         Optional inDispTag As String = "") As sGMArea()

        Dim udiv() As Double = GenerateRegularInterval(0, 1, inDivX)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, inDivY)

        Dim P1() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, -inH / 2, 0, inW / 2, -inH / 2, 0), udiv)
        Dim P2() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, inH / 2, 0, inW / 2, inH / 2, 0), udiv)
        Dim P3() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(-inW / 2, -inH / 2, 0, -inW / 2, inH / 2, 0), vdiv)
        Dim P4() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(inW / 2, -inH / 2, 0, inW / 2, inH / 2, 0), vdiv)

        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(P1, P2, P3, P4, udiv, vdiv)

        MeshRectangleInQuads = GenerateMeshFromPointArray(Pts, True, inDispTag).Clone

    End Function

    ''' <summary>
    ''' Meshes the ring between an inW by inH rectangle and a centred inW1 by inH1 hole as four
    ''' trapezoid bands. Each band's slanted ends run from an outer corner to the matching hole
    ''' corner. DX and DY are the band widths, and inDivT sets the divisions across every band.
    ''' </summary>
    Public Function MeshRectangleWithRectHoleInCenter(inW As Double, inH As Double, inW1 As Double,
                                                      inH1 As Double, inDivX As Long, inDivY As Long,
                                                      inDivT As Long, Optional inDispTag As String = "",
                                                      Optional CloseHole As Boolean = False) As sGMArea()

        Dim DY, DX As Double
        Dim NQuads As Long
        Dim RMesh As New sGMAreas
        Dim GMAs As New sGMAreas

        ReDim GMAs.Areas(NQuads)

        DY = 0.5 * (inH - inH1)
        DX = 0.5 * (inW - inW1)

        ' The bottom band spans the full width at its outer edge and is shortened by DX at each
        ' end, so its inner edge is inW1 long; it is moved to lie between y = -inH/2 and -inH1/2.
        RMesh.Areas = MeshTrepezoidInQuads(inW, DY, DX, DX, inDivX, inDivT, inDispTag)
        RMesh.Move(0, -0.5 * (inH - DY), 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Each band is stored through Duplicate before RMesh is turned with RotateAboutZ to place
        ' the opposite band.
        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' The side bands are built along inH with thickness DX and turned with RotateAboutZ before
        ' being moved to x = -(inW - DX)/2.
        RMesh.Areas = MeshTrepezoidInQuads(inH, DX, DY, DY, inDivY, inDivT, inDispTag)
        RMesh.RotateAboutZ(0, 1)

        RMesh.Move(-0.5 * (inW - DX), 0, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' The optional hole fill uses inDivX and inDivY, the same counts as the inner edges of the
        ' bands.
        If CloseHole Then
            RMesh.Areas = MeshRectangleInQuads(inW1, inH1, inDivX, inDivY, inDispTag)
            GMAs.AddAreas(RMesh.Duplicate.Areas)
        End If

        MeshRectangleWithRectHoleInCenter = GMAs.Areas

    End Function

    ''' <summary>
    ''' Meshes the region between an inW by inH rectangle and a centred circle of radius inR as four
    ''' patches, each bounded by an arc and one rectangle side. Dx1 is the half-diagonal and Dy1 the
    ''' corner angle in degrees. The chord between radius Dx1 at ±Dy1 is therefore exactly a
    ''' rectangle side: for 20 by 10, Dx1 = 11.18, Dy1 = 26.57 and the chord ends are (10, ±5).
    ''' </summary>
    Public Function MeshRectangleWithCircleHoleInCenter(inW As Double, inH As Double, inR As Double,
                                                        inDivX As Long, inDivY As Long, inDivR As Long,
                                                        Optional inTh As Double = 0, Optional CloseHole As Boolean = False) As sGMArea()

        Dim Dx1, Dy1, Dx2 As Double
        Dim NQuads As Long
        Dim RMesh As New sGMAreas
        Dim GMAs As New sGMAreas

        ReDim GMAs.Areas(NQuads)

        Dx1 = Sqrt((0.5 * inW) ^ 2 + (0.5 * inH) ^ 2)
        Dy1 = Atan(inH / inW) * cApp.PI180
        Dx2 = 90 - Dy1

        RMesh.Areas = MeshCircleStraightSegment(inR, Dx1, -Dy1, Dy1, inDivY, inDivR)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' The other pair of patches spans ±Dx2 = ±(90 - Dy1) and is turned into place with
        ' RotateAboutZ.
        RMesh.Areas = MeshCircleStraightSegment(inR, Dx1, -Dx2, Dx2, inDivX, inDivR)
        RMesh.RotateAboutZ(0, -1)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' The optional disc fill passes 2*(inDivX + inDivY), which MeshCircleInQuads divides by 4
        ' for each quarter arc.
        If CloseHole Then
            RMesh.Areas = MeshCircleInQuads(inR, 2 * (inDivX + inDivY), inTh)
            GMAs.AddAreas(RMesh.Duplicate.Areas)
        End If

        MeshRectangleWithCircleHoleInCenter = GMAs.Areas

    End Function

    ''' <summary>
    ''' Meshes a spherical patch of radius inR by revolving a meridian arc. The arc runs from inTy1
    ''' to inTy2 degrees, and each of its segments is revolved about Z from inTz1 to inTz2 by
    ''' ExtrudeLineToQuadsInPolarZ, giving one ring of quads per segment. Both division counts come
    ''' from CalculateDivTForMeshSize, with at least 4 and an even count.
    ''' </summary>
    Public Function MeshSphericalDome(inR As Double, inTy1 As Double, inTy2 As Double,
                                      inTz1 As Double, inTz2 As Double, inMaxMeshSize As Double,
                                      inDispTag As String) As sGMArea()

        Dim i, nYDiv, nZdir As Long
        Dim DeltaZett As Double
        Dim gmPts() As sGMPoint
        Dim LI() As sGMLine
        Dim GMAO() As sGMArea
        Dim GMAreas As New sGMAreas

        nYDiv = CalculateDivTForMeshSize(inR, inTy1, inTy2, inMaxMeshSize, 4, 2)
        nZdir = CalculateDivTForMeshSize(inR, inTz1, inTz2, inMaxMeshSize, 4, 2)

        ' The angular step is passed on as a step, and ExtrudeLineToQuadsInPolarZ turns it back
        ' into a count with Int(range)/step. For a whole-degree range this returns nZdir.
        DeltaZett = (inTz2 - inTz1) / nZdir
        gmPts = GenPathCircleArcXY(inR, inTy1, inTy2, nYDiv)

        ' Moves the arc into the XZ plane, so its distance from the Z axis is X and its height is
        ' the former Y.
        For i = 1 To gmPts.GetUpperBound(0)
            With gmPts(i).Model
                .Z = .Y
                .Y = 0
            End With
        Next

        LI = ConvertPointsToLines(gmPts, "")

        Dim P1, P2 As sGMPoint

        P1 = gmPts(1)
        P2 = gmPts(1)

        For i = 1 To UBound(LI)

            GMAO = ExtrudeLineToQuadsInPolarZ(LI(i), inTz1, inTz2, DeltaZett, inDispTag, True)

            GMAreas.AddAreas(GMAO)

        Next

        MeshSphericalDome = GMAreas.Areas

    End Function

    ''' <summary>
    ''' Meshes a pipe of radius inR and length inL by wrapping a unit-square grid (inLDiv along X,
    ''' inTDiv along Y) with WrapMeshOnCylinder over 0 to 360 degrees and 0 to inL.
    ''' </summary>
    Public Function MeshCircularPipe(inR As Double, inL As Double, inTDiv As Long,
                                     inLDiv As Long, Optional inDispTag As String = "") As sGMArea()

        Dim NDiv As Long
        Dim GMAsRect(), GMAs() As sGMArea

        ReDim GMAsRect(NDiv)
        GMAs = WrapMeshOnCylinder(MeshRectangleInQuads(1, 1, inLDiv, inTDiv, inDispTag), inR, 0, 360, 0, inL)

        MeshCircularPipe = GMAs

    End Function

    ''' <summary>
    ''' Meshes a strip of height inH centred at y = inShiftY, bounded on the left by a circle of
    ''' radius inArcR about the origin and on the right by x = inW. The horizontal edges start where
    ''' they meet the circle, at x1 and x2. The left edge is the arc between the angles t1 and t2,
    ''' sampled with vdiv like the right edge. |inShiftY - inH/2| must not exceed inArcR, or x1 is
    ''' the square root of a negative number.
    ''' </summary>
    Public Function MeshRectangleCutByArcShifted(inW As Double, inH As Double, inArcR As Double, inShiftY As Double,
                                                 inMeshSize As Double, Optional inDispTag As String = "") As sGMArea()

        Dim y1, y2, x1, x2, t1, t2 As Double
        Dim NDivX, NdivY As Long

        ' The X divisions use inW - 0.75*inArcR as the strip length, with at least 2.
        NDivX = CalculateDivLForMeshSize((inW - 0.75 * inArcR), inMeshSize, 2)
        NdivY = CalculateDivLForMeshSize(inH, inMeshSize, 2)

        Dim udiv() As Double = GenerateRegularInterval(0, 1, NDivX)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, NdivY)

        y1 = inShiftY - inH / 2
        x1 = Sqrt(inArcR ^ 2 - y1 ^ 2)
        y2 = inShiftY + inH / 2

        ' Clamping y2 keeps the square root real. In that case x2 = 0, y2/x2 is +Infinity in
        ' Double arithmetic, and Atan gives 90 degrees, so the arc ends at the top of the circle.
        If y2 > inArcR Then y2 = inArcR

        x2 = Sqrt(inArcR ^ 2 - y2 ^ 2)

        Dim P1() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(x1, y1, 0, inW, y1, 0), udiv)
        Dim P2() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(x2, y2, 0, inW, y2, 0), udiv)

        t1 = Atan(y1 / x1) * cApp.PI180
        t2 = Atan(y2 / x2) * cApp.PI180

        Dim P3() As sGMPoint = PathFromArcUsingUnitInterval(inArcR, inArcR, t1, t2, vdiv)
        Dim P4() As sGMPoint = PathFromLineUsingUnitInterval(New sGMLine(inW, y1, 0, inW, y2, 0), vdiv)

        Dim GMPs(,) As sGMPoint = GenPointsInRegionFromBoundary(P1, P2, P3, P4, udiv, vdiv)

        MeshRectangleCutByArcShifted = GenerateMeshFromPointArray(GMPs, True, inDispTag)

    End Function
#End Region

#Region " Circle Meshing Functions "

    ''' <summary>
    ''' Meshes an annulus between radii inR1 and inR2 as four 0-to-90-degree sectors turned about Z
    ''' by 0, 90, 180 and 270 degrees. Each quarter gets Int(inDivT/4) divisions, so inDivT = 18
    ''' gives 4 per quarter and 16 around. The whole ring is finally given a half turn about Y,
    ''' which flips it over.
    ''' </summary>
    Public Function MeshCircleWithCircleHole(inR1 As Double, inR2 As Double, inDivT As Long,
                                             inDivR As Long, Optional inDispTag As String = "",
                                             Optional CloseHole As Boolean = False) As sGMArea()

        Dim NDivs As Long
        Dim RMat As sMatrix
        Dim GMAs90, RMesh As New sGMAreas

        NDivs = Int(inDivT / 4)

        RMesh.Areas = MeshCircleSegment(inR1, inR2, 0, 90, NDivs, inDivR, inDispTag)
        GMAs90.AddAreas(RMesh.Areas)

        RMesh.Areas = MeshCircleSegment(inR1, inR2, 0, 90, NDivs, inDivR, inDispTag)
        RMesh.TransformByMatrix(sMatrix.RotationZ(PI / 2))
        GMAs90.AddAreas(RMesh.Areas)

        RMesh.Areas = MeshCircleSegment(inR1, inR2, 0, 90, NDivs, inDivR, inDispTag)
        RMesh.TransformByMatrix(sMatrix.RotationZ(PI))
        GMAs90.AddAreas(RMesh.Areas)

        RMesh.Areas = MeshCircleSegment(inR1, inR2, 0, 90, NDivs, inDivR, inDispTag)
        RMesh.TransformByMatrix(sMatrix.RotationZ(3 * PI / 2))
        GMAs90.AddAreas(RMesh.Areas)

        RMat = sMatrix.RotationY(PI)
        GMAs90.TransformByMatrix(RMat)

        MeshCircleWithCircleHole = GMAs90.Areas

    End Function

    ''' <summary>
    ''' Meshes the region between a circle of radius inR and a centred inW by inH rectangular hole.
    ''' MeshStraightCircleSegment turns the inner edge at the half-diagonal Dx1 into a rectangle
    ''' side and keeps the outer edge as an arc. The last patch is added without Duplicate because
    ''' RMesh is not changed after it.
    ''' </summary>
    Public Function MeshCircleWithRectangleHole(inR As Double, inW As Double, inH As Double,
                                                inDivX As Long, inDivY As Long, inDivR As Long,
                                                Optional inTh As Double = 0, Optional CloseHole As Boolean = False) As sGMArea()

        Dim Dx1, Dy1, Dx2 As Double
        Dim NQuads As Long
        Dim RMesh As New sGMAreas
        Dim GMAs As New sGMAreas

        ReDim GMAs.Areas(NQuads)

        Dx1 = Sqrt((0.5 * inW) ^ 2 + (0.5 * inH) ^ 2)

        Dy1 = Atan(inH / inW) * cApp.PI180

        Dx2 = 90 - Dy1

        RMesh.Areas = MeshStraightCircleSegment(Dx1, inR, -Dy1, Dy1, inDivY, inDivR)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.Areas = MeshStraightCircleSegment(Dx1, inR, -Dx2, Dx2, inDivX, inDivR)
        RMesh.RotateAboutZ(0, -1)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Areas)

        MeshCircleWithRectangleHole = GMAs.Areas

    End Function

    ''' <summary>
    ''' Meshes a patch whose inner edge is the chord between the end points of the inR1 arc and
    ''' whose outer edge is the inR2 arc, both spanning inT1 to inT2 degrees. The radial edges are
    ''' taken from the arc end points before P1 is replaced by the chord, so the corners still
    ''' coincide. The chord is resampled with vdiv to keep the arc's point count, and the display
    ''' tag is always empty.
    ''' </summary>
    Public Function MeshStraightCircleSegment(inR1 As Double, inR2 As Double, inT1 As Double,
                                              inT2 As Double, inDivT As Long,
                                              inDivR As Long) As sGMArea()

        Dim ndiv As Long
        Dim udiv(), vdiv() As Double
        Dim Lin As sGMLine
        Dim P1(), P2(), P3(), P4() As sGMPoint

        udiv = GenerateRegularInterval(0, 1, inDivR)
        vdiv = GenerateRegularInterval(0, 1, inDivT)

        P1 = PathFromArcUsingUnitInterval(inR1, inR1, inT1, inT2, vdiv)
        P2 = PathFromArcUsingUnitInterval(inR2, inR2, inT1, inT2, vdiv)

        ' ndiv is the last index of the arc, inDivT + 1.
        ndiv = UBound(P1)

        Lin.Pt1 = P1(1)
        Lin.Pt2 = P2(1)

        P3 = PathFromLineUsingUnitInterval(Lin, udiv)
        Lin.Pt1 = P1(ndiv)
        Lin.Pt2 = P2(ndiv)
        P4 = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin.Pt1 = P1(1)
        Lin.Pt2 = P1(ndiv)
        P1 = PathFromLineUsingUnitInterval(Lin, vdiv)

        ' u runs radially and v around the patch: P3 and P4 are the v = 0 and v = 1 sides, and P1
        ' and P2 are the u = 0 and u = 1 sides.
        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(P3, P4, P1, P2, udiv, vdiv)

        MeshStraightCircleSegment = GenerateMeshFromPointArray(Pts, True, "")

    End Function

    ''' <summary>
    ''' Meshes an annular sector between radii inR1 and inR2 from inT1 to inT2 degrees. Both arcs
    ''' are sampled with vdiv and the radial end lines with udiv, and the Coons fill gives inDivR by
    ''' inDivT quads.
    ''' </summary>
    Public Function MeshCircleSegment(inR1 As Double, inR2 As Double, inT1 As Double,
                                      inT2 As Double, inDivT As Long,
                                      inDivR As Long, Optional inDispTag As String = "") As sGMArea()

        Dim ndiv As Long
        Dim udiv(), vdiv() As Double
        Dim Lin As sGMLine
        Dim P1(), P2(), P3(), P4() As sGMPoint

        udiv = GenerateRegularInterval(0, 1, inDivR)
        vdiv = GenerateRegularInterval(0, 1, inDivT)

        P1 = PathFromArcUsingUnitInterval(inR1, inR1, inT1, inT2, vdiv)
        P2 = PathFromArcUsingUnitInterval(inR2, inR2, inT1, inT2, vdiv)

        ndiv = UBound(P1)

        Lin.Pt1 = P1(1)
        Lin.Pt2 = P2(1)

        P3 = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin.Pt1 = P1(ndiv)
        Lin.Pt2 = P2(ndiv)

        P4 = PathFromLineUsingUnitInterval(Lin, udiv)

        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(P3, P4, P1, P2, udiv, vdiv)

        MeshCircleSegment = GenerateMeshFromPointArray(Pts, True, inDispTag)

    End Function

    ''' <summary>
    ''' Meshes the four walls of an open rectangular tube of width inW and height inH, running inL
    ''' along X. Each wall starts as a flat rectangle in XY, is turned about X and is offset by half
    ''' the height or width. The top wall keeps its built orientation, the bottom gets a half turn,
    ''' and the sides get a quarter turn each way. A final shift of inL/2 places the tube between X
    ''' = 0 and X = inL.
    ''' </summary>
    Public Function MeshRectangularTube(inW As Double, inH As Double, inL As Double,
                                        inDivW As Long, inDivH As Long, inDivL As Long,
                                        Optional inDispTag As String = "",
                                        Optional CloseEnds As Boolean = False) As sGMArea()

        Dim GMAs As New sGMAreas
        Dim GMAs2 As New sGMAreas

        ' Hz Plane 1
        GMAs.Areas = MeshRectangleInQuads(inL, inW, inDivL, inDivW, inDispTag)
        GMAs.Move(0, 0, 0.5 * inH)
        GMAs2.AddAreas(GMAs.Areas)

        ' Hz Plane 2
        GMAs.Areas = MeshRectangleInQuads(inL, inW, inDivL, inDivW, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(PI))
        GMAs.Move(0, 0, -0.5 * inH)
        GMAs2.AddAreas(GMAs.Areas)


        ' Vt Plane 1
        GMAs.Areas = MeshRectangleInQuads(inL, inH, inDivL, inDivH, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(PI / 2))
        GMAs.Move(0, 0.5 * inW, 0)
        GMAs2.AddAreas(GMAs.Areas)

        ' Vt Plane 2
        GMAs.Areas = MeshRectangleInQuads(inL, inH, inDivL, inDivH, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(-PI / 2))
        GMAs.Move(0, -0.5 * inW, 0)
        GMAs2.AddAreas(GMAs.Areas)

        GMAs2.Move(0.5 * inL, 0, 0)

        MeshRectangularTube = GMAs2.Areas

    End Function

    ''' <summary>
    ''' Meshes a full disc of radius inR as a single Coons patch whose four sides are quarter arcs,
    ''' giving NSegments by NSegments quads where NSegments = Int(inNTheta/4). The arcs are oriented
    ''' so the corners meet at (0,-R), (R,0), (-R,0) and (0,R); for example, inNTheta = 16 gives 4
    ''' divisions per arc and 16 quads.
    ''' </summary>
    Public Function MeshCircleInQuads(inR As Double,
                                      inNTheta As Integer, Optional inDispTag As String = "") As sGMArea()

        Dim NSegments As Integer
        Dim vdiv() As Double

        NSegments = Int(inNTheta / 4)

        vdiv = GenerateRegularInterval(0, 1, NSegments)

        Dim P1() As sGMPoint = PathFromArcUsingUnitInterval(inR, inR, 270, 360, vdiv)
        Dim P2() As sGMPoint = PathFromArcUsingUnitInterval(inR, inR, 180, 90, vdiv)
        Dim P3() As sGMPoint = PathFromArcUsingUnitInterval(inR, inR, 270, 180, vdiv)
        Dim P4() As sGMPoint = PathFromArcUsingUnitInterval(inR, inR, 0, 90, vdiv)

        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(P1, P2, P3, P4, vdiv, vdiv)

        MeshCircleInQuads = GenerateMeshFromPointArray(Pts, True, inDispTag)

    End Function

    ''' <summary>
    ''' Works like MeshStraightCircleSegment but straightens the outer edge instead. The end points
    ''' of the inR2 arc are kept for the radial edges, and the arc is then replaced by the chord
    ''' between them, resampled with vdiv.
    ''' </summary>
    Public Function MeshCircleStraightSegment(inR1 As Double, inR2 As Double, inT1 As Double,
                                      inT2 As Double, inDivT As Long,
                                      inDivR As Long) As sGMArea()

        Dim ndiv As Long
        Dim udiv(), vdiv() As Double
        Dim Lin As sGMLine
        Dim P1(), P2(), P3(), P4() As sGMPoint

        udiv = GenerateRegularInterval(0, 1, inDivR)
        vdiv = GenerateRegularInterval(0, 1, inDivT)

        P1 = PathFromArcUsingUnitInterval(inR1, inR1, inT1, inT2, vdiv)
        P2 = PathFromArcUsingUnitInterval(inR2, inR2, inT1, inT2, vdiv)

        ndiv = UBound(P1)

        Lin.Pt1 = P1(1)
        Lin.Pt2 = P2(1)

        P3 = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin.Pt1 = P1(ndiv)
        Lin.Pt2 = P2(ndiv)

        P4 = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin.Pt1 = P2(1)
        Lin.Pt2 = P2(ndiv)
        P2 = PathFromLineUsingUnitInterval(Lin, vdiv)

        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(P3, P4, P1, P2, udiv, vdiv)

        MeshCircleStraightSegment = GenerateMeshFromPointArray(Pts, True, "")

    End Function

#End Region

#Region " Meshing Of Junctions "

    ''' <summary>
    ''' Meshes a wall of thickness inWallT following an inW by inH rectangle with rounded corners of
    ''' hole radius inR, built from straight strips and quarter-round corner pieces. The right strip
    ''' and its two corners are built first, and that set is duplicated and turned for the left
    ''' side; the top and bottom strips go in last. Li = inR + inWallT is the outer corner radius,
    ''' so DX and DY are the straight lengths left between the corners.
    ''' </summary>
    Public Function MeshRoundedRectRoundedHole(inW As Double, inH As Double, inWallT As Double, inR As Double,
                                               inDivW As Long, inDivH As Long, inDivT As Long, inDivR As Long,
                                               Optional inTh As Double = 0) As sGMArea()

        Dim Li, DX, DY As Double
        Dim RMesh As New sGMAreas
        Dim GMAs As New sGMAreas
        Dim NQuads As Long

        ReDim GMAs.Areas(NQuads)

        Li = inR + inWallT
        DY = inH - 2 * Li
        DX = inW - 2 * Li

        NQuads = Int(inDivT / 3)

        RMesh.Areas = MeshRectangleInQuads(inWallT, DY, inDivT, inDivH)

        RMesh.Move(0.5 * (inW - inWallT), 0, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Each corner piece is an annular sector from inR to Li spanning 90 degrees. It has inDivR
        ' angular and inDivT radial divisions, so its radial count matches the strips' thickness
        ' divisions. It is turned with RotateAboutZ and moved to the corner centre.
        RMesh.Areas = MeshCircleSegment(inR, Li, -45, 45, inDivR, inDivT)
        RMesh.RotateAboutZ(0.707, -0.707)
        RMesh.Move(0.5 * inW - Li, 0.5 * inH - Li, 0)

        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.Areas = MeshCircleSegment(inR, Li, -45, 45, inDivR, inDivT)
        RMesh.RotateAboutZ(0.707, 0.707)

        RMesh.Move(0.5 * inW - Li, -(0.5 * inH - Li), 0)

        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Copies everything built so far, the right side, to produce the left side.
        RMesh = GMAs.Duplicate
        RMesh.RotateAboutZ(-1, 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.Areas = MeshRectangleInQuads(DX, inWallT, inDivW, inDivT)

        RMesh.Move(0, 0.5 * (inH - inWallT), 0)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        RMesh.Areas = MeshRectangleInQuads(DX, inWallT, inDivW, inDivT)

        RMesh.Move(0, 0.5 * -(inH - inWallT), 0)

        GMAs.AddAreas(RMesh.Duplicate.Areas)

        MeshRoundedRectRoundedHole = GMAs.Areas

    End Function

    ''' <summary>
    ''' Meshes a transition from an inW by inH rectangular tube at X = 0 to a pipe of radius inR at
    ''' X = inL as four lofted patches. Each patch runs from one tube side to a 90-degree arc (-45
    ''' to 45). The four patches are turned about X by 0, 180, 90 and 270 degrees. el, inDivT/4
    ''' rounded to a Long, is the division count along every side and arc.
    ''' </summary>
    Public Function MeshTubeToPipeJunction(inW As Double, inH As Double, inR As Double, inL As Double,
                                           inDivT As Long, inDivL As Long, Optional inDispTag As String = "") As sGMArea()

        Dim el As Long = inDivT / 4
        Dim GMAs As New sGMAreas
        Dim sGMAs As New sGMAreas

        GMAs.Areas = MeshSurfaceFromLineToArc(inH, inW / 2, inR, inL, el, inDivL, 0, -45, 45, inDispTag)

        sGMAs.AddAreas(GMAs.Areas)
        GMAs.Areas = MeshSurfaceFromLineToArc(inH, inW / 2, inR, inL, el, inDivL, 0, -45, 45, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(PI))
        sGMAs.AddAreas(GMAs.Areas)

        GMAs.Areas = MeshSurfaceFromLineToArc(inW, inH / 2, inR, inL, el, inDivL, 0, -45, 45, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(PI / 2))
        sGMAs.AddAreas(GMAs.Areas)

        GMAs.Areas = MeshSurfaceFromLineToArc(inW, inH / 2, inR, inL, el, inDivL, 0, -45, 45, inDispTag)
        GMAs.TransformByMatrix(sMatrix.RotationX(3 * PI / 2))
        sGMAs.AddAreas(GMAs.Areas)

        MeshTubeToPipeJunction = sGMAs.Areas

    End Function

    ''' <summary>
    ''' A full 0-to-360 arc at each end gives one loft around the whole circumference, from radius
    ''' inR1 at X = 0 to inR2 at X = inL.
    ''' </summary>
    Public Function MeshPipeToPipeJunction(inR1 As Double, inR2 As Double, inL As Double, inDivT As Long,
                                           inDivL As Long, Optional inDispTag As String = "") As sGMArea()

        MeshPipeToPipeJunction = MeshSurfaceFromArcToArc(inR1, inR2, inL, inDivT, inDivL, 0, 360, inDispTag)

    End Function

    ''' <summary>
    ''' Meshes the transition between an inW1 by inH1 tube at X = 0 and an inW2 by inH2 tube at X =
    ''' inL as four ruled surfaces, one per side. In the coordinates used here y runs along the
    ''' height and z across the width. The right and left sides therefore use inDivH, and the top
    ''' and bottom use inDivW.
    ''' </summary>
    Public Function MeshTubeToTubeJunction(inW1 As Double, inH1 As Double, inW2 As Double,
                                           inH2 As Double, inL As Double, inDivW As Long,
                                           inDivH As Long, inDivL As Long,
                                           Optional inTh As Double = 0) As sGMArea()

        Dim Lin1, Lin2 As sGMLine
        Dim ndiv As Long
        Dim RMesh As New sGMAreas
        Dim GMAs As New sGMAreas

        ReDim GMAs.Areas(ndiv)

        ' Right Side
        Lin1 = New sGMLine(0, -0.5 * inH1, 0.5 * inW1, 0, 0.5 * inH1, 0.5 * inW1)
        Lin2 = New sGMLine(inL, -0.5 * inH2, 0.5 * inW2, inL, 0.5 * inH2, 0.5 * inW2)

        RMesh.Areas = MeshSurfaceFromLineToLine(Lin1, Lin2, inDivL, inDivH)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Left Side
        Lin1 = New sGMLine(0, 0.5 * inH1, -0.5 * inW1, 0, -0.5 * inH1, -0.5 * inW1)
        Lin2 = New sGMLine(inL, 0.5 * inH2, -0.5 * inW2, inL, -0.5 * inH2, -0.5 * inW2)

        RMesh.Areas = MeshSurfaceFromLineToLine(Lin1, Lin2, inDivL, inDivH)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Top Side
        Lin1 = New sGMLine(0, 0.5 * inH1, 0.5 * inW1, 0, 0.5 * inH1, -0.5 * inW1)
        Lin2 = New sGMLine(inL, 0.5 * inH2, 0.5 * inW2, inL, 0.5 * inH2, -0.5 * inW2)

        RMesh.Areas = MeshSurfaceFromLineToLine(Lin1, Lin2, inDivL, inDivW)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        ' Bottom Side
        Lin1 = New sGMLine(0, -0.5 * inH1, -0.5 * inW1, 0, -0.5 * inH1, 0.5 * inW1)
        Lin2 = New sGMLine(inL, -0.5 * inH2, -0.5 * inW2, inL, -0.5 * inH2, 0.5 * inW2)

        RMesh.Areas = MeshSurfaceFromLineToLine(Lin1, Lin2, inDivL, inDivW)
        GMAs.AddAreas(RMesh.Duplicate.Areas)

        MeshTubeToTubeJunction = GMAs.Areas

    End Function
#End Region

#Region " Meshing Surfaces Between Lines And Arcs "

    ''' <summary>
    ''' Meshes the bilinear surface spanned by two lines. P1 joins their start points and P2 their
    ''' end points, each with inDivX divisions, while the lines themselves form the other two sides
    ''' with inDivY divisions. The lines need to run in the same sense so that their matching ends
    ''' pair up as corners.
    ''' </summary>
    Public Function MeshSurfaceFromLineToLine(inLine1 As sGMLine, inLine2 As sGMLine,
                                              inDivX As Long, inDivY As Long, Optional inTh As Double = 0) As sGMArea()

        Dim Lin As sGMLine
        Dim udiv() As Double = GenerateRegularInterval(0, 1, inDivX)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, inDivY)

        Lin.Pt1 = inLine1.Pt1
        Lin.Pt2 = inLine2.Pt1

        Dim P1() As sGMPoint = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin.Pt1 = inLine1.Pt2
        Lin.Pt2 = inLine2.Pt2

        Dim P2() As sGMPoint = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin = inLine1

        Dim P3() As sGMPoint = PathFromLineUsingUnitInterval(Lin, vdiv)

        Lin = inLine2

        Dim P4() As sGMPoint = PathFromLineUsingUnitInterval(Lin, vdiv)
        Dim ps(,) As sGMPoint = GenPointsInRegionFromBoundary(P1, P2, P3, P4, udiv, vdiv)

        ' The mesh uses the default winding and no display tag.
        MeshSurfaceFromLineToLine = GenerateMeshFromPointArray(ps)

    End Function

    ''' <summary>
    ''' Meshes a patch from a straight segment at X = 0 to a circular arc at X = inL. The segment
    ''' runs along Y from -inHy/2 to +inHy/2 at Z = inZ0. The arc of radius inR, from inT1 to inT2
    ''' degrees, is made in XY, given a quarter turn about Y into a plane normal to X, and moved to
    ''' X = inL. The connecting sides join the segment ends to the arc ends, so the corners
    ''' coincide.
    ''' </summary>
    Public Function MeshSurfaceFromLineToArc(inHy As Double, inZ0 As Double, inR As Double,
                                             inL As Double, inDivH As Long, inDivL As Long,
                                             Optional inY0 As Double = 0,
                                             Optional inT1 As Double = -45,
                                             Optional inT2 As Double = 45,
                                             Optional inDispTag As String = "") As sGMArea()

        Dim eh As Long
        Dim Lin As sGMLine
        Dim udiv() As Double = GenerateRegularInterval(0, 1, inDivL)
        Dim vdiv() As Double = GenerateRegularInterval(0, 1, inDivH)

        Dim Points1, Points2, Points3, Points5 As sGMPoints

        Points5.Points = GenPathCircleArcXY(inR, inT1, inT2, inDivH)
        Points5.TransformByMatrix(sMatrix.RotationY(PI / 2))
        Points5.Move(inL, 0, 0)

        ' eh is the arc's last index, inDivH + 1.
        eh = Points5.Points.GetUpperBound(0)

        Lin.Pt1.Model.X = 0
        Lin.Pt1.Model.Y = -inHy / 2
        Lin.Pt1.Model.Z = inZ0
        Lin.Pt2 = Points5.Points(1)
        Points1.Points = PathFromLineUsingUnitInterval(Lin, udiv)

        ' Only Y changes here; X = 0 and Z = inZ0 carry over from the first side.
        Lin.Pt1.Model.Y = +inHy / 2
        Lin.Pt2 = Points5.Points(eh)
        Points2.Points = PathFromLineUsingUnitInterval(Lin, udiv)

        Lin = New sGMLine(0, -inHy / 2, inZ0, 0, inHy / 2, inZ0)
        Points3.Points = PathFromLineUsingUnitInterval(Lin, vdiv)

        Dim Pts(,) As sGMPoint = GenPointsInRegionFromBoundary(Points1.Points, Points2.Points, Points3.Points, Points5.Points, udiv, vdiv)

        Dim sGMAreas As New sGMAreas

        sGMAreas.Areas = GenerateMeshFromPointArray(Pts, True, inDispTag)

        MeshSurfaceFromLineToArc = sGMAreas.Areas


    End Function

    ''' <summary>
    ''' Lofts between an arc of radius inR1 at X = 0 and an arc of radius inR2 at X = inL, both
    ''' spanning inT1 to inT2 degrees in planes normal to X. Both arcs use inDivT, so ead indexes
    ''' the last point of each, and the connecting sides join matching end points.
    ''' </summary>
    Public Function MeshSurfaceFromArcToArc(inR1 As Double, inR2 As Double, inL As Double,
                                            inDivT As Long, inDivL As Long,
                                            Optional inT1 As Double = -45, Optional inT2 As Double = 45,
                                            Optional inDispTag As String = "") As sGMArea()

        Dim ead As Long
        Dim Lin As sGMLine
        Dim Ut() As Double = GenerateRegularInterval(0, 1, inDivL)
        Dim Vt() As Double = GenerateRegularInterval(0, 1, inDivT)

        Dim Points1, Points2, Points3, Points4 As sGMPoints


        Points4.Points = GenPathCircleArcXY(inR2, inT1, inT2, inDivT)

        Points4.TransformByMatrix(sMatrix.RotationY(PI / 2))

        Points4.Move(inL, 0, 0)

        ead = UBound(Points4.Points)
        Points3.Points = GenPathCircleArcXY(inR1, inT1, inT2, inDivT)
        Points3.TransformByMatrix(sMatrix.RotationY(PI / 2))
        Lin.Pt1 = Points3.Points(1)
        Lin.Pt2 = Points4.Points(1)
        Points1.Points = PathFromLineUsingUnitInterval(Lin, Ut)

        Lin.Pt1 = Points3.Points(ead)
        Lin.Pt2 = Points4.Points(ead)
        Points2.Points = PathFromLineUsingUnitInterval(Lin, Ut)

        MeshSurfaceFromArcToArc = GenerateMeshFromPointArray(GenPointsInRegionFromBoundary(Points1.Points, Points2.Points, Points3.Points, Points4.Points, Ut, Vt), True, inDispTag)

    End Function
#End Region

#Region " Meshing Factors And Other Sub Functions "

    ''' <summary>
    ''' Returns the number of divisions for a length inL at target size inMeshSize, rounded up to a
    ''' multiple of MultipleOf and never below inMinDiv; a size of 0 is treated as 1. The ratio is
    ''' rounded to a whole number, and the rounded quotient is compared with the exact one to round
    ''' up. For example, 10/1.5 rounds to 7; with MultipleOf 2, 3.5 rounds to 4 and gives 8, while
    ''' 5/2 rounds to 2, is raised to 3 and gives 6.
    ''' </summary>
    Public Function CalculateDivLForMeshSize(inL As Double, inMeshSize As Double, inMinDiv As Integer, Optional MultipleOf As Integer = 1) As Integer

        Dim Li, ldiv As Integer
        Dim Div As Double

        If inMeshSize = 0 Then inMeshSize = 1
        Li = CInt(inL / inMeshSize)

        ldiv = Li / MultipleOf

        Div = Li / MultipleOf

        If ldiv < Div Then
            ldiv = (ldiv + 1) * MultipleOf
        Else
            ldiv = (ldiv) * MultipleOf
        End If

        ' The minimum is applied after rounding, so it need not be a multiple of MultipleOf.
        If ldiv < inMinDiv Then ldiv = inMinDiv

        CalculateDivLForMeshSize = ldiv

    End Function

    ''' <summary>
    ''' Uses the arc length, inR times the angle span in radians, as the length; the sign of the
    ''' span is ignored.
    ''' </summary>
    Public Function CalculateDivTForMeshSize(inR As Double, inT1 As Double, inT2 As Double,
                                             inMeshSize As Double, inMinDiv As Integer, Optional MultipleOf As Integer = 1) As Integer

        Dim Tdiv As Integer

        Tdiv = CalculateDivLForMeshSize(inR * cApp.DegToRadDouble(Abs(inT2 - inT1)), inMeshSize, inMinDiv, MultipleOf)

        CalculateDivTForMeshSize = Tdiv

    End Function

    ''' <summary>
    ''' Transforms points with the matrix mVectors gives for taking global Z onto the line's
    ''' direction, so a profile drawn in XY is turned to lie across the line. The input array goes
    ''' into the sGMPoints as a reference, not a copy, which is why callers pass a clone.
    ''' </summary>
    Public Function TransformPointsFromGlobalZToLine(inLine As sGMLine, inPts() As sGMPoint) As sGMPoint()

        Dim m As sMatrix
        Dim pts As New sGMPoints

        m = mVectors.GetMatrixForGlobalZToVector(inLine.GetDirectionVector)

        pts.Points = inPts
        pts.TransformByMatrix(m)

        TransformPointsFromGlobalZToLine = pts.Points

    End Function

    Public Function TransformPointsFromGlobalToPlane(inPt1 As sGMPoint, inPt0 As sGMPoint, inPt2 As sGMPoint, inPts() As sGMPoint) As sGMPoint()

        Dim pts As New sGMPoints

        TransformPointsFromGlobalToPlane = pts.Points

    End Function

    ''' <summary>
    ''' Returns three points in slots 1 to 3 for two lines that share an end point: the far end of
    ''' Lin1, the shared point, then the far end of Lin2. Ends within 0.001 of each other count as
    ''' shared. The pairs are tested in a fixed order and the first match wins; if no pair is that
    ''' close, the function returns Nothing.
    ''' </summary>
    Public Function PointListFrom2ConnectedLines(Lin1 As sGMLine, Lin2 As sGMLine) As sGMPoint()

        Dim d(3) As Single
        Dim i As Integer
        Dim tol As Single = 0.001

        d(0) = LengthPt1Pt2(Lin1.Pt1, Lin2.Pt1)
        d(1) = LengthPt1Pt2(Lin1.Pt1, Lin2.Pt2)
        d(2) = LengthPt1Pt2(Lin1.Pt2, Lin2.Pt1)
        d(3) = LengthPt1Pt2(Lin1.Pt2, Lin2.Pt2)

        i = 3

        If d(0) <= tol Then
            Dim sGMPoints(i) As sGMPoint
            sGMPoints(1) = Lin1.Pt2
            sGMPoints(2) = Lin1.Pt1
            sGMPoints(3) = Lin2.Pt2
            PointListFrom2ConnectedLines = sGMPoints
        ElseIf d(1) <= tol Then
            Dim sGMPoints(i) As sGMPoint
            sGMPoints(1) = Lin1.Pt2
            sGMPoints(2) = Lin1.Pt1
            sGMPoints(3) = Lin2.Pt1
            PointListFrom2ConnectedLines = sGMPoints
        ElseIf d(2) <= tol Then
            Dim sGMPoints(i) As sGMPoint
            sGMPoints(1) = Lin1.Pt1
            sGMPoints(2) = Lin1.Pt2
            sGMPoints(3) = Lin2.Pt2
            PointListFrom2ConnectedLines = sGMPoints
        ElseIf d(3) <= tol Then
            Dim sGMPoints(i) As sGMPoint
            sGMPoints(1) = Lin1.Pt1
            sGMPoints(2) = Lin1.Pt2
            sGMPoints(3) = Lin2.Pt1
            PointListFrom2ConnectedLines = sGMPoints
        End If

    End Function

    ''' <summary>
    ''' Turns n points in slots 1..n into n-1 lines in slots 1..n-1, each running from point i to
    ''' point i+1 and tagged with inMembTag.
    ''' </summary>
    Public Function ConvertPointsToLines(InPoints() As sGMPoint, Optional inMembTag As String = "") As sGMLine()

        Dim NVert As Long = UBound(InPoints)
        Dim LayLi() As sGMLine
        Dim i As Long

        ReDim LayLi(NVert - 1)

        For i = 1 To NVert - 1
            LayLi(i).Pt1 = InPoints(i)
            LayLi(i).Pt2 = InPoints(i + 1)
            LayLi(i).MembTag = inMembTag
        Next

        ConvertPointsToLines = LayLi

    End Function

    Public Function LengthPt1Pt2(inPt1 As sGMPoint, inPt2 As sGMPoint) As Double

        LengthPt1Pt2 = Sqrt((inPt2.Model.X - inPt1.Model.X) ^ 2 + (inPt2.Model.Y - inPt1.Model.Y) ^ 2 + (inPt2.Model.Z - inPt1.Model.Z) ^ 2)

    End Function

    ''' <summary>
    ''' Moves the quads so the first point of the first quad sits at the origin. It then rotates
    ''' them with the matrix mVectors gives for taking the normal of the plane through that quad's
    ''' first three points onto global Z. With no quads, or a first quad of two or fewer points,
    ''' inQuads is returned unchanged.
    ''' </summary>
    Public Function RemeshQuadsForPointsInPlane(inQuads As sGMAreas, inPts As sGMPoints) As sGMAreas

        Dim MainPLane As sPlane
        Dim Pt0 As sPoint3D

        If inQuads.Count > 0 Then

            If inQuads(1).Points.Count > 2 Then

                With inQuads(1)

                    MainPLane = New sPlane(.Points(1).Model, .Points(2).Model, .Points(3).Model)
                    Pt0 = .Points(1).Model

                End With

                inQuads.Move(-Pt0.X, -Pt0.Y, -Pt0.Z)
                inQuads.TransformByMatrix(mVectors.GetMatrixForVectorToGlobalZ(MainPLane.UnitNormal))

            End If

        End If

        RemeshQuadsForPointsInPlane = inQuads

    End Function
#End Region

End Module
