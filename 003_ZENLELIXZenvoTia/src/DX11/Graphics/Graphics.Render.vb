' Draws one frame of the Direct3D 11 scene for the Graphics class. Render either passes the whole
' frame to RenderStorys or draws every stored line, point, area, model and the floor in a single
' pass; RenderStorys draws the same kinds of geometry, split into index ranges per story. Both
' begin with D3D.BeginScene, take their matrices from Camera and D3D, pack a line width into the W
' component of the camera position vector, draw under alpha blending with changing depth bias, and
' finish with the floor. Each geometry object binds its own buffers through its Render call, then
' a shader draws its IndexCount indices, and a failed shader draw returns False at once. Selection
' and temporary handle lines are drawn on top only when DoingPanOrRotate reports no drag; the font
' is drawn in both cases, and then EndScene presents the frame.
#Region "Imports"

Imports ZENLELIX.ZenvoTia.DX11.Utilities
Imports ZENLELIX.ZenvoTia.DX11.System
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Runtime.InteropServices
Imports SharpDX.DXGI
Imports System.Windows.Forms

#End Region

Namespace DX11.Graphics

    Partial Public Class Graphics
        Implements ICloneable
        Implements IDisposable


#Region "Fields"

        'Story Data

#End Region

#Region "Methods"

#Region "Render"

        '************************************************************
        '*Renders the Scene based upon Story Flag in both Graphics***
        '* and Scene Models loaded                                   *
        '*************************************************************
        Private Function RenderStorys(ByVal rotation As Single) As Boolean
            ' Stories are numbered 1 to NumberStorys. For every story below the last, the code
            ' reads StoryLine, StoryUnShaddedFrameArea, StoryFrameLine and StoryUnShaddedArea at
            ' j+1, so those arrays need entries up to index NumberStorys.
            Dim j As Integer
            'begin a scene for rendering
            D3D.BeginScene(BackGroundColor.R / 255, BackGroundColor.G / 255, BackGroundColor.B / 255, 1.0F)


            ' The story loop starts at 1. If NumberStorys is 0, no geometry pass runs, and only
            ' the selection, handle lines and font drawn after the loop reach the frame.
            Dim first As Integer = 1
#Region "Frame Lines"

            ' Every pass rebuilds the view matrix and reads the matrices again, so all stories
            ' share one camera. The story number only chooses which slice of each list is drawn,
            ' and whether the groups limited to story 1 or to the last story run.
            For j = first To NumberStorys
                'Generate the View matrix based on the camera's position.
                Camera.Render()

                'get the lighting information
                Dim lightDirection As SharpDX.Vector3 = Camera.LightDirection

                'get the camera information
                Dim CameraCoord As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)

                'Get the View, World, and Projection matrices
                Dim ViewMatrix As SharpDX.Matrix = Camera.ViewMatrix
                ' This copy of D3D.WorldMatrix serves every draw in the pass except the floor,
                ' which gets its own translation further down.
                Dim WorldMatrix As SharpDX.Matrix = D3D.WorldMatrix
                Dim ProjectionMatrix As SharpDX.Matrix = D3D.ProjectionMatrix
                Dim OrthoMatrix As SharpDX.Matrix = D3D.OrthoMatrix

                Dim twosidedPersp As Single

                ' With a thickness of 1.0 and m_useLineThickness off, the camera vectors stay as
                ' read: W stays 1 and Z keeps the camera depth. The frame lines below then use the
                ' plain ColorShader instead of ColorShaderW.RenderWide.
                If m_FrameLineThickness = 1.0 AndAlso m_useLineThickness = False Then
                    'don't need to calculate any line thickness
                Else
                    ' The width scales with distance only when OrthoView is Perspective and
                    ' DXSystem.Perspective is also set. Any other combination takes the
                    ' constant-width branch.
                    If DXSystem.OrthoView = ViewOrientations.Perspective AndAlso DXSystem.Perspective Then
                        Dim distanceToFocus As Double

                        ' Straight-line distance from the camera position to its focus point,
                        ' using only X, Y and Z; the W of 1 set above is ignored.
                        distanceToFocus = Math.Sqrt((CameraCoord.X - CameraFocus.X) ^ 2 + (CameraCoord.Y - CameraFocus.Y) ^ 2 + (CameraCoord.Z - CameraFocus.Z) ^ 2)

                        If m_useLineThickness = True Then
                            ' Example: UnitPerPixel 0.01, a camera 200 units from its focus and a
                            ' thickness of 2 give 0.01 × 200 × 2 = 4. The width grows in
                            ' proportion to the distance between camera and focus.
                            twosidedPersp = DXSystem.UnitPerPixel * distanceToFocus * m_FrameLineThickness
                        Else
                            twosidedPersp = DXSystem.UnitPerPixel * distanceToFocus * m_FrameLineThickness
                        End If

                    Else
                        If m_useLineThickness = True Then
                            ' Without perspective the distance drops out. With the same numbers,
                            ' 0.01 × 2 = 0.02.
                            twosidedPersp = DXSystem.UnitPerPixel * m_FrameLineThickness
                        Else
                            twosidedPersp = DXSystem.UnitPerPixel * m_FrameLineThickness
                        End If
                    End If
                    ' The width travels to the shaders in the W component of the camera position.
                    ' X and Y are handed to DXSystem.AspectRatio, and then Z is set to 0. Every
                    ' draw in this pass that takes CameraCoord receives this packed vector.
                    CameraCoord.W = twosidedPersp
                    DXSystem.AspectRatio(CameraCoord.Y, CameraCoord.X)
                    CameraCoord.Z = 0
                End If

                'render temp lines, no depth bias needed because they are for the temp lines while you are creating them
                'alpha blending for wireframes
                D3D.TurnOnAlphaBlending()


                ' These two indexes are reused for four separate lists in each pass: lines, frame
                ' normal areas, frame lines and unshaded normal areas.
                Dim startModelIndex As Integer
                Dim endModelIndex As Integer

                ' This group runs once per frame, in the first pass: temp lines, bounding box
                ' lines, legend lines and textured points, all drawn before any story's own lines.
                If j = 1 Then
                    'lines
