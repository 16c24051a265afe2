Imports System.Drawing.Drawing2D

Partial Class xMathCurve

    ''' <summary>
    ''' Points along the smooth GDI+ curve (cardinal spline) through InX(1 .. InTotalPoints),
    ''' flattened to within LengthTol (0.25 when not positive), with points closer than InMinLength
    ''' to the last kept one left out, the end point always kept. Output from OutX(1). Fewer than
    ''' two points give False.
    ''' </summary>
    Private Shared Function MeshBSplinePointsGDI(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double, ByVal LengthTol As Double) As Boolean
        If InTotalPoints < 2 Then Return False
        Dim pts(InTotalPoints - 1) As PointF
        For i As Integer = 1 To InTotalPoints
            pts(i - 1) = New PointF(CSng(InX(i)), CSng(InY(i)))
        Next
        Dim flat() As PointF
        Using path As New GraphicsPath()
            path.AddCurve(pts)
            path.Flatten(New Matrix(), CSng(If(LengthTol > 0, LengthTol, 0.25)))
            flat = path.PathPoints
        End Using
        Dim kept As New List(Of PointF)
        kept.Add(flat(0))
        For i As Integer = 1 To flat.Length - 1
            Dim last As PointF = kept(kept.Count - 1)
            If i = flat.Length - 1 OrElse Math.Sqrt((flat(i).X - last.X) ^ 2 + (flat(i).Y - last.Y) ^ 2) >= InMinLength Then kept.Add(flat(i))
        Next
        Return CopyOut(kept, OutTotalPoints, OutX, OutY)
    End Function

    ''' <summary>
    ''' Points along the one Bezier curve whose control points are InX(1 .. InTotalPoints), at even
    ''' fractions, as many segments as the control polygon's length over InMinLength (20 when not
    ''' positive). Output from OutX(1). Fewer than two points give False.
    ''' </summary>
    Private Shared Function MeshBezierPointsGDI(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double, ByVal DimensionsLengthTol As Double) As Boolean
        If InTotalPoints < 2 Then Return False
        Dim pts(InTotalPoints - 1) As PointF
        Dim length As Double = 0
        For i As Integer = 1 To InTotalPoints
            pts(i - 1) = New PointF(CSng(InX(i)), CSng(InY(i)))
            If i > 1 Then length += Math.Sqrt((InX(i) - InX(i - 1)) ^ 2 + (InY(i) - InY(i - 1)) ^ 2)
        Next
        Dim divisions As Integer = If(InMinLength > 0, Math.Max(1, CInt(Math.Ceiling(length / InMinLength))), 20)
        Dim kept As New List(Of PointF)
        For k As Integer = 0 To divisions
            kept.Add(PointOfFraction(CSng(k / divisions), pts))
        Next
        Return CopyOut(kept, OutTotalPoints, OutX, OutY)
    End Function

    Private Shared Function CopyOut(ByVal pts As List(Of PointF), ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double) As Boolean
        OutTotalPoints = pts.Count
        ReDim OutX(OutTotalPoints), OutY(OutTotalPoints)
        For i As Integer = 1 To OutTotalPoints
            OutX(i) = pts(i - 1).X
            OutY(i) = pts(i - 1).Y
        Next
        Return True
    End Function

End Class
