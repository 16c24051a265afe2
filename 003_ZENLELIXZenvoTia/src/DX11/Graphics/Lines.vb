Imports ZENLELIX.ZenvoTia.DX11.System
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Drawing

Namespace DX11.Graphics
    Partial Public Class Lines
        Implements ICloneable
        Implements IDisposable

        Private m_VertexBuffer As SharpDX.Direct3D11.Buffer
        Private m_IndexBuffer As SharpDX.Direct3D11.Buffer
        Private m_VertexCount As Integer
        Private m_IndexCount As Integer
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

        Public Property ModelObject As ModelFormat()
            Get
                Return m_ModelObject
            End Get
            Private Set(value As ModelFormat())
                m_ModelObject = value
            End Set
        End Property

        ''' <summary>
        ''' One element per vertex: a position and a Color4, laid out to match the stride that
        ''' RenderBuffers takes from ColorShader.Vertex.
        ''' </summary>
        Public Structure ModelFormat
            Dim x, y, z As Single
            Dim clr As Color4
        End Structure

        ''' <summary>
        ''' VertexCount is UBound + 1, so an empty array gives 0 and a Nothing array throws before
        ''' any buffer is made.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device,
                                   ByVal inModel As ModelFormat(),
                                   ByVal textureFileName As String,
                                   ByVal inBMP As Drawing.Bitmap) As Boolean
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

            Return True
        End Function

        ''' <summary>
        ''' Returns False at the first step that fails. Steps that already ran keep their results,
        ''' so call Shutdown before reusing the object.
        ''' </summary>
        Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal modelFormatFilename As String, ByVal textureFileName As String) As Boolean
            'Load the model data for the object to be rendered
            If Not LoadModel(modelFormatFilename) Then Return False

            'Initialize the vertex and Index buffers that hold the geometry
            If Not InitializeBuffers(device) Then Return False

            'Load the texture from the designated texture and add it to the model
            If Not LoadTexture(device, textureFileName, Nothing) Then Return False

            'Normal Return
            Return True
        End Function

        Private Function LoadTexture(ByVal device As SharpDX.Direct3D11.Device, ByVal textureFileName As String, ByVal inBMP As Drawing.Bitmap) As Boolean
            ' Texture names are relative to SystemConfiguration.DataFilePath. This method always
            ' returns True.
            textureFileName = SystemConfiguration.DataFilePath & textureFileName

            Return True
        End Function

        Public Sub Shutdown()
            'release the vertex and index buffers
            ShutdownBuffers()

            'rls the stored model data
            ReleaseModel()

        End Sub

        Private Sub ReleaseModel()
            'release the instance of the modelFormat
            ModelObject = Nothing
        End Sub

        Public Sub Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext)
            'Put the vertex and index buffers on the graphics pipeline to be drawn
            RenderBuffers(deviceContext)
        End Sub

        ''' <summary>
        ''' Each buffer is set to Nothing after disposal, so calling this again does nothing.
        ''' </summary>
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
        ''' The stride comes from ColorShader.Vertex, so the vertex buffer must use that struct's
        ''' layout. Indices are read as 4-byte unsigned integers. This only binds state; the caller
        ''' issues the draw using IndexCount.
        ''' </summary>
        Private Sub RenderBuffers(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext)
            ''Set the vertex buffer for the input assembler with a specified offset and stride
            deviceContext.InputAssembler.SetVertexBuffers(0,
                                                          New VertexBufferBinding(VertexBuffer,
                                                                                  SharpDX.Utilities.SizeOf(Of ColorShader.Vertex)(),
                                                                                  0))

            ''set the index buffer for the input assembler in the R32 format
            deviceContext.InputAssembler.SetIndexBuffer(IndexBuffer, SharpDX.DXGI.Format.R32_UInt, 0)

            ''set the type of primitive that should be rendered from this vertex buffer, in this case lines
            deviceContext.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.LineList

        End Sub

        ''' <summary>
        ''' This is a shallow copy. The clone shares the same buffer objects and ModelObject array,
        ''' so disposing either one disposes the buffers of both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' This disposes the GPU buffers but leaves the fields and the model array set.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            With Me
                If m_VertexBuffer IsNot Nothing Then m_VertexBuffer.Dispose()
                If m_IndexBuffer IsNot Nothing Then m_IndexBuffer.Dispose()
            End With
        End Sub

        Private Function InitializeBuffers(ByVal device As SharpDX.Direct3D11.Device) As Boolean
            Dim vertices(VertexCount - 1) As ColorShader.Vertex
            For i As Integer = 0 To VertexCount - 1
                With ModelObject(i)
                    vertices(i).position = New SharpDX.Vector3(.x, .y, .z)
                    vertices(i).color = .clr.ToVector4()

                End With
            Next
            Return ModelFile.CreateBuffers(device, vertices, m_VertexBuffer, m_IndexBuffer)
        End Function

        ''' <summary>
        ''' Reads ModelFilePath + the file name in the ModelFile format; positions are scaled by 100
        ''' as in Points.LoadModel; the colour stays unset.
        ''' </summary>
        Private Function LoadModel(ByVal modelFormatFilename As String) As Boolean
            Try
                Dim rows = ModelFile.ReadVertexLines(ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ModelFilePath & modelFormatFilename)
                VertexCount = rows.Length
                IndexCount = VertexCount
                ModelObject = New ModelFormat(VertexCount - 1) {}
                For i As Integer = 0 To VertexCount - 1
                    With ModelObject(i)
                        .x = rows(i)(0) * 100
                        .y = rows(i)(1) * 100
                        .z = rows(i)(2) * 100
                    End With
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
