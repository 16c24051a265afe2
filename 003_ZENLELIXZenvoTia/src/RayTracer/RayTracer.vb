' Renders a scene by ray tracing, one pixel at a time. The RayTraceScene variants draw onto a
' Graphics surface, and RayTraceSceneForCamera3 renders through Camera3 into a Bitmap, either
' serially or in two Parallel.For passes on a task that can be cancelled. On every path a pixel
' becomes a camera ray. CalculateColor finds the nearest hit for that ray with TestIntersection
' and shades it with RayTrace, which adds diffuse, reflection, refraction, shadow and highlight
' terms and recurses up to depth 3. Results go into a Color buffer two cells wider and taller than
' the viewport, and anti-aliasing works one row and one column behind the tracing so that each
' cell's 3x3 neighbourhood is complete before it is smoothed. The Camera3 path passes its inputs
' to the worker through private fields and reports each row through RenderUpdate.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Math

Namespace RayTracer
''' <summary>
''' The render flags and AntiAliasing are plain public fields read while rendering. AntiAliasing is
''' read once at the start as a sample count and again for each pixel to pick the mode.
''' </summary>
Public Class RayTracer
    ''' <summary>
    ''' In the RayTrace overload that takes a hit list, this flag chooses between the
    ''' transparency-composited colour and the plain hit colour for the diffuse term. In the other
    ''' overload it turns the diffuse term on or off.
    ''' </summary>
    Public RenderDiffuse As Boolean
    Public RenderHighlights As Boolean
    ''' <summary>
    ''' A shadow ray starts at the hit point, or, for a transparent surface, at the next hit behind
    ''' it.
    ''' </summary>
    Public RenderShadow As Boolean
    ''' <summary>
    ''' Reflection and refraction are only traced while the recursion depth is below 3.
    ''' </summary>
    Public RenderReflection As Boolean
    Public RenderRefraction As Boolean
    ''' <summary>
    ''' Converted to Integer, its value also serves as the number of extra supersamples per pixel.
    ''' </summary>
    Public AntiAliasing As AntiAliasing
    ''' <summary>
    ''' Raised once per row with a percentage, the elapsed ms, a third value, the previous and
    ''' current row, and a colour array. The third value is the estimated remaining ms on the
    ''' Graphics paths and the TotalThreads count on the Camera3 paths; on the parallel path the
    ''' event is raised from worker threads.
    ''' </summary>
    Public Event RenderUpdate As RenderUpdateDelegate

    ''' <summary>
    ''' Defaults to Medium anti-aliasing with every effect turned on.
    ''' </summary>
    Public Sub New()
        Me.New(AntiAliasing.Medium, True, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Checked only by the serial Camera3 path, after each finished row.
    ''' </summary>
    Public CancelRequested As Boolean
    ''' <summary>
    ''' Updated only by the serial Camera3 path. Either label may be Nothing, in which case it is
    ''' skipped.
    ''' </summary>
    Public ProgressLabel As Label
    Public ThreadLabel As Label
    ''' <summary>
    ''' Copied into Camera3 before a Camera3 render, and also used to shift the pixel column and row
    ''' in the Camera3 screen-coordinate formulas.
    ''' </summary>
    Public OffsetX As Integer
    Public OffsetY As Integer
    ''' <summary>
    ''' Copied into Camera3.ZoomFactor before each Camera3 render.
    ''' </summary>
    Public ZoomFactor As Double

    ''' <summary>
    ''' Only sets the flags. The offsets start at zero and ZoomFactor at 1, so a Camera3 render is
    ''' unshifted until they are changed.
    ''' </summary>
    Public Sub New(ByVal antialiasing__1 As AntiAliasing, ByVal renderDiffuse__2 As Boolean, ByVal renderHighlights__3 As Boolean, ByVal renderShadow__4 As Boolean, ByVal renderReflection__5 As Boolean, ByVal renderRefraction__6 As Boolean)
        RenderDiffuse = renderDiffuse__2 : RenderHighlights = renderHighlights__3 : RenderShadow = renderShadow__4 : RenderReflection = renderReflection__5 : RenderRefraction = renderRefraction__6 : Me.AntiAliasing = antialiasing__1
        OffsetX = 0 : OffsetY = 0 : ZoomFactor = 1
    End Sub

    ''' <summary>
    ''' Scales Rnd's value to z = 10 * Rnd and returns the distance from z to its nearest whole
    ''' number, negated when z &lt; 5, so the result stays within [-0.5, 0.5]. Examples: z = 7.3
    ''' gives 0.3; z = 2.8 gives -(2.8 - 3) = 0.2; z = 2.2 gives -0.2.
    ''' </summary>
    Private Function IntNoise(ByVal x As Integer) As Double
        Dim y As Single = Rnd(x)
        Dim z As Single = y * 10
        If z >= 5 Then
            Return z - Math.Round(z, 0)
        Else
            Return -(z - Math.Round(z, 0))
        End If
    End Function


    ''' <summary>
    ''' Packs a row number, a viewport and a start time into one value so they can be passed as a
    ''' single Object.
    ''' </summary>
    Private Structure strObject
        Public y As Integer
        Public viewport As Rectangle
        Public timestart As DateTime
    End Structure

    ''' <summary>
    ''' Unpacks an strObject from obj and computes the same percentage, elapsed time and
    ''' remaining-time estimate as the render loops, then raises RenderUpdate with no scanline. Any
    ''' failure, including obj not being an strObject, is swallowed, and the function always returns
    ''' True.
    ''' </summary>
    Private Function ExecuteTheadForPictureUpdate(ByVal obj As Object) As Boolean
        Try
            Dim thisobj As strObject = DirectCast(obj, strObject)
            Dim y As Integer = thisobj.y
            Dim viewport As Rectangle = thisobj.viewport
            Dim timestart As DateTime = thisobj.timestart

            Dim tp As Double = CDbl(y) / viewport.Height
            Dim elapsedmS As Double = (DateTime.Now.Subtract(timestart)).TotalMilliseconds
            Dim estimatedmS As Double = elapsedmS / tp - elapsedmS
            RaiseEvent RenderUpdate(Math.Truncate(tp * 100), elapsedmS, estimatedmS, y - 1, y, Nothing)

        Catch ex As Exception

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Renders through scene.Camera onto g row by row and raises RenderUpdate after each row. Rows
    ''' 0..Height+1 and columns 0..Width+1 are traced, which is one cell beyond the visible area on
    ''' the far sides.
    ''' </summary>
    Public Sub RayTraceScene(ByVal g As Graphics, ByVal viewport As Rectangle, ByVal scene As Scene)
        Dim antiAliasingLevel As Integer = AntiAliasing
        Dim timeStart As DateTime = DateTime.Now


        ' Clears the area first, so pixels not yet reached show black while rendering goes on.
        g.FillRectangle(Brushes.Black, viewport)

        Dim previousScanline As Color() = Nothing
        Dim previousScanline2 As Color() = Nothing

        ' Indices run 0..Width+1 and 0..Height+1, one margin cell around the drawn cells 1..Width
        ' and 1..Height, so the 3x3 neighbourhood used for anti-aliasing stays inside the array.
        Dim buffer As Color(,) = New Color(viewport.Width + 1, viewport.Height + 1) {}

        Dim y As Integer
        For y = 0 To viewport.Height + 1
            ' The three scanline variables rotate each row, and a fresh array of Width+2 colours
            ' is passed to RenderUpdate as that row's colour array.
            Dim prevprevScanline As Color() = previousScanline
            previousScanline = previousScanline2
            previousScanline2 = New Color(viewport.Width + 1) {}
            Dim x As Integer
            For x = 0 To viewport.Width + 1
                ' Maps pixel indices onto [-1, 1]. With Height 400, y = 0 gives -1, y = 200 gives
                ' 0 and y = 400 gives 1; the margin row and column go slightly past 1.
                Dim ypos As Double = y * 1.0F / viewport.Height * 2 - 1
                Dim xpos As Double = x * 1.0F / viewport.Width * 2 - 1
                Dim ray As Ray = scene.Camera.GetRay(xpos, ypos)
                buffer(x, y) = CalculateColor(ray, scene)

                ' Work lags one row and one column behind the tracing. When (x, y) is traced, the
                ' whole 3x3 block around (x-1, y-1) already exists, so that cell is finished and
                ' drawn now.
                If (x > 1 AndAlso y > 1) Then
                    If (AntiAliasing <> AntiAliasing.None) Then
                        ' The upper and left neighbours of (x-1, y-1) were already rewritten on
                        ' their own turns, so this average mixes smoothed values with freshly
                        ' traced ones.
                        Dim average As Color =
                            (buffer(x - 2, y - 2) + buffer(x - 1, y - 2) + buffer(x, y - 2) +
                             buffer(x - 2, y - 1) + buffer(x - 1, y - 1) + buffer(x, y - 1) +
                             buffer(x - 2, y) + buffer(x - 1, y) + buffer(x, y)) / 9

                        ' Quick mode replaces the cell with the plain 3x3 box average and traces
                        ' no extra rays.
                        If (AntiAliasing = AntiAliasing.Quick) Then
                            buffer(x - 1, y - 1) = average
                        Else
                            ' Only a cell whose colour differs from its 3x3 average by more than
                            ' 0.18, as measured by Color.Distance, gets extra samples, so flat
                            ' regions cost one ray per pixel.
                            If (average.Distance(buffer(x - 1, y - 1)) > 0.18) Then

                                For sample As Integer = 0 To antiAliasingLevel - 1
                                    ' The samples cycle through four quadrants. Sign(sample Mod 4
                                    ' - 1.5) is -1 for samples 0 and 1 and +1 for 2 and 3, and
                                    ' Sign(sample Mod 2 - 0.5) alternates -1 and +1, so samples
                                    ' 0..3 go to (-,-), (-,+), (+,-), (+,+). Since (IntNoise + 1)
                                    ' / 4 lies between 0.125 and 0.375, each offset is a fraction
                                    ' of a pixel.
                                    Dim dx As Double = Sign(sample Mod 4 - 1.5) * (IntNoise(x + y*viewport.Width*antiAliasingLevel*2 + sample) + 1)/4
                                    Dim dy As Double = Sign(sample Mod 2 - 0.5)*(IntNoise(x + y*viewport.Width*antiAliasingLevel*2 + 1 + sample) + 1)/4

                                    ' Samples are placed around column x-1 and row y-1, the cell
                                    ' being finished, using the same [-1, 1] mapping as the
                                    ' primary ray.
                                    xpos = ((x - 1 + dx)*1/viewport.Width)*2 - 1
                                    ypos = ((y - 1 + dy)*1/viewport.Height)*2 - 1

                                    ray = scene.Camera.GetRay(xpos, ypos)
                                    buffer(x - 1, y - 1) = buffer(x - 1, y - 1) + CalculateColor(ray, scene)

                                Next

                                ' The traced colour and antiAliasingLevel samples have been
                                ' summed, hence the division by level + 1. For example, level 4
                                ' averages 5 colours.
                                buffer(x - 1, y - 1) = buffer(x - 1, y - 1)/CDbl(antiAliasingLevel + 1)
                            End If
                        End If
                    End If
                    Dim brush As New SolidBrush(buffer(x - 1, y - 1).ToArgb())
                    ' Buffer cell (x-1, y-1) lands on pixel (x-2, y-2), so buffer columns 1..Width
                    ' fill pixels 0..Width-1.
                    g.FillRectangle(brush, viewport.Left + x - 2, viewport.Top + y - 2, 1, 1)
                    brush.Dispose()
                End If
            Next

            ' The remaining time is extrapolated linearly. With Height 400, y = 100 and 2000 ms
            ' elapsed, tp = 0.25 and the estimate is 2000 / 0.25 - 2000 = 6000 ms. At y = 0, tp is
            ' 0 and the Double division yields infinity or NaN.
            Dim tp As Double = CDbl(y) / viewport.Height
            Dim elapsedmS As Double = (DateTime.Now.Subtract(timeStart)).TotalMilliseconds
            Dim estimatedmS As Double = elapsedmS / tp - elapsedmS
            RaiseEvent RenderUpdate(Math.Truncate(tp * 100), elapsedmS, estimatedmS, y - 1, y, previousScanline2)

        Next
    End Sub


    ''' <summary>
    ''' Renders through Camera2 with a zoom factor and no anti-aliasing. Each logical cell of the
    ''' viewport/zoomfactor grid is split into zoomfactor sub-rows and sub-columns, and RenderUpdate
    ''' fires once per logical row.
    ''' </summary>
    Public Sub RayTraceScene2(ByVal g As Graphics, ByVal viewport As Rectangle, ByVal scene As Scene, zoomfactor As Double)
        Dim antiAliasingLevel As Integer = AntiAliasing
        Dim timeStart As DateTime = DateTime.Now

        g.FillRectangle(Brushes.Black, viewport)

        Dim previousScanline As Color() = Nothing
        Dim previousScanline2 As Color() = Nothing

        Dim buffer As Color(,) = New Color(viewport.Width + 1, viewport.Height + 1) {}

        Dim y, x As Integer

        ' yr and xr step through logical cells, while y and x (1-based) step through the
        ' sub-pixels of each cell. With Height 400 and zoom 2, yr runs 0..199 and y takes 1 and 2.
        For yr As Double = 0 To viewport.Height/zoomfactor - 1
            For y = 1 To zoomfactor
                Dim prevprevScanline As Color() = previousScanline
                previousScanline = previousScanline2
                previousScanline2 = New Color(viewport.Width + 1) {}

                For xr As Double = 0 To viewport.Width/zoomfactor - 1
                    For x = 1 To zoomfactor
                        ' Camera2 coordinates are centred and measured in logical cells. With
                        ' Height 400 and zoom 2, yr = 0 and y = 2 give 0 - 100 + 0.5 = -99.5, and
                        ' yr = 199 with y = 2 gives 99.5.
                        Dim ypos As Double = yr - viewport.Height/2.0F/zoomfactor + (y - 1)/zoomfactor
                        Dim xpos As Double = xr - viewport.Width/2.0F/zoomfactor + (x - 1)/zoomfactor

                        Dim ray As Ray = scene.Camera2.GetRay(xpos, ypos)
                        ' Converts back to a buffer index; yr = 3, y = 2 and zoom 2 give yy = 7.
                        Dim xx As Integer = xr*zoomfactor + x - 1
                        Dim yy As Integer = yr*zoomfactor + y - 1
                        buffer(xx, yy) = CalculateColor(ray, scene)

                        ' As in RayTraceScene, the drawn cell lags one behind: buffer (xx-1, yy-1)
                        ' maps to pixel (xx-2, yy-2).
                        If (xx > 1 AndAlso yy > 1) Then

                            Dim brush As New SolidBrush(buffer(xx - 1, yy - 1).ToArgb())
                            g.FillRectangle(brush, viewport.Left + xx - 2, viewport.Top + yy - 2, 1, 1)
                            brush.Dispose()
                        End If
                    Next

                Next
            Next

            ' Progress counts logical rows. With Height 400 and zoom 2, yr = 100 gives 100 / 400 *
            ' 2 = 0.5, i.e. 50%. The previous row reported is (yr - 1) * zoomfactor, a sub-pixel
            ' row, while the current one is yr.
            Dim tp As Double = CDbl(yr)/viewport.Height*zoomfactor
            Dim elapsedmS As Double = (DateTime.Now.Subtract(timeStart)).TotalMilliseconds
            Dim estimatedmS As Double = elapsedmS/tp - elapsedmS
            RaiseEvent RenderUpdate(Math.Truncate(tp*100), elapsedmS, estimatedmS, (yr - 1)*zoomfactor, yr, previousScanline2)

        Next
    End Sub

    ''' <summary>
    ''' Works as RayTraceScene does, except that the scene's shapes are first reordered by distance
    ''' from Camera3's eye; rays still come from scene.Camera.
    ''' </summary>
    Public Sub RayTraceScene3(ByVal g As Graphics, ByVal viewport As Rectangle, ByVal scene As Scene)
        Dim antiAliasingLevel As Integer = AntiAliasing
        Dim timeStart As DateTime = DateTime.Now

        ' Replaces scene.Shapes with the reordered collection, which changes the order
        ' TestIntersection walks when DoitCheck is True.
        RearrangeShapedWRTCameraDistance(scene)

        g.FillRectangle(Brushes.Black, viewport)

        Dim previousScanline As Color() = Nothing
        Dim previousScanline2 As Color() = Nothing

        Dim buffer As Color(,) = New Color(viewport.Width + 1, viewport.Height + 1) {}

        Dim y As Integer
        For y = 0 To viewport.Height + 1
            Dim prevprevScanline As Color() = previousScanline
            previousScanline = previousScanline2
            previousScanline2 = New Color(viewport.Width + 1) {}
            Dim x As Integer
            For x = 0 To viewport.Width + 1
                Dim ypos As Double = y*1.0F/viewport.Height*2 - 1
                Dim xpos As Double = x*1.0F/viewport.Width*2 - 1
                Dim ray As Ray = scene.Camera.GetRay(xpos, ypos)
                buffer(x, y) = CalculateColor(ray, scene)

                If (x > 1 AndAlso y > 1) Then
                    If (AntiAliasing <> AntiAliasing.None) Then
                        Dim average As Color =
                            (buffer(x - 2, y - 2) + buffer(x - 1, y - 2) + buffer(x, y - 2) +
                             buffer(x - 2, y - 1) + buffer(x - 1, y - 1) + buffer(x, y - 1) +
                             buffer(x - 2, y) + buffer(x - 1, y) + buffer(x, y))/9

                        If (AntiAliasing = AntiAliasing.Quick) Then
                            buffer(x - 1, y - 1) = average
                        Else
                            If (average.Distance(buffer(x - 1, y - 1)) > 0.18) Then

                                For sample As Integer = 0 To antiAliasingLevel - 1
                                    Dim dx As Double = Sign(sample Mod 4 - 1.5)*(IntNoise(x + y*viewport.Width*antiAliasingLevel*2 + sample) + 1)/4
                                    Dim dy As Double = Sign(sample Mod 2 - 0.5)*(IntNoise(x + y*viewport.Width*antiAliasingLevel*2 + 1 + sample) + 1)/4

                                    xpos = ((x - 1 + dx)*1/viewport.Width)*2 - 1
                                    ypos = ((y - 1 + dy)*1/viewport.Height)*2 - 1

                                    ray = scene.Camera.GetRay(xpos, ypos)
                                    buffer(x - 1, y - 1) = buffer(x - 1, y - 1) + CalculateColor(ray, scene)
                                Next

                                buffer(x - 1, y - 1) = buffer(x - 1, y - 1)/CDbl(antiAliasingLevel + 1)
                            End If
                        End If
                    End If

                    Dim brush As New SolidBrush(buffer(x - 1, y - 1).ToArgb())
                    g.FillRectangle(brush, viewport.Left + x - 2, viewport.Top + y - 2, 1, 1)
                    brush.Dispose()
                End If
            Next

            Dim tp As Double = CDbl(y)/viewport.Height
            Dim elapsedmS As Double = (DateTime.Now.Subtract(timeStart)).TotalMilliseconds
            Dim estimatedmS As Double = elapsedmS/tp - elapsedmS
            RaiseEvent RenderUpdate(Math.Truncate(tp*100), elapsedmS, estimatedmS, y - 1, y, previousScanline2)
        Next
    End Sub


    ''' <summary>
    ''' Stores the arguments in fields and runs RayTraceSceneForCamera3Sub either directly or on a
    ''' task. Pixels go into bmp, not onto g.
    ''' </summary>
    Public Sub RayTraceSceneForCamera3(ByVal g As Graphics, ByVal viewport As Rectangle, ByVal scene As Scene, ByVal bmp As Bitmap, ByVal useParallelProcessing As Boolean, ByVal tokenSource As CancellationTokenSource)
        Dim token As CancellationToken = tokenSource.Token

        ' The worker takes only a token, so these fields are how it gets its inputs. A second
        ' render started on this instance before the first ends overwrites them.
        Me.tmpg = g
        Me.tmpviewport = viewport
        Me.tmpscene = scene
        Me.tmpbmp = bmp
        Me.tmpuseParallelProcessing = useParallelProcessing


        If (useParallelProcessing) Then
            Try
                taskACancelled = False
                ' Runs the worker on a task; the same token is given to the task and passed on to
                ' the worker.
                taskA = Task.Factory.StartNew(Sub() RayTraceSceneForCamera3Sub(token), token)
                cNonblockingWait.WaitForBoolean(RayTracingCompleted, 100)

            Catch ex As AggregateException
            Finally
                ' When CancelParallelProcessing has set taskACancelled, the task is not waited on
                ' and this method returns at once. Otherwise it blocks until the render task
                ' finishes.
                If taskACancelled Then
                Else
                    taskA.Wait()
                End If

            End Try
        Else
            RayTraceSceneForCamera3Sub(token)
        End If
    End Sub

    ''' <summary>
    ''' Sets taskACancelled before cancelling, so RayTraceSceneForCamera3's Finally block skips the
    ''' Wait. The token is polled per pixel only in the first parallel pass. Always returns True.
    ''' </summary>
    Public Function CancelParallelProcessing(ByVal tokenSource As CancellationTokenSource) As Boolean
        taskACancelled = True
        tokenSource.Cancel()
        Return True
    End Function

    ''' <summary>
    ''' Configures Camera3 from this render's viewport and this instance's offsets and zoom. With
    ''' parallel processing it runs two Parallel.For passes: trace every row, show a preview, then
    ''' smooth or supersample. Otherwise it uses SimulateProcess serially, tracing and anti-aliasing
    ''' each row and writing it straight to bmp2.
    ''' </summary>
    Private Sub RayTraceSceneForCamera3Sub(ByVal cancelToken As CancellationToken)
        Dim antiAliasingLevel As Integer = AntiAliasing
        Dim timeStart As DateTime = DateTime.Now

        RearrangeShapedWRTCameraDistance(tmpscene)

        Dim buffer As Color(,) = New Color(tmpviewport.Width + 1, tmpviewport.Height + 1) {}
        ' Screen space is 2 units wide (w = 1 on each side) and 2h high, which keeps the pixel
        ' aspect; a 400x300 viewport gives h = 0.75.
        Dim h As Double = tmpviewport.Height/CDbl(tmpviewport.Width)
        Dim w As Double = 1
        bmp2 = tmpbmp
        ' Camera3 is configured here, before any ray is built.
        tmpscene.Camera3.viewportW = tmpviewport.Width
        tmpscene.Camera3.viewportH = tmpviewport.Height
        tmpscene.Camera3.OffsetX = OffsetX
        tmpscene.Camera3.OffsetY = OffsetY
        tmpscene.Camera3.ZoomFactor = ZoomFactor
        ' Counts (Width+1) * (Height+1) cells for the progress label text only; a 400x300 viewport
        ' gives 401 * 301 = 120701.
        Dim totaliters As Integer = (tmpviewport.Width + 1)*(tmpviewport.Height + 1)

        TotalThreads = 0

        Dim partToProcess As Integer = 0

        If tmpuseParallelProcessing Then
            Try
                RayTracingCompleted = False

                ' Pass 1 traces rows 0..Height (the upper bound is exclusive) in any order into
                ' buffer, without anti-aliasing. Each worker reuses its thread-local Color() array
                ' for every row it handles, filling it before passing it to RenderUpdate.
                Parallel.For(Of Color())(0, tmpviewport.Height + 1,
                             Function() New Color(tmpviewport.Width + 1) {},
                             Function(y As Integer, loopstate As ParallelLoopState, scanline As Color())
                                 Try
                                     SimulateProcessPart1(y, w, h, antiAliasingLevel, tmpg, tmpviewport, tmpscene, buffer, cancelToken)
                                     ' partToProcess counts finished rows across workers and
                                     ' drives the percentage, because rows finish out of order.
                                     partToProcess = partToProcess + 1
                                     Dim tp As Double = CDbl(partToProcess)/tmpviewport.Height
                                     For x As Integer = 0 To tmpviewport.Width + 1
                                         scanline(x) = buffer(x, y)
                                     Next
                                     ' The third argument carries TotalThreads, the number of rows
                                     ' currently in progress, and elapsed is passed as 0.
                                     RaiseEvent RenderUpdate(CInt(tp*100), 0, TotalThreads, y - 1, y, scanline)
                                 Catch ex As AggregateException
                                 End Try
                                 ' Returning the array hands it on as the worker's local state for
                                 ' its next row; the final delegate does nothing with it.
                                 Return scanline
                             End Function,
                             Sub(scanline As Color())
                             End Sub)

                ' First-pass preview: each cell is drawn blended halfway with Color(1, 1, 1). When
                ' AntiAliasing is None, no second pass follows, so the cells are drawn as traced.
                Dim border As Color = New Color(1, 1, 1)

                'copy Image
                For y As Integer = 0 To tmpviewport.Height + 1
                    For x As Integer = 0 To tmpviewport.Width + 1
                        ' Uses the same one-cell lag as elsewhere: buffer (x-1, y-1) goes to pixel
                        ' (x-2, y-2). A failing SetPixel is caught, and only that pixel is
                        ' skipped.
                        If ((x > 1) And (y > 1)) Then
                            Dim blended As Color = If(AntiAliasing = AntiAliasing.None, buffer(x - 1, y - 1), buffer(x - 1, y - 1).Blend(border, 0.5))
                            If Not (blended Is Nothing) Then
                                Try
                                    bmp2.SetPixel(x - 2, y - 2, blended.ToArgb())
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                Next


                ' Resets the counters for pass 2. partToProcess starts at 1 because pass 2 handles
                ' rows 1..Height.
                TotalThreads = 0
                partToProcess = 1

                If Not (AntiAliasing = AntiAliasing.None) Then
                    ' In pass 2, SimulateProcessPart2 for row y finishes buffer row y-1, and the
                    ' scanline reported for row y is buffer row y-1.
                    Parallel.For(Of Color())(1, tmpviewport.Height + 1,
                                 Function() New Color(tmpviewport.Width + 1) {},
                                 Function(y As Integer, loopstate As ParallelLoopState, scanline As Color())
                                     Try
                                         SimulateProcessPart2(y, w, h, antiAliasingLevel, tmpg,
                                                              tmpviewport, tmpscene, buffer,
                                                              cancelToken)
                                         partToProcess = partToProcess + 1
                                         Dim tp As Double = CDbl(partToProcess)/tmpviewport.Height
                                         For x As Integer = 0 To tmpviewport.Width + 1
                                             scanline(x) = buffer(x, y - 1)
                                         Next
                                         RaiseEvent RenderUpdate(CInt(tp*100), 0, TotalThreads, y - 1, y, scanline)
                                     Catch ex As AggregateException
                                     End Try
                                     Return scanline
                                 End Function,
                                 Sub(scanline As Color())
                                 End Sub)

                    'copy Image
                    For y As Integer = 0 To tmpviewport.Height + 1
                        For x As Integer = 0 To tmpviewport.Width + 1
                            If ((x > 1) And (y > 1)) Then
                                ' This copy writes the final colours, without the preview blend.
                                Dim blended As Color = buffer(x - 1, y - 1)
                                If Not (blended Is Nothing) Then
                                    Try
                                        bmp2.SetPixel(x - 2, y - 2, blended.ToArgb())
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    Next

                End If
            Finally
                ' Set even when a pass throws, so the flag reports completion in every case.
                RayTracingCompleted = True
            End Try

        Else
            ' Takes rows 0..Height+1 in order. SimulateProcess draws into bmp2 itself, so this
            ' loop only reports progress, checks for cancellation and updates the labels.
            For y As Integer = 0 To tmpviewport.Height + 1
                Try
                    Dim scanline3(tmpviewport.Width + 1) As Color
                    SimulateProcess(y, w, h, antiAliasingLevel, tmpg, tmpviewport, tmpscene, buffer)

                    Dim tp As Double = CDbl(y)/tmpviewport.Height
                    Dim elapsedmS As Double = (DateTime.Now.Subtract(timeStart)).TotalMilliseconds
                    Dim estimatedmS As Double = elapsedmS/tp - elapsedmS

                    For x As Integer = 0 To tmpviewport.Width + 1
                        scanline3(x) = buffer(x, y)
                    Next

                    ' Elapsed time is real here, and the third slot again carries TotalThreads.
                    RaiseEvent RenderUpdate(CInt(tp*100), elapsedmS, TotalThreads, y - 1, y, scanline3)

                    ' Cancellation takes effect only between rows, after the finished row has been
                    ' reported.
                    If (CancelRequested) Then
                        Exit For
                    End If

                    If (Not ThreadLabel Is Nothing) Then
                        ' Shows TotalThreads + 1. After SimulateProcess returns, the counter is
                        ' back to its value from before the row.
                        ThreadLabel.Text = TotalThreads + 1
                    End If

                    If (Not ProgressLabel Is Nothing) Then
                        ' Shows the cells counted before the current row; for a 400x300 viewport
                        ' at y = 10 this reads (3609/120701), since 401 * 9 = 3609.
                        ProgressLabel.Text = "(" & (tmpviewport.Width + 1)*(y - 1) & "/" & totaliters & ")"
                        ProgressLabel.Refresh()
                    End If

                Catch ex As AggregateException
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when all nine cells of the 3x3 block ending at (x, y) hold a colour. x and
    ''' y must be at least 2, or the indices drop below 0.
    ''' </summary>
    Private Function Check2Proceed(ByVal buffer As Color(,), x As Integer, y As Integer) As Boolean
        For yy As Integer = -2 To 0
            For xx As Integer = -2 To 0
                If buffer(x + xx, y + yy) Is Nothing Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each SimulateProcess variant raises it when a row starts and lowers it when the row ends, so
    ''' it reflects how many rows are being processed at once. It is reset to 0 before each parallel
    ''' pass.
    ''' </summary>
    Dim TotalThreads As Integer = 0

    ''' <summary>
    ''' Traces all of row y through Camera3 and, one cell behind, anti-aliases and writes pixel
    ''' (x-2, y-2) of bmp2, mirroring what RayTraceScene does on a Graphics surface. Each pixel has
    ''' its own Try, so a failing ray or SetPixel drops only that pixel. Always returns True.
    ''' </summary>
    Private Function SimulateProcess(ByVal y As Integer, ByVal w As Double, ByVal h As Double, ByVal maxsamples As Integer, ByVal g As Graphics, ByVal viewport As Rectangle, ByVal scene As Scene, ByVal buffer As Color(,)) As Boolean
        Dim yscreen As Double
        Dim xscreen As Double

        TotalThreads = TotalThreads + 1

        For x As Integer = 0 To viewport.Width + 1
            Try

                ' With offsets 0, h = 0.75 and a 400x300 viewport, x = 0 gives -1 and x = 200
                ' gives 0, while y = 0 gives +0.75 and y = 300 gives -0.75. Rows grow downward
                ' while yscreen grows upward.
                yscreen = (-(y + OffsetY)*h)/viewport.Height*2 + h
                xscreen = ((x - OffsetX)*w)/viewport.Width*2 - w

                Dim ray As Ray = scene.Camera3.GetRay(xscreen, yscreen)
                ' Screen holds the pixel position, so TestIntersection with DoitCheck True can
                ' skip a PlaneQuad whose InsideLimits rejects it.
                ray.Screen.x = x
                ray.Screen.y = y
                buffer(x, y) = CalculateColor(ray, scene)

                If (x > 1) And (y > 1) Then
                    If Not (AntiAliasing = AntiAliasing.None) Then
                        Dim average As Color =
                                (buffer(x - 2, y - 2) + buffer(x - 1, y - 2) + buffer(x, y - 2) +
                                 buffer(x - 2, y - 1) + buffer(x - 1, y - 1) + buffer(x, y - 1) +
                                 buffer(x - 2, y) + buffer(x - 1, y) + buffer(x, y))/9

                        If (AntiAliasing = AntiAliasing.Quick) Then
                            buffer(x - 1, y - 1) = average
                        Else
                            If (average.Distance(buffer(x - 1, y - 1)) > 0.18) Then
                                Dim xx, yy As Double

                                For sample As Integer = 0 To maxsamples - 1
                                    xx = Sign(sample Mod 4 - 1.5)*(IntNoise(x + y*viewport.Width*maxsamples*2 + sample) + 1)/4
                                    yy = Sign(sample Mod 2 - 0.5)*(IntNoise(x + y*viewport.Width*maxsamples*2 + 1 + sample) + 1)/4

                                    ' With w = 1 the sample column is x - 1 + xx, centred on the
                                    ' cell being smoothed; Screen.x gets the same value.
                                    xscreen = ((x - w + xx - OffsetX)*w)/viewport.Width*2 - w
                                    yscreen = ((-y + h + yy - OffsetY)*h)/viewport.Height*2 + h

                                    ray = scene.Camera3.GetRay(xscreen, yscreen)
                                    ray.Screen.x = x - w + xx
                                    ray.Screen.y = -(-y + h + yy)
                                    buffer(x - 1, y - 1) = buffer(x - 1, y - 1) + CalculateColor(ray, scene)
                                Next

                                buffer(x - 1, y - 1) = buffer(x - 1, y - 1)/CDbl(maxsamples + 1)
                            End If
                        End If
                    End If

                    Dim p As Color = buffer(x - 1, y - 1)

                    ' bmp2 is written pixel by pixel here, so on the serial path the bitmap fills
                    ' in as rows finish.
                    bmp2.SetPixel(x - 2, y - 2, p.ToArgb())

                End If
            Catch ex As Exception
            End Try
        Next

        TotalThreads = TotalThreads - 1

        Return True
    End Function

    ''' <summary>
    ''' Performs the first parallel pass for row y, tracing every cell of the row into buffer with
    ''' no anti-aliasing and no drawing. The row's vertical coordinate and the horizontal step
    ''' 2w/Width are computed once, and xscreen matches SimulateProcess's formula. Always returns
    ''' True.
    ''' </summary>
    Private Function SimulateProcessPart1(ByVal y As Integer, ByVal w As Double, ByVal h As Double, ByVal maxsamples As Integer, ByVal g As Graphics, ByRef viewport As Rectangle, ByVal scene As Scene, ByVal buffer As Color(,), cancelToken As CancellationToken) As Boolean

        TotalThreads = TotalThreads + 1

        Dim yscreen = (-(y + OffsetY)*h)/viewport.Height*2 + h
        Dim step1 As Double = w/viewport.Width*2

        For x As Integer = 0 To viewport.Width + 1
            Try

                ' ThrowIfCancellationRequested raises OperationCanceledException, which the
                ' per-pixel Catch absorbs. Every remaining pixel of the row then throws the same
                ' way, so after cancellation the rest of the row is skipped and its cells stay
                ' empty.
                If cancelToken.IsCancellationRequested Then
                    cancelToken.ThrowIfCancellationRequested()
                End If

                Dim xscreen = (x - OffsetX)*step1 - w
                Dim ray As Ray = scene.Camera3.GetRay(xscreen, yscreen)
                ray.Screen.x = x
                ray.Screen.y = y
                buffer(x, y) = CalculateColor(ray, scene)

            Catch ex As Exception
            End Try
        Next

        TotalThreads = TotalThreads - 1

        Return True
    End Function

    ''' <summary>
    ''' Performs the second parallel pass for row y, smoothing or supersampling cell (x-1, y-1) from
    ''' its 3x3 neighbourhood as SimulateProcess does. It does not trace (x, y) again and does not
    ''' draw; the caller copies buffer into the bitmap afterwards.
    ''' </summary>
    Private Function SimulateProcessPart2(ByVal y As Integer, ByVal w As Double, ByVal h As Double, ByVal maxsamples As Integer, ByVal g As Graphics, ByRef viewport As Rectangle, ByVal scene As Scene, ByVal buffer As Color(,), cancelToken As CancellationToken) As Boolean

        TotalThreads = TotalThreads + 1

        Dim yscreen = (-(y + OffsetY)*h)/viewport.Height*2 + h
        Dim step1 As Double = w/viewport.Width*2

        For x As Integer = 0 To viewport.Width + 1
            Try

                Dim xscreen = (x - OffsetX)*step1 - w
                Dim ray As Ray = scene.Camera3.GetRay(xscreen, yscreen)
                ray.Screen.x = x
                ray.Screen.y = y

                If ((x > 1) And (y > 1)) And Not (AntiAliasing = AntiAliasing.None) Then

                    Dim average As Color

                    Try
                        ' Pass 1 can leave cells empty, for example in cancelled rows. The average
                        ' is therefore taken only when all nine cells exist; otherwise, or if
                        ' adding the colours throws, the cell's own colour is used.
                        If Check2Proceed(buffer, x, y) Then
                            average = (
                                          buffer(x - 2, y - 2) + buffer(x - 1, y - 2) + buffer(x, y - 2) +
                                          buffer(x - 2, y - 1) + buffer(x - 1, y - 1) + buffer(x, y - 1) +
                                          buffer(x - 2, y) + buffer(x - 1, y) + buffer(x, y))/9
                        Else
                            average = buffer(x - 1, y - 1)
                        End If

                    Catch ex As Exception
                        average = buffer(x - 1, y - 1)
                    End Try

                    If (AntiAliasing = AntiAliasing.Quick) Then
                        buffer(x - 1, y - 1) = average
                    Else
                        ' Uses the same 0.18 threshold, quadrant offsets and level + 1 division as
                        ' SimulateProcess.
                        If (average.Distance(buffer(x - 1, y - 1)) > 0.18) Then
                            Dim xx, yy As Double

                            For sample As Integer = 0 To maxsamples - 1
                                xx = Sign(sample Mod 4 - 1.5)*(IntNoise(x + y*viewport.Width*maxsamples*2 + sample) + 1)/4
                                yy = Sign(sample Mod 2 - 0.5)*(IntNoise(x + y*viewport.Width*maxsamples*2 + 1 + sample) +
                                                               1)/4

                                xscreen = ((x - w + xx - OffsetX)*w)/viewport.Width*2 - w
                                yscreen = ((-y + h + yy - OffsetY)*h)/viewport.Height*2 + h

                                Dim ray1 As Ray = scene.Camera3.GetRay(xscreen, yscreen)
                                ray1.Screen.x = x - w + xx
                                ray1.Screen.y = -(-y + h + yy)
                                buffer(x - 1, y - 1) = buffer(x - 1, y - 1) + CalculateColor(ray1, scene)
                            Next

                            buffer(x - 1, y - 1) = buffer(x - 1, y - 1)/CDbl(maxsamples + 1)
                        End If
                    End If

                End If
            Catch ex As Exception
            End Try
        Next

        TotalThreads = TotalThreads - 1

        Return True
    End Function


    ''' <summary>
    ''' Handles a primary ray. TestIntersection runs with DoitCheck True, so it walks scene.Shapes
    ''' in order and applies PlaneQuad screen limits through ray.Screen. It also fills infos with
    ''' every hit, sorted by distance, for transparency compositing in RayTrace.
    ''' </summary>
    Public Function CalculateColor(ByVal ray As Ray, ByVal scene As Scene) As Color
        Dim infos As IntersectInfos = Nothing
        Dim info As IntersectInfo = TestIntersection(ray, scene, Nothing, infos, True)
        If (info.IsHit) Then
            Return RayTrace(info, infos, ray, scene, 0)
        End If
        Return scene.Background.Color
    End Function

    ''' <summary>
    ''' For a transparent nearest hit, composites the sorted hit list back to front. The farthest
    ''' hit's colour is the starting point; each nearer transparent hit mixes its own colour by (1 -
    ''' T) with what lies behind by T, and each nearer opaque hit replaces it. An opaque hit, or an
    ''' empty list, returns info.Color.
    ''' </summary>
    Private Function GetColorWithTransparency(ByVal info As IntersectInfo, ByVal infos As IntersectInfos) As Color
        Dim lastColor As Color

        If (info.Element.Material.Transparency > 0) Then

            lastColor = info.Color

            Dim lcount As Integer = infos.Count
            If lcount > 6 Then
                lcount = lcount
            End If

            ' For example, hits [glass T = 0.4 red, wall blue] start from blue, and the glass then
            ' gives red * 0.6 + blue * 0.4. The list also holds hits at negative distance, because
            ' TestIntersection records every hit.
            For t As Integer = lcount - 1 To 0 Step -1

                If (t = lcount - 1) Then
                    'This is the last colour
                    lastColor = infos(t).Color
                Else
                    If (infos(t).Element.Material.Transparency > 0) Then
                        lastColor = infos(t).Color*(1 - infos(t).Element.Material.Transparency) _
                            + lastColor*infos(t).Element.Material.Transparency

                    Else
                        lastColor = infos(t).Color
                    End If
                End If

            Next

            Return lastColor
        Else
            Return info.Color
        End If
    End Function

    ''' <summary>
    ''' For a transparent hit, returns the colour of the first listed hit that is farther away, or
    ''' its own colour when none is farther. An opaque hit returns its own colour.
    ''' </summary>
    Private Function GetColorWithTransparencyOld(ByVal info As IntersectInfo, ByVal infos As IntersectInfos) As Color
        If (info.Element.Material.Transparency > 0) Then
            Dim lastColor As Color = info.Color
            For Each infoCurrent As IntersectInfo In infos
                If (infoCurrent.Distance > info.Distance) Then
                    lastColor = info.Color*(1 - info.Element.Material.Transparency) _
                                + infoCurrent.Color*info.Element.Material.Transparency
                    Return infoCurrent.Color
                End If
            Next
        Else
            Return info.Color
        End If
        Return info.Color
    End Function

    ''' <summary>
    ''' For a transparent hit, returns the position of the first entry in the list that does not
    ''' equal info, which is the nearest other hit because the list is sorted; otherwise, or when
    ''' there is no such entry, returns its own position. RayTrace starts the shadow ray there.
    ''' </summary>
    Private Function GetPositionTransParency(ByVal info As IntersectInfo, ByVal infos As IntersectInfos) As Vector
        If (info.Element.Material.Transparency > 0) Then
            For Each infoCurrent As IntersectInfo In infos
                If Not (infoCurrent.Equals(info)) Then
                    Return infoCurrent.Position
                End If
            Next
        Else
            Return info.Position
        End If
        Return info.Position

    End Function

    ''' <summary>
    ''' Makes the same choice as GetPositionTransParency but returns the element. RayTrace excludes
    ''' that element from the shadow test, so the ray's start point and the excluded shape belong to
    ''' the same hit.
    ''' </summary>
    Private Function GetInfoElementTransParency(ByVal info As IntersectInfo, ByVal infos As IntersectInfos) As IShape
        If (info.Element.Material.Transparency > 0) Then
            For Each infoCurrent As IntersectInfo In infos
                If Not (infoCurrent.Equals(info)) Then
                    Return infoCurrent.Element
                End If
            Next
        Else
            Return info.Element
        End If
        Return info.Element
    End Function

    ''' <summary>
    ''' Shades hit info at recursion depth depth. It starts from an ambient term on the composited
    ''' colour, then for each light adds a diffuse term, reflection and refraction (while depth &lt;
    ''' 3), a shadow factor and a specular highlight. infos1 is the sorted hit list from the
    ''' TestIntersection call that produced info.
    ''' </summary>
    Private Function RayTrace(ByVal info As IntersectInfo, ByVal infos1 As IntersectInfos, ByVal ray As Ray, ByVal scene As Scene, ByVal depth As Integer) As Color
        Dim color As Color = GetColorWithTransparency(info, infos1)
        color = color*scene.Background.Ambience
        ' The specular exponent grows tenfold per unit of Gloss: Gloss 0 gives 10 and Gloss 1
        ' gives 100.
        Dim shine As Double = Pow(10, info.Element.Material.Gloss + 1)

        ' Reflection, refraction and shadow sit inside the light loop. With two lights, the colour
        ' is blended with the reflection twice and can be darkened by two shadows.
        For Each light As Light In scene.Lights
            Dim v As Vector = (light.Position - info.Position).Normalize()

            ' Lambert term d = L·N; a surface facing away (d <= 0) gets nothing. RenderDiffuse
            ' picks the composited colour, and otherwise the plain hit colour is used, so the
            ' diffuse term is added either way.
            If (RenderDiffuse) Then
                Dim d As Double = v.Dot(info.Normal)
                If (d > 0) Then
                    color += GetColorWithTransparency(info, infos1)*light.Color*d
                End If
            Else
                Dim NdotL As Double = v.Dot(info.Normal)
                If (NdotL > 0) Then
                    color += info.Color*light.Color*NdotL
                End If
            End If

            ' Depths 0 to 2 spawn secondary rays, so a path has at most three levels beyond the
            ' primary hit.
            If (depth < 3) Then

                If (RenderReflection AndAlso info.Element.Material.Reflection > 0) Then
                    Dim reflectionRay As Ray = GetReflectionRay(info.Position, info.Normal, ray.Direction)
                    Dim reflectionInfos As IntersectInfos = Nothing
                    ' With DoitCheck False, the shapes come from
                    ' SortShapesForCurrentRayIntersection and PlaneQuad screen limits are not
                    ' applied. The reflecting element itself is excluded.
                    Dim reflectionInfo As IntersectInfo = TestIntersection(reflectionRay, scene, info.Element, reflectionInfos,
                                                                           False)

                    ' A hit at negative distance, or no hit at all, counts as a miss and takes the
                    ' background colour.
                    If (reflectionInfo.IsHit AndAlso reflectionInfo.Distance > 0) Then
                        reflectionInfo.Color = RayTrace(reflectionInfo, reflectionInfos, reflectionRay, scene, depth + 1)
                    Else
                        reflectionInfo.Color = scene.Background.Color
                    End If

                    If (info.Element.Material.Transparency > 0) Then
                        color = color.Blend(reflectionInfo.Color,
                                            info.Element.Material.Reflection)
                    Else
                        color = color.Blend(reflectionInfo.Color,
                                            info.Element.Material.Reflection)
                    End If
                End If

                ' Bends the ray into the element, intersects the same element to find the exit
                ' point, and bends it again there. It then traces onward with that element
                ' excluded, using the background colour if there is no exit hit.
                If (RenderRefraction AndAlso info.Element.Material.Transparency > 0) Then
                    Dim refractionRay As Ray = GetRefractionRay(info.Position, info.Normal, ray.Direction,
                                                                info.Element.Material.Refraction)
                    Dim refractionInfo As IntersectInfo = info.Element.Intersect(refractionRay)

                    If (refractionInfo.IsHit) Then
                        refractionRay = GetRefractionRay(refractionInfo.Position, refractionInfo.Normal,
                                                         refractionRay.Direction,
                                                         refractionInfo.Element.Material.Refraction)
                        Dim infos As IntersectInfos = Nothing
                        refractionInfo = TestIntersection(refractionRay, scene, info.Element, infos, False)
                        If (refractionInfo.IsHit AndAlso refractionInfo.Distance > 0) Then
                            refractionInfo.Color = RayTrace(refractionInfo, infos, refractionRay, scene, depth + 1)
                        Else
                            refractionInfo.Color = scene.Background.Color
                        End If
                    Else
                        refractionInfo.Color = scene.Background.Color
                    End If

                    ' The refracted colour replaces the current one in proportion to Transparency.
                    color = color.Blend(refractionInfo.Color, info.Element.Material.Transparency)
                End If
            End If

            Dim shadowInfo As New IntersectInfo()

            If (RenderShadow) Then
                ' For a transparent hit, the shadow ray starts at the next hit in the list and
                ' ignores that hit's element, so the transparent surface does not block its own
                ' light.
                Dim lray As New Ray(GetPositionTransParency(info, infos1), v)
                Dim s As IShape
                s = GetInfoElementTransParency(info, infos1)
                shadowInfo = TestIntersection(lray, scene, s, Nothing, False)
                If (shadowInfo.IsHit) _
                    AndAlso (Not (shadowInfo.Element.Equals(s))) Then
                    ' ^ binds tighter than *, so the factor is 0.5 + 0.5 * sqrt(T). An opaque
                    ' blocker halves the colour, T = 0.25 gives 0.75, and T = 1 leaves the colour
                    ' unchanged.
                    color = color*(0.5 + 0.5*shadowInfo.Element.Material.Transparency ^ 0.5)
                End If
            End If

            ' Skipped whenever the shadow test hit something.
            If (Me.RenderHighlights AndAlso Not (shadowInfo.IsHit) AndAlso info.Element.Material.Gloss > 0) Then
                Dim lv As Vector = (info.Element.Position - light.Position).Normalize()
                Dim e As Vector = (scene.Camera.Position - info.Element.Position).Normalize()
                ' Forms a half vector from -lv, which points from the element toward the light,
                ' and e, which points toward scene.Camera. Both are measured from the element's
                ' Position rather than from the hit point.
                Dim h As Vector = (e - lv).Normalize()
                Dim intensity As Double = 0
                ' For example, N·h = 0.99 with shine 100 gives 0.99^100 ≈ 0.37 times the light
                ' colour, while N·h = 0.9 gives about 0.00003.
                intensity = Pow(Max(info.Normal.Dot(h), 0), shine)
                color = color + light.Color*intensity
            End If
        Next

        color.Limit()
        Return color
    End Function

    ''' <summary>
    ''' Shades without a hit list. The plain hit colour is used throughout, the diffuse term depends
    ''' on RenderDiffuse alone, and every intersection uses the three-argument TestIntersection over
    ''' scene.Shapes in stored order. Shadow rays start at the hit point and exclude only its
    ''' element.
    ''' </summary>
    Private Function RayTrace(ByVal info As IntersectInfo, ByVal ray As Ray, ByVal scene As Scene, ByVal depth As Integer) _
        As _
        Color
        Dim color As Color = info.Color*scene.Background.Ambience
        Dim shine As Double = Pow(10, info.Element.Material.Gloss + 1)

        For Each light As Light In scene.Lights
            Dim v As Vector = (light.Position - info.Position).Normalize()

            If (RenderDiffuse) Then
                Dim d As Double = v.Dot(info.Normal)
                If (d > 0) Then
                    color += info.Color*light.Color*d
                End If
            End If

            If (depth < 3) Then

                If (RenderReflection AndAlso info.Element.Material.Reflection > 0) Then
                    Dim reflectionRay As Ray = GetReflectionRay(info.Position, info.Normal, ray.Direction)
                    Dim reflectionInfo As IntersectInfo = TestIntersection(reflectionRay, scene, info.Element)

                    If (reflectionInfo.IsHit AndAlso reflectionInfo.Distance > 0) Then
                        reflectionInfo.Color = RayTrace(reflectionInfo, reflectionRay, scene, depth + 1)
                    Else
                        reflectionInfo.Color = scene.Background.Color
                    End If

                    color = color.Blend(reflectionInfo.Color, info.Element.Material.Reflection)
                End If

                If (RenderRefraction AndAlso info.Element.Material.Transparency > 0) Then
                    Dim refractionRay As Ray = GetRefractionRay(info.Position, info.Normal, ray.Direction,
                                                                info.Element.Material.Refraction)
                    Dim refractionInfo As IntersectInfo = info.Element.Intersect(refractionRay)

                    If (refractionInfo.IsHit) Then
                        refractionRay = GetRefractionRay(refractionInfo.Position, refractionInfo.Normal,
                                                         refractionRay.Direction,
                                                         refractionInfo.Element.Material.Refraction)
                        refractionInfo = TestIntersection(refractionRay, scene, info.Element)
                        If (refractionInfo.IsHit AndAlso refractionInfo.Distance > 0) Then
                            refractionInfo.Color = RayTrace(refractionInfo, refractionRay, scene, depth + 1)
                        Else
                            refractionInfo.Color = scene.Background.Color
                        End If
                    Else
                        refractionInfo.Color = scene.Background.Color
                    End If

                    color = color.Blend(refractionInfo.Color, info.Element.Material.Transparency)
                End If
            End If

            Dim shadowInfo As New IntersectInfo()

            If (RenderShadow) Then
                Dim lray As New Ray(info.Position, v)
                shadowInfo = TestIntersection(lray, scene, info.Element)
                If (shadowInfo.IsHit) _
                    AndAlso (Not (shadowInfo.Element.Equals(info.Element))) Then
                    color = color*(0.5 + 0.5*shadowInfo.Element.Material.Transparency ^ 0.5)
                End If
            End If

            If (Me.RenderHighlights AndAlso Not (shadowInfo.IsHit) AndAlso info.Element.Material.Gloss > 0) Then
                Dim lv As Vector = (info.Element.Position - light.Position).Normalize()
                Dim e As Vector = (scene.Camera.Position - info.Element.Position).Normalize()
                Dim h As Vector = (e - lv).Normalize()
                Dim intensity As Double = 0
                intensity = Pow(Max(info.Normal.Dot(h), 0), shine)
                color = color + light.Color*intensity
            End If
        Next

        color.Limit()
        Return color
    End Function

    ''' <summary>
    ''' Sorts all shapes except the last two by straight-line distance from Camera3.Eye, nearest
    ''' first, and appends the last two unchanged. With five shapes, indices 0..2 are sorted and
    ''' shapes 3 and 4 stay at the end. Two or fewer shapes are left as they are. Always returns
    ''' True.
    ''' </summary>
    Private Function RearrangeShapedWRTCameraDistance(ByVal scene As Scene) As Boolean
        If (scene.Shapes.Count > 2) Then
            ' The arrays hold Count - 2 entries (upper bound Count - 3).
            Dim sortvalues(scene.Shapes.Count - 3) As Double
            Dim sortdxns(scene.Shapes.Count - 3) As Integer

            Dim intx As Integer = -1
            For Each shape As IShape In scene.Shapes
                intx += 1
                sortdxns(intx) = intx
                sortvalues(intx) = Math.Sqrt((shape.Position.x - scene.Camera3.Eye.x)^2 + (shape.Position.y - scene.Camera3.Eye.y)^2 + (shape.Position.z - scene.Camera3.Eye.z)^2)
                ' Stops before the last two shapes.
                If intx = scene.Shapes.Count - 3 Then
                    Exit For
                End If
            Next

            ' Array.Sort with a keys array reorders sortdxns along with the distances, giving the
            ' original indices in distance order.
            Array.Sort(sortvalues, sortdxns)

            Dim tmpShapes As New Shapes
            For i = 0 To intx
                tmpShapes.Add(scene.Shapes.Item(sortdxns(i)))
            Next
            tmpShapes.Add(scene.Shapes.Item(scene.Shapes.Count-2))
            tmpShapes.Add(scene.Shapes.Item(scene.Shapes.Count-1))

            ' Replaces the collection, so later intersection tests see the new order.
            scene.Shapes = tmpShapes
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sorts the hit list nearest first and replaces it through ByRef. The keys are Integer, so
    ''' distances are rounded first: 2.4 and 1.6 both become 2 and may come out in either order.
    ''' Lists of 0 or 1 entries are left alone.
    ''' </summary>
    Private Function ReArrangeInfo(ByRef infos As IntersectInfos) As Boolean
        If (infos.Count > 1) Then
            Dim tmpinfos As New IntersectInfos
            Dim sortvalues(infos.Count - 1) As Integer
            Dim sortdxns(infos.Count - 1) As Integer

            Dim intx As Integer = -1
            For Each Info As IntersectInfo In infos
                intx += 1
                sortvalues(intx) = Info.Distance
                sortdxns(intx) = intx
            Next

            Array.Sort(sortvalues, sortdxns)

            For i = 0 To intx
                tmpinfos.Add(infos(sortdxns(i)))
            Next

            infos = tmpinfos
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the nearest hit at non-negative distance, skipping exclude, or a fresh IntersectInfo
    ''' with Distance Double.MaxValue when nothing qualifies. It fills infos1 (creating it if
    ''' Nothing, clearing it otherwise) with every hit reported. DoitCheck True walks scene.Shapes
    ''' and skips a PlaneQuad whose InsideLimits rejects ray.Screen; False walks
    ''' SortShapesForCurrentRayIntersection's order without that check.
    ''' </summary>
    Private Function TestIntersection(ByVal ray As Ray, ByVal scene As Scene, ByVal exclude As IShape, ByRef infos1 As IntersectInfos,
                                      ByVal DoitCheck As Boolean) As IntersectInfo
        Dim hitcount As Integer = 0
        Dim lowestInfo As New IntersectInfo()
        lowestInfo.Distance = Double.MaxValue

        Dim x As Integer = -1
        If (infos1 Is Nothing) Then
            infos1 = New IntersectInfos()
        End If
        infos1.Clear()

        Dim shapes As Shapes

        If DoitCheck Then
            shapes = scene.Shapes
        Else
            shapes = scene.SortShapesForCurrentRayIntersection(ray)
        End If

        Dim dontexclude As Boolean
        For Each shape As IShape In shapes
            x += 1
            dontexclude = True
            If DoitCheck Then
                If (TypeOf shape Is PlaneQuad) Then
                    If Not shape.InsideLimits(ray.Screen.x, ray.Screen.y) Then
                        dontexclude = False
                    End If
                End If
            End If

            If dontexclude Then
                If (shape.Equals(exclude)) Then
                    Continue For
                End If

                Dim info As IntersectInfo = shape.Intersect(ray)

                If (info.IsHit) Then
                    infos1.Add(info)
                End If

                ' Strict < keeps the earlier shape when distances are equal. HitCount counts how
                ' often the nearest hit improved, not all hits: distances 5, 3, 7 in walk order
                ' give 2.
                If (info.IsHit AndAlso info.Distance < lowestInfo.Distance AndAlso info.Distance >= 0) Then
                    lowestInfo = info
                    hitcount += 1
                End If
            End If
        Next

        lowestInfo.HitCount = hitcount

        ' Sorting makes infos1 nearest-first, which GetColorWithTransparency and the
        ' Get...TransParency helpers rely on.
        ReArrangeInfo(infos1)

        Return lowestInfo
    End Function

    ''' <summary>
    ''' Runs the same nearest-hit search without a hit list or screen limits, always over
    ''' scene.Shapes in stored order. A miss returns a fresh IntersectInfo with Distance
    ''' Double.MaxValue and HitCount 0.
    ''' </summary>
    Private Function TestIntersection(ByVal ray As Ray, ByVal scene As Scene, ByVal exclude As IShape) As IntersectInfo
        Dim hitcount As Integer = 0
        Dim lowestInfo As New IntersectInfo()
        lowestInfo.Distance = Double.MaxValue

        Dim x As Integer = -1
        For Each shape As IShape In scene.Shapes
            x += 1
            If (shape.Equals(exclude)) Then
                Continue For
            End If

            Dim info As IntersectInfo = shape.Intersect(ray)

            If (info.IsHit AndAlso info.Distance < lowestInfo.Distance AndAlso info.Distance >= 0) Then
                lowestInfo = info
                hitcount += 1
            End If
        Next

        lowestInfo.HitCount = hitcount

        Return lowestInfo
    End Function

    ''' <summary>
    ''' Mirror reflection R = V - 2(N·V)N, starting at P. For example, V = (1, -1, 0) and N = (0, 1,
    ''' 0) give c1 = 1 and R = (1, 1, 0).
    ''' </summary>
    Private Function GetReflectionRay(ByVal P As Vector, ByVal N As Vector, ByVal V As Vector) As Ray
        Dim c1 As Double = -N.Dot(V)
        Dim R1 As Vector = V + N*2*c1
        Return New Ray(P, R1)
    End Function

    ''' <summary>
    ''' Bends V at a surface with normal N by the ratio refraction. For example, V = (0, -1, 0), N =
    ''' (0, 1, 0) and refraction 0.5 give N·V = -1, k = 1 and R1 = (0, -1, 0), so a head-on ray
    ''' passes straight through.
    ''' </summary>
    Private Function GetRefractionRay(ByVal P As Vector, ByVal N As Vector, ByVal V As Vector,
                                      ByVal refraction As Double) As Ray
        Dim mynent As Double = N.Dot(V)
        Dim k As Double = 1 - refraction*refraction*(1 - mynent*mynent)

        ' A negative k is left unrooted and used as it is in the formula below.
        If (k >= 0) Then
            k = Sqrt(k)
        End If

        ' The root takes the sign of N.V, so N may face toward or away from the ray; with refraction 1
        ' the ray goes on unbent either way.
        Dim R1 As Vector = (N*(refraction*mynent - Sign(mynent)*k) - V*refraction)*-1
        R1.Normalize()
        Return New Ray(P, R1)
    End Function

    ''' <summary>
    ''' The Camera3 path's target bitmap. SimulateProcess writes to it per pixel, and the parallel
    ''' path copies buffer into it after each pass.
    ''' </summary>
    Private bmp2 As Bitmap
    ''' <summary>
    ''' The tmp* fields carry RayTraceSceneForCamera3's arguments to its worker and are shared by
    ''' every render on this instance.
    ''' </summary>
    Private tmpg As Graphics
    Private tmpviewport As Rectangle
    Private tmpscene As Scene
    Private tmpbmp As Bitmap
    Private tmpuseParallelProcessing As Boolean
    ''' <summary>
    ''' False while the parallel passes run and True after them, including after an exception.
    ''' </summary>
    Private RayTracingCompleted As Boolean
    Private taskA As Task
    ''' <summary>
    ''' Cleared before each parallel start and set by CancelParallelProcessing; it tells
    ''' RayTraceSceneForCamera3 not to wait on taskA.
    ''' </summary>
    Private taskACancelled As Boolean

End Class
End Namespace
