Imports System.IO
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
    ''' <summary>
    ''' The texture shader's buffers and layout with the reflection HLSL (reflection.vs /
    ''' reflection.ps under ShadersFilePath): the floor texture blended with the render texture
    ''' (pixel-shader slot 1) at the projected position.
    ''' </summary>
    Public Class ReflectionShader
        Inherits TextureShader

        Protected Overrides Function VertexShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "reflection.vs")
        End Function

        Protected Overrides Function PixelShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "reflection.ps")
        End Function
    End Class
End Namespace
