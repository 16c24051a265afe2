Imports System.Drawing
Imports System.Threading
Imports RT = ZENLELIX.ZenvoTia.RayTracer

Public Class RayTracerTests
    ''' <summary>
    ''' Width and height of the picture in pixels. Pixel uses it to map screen coordinates, and the
    ''' first test uses it to count progress updates.
    ''' </summary>
    Private Const W As Integer = 100

    ' Camera at (10,0,0) looking at the origin, z up. A green wall (plane x = -2) fills the upper left of the picture and ends
    ' at screen x = 0.33 and screen y = -0.33; a red cylinder (axis z, r 1, h 3) stands at (0,-2,0); the light at (8,8,0)
    ' throws the cylinder's shadow onto the wall at its left. Background dark blue.
    Private Shared Function MakeScene() As RT.Scene
        Dim scene As New RT.Scene()
        scene.Camera = New RT.Camera(New RT.Vector(10, 0, 0), New RT.Vector(0, 0, 0))
        ' The parallel path renders through Camera3, while RayTraceScene uses Camera; both sit at
        ' the same point looking at the origin.
        scene.Camera3 = New RT.Camera3(New RT.Vector(10, 0, 0), New RT.Vector(0, 0, 0))
        Dim green As New RT.SolidMaterial(New RT.Color(0, 1, 0), 0, 0, 0)
        Dim red As New RT.SolidMaterial(New RT.Color(1, 0, 0), 0, 0, 0)
        Dim wall As New RT.PlaneQuad(New RT.Vector(-2, -30, -4), New RT.Vector(-2, 4, -4), New RT.Vector(-2, 4, 30), New RT.Vector(-2, -30, 30), green, green, scene)
        ' The wall's limits are computed for Camera3 and a W by W picture; the parallel path uses
        ' them. The triangle test repeats this call before intersecting.
        wall.CalculateLimits(scene.Camera3, W, W, 0, 0, 1)
        Dim cylinder As New RT.CylinderShape(New RT.Vector(0, -2, 0), New RT.Vector(0, 0, 1), 1, 3, red, red)
        ' Unlike PlaneQuad, the cylinder takes its scene through a property, not its constructor.
        cylinder.Scene = scene
        ' The cylinder is added first, so Shapes(0) is the cylinder; the transparency test depends
        ' on that.
        scene.Shapes.Add(cylinder)
        scene.Shapes.Add(wall)
        scene.Lights.Add(New RT.Light(New RT.Vector(8, 8, 0), New RT.Color(1, 1, 1)))
        Return scene
    End Function

    ' Pixel of the screen point (sx right, sy up), both -1 .. 1.
    Private Shared Function Pixel(bmp As Bitmap, sx As Double, sy As Double) As Color
        ' Maps -1..1 to pixel indices with y flipped. For example, sx = -0.2 and sy = 0 give (0.8
        ' * 50 - 1, 50 - 1) = (39, 49). sx or sy equal to -1 or 1 would give index -1, so callers
        ' keep inside.
        Return bmp.GetPixel(CInt((sx + 1) * W / 2 - 1), CInt((1 - sy) * W / 2 - 1))
    End Function

    Private Shared Sub AssertPicture(bmp As Bitmap)
        ' Sample points: the cylinder, the lit wall, the wall in the cylinder's shadow, and two
        ' background points, one beside the cylinder and one below the wall's lower edge.
        Dim cyl = Pixel(bmp, -0.2, 0), lit = Pixel(bmp, 0.1, 0.2), shade = Pixel(bmp, -0.45, 0)
        Dim back1 = Pixel(bmp, 0.7, 0), back2 = Pixel(bmp, -0.5, -0.7)
        Assert.True(cyl.R > 100 AndAlso cyl.G < 10 AndAlso cyl.B < 10, "cylinder " & cyl.ToString())
        Assert.True(lit.G > 240 AndAlso lit.R < 10, "lit wall " & lit.ToString())
        ' The shadow must be at least 80 levels darker in green than the lit wall, yet still above
        ' 60, so some light remains in the shadow.
        Assert.True(shade.G > 60 AndAlso shade.G < lit.G - 80 AndAlso shade.R < 10, "shadow " & shade.ToString())
        For Each b In {back1, back2}
            Assert.True(b.R < 5 AndAlso b.G < 5 AndAlso Math.Abs(b.B - 128) < 5, "background " & b.ToString())
        Next
    End Sub

    <Fact>
    Public Sub RayTraceSceneDrawsShapesShadowAndBackgroundAndReportsProgress()
        Dim progress As New List(Of Integer)
        Dim tracer As New RT.RayTracer(RT.AntiAliasing.None, True, True, True, True, True)
        AddHandler tracer.RenderUpdate, Sub(p, d, eta, s, y, c) progress.Add(p)
        Using bmp As New Bitmap(W, W), g = Graphics.FromImage(bmp)
            tracer.RayTraceScene(g, New Rectangle(0, 0, W, W), MakeScene())
            AssertPicture(bmp)
        End Using
        ' The handler receives the percentage first. The test expects exactly W + 2 updates, a
        ' middle update between 40 and 60, and a last update of at least 100.
        Assert.Equal(W + 2, progress.Count)
        Assert.InRange(progress(W \ 2), 40, 60)
        Assert.True(progress.Last() >= 100)
    End Sub

    <Fact>
    Public Sub Camera3ParallelPathDrawsThePictureAndStopsOnCancel()
        Dim tracer As RT.RayTracer
        ' Runs the parallel path once with each of the two anti-aliasing modes, and both must give
        ' the same checked picture.
        For Each aa In {RT.AntiAliasing.Quick, RT.AntiAliasing.None}
            tracer = New RT.RayTracer(aa, True, True, True, True, True)
            Using bmp As New Bitmap(W, W), g = Graphics.FromImage(bmp)
                tracer.RayTraceSceneForCamera3(g, New Rectangle(0, 0, W, W), MakeScene(), bmp, True, New CancellationTokenSource())
                AssertPicture(bmp)
            End Using
        Next

        tracer = New RT.RayTracer(RT.AntiAliasing.Quick, True, True, True, True, True)
        Dim cts As New CancellationTokenSource()
        Dim cancelled = 0
        ' Interlocked.Exchange makes only the first update cancel, even when updates arrive from
        ' several threads.
        AddHandler tracer.RenderUpdate, Sub(p, d, eta, s, y, c)
                                            If Interlocked.Exchange(cancelled, 1) = 0 Then tracer.CancelParallelProcessing(cts)
                                        End Sub
        Using bmp As New Bitmap(W, W), g = Graphics.FromImage(bmp)
            ' Magenta marks pixels the tracer never wrote; after the early cancel, more than half
            ' of them must still be magenta.
            g.Clear(Color.Magenta)
            tracer.RayTraceSceneForCamera3(g, New Rectangle(0, 0, W, W), MakeScene(), bmp, True, cts)
            Dim untraced = 0
            For y = 0 To W - 1
                For x = 0 To W - 1
                    If bmp.GetPixel(x, y).ToArgb() = Color.Magenta.ToArgb() Then untraced += 1
                Next
            Next
            Assert.True(untraced > W * W \ 2, "untraced pixels " & untraced)
        End Using
    End Sub

    <Fact>
    Public Sub CylinderSeenAlongItsAxisIsHitOnTheNearerCap()
        Dim scene = MakeScene()
        Dim red As New RT.SolidMaterial(New RT.Color(1, 0, 0), 0, 0, 0)
        ' Axis z through the origin, r 1, h 4: the caps lie at z = 2 and z = -2.
        Dim cylinder As New RT.CylinderShape(New RT.Vector(0, 0, 0), New RT.Vector(0, 0, 1), 1, 4, red, red)
        cylinder.Scene = scene
        Dim fromBelow = cylinder.Intersect(New RT.Ray(New RT.Vector(0, 0, -10), New RT.Vector(0, 0, 1)))
        Assert.True(fromBelow.IsHit)
        ' The ray starts at z = -10 and meets the lower cap at z = -2, so the distance is 8.
        Assert.Equal(8.0, fromBelow.Distance, 9)
        Assert.Equal(-2.0, fromBelow.Position.z, 9)
        Dim fromAbove = cylinder.Intersect(New RT.Ray(New RT.Vector(0, 0, 10), New RT.Vector(0, 0, -1)))
        Assert.True(fromAbove.IsHit)
        Assert.Equal(8.0, fromAbove.Distance, 9)
        Assert.Equal(2.0, fromAbove.Position.z, 9)
    End Sub

    <Fact>
    Public Sub RayThroughATransparentCylinderGoesOnStraight()
        ' The cylinder turns half transparent; with refraction 1 the ray at y = -1.5 passes it unbent and meets the green wall.
        Dim scene = MakeScene()
        Dim glass As New RT.SolidMaterial(New RT.Color(1, 0, 0), 0, 0.5, 0)
        scene.Shapes(0).Material = glass
        ' The ray at y = -1.5 lies within the cylinder's radius of 1 around y = -2, so it crosses
        ' the half-transparent cylinder. A green share above 0.2 shows it continued to the wall.
        Dim c = New RT.RayTracer(RT.AntiAliasing.None, True, True, False, False, True).CalculateColor(New RT.Ray(New RT.Vector(10, -1.5, 0), New RT.Vector(-1, 0, 0)), scene)
        Assert.True(c.g > 0.2 AndAlso c.b < 0.01, c.ToString())
    End Sub

    <Fact>
    Public Sub QuadWithTwoEqualCornersIsHitAsATriangle()
        Dim scene = MakeScene()
        Dim green As New RT.SolidMaterial(New RT.Color(0, 1, 0), 0, 0, 0)
        ' Corners 2 and 3 coincide, so the panel is the triangle (-5,-5), (5,-5), (0,5) in the plane x = -2.
        Dim triangle As New RT.PlaneQuad(New RT.Vector(-2, -5, -5), New RT.Vector(-2, 5, -5), New RT.Vector(-2, 5, -5), New RT.Vector(-2, 0, 5), green, green, scene)
        triangle.CalculateLimits(scene.Camera3, W, W, 0, 0, 1)
        Dim info = triangle.Intersect(New RT.Ray(New RT.Vector(10, 0, 0), New RT.Vector(-1, 0, 0)))
        Assert.True(info.IsHit)
        ' The ray starts at x = 10 and hits the plane x = -2, so the distance is 12.
        Assert.Equal(12.0, info.Distance, 9)
    End Sub
End Class
