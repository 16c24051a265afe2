' Draws indexed position-and-color geometry through a vertex shader, a pixel shader and one of two
' geometry shaders, all compiled at start-up from embedded HLSL resources. Initialize always
' builds the wide geometry shader. It builds the dashed one only when
' SystemConfiguration.UseDashedSelectionLines is set at that moment, and also creates the input
' layout and one dynamic constant buffer. RenderWide and RenderDashed differ only in which
' geometry shader they bind. Each refills the shared constant buffer with the transposed matrices
' and the camera and eye vectors, binds it to slot 0 of both the vertex and geometry stages, and
' then draws. The caller must call Initialize and bind the vertex and index buffers first.
Imports System.Runtime.InteropServices
Imports SharpDX.Direct3D11
Imports SharpDX.DXGI
Imports SharpDX
Imports SharpDX.D3DCompiler
Imports SharpDX.Direct3D
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
''' <summary>
''' The ColorShaderW class represents the shader used to produce wide line geometry
''' </summary>
''' <remarks></remarks>
Public Class ColorShaderW
    Implements ICloneable
    Implements IDisposable
    ''' <summary>
    ''' Has the same layout as ColorShader.Vertex: color starts at byte 12, after the three-float
    ''' position.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure Vertex
        Public position As Vector3
        Public color As Vector4
        Public Shared AppendAlignedElement As Integer = 12
    End Structure

    ''' <summary>
    ''' Has the same fields in the same order as ColorShader.MatrixBuffer, 224 bytes in all.
    ''' InitializeShader sizes the buffer from ColorShader's structure while the render methods
    ''' write this one, so the two must stay identical.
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

    Private Property GeometryShaderWide As GeometryShader
        Get
            Return m_GeometryShaderWide
        End Get
        Set(ByVal value As GeometryShader)
            m_GeometryShaderWide = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless dashed selection lines were enabled when Initialize ran.
    ''' </summary>
    Private Property GeometryShaderDashed As GeometryShader
        Get
            Return m_GeometryShaderDashed
        End Get
        Set(ByVal value As GeometryShader)
            m_GeometryShaderDashed = value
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
    Private m_GeometryShaderWide As GeometryShader
    Private m_GeometryShaderDashed As GeometryShader
    Private m_Layout As InputLayout
    Private m_ConstantMatrixBuffer As Buffer

    Public Sub New()


    End Sub

    Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
        Return InitializeShader(device, windowHandler, "color.vs", "color.ps", "color.gs")
    End Function

    Public Sub Shuddown()
        ShuddownShader()
    End Sub

    Public Function RenderWide(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        If Not SetShaderParametersWide(deviceContext, worldMatrix, viewMatrix, projectionMatrix, camera, eye) Then
            Return False
        End If

        RenderShaderWide(deviceContext, indexCount)
        Return True
    End Function

    ''' <summary>
    ''' Works the same as RenderWide apart from the geometry shader bound; the constant buffer
    ''' receives identical contents.
    ''' </summary>
    Public Function RenderDashed(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        If Not SetShaderParametersDashed(deviceContext, worldMatrix, viewMatrix, projectionMatrix, camera, eye) Then
            Return False
        End If

        RenderShaderDashed(deviceContext, indexCount)
        Return True
    End Function

    Private Sub RenderShaderWide(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer)
        deviceContext.InputAssembler.InputLayout = Layout
        deviceContext.VertexShader.Set(VertexShader)
        ' Replaces whatever geometry shader is bound on the context; ColorShader clears it again
        ' for its own draws.
        deviceContext.GeometryShader.Set(GeometryShaderWide)
        deviceContext.PixelShader.Set(PixelShader)
        deviceContext.DrawIndexed(indexCount, 0, 0)
    End Sub

    Private Sub RenderShaderDashed(ByVal deviceContext As DeviceContext, ByVal indexCount As Integer)
        deviceContext.InputAssembler.InputLayout = Layout
        deviceContext.VertexShader.Set(VertexShader)
        ' When GeometryShaderDashed is Nothing this unbinds the geometry stage, so the draw runs
        ' with the vertex and pixel shaders only.
        deviceContext.GeometryShader.Set(GeometryShaderDashed)
        deviceContext.PixelShader.Set(PixelShader)
        deviceContext.DrawIndexed(indexCount, 0, 0)
    End Sub

    Private Function SetShaderParametersWide(ByVal deviceContext As DeviceContext, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        Try
            ' Transposes local copies only, since the arguments are passed by value, into the
            ' column-major order HLSL reads by default.
            worldMatrix.Transpose()
            viewMatrix.Transpose()
            projectionMatrix.Transpose()
            Dim mappedResource As DataStream
            ' WriteDiscard replaces the buffer contents wholesale, so the structure is rewritten
            ' in full on each call.
            deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

            Dim matrixData = New ColorShaderW.MatrixBuffer()
            matrixData.camera = camera
            matrixData.eye = eye
            matrixData.world = worldMatrix
            matrixData.view = viewMatrix
            matrixData.projection = projectionMatrix

            mappedResource.Write(matrixData)
            deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

            Dim bufferNumber As Integer = 0
            deviceContext.VertexShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
            ' The geometry shader gets the same buffer in its slot 0, so it can read the matrices
            ' and the camera and eye vectors too.
            deviceContext.GeometryShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Identical to SetShaderParametersWide. Both fill the one shared buffer, which holds the
    ''' values of whichever call ran last.
    ''' </summary>
    Private Function SetShaderParametersDashed(ByVal deviceContext As DeviceContext, ByVal worldMatrix As Matrix, ByVal viewMatrix As Matrix, ByVal projectionMatrix As Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean

        Try
            worldMatrix.Transpose()
            viewMatrix.Transpose()
            projectionMatrix.Transpose()
            Dim mappedResource As DataStream
            deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

            Dim matrixData = New ColorShaderW.MatrixBuffer()
            matrixData.camera = camera
            matrixData.eye = eye

            matrixData.world = worldMatrix
            matrixData.view = viewMatrix
            matrixData.projection = projectionMatrix

            mappedResource.Write(matrixData)
            deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

            Dim bufferNumber As Integer = 0
            deviceContext.VertexShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
            deviceContext.GeometryShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Null checks and resets mean that repeated calls, or calls after a partial Initialize,
    ''' release only what still exists.
    ''' </summary>
    Private Sub ShuddownShader()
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

        If GeometryShaderWide IsNot Nothing Then
            GeometryShaderWide.Dispose()
            Me.GeometryShaderWide = Nothing
        End If

        If GeometryShaderDashed IsNot Nothing Then
            GeometryShaderDashed.Dispose()
            Me.GeometryShaderDashed = Nothing
        End If
    End Sub

    Private Function InitializeShader(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal vsFileName As String, ByVal psFileName As String, ByVal gsFileName As String) As Boolean
        Try

            vsFileName = SystemConfiguration.ShadersFilePath & vsFileName
            psFileName = SystemConfiguration.ShadersFilePath & psFileName
            gsFileName = SystemConfiguration.ShadersFilePath & gsFileName

            ' Compile the vertex shader code.
            Dim vertexShaderByteCode = ShaderBytecode.Compile(My.Resources.colorvs, "ColorVertexShader", "vs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
            ' Compile the pixel shader code.
            Dim pixelShaderByteCode = ShaderBytecode.Compile(My.Resources.colorps, "ColorPixelShader", "ps_4_0", ShaderFlags.None, EffectFlags.None, "unknown")

            ' Compile the geometry shader code.
            Dim geometryShaderWideByteCode = ShaderBytecode.Compile(My.Resources.colorgs, "GSWIDE", "gs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
            ' Stays Nothing when dashed lines are off; the later creation and disposal steps test
            ' the same setting before touching it.
            Dim geometryShaderDashedByteCode As CompilationResult = Nothing

            ' Both geometry shaders compile from the same colorgs resource with the gs_4_0
            ' profile, selected by entry point: GSWIDE above, GSDASHED here.
            If SystemConfiguration.UseDashedSelectionLines Then
                geometryShaderDashedByteCode = ShaderBytecode.Compile(My.Resources.colorgs, "GSDASHED", "gs_4_0", ShaderFlags.None, EffectFlags.None, "unknown")
            End If


            ' Create the vertex shader from the buffer.
            VertexShader = New VertexShader(device, vertexShaderByteCode, Nothing)

            ' Create the geometry shader from the buffer.
            GeometryShaderWide = New GeometryShader(device, geometryShaderWideByteCode, Nothing)

            ' Create an additional geometry shader for dashed selection
            If SystemConfiguration.UseDashedSelectionLines Then
                GeometryShaderDashed = New GeometryShader(device, geometryShaderDashedByteCode, Nothing)
            End If

            ' Create the pixel shader from the buffer.
            PixelShader = New PixelShader(device, pixelShaderByteCode, Nothing)

            ' Now setup the layout of the data that goes into the shader.
            ' This setup needs to match the VertexType stucture in the ModelClass and in the shader.
            Dim inputElements = New InputElement() {New InputElement("POSITION", 0, Format.R32G32B32_Float, 0, 0, InputClassification.PerVertexData, 0), New InputElement("COLOR", 0, Format.R32G32B32A32_Float, ColorShader.Vertex.AppendAlignedElement, 0, InputClassification.PerVertexData, 0)}
            ' Built from the vertex shader's input signature before that bytecode is disposed
            ' below. It uses ColorShader's color offset of 12, which equals this class's own
            ' Vertex offset.
            Layout = New InputLayout(device, SharpDX.D3DCompiler.ShaderSignature.GetInputSignature(vertexShaderByteCode), inputElements)
            ' Release the vertex, pixel and geometry shader buffers, since they are no longer needed.
            vertexShaderByteCode.Dispose()
            pixelShaderByteCode.Dispose()
            geometryShaderWideByteCode.Dispose()
            If SystemConfiguration.UseDashedSelectionLines Then
                geometryShaderDashedByteCode.Dispose()
            End If

            ' Setup the description of the dynamic matrix constant buffer that is in the vertex shader.
            Dim matrixBufferDesc = New BufferDescription()
            matrixBufferDesc.Usage = ResourceUsage.Dynamic
            ' Takes the size of ColorShader.MatrixBuffer, 224 bytes, matching this class's
            ' MatrixBuffer that the render methods write.
            matrixBufferDesc.SizeInBytes = SharpDX.Utilities.SizeOf(Of ColorShader.MatrixBuffer)()
            matrixBufferDesc.BindFlags = BindFlags.ConstantBuffer
            matrixBufferDesc.CpuAccessFlags = CpuAccessFlags.Write
            matrixBufferDesc.OptionFlags = ResourceOptionFlags.None
            matrixBufferDesc.StructureByteStride = 0

            ' Create the constant buffer pointer so we can access the vertex shader constant buffer from within this class.
            ConstantMatrixBuffer = New Buffer(device, matrixBufferDesc)

            Return True
        Catch ex As Exception
            ' Reports the error and returns False; anything created before it remains and is
            ' released by Shuddown or Dispose.
            MessageBox.Show("Error initializing shader. Error is " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shallow copy: the clone shares every shader, the layout and the buffer, so shutting down
    ''' either object disposes GPU objects the other still references.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Releases every resource that is not Nothing, geometry shaders included.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        'dispose all objects in the class that are not direct copies
        'objects that are copies should be set to nothing
        ShuddownShader()
    End Sub
End Class
End Namespace
