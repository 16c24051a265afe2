Option Strict Off
Option Explicit On

''' <summary>
''' 3D polyline (a bar or tendon centre line): its points (1-based), a size Factor and its tags.
''' The Make* shapes are tie bars drawn in the XY plane from the origin, corners rounded to the bend
''' radius.
''' </summary>
Public Structure sGMPline
    Public Points As sGMPoints
    Public Factor As Double
    Public DispTag As String
    Public XMLTag As String

    ''' <summary>
    ''' Segments per quarter turn of a rounded corner.
    ''' </summary>
    Private Const ArcSegs As Integer = 4

    Public Sub New(ByVal inCount As Integer)
        Points = New sGMPoints(inCount)
    End Sub

    ''' <summary>
    ''' Two-point polyline along a plan line, at its LevelZ.
    ''' </summary>
    Public Sub New(ByVal inLine As sLine2D)
        Me.New(2)
        Points.Points(1) = New sGMPoint(inLine.Pt1.X, inLine.Pt1.Y, inLine.LevelZ)
        Points.Points(2) = New sGMPoint(inLine.Pt2.X, inLine.Pt2.Y, inLine.LevelZ)
        DispTag = inLine.DispTag
    End Sub

    ''' <summary>
    ''' A plan polyline at Z = 0.
    ''' </summary>
    Public Sub New(ByVal inPline As sPolyLine2D)
        Me.New(inPline.Points.Count)
        For i As Integer = 1 To inPline.Points.Count
            Points.Points(i) = New sGMPoint(inPline.Points.Points(i).X, inPline.Points.Points(i).Y, 0)
        Next
        DispTag = inPline.DispTag
    End Sub

    Public Function Duplicate() As sGMPline
        Duplicate = Me
        Duplicate.Points = Points.Duplicate
    End Function

    Public Function ComputeLength() As Double
        For i As Integer = 1 To Points.Count - 1
            ComputeLength += Points.Points(i).Model.DistanceFromPoint(Points.Points(i + 1).Model)
        Next
    End Function

    ''' <summary>
    ''' The polyline seen from above (model X, Y), at the mean Z.
    ''' </summary>
    Public Function ToPLine2D() As sPolyLine2D
        Dim n As Integer = Points.Count
        ToPLine2D = New sPolyLine2D(n)
        Dim z As Double
        For i As Integer = 1 To n
            ToPLine2D.Points.Points(i) = New sPoint2D(Points.Points(i).Model.X, Points.Points(i).Model.Y, Points.Points(i).Model.Z)
            z += Points.Points(i).Model.Z
        Next
        If n > 0 Then ToPLine2D.LevelZ = z / n
        ToPLine2D.DispTag = DispTag
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Points.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        Points.Scale(inSx, inSy, inSz)
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        Points.RotateAboutZ(inCX, inCY)
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        Points.TransformByMatrix(inMat)
    End Sub

    ''' <summary>
    ''' Sets the points from the corner run (x, y pairs), each inner corner rounded with radius
    ''' inR (corners too tight for inR keep a sharp point).
    ''' </summary>
    Private Sub SetFromCorners(ByVal inXY() As Double, ByVal inR As Double)
        Dim n As Integer = inXY.Length \ 2
        Dim pts As New List(Of sPoint2D)
        For i As Integer = 0 To n - 1
            Dim p As New sPoint2D(inXY(2 * i), inXY(2 * i + 1))
            If i = 0 Or i = n - 1 Or inR <= 0 Then
                pts.Add(p)
                Continue For
            End If
            Dim a As New sPoint2D(inXY(2 * i - 2), inXY(2 * i - 1)), c As New sPoint2D(inXY(2 * i + 2), inXY(2 * i + 3))
            Dim u1x As Double = a.X - p.X, u1y As Double = a.Y - p.Y, u2x As Double = c.X - p.X, u2y As Double = c.Y - p.Y
            Dim l1 As Double = Math.Sqrt(u1x ^ 2 + u1y ^ 2), l2 As Double = Math.Sqrt(u2x ^ 2 + u2y ^ 2)
            If l1 = 0 Or l2 = 0 Then Continue For
            u1x /= l1 : u1y /= l1 : u2x /= l2 : u2y /= l2
            Dim th As Double = Math.Acos(Math.Max(-1, Math.Min(1, u1x * u2x + u1y * u2y))) ' corner angle
            Dim t As Double = inR / Math.Tan(th / 2) ' tangent length
            If th < 0.000001 Or th > Math.PI - 0.000001 Or t > Math.Min(l1, l2) Then
                pts.Add(p)
                Continue For
            End If
            Dim bx As Double = u1x + u2x, by As Double = u1y + u2y, bl As Double = Math.Sqrt(bx ^ 2 + by ^ 2)
            Dim d As Double = inR / Math.Sin(th / 2)
            Dim cx As Double = p.X + bx / bl * d, cy As Double = p.Y + by / bl * d
            Dim s1 As Double = Math.Atan2(p.Y + u1y * t - cy, p.X + u1x * t - cx)
            Dim s2 As Double = Math.Atan2(p.Y + u2y * t - cy, p.X + u2x * t - cx)
            Dim sweep As Double = s2 - s1
            While sweep > Math.PI : sweep -= 2 * Math.PI : End While
            While sweep < -Math.PI : sweep += 2 * Math.PI : End While
            Dim k As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(sweep) / (Math.PI / 2) * ArcSegs)))
            For j As Integer = 0 To k
                Dim ang As Double = s1 + sweep * j / k
                pts.Add(New sPoint2D(cx + inR * Math.Cos(ang), cy + inR * Math.Sin(ang)))
            Next
        Next
        Points = New sGMPoints(pts.Count)
        For i As Integer = 1 To pts.Count
            Points.Points(i) = New sGMPoint(pts(i - 1).X, pts(i - 1).Y, 0)
        Next
    End Sub

    ''' <summary>
    ''' Hook extension of a tie of bar size inD: six bar diameters.
    ''' </summary>
    Private Shared Function LipLength(ByVal inD As Double) As Double
        Return 6 * inD
    End Function

    ''' <summary>
    ''' L tie: inL1 along +Y up the first leg from its lip, then inL2 along +X; each end carries a
    ''' 90-degree lip of six bar diameters.
    ''' </summary>
    Public Sub MakeLRoundLippedXY(ByVal inL1 As Double, ByVal inL2 As Double, ByVal inD As Double, ByVal inR As Double)
        Dim lp As Double = LipLength(inD)
        SetFromCorners(New Double() {lp, 0, 0, 0, 0, inL1, inL2, inL1, inL2, inL1 - lp}, inR)
    End Sub

    ''' <summary>
    ''' U tie: two legs inLeg long at X = 0 and X = inW joined along Y = 0, each leg end with a lip
    ''' of six bar diameters turned outwards.
    ''' </summary>
    Public Sub MakeURoundLippedXY(ByVal inLeg As Double, ByVal inW As Double, ByVal inD As Double, ByVal inR As Double)
        Dim lp As Double = LipLength(inD)
        SetFromCorners(New Double() {-lp, inLeg, 0, inLeg, 0, 0, inW, 0, inW, inLeg, inW + lp, inLeg}, inR)
    End Sub

    ''' <summary>
    ''' Closed rectangular tie inW by inH from the origin, closing at the top-left corner where both
    ''' ends bend 45 degrees into the rectangle with lips of six bar diameters.
    ''' </summary>
    Public Sub MakeRectRoundLiped45XY(ByVal inW As Double, ByVal inH As Double, ByVal inD As Double, ByVal inR As Double)
        Dim lp As Double = LipLength(inD) * Math.Sqrt(0.5)
        SetFromCorners(New Double() {lp, inH - lp, 0, inH, 0, 0, inW, 0, inW, inH, 0, inH, lp, inH - lp}, inR)
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = If(XMLTag = "", "Pline3D", XMLTag)
        With inFile
            .WriteNodeStart(inTag, inTabs)
            .WriteValueLine("Factor", cApp.DblToStr(Factor), inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            For i As Integer = 1 To Points.Count
                Dim p As sPoint3D = Points.Points(i).Model
                .WriteAttributeLine("Pt", inTabs + 1, New String() {"X", cApp.DblToStr(p.X), "Y", cApp.DblToStr(p.Y), "Z", cApp.DblToStr(p.Z)})
            Next
            .WriteNodeEnd(inTag, inTabs)
        End With
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Points = New sGMPoints(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Factor" : Factor = inFile.ValDouble
                Case "DispTag" : DispTag = inFile.ValString
                Case "Pt", "Point" : Points.Add(New sGMPoint(inFile.AttributesDouble(",")))
                Case inEndTag : Exit While
            End Select
        End While
        Return True
    End Function
End Structure
