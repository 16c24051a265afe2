Imports System.IO
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
    ''' <summary>
    ''' The light shader's buffers and layout with the spot-light HLSL (spotlight.vs / spotlight.ps
    ''' under ShadersFilePath): the light comes from the camera and falls off away from the view axis.
    ''' </summary>
    Public Class SpotLightShader
        Inherits LightShader

        Protected Overrides Function VertexShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "spotlight.vs")
        End Function

        Protected Overrides Function PixelShaderSource() As String
            Return File.ReadAllText(SystemConfiguration.ShadersFilePath & "spotlight.ps")
        End Function
    End Class
End Namespace
