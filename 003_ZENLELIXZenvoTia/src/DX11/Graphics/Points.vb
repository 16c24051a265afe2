Imports ZENLELIX.ZenvoTia.DX11.System
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Drawing
Imports System.IO


Namespace DX11.Graphics
    Partial Public Class Points
        Implements ICloneable
        Implements IDisposable

        Private m_VertexBuffer As SharpDX.Direct3D11.Buffer
        Private m_IndexBuffer As SharpDX.Direct3D11.Buffer
        Private m_VertexCount As Integer
        Private m_IndexCount As Integer
        Private m_Texture As Texture
        Private m_ModelObject As ModelFormat()

        'the working buffers for passing to the GPU
        Private Property VertexBuffer As SharpDX.Direct3D11.Buffer
            Get
                Return m_VertexBuffer
            End Get
            Set(value As SharpDX.Direct3D11.Buffer)
                m_VertexBuffer = value
            End Set
        End Property

        Private Property IndexBuffer As SharpDX.Direct3D11.Buffer
            Get
                Return m_IndexBuffer
            End Get
            Set(value As SharpDX.Direct3D11.Buffer)
                m_IndexBuffer = value
            End Set
        End Property

        'primative Counts for drawing
        Friend Property VertexCount As Integer
            Get
                Return m_VertexCount
            End Get
            Set(value As Integer)
                m_VertexCount = value
            End Set
        End Property

        Public Property IndexCount As Integer
            Get
                Return m_IndexCount
            End Get
            Private Set(value As Integer)
                m_IndexCount = value
            End Set
        End Property

        'Property for drawing
        Public Property Texture As Texture
            Get
                Return m_Texture
            End Get
            Private Set(value As Texture)
                m_Texture = value
            End Set
        End Property

        Public Property ModelObject As ModelFormat()
            Get
                Return m_ModelObject
            End Get
            Private Set(value As ModelFormat())
                m_ModelObject = value
            End Set
        End Property

        ''' <summary>
        ''' Position, colour, texture coordinate and normal for each vertex. LoadModel never sets r,
        ''' g, b or a, so they stay 0 for vertices read from a file.
        ''' </summary>
        Public Structure ModelFormat
            Dim x, y, z As Single
            Dim r, g, b, a As Single
            Dim tu, tv As Single
            Dim nx, ny, nz As Single
        End Structure

        ''' <summary>
        ''' VertexCount is UBound + 1, so an empty array gives 0 and Nothing throws. IndexCount
        ''' matches it because there is one index per vertex.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal inModel As ModelFormat(), ByVal textureFileName As String, ByVal inBMP As Drawing.Bitmap) As Boolean
            'define the model to be displayed
            ModelObject = inModel

            'define the vertexCount
            VertexCount = UBound(inModel) + 1

            'set the indexCount to be the same as the vertex since we aren't using index values
            IndexCount = VertexCount

            'Initialize the vertex and Index buffers that hold the geometry
            If Not InitializeBuffers(device) Then Return False

            'Load the texture from the designated texture and add it to the model
            If Not LoadTexture(device, textureFileName, inBMP) Then Return False

            'normal return
            Return True
        End Function


        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal modelFormatFilename As String, ByVal textureFileName As String) As Boolean
            'Load the model data for the object to be rendered
            If Not LoadModel(modelFormatFilename) Then Return False

            'Initialize the vertex and Index buffers that hold the geometry
            If Not InitializeBuffers(device) Then Return False

            'Load the texture from the designated texture and add it to the model
            If Not LoadTexture(device, textureFileName, Nothing) Then Return False

            'normal return
            Return True
        End Function

        Private Function LoadModel(ByVal modelFormatFilename As String) As Boolean
            'full path of the modelformat file location
            modelFormatFilename = SystemConfiguration.ModelFilePath & modelFormatFilename

            Dim allLines As List(Of String) = Nothing

            Try
                'open the model file
                allLines = File.ReadLines(modelFormatFilename).ToList

                'get the first line (first line must be # of vertices
                Dim firstLine = allLines(0)

                'seperate each line
                Dim firstLineSegs = firstLine.Split(":"c)
                ' This is the text after the first colon. A first line with no colon throws and
                ' returns False.
                Dim sVerts = firstLineSegs(1).Trim

                'get the vertex count in the second segment
                VertexCount = Integer.Parse(sVerts)
                ' There is one index per vertex, so the two counts are always equal after a load.
                IndexCount = VertexCount

                'create an array of the appropriate size
                ModelObject = New ModelFormat(VertexCount - 1) {}

                'lines[] index starts at 0
                'line(0) = count
                'line(1) = trash
                'line(2) = trash
                'line(3) = trash
                'line(4) through X = modelformat
                'X+1 = Last line X+1

                'read until end of modelformat (vertexCount lines starting at line 4)
                'read until end of file (set aside at least one trash line at the end)
                For i As Int32 = 4 To allLines.Count - 1
                    If i >= 4 + VertexCount Then Exit For

                    'load a single line from the array into a holding array
                    Dim line = allLines(i)

                    'break the line into segments
                    Dim segs = line.Split({" "}, StringSplitOptions.RemoveEmptyEntries)

                    ' Fields are separated only by spaces, not tabs. Each line needs at least 8
                    ' fields: x y z tu tv nx ny nz.
                    ModelObject(i - 4) = New ModelFormat

                    With ModelObject(i - 4)
                        ' Positions are scaled by 100, so a file value of 0.25 becomes 25. Texture
                        ' coordinates and normals are not scaled. Single.Parse follows the current
                        ' culture's decimal separator.
                        .x = Single.Parse(segs(0)) * 100
                        .y = Single.Parse(segs(1)) * 100
                        .z = Single.Parse(segs(2)) * 100
                        .tu = Single.Parse(segs(3))
                        .tv = Single.Parse(segs(4))
                        .nx = Single.Parse(segs(5))
                        .ny = Single.Parse(segs(6))
                        .nz = Single.Parse(segs(7))
                    End With
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function LoadTexture(ByVal device As SharpDX.Direct3D11.Device, ByVal textureFileName As String, ByVal inBMP As Drawing.Bitmap) As Boolean
            ' Textures are read from DataFilePath, while models are read from ModelFilePath.
            textureFileName = SystemConfiguration.DataFilePath & textureFileName

            'Out with the old... ...in with the new. (no need to release as that's handled within the new texture object or the resource pool object that we load from.

            'create the new texture object
            Texture = New Texture
            Texture.Initialize(device, textureFileName, inBMP)
            Return True
        End Function

        ''' <summary>
        ''' The order is texture, then GPU buffers, then model data. Each step checks for Nothing,
        ''' so Shutdown can run after a failed Initialize.
        ''' </summary>
        Public Sub Shutdown()
            'rls the texture
            ReleaseTexture()

            'release the vertex and index buffers
            ShutdownBuffers()

            'rls the stored model data
            ReleaseModel()

        End Sub

        Private Sub ReleaseModel()
            'release the instance of the modelFormat
            ModelObject = Nothing
        End Sub

        ''' <summary>
        ''' Shutdown is called and then the reference is cleared, so a second call does nothing.
        ''' </summary>
        Private Sub ReleaseTexture()
            'release the texture object.
            If Not Texture Is Nothing Then
                Texture.Shutdown()
                Texture = Nothing
            End If
        End Sub

        Public Sub Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext)
            'Put the vertex and index buffers on the graphics pipeline to be drawn
            RenderBuffers(deviceContext)
        End Sub

        Private Sub ShutdownBuffers()
            'Release the index Buffer
            If Not (IndexBuffer Is Nothing) Then
                IndexBuffer.Dispose()
                IndexBuffer = Nothing
            End If

            'Release the vertex buffer
            If Not (VertexBuffer Is Nothing) Then
                VertexBuffer.Dispose()
                VertexBuffer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The stride comes from LightShader.Vertex, so the vertex buffer must use that struct's
        ''' layout. The topology is PointList, so each index draws one point.
        ''' </summary>
        Private Sub RenderBuffers(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext)
            ''Set the vertex buffer for the input assembler with a specified offset and stride
            deviceContext.InputAssembler.SetVertexBuffers(0,
                                                          New VertexBufferBinding(VertexBuffer,
                                                                                  SharpDX.Utilities.SizeOf(Of LightShader.Vertex)(),
                                                                                  0))

            ''set the index buffer for the input assembler in the R32 format
            deviceContext.InputAssembler.SetIndexBuffer(IndexBuffer, SharpDX.DXGI.Format.R32_UInt, 0)

            ''set the type of primitive that should be rendered from this vertex buffer, in this case points
            deviceContext.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.PointList

        End Sub

        ''' <summary>
        ''' This is a shallow copy. The clone shares the buffers, the Texture object and the
        ''' ModelObject array with the original.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' This calls Texture.Dispose rather than Texture.Shutdown, and it leaves every field set.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            With Me
                If m_VertexBuffer IsNot Nothing Then m_VertexBuffer.Dispose()
                If m_IndexBuffer IsNot Nothing Then m_IndexBuffer.Dispose()

                If m_Texture IsNot Nothing Then m_Texture.Dispose()
            End With
        End Sub

        Private Function InitializeBuffers(ByVal device As SharpDX.Direct3D11.Device) As Boolean
            Dim vertices(VertexCount - 1) As LightShader.Vertex
            For i As Integer = 0 To VertexCount - 1
                With ModelObject(i)
                    vertices(i).position = New SharpDX.Vector3(.x, .y, .z)
                    vertices(i).color = New SharpDX.Vector4(.r, .g, .b, .a)
                    vertices(i).texture = New SharpDX.Vector2(.tu, .tv)
                    vertices(i).normal = New SharpDX.Vector3(.nx, .ny, .nz)

                End With
            Next
            Return ModelFile.CreateBuffers(device, vertices, m_VertexBuffer, m_IndexBuffer)
        End Function
    End Class

End Namespace
