Imports ZENLELIX.ZenvoTia.DX11.System
Imports SharpDX
Imports SharpDX.Direct3D11

Namespace DX11.Graphics
    ''' <summary>
    ''' A textured triangle-list mesh, from a model file (ModelFile format, as Points reads it) or
    ''' from an array of vertices. Drawn with the light, spot-light and texture shaders, whose
    ''' vertex layout is LightShader.Vertex.
    ''' </summary>
    Public Class Model
        Implements ICloneable
        Implements IDisposable

        ''' <summary>
        ''' Both are created by ModelFile.CreateBuffers from the vertex array, and both stay Nothing
        ''' when the model has no vertices.
        ''' </summary>
        Private m_VertexBuffer As SharpDX.Direct3D11.Buffer
        Private m_IndexBuffer As SharpDX.Direct3D11.Buffer

        ''' <summary>
        ''' VertexCount and IndexCount are set equal on both loading paths, since each vertex gets
        ''' exactly one index.
        ''' </summary>
        Friend Property VertexCount As Integer
        Public Property IndexCount As Integer
        Public Property Texture As Texture
        ''' <summary>
        ''' Kept after the buffers are built and cleared by Shutdown.
        ''' </summary>
        Public Property ModelObject As ModelFormat()

        ''' <summary>
        ''' Position, colour, texture coordinate and normal for each vertex, in the order of
        ''' LightShader.Vertex.
        ''' </summary>
        Public Structure ModelFormat
            Dim x, y, z As Single
            Dim r, g, b, a As Single
            Dim tu, tv As Single
            Dim nx, ny, nz As Single
        End Structure

        ''' <summary>
        ''' UBound of an empty array is -1, giving VertexCount 0 and no GPU buffers. Each step
        ''' returns at its first False, so a buffer failure skips the texture.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal inModel As ModelFormat(), ByVal textureFileName As String, ByVal inBMP As Drawing.Bitmap) As Boolean
            ModelObject = inModel
            VertexCount = UBound(inModel) + 1
            IndexCount = VertexCount
            If Not InitializeBuffers(device) Then Return False
            Return LoadTexture(device, textureFileName, inBMP)
        End Function

        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal modelFormatFilename As String, ByVal textureFileName As String) As Boolean
            ' LoadModel has to run first because InitializeBuffers reads ModelObject and
            ' VertexCount.
            If Not LoadModel(modelFormatFilename) Then Return False
            If Not InitializeBuffers(device) Then Return False
            Return LoadTexture(device, textureFileName, Nothing)
        End Function

        Private Function LoadModel(ByVal modelFormatFilename As String) As Boolean
            Try
                ' A missing file, a bad number or a row with fewer than eight values throws here
                ' and is returned as False.
                Dim rows = ModelFile.ReadVertexLines(SystemConfiguration.ModelFilePath & modelFormatFilename)
                VertexCount = rows.Length
                IndexCount = VertexCount
                ' r, g, b and a are never filled from the file, so every colour stays 0.
                ModelObject = New ModelFormat(VertexCount - 1) {}
                For i As Integer = 0 To VertexCount - 1
                    With ModelObject(i)
                        ' Positions are scaled by 100, so 0.25 in the file becomes 25 units;
                        ' texture coordinates and normals are copied unchanged.
                        .x = rows(i)(0) * 100
                        .y = rows(i)(1) * 100
                        .z = rows(i)(2) * 100
                        .tu = rows(i)(3)
                        .tv = rows(i)(4)
                        .nx = rows(i)(5)
                        .ny = rows(i)(6)
                        .nz = rows(i)(7)
                    End With
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function InitializeBuffers(ByVal device As SharpDX.Direct3D11.Device) As Boolean
            ' Copies each ModelFormat into a LightShader.Vertex, grouping the loose floats into
            ' vectors in the layout the shaders read.
            Dim vertices(VertexCount - 1) As LightShader.Vertex
            For i As Integer = 0 To VertexCount - 1
                With ModelObject(i)
                    vertices(i).position = New Vector3(.x, .y, .z)
                    vertices(i).color = New Vector4(.r, .g, .b, .a)
                    vertices(i).texture = New Vector2(.tu, .tv)
                    vertices(i).normal = New Vector3(.nx, .ny, .nz)
                End With
            Next
            Return ModelFile.CreateBuffers(device, vertices, m_VertexBuffer, m_IndexBuffer)
        End Function

        Private Function LoadTexture(ByVal device As SharpDX.Direct3D11.Device, ByVal textureFileName As String, ByVal inBMP As Drawing.Bitmap) As Boolean
            Texture = New Texture
            ' The file name is resolved under DataFilePath. inBMP is passed through unchanged and
            ' is Nothing on the model-file path.
            Return Texture.Initialize(device, SystemConfiguration.DataFilePath & textureFileName, inBMP)
        End Function

        ''' <summary>
        ''' Binds the buffers as a triangle list; the shader's Render issues the draw.
        ''' </summary>
        Public Sub Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext)
            ' The stride is the 48-byte Vertex size that the shaders' input-layout offsets assume.
            ' Indices are read as 32-bit unsigned because CreateBuffers stores them as Integer.
            deviceContext.InputAssembler.SetVertexBuffers(0, New VertexBufferBinding(m_VertexBuffer, SharpDX.Utilities.SizeOf(Of LightShader.Vertex)(), 0))
            deviceContext.InputAssembler.SetIndexBuffer(m_IndexBuffer, SharpDX.DXGI.Format.R32_UInt, 0)
            deviceContext.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.TriangleList
        End Sub

        ''' <summary>
        ''' Releases the texture and both buffers and clears each field, so a second call finds
        ''' nothing left to release.
        ''' </summary>
        Public Sub Shutdown()
            If Texture IsNot Nothing Then
                Texture.Shutdown()
                Texture = Nothing
            End If
            If m_IndexBuffer IsNot Nothing Then
                m_IndexBuffer.Dispose()
                m_IndexBuffer = Nothing
            End If
            If m_VertexBuffer IsNot Nothing Then
                m_VertexBuffer.Dispose()
                m_VertexBuffer = Nothing
            End If
            ModelObject = Nothing
        End Sub

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy that shares the buffers and Texture, so shutting
        ''' down either one releases them for both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' Unlike Shutdown, this disposes the texture through Dispose rather than Shutdown and
        ''' leaves the fields set.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_VertexBuffer IsNot Nothing Then m_VertexBuffer.Dispose()
            If m_IndexBuffer IsNot Nothing Then m_IndexBuffer.Dispose()
            If Texture IsNot Nothing Then Texture.Dispose()
        End Sub
    End Class
End Namespace
