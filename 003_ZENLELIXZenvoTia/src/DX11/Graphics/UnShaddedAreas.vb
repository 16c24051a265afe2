' Builds and binds GPU vertex and index buffers for coloured, unlit geometry made of
' position-plus-colour vertices. A model comes either from a caller's ModelFormat array or from a
' model file read through ModelFile.ReadVertexLines. Either way, Initialize first fills
' ModelObject and the counts. InitializeBuffers then converts each entry to a ColorShader.Vertex
' and passes the array to ModelFile.CreateBuffers. Render only binds the buffers and sets a
' triangle-list topology, leaving the draw call to the caller; Shutdown releases buffers and
' model, Dispose only the buffers.
Imports SharpDX.Direct3D11
Imports System.Drawing

Namespace DX11.Graphics
    Partial Public Class UnShaddedAreas
        Implements ICloneable
        Implements IDisposable


        'Declare what we need
        Public Structure ModelFormat
            ''' <summary>
            ''' Position in model units; a model read from file arrives here already multiplied by
            ''' 100.
            ''' </summary>
            Public x As Single, y As Single, z As Single
            Public clr As SharpDX.Color4
        End Structure

        Private m_VertexBuffer As Buffer
        Private m_IndexBuffer As Buffer
        Private m_VertexCount As Integer
        Private m_IndexCount As Integer
        ''' <summary>
        ''' Source vertices kept after the buffers are built; Nothing after Shutdown.
        ''' </summary>
        Private m_ModelObject As ModelFormat()

        Private Property VertexBuffer As Buffer
            Get
                Return m_VertexBuffer
            End Get
            Set(value As Buffer)
                m_VertexBuffer = value
            End Set
        End Property

        Private Property IndexBuffer As Buffer
            Get
                Return m_IndexBuffer
            End Get
            Set(value As Buffer)
                m_IndexBuffer = value
            End Set
        End Property

        Friend Property VertexCount As Integer
            Get
                Return m_VertexCount
            End Get
            Set(value As Integer)
                m_VertexCount = value
            End Set
        End Property

        ''' <summary>
        ''' Both Initialize paths set this equal to VertexCount.
        ''' </summary>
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
        ''' inModel must not be Nothing, since UBound needs an array. An empty array gives UBound -1
        ''' and so zero vertices. A 6-entry array gives VertexCount 6 and IndexCount 6, which is two
        ''' triangles in a triangle list. If buffer creation fails, False returns before the texture
        ''' step.
        ''' </summary>
        Public Function Initialize(device As Device, inModel As ModelFormat(), textureFileName As String, inBMP As Bitmap) As Boolean

            'Store model
            ModelObject = inModel
            VertexCount = UBound(inModel) + 1
            IndexCount = VertexCount

            'Initializse Buffers
            If Not InitializeBuffers(device) Then Return False

            'Load the texture for this particular model...
            Return LoadTexture(device, textureFileName, inBMP)


        End Function

        ''' <summary>
        ''' Each step gates the next, so a model-file read failure returns False before any GPU
        ''' buffer is created.
        ''' </summary>
        Public Function Initialize(device As Device, modelFormatFilename As String, textureFileName As String) As Boolean

            'Defunct
            If Not LoadModel(modelFormatFilename) Then Return False

            'Initializse Buffers
            If Not InitializeBuffers(device) Then Return False

            'Load the texture for this particular model...
            Return LoadTexture(device, textureFileName, Nothing)


        End Function


        Private Function LoadTexture(device As Device, textureFileName As String, inBMP As Bitmap) As Boolean

            textureFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.DataFilePath & textureFileName

            Return True
        End Function


        ''' <summary>
        ''' Buffers are released before the model array is dropped; both steps tolerate already
        ''' empty fields.
        ''' </summary>
        Public Sub Shutdown()
            ShutdownBuffers()
            ReleaseModel()
        End Sub


        Private Sub ReleaseModel()
            ModelObject = Nothing
        End Sub

        ''' <summary>
        ''' Binds the input-assembler state only; no draw is issued here.
        ''' </summary>
        Public Sub Render(deviceContext As DeviceContext)

            RenderBuffers(deviceContext)
        End Sub

        Private Sub ShutdownBuffers()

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


        Private Sub RenderBuffers(deviceContext As DeviceContext)

            ' The stride must be the size of ColorShader.Vertex, because InitializeBuffers fills
            ' the buffer with that struct; any other size would misplace every vertex after the
            ' first.
            deviceContext.InputAssembler.SetVertexBuffers(0, New VertexBufferBinding(VertexBuffer, SharpDX.Utilities.SizeOf(Of ColorShader.Vertex)(), 0))

            ' R32_UInt makes the GPU read each index as a 4-byte unsigned integer.
            deviceContext.InputAssembler.SetIndexBuffer(IndexBuffer, SharpDX.DXGI.Format.R32_UInt, 0)

            ' A triangle list takes every three indices as one triangle, so IndexCount should be a
            ' multiple of three.
            deviceContext.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.TriangleList

        End Sub


        Public Shadows Function Clone() As Object Implements ICloneable.Clone

            ' Shallow copy: the clone shares the same buffer objects and ModelObject array as this
            ' instance.
            Return MemberwiseClone()

        End Function

        ''' <summary>
        ''' Standard Dispose function with some concrete disposables
        ''' </summary>
        Public Shadows Sub Dispose() Implements IDisposable.Dispose

            ' Unlike Shutdown, this leaves the fields and ModelObject set.
            If m_VertexBuffer IsNot Nothing Then m_VertexBuffer.Dispose()
            If m_IndexBuffer IsNot Nothing Then m_IndexBuffer.Dispose()

        End Sub

        Private Function InitializeBuffers(ByVal device As SharpDX.Direct3D11.Device) As Boolean
            ' An upper bound of VertexCount - 1 gives exactly VertexCount elements, or an empty
            ' array when VertexCount is 0. ModelObject must hold at least VertexCount entries.
            Dim vertices(VertexCount - 1) As ColorShader.Vertex
            For i As Integer = 0 To VertexCount - 1
                With ModelObject(i)
                    vertices(i).position = New SharpDX.Vector3(.x, .y, .z)
                    ' ToVector4 gives (R, G, B, A), so opaque red (1, 0, 0, 1) reaches the shader
                    ' unchanged.
                    vertices(i).color = .clr.ToVector4()

                End With
            Next
            ' The two buffer fields go to ModelFile.CreateBuffers, and its result becomes the
            ' result of Initialize.
            Return ModelFile.CreateBuffers(device, vertices, m_VertexBuffer, m_IndexBuffer)
        End Function

        ''' <summary>
        ''' Reads ModelFilePath + the file name in the ModelFile format; positions are scaled by 100
        ''' as in Points.LoadModel; the colour stays unset.
        ''' </summary>
        Private Function LoadModel(ByVal modelFormatFilename As String) As Boolean
            Try
                ' The path is a plain string join, so with a ModelFilePath of "Models\" and the
                ' name "box.txt" the file read is "Models\box.txt".
                Dim rows = ModelFile.ReadVertexLines(ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ModelFilePath & modelFormatFilename)
                VertexCount = rows.Length
                IndexCount = VertexCount
                ' New entries start with a default Color4, so every file-loaded vertex gets colour
                ' (0, 0, 0, 0).
                ModelObject = New ModelFormat(VertexCount - 1) {}
                For i As Integer = 0 To VertexCount - 1
                    With ModelObject(i)
                        ' Columns 0 to 2 are the position; a file value of 0.25 becomes 25.
                        .x = rows(i)(0) * 100
                        .y = rows(i)(1) * 100
                        .z = rows(i)(2) * 100
                    End With
                Next
                Return True
            Catch ex As Exception
                ' A missing file, bad number or short row ends up here and Initialize returns
                ' False.
                Return False
            End Try
        End Function
    End Class
End Namespace
