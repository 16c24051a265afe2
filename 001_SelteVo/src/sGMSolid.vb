Option Strict Off
Option Explicit On

''' <summary>
''' Closed solid held as its faces.
''' </summary>
Public Structure sGMSolid
    Public Faces As sGMAreas

    Public Sub New(ByVal inFaceCount As Integer)
        Faces = New sGMAreas(inFaceCount)
    End Sub

    Public Function Duplicate() As sGMSolid
        Duplicate = Me
        Duplicate.Faces = Faces.Duplicate
    End Function

    ''' <summary>
    ''' Unit cube centred on the origin (-0.5 to 0.5 on each axis).
    ''' </summary>
    Public Sub MakeCube()
        Faces = New sGMAreas(0)
        Dim h As Double = 0.5
        Dim c(8) As sGMPoint
        For i As Integer = 0 To 7
            c(i + 1) = New sGMPoint(If((i And 1) = 0, -h, h), If((i And 2) = 0, -h, h), If((i And 4) = 0, -h, h))
        Next
        ' Corners: 1..4 at z -0.5, 5..8 at z +0.5; (x,y) order (-,-), (+,-), (-,+), (+,+).
        Faces.AddArea(New sGMArea(c(1), c(2), c(3), c(4)))
        Faces.AddArea(New sGMArea(c(5), c(6), c(7), c(8)))
        Faces.AddArea(New sGMArea(c(1), c(2), c(5), c(6)))
        Faces.AddArea(New sGMArea(c(3), c(4), c(7), c(8)))
        Faces.AddArea(New sGMArea(c(1), c(3), c(5), c(7)))
        Faces.AddArea(New sGMArea(c(2), c(4), c(6), c(8)))
    End Sub

    ''' <summary>
    ''' Cone (frustum) of inSides sides about the Z axis from z -0.5 to 0.5: base diameter 1, top
    ''' diameter 1 / inBaseToTop (1 gives a cylinder), capped at both ends.
    ''' </summary>
    Public Sub MakeCone(ByVal inBaseToTop As Double, ByVal inSides As Integer)
        Faces = New sGMAreas(0)
        Dim rb As Double = 0.5, rt As Double = If(inBaseToTop = 0, 0, 0.5 / inBaseToTop)
        Dim bot As New sGMArea(inSides), top As New sGMArea(inSides)
        For i As Integer = 0 To inSides - 1
            Dim a1 As Double = 2 * Math.PI * i / inSides, a2 As Double = 2 * Math.PI * (i + 1) / inSides
            Faces.AddArea(New sGMArea(New sGMPoint(rb * Math.Cos(a1), rb * Math.Sin(a1), -0.5), New sGMPoint(rb * Math.Cos(a2), rb * Math.Sin(a2), -0.5),
                                      New sGMPoint(rt * Math.Cos(a1), rt * Math.Sin(a1), 0.5), New sGMPoint(rt * Math.Cos(a2), rt * Math.Sin(a2), 0.5)))
            bot.Points.Points(i + 1) = New sGMPoint(rb * Math.Cos(a1), rb * Math.Sin(a1), -0.5)
            top.Points.Points(i + 1) = New sGMPoint(rt * Math.Cos(a1), rt * Math.Sin(a1), 0.5)
        Next
        Faces.AddArea(bot)
        Faces.AddArea(top)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Faces.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        Faces.Scale(inSx, inSy, inSz)
    End Sub
End Structure
