Imports SharpDX
Imports SharpDX.Direct3D11
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI

Namespace DX11.Graphics
    ''' <summary>
    ''' Unlit textured geometry in the LightShader.Vertex layout: matrices in vertex-shader slot 0,
    ''' texture and sampler in pixel-shader slot 0.
    ''' </summary>
    Public Class TextureShader
        Implements ICloneable
        Implements IDisposable

        ''' <summary>
        ''' Same lifecycle as the LightShader fields, but with only a matrix buffer, since this
        ''' shader takes no light or camera data.
        ''' </summary>
        Private m_VertexShader As VertexShader
        Private m_PixelShader As PixelShader
        Private m_Layout As InputLayout
        Private m_SamplerState As SamplerState
        Private m_MatrixBuffer As Buffer

        ''' <summary>
        ''' HLSL sources with entry points TextureVertexShader and TexturePixelShader.
        ''' </summary>
        Protected Overridable Function VertexShaderSource() As String
            Return My.Resources.Texturevs
        End Function

        Protected Overridable Function PixelShaderSource() As String
            Return My.Resources.Textureps
        End Function

        ''' <summary>
        ''' On any exception this shows the message and returns False. Objects created so far stay
        ''' in their fields for Shuddown to release.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
            Try
                Using vsCode = ShaderBytecode.Compile(VertexShaderSource(), "TextureVertexShader", "vs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
                    Using psCode = ShaderBytecode.Compile(PixelShaderSource(), "TexturePixelShader", "ps_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
                        m_VertexShader = New VertexShader(device, vsCode)
                        m_PixelShader = New PixelShader(device, psCode)
                        ' Only position and texture coordinate are read: offset 28 skips the
                        ' colour and the normal at 36 is ignored. The 48-byte stride set by Model
                        ' still steps over whole vertices.
                        Dim inputElements = New InputElement() {
                            New InputElement("POSITION", 0, Format.R32G32B32_Float, 0, 0, InputClassification.PerVertexData, 0),
                            New InputElement("TEXCOORD", 0, Format.R32G32_Float, 28, 0, InputClassification.PerVertexData, 0)}
                        ' Validated against the vertex shader's input signature, so it is built
                        ' inside the Using that keeps vsCode alive.
                        m_Layout = New InputLayout(device, ShaderSignature.GetInputSignature(vsCode), inputElements)
                    End Using
                End Using
                ' Same linear, wrapping sampler as LightShader, so coordinates outside 0 to 1
                ' repeat the texture.
                m_SamplerState = New SamplerState(device, New SamplerStateDescription With {
                    .Filter = Filter.MinMagMipLinear, .AddressU = TextureAddressMode.Wrap, .AddressV = TextureAddressMode.Wrap,
                    .AddressW = TextureAddressMode.Wrap, .MaximumAnisotropy = 1, .ComparisonFunction = Comparison.Always,
                    .MaximumLod = Single.MaxValue})
                ' Reuses the dynamic constant-buffer helper and the 192-byte matrix structure from
                ' LightShader, so both shaders upload matrices in the same form.
                m_MatrixBuffer = LightShader.NewConstantBuffer(device, SharpDX.Utilities.SizeOf(Of LightShader.MatrixBuffer)())
                Return True
            Catch ex As Exception
                MessageBox.Show("Error initializing shader. Error is " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The ByVal matrices are copies, so transposing them for the default column-major reading
        ''' in HLSL leaves the caller's values unchanged.
        ''' </summary>
        Public Function Render(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal texture As ShaderResourceView) As Boolean
            Try
                worldMatrix.Transpose()
                viewMatrix.Transpose()
                projectionMatrix.Transpose()
                LightShader.WriteBuffer(deviceContext, m_MatrixBuffer, New LightShader.MatrixBuffer With {.world = worldMatrix, .view = viewMatrix, .projection = projectionMatrix})
                ' A failure while uploading or binding returns False before anything is drawn.
                deviceContext.VertexShader.SetConstantBuffer(0, m_MatrixBuffer)
                deviceContext.PixelShader.SetShaderResource(0, texture)
            Catch ex As Exception
                Return False
            End Try
            ' The layout, shaders and sampler are set on every call because LightShader binds its
            ' own to the same device context.
            deviceContext.InputAssembler.InputLayout = m_Layout
            deviceContext.VertexShader.Set(m_VertexShader)
            deviceContext.GeometryShader.Set(Nothing)
            deviceContext.PixelShader.Set(m_PixelShader)
            deviceContext.PixelShader.SetSampler(0, m_SamplerState)
            ' Relies on Model.Render having already bound the vertex and index buffers and the
            ' triangle-list topology.
            deviceContext.DrawIndexed(indexCount, 0, 0)
            Return True
        End Function

        Public Sub Shuddown()
            ' Disposes only objects that are not Nothing and then clears them, so a repeat call
            ' disposes nothing.
            For Each item As IDisposable In New IDisposable() {m_MatrixBuffer, m_SamplerState, m_Layout, m_PixelShader, m_VertexShader}
                If item IsNot Nothing Then item.Dispose()
            Next
            m_MatrixBuffer = Nothing : m_SamplerState = Nothing : m_Layout = Nothing : m_PixelShader = Nothing : m_VertexShader = Nothing
        End Sub

        ''' <summary>
        ''' Shallow copy sharing the same GPU objects, so Shuddown on either one releases them for
        ''' both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Shuddown()
        End Sub
    End Class
End Namespace