#Region "Lines"

                    For Each TempLine In m_TempLines
                        TempLine.Render(D3D.DeviceContext)


                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, TempLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            ' Returning False here also skips the D3D.EndScene call after the
                            ' loop, so a failed draw leaves the frame unpresented.
                            Return False
                        End If
                    Next

                    'render bounding box lines 
                    For Each BoundingBoxLine In m_BoundingBoxLines
                        BoundingBoxLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, BoundingBoxLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    Next

                    ' Legend lines are left out while the mouse is dragging in one of the pan,
                    ' rotate, walk or elevator modes.
                    If DoingPanOrRotate() = False Then
                        'Render Legend
                        For Each LegendLine In m_LegendLines
                            LegendLine.Render(D3D.DeviceContext)

                            'render line using the line shader
                            If Not ColorShader.Render(D3D.DeviceContext, LegendLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                                Return False
                            End If
                        Next
                    End If

                    'render points
                    For Each Points As ZENLELIX.ZenvoTia.DX11.Graphics.Points In m_Points
                        ' Points are drawn only when they hold more than 6 indices. An object with
                        ' exactly 6 indices still keeps its buffers but is not bound or drawn.
                        If Points.IndexCount > 6 Then
                            Points.Render(D3D.DeviceContext)

                            'render points using the light shader
                            LightShader.Render(D3D.DeviceContext, Points.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, _
                                            Points.Texture.TextureResource, Light.Direction, Light.AmbientColor, Light.DiffuseColor, _
                                             Camera.GetPosition, Light.SpecularColor, Light.SpecularPower)
                        End If
                    Next
#End Region
                End If

                'render lines
                '----------------------------------------------------------------------------------------------------------------
                'STEP 3: SHOW LINES FOR OVERVIEW AND FRAME LINES FOR CURRENT FLOOR AND RELOW
                'lines from story below
                'first line to first unshadded area for story below

#Region "Lines"
                ' Story j's lines run from StoryLine(j) to one less than StoryLine(j+1), and story
                ' 1 always starts at 0.
                If j = 1 Then
                    startModelIndex = 0
                Else
                    startModelIndex = StoryLine(j)
                End If
                If j = NumberStorys Then
                    ' The last story ends at the last line. The cap below and the Count check in
                    ' the loop keep the index inside m_Lines.
                    endModelIndex = m_Lines.Count - 1
                Else
                    ' Example: with 3 stories, StoryLine(2) = 5, StoryLine(3) = 12 and 20 lines,
                    ' the passes draw 0–4, 5–11 and 12–19.
                    endModelIndex = StoryLine(j + 1) - 1
                End If
                ' Only an end index above Count is pulled back here. An end exactly equal to Count
                ' passes this test and is then dropped by the Count test inside the loop.
                If endModelIndex > m_Lines.Count Then
                    endModelIndex = m_Lines.Count - 1
                End If
                For i2 As Integer = startModelIndex To endModelIndex
                    If i2 < m_Lines.Count Then
                        Dim Line = m_Lines(i2)
                        Line.Render(D3D.DeviceContext)
                        If Not ColorShader.Render(D3D.DeviceContext, Line.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    End If
                Next
#End Region


                'render Area
                '--------------------------------------------------------------------------------------------------------------------
                'STEP 4: SHOW ALL UnShadedFrameAreas
                D3D.TurnOnDepthBias(0)
                ' Frame normal areas use the StoryUnShaddedFrameArea boundaries, and the loop
                ' indexes the list with no range check. Every boundary must therefore lie inside
                ' m_UnShaddedFrameNormalAreas.
                If j = 1 Then
                    startModelIndex = 0
                Else
                    startModelIndex = StoryUnShaddedFrameArea(j)
                End If
                If j = NumberStorys Then
                    endModelIndex = m_UnShaddedFrameNormalAreas.Count - 1
                Else
                    endModelIndex = StoryUnShaddedFrameArea(j + 1) - 1
                End If

                ' Fresh vectors are built here because CameraCoord now carries the packed width
                ' and a zeroed Z. ColorNormalShader gets the plain camera position with W = 1.
                Dim CameraCoord2 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus2 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)

                For i3 As Integer = startModelIndex To endModelIndex
                    Dim Area As UnShaddedNormalAreas
                    Area = m_UnShaddedFrameNormalAreas(i3)

                    'render points
                    Area.Render(D3D.DeviceContext)


                    'render area using the color normal shader
                    If Not ColorNormalShader.Render(D3D.DeviceContext, Area.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord2, CameraFocus2, False) Then
                        Return False
                    End If
                Next


                ' Frame lines follow the same start and end scheme with StoryFrameLine. The end is
                ' capped below with >=, but the start index is not checked.
                If j = 1 Then
                    startModelIndex = 0
                Else
                    startModelIndex = StoryFrameLine(j)
                End If
                If j = NumberStorys Then
                    endModelIndex = m_FrameLines.Count - 1
                Else
                    endModelIndex = StoryFrameLine(j + 1) - 1
                End If
                If endModelIndex >= m_FrameLines.Count Then
                    endModelIndex = m_FrameLines.Count - 1
                End If
                ' This is the same test as at the top of the pass, so RenderWide only ever
                ' receives a CameraCoord whose W holds the computed width.
                If m_FrameLineThickness = 1.0 AndAlso m_useLineThickness = False Then

                    For i2 As Integer = startModelIndex To endModelIndex
                        ' Entries that are Nothing are skipped, and so are lines with no indices;
                        ' neither reaches a shader or the unbinding call.
                        Dim Line = m_FrameLines(i2)

                        'render points
                        If Not Line Is Nothing Then Line.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not Line Is Nothing Then
                            If Line.IndexCount > 0 Then
                                If Not ColorShader.Render(D3D.DeviceContext, Line.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                                    Return False
                                End If
                                ' Unbinding the geometry shader stage after each draw keeps any
                                ' geometry shader a shader's Render may have bound from staying
                                ' active on the device context for the draws that follow.
                                D3D.DeviceContext.GeometryShader.Set(Nothing)
                            End If
                        End If

                    Next
                Else
                    For i2 As Integer = startModelIndex To endModelIndex
                        Dim Line = m_FrameLines(i2)

                        'render points
                        If Not Line Is Nothing Then Line.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not Line Is Nothing Then
                            If Line.IndexCount > 0 Then
                                ' Wide frame lines get the packed CameraCoord, with the width in W
                                ' and Z at 0, and CameraFocus with W = 1.
                                If Not ColorShaderW.RenderWide(D3D.DeviceContext, Line.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                                    Return False
                                End If
                                D3D.DeviceContext.GeometryShader.Set(Nothing)
                            End If
                        End If

                    Next
                End If

                'Render Grid lines this only shows when the rotation is ran which needs the latest grid lines
                If j = 1 AndAlso m_useLineThickness = True Then

                    'render grid lines 
                    For Each BoundingBoxLine In m_GridLines
                        ' Grid lines are drawn in exactly one pass per frame. They go in story 1
                        ' when m_useLineThickness is on, otherwise in the last story when
                        ' m_FrameLineThickness is 1.0. With the flag off and any other thickness,
                        ' no grid is drawn. With a single story both tests point at the same pass,
                        ' and the first one wins.
                        BoundingBoxLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, BoundingBoxLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    Next

                ElseIf j = NumberStorys AndAlso m_FrameLineThickness = 1.0 Then

                    'render grid lines 
                    For Each BoundingBoxLine In m_GridLines
                        BoundingBoxLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, BoundingBoxLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    Next

                End If


                'render Area
                '--------------------------------------------------------------------------------------------------------------------
                'STEP 4: SHOW ALL UnShadedAreas
                D3D.TurnOnDepthBias(200)
                ' Unshaded areas are drawn under a depth bias of 200, set just above, instead of
                ' the 0 used for the frame normal areas. Their range comes from
                ' StoryUnShaddedArea.
                If j = 1 Then
                    startModelIndex = 0
                Else
                    startModelIndex = StoryUnShaddedArea(j)
                End If
                If j = NumberStorys Then
                    ' The last story ends at the upper bound of the StoryUnShaddedArea array
                    ' itself, not at the area list's count. The check inside the loop then drops
                    ' any index past the end of m_UnShaddedNormalAreas.
                    endModelIndex = UBound(StoryUnShaddedArea)
                Else
                    endModelIndex = StoryUnShaddedArea(j + 1) - 1
                End If

                ' These are unpacked camera vectors again, for ColorNormalShader, kept apart from
                ' the width-carrying CameraCoord.
                Dim CameraCoord3 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus3 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)

                For i3 As Integer = startModelIndex To endModelIndex
                    ' Indices past the last area are skipped silently instead of being read.
                    If i3 <= m_UnShaddedNormalAreas.Count - 1 Then
                        Dim Area As UnShaddedNormalAreas
                        Area = m_UnShaddedNormalAreas(i3)

                        'render points
                        Area.Render(D3D.DeviceContext)


                        'render area using the color normal shader
                        If Not ColorNormalShader.Render(D3D.DeviceContext, Area.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord3, CameraFocus3, False) Then
                            Return False
                        End If
                    End If
                Next

                ' Legend areas are drawn once, in the last pass, and only when no drag is under
                ' way. They use ColorShader with the packed CameraCoord.
                If j = NumberStorys Then
                    If DoingPanOrRotate() = False Then
                        'Render Legend
                        For Each UnShaddedArea In m_UnShaddedLegendAreas
                            UnShaddedArea.Render(D3D.DeviceContext)

                            'render area using the color shader
                            If Not ColorShader.Render(D3D.DeviceContext, UnShaddedArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                                Return False
                            End If
                        Next
                    End If
                End If


                '--------------------------------------------------------------------------------------------------------------------
                'STEP 5: RENDER MODELS
                If j = 1 Then

                    ' Models are drawn once, in story 1, with the spot light shader. Their light
                    ' direction comes from Camera.LightDirection, read at the start of the pass. A
                    ' model with no indices still binds its buffers but is not drawn.
                    For Each TempModel In m_Models
                        TempModel.Render(D3D.DeviceContext)
                        If TempModel.IndexCount > 0 Then
                            If Not SpotLightShader.Render(D3D.DeviceContext, TempModel.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, TempModel.Texture.TextureResource, lightDirection, SpotLight.AmbientColor, _
                                SpotLight.DiffuseColor, Camera.GetPosition, SpotLight.SpecularColor, SpotLight.SpecularPower) Then
                                Return False
                            End If
                        End If
                    Next
                End If

                'turn back to no depth bias and no alpha
                D3D.TurnOnDepthBias(0)
                ' Alpha blending and depth bias are reset before the floor, so the floor is drawn
                ' opaque and without bias.
                D3D.TurnOffAlphaBlending()
                WorldMatrix = D3D.WorldMatrix
                ' This overload of Matrix.Translation writes its result into WorldMatrix,
                ' replacing the value read just above. The floor is therefore drawn with a pure
                ' translation of 0.5 along negative Z.
                Matrix.Translation(0.0F, 0.0F, -0.5F, WorldMatrix)
                Dim reflectionViewMatrix As Matrix = Camera.ReflectionViewMatrix

                '--------------------------------------------------------------------------------------------------------------------
                'STEP 6: RENDER FLOOR
                If j = 1 Then

                    ' The floor is drawn once, in story 1, unless DoNotShowFloor is set.
                    If DoNotShowFloor = False Then
                        FloorModel.Render(D3D.DeviceContext)
                        If Not LightShader.Render(D3D.DeviceContext, FloorModel.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, _
                                                 FloorModel.Texture.TextureResource, Light.Direction, Light.AmbientColor, Light.DiffuseColor, _
                                                 Camera.GetPosition, Light.SpecularColor, Light.SpecularPower) Then
                            Return False
                        End If
                    End If
                End If

            Next
#End Region


            '--------------------------------------------------------------------------------------------------------------------

            'if the user is doing a pan or rotation don't show the selection and temp handle lines
            If DoingPanOrRotate() = False Then


                'render picked/selected edges
                RenderSelection()

                ' Selection lines and temporary handle lines are drawn only when DoingPanOrRotate
                ' is False; the font is drawn in both branches. All three come after the story
                ' loop, so they sit on top of every story.
                RenderTempHandleLines()

                RenderFont()

            Else

                RenderFont()

            End If

            'present the rendered scene to the screen
            D3D.EndScene()

            ' True is returned only after EndScene. Each early False return leaves before it.
            Return True
        End Function

        ''' <summary>
        ''' Draws the working-plane lines with ColorShader, using D3D.WorldMatrix and unpacked
        ''' camera vectors, so the lines get no width packed into W.
        ''' </summary>
        Private Function RenderWorkingPlane() As Boolean

            'Get the View, World, and Projection matrices
            Dim ViewMatrix As SharpDX.Matrix = Camera.ViewMatrix
            Dim WorldMatrix As SharpDX.Matrix = D3D.WorldMatrix
            Dim ProjectionMatrix As SharpDX.Matrix = D3D.ProjectionMatrix
            Dim OrthoMatrix As SharpDX.Matrix = D3D.OrthoMatrix

            Dim CameraCoord As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
            Dim CameraFocus As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)


            'Create the working plane lines
            Dim CurrentLines = WorkingPlane.CreateLines
            ' The lines are rebuilt from WorkingPlane.CreateLines and passed to
            ' InitializeWorkingPlaneLines on every call. This happens before the visibility test,
            ' so it runs even when the plane is hidden.
            InitializeWorkingPlaneLines(CurrentLines, Nothing)

            ' Only m_WorkingPlaneLines are drawn, and only while ShowWorkingPlane is True. A
            ' hidden plane returns True without drawing.
            If WorkingPlane.ShowWorkingPlane = True Then
                For Each CurrentLine In m_WorkingPlaneLines
                    CurrentLine.Render(D3D.DeviceContext)
                    'render line using the line shader
                    If Not ColorShader.Render(D3D.DeviceContext, CurrentLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then

                        Return False
                    End If
                Next
            End If
            Return True

        End Function

#Region "Render"


        '********************************************************************************
        '*Renders the Scene based upon Framing System Flag in both Graphics*************
        '* and Scene Models loaded                                           *
        '*******************************************************************************

        Private Function Render(ByVal rotation As Single) As Boolean
            ' In story mode the whole frame, including BeginScene and EndScene, is handled by
            ' RenderStorys, and nothing below runs.
            If RenderForStorys = True Then
                Return RenderStorys(rotation)
            End If
            'begin a scene for rendering
            D3D.BeginScene(BackGroundColor.R / 255, BackGroundColor.G / 255, BackGroundColor.B / 255, 1.0F)
            ' Any exception raised inside this block is caught and discarded. The remaining draws
            ' of the frame are skipped, but EndScene still runs and the function returns True. A
            ' Return False inside the block instead leaves before EndScene.
            Try
                'Generate the View matrix based on the camera's position.
                Camera.Render()

                'get the lighting information
                Dim lightDirection As SharpDX.Vector3 = Camera.LightDirection

                'Get the View, World, and Projection matrices
                Dim ViewMatrix As SharpDX.Matrix = Camera.ViewMatrix
                Dim WorldMatrix As SharpDX.Matrix = D3D.WorldMatrix
                Dim ProjectionMatrix As SharpDX.Matrix = D3D.ProjectionMatrix
                Dim OrthoMatrix As SharpDX.Matrix = D3D.OrthoMatrix

                Dim CameraCoord As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)


                Dim twosidedPersp As Single
                ' This is the same width calculation as in RenderStorys, but it runs every frame,
                ' even when the thickness is 1.0 and m_useLineThickness is off.
                If DXSystem.OrthoView = ViewOrientations.Perspective AndAlso DXSystem.Perspective Then
                    Dim distanceToFocus As Double

                    distanceToFocus = Math.Sqrt((CameraCoord.X - CameraFocus.X) ^ 2 + (CameraCoord.Y - CameraFocus.Y) ^ 2 + (CameraCoord.Z - CameraFocus.Z) ^ 2)

                    If m_useLineThickness = True Then
                        twosidedPersp = DXSystem.UnitPerPixel * distanceToFocus * m_FrameLineThickness
                    Else
                        twosidedPersp = DXSystem.UnitPerPixel * distanceToFocus * m_FrameLineThickness
                    End If

                Else
                    If m_useLineThickness = True Then
                        twosidedPersp = DXSystem.UnitPerPixel * m_FrameLineThickness
                    Else
                        twosidedPersp = DXSystem.UnitPerPixel * m_FrameLineThickness
                    End If
                End If
                ' From here on the frame lines, temp lines, bounding box, legend, story lines,
                ' grid and frame areas all receive this packed CameraCoord.
                CameraCoord.W = twosidedPersp
                DXSystem.AspectRatio(CameraCoord.Y, CameraCoord.X)
                CameraCoord.Z = 0

                'render temp lines, no depth bias needed because they are for the temp lines while you are creating them
                'alpha blending for wireframes
                D3D.TurnOnAlphaBlending()

#Region "Lines"
                ' Thin frame lines go through ColorShader; any other thickness, or
                ' m_useLineThickness on, uses RenderWide.
                If m_FrameLineThickness = 1.0 AndAlso m_useLineThickness = False Then
                    For Each CurrentLine In m_FrameLines

                        CurrentLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, CurrentLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                        ' The geometry shader stage is unbound after every frame line, so later
                        ' ColorShader draws do not inherit a geometry shader.
                        D3D.DeviceContext.GeometryShader.Set(Nothing)

                    Next
                Else
                    ' On the wide path, W, AspectRatio and Z are applied again before each line,
                    ' with the same twosidedPersp computed above.
                    For Each CurrentLine In m_FrameLines

                        CurrentLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        CameraCoord.W = twosidedPersp
                        DXSystem.AspectRatio(CameraCoord.Y, CameraCoord.X)
                        CameraCoord.Z = 0

                        If Not ColorShaderW.RenderWide(D3D.DeviceContext, CurrentLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                        D3D.DeviceContext.GeometryShader.Set(Nothing)

                    Next
                End If

                ' Temp lines are drawn after the frame lines; the working plane and bounding box
                ' follow.
                For Each TempLine In m_TempLines

                    TempLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    'alpha blending tempLine

                    If Not ColorShader.Render(D3D.DeviceContext, TempLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next

                'render the working plane
                RenderWorkingPlane()

                'render bounding box lines 
                For Each BoundingBoxLine In m_BoundingBoxLines
                    ' Bounding box lines are drawn after RenderWorkingPlane, whose result does not
                    ' stop the frame.
                    BoundingBoxLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    If Not ColorShader.Render(D3D.DeviceContext, BoundingBoxLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next


                If DoingPanOrRotate() = False Then

                    'Render Legend
                    For Each LegendLine In m_LegendLines
                        LegendLine.Render(D3D.DeviceContext)

                        'render line using the line shader
                        If Not ColorShader.Render(D3D.DeviceContext, LegendLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    Next
                End If

                'render points
                For Each Points As ZENLELIX.ZenvoTia.DX11.Graphics.Points In m_Points
                    ' As in the story path, point objects need more than 6 indices to be drawn.
                    If Points.IndexCount > 6 Then
                        Points.Render(D3D.DeviceContext)

                        'render points using the light shader
                        LightShader.Render(D3D.DeviceContext, Points.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, _
                                        Points.Texture.TextureResource, Light.Direction, Light.AmbientColor, Light.DiffuseColor, _
                                         Camera.GetPosition, Light.SpecularColor, Light.SpecularPower)
                    End If
                Next
                'render lines
                For Each CurrentLine In m_Lines
                    ' In this path every line in m_Lines is drawn, with no story slicing.
                    CurrentLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    If Not ColorShader.Render(D3D.DeviceContext, CurrentLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next

                'Render Grid lines 
                For Each BoundingBoxLine In m_GridLines
                    ' Grid lines are always drawn here, regardless of thickness or
                    ' m_useLineThickness.
                    BoundingBoxLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    If Not ColorShader.Render(D3D.DeviceContext, BoundingBoxLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next
#End Region

#Region "Area"
                'render Area
                'Draw UnShaddedAream with a depth bias so they are behind the lines/wires to avoid stitching
                'lines first then render area will hide lines, render area then lines will show lines infront of area
                'now render the UnShaddedArea
                'Render Backfaces to off(we want to see both sides in this UnShaddedArea
                'The objects 3D model that is placed in the world is also used to set the vertex and index buffers on the input-assembler stage

                D3D.TurnOnDepthBias(0)
                ' Frame areas are drawn in two groups at depth bias 0. The plain ones use
                ' ColorShader with the packed vector, and the normal ones below use
                ' ColorNormalShader with fresh unpacked vectors.
                For Each UnShaddedFrameArea In m_UnShaddedFrameAreas
                    UnShaddedFrameArea.Render(D3D.DeviceContext)

                    'render area using the color shader
                    If Not ColorShader.Render(D3D.DeviceContext, UnShaddedFrameArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next
                Dim CameraCoord2 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus2 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)
                For Each UnShaddedFrameArea In m_UnShaddedFrameNormalAreas
                    UnShaddedFrameArea.Render(D3D.DeviceContext)

                    'render area using the color normal shader
                    If Not ColorNormalShader.Render(D3D.DeviceContext, UnShaddedFrameArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord2, CameraFocus2, False) Then
                        Return False
                    End If
                Next

                '******************************************************************************************************************
                BackFaceRendering = True ' This is used for shadded areas and light to determine if both sides of the shadded areas to be rendered
                ' The plain and normal unshaded areas that follow are drawn at depth bias 50.
                ' BackFaceRendering is set to True just before this.
                D3D.TurnOnDepthBias(50)
                For Each UnShaddedArea In m_UnShaddedAreas
                    UnShaddedArea.Render(D3D.DeviceContext)

                    'render area using the color shader
                    If Not ColorShader.Render(D3D.DeviceContext, UnShaddedArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next
                Dim CameraCoord3 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
                Dim CameraFocus3 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)
                ' Counter that pairs each normal area with the entry at the same position in
                ' ShaddedNormalAreasSelected.
                Dim i2 As Integer = 0
                ' ShaddedNormalAreasSelected is read by position, so it needs an entry for every
                ' area in m_UnShaddedNormalAreas. The i-th flag is passed to ColorNormalShader for
                ' the i-th area, whereas the story path always passes False.
                For Each UnShaddedArea In m_UnShaddedNormalAreas
                    UnShaddedArea.Render(D3D.DeviceContext)

                    'render area using the color normal shader
                    If Not ColorNormalShader.Render(D3D.DeviceContext, UnShaddedArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord3, CameraFocus3, ShaddedNormalAreasSelected.Item(i2)) Then
                        Return False
                    End If
                    i2 += 1
                Next

                ' Legend areas are hidden while a drag is under way, just like the legend lines
                ' above.
                If DoingPanOrRotate() = False Then
                    'Render Legend
                    For Each UnShaddedArea In m_UnShaddedLegendAreas
                        UnShaddedArea.Render(D3D.DeviceContext)

                        'render area using the color shader
                        If Not ColorShader.Render(D3D.DeviceContext, UnShaddedArea.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                            Return False
                        End If
                    Next
                End If

                'Render Model
                For Each TempModel In m_Models
                    ' Every model binds its buffers, but only models with indices are drawn with
                    ' the spot light shader.
                    TempModel.Render(D3D.DeviceContext)
                    If TempModel.IndexCount > 0 Then
                        If Not SpotLightShader.Render(D3D.DeviceContext, TempModel.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, TempModel.Texture.TextureResource, lightDirection, SpotLight.AmbientColor, _
                        SpotLight.DiffuseColor, Camera.GetPosition, SpotLight.SpecularColor, SpotLight.SpecularPower) Then
                            Return False
                        End If
                    End If
                Next

                'turn back to no depth bias and no alpha
                D3D.TurnOnDepthBias(0)
                D3D.TurnOffAlphaBlending()
                WorldMatrix = D3D.WorldMatrix
                ' As in the story path, the floor's world matrix is replaced by a translation of
                ' 0.5 along negative Z.
                Matrix.Translation(0.0F, 0.0F, -0.5F, WorldMatrix)
                Dim reflectionViewMatrix As Matrix = Camera.ReflectionViewMatrix

                'render the floor model
                'The objects 3D model that is placed in the world is also used to set the vertex and index buffers on the input-assembler stage
                If Not DoNotShowFloor Then
                    FloorModel.Render(D3D.DeviceContext)
                    'render the floor model using the light shader
                    If Not LightShader.Render(D3D.DeviceContext, FloorModel.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, _
                                              FloorModel.Texture.TextureResource, Light.Direction, Light.AmbientColor, Light.DiffuseColor, _
                                              Camera.GetPosition, Light.SpecularColor, Light.SpecularPower) Then
                        Return False
                    End If
                End If

                '******************************************************************************************************************
                '******************************************************************************************************************
#End Region
                ' Selection and handle lines are drawn only while no drag is active, and always
                ' after the floor, so they draw over it; the font is drawn in both cases.
                If DoingPanOrRotate() = False Then
                    'render picked/selected edges
                    RenderSelection()

                    RenderTempHandleLines()

                    RenderFont()

                Else

                    RenderFont()

                End If

            Catch ex As Exception

            End Try
            'present the rendered scene to the screen
            D3D.EndScene()

            ' This is reached after a normal finish and also after a caught exception.
            Return True
        End Function

#End Region

#End Region

#Region "Render Lines, Temp lines and selection"

        ''' <summary>
        ''' Returns True only while DXSystem.m_MouseDown is set and CurrentMouseMode is exactly one
        ''' of Pan, DynamicRotation, Walk, Rotate or Elevator. With the mouse up, or in any other
        ''' mode, it returns False.
        ''' </summary>
        Private Function DoingPanOrRotate() As Boolean
            If DXSystem.m_MouseDown = True Then
                Select Case DXSystem.CurrentMouseMode
                    Case "Pan"
                        Return True
                    Case "DynamicRotation"
                        Return True
                    Case "Walk"
                        Return True
                    Case "Rotate"
                        Return True
                    Case "Elevator"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
            Return False
        End Function

        ''' <summary>
        ''' Draws the selected edges with ColorShaderW, either dashed or wide depending on
        ''' SystemConfiguration.UseDashedSelectionLines. The width does not use
        ''' m_FrameLineThickness, and CameraFocus is overwritten with screen-based values.
        ''' </summary>
        Public Function RenderSelection() As Boolean


            ' The view matrix is rebuilt here because this method is public and may be called
            ' outside a frame pass.
            Camera.Render()

            'Get the View, World, and Projection matrices
            Dim ViewMatrix As SharpDX.Matrix = Camera.ViewMatrix
            ' Selection lines use the identity world matrix instead of D3D.WorldMatrix.
            Dim WorldMatrix As SharpDX.Matrix = Matrix.Identity
            Dim ProjectionMatrix As SharpDX.Matrix = D3D.ProjectionMatrix

            Dim CameraCoord As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
            Dim CameraFocus As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)


            Dim twosidedPersp As Single
            If DXSystem.OrthoView = ViewOrientations.Perspective AndAlso DXSystem.Perspective Then
                Dim distanceToFocus As Double

                distanceToFocus = Math.Sqrt((CameraCoord.X - CameraFocus.X) ^ 2 + (CameraCoord.Y - CameraFocus.Y) ^ 2 + (CameraCoord.Z - CameraFocus.Z) ^ 2)

                ' The width is UnitPerPixel × distance ÷ 100. Example: 0.01 × 200 ÷ 100 = 0.02.
                twosidedPersp = DXSystem.UnitPerPixel * distanceToFocus * 1 / 100
            Else
                ' Without perspective the width is just UnitPerPixel, for example 0.01.
                twosidedPersp = DXSystem.UnitPerPixel * 1
            End If
            CameraCoord.W = twosidedPersp
            DXSystem.AspectRatio(CameraCoord.Y, CameraCoord.X)
            ' On the dashed path Z becomes 1, W keeps the unscaled width, and CameraFocus X
            ' carries the width × 500. With a width of 0.02, X is 10; Y is the height of
            ' DXSystem.MainPicture.
            If SystemConfiguration.UseDashedSelectionLines = True Then
                CameraCoord.Z = 1.0F
                CameraFocus.X = twosidedPersp * 500
                CameraFocus.Y = DXSystem.MainPicture.Height
            Else
                CameraCoord.Z = 0
                ' On the solid path the width is scaled by 1.5, for example 0.02 becomes 0.03.
                ' CameraFocus carries the picture's width and height.
                twosidedPersp = twosidedPersp * 1.5
                CameraFocus.X = DXSystem.MainPicture.Width
                CameraFocus.Y = DXSystem.MainPicture.Height
                ' W was set before the 1.5 scaling, so it is written again here with the scaled
                ' width.
                CameraCoord.W = twosidedPersp
            End If
            'render picked/selected edges
            If SystemConfiguration.UseDashedSelectionLines = True Then
                ' Dashed lines go through RenderDashed and solid ones through RenderWide. Both
                ' receive the same identity world matrix and the CameraCoord and CameraFocus set
                ' up above.
                For Each SelectionLine In m_SelectionLines
                    SelectionLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    If Not ColorShaderW.RenderDashed(D3D.DeviceContext, SelectionLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next
            Else
                For Each SelectionLine In m_SelectionLines
                    SelectionLine.Render(D3D.DeviceContext)

                    'render line using the line shader
                    If Not ColorShaderW.RenderWide(D3D.DeviceContext, SelectionLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                        Return False
                    End If
                Next
            End If


            Return True

        End Function

        ''' <summary>
        ''' Draws the temporary handle lines with ColorShader, the identity world matrix and plain
        ''' camera vectors (W = 1, with no width packed). It stops at the first failed draw and
        ''' returns False.
        ''' </summary>
        Public Function RenderTempHandleLines() As Boolean


            Camera.Render()

            'Get the View, World, and Projection matrices
            Dim ViewMatrix As SharpDX.Matrix = Camera.ViewMatrix
            Dim WorldMatrix As SharpDX.Matrix = Matrix.Identity
            Dim ProjectionMatrix As SharpDX.Matrix = D3D.ProjectionMatrix

            Dim CameraCoord As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetPosition, 1.0F)
            Dim CameraFocus As SharpDX.Vector4 = New SharpDX.Vector4(Camera.GetFocus, 1.0F)

            ' An empty m_TempHandleLines draws nothing, and the method returns True.
            For Each TempHandleLine In m_TempHandleLines
                TempHandleLine.Render(D3D.DeviceContext)

                'render line using the line shader
                If Not ColorShader.Render(D3D.DeviceContext, TempHandleLine.IndexCount, WorldMatrix, ViewMatrix, ProjectionMatrix, CameraCoord, CameraFocus) Then
                    Return False
                End If
            Next


            Return True

        End Function


#End Region

#End Region


    End Class

End Namespace
