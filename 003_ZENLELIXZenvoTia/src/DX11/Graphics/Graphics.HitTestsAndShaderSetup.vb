' Provides picking, selection and Direct3D setup for the Graphics class. The hit tests project
' model points to screen space with TransformRealToScreen and compare them with a mouse position.
' They append each hit to 1-based GuidList/Distance arrays, leaving slot 0 unused, and the select
' routine reads those arrays from index 1. Normal areas, their names and their selected flags are
' parallel lists that share one index, so areas must be added through
' InitializeUnShaddedNormalAreas. Initialize rebuilds the DX11 device and must run first, because
' every other initializer uses D3D.Device.
#If DEBUG Then
Imports System.Runtime.InteropServices
#End If
Imports ZENLELIX.ZenvoTia.DX11.System
Imports SharpDX
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI '.SwapChain
Imports SharpDX.Direct3D11 'Contains the Direct3D functionality.
Imports SharpDX.Direct3D '.FeatureLevel
Imports Device = SharpDX.Direct3D11.Device
Imports Buffer = SharpDX.Direct3D11.Buffer
Imports Device1 = SharpDX.Direct3D11.Device1

Imports SharpDX.Toolkit.Graphics

Namespace DX11.Graphics
    Partial Public Class Graphics
        Implements ICloneable
        Implements IDisposable



        ''' <summary>
        ''' Appends one area plus a matching name and an unselected flag, keeping all three lists on
        ''' the same index. An empty input returns True before anything is added, so no name is
        ''' registered for it. When the area's Initialize fails, the entry, name and flag are
        ''' already appended, so the lists stay aligned but False is returned.
        ''' </summary>
        Function InitializeUnShaddedNormalAreas(ByVal inUnShaddedNormalAreas() As UnShaddedNormalAreas.ModelFormat, ByVal inBMP As Bitmap, Optional ByVal Name As String = "") As Boolean

            If inUnShaddedNormalAreas.Count = 0 Then Return True
            Dim result As Boolean
            m_UnShaddedNormalAreas.Add(New UnShaddedNormalAreas)
            With m_UnShaddedNormalAreas(m_UnShaddedNormalAreas.Count - 1)


                ' The name and selection lists are created lazily on first use, which is why the
                ' select routines can assume they exist once any area was added.
                If ShaddedNormalAreasNames Is Nothing Then
                    ShaddedNormalAreasNames = New List(Of String)
                End If
                If ShaddedNormalAreasSelected Is Nothing Then
                    ShaddedNormalAreasSelected = New List(Of Boolean)
                End If

                ShaddedNormalAreasNames.Add(Name)
                ShaddedNormalAreasSelected.Add(False)

                result = .Initialize(D3D.Device, inUnShaddedNormalAreas, "seafloor.dds", inBMP)

                If result = False Then
                    MessageBox.Show("Could not initialize the lines object.")
                    Return False
                End If
            End With
            Return True
        End Function

        ''' <summary>
        ''' Casts a ray from z = -100 along +Z through screen pixel (x, y) against each area's
        ''' triangles after projecting their vertices to screen space. An area counts at most once:
        ''' the first triangle hit ends its scan. Example: if areas 0 and 2 are hit, GuidList
        ''' becomes length 3 holding their names at indices 1 and 2, and NumberOfHits is 2.
        ''' </summary>
        Function PerformHitTestForUnShaddedNormalAreas(ByVal x As Integer, ByVal y As Integer, ByRef GuidList As String(),
                                                       ByRef Distance() As Double) As Boolean
            ' Ray X/Y are pixel coordinates, so they share a space with the projected vertices
            ' produced by TransformRealToScreen.
            Dim Ray As SharpDX.Ray = New SharpDX.Ray(New Vector3(x, y, -100), New Vector3(0, 0, 1))

            Dim NumberOfHits As Integer = 0

            ' Counts every area visited, including skipped ones, so it stays equal to the index
            ' into ShaddedNormalAreasNames.
            Dim TotalNumberOfBreps As Integer = 0


            For Each UnShaddedNormalArea In m_UnShaddedNormalAreas
                Dim NumberOfTriangles = UnShaddedNormalArea.ModelObject.Count

                Dim intersectionPoint As Vector3
                Dim contains1 As Boolean

                ' Despite its name, this holds a vertex count. Areas with three or fewer vertices,
                ' meaning a single triangle or less, jump straight to NextBRep.
                If NumberOfTriangles <= 3 Then GoTo NextBRep
                ' Vertices are read in consecutive triples i, i+1 and i+2, so the list is expected
                ' to hold whole triangles.
                For i = 0 To ((UnShaddedNormalArea.ModelObject.Count) - 1) Step (3)

                    Dim v01 As New Vector3
                    Dim v02 As New Vector3
                    Dim v03 As New Vector3

                    Dim XS As Double = 0
                    Dim YS As Double = 0
                    Dim ZS As Double = 0

                    Dim X1 = CType(UnShaddedNormalArea.ModelObject(i).x, Single)
                    Dim Y1 = CType(UnShaddedNormalArea.ModelObject(i).y, Single)
                    Dim Z1 = CType(UnShaddedNormalArea.ModelObject(i).z, Single)

                    ' Each corner is projected from model coordinates to screen coordinates.
                    ' XS/YS/ZS are reset before each call so that one corner's values are never
                    ' reused for the next.
                    TransformRealToScreen(X1, Y1, Z1, XS, YS, ZS)

                    v01 = New Vector3(CType(XS, Single), CType(YS, Single), CType(ZS, Single))

                    XS = 0
                    YS = 0
                    ZS = 0

                    Dim X2 = CType(UnShaddedNormalArea.ModelObject(i + 1).x, Single)
                    Dim Y2 = CType(UnShaddedNormalArea.ModelObject(i + 1).y, Single)
                    Dim Z2 = CType(UnShaddedNormalArea.ModelObject(i + 1).z, Single)

                    TransformRealToScreen(X2, Y2, Z2, XS, YS, ZS)

                    v02 = New Vector3(CType(XS, Single), CType(YS, Single), CType(ZS, Single))

                    XS = 0
                    YS = 0
                    ZS = 0

                    Dim X3 = CType(UnShaddedNormalArea.ModelObject(i + 2).x, Single)
                    Dim Y3 = CType(UnShaddedNormalArea.ModelObject(i + 2).y, Single)
                    Dim Z3 = CType(UnShaddedNormalArea.ModelObject(i + 2).z, Single)

                    TransformRealToScreen(X3, Y3, Z3, XS, YS, ZS)

                    v03 = New Vector3(CType(XS, Single), CType(YS, Single), CType(ZS, Single))

                    ' The 3D ray test runs first, and its distance is measured from the ray origin
                    ' to the intersection point.
                    If Ray.Intersects(v01, v02, v03, intersectionPoint) Then
                        NumberOfHits += 1
                        ' The arrays grow by one per hit and index 0 is left unused, matching the
                        ' loop in PerformSelectDeselectForUnShaddedNormalAreas that starts at 1.
                        ReDim Preserve GuidList(NumberOfHits)
                        ReDim Preserve Distance(NumberOfHits)
                        GuidList(NumberOfHits) = ShaddedNormalAreasNames(TotalNumberOfBreps)
                        Distance(NumberOfHits) = Vector3.Distance(Ray.Position, intersectionPoint)
                        Exit For
                    Else
                        ' When the ray test misses, a 2D barycentric test on the projected X/Y
                        ' still catches points that lie inside the triangle's screen footprint.
                        contains1 = PointInTriangle(CSng(v01.X), CSng(v01.Y), CSng(v02.X), CSng(v02.Y), CSng(v03.X),
                                                CSng(v03.Y), x, y)
                        If contains1 Then
                            NumberOfHits += 1
                            ReDim Preserve GuidList(NumberOfHits)
                            ReDim Preserve Distance(NumberOfHits)
                            GuidList(NumberOfHits) = ShaddedNormalAreasNames(TotalNumberOfBreps)
                            ' For the 2D fallback, the distance is the ray's distance to the
                            ' triangle's plane rather than to a specific point.
                            Dim TrianglePlane As New SharpDX.Plane(v01, v02, v03)
                            Dim PlaneDistance As Single = 0
                            Ray.Intersects(TrianglePlane, PlaneDistance)
                            Distance(NumberOfHits) = PlaneDistance
                            Exit For
                        End If
                    End If

                Next

