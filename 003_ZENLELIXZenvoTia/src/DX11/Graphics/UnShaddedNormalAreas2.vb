' Builds and binds GPU vertex and index buffers for geometry whose vertices carry a position, a
' normal and two colours. Initialize fills ModelObject and the counts from a caller's ModelFormat
' array or from a model file read through ModelFile.ReadVertexLines. InitializeBuffers then
' converts each entry into a ColorNormal2Shader.Vertex and passes the array to
' ModelFile.CreateBuffers. Render binds the buffers with that struct's size as stride and a
' triangle-list topology, leaving the draw to the caller. Shutdown clears buffers and model,
' Dispose only buffers.
Imports System.Windows.Forms
Imports SharpDX.Direct3D11
Imports System.Drawing


Namespace DX11.Graphics
    Partial Public Class UnShaddedNormalAreas2
        Implements ICloneable
        Implements IDisposable

        'Declare what we need
        Public Structure ModelFormat
            ''' <summary>
            ''' Position in model units; file-loaded values already multiplied by 100.
            ''' </summary>
            Public x As Single, y As Single, z As Single
            ''' <summary>
            ''' Normal passed to the vertex unscaled.
            ''' </summary>
            Public nx As Single, ny As Single, nz As Single
            Public clr As SharpDX.Color4
            ''' <summary>
            ''' Second colour, copied into its own vertex field alongside clr.
            ''' </summary>
            Public clr2 As SharpDX.Color4
        End Structure

        Private m_VertexBuffer As Buffer
        Private m_IndexBuffer As Buffer
        Private m_VertexCount As Integer
        Private m_IndexCount As Integer
        ''' <summary>
        ''' Source vertices kept after buffer creation; Nothing after Shutdown.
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
        ''' inModel must not be Nothing because UBound needs an array; an empty array gives zero
        ''' vertices. Three entries give VertexCount 3 and IndexCount 3, one triangle. If buffer
        ''' creation fails, False returns before the texture step.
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
        ''' Each step gates the next, so a failed model read returns False with no buffers made.
        ''' </summary>
        Public Function Initialize(device As Device, modelFormatFilename As String, textureFileName As String) As Boolean

            'Defunct
            If Not LoadModel(modelFormatFilename) Then Return False

            'Initializse Buffers
            If Not InitializeBuffers(device) Then Return False

            'Load the texture for this particular model...
            Return LoadTexture(device, textureFileName, Nothing)


        End Function


        Private Shadows Function LoadTexture(device As Device, textureFileName As String, inBMP As Bitmap) As Boolean

            textureFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.DataFilePath & textureFileName

            Return True
        End Function


        ''' <summary>
        ''' Releases buffers first, then drops the model array; safe to repeat because cleared
        ''' fields are skipped.
        ''' </summary>
        Public Sub Shutdown()
            ShutdownBuffers()
            ReleaseModel()
        End Sub


        Private Sub ReleaseModel()
            ModelObject = Nothing
        End Sub

        ''' <summary>
        ''' Only binds input-assembler state; drawing is left to the caller.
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

            ' Stride is the size of ColorNormal2Shader.Vertex, the struct written by
            ' InitializeBuffers; with a different size every vertex after the first would be
            ' misread.
            deviceContext.InputAssembler.SetVertexBuffers(0, New VertexBufferBinding(VertexBuffer, SharpDX.Utilities.SizeOf(Of ColorNormal2Shader.Vertex)(), 0))

            ' Each index is read as a 4-byte unsigned integer.
            deviceContext.InputAssembler.SetIndexBuffer(IndexBuffer, SharpDX.DXGI.Format.R32_UInt, 0)

            ' Every three indices make one triangle, so IndexCount should be a multiple of three.
            deviceContext.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.TriangleList
        End Sub

        Public Shadows Function Clone() As Object Implements ICloneable.Clone

            ' Shallow copy: the clone and this instance share buffers and the ModelObject array.
            Return MemberwiseClone()

        End Function

        ''' <summary>
        ''' Standard Dispose function with some concrete disposables
        ''' </summary>
        Public Shadows Sub Dispose() Implements IDisposable.Dispose

            ' Unlike Shutdown, the fields and model remain set.
            If m_VertexBuffer IsNot Nothing Then m_VertexBuffer.Dispose()
            If m_IndexBuffer IsNot Nothing Then m_IndexBuffer.Dispose()

        End Sub


        Private Function InitializeBuffers(ByVal device As SharpDX.Direct3D11.Device) As Boolean
            ' Exactly VertexCount entries, or none when VertexCount is 0; ModelObject must hold at
            ' least that many.
            Dim vertices(VertexCount - 1) As ColorNormal2Shader.Vertex
            For i As Integer = 0 To VertexCount - 1
                With ModelObject(i)
                    vertices(i).position = New SharpDX.Vector3(.x, .y, .z)
                    vertices(i).normal = New SharpDX.Vector3(.nx, .ny, .nz)
                    ' Both colours go through ToVector4 as (R, G, B, A), so opaque white becomes
                    ' (1, 1, 1, 1).
                    vertices(i).color = .clr.ToVector4()
                    ' color2 is filled the same way from clr2, giving the shader a second
                    ' independent colour per vertex.
                    vertices(i).color2 = .clr2.ToVector4()

                End With
            Next
            ' The buffer fields go to ModelFile.CreateBuffers, and its success flag becomes the
            ' result.
            Return ModelFile.CreateBuffers(device, vertices, m_VertexBuffer, m_IndexBuffer)
        End Function

        ''' <summary>
        ''' Reads ModelFilePath + the file name in the ModelFile format; positions are scaled by 100
        ''' as in Points.LoadModel; the colours stay unset.
        ''' </summary>
        Private Function LoadModel(ByVal modelFormatFilename As String) As Boolean
            Try
                ' The path is ModelFilePath joined directly to the given name.
                Dim rows = ModelFile.ReadVertexLines(ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ModelFilePath & modelFormatFilename)
                VertexCount = rows.Length
                IndexCount = VertexCount
                ' New entries start with default Color4 values, so both colours of file-loaded
                ' vertices are (0, 0, 0, 0).
                ModelObject = New ModelFormat(VertexCount - 1) {}
                For i As Integer = 0 To VertexCount - 1
                    With ModelObject(i)
                        ' A file value of 1.2 becomes 120.
                        .x = rows(i)(0) * 100
                        .y = rows(i)(1) * 100
                        .z = rows(i)(2) * 100
                        ' Normals come from columns 5 to 7 without scaling; columns 3 and 4 are
                        ' skipped. A uniform scale of the positions leaves surface directions
                        ' unchanged, so this is consistent.
                        .nx = rows(i)(5)
                        .ny = rows(i)(6)
                        .nz = rows(i)(7)
                    End With
                Next
                Return True
            Catch ex As Exception
                ' Any read or parse failure, such as a row with fewer than eight values, makes
                ' Initialize return False.
                Return False
            End Try
        End Function
    End Class
End Namespace
