' Draws indexed geometry with plain vertex colors through a vertex shader and a pixel shader
' compiled at start-up from embedded HLSL resources. Initialize must succeed before Render. It
' creates the two shaders, an input layout for a 12-byte position followed by a 16-byte color, and
' a dynamic constant buffer sized to MatrixBuffer. Each Render call refills that buffer with the
' transposed matrices and the camera and eye vectors, binds it to vertex-shader slot 0, sets the
' pipeline state and issues the draw. The caller must already have bound the vertex and index
' buffers.
Imports System.Runtime.InteropServices
Imports SharpDX.Direct3D11
Imports SharpDX.DXGI
Imports SharpDX
Imports SharpDX.D3DCompiler
Imports SharpDX.Direct3D
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
Public Class ColorShader
    Implements ICloneable
    Implements IDisposable
    ''' <summary>
    ''' Position occupies bytes 0 to 11 and color starts at byte 12, the offset AppendAlignedElement
    ''' gives the COLOR input element. Sequential layout keeps that order in memory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure Vertex
        Public position As Vector3
        Public color As Vector4
        Public Shared AppendAlignedElement As Integer = 12
    End Structure

    ''' <summary>
    ''' Written byte for byte into the constant buffer: two Vector4 values (32 bytes) plus three
    ''' matrices (192 bytes) make 224 bytes, a multiple of 16 as Direct3D 11 constant buffers
    ''' require. The field order fixes the offsets, so the HLSL cbuffer must declare the same order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure MatrixBuffer
        Public camera As Vector4
        Public eye As Vector4
        Public world As Matrix
        Public view As Matrix
        Public projection As Matrix
    End Structure

    Private Property VertexShader As VertexShader
        Get
            Return m_VertexShader
        End Get
        Set(ByVal value As VertexShader)
            m_VertexShader = value
        End Set
    End Property

    Private Property PixelShader As PixelShader
        Get
            Return m_PixelShader
        End Get
        Set(ByVal value As PixelShader)
            m_PixelShader = value
        End Set
    End Property

    Private Property Layout As InputLayout
        Get
            Return m_Layout
        End Get
        Set(ByVal value As InputLayout)
            m_Layout = value
        End Set
    End Property

    Private Property ConstantMatrixBuffer As Buffer
        Get
            Return m_ConstantMatrixBuffer
        End Get
        Set(ByVal value As Buffer)
            m_ConstantMatrixBuffer = value
        End Set
    End Property

    Private m_VertexShader As VertexShader
    Private m_PixelShader As PixelShader
    Private m_Layout As InputLayout
    Private m_ConstantMatrixBuffer As Buffer

    Public Sub New()


    End Sub

    Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
        Return InitializeShader(device, windowHandler, "color.vs", "color.ps")
    End Function

    Public Sub Shuddown()
        ShuddownShader()
    End Sub

    ''' <summary>
    ''' Returns False without drawing when the constant buffer could not be filled; otherwise binds
    ''' the shaders and draws indexCount indices.
    ''' </summary>
    Public Function Render(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        If Not SetShaderParameters(deviceContext, worldMatrix, viewMatrix, projectionMatrix, camera, eye) Then
            Return False
        End If

        RenderShader(deviceContext, indexCount)
        Return True
    End Function

    Private Sub RenderShader(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer)
        ' Clears the geometry stage so a geometry shader left bound on this context, such as one
        ' set by ColorShaderW, is not applied to these vertices.
        deviceContext.InputAssembler.InputLayout = Layout
        deviceContext.VertexShader.Set(VertexShader)
        deviceContext.GeometryShader.Set(Nothing)
        deviceContext.PixelShader.Set(PixelShader)
        ' Starts at index 0 with base vertex 0 of whatever vertex and index buffers the caller
        ' bound.
        deviceContext.DrawIndexed(indexCount, 0, 0)
    End Sub

    Private Function SetShaderParameters(ByVal deviceContext As DeviceContext, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        Try
            ' The matrices arrive by value, so transposing changes only these local copies. The
            ' transpose turns SharpDX's row-major matrices into the column-major packing HLSL
            ' reads by default.
            worldMatrix.Transpose()
            viewMatrix.Transpose()
            projectionMatrix.Transpose()
            Dim mappedResource As DataStream
            ' WriteDiscard hands back a fresh region and drops the previous contents, so the whole
            ' structure is rewritten on every call. This map relies on the buffer's Dynamic usage
            ' and CPU write access.
            deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

            Dim matrixData = New ColorShader.MatrixBuffer()
            matrixData.camera = camera
            matrixData.eye = eye
            matrixData.world = worldMatrix
            matrixData.view = viewMatrix
            matrixData.projection = projectionMatrix

            mappedResource.Write(matrixData)
            ' The buffer must be unmapped before the GPU can use it in the draw that follows.
            deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

            Dim bufferNumber As Integer = 0
            deviceContext.VertexShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub ShuddownShader()
        ' Each object is checked for Nothing and reset after disposal, so this works after a
        ' partial Initialize, and a second call does nothing more.
        If ConstantMatrixBuffer IsNot Nothing Then
            ConstantMatrixBuffer.Dispose()
            Me.ConstantMatrixBuffer = Nothing
        End If

        If Layout IsNot Nothing Then
            Layout.Dispose()
            Me.Layout = Nothing
        End If

        If PixelShader IsNot Nothing Then
            PixelShader.Dispose()
            Me.PixelShader = Nothing
        End If

        If VertexShader IsNot Nothing Then
            VertexShader.Dispose()
            Me.VertexShader = Nothing
        End If
    End Sub

    Private Function InitializeShader(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal vsFileName As String, ByVal psFileName As String) As Boolean
        Try

            vsFileName = SystemConfiguration.ShadersFilePath & vsFileName
            psFileName = SystemConfiguration.ShadersFilePath & psFileName

            ' Compile the vertex shader code.
            Dim vertexShaderByteCode = ShaderBytecode.Compile(My.Resources.colorvs, "ColorVertexShader", "vs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
            ' Compile the pixel shader code.
            Dim pixelShaderByteCode = ShaderBytecode.Compile(My.Resources.colorps, "ColorPixelShader", "ps_4_0", ShaderFlags.None, EffectFlags.None, "unknown")

            ' Create the vertex shader from the buffer.
            VertexShader = New VertexShader(device, vertexShaderByteCode, Nothing)

            ' Create the pixel shader from the buffer.
            PixelShader = New PixelShader(device, pixelShaderByteCode, Nothing)

            ' Now setup the layout of the data that goes into the shader.
            ' This setup needs to match the VertexType stucture in the ModelClass and in the shader.
            Dim inputElements = New InputElement() {New InputElement("POSITION", 0, Format.R32G32B32_Float, 0, 0, InputClassification.PerVertexData, 0), New InputElement("COLOR", 0, Format.R32G32B32A32_Float, Vertex.AppendAlignedElement, 0, InputClassification.PerVertexData, 0)}
            ' The layout is checked against the compiled vertex shader's input signature, so it
            ' has to be created before that bytecode is disposed just below.
            Layout = New InputLayout(device, SharpDX.D3DCompiler.ShaderSignature.GetInputSignature(vertexShaderByteCode), inputElements)
            ' Release the vertex and pixel shader buffers, since they are no longer needed.
            vertexShaderByteCode.Dispose()
            pixelShaderByteCode.Dispose()

            ' Setup the description of the dynamic matrix constant buffer that is in the vertex shader.
            Dim matrixBufferDesc = New BufferDescription()
            matrixBufferDesc.Usage = ResourceUsage.Dynamic
            matrixBufferDesc.SizeInBytes = SharpDX.Utilities.SizeOf(Of MatrixBuffer)()
            matrixBufferDesc.BindFlags = BindFlags.ConstantBuffer
            matrixBufferDesc.CpuAccessFlags = CpuAccessFlags.Write
            matrixBufferDesc.OptionFlags = ResourceOptionFlags.None
            matrixBufferDesc.StructureByteStride = 0

            ' Create the constant buffer pointer so we can access the vertex shader constant buffer from within this class.
            ConstantMatrixBuffer = New Buffer(device, matrixBufferDesc)

            Return True
        Catch ex As Exception
            ' Failure is shown to the user and returned as False. Objects created before the error
            ' stay assigned and are released by Shuddown.
            MessageBox.Show("Error initializing shader. Error is " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' MemberwiseClone copies references, so the clone shares the same shaders, layout and buffer;
    ''' releasing them through either object affects both.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Disposes all four objects directly, so it expects each of them to exist, that is, after a
    ''' successful Initialize and before Shuddown.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        'dispose all objects in the class that are not direct copies
        'objects that are copies should be set to nothing
        Me.m_VertexShader.Dispose()
        Me.m_PixelShader.Dispose()
        Me.m_Layout.Dispose()
        Me.m_ConstantMatrixBuffer.Dispose()
    End Sub
End Class
End Namespace
