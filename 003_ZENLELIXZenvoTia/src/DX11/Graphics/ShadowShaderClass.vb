Imports System.IO
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
    ''' <summary>
    ''' The texture shader's buffers and layout with the shadow HLSL (shadow.vs / shadow.ps under
    ''' ShadersFilePath): the texture darkened where the depth map (pixel-shader slot 1) is nearer.
    ''' </summary>
    Public Class ShadowShaderClass
        Inherits TextureShader

        Protected Overrides Function VertexShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "shadow.vs")
        End Function

        Protected Overrides Function PixelShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "shadow.ps")
        End Function
    End Class
End Namespace