NextBRep:
                ' The NextBRep label is reached by both the skip path and the normal loop end, so
                ' the name index advances exactly once per area.
                TotalNumberOfBreps += 1


            Next

            If NumberOfHits > 0 Then Return True Else Return False


        End Function

        ''' <summary>
        ''' Toggles the selected flag of every area whose name matches a GuidList entry from index 1
        ''' onward. Entry 0 is ignored because the hit tests never fill it. A name listed twice
        ''' toggles twice and ends unchanged. Duplicate area names all toggle together. GuidList
        ''' must be a non-Nothing array for UBound.
        ''' </summary>
        Function PerformSelectDeselectForUnShaddedNormalAreas(ByVal GuidList() As String) As Boolean

            Dim UB = UBound(GuidList)
            Dim i1, j1 As Integer
            For i1 = 1 To UB

                For j1 = 1 To m_UnShaddedNormalAreas.Count
                    ' j1 runs from 1 to the area count, so j1 - 1 is the shared 0-based index into
                    ' the names and flags.
                    If GuidList(i1) = ShaddedNormalAreasNames(j1 - 1) Then
                        ShaddedNormalAreasSelected(j1 - 1) = Not (ShaddedNormalAreasSelected(j1 - 1))
                    End If
                Next
            Next

            Return True
        End Function

        ''' <summary>
        ''' Sets every named area to the given selection state. Entries added with the default empty
        ''' Name keep their current flag.
        ''' </summary>
        Function PerformSelectDeselectForUnShadedNormalAreas_All(ByVal inSelectMode As Boolean) As Boolean

            Dim j1 As Integer
            For j1 = 1 To m_UnShaddedNormalAreas.Count
                If ShaddedNormalAreasNames(j1 - 1) <> "" Then
                    ShaddedNormalAreasSelected(j1 - 1) = inSelectMode
                End If
            Next


            Return True
        End Function

        ''' <summary>
        ''' Picks texts by comparing only the screen projection of each text's start/end midpoint
        ''' with (x, y), using a square window of Tolerance pixels. Unlike the area test, it also
        ''' toggles the hit text's selected flag directly. Example: with Tolerance 5, a click at
        ''' (100, 100) and a midpoint at (103, 96), both offsets are under 5, so it is a hit with
        ''' Distance 5.
        ''' </summary>
        Public Function PerformHitTestForDXText(ByVal x As Integer, ByVal y As Integer, ByRef GuidList As String(),
                                                ByRef Distance() As Double, Optional ByVal Tolerance As Integer = 5) As Boolean
            Dim NumberOfHits As Integer = 0
            Dim TotalNumberOfTexts As Integer = 0

            ' Text data is 1-based by i, while DXTextDataNames and DXTextDataSelected are 0-based
            ' through TotalNumberOfTexts, which equals i - 1.
            For i = 1 To DXNumberTexts

                Dim MTEXTString As String = DXTextString(i)
                Dim MTextoDimensionalSize As Single = DXTextData(2, i) ' size
                Dim MTextoDimensionalDiameter As Single = DXTextData(9, i)
                ' Rows 3–5 of DXTextData hold the start point and rows 6–8 the end point, and the
                ' midpoint is built from these.
                Dim xStart As Double = DXTextData(3, i)
                Dim yStart As Double = DXTextData(4, i)
                Dim zStart As Double = DXTextData(5, i)
                Dim xEnd As Double = DXTextData(6, i)
                Dim yEnd As Double = DXTextData(7, i)
                Dim zEnd As Double = DXTextData(8, i)
                Dim dia As Double = DXTextData(9, i)

                Dim FillChar As Integer = CInt(DXTextData(10, i))
                Dim angle As Integer = CInt(DXTextData(11, i))

                Dim XS As Double = 0
                Dim YS As Double = 0
                Dim ZS As Double = 0

                Dim x1d, y1d, z1d As Double
                Dim x2d, y2d, z2d As Double
                Dim x3d, y3d, z3d As Double

                TransformRealToScreen(xStart, yStart, zStart, x1d, y1d, z1d)
                TransformRealToScreen(xEnd, yEnd, zEnd, x2d, y2d, z2d)
                TransformRealToScreen((xEnd + xStart) / 2, (yEnd + yStart) / 2, (zEnd + zStart) / 2, x3d, y3d, z3d)

                ' The bounds are strict, so an offset of exactly Tolerance does not count.
                ' Distance is the Euclidean pixel distance to the midpoint.
                If (Math.Abs(x - x3d) < Tolerance AndAlso Math.Abs(y - y3d) < Tolerance) Then
                    NumberOfHits += 1
                    ReDim Preserve GuidList(NumberOfHits)
                    ReDim Preserve Distance(NumberOfHits)
                    GuidList(NumberOfHits) = DXTextDataNames(TotalNumberOfTexts)
                    Distance(NumberOfHits) = Math.Sqrt((x - x3d) ^ 2 + (y - y3d) ^ 2)
                    DXTextDataSelected(TotalNumberOfTexts) = Not (DXTextDataSelected(TotalNumberOfTexts))
                End If
                TotalNumberOfTexts += 1
            Next

            If NumberOfHits > 0 Then Return True Else Return False


        End Function

        ''' <summary>
        ''' A 2D barycentric point-in-triangle test that ignores Z. Here u weights the direction
        ''' toward c and v the direction toward b. Example: a = (0,0), b = (0,10), c = (10,0), p =
        ''' (2,3) gives dot00 = 100, dot11 = 100, dot01 = 0, dot02 = 20, dot12 = 30, so u = 0.2 and
        ''' v = 0.3. Their sum, 0.5, is below 1, so the result is True.
        ''' </summary>
        Private Function PointInTriangle(ByVal xa As Single, ByVal ya As Single,
                                         ByVal xb As Single, ByVal yb As Single, ByVal xc As Single, ByVal yc As Single,
                                         ByVal xp As Single, ByVal yp As Single) As Boolean
            Dim v0 As New Vector3(xc - xa, yc - ya, 0.0)
            Dim v1 As New Vector3(xb - xa, yb - ya, 0.0)
            Dim v2 As New Vector3(xp - xa, yp - ya, 0.0)

            Dim dot00 = Vector3.Dot(v0, v0)

            Dim dot01 = Vector3.Dot(v0, v1)

            Dim dot02 = Vector3.Dot(v0, v2)

            Dim dot11 = Vector3.Dot(v1, v1)

            Dim dot12 = Vector3.Dot(v1, v2)

            Dim invDenom As Single
            Dim u As Single
            Dim v As Single

            'Compute barycentric coordinates

            If (dot00 * dot11 - dot01 * dot01) > 0 Then
                ' A non-positive denominator means the three points are collinear or coincident,
                ' and that case was rejected just above.
                invDenom = 1 / (dot00 * dot11 - dot01 * dot01)
                ' These equations solve for the weights of v0 and v1 that reproduce v2 = p - a.
                u = (dot11 * dot02 - dot01 * dot12) * invDenom
                v = (dot00 * dot12 - dot01 * dot02) * invDenom
            Else
                Return False
            End If

            'Check if point is in triangle
            Return (u > 0.0) And (v > 0.0) And (u + v < 1)
        End Function

        ''' <summary>
        ''' Unlike the normal-area initializer, this appends the new entry before checking for empty
        ''' input. An empty array therefore still leaves an uninitialized entry in
        ''' m_UnShaddedFrameNormalAreas and returns True. No name or selection flag is recorded.
        ''' </summary>
        Function InitializeUnShaddedFrameNormalAreas(ByVal inUnShaddedFrameNormalAreas() As UnShaddedNormalAreas.ModelFormat, ByVal inBMP As Bitmap) As Boolean
            Dim result As Boolean
            m_UnShaddedFrameNormalAreas.Add(New UnShaddedNormalAreas)
            With m_UnShaddedFrameNormalAreas(m_UnShaddedFrameNormalAreas.Count - 1)
                If inUnShaddedFrameNormalAreas.Count = 0 Then Return True
                result = .Initialize(D3D.Device, inUnShaddedFrameNormalAreas, "seafloor.dds", inBMP)

                If result = False Then
                    MessageBox.Show("Could not initialize the lines object.")
                    Return (False)
                End If
            End With
            Return (True)
        End Function

        ''' <summary>
        ''' Follows the same order as the frame variant: the legend entry is appended first, and an
        ''' empty input leaves it uninitialized while returning True.
        ''' </summary>
        Function InitializeUnShaddedLegendAreas(ByVal inUnShaddedLegendAreas() As UnShaddedAreas.ModelFormat, ByVal inBMP As Bitmap) As Boolean
            Dim result As Boolean
            m_UnShaddedLegendAreas.Add(New UnShaddedAreas)
            With m_UnShaddedLegendAreas(m_UnShaddedLegendAreas.Count - 1)
                If inUnShaddedLegendAreas.Count = 0 Then Return True
                result = .Initialize(D3D.Device, inUnShaddedLegendAreas, "seafloor.dds", inBMP)

                If result = False Then
                    MessageBox.Show("Could not initialize the lines object.")
                    Return (False)
                End If
            End With
            Return (True)
        End Function

        ''' <summary>
        ''' Each shader initializer replaces its field with a fresh instance and initializes it on
        ''' D3D.Device. D3D must already be built by Initialize. A failure shows a message and
        ''' returns False.
        ''' </summary>
        Function InitializeLightShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            LightShader = New LightShader()
            result = LightShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the light shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeSpotLightShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            SpotLightShader = New SpotLightShader()
            result = SpotLightShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the spot light shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeColorShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            ColorShader = New ColorShader()
            result = ColorShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the color shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeColorNormalShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            ColorNormalShader = New ColorNormalShader()
            ' ColorNormalShader is the only one given this Graphics instance as an extra argument.
            result = ColorNormalShader.Initialize(D3D.Device, windowHandle, Me)

            If result = False Then
                MessageBox.Show("Could not initialize the color shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeColorNormal2Shader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            ColorNormal2Shader = New ColorNormal2Shader()
            result = ColorNormal2Shader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the color shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeColorShaderW(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            ColorShaderW = New ColorShaderW()
            result = ColorShaderW.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the color shader wide object.")
                Return (False)
            End If
            Return (True)
        End Function

        ''' <summary>
        ''' Builds a fresh directional light with 0.35 ambient and direction (1, 1, -1). These
        ''' differ from the 0.15 ambient and (0, 0, 1) direction that Initialize writes into an
        ''' existing Light.
        ''' </summary>
        Function InitializeLight() As Boolean
            'Create the light object
            Light = New Light()
            Light.SetAmbientColor(0.35F, 0.35F, 0.35F, 1.0F)
            Light.SetDiffuseColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetDirection(1.0F, 1.0F, -1.0F)
            Light.SetSpecularColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetSpecularPower(32.0F)
            Return (True)
        End Function

        ''' <summary>
        ''' Uses the same base values as InitializeLight, plus the cutoff and exponent that only the
        ''' spot light uses.
        ''' </summary>
        Function InitializeSpotLight() As Boolean
            'Create the light object
            SpotLight = New Light()
            SpotLight.SetAmbientColor(0.35F, 0.35F, 0.35F, 1.0F)
            SpotLight.SetDiffuseColor(1.0F, 1.0F, 1.0F, 1.0F)
            SpotLight.SetDirection(1.0F, 1.0F, -1.0F)
            SpotLight.SetSpecularColor(1.0F, 1.0F, 1.0F, 1.0F)
            SpotLight.SetSpecularPower(32.0F)
            SpotLight.SetCutoff(10.0F)
            SpotLight.setExponent(10.0F)
            Return (True)
        End Function

        Function InitializeTextureShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            TextureShader = New TextureShader()
            result = TextureShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MsgBox("Could not initialize the texture shader object.")
                Return False

            End If

            Return (True)
        End Function

        ''' <summary>
        ''' The texture is sized from width and height; windowHandle is not used here.
        ''' </summary>
        Function InitializeRenderTexture(ByVal windowHandle As IntPtr, ByVal width As Integer, ByVal height As Integer) As _
            Boolean
            Dim result As Boolean

            RenderTexture = New RenderTexture()

            result = RenderTexture.Initialize(D3D.Device, width, height)

            If result = False Then
                MsgBox("Could not initialize the Render texture shader object.")
                Return False

            End If

            Return (True)
        End Function

        Function InitializeReflectionShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            m_ReflectionShader = New ReflectionShader()

            result = m_ReflectionShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the reflection shader object.")
                Return (False)
            End If
            Return (True)
        End Function

        Function InitializeDepthShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            DepthShader = New DepthsShaderClass()

            result = DepthShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the depth shader object.")
                Return (False)
            End If

            Return (True)

        End Function

        Function InitializeShadowShader(ByVal windowHandle As IntPtr) As Boolean
            Dim result As Boolean

            ShadowShader = New ShadowShaderClass()

            result = ShadowShader.Initialize(D3D.Device, windowHandle)

            If result = False Then
                MessageBox.Show("Could not initialize the shadow shader object.")
                Return (False)
            End If

            Return (True)

        End Function

        ''' <summary>
        ''' Rebuilds the whole Direct3D state. The old device is shut down before a new DX11 wrapper
        ''' is created. Then every drawable collection is emptied and the light shader, spot light
        ''' shader, texture shader, render texture, floor model and reflection shader are recreated
        ''' on the new device. Any exception is reported and turns into False. An early False return
        ''' leaves whatever was already rebuilt in place.
        ''' </summary>
        Function Initialize(ByVal configuration As SystemConfiguration, ByVal windowHandle As IntPtr, ByRef inString() As _
            String, ByVal Antialiasing As Boolean, ByVal Multisampling As Boolean) As Boolean

            Try
                ShutdownOldDevice()
                D3D = New DX11(Me)
                Dim result As Boolean

                ' Initialize the Direct3D object.
                result = D3D.Initialize(configuration, windowHandle, inString, Antialiasing, Multisampling)
                ' A failure inside D3D.Initialize returns False without a message of its own.
                If result = False Then
                    Return (False)

                End If

                ' The camera starts at z = -10 looking toward +Z, the same direction the hit-test
                ' rays use.
                Camera = New Camera()

                Camera.SetPosition(0.0F, 0.0F, -10.0F)
                Camera.SetFocus(0.0F, 0.0F, 1.0F)

                ' Create the model object.
                Dim NewModel = New Model()
                ' The cube model is added and loaded on the new device, then shut down and removed
                ' by the loop below along with older models. m_Models is therefore empty on
                ' success.
                m_Models.Add(NewModel)
                ' Initialize the model object.
                result = NewModel.Initialize(D3D.Device, "Cube.txt", "seafloor.dds")
                If result = False Then
                    MessageBox.Show("Could not initialize the model object.")
                    Return (False)
                End If
                ' Every buffer object is shut down before its list is cleared, so no list keeps
                ' objects from the previous device. The normal-area and frame-normal-area lists
                ' and their name/flag lists are not touched here.
                For Each ExistingModel In m_Models
                    ExistingModel.Shutdown()
                Next
                m_Models.Clear()

                For Each ExistingLines In m_Lines
                    ExistingLines.Shutdown()
                Next
                m_Lines.Clear()
                For Each ExistingLines In m_FrameLines
                    ExistingLines.Shutdown()
                Next
                m_FrameLines.Clear()
                For Each ExistingLines In m_BoundingBoxLines
                    ExistingLines.Shutdown()
                Next
                m_BoundingBoxLines.Clear()

                For Each ExistingLines In m_TempLines
                    ExistingLines.Shutdown()
                Next
                m_TempLines.Clear()

                For Each ExistingLines In m_WorkingPlaneLines
                    ExistingLines.Shutdown()
                Next
                m_WorkingPlaneLines.Clear()

                For Each ExistingLines In m_LegendLines
                    ExistingLines.Shutdown()
                Next
                m_LegendLines.Clear()

                For Each ExistingLines In m_GridLines
                    ExistingLines.Shutdown()
                Next
                m_GridLines.Clear()

                For Each ExistingPoints In m_Points
                    ExistingPoints.Shutdown()
                Next
                m_Points.Clear()

                For Each Area In m_UnShaddedAreas
                    Area.Shutdown()
                Next
                m_UnShaddedAreas.Clear()

                For Each Area In m_UnShaddedFrameAreas
                    Area.Shutdown()
                Next
                m_UnShaddedFrameAreas.Clear()

                For Each Area In m_UnShaddedLegendAreas
                    Area.Shutdown()
                Next
                m_UnShaddedLegendAreas.Clear()


                ' The color shaders are only constructed here. They are initialized by
                ' InitializeColorShader and its sibling methods, which create new instances again.
                ColorShader = New ColorShader()
                ColorShaderW = New ColorShaderW()
                ColorNormalShader = New ColorNormalShader()
                ColorNormal2Shader = New ColorNormal2Shader()

                ' Existing shaders are shut down before being replaced so their resources on the
                ' old device are released; a Nothing field is simply created.
                If LightShader Is Nothing Then
                    LightShader = New LightShader()
                Else
                    LightShader.Shuddown()
                    LightShader = New LightShader()
                End If
                result = LightShader.Initialize(D3D.Device, windowHandle)

                If result = False Then
                    MessageBox.Show("Could not initialize the light shader object.")
                    Return (False)
                End If
                If SpotLightShader Is Nothing Then
                    SpotLightShader = New SpotLightShader()
                Else
                    SpotLightShader.Shuddown()
                    SpotLightShader = New SpotLightShader()
                End If
                result = SpotLightShader.Initialize(D3D.Device, windowHandle)

                If result = False Then
                    MessageBox.Show("Could not initialize the spot light shader object.")
                    Return (False)
                End If

                ' An existing Light object is reused and only its values are overwritten, so
                ' references held elsewhere stay valid.
                If Light Is Nothing Then Light = New Light()

                ' Initialize the light object.

                Light.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
                Light.SetDiffuseColor(1.0F, 1.0F, 1.0F, 1.0F)
                Light.SetDirection(0.0F, 0.0F, 1.0F)
                Light.SetSpecularColor(1.0F, 1.0F, 1.0F, 1.0F)
                Light.SetSpecularPower(32.0F)

                ' The spot light gets halved diffuse and specular values, plus the same cutoff and
                ' exponent as InitializeSpotLight.
                If SpotLight Is Nothing Then SpotLight = New Light()

                ' Initialize the light object.

                SpotLight.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
                SpotLight.SetDiffuseColor(0.5F, 0.5F, 0.5F, 0.5F)
                SpotLight.SetDirection(0.0F, 0.0F, 1.0F)
                SpotLight.SetSpecularColor(0.5F, 0.5F, 0.5F, 0.5F)
                SpotLight.SetSpecularPower(32.0F)
                SpotLight.SetCutoff(10.0F)
                SpotLight.setExponent(10.0F)
                If TextureShader Is Nothing Then
                    TextureShader = New TextureShader()
                Else
                    TextureShader.Shuddown()
                    TextureShader = New TextureShader()
                End If
                result = TextureShader.Initialize(D3D.Device, windowHandle)

                If result = False Then
                    MsgBox("Could not initialize the texture shader object.")
                    Return (False)
                End If

                If RenderTexture Is Nothing Then

                    RenderTexture = New RenderTexture()

                Else
                    RenderTexture.Shutdown()
                    RenderTexture = New RenderTexture()

                End If

                ' The render texture takes its size from the configuration, so it matches the new
                ' back buffer dimensions.
                result = RenderTexture.Initialize(D3D.Device, configuration.Width, configuration.Height)

                If result = False Then
                    MsgBox("Could not initialize the Render texture shader object.")
                    Return (False)
                End If
                If FloorModel Is Nothing Then
                    FloorModel = New Model()
                Else
                    FloorModel.Shutdown()
                    FloorModel = New Model()
                End If
                ' Initialize the floor model object.
                result = FloorModel.Initialize(D3D.Device, "floor.txt", "blue01.dds")
                If result = False Then
                    MessageBox.Show("Could not initialize the floor model object.")
                    Return (False)
                End If
                If m_ReflectionShader Is Nothing Then
                    m_ReflectionShader = New ReflectionShader()
                Else
                    m_ReflectionShader.Shuddown()
                    m_ReflectionShader = New ReflectionShader()
                End If

                ' Initialize the reflection shader object.
                result = m_ReflectionShader.Initialize(D3D.Device, windowHandle)

                If result = False Then
                    MessageBox.Show("Could not initialize the reflection shader object.")
                    Return (False)
                End If
                DoNotShowTexture = False


                ' Text data from the previous session is cleared, which empties what
                ' PerformHitTestForDXText iterates over.
                ClearDXTextData()
                ClearDXTempTextData()


                ' A collection is forced after the many Shutdown calls, before success is
                ' reported.
                GC.Collect()

                Return (True)

            Catch ex As Exception
                ' The message includes the exception text, stack trace and source, and the method
                ' then returns False instead of rethrowing.
                MessageBox.Show("Could not initialize Direct3D" & Chr(10) & "Error is '" & ex.Message & "'!" & Chr(13) & Chr(10) &
                                ex.StackTrace & Chr(13) & Chr(10) & ex.Source)

                Return (False)
            End Try
        End Function

    End Class
End Namespace
