' Builds the vertex lists for overlay lines drawn with the 3D scene: bounding boxes, legend lines
' with their filled areas, selection lines and temporary handle lines. The source data are shared
' 1-based arrays where each column is one line, rows 1–6 hold its two endpoints and row 7 its
' color. Each Create method first clears its previous line objects. It then turns every stored
' line into two Lines.ModelFormat vertices and hands the array to the matching Initialize method.
' Endpoints that are world points are first projected to screen space, and every endpoint is then
' unprojected at one depth taken from the configuration; in orthographic view their Z is also
' capped below the camera. DrawAllSelectionLines and DrawSelectionLines draw selection lines in 2D
' with a GDI+ pen instead.
Imports System.Drawing.Drawing2D

Namespace DX11.Graphics
    Partial Public Class Graphics : Implements Global.System.IDisposable, Global.System.ICloneable

        ''' <summary>
        ''' Rebuilds the bounding-box overlay from DXBoundingBoxLines. Each of the first
        ''' DXNumberBoundingBoxLines columns holds a world start point in rows 1–3, a world end
        ''' point in rows 4–6 and an integer color in row 7. Every path returns False, and a count
        ''' of zero or less only clears the old lines.
        ''' </summary>
        Public Function CreateBoundingBoxLines() As Boolean

            Call ClearBoundingBoxLines()
            Dim Lines() As Lines.ModelFormat
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim scrX1 As Double
            Dim scrY1 As Double
            Dim scrZ1 As Double
            Dim scrX2 As Double
            Dim scrY2 As Double
            Dim scrZ2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim z1 As Double
            Dim z2 As Double
            Dim Color As SharpDX.Color4

            If DXNumberBoundingBoxLines > 0 Then
                ' There are two vertices per line and the array is zero-based, so 3 lines give
                ' indexes 0 to 5.
                ReDim Lines((DXNumberBoundingBoxLines * 2) - 1)
                Dim theControl As Global.System.Windows.Forms.Control
                ' The render target is the picture box when one is in use, otherwise the main
                ' form.
                If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
                ScreenWidth = theControl.Width
                ScreenHeight = theControl.Height
                Dim T As Integer
                For T = 1 To DXNumberBoundingBoxLines

                    ' These seed values are replaced by the outputs of the projection calls that
                    ' follow.
                    scrX1 = DXBoundingBoxLines(1, T)
                    scrY1 = DXBoundingBoxLines(2, T)
                    scrZ1 = DXBoundingBoxLines(3, T)
                    scrX2 = DXBoundingBoxLines(4, T)
                    scrY2 = DXBoundingBoxLines(5, T)
                    scrZ2 = DXBoundingBoxLines(6, T)
                    ' Projects both world endpoints to screen space so they can be brought back
                    ' below at a common screen depth.
                    Call TransformRealToScreen(DXBoundingBoxLines(1, T), DXBoundingBoxLines(2, T), DXBoundingBoxLines(3, T), scrX1, scrY1, scrZ1)
                    Call TransformRealToScreen(DXBoundingBoxLines(4, T), DXBoundingBoxLines(5, T), DXBoundingBoxLines(6, T), scrX2, scrY2, scrZ2)


                    Dim zScreen As Single
                    ' All three view branches unproject at the same depth. Only the orthographic
                    ' branch (OrthoView non-zero) also caps the resulting Z.
                    If DXSystem.OrthoView = 0 Then
                        If DXSystem.Perspective Then
                            ' The depth passed to the unprojection is twice the near/far ratio, so
                            ' ScreenNear 0.1 and ScreenDepth 1000 give 0.0002. Both endpoints use
                            ' this one value, so the line lies at a single screen depth whatever
                            ' depth its world points had.
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        Else
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        End If
                    Else
                        zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                        Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                        Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        ' Caps Z at ten near-plane distances below the camera Z. With camera Z 50
                        ' and ScreenNear 0.1 the cap is 49, so a computed z1 of 49.5 becomes 49
                        ' while a z1 of 20 is kept.
                        If z1 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z1 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                        If z2 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z2 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                    End If

                    Dim alpha As Single
                    alpha = 1.0F
                    ' This yellow value is replaced by the stored row-7 color on the next
                    ' statement.
                    Color = New SharpDX.Color4(New SharpDX.Vector4(1.0F, 1.0F, 0.0F, alpha))

                    Color = ConveryIntegerColor2SharpColor(DXBoundingBoxLines(7, T))

                    Lines(2 * T - 2).clr = Color
                    Lines(2 * T - 2).x = x1
                    Lines(2 * T - 2).y = y1
                    Lines(2 * T - 2).z = z1

                    Lines(2 * T - 1).clr = Color
                    Lines(2 * T - 1).x = x2
                    Lines(2 * T - 1).y = y2
                    Lines(2 * T - 1).z = z2

                Next T

                ' Hands the finished vertex list to the bounding-box line initializer, with
                ' Nothing as the second argument.
                Call InitializeBoundingBoxLines(Lines, Nothing)
            Else
                Call ClearBoundingBoxLines()
            End If
            Return False

        End Function

        ''' <summary>
        ''' Rebuilds the legend lines and the filled legend areas from DXLegendLines, which uses the
        ''' same column layout as the bounding-box lines. Rows 1–6 are taken directly as screen
        ''' coordinates, with no world-to-screen step, so the legend follows the screen rather than
        ''' the scene. Every path returns False.
        ''' </summary>
        Public Function CreateLegendLines() As Boolean

            Call ClearLegendLines()
            Dim Lines() As Lines.ModelFormat
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim scrX1 As Double
            Dim scrY1 As Double
            Dim scrZ1 As Double
            Dim scrX2 As Double
            Dim scrY2 As Double
            Dim scrZ2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim z1 As Double
            Dim z2 As Double
            Dim Color As SharpDX.Color4

            If DXNumberLegendLines > 0 Then
                ReDim Lines((DXNumberLegendLines * 2) - 1)
                Dim theControl As Global.System.Windows.Forms.Control
                If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
                ScreenWidth = theControl.Width
                ScreenHeight = theControl.Height
                Dim T As Integer
                For T = 1 To DXNumberLegendLines

                    ' Unlike the bounding-box and selection paths, these values are already screen
                    ' coordinates and go straight to the unprojection.
                    scrX1 = DXLegendLines(1, T)
                    scrY1 = DXLegendLines(2, T)
                    scrZ1 = DXLegendLines(3, T)
                    scrX2 = DXLegendLines(4, T)
                    scrY2 = DXLegendLines(5, T)
                    scrZ2 = DXLegendLines(6, T)

                    Dim zScreen As Single
                    If DXSystem.OrthoView = 0 Then
                        If DXSystem.Perspective Then
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        Else
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        End If
                    Else
                        zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                        Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                        Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        ' The same orthographic cap as for bounding boxes applies: camera Z 50 and
                        ' ScreenNear 0.1 limit Z to 49.
                        If z1 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z1 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                        If z2 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z2 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                    End If

                    Dim alpha As Single
                    alpha = 1.0F
                    Color = New SharpDX.Color4(New SharpDX.Vector4(1.0F, 1.0F, 0.0F, alpha))
                    Color = ConveryIntegerColor2SharpColor(DXLegendLines(7, T))

                    Lines(2 * T - 2).clr = Color
                    Lines(2 * T - 2).x = x1
                    Lines(2 * T - 2).y = y1
                    Lines(2 * T - 2).z = z1

                    Lines(2 * T - 1).clr = Color
                    Lines(2 * T - 1).x = x2
                    Lines(2 * T - 1).y = y2
                    Lines(2 * T - 1).z = z2

                Next T

                ' Each consecutive pair of legend lines gives four vertices a, b, c, d, which
                ' become two triangles (a, b, c) and (d, c, a). That is six area vertices per
                ' pair, filling the quad spanned by the two lines.
                Dim Areas() As UnShaddedAreas.ModelFormat
                Dim AreasCount As Integer = -1
                ' With 4 legend lines there are 2 pairs, so Areas holds 12 vertices, indexes 0 to
                ' 11. AreasCount starts at -1 so that the first increment lands on index 0.
                ReDim Areas(6 * CInt(DXNumberLegendLines / 2) - 1)
                Dim T1 As Integer
                For T1 = 1 To CInt(DXNumberLegendLines / 2)
                    AreasCount += 1
                    ' For T1 = 1 the copied Lines indexes are 0, 1, 2, then 3, 2, 0. For T1 = 2
                    ' they are 4, 5, 6, then 7, 6, 4. Each area vertex takes the color of its line
                    ' vertex.
                    Areas(AreasCount).x = Lines(4 * T1 - 4).x
                    Areas(AreasCount).y = Lines(4 * T1 - 4).y
                    Areas(AreasCount).z = Lines(4 * T1 - 4).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 4).clr
                    AreasCount += 1
                    Areas(AreasCount).x = Lines(4 * T1 - 3).x
                    Areas(AreasCount).y = Lines(4 * T1 - 3).y
                    Areas(AreasCount).z = Lines(4 * T1 - 3).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 3).clr
                    AreasCount += 1
                    Areas(AreasCount).x = Lines(4 * T1 - 2).x
                    Areas(AreasCount).y = Lines(4 * T1 - 2).y
                    Areas(AreasCount).z = Lines(4 * T1 - 2).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 2).clr
                    AreasCount += 1
                    Areas(AreasCount).x = Lines(4 * T1 - 1).x
                    Areas(AreasCount).y = Lines(4 * T1 - 1).y
                    Areas(AreasCount).z = Lines(4 * T1 - 1).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 1).clr
                    AreasCount += 1
                    Areas(AreasCount).x = Lines(4 * T1 - 2).x
                    Areas(AreasCount).y = Lines(4 * T1 - 2).y
                    Areas(AreasCount).z = Lines(4 * T1 - 2).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 2).clr
                    AreasCount += 1
                    Areas(AreasCount).x = Lines(4 * T1 - 4).x
                    Areas(AreasCount).y = Lines(4 * T1 - 4).y
                    Areas(AreasCount).z = Lines(4 * T1 - 4).z
                    Areas(AreasCount).clr = Lines(4 * T1 - 4).clr
                Next T1

                ' Lines and areas are initialized from the same vertex data, so the filled regions
                ' share the legend lines' corners and colors.
                Call InitializeLegendLines(Lines, Nothing)
                Call InitializeUnShaddedLegendAreas(Areas, Nothing)

            Else
                Call ClearLegendLines()
            End If
            Return False

        End Function

        ''' <summary>
        ''' Rebuilds the selection overlay from DXSelectionLines, whose rows 1–6 hold world
        ''' endpoints. Every line gets the single color passed in, and row 7 is not read here. Every
        ''' path returns False.
        ''' </summary>
        Public Function CreateSelectionLines(ByVal inColor As Integer) As Boolean

            Call ClearSelectionLines()
            Dim Lines() As Lines.ModelFormat
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim scrX1 As Double
            Dim scrY1 As Double
            Dim scrZ1 As Double
            Dim scrX2, scrY2, scrZ2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2, z1, z2 As Double
            Dim Color As SharpDX.Color4

            If DXNumberSelectionLines > 0 Then
                ReDim Lines((DXNumberSelectionLines * 2) - 1)
                Dim theControl As Global.System.Windows.Forms.Control
                If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
                ScreenWidth = theControl.Width
                ScreenHeight = theControl.Height
                Dim T As Integer
                For T = 1 To DXNumberSelectionLines

                    ' Projects both world endpoints to screen space before they are unprojected at
                    ' the common depth below.
                    Call TransformRealToScreen(DXSelectionLines(1, T), DXSelectionLines(2, T), DXSelectionLines(3, T), scrX1, scrY1, scrZ1)
                    Call TransformRealToScreen(DXSelectionLines(4, T), DXSelectionLines(5, T), DXSelectionLines(6, T), scrX2, scrY2, scrZ2)

                    Dim zScreen As Single
                    If DXSystem.OrthoView = 0 Then
                        If DXSystem.Perspective Then
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)

                        Else
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        End If
                    Else
                        zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                        Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                        Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        ' In orthographic view the cap comes from the camera-to-focus Z distance
                        ' rather than the near plane. Camera Z 100 and focus Z 0 give a tolerance
                        ' of 10, so any Z above 90 is set to 90. If camera and focus share the
                        ' same Z, the tolerance is 0 and the cap is the camera Z itself.
                        Dim Tolerance As Double = Math.Abs(Camera.GetPosition().Z - Camera.GetFocus.Z) / 10
                        If z1 > Camera.GetPosition().Z - Tolerance Then z1 = Camera.GetPosition().Z - Tolerance
                        If z2 > Camera.GetPosition().Z - Tolerance Then z2 = Camera.GetPosition().Z - Tolerance
                    End If

                    ' Both vertices of every line get the color converted from the integer
                    ' parameter.
                    Color = ConveryIntegerColor2SharpColor(inColor)

                    Lines(2 * T - 2).clr = Color
                    Lines(2 * T - 2).x = x1
                    Lines(2 * T - 2).y = y1
                    Lines(2 * T - 2).z = z1

                    Lines(2 * T - 1).clr = Color
                    Lines(2 * T - 1).x = x2
                    Lines(2 * T - 1).y = y2
                    Lines(2 * T - 1).z = z2

                Next T

                Call InitializeSelectionLines(Lines, Nothing)
            Else
                Call ClearSelectionLines()
            End If
            Return False

        End Function

        ''' <summary>
        ''' Builds the selection lines the same way as the overload above, except that the color is
        ''' chosen per line from the dashed-line setting and row 7 of DXSelectionLines.
        ''' </summary>
        Public Function CreateSelectionLines() As Boolean

            Call ClearSelectionLines()
            Dim Lines() As Lines.ModelFormat
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim scrX1 As Double
            Dim scrY1 As Double
            Dim scrZ1 As Double
            Dim scrX2, scrY2, scrZ2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2, z1, z2 As Double
            Dim Color As SharpDX.Color4

            If DXNumberSelectionLines > 0 Then
                ReDim Lines((DXNumberSelectionLines * 2) - 1)
                Dim theControl As Global.System.Windows.Forms.Control
                If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
                ScreenWidth = theControl.Width
                ScreenHeight = theControl.Height
                Dim T As Integer
                For T = 1 To DXNumberSelectionLines

                    Call TransformRealToScreen(DXSelectionLines(1, T), DXSelectionLines(2, T), DXSelectionLines(3, T), scrX1, scrY1, scrZ1)
                    Call TransformRealToScreen(DXSelectionLines(4, T), DXSelectionLines(5, T), DXSelectionLines(6, T), scrX2, scrY2, scrZ2)

                    Dim zScreen As Single
                    If DXSystem.OrthoView = 0 Then
                        If DXSystem.Perspective Then
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        Else
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        End If
                    Else
                        zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                        Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                        Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        Dim Tolerance As Double = Math.Abs(Camera.GetPosition().Z - Camera.GetFocus.Z) / 10
                        If z1 > Camera.GetPosition().Z - Tolerance Then z1 = Camera.GetPosition().Z - Tolerance
                        If z2 > Camera.GetPosition().Z - Tolerance Then z2 = Camera.GetPosition().Z - Tolerance
                    End If

                    ' With dashed selection lines enabled, a row-7 value of 0 gives opaque black
                    ' and any other value gives opaque white, so alternating values in row 7
                    ' produce alternating segments. With the setting off, every line is magenta
                    ' (1, 0, 1) at alpha 0.5.
                    If ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.UseDashedSelectionLines Then
                        If DXSelectionLines(7, T) = 0 Then
                            Color = New SharpDX.Color4(New SharpDX.Vector4(0.0F, 0.0F, 0.0F, 1.0F))
                        Else
                            Color = New SharpDX.Color4(New SharpDX.Vector4(1.0F, 1.0F, 1.0F, 1.0F))
                        End If
                    Else
                        Color = New SharpDX.Color4(New SharpDX.Vector4(1.0F, 0.0F, 1.0F, 0.5F))
                    End If

                    Lines(2 * T - 2).clr = Color
                    Lines(2 * T - 2).x = x1
                    Lines(2 * T - 2).y = y1
                    Lines(2 * T - 2).z = z1

                    Lines(2 * T - 1).clr = Color
                    Lines(2 * T - 1).x = x2
                    Lines(2 * T - 1).y = y2
                    Lines(2 * T - 1).z = z2

                Next T

                Call InitializeSelectionLines(Lines, Nothing)
            Else
                Call ClearSelectionLines()
            End If
            Return False

        End Function

        ''' <summary>
        ''' Calls Shutdown on each selection line object and then empties m_SelectionLines.
        ''' Assigning Nothing to the loop variable does not alter the list; the Clear call removes
        ''' the references. Both CreateSelectionLines overloads call this at the start.
        ''' </summary>
        Public Function ClearSelectionLines() As Boolean

            For Each Line In m_SelectionLines
                Line.Shutdown()
                Line = Nothing
            Next
            m_SelectionLines.Clear()
        End Function

        ''' <summary>
        ''' Builds a right-handed orthographic projection centred on the origin with one unit per
        ''' pixel of the render control. An 800 by 600 control gives X from -400 to 400 and Y from
        ''' -300 to 300, with the near and far planes from the configuration.
        ''' </summary>
        Private Function GetProjectionMatrixForSelectionLines() As SharpDX.Matrix

            Dim Left As Single
            Dim Right As Single
            Dim Top As Single
            Dim Bottom As Single
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim matrix As SharpDX.Matrix

            Dim theControl As Global.System.Windows.Forms.Control
            If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
            ScreenWidth = theControl.Width
            ScreenHeight = theControl.Height

            Dim x1, y1, z1, x2, y2, z2, x3, y3, z3, x4, y4, z4 As Double
            Call TransformScreenToReal(0, 0, 1, x1, y1, z1)
            Call TransformScreenToReal(ScreenWidth, 0, 1, x2, y2, z2)
            Call TransformScreenToReal(ScreenWidth, ScreenHeight, 1, x3, y3, z3)
            Call TransformScreenToReal(0, ScreenHeight, 1, x4, y4, z4)

            ' Compute the screen coordinates.
            Left = 0
            Top = 0
            Right = ScreenWidth
            Bottom = ScreenHeight

            ' Construct the projection matrix.
            Dim screenLeft As Single
            Dim screenTop As Single
            Dim screenRight As Single
            Dim screenBottom As Single

            ' Left and Top are 0, so these reduce to minus and plus half the control width and
            ' height.
            screenLeft = Left - (Right / 2)
            screenRight = Left + (Right / 2)
            ' Top gets the positive half-height and Bottom the negative one, so Y increases upward
            ' in this volume, opposite to control pixel rows.
            screenTop = Top + (Bottom / 2)
            screenBottom = Top - (Bottom / 2)

            matrix = SharpDX.Matrix.OrthoOffCenterRH(screenLeft, screenRight, screenBottom, screenTop, DXSystem.Configuration.ScreenNear, DXSystem.Configuration.ScreenDepth)

            Return matrix
        End Function
        ''' <summary>
        ''' Builds a right-handed view matrix with the eye at the camera position, the target at the
        ''' camera focus and +Y as up. Despite their names, lookAtVector carries the eye and
        ''' upVector the target.
        ''' </summary>
        Private Function GetViewMatrixForSelectionLines() As SharpDX.Matrix
            Dim upVector As SharpDX.Vector3
            Dim lookAtVector As SharpDX.Vector3
            Dim upVector1 As SharpDX.Vector3

            Dim ScreenWidth As Single
            Dim ScreenHeight As Single

            Dim theControl As Global.System.Windows.Forms.Control
            If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
            ScreenWidth = theControl.Width
            ScreenHeight = theControl.Height

            lookAtVector = New SharpDX.Vector3(Camera.PositionX, Camera.PositionY, Camera.PositionZ)
            upVector = New SharpDX.Vector3(Camera.FocusX, Camera.FocusY, Camera.FocusZ)
            upVector1 = New SharpDX.Vector3(0, 1, 0)

            Return SharpDX.Matrix.LookAtRH(lookAtVector, upVector, upVector1)

        End Function
        ''' <summary>
        ''' Draws the selection lines directly in 2D with GDI+ rather than through line models.
        ''' World endpoints are projected to screen coordinates and passed to DrawSelectionLines
        ''' with color 255 and width 1 for every line. Nothing is drawn when the count is zero or
        ''' less, and it returns False.
        ''' </summary>
        Public Function DrawAllSelectionLines() As Boolean

            Dim x1() As Single
            Dim x2() As Single
            Dim y1() As Single
            Dim y2() As Single
            Dim color() As Integer
            Dim width() As Single

            If DXNumberSelectionLines > 0 Then
                ' Arrays are sized count + 1 so they can be indexed 1 to count, like the columns
                ' of DXSelectionLines. Index 0 keeps its default value.
                ReDim x1(DXNumberSelectionLines)
                ReDim x2(DXNumberSelectionLines)
                ReDim y1(DXNumberSelectionLines)
                ReDim y2(DXNumberSelectionLines)
                ReDim color(DXNumberSelectionLines)
                ReDim width(DXNumberSelectionLines)
                Dim reX1 As Double
                Dim reY1 As Double
                Dim reZ1 As Double
                Dim reX2 As Double
                Dim reY2 As Double
                Dim reZ2 As Double

                Dim T As Integer
                For T = 1 To DXNumberSelectionLines

                    ' Only X and Y of the projected points are kept; the screen depth is dropped
                    ' for 2D drawing.
                    Call TransformRealToScreen(DXSelectionLines(1, T), DXSelectionLines(2, T), DXSelectionLines(3, T), reX1, reY1, reZ1)
                    Call TransformRealToScreen(DXSelectionLines(4, T), DXSelectionLines(5, T), DXSelectionLines(6, T), reX2, reY2, reZ2)
                    x1(T) = reX1
                    y1(T) = reY1
                    x2(T) = reX2
                    y2(T) = reY2
                    color(T) = 255
                    width(T) = 1
                Next T
                Call DrawSelectionLines(DXNumberSelectionLines, x1, y1, x2, y2, color, width)

            End If
            Return False
        End Function

        ''' <summary>
        ''' tot only decides whether anything is drawn. The loop runs from index 1 to the upper
        ''' bound of x1, so y1, x2, y2, clr and width must each reach at least that index. Drawing
        ''' goes to Grap, which is used right after CreateGraphics is called. It returns False.
        ''' </summary>
        Public Function DrawSelectionLines(ByVal tot As Integer, ByVal x1() As Single, _
                            ByVal y1() As Single, ByVal x2() As Single, ByVal y2() As Single, _
                             ByVal clr() As Integer, ByVal width() As Single) As Boolean


            If tot > 0 Then
                Call CreateGraphics()
                Dim myPen As Pen
                ' The pen is created from element 1 and then retuned for each line, so one Pen
                ' object serves the whole loop and is disposed once at the end.
                myPen = New Pen(ConvertIntegerToColor(clr(1), 255), width(1))
                For i As Integer = 1 To UBound(x1)
                    myPen.Color = ConvertIntegerToColor(clr(i), 255)
                    myPen.Width = width(i)
                    Grap.DrawLine(myPen, x1(i), y1(i), x2(i), y2(i))
                Next i
                ' A synchronous flush makes pending drawing on Grap complete before the method
                ' goes on to dispose the pen and return.
                Grap.Flush(FlushIntention.Sync)
                myPen.Dispose()

            End If

            Return False
        End Function

        ''' <summary>
        ''' Resets handle lines, texts and areas to empty. The counts go to 0, the arrays shrink to
        ''' a single slot in their last dimension, and the temporary handle line objects are
        ''' released through ClearTempHandleLines.
        ''' </summary>
        Public Function DXInitializeHandleLinesAndTexts() As Boolean
            DXNumberHandleLines = 0
            ' ReDim Preserve can change only the last dimension, so the existing arrays must
            ' already have rows 0 to 8. Their column range becomes 0 to 0.
            ReDim Preserve DXHandleLines(8, 0)
            DXNumberHandleTexts = 0
            ReDim Preserve DXHandleTexts(0)
            ReDim Preserve DXHandleTextsCoord(8, 0)
            DXNumberHandleAreas = 0
            ' DXHandleAreas is reallocated without Preserve, so its old contents are discarded
            ' rather than kept in slot 0.
            ReDim DXHandleAreas(0)
            Call ClearTempHandleLines()
        End Function

        ''' <summary>
        ''' Calls Shutdown on each temporary handle line object and then empties m_TempHandleLines;
        ''' the Clear call is what drops the references.
        ''' </summary>
        Public Function ClearTempHandleLines() As Boolean

            For Each Line In m_TempHandleLines
                Line.Shutdown()
                Line = Nothing
            Next
            m_TempHandleLines.Clear()
        End Function
        ''' <summary>
        ''' Rebuilds the temporary handle lines from DXHandleLines, using the column layout of the
        ''' other overlays plus a row 8 that selects the coordinate space. Every path returns False.
        ''' </summary>
        Public Function CreateSelectionTempHandleLines() As Boolean

            Call ClearTempHandleLines()
            Dim Lines() As Lines.ModelFormat
            Dim ScreenWidth As Single
            Dim ScreenHeight As Single
            Dim scrX1 As Double
            Dim scrY1 As Double
            Dim scrZ1 As Double
            Dim scrX2 As Double
            Dim scrY2 As Double
            Dim scrZ2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim z1 As Double
            Dim z2 As Double
            Dim Color As SharpDX.Color4

            If DXNumberHandleLines > 0 Then
                ReDim Lines((DXNumberHandleLines * 2) - 1)
                Dim theControl As Global.System.Windows.Forms.Control
                If DXSystem.UsingPictureBox Then theControl = DXSystem.MainPicture Else theControl = DXSystem.MainForm
                ScreenWidth = theControl.Width
                ScreenHeight = theControl.Height
                Dim T As Integer
                For T = 1 To DXNumberHandleLines
                    ' A row-8 value of -1 means rows 1–6 are already screen coordinates and are
                    ' used as they are. Any other value means world coordinates, which are
                    ' projected to screen space first.
                    If DXHandleLines(8, T) <> -1 Then
                        Call TransformRealToScreen(DXHandleLines(1, T), DXHandleLines(2, T), DXHandleLines(3, T), scrX1, scrY1, scrZ1)
                        Call TransformRealToScreen(DXHandleLines(4, T), DXHandleLines(5, T), DXHandleLines(6, T), scrX2, scrY2, scrZ2)
                    Else
                        scrX1 = DXHandleLines(1, T)
                        scrY1 = DXHandleLines(2, T)
                        scrZ1 = DXHandleLines(3, T)
                        scrX2 = DXHandleLines(4, T)
                        scrY2 = DXHandleLines(5, T)
                        scrZ2 = DXHandleLines(6, T)
                    End If

                    Dim zScreen As Single
                    If DXSystem.OrthoView = 0 Then
                        If DXSystem.Perspective Then
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)

                        Else
                            zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                            Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                            Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        End If
                    Else
                        zScreen = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2
                        Call TransformScreenToReal(scrX1, scrY1, zScreen, x1, y1, z1)
                        Call TransformScreenToReal(scrX2, scrY2, zScreen, x2, y2, z2)
                        ' The same orthographic cap as for bounding boxes applies, ten near-plane
                        ' distances below the camera Z, so camera Z 50 with ScreenNear 0.1 limits
                        ' Z to 49.
                        If z1 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z1 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                        If z2 > Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear Then z2 = Camera.GetPosition().Z - 10 * DXSystem.Configuration.ScreenNear
                    End If

                    Dim alpha As Single
                    alpha = 1.0F
                    Color = New SharpDX.Color4(New SharpDX.Vector4(1.0F, 1.0F, 0.0F, alpha))
                    ' Overrides the yellow value just set with the handle line's own row-7 color.
                    Color = ConveryIntegerColor2SharpColor(DXHandleLines(7, T))

                    Lines(2 * T - 2).clr = Color
                    Lines(2 * T - 2).x = x1
                    Lines(2 * T - 2).y = y1
                    Lines(2 * T - 2).z = z1

                    Lines(2 * T - 1).clr = Color
                    Lines(2 * T - 1).x = x2
                    Lines(2 * T - 1).y = y2
                    Lines(2 * T - 1).z = z2

                Next T

                ' Hands the vertex pairs to the temporary handle line initializer, which replaces
                ' the set cleared at the start of this method.
                Call InitializeTempHandleLines(Lines, Nothing)
            Else
                Call ClearTempHandleLines()
            End If
            Return False

        End Function
    End Class
End Namespace
