' Part of the Graphics class that releases render resources, drives each frame, draws on-screen
' text through a sprite-font batch, and records per-story index tables. Frame runs Rotate,
' optionally draws the models into RenderTexture, stores the combined world-view-projection matrix
' in CurrentWVP, then hands off to Render. For text, RenderFont creates FontBatch on first use
' through CreateFontBatch, which captures the device states that RenderFont applies around the
' batch. DrawFontBatchText then draws snap, permanent, temporary and legend texts, placing
' permanent texts with DrawTextCalculateInsertPoint. The story arrays must be sized by
' InitializeStoryArrays before AddOneStoryIndices writes into them.
Imports SharpDX
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics

    Partial Public Class Graphics
        Implements IDisposable, ICloneable




        ''' <summary>
        ''' Calls Shutdown on every non-null entry of each model, line, point and area collection,
        ''' then empties that collection. Assigning Nothing to the loop variable does not change the
        ''' list; the Clear call after each loop is what drops the references.
        ''' </summary>
        Public Sub Clear()

            For Each MDL As Model In m_Models
                If MDL IsNot Nothing Then
                    MDL.Shutdown()
                    MDL = Nothing
                End If
            Next

            m_Models.Clear()

            For Each ln As Lines In m_Lines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_Lines.Clear()


            For Each ln As Lines In m_FrameLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_FrameLines.Clear()

            For Each ln As Lines In m_GridLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_GridLines.Clear()

            For Each ln As Lines In m_TempLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_TempLines.Clear()

            For Each ln As Lines In m_WorkingPlaneLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_WorkingPlaneLines.Clear()

            For Each ln As Lines In m_BoundingBoxLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_BoundingBoxLines.Clear()

            For Each ln As Lines In m_LegendLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_LegendLines.Clear()

            For Each ln As Lines In m_TempHandleLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_TempHandleLines.Clear()

            For Each ln As Lines In m_SelectionLines
                If ln IsNot Nothing Then
                    ln.Shutdown()
                    ln = Nothing
                End If
            Next

            m_SelectionLines.Clear()

            For Each P As Points In m_Points
                If P IsNot Nothing Then
                    P.Shutdown()
                    P = Nothing
                End If
            Next

            m_Points.Clear()

            For Each UA As UnShaddedAreas In m_UnShaddedAreas
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next

            m_UnShaddedAreas.Clear()

            For Each UA As UnShaddedNormalAreas In m_UnShaddedNormalAreas
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next

            m_UnShaddedNormalAreas.Clear()

            ' The two name and selection lists are created if missing and emptied otherwise, so
            ' both always exist and stay the same length (zero) after Clear.
            If ShaddedNormalAreasNames Is Nothing Then
                ShaddedNormalAreasNames = New List(Of String)
                ShaddedNormalAreasSelected = New List(Of Boolean)
            Else
                ShaddedNormalAreasNames.Clear()
                ShaddedNormalAreasSelected.Clear()
            End If
            ShaddedNormalAreasNames.Clear()
            ShaddedNormalAreasSelected.Clear()
            For Each UA As UnShaddedNormalAreas2 In m_UnShaddedNormalAreas2
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next

            m_UnShaddedNormalAreas2.Clear()

            For Each UA As UnShaddedAreas In m_UnShaddedFrameAreas
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next

            m_UnShaddedFrameAreas.Clear()

            For Each UA As UnShaddedNormalAreas In m_UnShaddedFrameNormalAreas
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next

            m_UnShaddedFrameNormalAreas.Clear()

            For Each UA As UnShaddedAreas In m_UnShaddedLegendAreas
                If UA IsNot Nothing Then
                    UA.Shutdown()
                    UA = Nothing
                End If
            Next
            m_UnShaddedLegendAreas.Clear()

            ' Forces a collection once all the collections have released their entries.
            GC.Collect()

        End Sub

        ''' <summary>
        ''' Returns False only when the texture pass fails; otherwise the result comes from Render.
        ''' The texture pass runs before the main render, so RenderTexture is already filled when
        ''' Render runs.
        ''' </summary>
        Public Function Frame() As Boolean

            Rotate()

            If Not DoNotShowTexture Then
                If Not RenderToTexture(Rotation) Then Return False
            End If

            Dim projectionMatrix As SharpDX.Matrix
            Dim viewMatrix As SharpDX.Matrix = Camera.ViewMatrix
            Dim viewports() As ViewportF
            Dim worldMatrix As SharpDX.Matrix = D3D.WorldMatrix
            projectionMatrix = D3D.ProjectionMatrix
            viewports = D3D.DeviceContext.Rasterizer.GetViewports(Of ViewportF)()

            ' With SharpDX's row-vector convention, multiplying world, then view, then projection
            ' maps an object-space point to clip space. The product is kept in CurrentWVP for code
            ' outside this method.
            Dim wvp As SharpDX.Matrix = worldMatrix * viewMatrix * projectionMatrix
            CurrentWVP = wvp

            Return Render(Rotation)

        End Function

        ''' <summary>
        ''' Clears to the background colour and presents nothing else. Each byte channel is divided
        ''' by 255 to give the 0–1 floats BeginScene takes, e.g. R = 128 gives about 0.502.
        ''' </summary>
        Public Function FrameBlank() As Boolean

            D3D.BeginScene(BackGroundColor.R / 255, BackGroundColor.G / 255, BackGroundColor.B / 255, 1.0F)
            D3D.EndScene()
            Return True

        End Function

        ''' <summary>
        ''' Redirects drawing to RenderTexture, clears it to opaque black, and draws every model
        ''' with the reflection view matrix in place of the normal view. It then restores the back
        ''' buffer as the target so later drawing goes to the screen. Always returns True.
        ''' </summary>
        Private Function RenderToTexture(ByVal InRotation As Single) As Boolean


            'Set render target and clear it.
            RenderTexture.SetRenderTarget(D3D.DeviceContext, D3D.DepthStencilView)
            RenderTexture.ClearRendertarget(D3D.DeviceContext, m_D3D.DepthStencilView, 0.0F, 0.0F, 0.0F, 1.0F)

            Dim reflectionViewMatrix As SharpDX.Matrix

            ' The camera builds its reflection view from the value -0.5 before the matrix is read
            ' on the next line, so the call order matters.
            Camera.RenderReflection(-(1 / 2))
            reflectionViewMatrix = Camera.GetReflectionViewMatrix()

            Dim worldMatrix As SharpDX.Matrix
            worldMatrix = D3D.WorldMatrix
            Dim projectionMatrix As SharpDX.Matrix
            projectionMatrix = D3D.ProjectionMatrix

            ' Each model's Render binds its buffers on the device context first; the shader then
            ' draws M.IndexCount indices with the model's texture. Swapping the two calls would
            ' draw with the previous model's buffers.
            For Each M In m_Models

                M.Render(D3D.DeviceContext)

                TextureShader.Render(D3D.DeviceContext, M.IndexCount, _
                                         worldMatrix, reflectionViewMatrix, projectionMatrix, _
                                         M.Texture.TextureResource)
            Next

            'Reset the render target back to back buffer
            D3D.SetBackBufferRenderTarget()


            Return True

        End Function


        ''' <summary>
        ''' Returns False without drawing when there is no text of any kind and no snap text, or
        ''' when a mouse mode is set and fixed. Otherwise it creates the batch if needed and wraps
        ''' the batch's Begin/End between two applications of the raster, blend, depth and sampler
        ''' states captured in CreateFontBatch. Applying them again after End means later drawing
        ''' starts from those states, whatever the batch set.
        ''' </summary>
        Private Function RenderFont() As Boolean


            If DXNumberTexts = 0 _
                AndAlso DXNumberTempTexts = 0 _
                AndAlso DXNumberLegendTexts = 0 _
                AndAlso SnapText = "" Then Return False

            If DXSystem.CurrentMouseMode <> "" AndAlso DXSystem.FixedMouseMode Then Return False


            If FontBatch Is Nothing Then
                CreateFontBatch()
            End If

            D3D.DeviceContext.Rasterizer.State = _rasterState

            D3D.DeviceContext.OutputMerger.SetBlendState(_blendState)

            D3D.DeviceContext.OutputMerger.SetDepthStencilState(_depthState)
            D3D.DeviceContext.PixelShader.SetSampler(0, _samplerState)


            FontBatch.Resize()

            FontBatch.Begin()

            DrawFontBatchText()

            FontBatch.End()

            D3D.DeviceContext.Rasterizer.State = _rasterState

            D3D.DeviceContext.OutputMerger.SetBlendState(_blendState)

            D3D.DeviceContext.OutputMerger.SetDepthStencilState(_depthState)

            D3D.DeviceContext.PixelShader.SetSampler(0, _samplerState)

            Return True

        End Function

