Imports System.Runtime.InteropServices
Imports SharpDX
Imports SharpDX.Direct3D11
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI

Namespace DX11.Graphics
    ''' <summary>
    ''' Textured geometry lit by one directional light with ambient, diffuse and specular parts.
    ''' Matrices go to vertex-shader slot 0 and the camera to slot 1; the light goes to pixel-shader
    ''' slot 0 and the texture and its sampler to slot 0. Initialize must succeed before Render.
    ''' </summary>
    Public Class LightShader
        Implements ICloneable
        Implements IDisposable

        ''' <summary>
        ''' 48 bytes: position at 0, colour at 12, texture coordinate at 28, normal at 36. Points and
        ''' Model fill their vertex buffers with it.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure Vertex
            ''' <summary>
            ''' Sequential layout puts the fields back to back with no gaps: 12 + 16 + 8 + 12 bytes.
            ''' The input-layout offsets 28 and 36 hold only while the field order and types stay
            ''' exactly as they are.
            ''' </summary>
            Public position As Vector3
            Public color As Vector4
            Public texture As Vector2
            Public normal As Vector3
        End Structure

        ''' <summary>
        ''' Three 4x4 single-precision matrices of 64 bytes each make 192 bytes, a multiple of 16 as
        ''' constant buffers require. Render uploads world, view and projection in this order into
        ''' vertex-shader slot 0.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure MatrixBuffer
            Public world As Matrix
            Public view As Matrix
            Public projection As Matrix
        End Structure

        ''' <summary>
        ''' 16 bytes: the camera position padded to a full register.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure CameraBuffer
            Public cameraPosition As Vector3
            ''' <summary>
            ''' Fills the 12-byte Vector3 out to 16 bytes. Render never sets it, so it stays zero.
            ''' </summary>
            Public padding As Single
        End Structure

        ''' <summary>
        ''' 64 bytes, in the order of the pixel shader's LightBuffer.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure LightBuffer
            Public ambientColor As Vector4
            Public diffuseColor As Vector4
            ''' <summary>
            ''' lightDirection (12 bytes) and specularPower (4) share one 16-byte register, so the
            ''' sizes run 16 + 16 + 16 + 16 = 64. Moving specularPower elsewhere would shift
            ''' specularColor off its register.
            ''' </summary>
            Public lightDirection As Vector3
            Public specularPower As Single
            Public specularColor As Vector4
        End Structure

        ''' <summary>
        ''' Each field is set by Initialize and released by Shuddown. A field stays Nothing until
        ''' Initialize gets that far, and Shuddown skips those still Nothing.
        ''' </summary>
        Private m_VertexShader As VertexShader
        Private m_PixelShader As PixelShader
        Private m_Layout As InputLayout
        Private m_SamplerState As SamplerState
        Private m_MatrixBuffer As Buffer
        Private m_CameraBuffer As Buffer
        Private m_LightBuffer As Buffer

        ''' <summary>
        ''' HLSL sources with entry points LightVertexShader and LightPixelShader.
        ''' </summary>
        Protected Overridable Function VertexShaderSource() As String
            Return My.Resources.Lightvs
        End Function

        Protected Overridable Function PixelShaderSource() As String
            Return My.Resources.Lightps
        End Function

        ''' <summary>
        ''' Compiles both shaders, then builds the input layout, the sampler and the three constant
        ''' buffers. On any exception it shows a message box and returns False, leaving objects
        ''' already created in their fields for Shuddown to release.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
            Try
                Using vsCode = ShaderBytecode.Compile(VertexShaderSource(), "LightVertexShader", "vs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
                    Using psCode = ShaderBytecode.Compile(PixelShaderSource(), "LightPixelShader", "ps_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
                        m_VertexShader = New VertexShader(device, vsCode)
                        m_PixelShader = New PixelShader(device, psCode)
                        ' Only position, texture coordinate and normal reach the shader: offset 28
                        ' jumps over the 16-byte colour at 12, so Vertex colour is never read.
                        ' Every element reads input slot 0, the single buffer Model binds.
                        Dim inputElements = New InputElement() {
                            New InputElement("POSITION", 0, Format.R32G32B32_Float, 0, 0, InputClassification.PerVertexData, 0),
                            New InputElement("TEXCOORD", 0, Format.R32G32_Float, 28, 0, InputClassification.PerVertexData, 0),
                            New InputElement("NORMAL", 0, Format.R32G32B32_Float, 36, 0, InputClassification.PerVertexData, 0)}
                        ' The layout is checked against the compiled vertex shader's input
                        ' signature, so it has to be built while vsCode is still alive inside the
                        ' Using.
                        m_Layout = New InputLayout(device, ShaderSignature.GetInputSignature(vsCode), inputElements)
                    End Using
                End Using
                ' Linear filtering at every mip level, and Wrap repeats coordinates outside 0 to
                ' 1, so u = 1.25 samples the same texel as 0.25. MaximumLod of Single.MaxValue
                ' leaves every mip level usable.
                m_SamplerState = New SamplerState(device, New SamplerStateDescription With {
                    .Filter = Filter.MinMagMipLinear, .AddressU = TextureAddressMode.Wrap, .AddressV = TextureAddressMode.Wrap,
                    .AddressW = TextureAddressMode.Wrap, .MaximumAnisotropy = 1, .ComparisonFunction = Comparison.Always,
                    .MaximumLod = Single.MaxValue})
                ' Sizes come out as 192, 16 and 64 bytes, all multiples of 16. The buffers are
                ' dynamic so Render can refill them on every call.
                m_MatrixBuffer = NewConstantBuffer(device, SharpDX.Utilities.SizeOf(Of MatrixBuffer)())
                m_CameraBuffer = NewConstantBuffer(device, SharpDX.Utilities.SizeOf(Of CameraBuffer)())
                m_LightBuffer = NewConstantBuffer(device, SharpDX.Utilities.SizeOf(Of LightBuffer)())
                Return True
            Catch ex As Exception
                MessageBox.Show("Error initializing shader. Error is " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Shared with TextureShader. Dynamic usage with CPU write access is the combination that
        ''' the WriteDiscard mapping in WriteBuffer needs.
        ''' </summary>
        Friend Shared Function NewConstantBuffer(ByVal device As SharpDX.Direct3D11.Device, ByVal size As Integer) As Buffer
            Return New Buffer(device, New BufferDescription With {
                .Usage = ResourceUsage.Dynamic, .SizeInBytes = size, .BindFlags = BindFlags.ConstantBuffer,
                .CpuAccessFlags = CpuAccessFlags.Write, .OptionFlags = ResourceOptionFlags.None, .StructureByteStride = 0})
        End Function

        ''' <summary>
        ''' WriteDiscard hands back fresh memory with the old contents gone, so the whole structure
        ''' is written from offset 0 each time; partial updates are not possible this way.
        ''' </summary>
        Friend Shared Sub WriteBuffer(Of T As Structure)(ByVal deviceContext As DeviceContext, ByVal buffer As Buffer, ByVal value As T)
            Dim stream As DataStream = Nothing
            deviceContext.MapSubresource(buffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, stream)
            stream.Write(value)
            deviceContext.UnmapSubresource(buffer, 0)
        End Sub

        ''' <summary>
        ''' The matrices arrive ByVal as structures, so the transposes below change local copies
        ''' only and the caller's matrices stay untouched.
        ''' </summary>
        Public Function Render(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix,
                               ByVal texture As ShaderResourceView, ByVal lightDirection As Vector3, ByVal ambientColor As Vector4, ByVal diffuseColor As Vector4,
                               ByVal cameraPosition As Vector3, ByVal specularColor As Vector4, ByVal specularPower As Single) As Boolean
            Try
                ' SharpDX matrices are row-major, while HLSL reads constant-buffer matrices
                ' column-major by default, so each one is transposed before upload.
                worldMatrix.Transpose()
                viewMatrix.Transpose()
                projectionMatrix.Transpose()
                WriteBuffer(deviceContext, m_MatrixBuffer, New MatrixBuffer With {.world = worldMatrix, .view = viewMatrix, .projection = projectionMatrix})
                WriteBuffer(deviceContext, m_CameraBuffer, New CameraBuffer With {.cameraPosition = cameraPosition})
                WriteBuffer(deviceContext, m_LightBuffer, New LightBuffer With {.ambientColor = ambientColor, .diffuseColor = diffuseColor,
                            .lightDirection = lightDirection, .specularPower = specularPower, .specularColor = specularColor})
                ' If any write or binding in this Try throws, Render returns False before the
                ' layout, shaders or draw are set. Exceptions from the steps after the Try are not
                ' caught here.
                deviceContext.VertexShader.SetConstantBuffer(0, m_MatrixBuffer)
                deviceContext.VertexShader.SetConstantBuffer(1, m_CameraBuffer)
                deviceContext.PixelShader.SetConstantBuffer(0, m_LightBuffer)
                deviceContext.PixelShader.SetShaderResource(0, texture)
            Catch ex As Exception
                Return False
            End Try
            ' The layout, shaders and sampler are set on every call because TextureShader and its
            ' subclasses bind their own to the same device context.
            deviceContext.InputAssembler.InputLayout = m_Layout
            deviceContext.VertexShader.Set(m_VertexShader)
            ' Clearing the geometry-shader stage keeps one left bound by another pass from running
            ' on this draw.
            deviceContext.GeometryShader.Set(Nothing)
            deviceContext.PixelShader.Set(m_PixelShader)
            deviceContext.PixelShader.SetSampler(0, m_SamplerState)
            ' Uses the vertex and index buffers and topology bound by Model.Render, which must
            ' come first. With one index per vertex, indexCount equals the vertex count, e.g. 36
            ' for a cube of 12 triangles.
            deviceContext.DrawIndexed(indexCount, 0, 0)
            Return True
        End Function

        Public Sub Shuddown()
            ' Each object is disposed only when not Nothing, and the fields are then cleared. A
            ' second call, or one after a partly failed Initialize, therefore disposes nothing
            ' twice.
            For Each item As IDisposable In New IDisposable() {m_LightBuffer, m_CameraBuffer, m_MatrixBuffer, m_SamplerState, m_Layout, m_PixelShader, m_VertexShader}
                If item IsNot Nothing Then item.Dispose()
            Next
            m_LightBuffer = Nothing : m_CameraBuffer = Nothing : m_MatrixBuffer = Nothing : m_SamplerState = Nothing
            m_Layout = Nothing : m_PixelShader = Nothing : m_VertexShader = Nothing
        End Sub

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy: the clone refers to the same shaders, layout,
        ''' sampler and buffers, so Shuddown or Dispose on either one disposes them for both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Shuddown()
        End Sub
    End Class
End Namespace
