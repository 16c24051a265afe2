' Builds and tears down the Direct3D 11 rendering state of Graphics: the device wrapper, camera,
' lights, shaders, render texture, floor model and the lists of line, point and area geometry.
' Both Initialize overloads first release any device from an earlier call and create a new DX11
' wrapper. They then empty the geometry lists, recreate the shaders against the new device and
' load the floor model. The overloads differ in passing a multisampling flag to the wrapper and in
' how many geometry lists they empty. Shutdown releases the same members and a few more, with the
' device wrapper and font batch last, and leaves the lists Nothing.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports SharpDX
Imports ZENLELIX.ZenvoTia.DX11.System
Imports Microsoft.VisualBasic.CompilerServices

Namespace DX11.Graphics
Partial Public Class Graphics
    Implements ICloneable, IDisposable

#Region "State Variables"
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Shuts down the DX11 wrapper of an earlier Initialize, if there is one, and the font batch
    ''' built on its device; the batch is rebuilt on first use.
    ''' </summary>
    Private Sub ShutdownOldDevice()
        ' On the first call there is no wrapper, and the font batch is left alone as well, because
        ' it is disposed only when a wrapper exists.
        If D3D Is Nothing Then Return
        ' The wrapper is shut down, but the field is not cleared here; both Initialize overloads
        ' overwrite it right after this call.
        D3D.Shutdown()
        ' The font batch is disposed after the device wrapper, which is the same order Shutdown
        ' uses.
        If FontBatch IsNot Nothing Then FontBatch.Dispose()
        FontBatch = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when the device wrapper, the cube model, the light and spot light shaders,
    ''' the floor model and the reflection shader all initialize. Each of those failures returns
    ''' False at once, mostly after a message box, and leaves whatever was already built in place.
    ''' Texture shader and render texture failures are only reported. Any exception is caught and
    ''' also gives False. inString is passed ByRef straight to DX11.Initialize, so whatever that
    ''' call writes into it reaches the caller.
    ''' </summary>
    Public Function Initialize(configuration As SystemConfiguration, windowHandle As IntPtr, ByRef inString() As String) As Boolean
        Try
            ' This must run before D3D is replaced; otherwise the old wrapper's reference would be
            ' overwritten without Shutdown being called on it.
            ShutdownOldDevice()
            ' The new wrapper is constructed with a reference to this Graphics instance.
            D3D = New DX11(Me)
            ' A failure here returns False before the camera or any shader is touched. Members
            ' from an earlier Initialize keep their old objects, even though the old device has
            ' already been shut down.
            If Not D3D.Initialize(configuration, windowHandle, inString) Then
                Return False
            End If

            ' A new camera is made on each call. It is placed 10 units back on the negative Z axis
            ' and aimed at (0,0,1), so it looks along +Z through the origin.
            Camera = New Camera()
            Camera.SetPosition(0, 0, -10.0F)
            Camera.SetFocus(0, 0, 1)


            ' The cube is loaded against the new device. If that succeeds, it is shut down with
            ' every other entry of m_Models in the loop below, so the list ends empty and only the
            ' load result affects the return value.
            Dim temp = New Model
            m_Models.Add(temp)
            If (Not temp.Initialize(D3D.Device, "Cube.txt", "seafloor.dds")) Then
                MessageBox.Show("Could not initialize the model object.")
                Return False
            End If
            For Each i In m_Models
                i.Shutdown()
            Next
            m_Models.Clear()



            ' Each geometry list is emptied the same way: Shutdown on every element, then Clear,
            ' so no element built on an earlier device is drawn with the new one. Each list must
            ' be non-Nothing here.
            For Each i In m_Lines
                i.Shutdown()
            Next
            m_Lines.Clear()
            For Each i In m_FrameLines
                i.Shutdown()
            Next
            m_FrameLines.Clear()

            For Each i In m_BoundingBoxLines
                i.Shutdown()
            Next
            m_BoundingBoxLines.Clear()
            For Each i In m_TempLines
                i.Shutdown()
            Next
            m_TempLines.Clear()

            For Each i In m_LegendLines
                i.Shutdown()
            Next
            m_LegendLines.Clear()
            For Each i In m_GridLines
                i.Shutdown()
            Next
            m_GridLines.Clear()
            For Each i In m_Points
                i.Shutdown()
            Next
            m_Points.Clear()
            For Each i In m_UnShaddedAreas
                i.Shutdown()
            Next
            m_UnShaddedAreas.Clear()
            For Each i In m_UnShaddedFrameAreas
                i.Shutdown()
            Next
            m_UnShaddedFrameAreas.Clear()
            For Each i In m_UnShaddedLegendAreas
                i.Shutdown()
            Next
            m_UnShaddedLegendAreas.Clear()
            ' These four shaders are replaced with new instances and are not given the device
            ' anywhere in this method.
            ColorShader = New ColorShader()
            ColorShaderW = New ColorShaderW()

            ColorNormalShader = New ColorNormalShader()
            ColorNormal2Shader = New ColorNormal2Shader()
            ' An existing shader is shut down before it is replaced, so its earlier resources are
            ' released. The new instance is then initialized against the new device and the window
            ' handle. The same pattern is used for the spot light, texture, reflection and
            ' render-texture objects below.
            If (LightShader Is Nothing) Then
                LightShader = New LightShader()
            Else
                LightShader.Shuddown()
                LightShader = New LightShader()
            End If
            ' A failed light shader aborts initialization with False.
            If (Not LightShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the light shader object.")
                Return False
            End If

            If (SpotLightShader Is Nothing) Then
                SpotLightShader = New SpotLightShader()
            Else
                SpotLightShader.Shuddown()
                SpotLightShader = New SpotLightShader()
            End If
            If (Not SpotLightShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the spot light shader object.")
                Return False
            End If

            ' The Light object is kept across calls, but every setting is rewritten, so changes
            ' made to it after an earlier Initialize do not carry over.
            If (Light Is Nothing) Then
                Light = New Light()
            End If
            ' The main light has a dim grey ambient of 0.15 with full white diffuse and specular.
            ' Its direction (0,0,1) points along +Z, the same way the camera looks.
            Light.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
            Light.SetDiffuseColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetDirection(0.0F, 0.0F, 1.0F)
            Light.SetSpecularColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetSpecularPower(32.0F)
            If (SpotLight Is Nothing) Then
                SpotLight = New Light()
            End If
            SpotLight.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
            ' The spot light uses half-strength diffuse and specular, alpha included, over the
            ' same ambient, direction and specular power as the main light.
            SpotLight.SetDiffuseColor(0.5F, 0.5F, 0.5F, 0.5F)
            SpotLight.SetDirection(0.0F, 0.0F, 1.0F)
            SpotLight.SetSpecularColor(0.5F, 0.5F, 0.5F, 0.5F)
            SpotLight.SetSpecularPower(32.0F)
            ' Cutoff and exponent are set only on the spot light, and both are 10.
            SpotLight.SetCutoff(10.0F)
            SpotLight.setExponent(10.0F)


            If (TextureShader Is Nothing) Then
                TextureShader = New TextureShader()
            Else
                TextureShader.Shuddown()
                TextureShader = New TextureShader()
            End If
            ' Unlike the shaders above, a failed texture shader is reported with MsgBox and
            ' initialization carries on.
            If (Not TextureShader.Initialize(D3D.Device, windowHandle)) Then
                MsgBox("Could not initialize the texture shader object.")
            End If

            If (RenderTexture Is Nothing) Then
                RenderTexture = New RenderTexture()
            Else
                RenderTexture.Shutdown()
                RenderTexture = New RenderTexture()
            End If
            ' The render texture is created with the configured window width and height, and a
            ' failure here is also only reported.
            If (Not RenderTexture.Initialize(D3D.Device, configuration.Width, configuration.Height)) Then
                MsgBox("Could not initialize the Render texture shader object.")
            End If

            ' The floor model follows the same replace-and-reload pattern. Unlike the cube, it
            ' stays loaded after Initialize returns.
            If (FloorModel Is Nothing) Then
                FloorModel = New Model()
            Else
                FloorModel.Shutdown()
                FloorModel = New Model()
            End If

            'initialize the floor model object

            If (Not FloorModel.Initialize(D3D.Device, "floor.txt", "blue01.dds")) Then
                MessageBox.Show("Could not initialize the floor model object.")
                Return False
            End If

            'initialize the reflection shader object

            If (m_ReflectionShader Is Nothing) Then
                ' This pattern works on the m_ReflectionShader field directly.
                m_ReflectionShader = New ReflectionShader()
            Else
                m_ReflectionShader.Shuddown()
                m_ReflectionShader = New ReflectionShader()
            End If

            If (Not m_ReflectionShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the reflection shader object.")
                Return False
            End If
            ' Texture display is turned back on for every fresh device.
            DoNotShowTexture = False

            ClearDXTextData()
            ClearDXTempTextData()

            ' A forced collection runs after many objects were replaced, so the old ones are
            ' reclaimed now rather than later.
            GC.Collect()
            Return True
        Catch ex As Exception
            ' Any exception from a step above lands here. The message shows its text, stack trace
            ' and source, and the method returns False with whatever state had been built so far.
            MessageBox.Show("Could not initialize Direct3D" + vbLf + "Error is '" + ex.Message + "'!" + vbCrLf + ex.StackTrace + vbCrLf + ex.Source)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This overload follows the same sequence as the one above but hands DoMultiSampling to
    ''' DX11.Initialize. It also empties the working-plane lines and the three normal-area lists,
    ''' which the other overload leaves as they are.
    ''' </summary>
    Public Function Initialize(configuration As SystemConfiguration, windowHandle As IntPtr, ByRef inString() As String, DoMultiSampling As Boolean) As Boolean
        Try
            ShutdownOldDevice()
            D3D = New DX11(Me)
            If Not D3D.Initialize(configuration, windowHandle, inString, DoMultiSampling) Then
                Return False
            End If

            Camera = New Camera()
            Camera.SetPosition(0, 0, -10.0F)
            Camera.SetFocus(0, 0, 1)


            Dim temp = New Model
            m_Models.Add(temp)
            ' As in the other overload, a failed cube load returns False, while a successful one
            ' is discarded by the loop below.
            If (Not temp.Initialize(D3D.Device, "Cube.txt", "seafloor.dds")) Then
                MessageBox.Show("Could not initialize the model object.")
                Return False
            End If
            For Each i In m_Models
                i.Shutdown()
            Next
            m_Models.Clear()



            For Each i In m_Lines
                i.Shutdown()
            Next
            m_Lines.Clear()
            For Each i In m_FrameLines
                i.Shutdown()
            Next
            m_FrameLines.Clear()

            For Each i In m_BoundingBoxLines
                i.Shutdown()
            Next
            m_BoundingBoxLines.Clear()
            For Each i In m_TempLines
                i.Shutdown()
            Next
            m_TempLines.Clear()

            ' Working-plane lines are emptied only in this overload.
            For Each i In m_WorkingPlaneLines
                i.Shutdown()
            Next
            m_WorkingPlaneLines.Clear()

            For Each i In m_LegendLines
                i.Shutdown()
            Next
            m_LegendLines.Clear()
            For Each i In m_GridLines
                i.Shutdown()
            Next
            m_GridLines.Clear()
            For Each i In m_Points
                i.Shutdown()
            Next
            m_Points.Clear()
            For Each i In m_UnShaddedAreas
                i.Shutdown()
            Next
            m_UnShaddedAreas.Clear()
            ' m_UnShaddedNormalAreas2, m_UnShaddedNormalAreas and m_UnShaddedFrameNormalAreas are
            ' emptied only by this overload.
            For Each i In m_UnShaddedNormalAreas2
                i.Shutdown()
            Next
            m_UnShaddedNormalAreas2.Clear()
            For Each i In m_UnShaddedNormalAreas
                i.Shutdown()
            Next
            m_UnShaddedNormalAreas.Clear()
            For Each i In m_UnShaddedFrameAreas
                i.Shutdown()
            Next
            m_UnShaddedFrameAreas.Clear()
            For Each i In m_UnShaddedFrameNormalAreas
                i.Shutdown()
            Next
            m_UnShaddedFrameNormalAreas.Clear()
            For Each i In m_UnShaddedLegendAreas
                i.Shutdown()
            Next
            m_UnShaddedLegendAreas.Clear()
            ColorShader = New ColorShader()
            ColorShaderW = New ColorShaderW()

            ColorNormalShader = New ColorNormalShader()
            ColorNormal2Shader = New ColorNormal2Shader()
            If (LightShader Is Nothing) Then
                LightShader = New LightShader()
            Else
                LightShader.Shuddown()
                LightShader = New LightShader()
            End If
            If (Not LightShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the light shader object.")
                Return False
            End If

            If (SpotLightShader Is Nothing) Then
                SpotLightShader = New SpotLightShader()
            Else
                SpotLightShader.Shuddown()
                SpotLightShader = New SpotLightShader()
            End If
            If (Not SpotLightShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the spot light shader object.")
                Return False
            End If

            If (Light Is Nothing) Then
                Light = New Light()
            End If
            Light.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
            Light.SetDiffuseColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetDirection(0.0F, 0.0F, 1.0F)
            Light.SetSpecularColor(1.0F, 1.0F, 1.0F, 1.0F)
            Light.SetSpecularPower(32.0F)
            If (SpotLight Is Nothing) Then
                SpotLight = New Light()
            End If
            SpotLight.SetAmbientColor(0.15F, 0.15F, 0.15F, 1.0F)
            SpotLight.SetDiffuseColor(0.5F, 0.5F, 0.5F, 0.5F)
            SpotLight.SetDirection(0.0F, 0.0F, 1.0F)
            SpotLight.SetSpecularColor(0.5F, 0.5F, 0.5F, 0.5F)
            SpotLight.SetSpecularPower(32.0F)
            SpotLight.SetCutoff(10.0F)
            SpotLight.setExponent(10.0F)


            If (TextureShader Is Nothing) Then
                TextureShader = New TextureShader()
            Else
                TextureShader.Shuddown()
                TextureShader = New TextureShader()
            End If
            ' Here too, texture shader and render texture failures only raise a MsgBox and do not
            ' change the return value.
            If (Not TextureShader.Initialize(D3D.Device, windowHandle)) Then
                MsgBox("Could not initialize the texture shader object.")
            End If

            If (RenderTexture Is Nothing) Then
                RenderTexture = New RenderTexture()
            Else
                RenderTexture.Shutdown()
                RenderTexture = New RenderTexture()
            End If
            If (Not RenderTexture.Initialize(D3D.Device, configuration.Width, configuration.Height)) Then
                MsgBox("Could not initialize the Render texture shader object.")
            End If

            If (FloorModel Is Nothing) Then
                FloorModel = New Model()
            Else
                FloorModel.Shutdown()
                FloorModel = New Model()
            End If

            'initialize the floor model object

            If (Not FloorModel.Initialize(D3D.Device, "floor.txt", "blue01.dds")) Then
                MessageBox.Show("Could not initialize the floor model object.")
                Return False
            End If

            'initialize the reflection shader object

            If (m_ReflectionShader Is Nothing) Then
                m_ReflectionShader = New ReflectionShader()
            Else
                m_ReflectionShader.Shuddown()
                m_ReflectionShader = New ReflectionShader()
            End If

            If (Not m_ReflectionShader.Initialize(D3D.Device, windowHandle)) Then
                MessageBox.Show("Could not initialize the reflection shader object.")
                Return False
            End If
            DoNotShowTexture = False

            ClearDXTextData()
            ClearDXTempTextData()

            GC.Collect()
            Return True
        Catch ex As Exception
            MessageBox.Show("Could not initialize Direct3D" + vbLf + "Error is '" + ex.Message + "'!" + vbCrLf + ex.StackTrace + vbCrLf + ex.Source)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Releases everything Initialize built, plus the depth and shadow shaders and the temp-handle
    ''' and selection lines, which Initialize does not create. Shaders go first, then models and
    ''' geometry, then the camera, with the device wrapper and font batch last, so nothing built on
    ''' the device outlives it. Lists end as Nothing, and a For Each over Nothing throws. Calling
    ''' Initialize or Shutdown again on this instance therefore needs the lists recreated first.
    ''' </summary>
    Public Sub Shutdown()
        If (LightShader IsNot Nothing) Then

            LightShader.Shuddown()
            LightShader = Nothing
            ' Light is dropped only when a light shader exists, and SpotLight likewise only when a
            ' spot light shader exists.
            Light = Nothing
        End If
        If (SpotLightShader IsNot Nothing) Then
            SpotLightShader.Shuddown()
            SpotLightShader = Nothing
            Me.SpotLight = Nothing
        End If

        If (ColorShader IsNot Nothing) Then
            ColorShader.Shuddown()
            ColorShader = Nothing
        End If
        If (ColorShaderW IsNot Nothing) Then
            ColorShaderW.Shuddown()
            ColorShaderW = Nothing
        End If
        If (ColorNormalShader IsNot Nothing) Then
            ColorNormalShader.Shuddown()
            ColorNormalShader = Nothing
        End If
        If (ColorNormal2Shader IsNot Nothing) Then
            ColorNormal2Shader.Shuddown()
            ColorNormal2Shader = Nothing
        End If
        ' This releases through the ReflectionShader member, while Initialize works on the
        ' m_ReflectionShader field.
        If ReflectionShader IsNot Nothing Then
            ReflectionShader.Shuddown()
            ReflectionShader = Nothing
        End If
        If TextureShader IsNot Nothing Then
            TextureShader.Shuddown()
            TextureShader = Nothing
        End If
        If RenderTexture IsNot Nothing Then
            RenderTexture.Shutdown()
            RenderTexture = Nothing
        End If
        ' Depth and shadow shaders are not created in Initialize; they are released here if they
        ' were set somewhere else.
        If DepthShader IsNot Nothing Then
            DepthShader.Shuddown()
            DepthShader = Nothing
        End If
        If ShadowShader IsNot Nothing Then
            ShadowShader.Shuddown()
            ShadowShader = Nothing
        End If

        ' Assigning Nothing to the loop variable does not change the list entry; Clear below is
        ' what empties the list. Entries that are Nothing are skipped.
        For Each i In m_Models
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_Models.Clear()
        ' The list itself is dropped, and the same is done for every geometry list below.
        m_Models = Nothing
        If (FloorModel IsNot Nothing) Then

            FloorModel.Shutdown()
            FloorModel = Nothing
        End If

        For Each i In m_Lines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_Lines.Clear()
        m_Lines = Nothing
        For Each i In m_FrameLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_FrameLines.Clear()
        m_FrameLines = Nothing

        For Each i In m_GridLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_GridLines.Clear()
        m_GridLines = Nothing
        For Each i In m_TempLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_TempLines.Clear()
        m_TempLines = Nothing
        For Each i In m_WorkingPlaneLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_WorkingPlaneLines.Clear()
        m_WorkingPlaneLines = Nothing



        For Each i In m_BoundingBoxLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_BoundingBoxLines.Clear()
        m_BoundingBoxLines = Nothing

        For Each i In m_LegendLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_LegendLines.Clear()
        m_LegendLines = Nothing
        ' Temp-handle and selection lines are released only here; neither Initialize overload
        ' empties them.
        For Each i In m_TempHandleLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_TempHandleLines.Clear()
        m_TempHandleLines = Nothing
        For Each i In m_SelectionLines
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_SelectionLines.Clear()
        m_SelectionLines = Nothing

        For Each i In m_Points
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_Points.Clear()
        m_Points = Nothing

        For Each i In m_UnShaddedAreas
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedAreas.Clear()
        m_UnShaddedAreas = Nothing
        For Each i In m_UnShaddedFrameAreas
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedFrameAreas.Clear()
        m_UnShaddedFrameAreas = Nothing
        For Each i In m_UnShaddedNormalAreas
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedNormalAreas.Clear()
        m_UnShaddedNormalAreas = Nothing
        ' Unlike the geometry lists, the names and selection lists are checked for Nothing before
        ' Clear.
        If ShaddedNormalAreasNames IsNot Nothing Then
            ShaddedNormalAreasNames.Clear()
            ShaddedNormalAreasNames = Nothing
        End If

        If ShaddedNormalAreasSelected IsNot Nothing Then

            ShaddedNormalAreasSelected.Clear()
            ShaddedNormalAreasSelected = Nothing
        End If

        For Each i In m_UnShaddedNormalAreas2
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedNormalAreas2.Clear()
        m_UnShaddedNormalAreas2 = Nothing
        For Each i In m_UnShaddedFrameNormalAreas
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedFrameNormalAreas.Clear()
        m_UnShaddedFrameNormalAreas = Nothing
        For Each i In m_UnShaddedLegendAreas
            If i IsNot Nothing Then
                i.Shutdown()
                i = Nothing
            End If
        Next
        m_UnShaddedLegendAreas.Clear()
        m_UnShaddedLegendAreas = Nothing
        ' The camera is dropped without a shutdown call, unlike the shaders and geometry.
        If (Camera IsNot Nothing) Then
            Camera = Nothing
        End If

        ' The device wrapper is shut down after all shaders, models and geometry that were created
        ' on its device.
        If (D3D IsNot Nothing) Then
            D3D.Shutdown()
            D3D = Nothing
        End If

        ' The font batch is disposed after the device wrapper, matching ShutdownOldDevice.
        If FontBatch IsNot Nothing Then
            FontBatch.Dispose()
            FontBatch = Nothing
        End If
        ' A forced collection runs so the objects released above are reclaimed at once.
        GC.Collect()

    End Sub
#End Region
End Class
End Namespace
