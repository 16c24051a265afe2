' Holds everything a render needs (cameras, shapes, lights, background) plus a separate list of
' bounding shapes used to narrow which shapes a ray is tested against. AddBackFace builds that
' bounding list as a closed pyramid from Camera3's eye to a far quad.
' SortShapesForCurrentRayIntersection then calls FindRayIntersectionWithBoundingVolume to find
' where the ray meets that volume and filters Shapes by the result. The constructor does not set
' Camera3, so it must be assigned before AddBackFace runs.
Imports System.Math

Namespace RayTracer

Public Class Scene

    Public Background As Background
    Public Camera As Camera
    Public Camera2 As Camera2
    Public Camera3 As Camera3
    Public Shapes As Shapes
    Public Lights As Lights
    Public BoundingVolume As Shapes
    Public UseTexture As Boolean


    Public Sub New()
        Camera = New Camera(New Vector(0, 0, -5), New Vector(0, 0, 1))
        Shapes = New Shapes()
        Lights = New Lights()
        BoundingVolume = New Shapes()

        Background = New Background(New Color(0, 0, 0.5), 0.2)
    End Sub
    ''' <summary>
    ''' Casts rays through the four viewport corners, with dx 0 and dy 1 used as fractions of width
    ''' and height. For a height of 600 and a width of 800, the scale is 0.75, and the corners come
    ''' out as (-1,0.75), (1,0.75), (1,-0.75) and (-1,-0.75).
    ''' </summary>
    Public Function AddBackFace(ByVal Height As Double, ByVal width As Double, ByVal mat As IMaterial) As Boolean
        Dim pt1, pt2, pt3, pt4 As Vector

        Dim vw As Double = 1
        Dim yScaleFacotr As Double = Height / width

        Dim dx As Double, dy As Double

        dx = 0.0
        dy = 1

        Dim x, y As Double

        Dim ypos As Double

        Dim xpos As Double

        ypos = dx * Height
        xpos = dx * width

        y = -ypos * yScaleFacotr / Height * 2 + yScaleFacotr
        x = xpos * vw / width * 2 - vw
        Dim R1 As Ray = Camera3.GetRay(x, y)

        ypos = dx * Height
        xpos = dy * width
        y = -ypos * yScaleFacotr / Height * 2 + yScaleFacotr
        x = xpos * vw / width * 2 - vw
        Dim R2 As Ray = Camera3.GetRay(x, y)

        ypos = dy * Height
        xpos = dy * width
        y = -ypos * yScaleFacotr / Height * 2 + yScaleFacotr
        x = xpos * vw / width * 2 - vw
        Dim R3 As Ray = Camera3.GetRay(x, y)


        ypos = dy * Height
        xpos = dx * width
        y = -ypos * yScaleFacotr / Height * 2 + yScaleFacotr
        x = xpos * vw / width * 2 - vw
        Dim R4 As Ray = Camera3.GetRay(x, y)


        ' Far corners are placed at twice the eye-to-focus distance along each corner ray.
        Dim dist As Double = (Camera3.Focus - Camera3.Eye).Magnitude * 2
        pt1 = R1.Position + R1.Direction * dist
        pt2 = R2.Position + R2.Direction * dist
        pt3 = R3.Position + R3.Direction * dist
        pt4 = R4.Position + R4.Direction * dist

        ' A far quad plus four triangles meeting at the eye close the pyramid, so a ray cast from
        ' the eye through the view meets one of its faces.
        BoundingVolume.Add(New PlaneQuad(pt1, pt2, pt3, pt4, mat, mat, Me))
        BoundingVolume.Add(New PlaneTriangle(pt2, pt1, Camera3.Eye, mat, mat))
        BoundingVolume.Add(New PlaneTriangle(pt3, pt2, Camera3.Eye, mat, mat))
        BoundingVolume.Add(New PlaneTriangle(pt4, pt3, Camera3.Eye, mat, mat))
        BoundingVolume.Add(New PlaneTriangle(pt1, pt4, Camera3.Eye, mat, mat))

        Return True
    End Function
    ''' <summary>
    ''' Returns the first hit in BoundingVolume order, not the nearest, and records it in
    ''' inRay.PositionEnd; PositionEnd is cleared first, so it stays Nothing when nothing is hit.
    ''' </summary>
    Public Function FindRayIntersectionWithBoundingVolume(ByRef inRay As Ray) As Vector
        Dim result As Vector = Nothing
        Dim i As Integer = 0
        inRay.PositionEnd = Nothing
        For Each shape In BoundingVolume
            i = i + 1
            Dim info As IntersectInfo = shape.Intersect(inRay)
            If info.IsHit Then
                result = info.Position
                inRay.PositionEnd = result
                Return result
            End If
        Next


        Return result

    End Function

    ''' <summary>
    ''' Filters rather than reorders. With no bounding hit it returns the Shapes list itself.
    ''' Otherwise it drops each PlaneQuad whose RealLimits the ray segment misses and keeps every
    ''' other shape.
    ''' </summary>
    Public Function SortShapesForCurrentRayIntersection(ByRef inray As Ray) As Shapes

        FindRayIntersectionWithBoundingVolume(inray)
        If inray.PositionEnd Is Nothing Then Return Shapes
        Dim result As New Shapes
        For Each shape In Shapes
            Dim ext As Extent = shape.RealLimits
            If TypeOf shape Is PlaneQuad AndAlso ext.RayOutSideExtend(inray) Then
            Else
                result.Add(shape)
            End If

        Next

        ' Above 1000 candidates, each shape is retested against prefixes of the segment at 1/10,
        ' 2/10 and so on of its length, and is kept at the first prefix it is not outside.
        If result.Count > 1000 Then
            Dim result2 As New Shapes

            Dim n As Integer = 10
            Dim l As Double = (inray.PositionEnd - inray.Position).Magnitude()
            Dim r As New Ray(inray.Position, inray.Direction)
            For Each shape In result
                For i = 1 To n

                    r.PositionEnd = r.Position + r.Direction * l / n * i
                    Dim ext As Extent = shape.RealLimits
                    If TypeOf shape Is PlaneQuad AndAlso ext.RayOutSideExtend(r) Then
                    Else
                        result2.Add(shape)
                        Exit For
                    End If
                Next

            Next

            Return result2
        Else

            Return result
        End If

    End Function

End Class

''' <summary>
''' Named list type for shapes; it adds no members.
''' </summary>
Public Class Shapes
    Inherits List(Of IShape)
End Class

Public Class IntersectInfos
    Inherits List(Of IntersectInfo)
End Class

End Namespace
