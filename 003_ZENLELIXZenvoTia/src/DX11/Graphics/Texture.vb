Imports SharpDX.Direct3D11
Imports System.IO
Imports System.Drawing


Namespace DX11.Graphics
    ''' <summary>
    ''' Holds one shader resource view made from a file or a bitmap. Dispose also disposes the held
    ''' bitmap, so a bitmap given to Initialize or SetCurrentBMP becomes owned here.
    ''' </summary>
    Public Class Texture
        Implements IDisposable

        Private m_TextureResource As ShaderResourceView
        Private m_CurrentBMP As Bitmap

        Public Property TextureResource() As ShaderResourceView
            Get
                Return m_TextureResource
            End Get
            Private Set(value As ShaderResourceView)
                m_TextureResource = value
            End Set
        End Property

        Public Property CurrentBMP() As Bitmap
            Get
                Return m_CurrentBMP
            End Get
            Private Set(value As Bitmap)
                m_CurrentBMP = value
            End Set
        End Property

        Public Sub SetCurrentBMP(inbmp As Bitmap)

            m_CurrentBMP = inbmp

        End Sub

        Public Function InitializeWithBMP(device As Device, inBMP As Bitmap) As Boolean
            Try

                '3.Create texture resource
                Dim imgage As Byte() = Nothing
                Dim tmpstream As New MemoryStream
                ' Encoded as BMP file bytes because FromMemory decodes an image file, not raw
                ' pixels. CurrentBMP is left unchanged.
                inBMP.Save(tmpstream, Global.System.Drawing.Imaging.ImageFormat.Bmp)
                imgage = tmpstream.ToArray

                TextureResource = ShaderResourceView.FromMemory(device, imgage)

                Return True

            Catch ex As Exception
                ' Any failure, including a null bitmap, is reported only as False.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Source order: the given bitmap, else the file, else the built-in concrete texture.
        ''' Loading from the file leaves CurrentBMP unchanged.
        ''' </summary>
        Public Function Initialize(device As Device, filename As String, inBMP As Bitmap) As Boolean
            Try
                'If Bmp nothing, try to load direct from file
                If inBMP Is Nothing Then
                    'Check for existance, don't want these things going off into infinity or crashing
                    If FileIO.FileSystem.FileExists(filename) Then

                        TextureResource = ShaderResourceView.FromFile(device, filename)

                        Return True
                    End If

                    'Failed that, try Concrete default texture if not
                    CurrentBMP = My.Resources.conc

                Else
                    'Set Bitmap as passed in
                    CurrentBMP = inBMP
                End If

                '3.Create texture resource
                Dim imgage As Byte() = Nothing
                Dim tmpstream As New MemoryStream
                CurrentBMP.Save(tmpstream, Global.System.Drawing.Imaging.ImageFormat.Bmp)
                imgage = tmpstream.ToArray

                TextureResource = ShaderResourceView.FromMemory(device, imgage)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        Public Sub Shutdown()
            'Release the shader resource texture
            If Not (TextureResource Is Nothing) Then
                ' The view is nulled after release so a later Dispose does not dispose it again;
                ' the bitmap is kept.
                TextureResource.Dispose()
                TextureResource = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Standard Dispose function with some concrete disposables
        ''' </summary>
        Public Shadows Sub Dispose() Implements IDisposable.Dispose
            If m_TextureResource IsNot Nothing Then m_TextureResource.Dispose()
            If m_CurrentBMP IsNot Nothing Then m_CurrentBMP.Dispose()
        End Sub
    End Class
End Namespace
