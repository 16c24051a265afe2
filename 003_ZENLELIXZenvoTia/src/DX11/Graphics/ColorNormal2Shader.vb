' Draws indexed geometry whose vertices carry a position, a normal and two colours, using a vertex
' shader and a pixel shader compiled at start-up from embedded HLSL resources. Initialize must run
' first. It creates the two shaders, an input layout that maps the Vertex structure onto the
' shader inputs, and a dynamic constant buffer sized to MatrixBuffer. Each Render call refills
' that buffer with the camera and eye vectors and the transposed world, view and projection
' matrices, binds it to vertex-shader slot 0, then sets the layout and shaders and issues the
' draw. Shuddown or Dispose releases the GPU objects.
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Runtime.InteropServices
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI

Namespace DX11.Graphics
	Public Class ColorNormal2Shader : Implements ICloneable, IDisposable
		''' <summary>
		''' Managed image of one vertex, sized 12 + 12 + 16 + 16 bytes. Each vertex is therefore 56
		''' bytes, and the caller's vertex buffer stride must match.
		''' </summary>
		Friend Structure Vertex
			Public position As Vector3
			Public normal As Vector3
			Public color As Vector4
			Public color2 As Vector4

			''' <summary>
			''' Byte offsets of normal, color and color2 inside Vertex, used as AlignedByteOffset in
			''' the input layout: 12 follows the three-float position, 24 = 12 + 12 follows the
			''' normal, and 40 = 24 + 16 follows the first colour. These are Shared and writable, so
			''' changing one moves that element for every layout created afterwards.
			''' </summary>
			Public Shared AppendAlignedElement As Integer = 12
			Public Shared AppendAlignedElement2 As Integer = 24
			Public Shared AppendAlignedElement3 As Integer = 40
		End Structure
		''' <summary>
		''' Constant-buffer contents in the order the shader reads them: two 16-byte vectors, then
		''' three 64-byte matrices. That is 224 bytes in all, a multiple of 16 as Direct3D constant
		''' buffers require.
		''' </summary>
		Friend Structure MatrixBuffer
			Public camera As Vector4  '16
			Public eye As Vector4  '16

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
		''' Returns the result of InitializeShader: True once both shaders, the layout and the
		''' constant buffer exist, or False after the error message has been shown.
		''' </summary>
		Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr) As Boolean
			Return InitializeShader(device, windowHandler, "color.vs", "color.ps")
		End Function

		Public Sub Shuddown()
			ShuddownShader()
		End Sub

		''' <summary>
		''' Draws nothing and returns False when the constant buffer could not be filled. Vertex
		''' buffers, index buffers and primitive topology are not set here, so the caller must bind
		''' them before calling.
		''' </summary>
		Public Function Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix,
						   ByVal projectionMatrix As SharpDX.Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean
			'Set the shader parameters that it will use for rendering.
			If Not SetShaderParameters(deviceContext, worldMatrix, viewMatrix, projectionMatrix, camera, eye) Then
				Return False
			End If

			'RenderModel the prepared buffers with the shader.
			RenderShader(deviceContext, indexCount)
			Return True
		End Function

		''' <summary>
		''' Draws indexCount indices, starting at the first index of the bound index buffer with no
		''' base-vertex offset, through the layout and shaders created by InitializeShader.
		''' </summary>
		Private Sub RenderShader(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer)
			'Set the vertex input layout
			deviceContext.InputAssembler.InputLayout = Layout

			'Set the vertex and pixel shaders that will be used to render this triangle
			deviceContext.VertexShader.[Set](VertexShader)
			' Clears any geometry shader left bound by an earlier pass, so vertices go straight
			' from this vertex shader to rasterisation.
			deviceContext.GeometryShader.[Set](Nothing)
			deviceContext.PixelShader.[Set](PixelShader)

			'RenderModel the triangle
			deviceContext.DrawIndexed(indexCount, 0, 0)
		End Sub

		Private Function SetShaderParameters(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix,
										 ByVal projectionMatrix As SharpDX.Matrix, ByVal camera As Vector4, ByVal eye As Vector4) As Boolean
			' SharpDX matrices are row-major while HLSL reads constant-buffer matrices
			' column-major by default, so each one is transposed first. Matrix is a structure
			' passed ByVal, so only these local copies change, not the caller's.
			Try
				'Transpose the matrices to prepare them for the shader.
				worldMatrix.Transpose()
				viewMatrix.Transpose()
				projectionMatrix.Transpose()

				'Lock the constant buffer so it can be written to.
				Dim mappedResource As DataStream
				' WriteDiscard returns fresh memory and drops the previous contents, which the
				' Dynamic usage and CPU write flag set in InitializeShader permit. The whole
				' structure is therefore rewritten on every call.
				deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

				'Copy the matrices into the constant buffer.
				Dim bufferData As MatrixBuffer
				bufferData.camera = camera
				bufferData.eye = eye
				bufferData.world = worldMatrix
				bufferData.view = viewMatrix
				bufferData.projection = projectionMatrix
				' Copies the structure's bytes to the start of the mapped memory in declaration
				' order, which is the order MatrixBuffer lays out.
				mappedResource.Write(bufferData)

				'Unlock the constant buffer.
				deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

				'Set the position of the constant buffer in the vertex shader.
				Dim bufferNumber As Integer = 0

				'Finally set the constant buffer in the vertex shader with the updated values.
				deviceContext.VertexShader.SetConstantBuffer(bufferNumber, ConstantMatrixBuffer)
				Return True
			Catch ex As Exception
				' Any exception ends in False, which Render treats as a reason to skip the draw.
				Return False
			End Try
		End Function


		''' <summary>
		''' Releases the objects in reverse creation order and sets each to Nothing. A second call,
		''' or one after a failed Initialize, skips whatever is already gone.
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
		''' Compiles the embedded colorNvs2 and colorNps2 sources with entry points
		''' ColorVertexShader and ColorPixelShader at shader model 4.0, builds the input layout
		''' against the vertex shader, then creates the constant buffer.
		''' </summary>
		Private Function InitializeShader(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal vsFileName As String, ByVal psFileName As String) As Boolean
			Try
				vsFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & "colorNvs2.txt"
				psFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & "colorNps2.txt"

				Dim vertexShaderByteCode = ShaderBytecode.Compile(My.Resources.colorNvs2, "ColorVertexShader", "vs_4_0",
														 ShaderFlags.None, EffectFlags.None, "unknown")
				Dim pixelShaderByteCode = ShaderBytecode.Compile(My.Resources.colorNps2, "ColorPixelShader", "ps_4_0",
														 ShaderFlags.None, EffectFlags.None, "unknown")

				VertexShader = New SharpDX.Direct3D11.VertexShader(device, vertexShaderByteCode)
				PixelShader = New SharpDX.Direct3D11.PixelShader(device, pixelShaderByteCode)

				'MUST BE IN SAME ORDER THAT THEY ARE DECLARED IN THE SHADER
				Dim inputElements = New InputElement() {
								New InputElement() With {.SemanticName = "POSITION", .Format = Format.R32G32B32_Float, .SemanticIndex = 0, .AlignedByteOffset = 0, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0},
								New InputElement() With {.SemanticName = "NORMAL", .Format = Format.R32G32B32_Float, .SemanticIndex = 0, .AlignedByteOffset = ColorNormal2Shader.Vertex.AppendAlignedElement, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0},
								New InputElement() With {.SemanticName = "COLOR", .Format = Format.R32G32B32A32_Float, .SemanticIndex = 0, .AlignedByteOffset = ColorNormal2Shader.Vertex.AppendAlignedElement2, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0},
								New InputElement() With {.SemanticName = "TEXCOORD", .Format = Format.R32G32B32A32_Float, .SemanticIndex = 0, .AlignedByteOffset = ColorNormal2Shader.Vertex.AppendAlignedElement3, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0}
							}

				' The input signature comes from the compiled vertex shader so Direct3D can match
				' these four elements to the shader's inputs. The second colour travels under the
				' TEXCOORD semantic at offset 40.
				Layout = New SharpDX.Direct3D11.InputLayout(device, ShaderSignature.GetInputSignature(vertexShaderByteCode), inputElements)
				' Bytecode is needed only to create the shaders and the layout, so it is released
				' here.
				vertexShaderByteCode.Dispose()
				pixelShaderByteCode.Dispose()


				' Sizing from MatrixBuffer keeps the buffer and the write in SetShaderParameters
				' the same size. Dynamic usage with CPU write access is what MapSubresource with
				' WriteDiscard needs.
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
		''' MemberwiseClone copies references only, so the clone shares the same shaders, layout and
		''' buffer. Disposing either instance releases them for both.
		''' </summary>
		Public Function Clone() As Object Implements ICloneable.Clone
			Return MemberwiseClone()
		End Function

		''' <summary>
		''' Disposes each non-null GPU object; the fields keep their references afterwards.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If m_VertexShader IsNot Nothing Then m_VertexShader.Dispose()
			If m_PixelShader IsNot Nothing Then m_PixelShader.Dispose()
			If m_Layout IsNot Nothing Then m_Layout.Dispose()
			If m_ConstantMatrixBuffer IsNot Nothing Then m_ConstantMatrixBuffer.Dispose()
		End Sub

	End Class
End Namespace
