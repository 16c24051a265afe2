' Renders indexed geometry using only the vertex positions. The vertex and pixel shaders are
' compiled at start-up from HLSL files under the configured shader folder, with entry points
' DepthVertexShader and DepthPixelShader. Initialize creates the shaders, a position-only input
' layout and a dynamic constant buffer that holds the three transformation matrices. Each Render
' call writes the transposed world, view and projection matrices into that buffer, binds it to
' vertex-shader slot 0, and draws. Shuddown and Dispose both release everything through
' ShuddownShader.
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Runtime.InteropServices
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI

Namespace DX11.Graphics
	Public Class DepthsShaderClass : Implements ICloneable, IDisposable

		''' <summary>
		''' Three 64-byte matrices make 192 bytes, a multiple of 16. Field order must match the
		''' shader's constant buffer, because the bytes are copied in this order.
		''' </summary>
		Friend Structure MatrixBuffer
			Public world As Matrix '4 vectors of 4 floats = 64 bytes
			Public view As Matrix
			Public projection As Matrix
		End Structure

		Private m_VertexShader As SharpDX.Direct3D11.VertexShader
		Private m_PixelShader As SharpDX.Direct3D11.PixelShader
		Private m_Layout As SharpDX.Direct3D11.InputLayout
		Private m_ConstantMatrixBuffer As SharpDX.Direct3D11.Buffer

		Private Property VertexShader As SharpDX.Direct3D11.VertexShader
			Get
				Return m_VertexShader
			End Get
			Set(value As SharpDX.Direct3D11.VertexShader)
				m_VertexShader = value
			End Set
		End Property

		Private Property PixelShader As SharpDX.Direct3D11.PixelShader
			Get
				Return m_PixelShader
			End Get
			Set(value As SharpDX.Direct3D11.PixelShader)
				m_PixelShader = value
			End Set
		End Property


		Private Property Layout As SharpDX.Direct3D11.InputLayout
			Get
				Return m_Layout
			End Get
			Set(value As SharpDX.Direct3D11.InputLayout)
				m_Layout = value
			End Set
		End Property


		Private Property ConstantMatrixBuffer As SharpDX.Direct3D11.Buffer
			Get
				Return m_ConstantMatrixBuffer
			End Get
			Set(value As SharpDX.Direct3D11.Buffer)
				m_ConstantMatrixBuffer = value
			End Set
		End Property

		''' <summary>
		''' These file names are relative; InitializeShader prefixes them with
		''' SystemConfiguration.ShadersFilePath.
		''' </summary>
		Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
			Return InitializeShader(device, windowHandler, "depth.vs", "depth.ps")
		End Function

		Public Sub Shuddown()
			ShuddownShader()
		End Sub

		''' <summary>
		''' Returns False without drawing when the constant buffer cannot be filled. The caller must
		''' already have bound the vertex buffer, the index buffer and the topology.
		''' </summary>
		Public Function Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix, ByVal projectionMatrix As SharpDX.Matrix) As Boolean
			'Set the shader parameters that it will use for rendering.
			If Not SetShaderParameters(deviceContext, worldMatrix, viewMatrix, projectionMatrix) Then
				Return False
			End If

			'RenderModel the prepared buffers with the shader.
			RenderShader(deviceContext, indexCount)
			Return True
		End Function

		''' <summary>
		''' Draws indexCount indices from index 0 with no base-vertex offset. The geometry-shader
		''' stage is not touched here, so whatever a previous pass left bound there stays bound for
		''' this draw.
		''' </summary>
		Private Sub RenderShader(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer)
			'Set the vertex input layout
			deviceContext.InputAssembler.InputLayout = Layout

			'Set the vertex and pixel shaders that will be used to render this triangle
			deviceContext.VertexShader.[Set](VertexShader)
			deviceContext.PixelShader.[Set](PixelShader)

			'RenderModel the triangle
			deviceContext.DrawIndexed(indexCount, 0, 0)
		End Sub

		Private Function SetShaderParameters(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix, ByVal projectionMatrix As SharpDX.Matrix) As Boolean
			' The matrices are transposed for HLSL's default column-major packing. Only the ByVal
			' copies change, not the caller's matrices.
			Try
				'Transpose the matrices to prepare them for the shader.
				worldMatrix.Transpose()
				viewMatrix.Transpose()
				projectionMatrix.Transpose()

				'Lock the constant buffer so it can be written to.
				Dim mappedResource As DataStream
				' WriteDiscard drops the previous contents and relies on the Dynamic usage and CPU
				' write flag chosen in InitializeShader.
				deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

				'Copy the matrices into the constant buffer.
				Dim bufferData As New MatrixBuffer
				' New MatrixBuffer starts zero-filled, and all three fields are then overwritten
				' before the write.
				bufferData.world = worldMatrix
				bufferData.view = viewMatrix
				bufferData.projection = projectionMatrix
				mappedResource.Write(bufferData)

				'Unlock the constant buffer.
				deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

				'Set the position of the constant buffer in the vertex shader.
				Dim bufferNumber As Integer = 0

				'Finally set the constant buffer in the vertex shader with the updated values.
				deviceContext.VertexShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
				Return True
			Catch ex As Exception

				' Any exception is swallowed here; Render reads False and skips the draw.
				Return False
			End Try
		End Function


		''' <summary>
		''' Releases the objects in reverse creation order and nulls each one, so a second call does
		''' nothing.
		''' </summary>
		Private Sub ShuddownShader()
			If Not ConstantMatrixBuffer Is Nothing Then
				ConstantMatrixBuffer.Dispose()
				ConstantMatrixBuffer = Nothing
			End If

			If Not Layout Is Nothing Then
				Layout.Dispose()
				Layout = Nothing
			End If

			If Not PixelShader Is Nothing Then
				PixelShader.Dispose()
				PixelShader = Nothing
			End If

			If Not VertexShader Is Nothing Then
				VertexShader.Dispose()
				VertexShader = Nothing
			End If
		End Sub

		''' <summary>
		''' CompileFromFile reads the source at run time, so both files must exist under
		''' ShadersFilePath. EnableStrictness makes the compiler reject legacy syntax.
		''' </summary>
		Private Function InitializeShader(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal vsFileName As String, ByVal psFileName As String) As Boolean
			Try
				vsFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & vsFileName
				psFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & psFileName

				Dim vertexShaderByteCode As CompilationResult = ShaderBytecode.CompileFromFile(vsFileName, "DepthVertexShader", "vs_4_0", ShaderFlags.EnableStrictness, EffectFlags.None, Nothing, Nothing)
				Dim pixelShaderByteCode As CompilationResult = ShaderBytecode.CompileFromFile(psFileName, "DepthPixelShader", "ps_4_0", ShaderFlags.EnableStrictness, EffectFlags.None, Nothing, Nothing)

				VertexShader = New SharpDX.Direct3D11.VertexShader(device, vertexShaderByteCode)
				PixelShader = New SharpDX.Direct3D11.PixelShader(device, pixelShaderByteCode)

				'MUST BE IN SAME ORDER THAT THEY ARE DECLARED IN THE SHADER
				Dim inputElements = New InputElement() {
								New InputElement() With {.SemanticName = "POSITION", .Format = Format.R32G32B32_Float, .SemanticIndex = 0, .AlignedByteOffset = 0, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0}
							}

				' Only POSITION at offset 0 is declared. Vertices may carry further data after it,
				' provided the caller binds the vertex buffer with the matching stride.
				Layout = New SharpDX.Direct3D11.InputLayout(device, ShaderSignature.GetInputSignature(vertexShaderByteCode), inputElements)
				' Bytecode is needed only to create the shaders and the layout, so it is released
				' here.
				vertexShaderByteCode.Dispose()
				pixelShaderByteCode.Dispose()


				' Sizing from MatrixBuffer keeps the buffer at 192 bytes, matching the write in
				' SetShaderParameters, and Dynamic usage with CPU write access allows WriteDiscard
				' mapping.
				Dim matrixBufferDesc = New BufferDescription() With {
							.Usage = SharpDX.Direct3D11.ResourceUsage.Dynamic,
							.SizeInBytes = SharpDX.Utilities.SizeOf(Of MatrixBuffer)(),
							.BindFlags = SharpDX.Direct3D11.BindFlags.ConstantBuffer,
							.CpuAccessFlags = SharpDX.Direct3D11.CpuAccessFlags.Write,
							.OptionFlags = ResourceOptionFlags.None,
							.StructureByteStride = 0}
				ConstantMatrixBuffer = New SharpDX.Direct3D11.Buffer(device, matrixBufferDesc)
				Return True
			Catch ex As Exception
				' Objects created before the failing step stay assigned until Shuddown or Dispose
				' releases them.
				MessageBox.Show("Error initializing shader. Error is " & ex.Message)
				Return False
			End Try

		End Function

		''' <summary>
		''' MemberwiseClone shares the GPU objects with the original, so disposing either instance
		''' releases them for both.
		''' </summary>
		Public Function Clone() As Object Implements ICloneable.Clone
			Return MemberwiseClone()
		End Function

		''' <summary>
		''' Goes through ShuddownShader, which also nulls the fields, so calling Dispose after
		''' Shuddown, or calling it twice, finds nothing left to release.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			ShuddownShader()
		End Sub

	End Class
End Namespace
