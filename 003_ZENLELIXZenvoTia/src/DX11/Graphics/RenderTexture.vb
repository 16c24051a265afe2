Imports SharpDX.Direct3D11

Namespace DX11.Graphics
    ''' <summary>
    ''' An off-screen colour target of the given size that can also be read as a texture (the
    ''' reflection pass draws into it).
    ''' </summary>
    Public Class RenderTexture
        Implements IDisposable

        ''' <summary>
        ''' One texture is seen two ways: as a draw target through m_RenderTargetView and as a
        ''' shader input through ShaderResourceView.
        ''' </summary>
        Private m_Texture As Texture2D
        Private m_RenderTargetView As RenderTargetView
        Public Property ShaderResourceView As ShaderResourceView

        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal textureWidth As Integer, ByVal textureHeight As Integer) As Boolean
            Try
                ' Four 32-bit floats per pixel make 16 bytes, so 800 by 600 takes 7,680,000 bytes.
                ' There is one mip level and no multisampling. Any exception during creation
                ' returns False.
                Dim desc As New Texture2DDescription With {
                    .Width = textureWidth, .Height = textureHeight, .MipLevels = 1, .ArraySize = 1,
                    .Format = SharpDX.DXGI.Format.R32G32B32A32_Float, .SampleDescription = New SharpDX.DXGI.SampleDescription(1, 0),
                    .Usage = ResourceUsage.Default, .BindFlags = BindFlags.RenderTarget Or BindFlags.ShaderResource,
                    .CpuAccessFlags = CpuAccessFlags.None, .OptionFlags = ResourceOptionFlags.None}
                m_Texture = New Texture2D(device, desc)
                m_RenderTargetView = New RenderTargetView(device, m_Texture)
                ShaderResourceView = New ShaderResourceView(device, m_Texture)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub SetRenderTarget(ByVal deviceContext As DeviceContext, ByVal depthStencilView As DepthStencilView)
            ' Direct3D 11 will not keep one texture bound as both target and shader input, so
            ' another target has to be set before ShaderResourceView is sampled.
            deviceContext.OutputMerger.SetTargets(depthStencilView, m_RenderTargetView)
        End Sub

        Public Sub ClearRendertarget(ByVal deviceContext As DeviceContext, ByVal depthStencilView As DepthStencilView, ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
            deviceContext.ClearRenderTargetView(m_RenderTargetView, New SharpDX.Color4(red, green, blue, alpha))
            ' Depth resets to 1.0, the far end of the range. Stencil keeps its values because only
            ' the Depth flag is given.
            deviceContext.ClearDepthStencilView(depthStencilView, DepthStencilClearFlags.Depth, 1.0F, 0)
        End Sub

        ''' <summary>
        ''' Both views are released before the texture they wrap, and each field is cleared, so
        ''' repeated calls release nothing twice.
        ''' </summary>
        Public Sub Shutdown()
            If ShaderResourceView IsNot Nothing Then
                ShaderResourceView.Dispose()
                ShaderResourceView = Nothing
            End If
            If m_RenderTargetView IsNot Nothing Then
                m_RenderTargetView.Dispose()
                m_RenderTargetView = Nothing
            End If
            If m_Texture IsNot Nothing Then
                m_Texture.Dispose()
                m_Texture = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Shutdown()
        End Sub
    End Class
End Namespace