#Region "Font"

        ''' <summary>
        ''' Records the device's raster state, the alpha-disabled blend state, the depth-stencil
        ''' state and the sampler at pixel-shader slot 0 as they are at creation time. It then loads
        ''' the sprite font file from the shaders folder. Always returns False, and callers ignore
        ''' the result.
        ''' </summary>
        Private Function CreateFontBatch() As Boolean

            _rasterState = D3D.RasterState
            _blendState = D3D.alphaDisableBlendingState
            _depthState = D3D.DepthStencilState
            ' GetSamplers(0, 1) returns a one-element array for slot 0, and its only element is
            ' kept.
            _samplerState = D3D.DeviceContext.PixelShader.GetSamplers(0, 1)(0)

            Dim FontFile As String = SystemConfiguration.ShadersFilePath & "Arial16.tkb"
            FontBatch = New SharpBatch(D3D.Device, D3D.DeviceContext, FontFile)

            Return False

        End Function

        ''' <summary>
        ''' Returns the size at the font's native size, before any scale is applied. It creates the
        ''' batch when needed, so it can be called before the first frame draws text.
        ''' </summary>
        Public Function MeasureString(ByVal InString As String) As Vector2

            If FontBatch Is Nothing Then
                CreateFontBatch()
            End If

            Return FontBatch.MeasureString(InString)

        End Function

        ''' <summary>
        ''' Projects both endpoints and the midpoint to the screen, then picks an anchor by
        ''' horizontal alignment: -1 for the first point, 0 for the midpoint, 1 for the second
        ''' point. The box offset for the vertical alignment is built in text-local axes, rotated by
        ''' the text angle, and added to the anchor. outAngle becomes the drawing rotation. Always
        ''' returns False.
        ''' </summary>
        Private Function DrawTextCalculateInsertPoint(ByVal inA1 As String, ByVal InHAlign As Integer, ByVal inVAlign As Integer, _
                                                      ByVal inX1 As Double, ByVal inY1 As Double, ByVal inz1 As Double, _
                                                      ByVal InX2 As Double, ByVal iny2 As Double, ByVal inz2 As Double, _
                                                      ByVal inAsize As Single, ByRef outX As Double, ByRef outY As Double, ByRef outAngle As Double) As Boolean

            Dim ScrX1 As Double, ScrY1 As Double, ScrZ1 As Double
            Dim ScrX2 As Double, ScrY2 As Double, ScrZ2 As Double
            Dim ScrXM As Double, ScrYM As Double, ScrZM As Double
            Dim Angle As Double
            Dim OffsetX As Single, OffsetY As Single
            Dim RotatedX As Single, RotatedY As Single
            Dim HShift As Single
            ' Matches the 0.7 × scale that DrawFontBatchText passes to DrawString, so offsets
            ' computed from the measured size agree with the size actually drawn.
            Dim Factor As Double = 0.7
            Dim Gap As Single
            Dim Tolerance As Single

            Dim TextSize As Vector2 = FontBatch.MeasureString(inA1)

            Angle = 0
            HShift = 0

            TransformRealToScreen(inX1, inY1, inz1, ScrX1, ScrY1, ScrZ1)
            TransformRealToScreen(InX2, iny2, inz2, ScrX2, ScrY2, ScrZ2)
            TransformRealToScreen((inX1 + InX2) / 2, (inY1 + iny2) / 2, (inz1 + inz2) / 2, ScrXM, ScrYM, ScrZM)

            ' The gap is a tenth of the segment's screen length. Endpoints 200 px apart give a 20
            ' px inset for end-anchored text with vertical alignment ±1.
            Gap = CSng(Math.Sqrt((ScrX1 - ScrX2) ^ 2 + (ScrY1 - ScrY2) ^ 2) * 0.1)
            Tolerance = 0.1F

            ' When both endpoints project to the same screen point, Angle stays 0 and outAngle
            ' keeps the caller's value, which DrawFontBatchText sets to 0. The text is then drawn
            ' horizontally.
            If Not (ScrY2 - ScrY1 = 0 AndAlso ScrX2 - ScrX1 = 0) Then

                outAngle = Math.Atan2(ScrY2 - ScrY1, ScrX2 - ScrX1)
                Angle = Math.Atan2(-(ScrY2 - ScrY1), ScrX2 - ScrX1)

                ' A segment within 0.1 px of level gets angle 0 whichever way it points. The
                ' vertical test rounds |dx| with CInt first, so any |dx| below 0.5 counts as
                ' vertical. For example, dx = 0.4 rounds to 0, and the text gets +π/2 when Y2 ≥ Y1
                ' and −π/2 otherwise.
                If Math.Abs(ScrY2 - ScrY1) < Tolerance Then
                    If ScrX2 < ScrX1 Then
                        outAngle = 0
                    Else
                        outAngle = 0
                    End If
                ElseIf CInt(Math.Abs(ScrX1 - ScrX2)) < Tolerance Then
                    If ScrY2 >= ScrY1 Then
                        outAngle = Math.PI / 2
                    Else
                        outAngle = -Math.PI / 2
                    End If
                ElseIf ScrX2 < ScrX1 Then
                    outAngle = outAngle + Math.PI
                    If InHAlign = 1 Then
                        HShift = CSng(Factor * inAsize * TextSize.X)
                    ElseIf InHAlign = -1 Then
                        HShift = -CSng(Factor * inAsize * TextSize.X)
                    End If
                End If

                ' Setting Angle to −outAngle makes the formula below the standard rotation of the
                ' offset by outAngle: x' = ox·cosθ − oy·sinθ, y' = ox·sinθ + oy·cosθ. The box
                ' therefore turns together with the drawn text.
                Angle = -outAngle

            End If

            ' Vertical alignment 0 shifts the box by half its scaled height, 1 by its full height
            ' toward negative Y, and −1 not at all. Values outside −1..1 match no case, which
            ' leaves outX, outY and both offsets unchanged.
            Select Case InHAlign
                Case 0
                    Select Case inVAlign
                        Case 0
                            outX = CInt(ScrXM)
                            outY = CInt(ScrYM)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X / 2)
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y / 2)
                        Case 1
                            outX = CInt(ScrXM)
                            outY = CInt(ScrYM)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X / 2)
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y)
                        Case -1
                            outX = CInt(ScrXM)
                            outY = CInt(ScrYM)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X / 2)
                            OffsetY = 0
                    End Select
                Case -1
                    Select Case inVAlign
                        Case 0
                            outX = CInt(ScrX1)
                            outY = CInt(ScrY1)
                            OffsetX = 0
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y / 2)
                        Case 1
                            outX = CInt(ScrX1)
                            outY = CInt(ScrY1)
                            OffsetX = Gap
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y)
                        Case -1
                            outX = CInt(ScrX1)
                            outY = CInt(ScrY1)
                            OffsetX = Gap
                            OffsetY = 0
                    End Select
                Case 1
                    Select Case inVAlign
                        Case 0
                            outX = CInt(ScrX2)
                            outY = CInt(ScrY2)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X)
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y / 2)
                        Case 1
                            outX = CInt(ScrX2)
                            outY = CInt(ScrY2)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X) - Gap
                            OffsetY = -CSng(Factor * inAsize * TextSize.Y)
                        Case -1
                            outX = CInt(ScrX2)
                            outY = CInt(ScrY2)
                            OffsetX = -CSng(Factor * inAsize * TextSize.X) - Gap
                            OffsetY = 0
                    End Select
            End Select

            ' HShift is added before rotation so it moves the text along its own direction rather
            ' than along the screen X axis.
            OffsetX += HShift

            RotatedX = CSng(OffsetX * Math.Cos(Angle) + OffsetY * Math.Sin(Angle))
            RotatedY = CSng(-OffsetX * Math.Sin(Angle) + OffsetY * Math.Cos(Angle))

            ' Worked example: alignment 0/0, angle 0, size 1, measured text 100×20. The offset is
            ' (−35, −7), so the insert point sits 35 px left of and 7 px above the midpoint in Y,
            ' which centres the 70×14 drawn text.
            outX = outX + RotatedX
            outY = outY + RotatedY

            Return False

        End Function

        ''' <summary>
        ''' Draws the four text sources in order: snap text, permanent texts, temporary texts,
        ''' legend texts. Later sources overdraw earlier ones where they overlap. Always returns
        ''' True.
        ''' </summary>
        Private Function DrawFontBatchText() As Boolean

            Dim DrawColor As Drawing.Color
            Dim TextColor As SharpDX.Color

            Dim SnapX As Double
            Dim SnapString As String
            Dim SnapY As Double, SnapZ As Double
            Dim SnapSize As Vector2

            Dim TxtString As String
            Dim TxtAngle As Double, TxtAngleD As Double
            Dim TxtScale As Single
            Dim TxtInsertX As Double, TxtInsertY As Double
            Dim TxtHAlign As Integer
            Dim TxtAngleF As Single
            Dim TxtVAlign As Integer
            Dim TxtX1 As Double, TxtX2 As Double, TxtY1 As Double, TxtY2 As Double, TxtZ1 As Double, TxtZ2 As Double

            Dim TmpString As String
            Dim TmpAngle As Single, TmpScale As Single, TmpOffX As Single, TmpOffY As Single
            Dim TmpAngleF As Single
            Dim TmpSize As Vector2
            Dim TmpX1 As Double, TmpX2 As Double, TmpY1 As Double, TmpY2 As Double, TmpZ1 As Double, TmpZ2 As Double

            Dim LgdString As String
            Dim LgdAngle As Single, LgdScale As Single, LgdOffX As Single, LgdOffY As Single
            Dim LgdAngleF As Single
            Dim LgdSize As Vector2
            Dim LgdX1 As Double, LgdX2 As Double, LgdY1 As Double, LgdY2 As Double, LgdZ1 As Double, LgdZ2 As Double

            ' Snap text uses SnapTextX/Y directly as the screen position, with no projection, at
            ' scale 0.5. Subtracting half the unscaled height equals the full drawn height. A 20
            ' px measured height gives 10 px drawn text raised by 10, so its bottom sits at
            ' SnapTextY.
            If SnapText <> "" Then
                ' Colours are stored as integers and converted with full alpha before building the
                ' SharpDX colour.
                DrawColor = ConvertIntegerToColor(SnapTextClr, 255)
                TextColor = New SharpDX.Color(CInt(DrawColor.R), CInt(DrawColor.G), CInt(DrawColor.B), 255)
                SnapX = SnapTextX
                SnapY = SnapTextY
                SnapZ = SnapTextZ
                SnapString = SnapText
                SnapSize = FontBatch.MeasureString(SnapString)
                SnapY -= SnapSize.Y * 0.5
                FontBatch.DrawString(SnapString, CInt(SnapX), CInt(SnapY), TextColor, 0.0F, 0.5F)
            End If

            ' Entries are 1-based up to DXNumberTexts. In each column, row 1 holds the colour, 2
            ' the scale, 3–5 the first point, 6–8 the second point, 9 an angle, 10 the horizontal
            ' alignment and 11 the vertical alignment. The drawn angle comes from
            ' DrawTextCalculateInsertPoint.
            For I As Integer = 1 To DXNumberTexts
                DrawColor = ConvertIntegerToColor(CInt(DXTextData(1, I)), 255)
                TextColor = New SharpDX.Color(CInt(DrawColor.R), CInt(DrawColor.G), CInt(DrawColor.B), 255)
                TxtString = DXTextString(I)
                TxtScale = DXTextData(2, I)
                TxtAngleF = DXTextData(9, I)
                TxtX1 = DXTextData(3, I)
                TxtY1 = DXTextData(4, I)
                TxtZ1 = DXTextData(5, I)
                TxtX2 = DXTextData(6, I)
                TxtY2 = DXTextData(7, I)
                TxtZ2 = DXTextData(8, I)
                TxtAngleD = DXTextData(9, I)
                TxtHAlign = CInt(DXTextData(10, I))
                TxtVAlign = CInt(DXTextData(11, I))
                ' The outputs are reset for each text because DrawTextCalculateInsertPoint leaves
                ' them untouched for a degenerate segment or an unmatched alignment.
                TxtAngle = 0
                TxtInsertX = 0
                TxtInsertY = 0
                DrawTextCalculateInsertPoint(TxtString, TxtHAlign, TxtVAlign, TxtX1, TxtY1, TxtZ1, TxtX2, TxtY2, TxtZ2, TxtScale, TxtInsertX, TxtInsertY, TxtAngle)
                FontBatch.DrawString(TxtString, CInt(TxtInsertX), CInt(TxtInsertY), TextColor, CSng(TxtAngle), CSng(0.7 * TxtScale))
            Next

            ' Temporary texts use their stored points as screen coordinates without projection,
            ' anchor at the midpoint, rotate by row 9 and draw at a fixed scale of 0.7. The offset
            ' pulls the text back by half its scaled width along cos and half its scaled height
            ' along sin. A 100 px wide text at angle 0 moves 35 px left.
            For I As Integer = 1 To DXNumberTempTexts
                DrawColor = ConvertIntegerToColor(CInt(DXTempTextData(1, I)), 255)
                TextColor = New SharpDX.Color(CInt(DrawColor.R), CInt(DrawColor.G), CInt(DrawColor.B), 255)
                TmpString = DXTempTextString(I)
                TmpScale = DXTempTextData(2, I)
                TmpAngleF = DXTempTextData(9, I)
                TmpX1 = DXTempTextData(3, I)
                TmpY1 = DXTempTextData(4, I)
                TmpZ1 = DXTempTextData(5, I)
                TmpX2 = DXTempTextData(6, I)
                TmpY2 = DXTempTextData(7, I)
                TmpZ2 = DXTempTextData(8, I)
                TmpAngle = DXTempTextData(9, I)
                TmpSize = FontBatch.MeasureString(TmpString)
                TmpOffX = CSng(-0.7 * TmpSize.X / 2 * Math.Cos(TmpAngle))
                TmpOffY = CSng(-0.7 * TmpSize.Y / 2 * Math.Sin(TmpAngle))
                FontBatch.DrawString(TmpString, CInt((TmpX1 + TmpX2) / 2 + TmpOffX), CInt((TmpY1 + TmpY2) / 2 + TmpOffY), TextColor, TmpAngle, 0.7F)
            Next

            ' Legend texts follow the same layout and placement as temporary texts, read from the
            ' legend arrays.
            For I As Integer = 1 To DXNumberLegendTexts
                DrawColor = ConvertIntegerToColor(CInt(DXLegendTextData(1, I)), 255)
                TextColor = New SharpDX.Color(CInt(DrawColor.R), CInt(DrawColor.G), CInt(DrawColor.B), 255)
                LgdString = DXLegendTextString(I)
                LgdScale = DXLegendTextData(2, I)
                LgdAngleF = DXLegendTextData(9, I)
                LgdX1 = DXLegendTextData(3, I)
                LgdY1 = DXLegendTextData(4, I)
                LgdZ1 = DXLegendTextData(5, I)
                LgdX2 = DXLegendTextData(6, I)
                LgdY2 = DXLegendTextData(7, I)
                LgdZ2 = DXLegendTextData(8, I)
                LgdAngle = DXLegendTextData(9, I)
                LgdSize = FontBatch.MeasureString(LgdString)
                LgdOffX = CSng(-0.7 * LgdSize.X / 2 * Math.Cos(LgdAngle))
                LgdOffY = CSng(-0.7 * LgdSize.Y / 2 * Math.Sin(LgdAngle))
                FontBatch.DrawString(LgdString, CInt((LgdX1 + LgdX2) / 2 + LgdOffX), CInt((LgdY1 + LgdY2) / 2 + LgdOffY), TextColor, LgdAngle, 0.7F)
            Next

            Return True

        End Function

