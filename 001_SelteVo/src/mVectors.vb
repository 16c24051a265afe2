Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Vector and line helpers shared by the 2D and 3D geometry types, and the XML readers/writers of
''' 3D faces.
''' </summary>
Public Module mVectors

    ''' <summary>
    ''' Distance from inPt to the segment inA-inB (to the nearer end beyond the segment).
    ''' </summary>
    Public Function PointDistFromLineSegment2D(ByVal inPt As sPoint2D, ByVal inA As sPoint2D, ByVal inB As sPoint2D) As Double
        Dim dx As Double = inB.X - inA.X, dy As Double = inB.Y - inA.Y
        Dim L2 As Double = dx * dx + dy * dy
        If L2 = 0 Then Return inPt.DistanceFromPoint(inA)
        Dim t As Double = ((inPt.X - inA.X) * dx + (inPt.Y - inA.Y) * dy) / L2
        t = Math.Max(0, Math.Min(1, t))
        Return inPt.DistanceFromPoint(New sPoint2D(inA.X + t * dx, inA.Y + t * dy))
    End Function

    ''' <summary>
    ''' Distance from inPt to the infinite line through inA and inB.
    ''' </summary>
    Public Function PointDistFromRay2D(ByVal inPt As sPoint2D, ByVal inA As sPoint2D, ByVal inB As sPoint2D) As Double
        Dim dx As Double = inB.X - inA.X, dy As Double = inB.Y - inA.Y
        Dim L As Double = Math.Sqrt(dx * dx + dy * dy)
        If L = 0 Then Return inPt.DistanceFromPoint(inA)
        Return Math.Abs((inPt.X - inA.X) * dy - (inPt.Y - inA.Y) * dx) / L
    End Function

    ''' <summary>
    ''' Intersect (0) when the segments cross or touch, with the point in outPts(1); OutofSegment
    ''' when only the extended lines meet (point still given); SameRay when collinear; Parallel.
    ''' </summary>
    Public Function SegmentIntersection2D(ByVal inL1 As sLine2D, ByVal inL2 As sLine2D, Optional ByRef outPts() As sPoint2D = Nothing) As LineLineChecks
        ReDim outPts(1)
        Dim tol As Double = Math.Max(cApp.Tol.PointMerge, cApp.Tol.LineIntersect)
        Dim d1x As Double = inL1.GetDx, d1y As Double = inL1.GetDy
        Dim d2x As Double = inL2.GetDx, d2y As Double = inL2.GetDy
        Dim L1 As Double = inL1.Length, L2 As Double = inL2.Length
        If L1 = 0 Or L2 = 0 Then Return LineLineChecks.CanNotIntersect
        Dim den As Double = d1x * d2y - d1y * d2x
        If Math.Abs(den) <= 0.000000001 * L1 * L2 Then
            If PointDistFromRay2D(inL2.Pt1, inL1.Pt1, inL1.Pt2) <= tol Then Return LineLineChecks.SameRay
            Return LineLineChecks.Parallel
        End If
        Dim ex As Double = inL2.Pt1.X - inL1.Pt1.X, ey As Double = inL2.Pt1.Y - inL1.Pt1.Y
        Dim t As Double = (ex * d2y - ey * d2x) / den
        Dim u As Double = (ex * d1y - ey * d1x) / den
        outPts(1) = New sPoint2D(inL1.Pt1.X + t * d1x, inL1.Pt1.Y + t * d1y)
        If t >= -tol / L1 And t <= 1 + tol / L1 And u >= -tol / L2 And u <= 1 + tol / L2 Then
            Return LineLineChecks.Intersect
        End If
        Return LineLineChecks.OutofSegment
    End Function

    ''' <summary>
    ''' Angle in radians from inL1 to inL2, in -pi..pi; with inUndirected, the angle between the
    ''' two lines regardless of their sense, in 0..pi/2.
    ''' </summary>
    Public Function AngleBetweenLinesIn2D(ByVal inL1 As sLine2D, ByVal inL2 As sLine2D, Optional ByVal inUndirected As Boolean = False) As Double
        Dim a As Double = inL2.AngleRad - inL1.AngleRad
        While a > Math.PI : a -= 2 * Math.PI : End While
        While a <= -Math.PI : a += 2 * Math.PI : End While
        If inUndirected Then
            a = Math.Abs(a)
            If a > Math.PI / 2 Then a = Math.PI - a
        End If
        Return a
    End Function

    ''' <summary>
    ''' Unit-length ray from inCorner along the bisector of the corner inA-inCorner-inB.
    ''' </summary>
    Public Function GetBisectorRay(ByVal inA As sPoint2D, ByVal inCorner As sPoint2D, ByVal inB As sPoint2D) As sLine2D
        Dim a1 As Double = Math.Atan2(inA.Y - inCorner.Y, inA.X - inCorner.X)
        Dim a2 As Double = Math.Atan2(inB.Y - inCorner.Y, inB.X - inCorner.X)
        Dim ux As Double = Math.Cos(a1) + Math.Cos(a2), uy As Double = Math.Sin(a1) + Math.Sin(a2)
        Dim L As Double = Math.Sqrt(ux * ux + uy * uy)
        If L < 0.000000001 Then
            ' Straight through: the bisector is the normal.
            ux = -Math.Sin(a1) : uy = Math.Cos(a1)
        Else
            ux /= L : uy /= L
        End If
        Return New sLine2D(inCorner.X, inCorner.Y, inCorner.X + ux, inCorner.Y + uy)
    End Function

    Public Function CheckThreePointsColinear2D(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D) As Boolean
        Dim d As Double = Math.Max(inPt1.DistanceFromPoint(inPt2), Math.Max(inPt2.DistanceFromPoint(inPt3), inPt1.DistanceFromPoint(inPt3)))
        If d <= cApp.Tol.PointMerge Then Return True
        ' The odd point's distance from the line through the two farthest apart.
        If inPt1.DistanceFromPoint(inPt3) >= d Then Return PointDistFromRay2D(inPt2, inPt1, inPt3) <= cApp.Tol.PointMerge
        If inPt1.DistanceFromPoint(inPt2) >= d Then Return PointDistFromRay2D(inPt3, inPt1, inPt2) <= cApp.Tol.PointMerge
        Return PointDistFromRay2D(inPt1, inPt2, inPt3) <= cApp.Tol.PointMerge
    End Function

    ''' <summary>
    ''' The same test on the X, Y of 3D points.
    ''' </summary>
    Public Function CheckThreePointsColinear2D(ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D) As Boolean
        Return CheckThreePointsColinear2D(inPt1.ToPoint2D, inPt2.ToPoint2D, inPt3.ToPoint2D)
    End Function

    ''' <summary>
    ''' Row-vector matrix (p * M) that turns global Z onto the direction of inV, global X onto the
    ''' level direction Z x inV and global Y onto inV x (Z x inV): a face whose normal is inV, turned
    ''' back by GetMatrixForVectorToGlobalZ, keeps its level edges along X and its upright ones in Y.
    ''' </summary>
    Public Function GetMatrixForGlobalZToVector(ByVal inV As sVector3) As sMatrix
        Dim x As Double = inV.X, y As Double = inV.Y, z As Double = inV.Z
        Dim L As Double = Math.Sqrt(x * x + y * y + z * z)
        Dim M As New sMatrix
        If L = 0 Then Return M
        x /= L : y /= L : z /= L
        Dim s As Double = Math.Sqrt(x * x + y * y) ' sin of the turn
        If s < 0.000000001 Then
            If z < 0 Then M.M22 = -1 : M.M33 = -1 ' half turn about X
            Return M
        End If
        ' Rows are the images of global X, Y, Z: X to k = Z x v / s = (-y, x, 0) / s (level),
        ' Y to v x k (up when v is level), Z to v.
        Dim kx As Double = -y / s, ky As Double = x / s
        M.M11 = kx : M.M12 = ky : M.M13 = 0
        M.M21 = -z * ky : M.M22 = z * kx : M.M23 = s
        M.M31 = x : M.M32 = y : M.M33 = z
        Return M
    End Function

    ''' <summary>
    ''' The inverse of GetMatrixForGlobalZToVector: turns the direction of inV onto global Z.
    ''' </summary>
    Public Function GetMatrixForVectorToGlobalZ(ByVal inV As sVector3) As sMatrix
        Dim M As sMatrix = GetMatrixForGlobalZToVector(inV)
        sMatrix.Transpose(M)
        Return M
    End Function

    ''' <summary>
    ''' Whole numbers in a list split by spaces or commas, from index 1: " 2 5 8" gives {0, 2, 5, 8}.
    ''' </summary>
    Public Function ParseListToArray(ByVal inList As String) As Integer()
        Dim parts() As String = If(inList, "").Split(New Char() {" "c, ","c, ";"c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
        Dim r(parts.Length) As Integer
        For i As Integer = 1 To parts.Length
            r(i) = CInt(Val(parts(i - 1)))
        Next
        Return r
    End Function

    ''' <summary>
    ''' Wraps a flat mesh onto a cylinder of radius inR about the X axis: the mesh's X range maps to
    ''' inX1..inX2 along the axis and its Y range to the angles inAng1..inAng2 (degrees).
    ''' </summary>
    Public Function WrapMeshOnCylinder(ByVal inAreas() As sGMArea, ByVal inR As Double, ByVal inAng1 As Double, ByVal inAng2 As Double,
                                       ByVal inX1 As Double, ByVal inX2 As Double) As sGMArea()
        If inAreas Is Nothing Then Return inAreas
        Dim n As Integer = inAreas.GetUpperBound(0)
        Dim first As Boolean = True
        Dim minX, maxX, minY, maxY As Double
        For i As Integer = 1 To n
            For j As Integer = 1 To inAreas(i).Points.Count
                Dim p As sPoint3D = inAreas(i).Points.Points(j).Model
                If first Then
                    minX = p.X : maxX = p.X : minY = p.Y : maxY = p.Y : first = False
                Else
                    minX = Math.Min(minX, p.X) : maxX = Math.Max(maxX, p.X)
                    minY = Math.Min(minY, p.Y) : maxY = Math.Max(maxY, p.Y)
                End If
            Next
        Next
        Dim wX As Double = If(maxX > minX, maxX - minX, 1), wY As Double = If(maxY > minY, maxY - minY, 1)
        Dim r(n) As sGMArea
        For i As Integer = 1 To n
            r(i) = inAreas(i).Duplicate
            For j As Integer = 1 To r(i).Points.Count
                Dim p As sPoint3D = r(i).Points.Points(j).Model
                Dim ax As Double = inX1 + (p.X - minX) / wX * (inX2 - inX1)
                Dim th As Double = (inAng1 + (p.Y - minY) / wY * (inAng2 - inAng1)) / cApp.PI180
                Dim rr As Double = inR + p.Z
                r(i).Points.Points(j).Model = New sPoint3D(ax, rr * Math.Cos(th), rr * Math.Sin(th))
            Next
        Next
        Return r
    End Function

    ''' <summary>
    ''' Reads the faces written by WritePolygonToXML: one "Area" node per face, one "Pt" line
    ''' (X, Y, Z) per corner.
    ''' </summary>
    Public Function ReadPolygonFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As sGMAreas
        Dim r As New sGMAreas(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Area" : r.AddArea(ReadMidPlaneFromXML(inFile, "/Area"))
                Case inEndTag, "/Polygon" : Exit While
            End Select
        End While
        Return r
    End Function

    Public Function WritePolygonToXML(ByVal inAreas As sGMAreas, ByVal inTag As String, ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        For i As Integer = 1 To inAreas.Count
            inFile.WriteNodeStart("Area", inTabs + 1)
            With inAreas.Areas(i)
                For j As Integer = 1 To .Points.Count
                    Dim p As sPoint3D = .Points.Points(j).Model
                    inFile.WriteAttributeLine("Pt", inTabs + 2, New String() {"X", cApp.DblToStr(p.X), "Y", cApp.DblToStr(p.Y), "Z", cApp.DblToStr(p.Z)})
                Next
            End With
            inFile.WriteNodeEnd("Area", inTabs + 1)
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' One face: its corners as "Pt" (or "Point") lines of X, Y, Z attributes, up to inEndTag.
    ''' </summary>
    Public Function ReadMidPlaneFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As sGMArea
        Dim r As New sGMArea(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Pt", "Point" : r.Points.Add(New sGMPoint(inFile.AttributesDouble(",")))
                Case "DispTag" : r.DispTag = inFile.ValString
                Case inEndTag, "/MidPlane" : Exit While
            End Select
        End While
        Return r
    End Function

End Module
