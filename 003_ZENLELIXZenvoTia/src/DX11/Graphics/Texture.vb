' Turns an image into a Direct3D 11 shader resource view. It keeps that view and, on the bitmap
' paths, the source bitmap. Every load path ends in the raw-pixel CreateView, which builds a
' single-mip immutable B8G8R8A8 texture from a pixel pointer and a row pitch; the file and bitmap
' overloads only work out that pointer and pitch. Initialize uses the passed bitmap first, then
' the file, then the embedded conc bitmap. Shutdown releases only the view, while Dispose releases
' both the view and the stored bitmap.
Imports SharpDX.Direct3D11
Imports System.IO
Imports System.Drawing


Namespace DX11.Graphics
    Public Class Texture
        Implements IDisposable

        ''' <summary>
        ''' View built by the last successful load; Nothing before any load and again after
        ''' Shutdown.
        ''' </summary>
        Private m_TextureResource As ShaderResourceView
        ''' <summary>
        ''' Bitmap set by Initialize or SetCurrentBMP; loading straight from a file leaves it as it
        ''' was.
        ''' </summary>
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

        ''' <summary>
        ''' Only swaps the stored bitmap; TextureResource keeps showing the earlier image until
        ''' another load builds a new view.
        ''' </summary>
        Public Sub SetCurrentBMP(inbmp As Bitmap)

            m_CurrentBMP = inbmp

        End Sub

        ''' <summary>
        ''' Any exception while building the view becomes False, and TextureResource then keeps its
        ''' previous value because the assignment never runs.
        ''' </summary>
        Public Function InitializeWithBMP(device As Device, inBMP As Bitmap) As Boolean
            Try

                '3.Create texture resource
                ' CurrentBMP is left unchanged.
                TextureResource = CreateView(device, inBMP)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' A non-Nothing inBMP wins and filename is ignored. With no bitmap, an existing file is
        ''' loaded directly and CurrentBMP is untouched. With neither, the embedded conc bitmap
        ''' becomes CurrentBMP. Exceptions such as an unreadable image return False.
        ''' </summary>
        Public Function Initialize(device As Device, filename As String, inBMP As Bitmap) As Boolean
            Try
                'If Bmp nothing, try to load direct from file
                If inBMP Is Nothing Then
                    'Check for existance, don't want these things going off into infinity or crashing
                    If FileIO.FileSystem.FileExists(filename) Then

                        ' Returning here skips the fallback bitmap, so a file load never sets
                        ' CurrentBMP.
                        TextureResource = CreateView(device, filename)

                        Return True
                    End If

                    'Failed that, try Concrete default texture if not
                    CurrentBMP = My.Resources.conc

                Else
                    'Set Bitmap as passed in
                    CurrentBMP = inBMP
                End If

                '3.Create texture resource
                TextureResource = CreateView(device, CurrentBMP)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Clearing the reference lets a later Dispose skip the already released view; CurrentBMP
        ''' stays alive.
        ''' </summary>
        Public Sub Shutdown()
            'Release the shader resource texture
            If Not (TextureResource Is Nothing) Then
                TextureResource.Dispose()
                TextureResource = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Standard Dispose function with some concrete disposables
        ''' </summary>
        Public Shadows Sub Dispose() Implements IDisposable.Dispose
            If m_TextureResource IsNot Nothing Then m_TextureResource.Dispose()
            ' This also disposes a bitmap the caller handed in, so the caller must not use that
            ' bitmap afterwards.
            If m_CurrentBMP IsNot Nothing Then m_CurrentBMP.Dispose()
        End Sub

        ''' <summary>
        ''' A texture file is either an uncompressed 32-bit DDS (B8G8R8A8 pixels after the 128-byte
        ''' header) or any picture System.Drawing reads.
        ''' </summary>
        Private Shared Function CreateView(device As Device, filename As String) As ShaderResourceView
            Dim bytes As Byte() = File.ReadAllBytes(filename)
            ' The four ASCII bytes "DDS " mark a DDS file. Only a file longer than the 128-byte
            ' header (4-byte magic plus 124-byte header) can hold pixels. The header stores height
            ' at offset 12 and width at offset 16.
            If bytes.Length > 128 AndAlso Global.System.Text.Encoding.ASCII.GetString(bytes, 0, 4) = "DDS " Then
                Dim height As Integer = BitConverter.ToInt32(bytes, 12)
                Dim width As Integer = BitConverter.ToInt32(bytes, 16)
                ' Pinning stops the garbage collector from moving the array while Direct3D reads
                ' it through a raw pointer; Free sits in Finally so the pin is released even if
                ' texture creation throws.
                Dim pin = Global.System.Runtime.InteropServices.GCHandle.Alloc(bytes, Global.System.Runtime.InteropServices.GCHandleType.Pinned)
                Try
                    ' Pixels start right after the header with rows tightly packed, so a
                    ' 256-pixel-wide image gets a pitch of 256 * 4 = 1024 bytes.
                    Return CreateView(device, width, height, pin.AddrOfPinnedObject() + 128, width * 4)
                Finally
                    pin.Free()
                End Try
            End If
            ' Any other file goes through System.Drawing; Using disposes the temporary bitmap once
            ' its pixels are copied into the texture.
            Using bmp As New Bitmap(filename)
                Return CreateView(device, bmp)
            End Using
        End Function

        Private Shared Function CreateView(device As Device, bmp As Bitmap) As ShaderResourceView
            ' Locking as Format32bppArgb converts any source format to 4 bytes per pixel, stored
            ' in memory as blue, green, red, alpha on little-endian, which matches B8G8R8A8_UNorm
            ' without a channel swap. Stride comes from the lock because rows may be padded.
            Dim data = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
            Try
                Return CreateView(device, bmp.Width, bmp.Height, data.Scan0, data.Stride)
            Finally
                ' Unlocking right after creation is fine because the texture copies its initial
                ' data when it is created.
                bmp.UnlockBits(data)
            End Try
        End Function

        Private Shared Function CreateView(device As Device, width As Integer, height As Integer, pixels As IntPtr, stride As Integer) As ShaderResourceView
            ' Immutable usage fixes the content at creation; one mip level and one sample mean the
            ' view covers exactly this image.
            Dim desc As New Texture2DDescription With {
                .Width = width, .Height = height, .MipLevels = 1, .ArraySize = 1,
                .Format = SharpDX.DXGI.Format.B8G8R8A8_UNorm, .SampleDescription = New SharpDX.DXGI.SampleDescription(1, 0),
                .Usage = ResourceUsage.Immutable, .BindFlags = BindFlags.ShaderResource}
            ' The Texture2D is disposed when Using ends; the view holds its own reference to the
            ' resource, so it stays valid.
            Using tex As New Texture2D(device, desc, New SharpDX.DataRectangle(pixels, stride))
                Return New ShaderResourceView(device, tex)
            End Using
        End Function
    End Class
End Namespace