#End Region

#Region "Story Lines"

        ''' <summary>
        ''' ReDim(n) gives indices 0 through n, so story numbers up to n are valid. Any previously
        ''' stored indices are discarded.
        ''' </summary>
        Public Sub InitializeStoryArrays(ByVal InNumbers As Integer)

            NumberStorys = InNumbers
            ReDim StoryFrameLine(InNumbers)
            ReDim StoryLine(InNumbers)
            ReDim StoryUnShaddedFrameArea(InNumbers)
            ReDim StoryUnShaddedArea(InNumbers)

        End Sub

        ''' <summary>
        ''' Stores the frame-line, line, frame-area and area indices for one story. StNo must not
        ''' exceed the count given to InitializeStoryArrays, or the writes throw. Returning Nothing
        ''' from a Boolean function yields False.
        ''' </summary>
        Public Function AddOneStoryIndices(ByVal StNo As Integer, FrameLine As Integer, ByVal Line As Integer, FrameArea As Integer, Area As Integer) As Boolean

            StoryFrameLine(StNo) = FrameLine
            StoryLine(StNo) = Line
            StoryUnShaddedFrameArea(StNo) = FrameArea
            StoryUnShaddedArea(StNo) = Area

            Return Nothing

        End Function

#End Region

    End Class

End Namespace
