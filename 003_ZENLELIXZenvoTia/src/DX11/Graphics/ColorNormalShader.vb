' Draws lit, coloured geometry whose vertices carry a position, a normal and one colour, with
' shaders compiled from embedded HLSL resources. Initialize stores the Graphics object that holds
' the lighting and back-face settings, then creates the shaders, the input layout and a dynamic
' constant buffer. Each Render call packs the camera, focus, transposed matrices, flag vectors,
' colours and two light directions into MatrixBuffer, binds it to both shader stages, and draws.
' The two light directions are rebuilt on every call from the camera's position and focus, plus
' plan and elevation offsets in degrees, so the lights turn with the view.
Imports SharpDX
Imports SharpDX.Direct3D11
Imports System.Runtime.InteropServices
Imports SharpDX.D3DCompiler
Imports SharpDX.DXGI
Imports ZENLELIX.ZenvoTia.DX11.System.System
Namespace DX11.Graphics
	Partial Public Class ColorNormalShader : Implements ICloneable, IDisposable
		''' <summary>
		''' Source of every lighting setting read during rendering, and set only by Initialize. A
		''' Render before Initialize throws inside SetShaderParameters and returns False.
		''' </summary>
		Private Property Graphics As ZENLELIX.ZenvoTia.DX11.Graphics.Graphics
		''' <summary>
		''' One vertex is 12 + 12 + 16 = 40 bytes. The input layout reaches the same offsets, 12 and
		''' 24, through AppendAligned instead of reading the Shared fields below.
		''' </summary>
		Friend Structure Vertex
			Public position As Vector3
			Public normal As Vector3
			Public color As Vector4
			Public Shared AppendAlignedElement As Integer = 12
			Public Shared AppendAlignedElement2 As Integer = 24
		End Structure
		''' <summary>
		''' Constant-buffer image read by both shaders: two vectors, three matrices, then seven
		''' vectors, giving 32 + 192 + 112 = 336 bytes, a multiple of 16. Field order must match the
		''' HLSL declaration, because the bytes are copied in this order.
		''' </summary>
		Friend Structure MatrixBuffer
			Public camera As Vector4  '16
			Public focus As Vector4  '16
			Public world As Matrix '4 vectors of 4 floats = 64 bytes
			Public view As Matrix
			Public projection As Matrix
			Public settings As Vector4
			Public settings2 As Vector4
			Public backColor As Vector4
			Public SpecularLightDirection As Vector4
			Public DirectionalLightDirection As Vector4
			Public lightDarkness As Vector4
			Public MaterialDiffuse As Vector4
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
		''' Stores inGraphics for the later Render calls, then builds the GPU objects. Returns False
		''' if that build fails.
		''' </summary>
		Public Function Initialize(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal inGraphics As ZENLELIX.ZenvoTia.DX11.Graphics.Graphics) As Boolean
			Graphics = inGraphics
			Return InitializeShader(device, windowHandler, "color.vs", "color.ps")
		End Function

		Public Sub Shuddown()
			ShuddownShader()
		End Sub

		''' <summary>
		''' isSelected reaches the shader as 1 or 0 in settings2.Y. Nothing is drawn when
		''' SetShaderParameters fails, and the caller must already have bound the vertex buffer, the
		''' index buffer and the topology.
		''' </summary>
		Public Function Render(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix, ByVal projectionMatrix As SharpDX.Matrix, ByVal camera As Vector4, ByVal eye As Vector4, ByVal isSelected As Boolean) As Boolean
			'Set the shader parameters that it will use for rendering.
			If Not SetShaderParameters(deviceContext, worldMatrix, viewMatrix, projectionMatrix, camera, eye, isSelected) Then
				Return False
			End If

			'RenderModel the prepared buffers with the shader.
			RenderShader(deviceContext, indexCount)
			Return True
		End Function

		''' <summary>
		''' Draws indexCount indices from index 0 with no base-vertex offset, using the buffers the
		''' caller bound.
		''' </summary>
		Private Sub RenderShader(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal indexCount As Integer)
			'Set the vertex input layout
			deviceContext.InputAssembler.InputLayout = Layout

			'Set the vertex and pixel shaders that will be used to render this triangle
			deviceContext.VertexShader.[Set](VertexShader)
			' Clears any geometry shader left bound by an earlier pass.
			deviceContext.GeometryShader.[Set](Nothing)
			deviceContext.PixelShader.[Set](PixelShader)

			'RenderModel the triangle
			deviceContext.DrawIndexed(indexCount, 0, 0)
		End Sub

		''' <summary>
		''' Fills the constant buffer from the matrices and the light settings of Graphics and binds it
		''' to slot 0 of the vertex and pixel shaders. settings = (back-face colour, directional,
		''' specular, darkness flags); settings2 = (material flag, selected, both faces, 0);
		''' lightDarkness = (ambient factor, specular power, 0, 0).
		''' </summary>
		Private Function SetShaderParameters(ByVal deviceContext As SharpDX.Direct3D11.DeviceContext, ByVal worldMatrix As SharpDX.Matrix, ByVal viewMatrix As SharpDX.Matrix,
										 ByVal projectionMatrix As SharpDX.Matrix, ByVal camera As Vector4, ByVal eye As Vector4, ByVal isSelected As Boolean) As Boolean
			' The matrices are transposed for HLSL's default column-major constant-buffer packing.
			' Only the ByVal copies change, not the caller's matrices.
			Try
				worldMatrix.Transpose()
				viewMatrix.Transpose()
				projectionMatrix.Transpose()

				Dim mappedResource As DataStream = Nothing
				' WriteDiscard drops the old contents, so every field below must be written on
				' each call.
				deviceContext.MapSubresource(ConstantMatrixBuffer, MapMode.WriteDiscard, SharpDX.Direct3D11.MapFlags.None, mappedResource)

				Dim bufferData As MatrixBuffer
				bufferData.camera = camera
				bufferData.focus = eye
				bufferData.world = worldMatrix
				bufferData.view = viewMatrix
				bufferData.projection = projectionMatrix
				With Graphics
					bufferData.settings = New Vector4(.UseBackFaceColor, .UseDirectionalLight, .UseSpecularLight, .UseLightDarkness)
					' Booleans become 1 or 0 so the shader can test them as floats, and the fourth
					' component is filled with 0.
					bufferData.settings2 = New Vector4(.UseMaterialForLighting, If(isSelected, 1, 0), If(.BackFaceRendering, 1, 0), 0)
					bufferData.backColor = .BackFaceColor
					' Both light directions are recomputed from the current camera on every call,
					' so moving the camera moves the lights with it.
					bufferData.SpecularLightDirection = PerformSpecularLightRotation()
					bufferData.DirectionalLightDirection = PerformLightRotationVector(.DirectionalLightPlan, .DirectionalLightElevation)
					bufferData.lightDarkness = New Vector4(.AmbientFactor, .SpecularPower, 0, 0)
					' Without a Light object, the diffuse colour falls back to opaque white (1, 1,
					' 1, 1).
					bufferData.MaterialDiffuse = If(.Light Is Nothing, New Vector4(1, 1, 1, 1), .Light.DiffuseColor)
				End With
				mappedResource.Write(bufferData)
				deviceContext.UnmapSubresource(ConstantMatrixBuffer, 0)

				deviceContext.VertexShader.SetConstantBuffer(0, ConstantMatrixBuffer)
				deviceContext.PixelShader.SetConstantBuffer(0, ConstantMatrixBuffer)
				Return True
			Catch ex As Exception
				' Any exception, including a missing Graphics or buffer, ends in False, and Render
				' then skips the draw.
				Return False
			End Try
		End Function

		''' <summary>
		''' Returns the zero vector, with W = 0, when both specular offsets are 0. Otherwise it
		''' returns a unit direction with W = 1, built from the camera-minus-focus offsets and
		''' turned by SpecularLightPlan around the Z axis and by SpecularLightElevation away from
		''' it, both given in degrees.
		''' </summary>
		Private Function PerformSpecularLightRotation() As Vector4


			Dim offset As Vector4 = New Vector4(0, 0, 0, 0)

			If Graphics.SpecularLightPlan = 0 AndAlso Graphics.SpecularLightElevation = 0 Then Return offset

			Dim rhs As Double
			Dim camera As Vector3 = Graphics.Camera.GetPosition
			Dim focus As Vector3 = Graphics.Camera.GetFocus

			' rhs is the camera-to-focus distance, and RRHS below is that offset's length
			' projected onto the XY plane.
			rhs = Math.Sqrt(Math.Pow(CDbl(camera.X - focus.X), 2) + Math.Pow(CDbl(camera.Y - focus.Y), 2) + Math.Pow(CDbl(camera.Z - focus.Z), 2))
			Dim DDX As Double = camera.X - focus.X
			Dim DDY As Double = camera.Y - focus.Y
			Dim DDZ As Double = camera.Z - focus.Z
			Dim RRHS As Double

			RRHS = Math.Sqrt(Math.Pow(DDX, 2) + Math.Pow(DDY, 2))

			Dim lhs As Double
			Dim beta As Double = 0
			Dim angP As Double

			Try

				beta = Math.Acos(DDZ / rhs)
			Catch xx As Exception
				angP = angP
			End Try


			lhs = beta
			' angP comes from CalCulateAngle2 of the X and Y offsets, and beta from
			' CalCulateAngle2 of the Z offset and the XY length. lhs keeps beta before the
			' elevation is added.
			angP = CalCulateAngle2(camera.X - focus.X, camera.Y - focus.Y)
			beta = CalCulateAngle2(DDZ, RRHS)


			lhs = beta
			' Converts degrees to radians: a plan of 90 adds 90 × π / 180 ≈ 1.5708 to angP.
			angP += Graphics.SpecularLightPlan * Math.PI / 180
			beta += Graphics.SpecularLightElevation * Math.PI / 180
			' When the elevation pushes beta to -π or below, beta becomes the negated unadjusted
			' angle held in lhs. For example, with lhs = 0.5, an elevation of -200° gives -2.99
			' and is kept, while -220° gives -3.34 and so becomes -0.5.
			If beta <= (-Math.PI) Then
				beta = -lhs
			End If
			If beta >= Math.PI Then
				angP = angP
			End If

			' Converts spherical to Cartesian, with beta measured from +Z and angP around it.
			' Because sin² + cos² = 1 the result has unit length, and Abs keeps X and Y along angP
			' even for a negative beta. For example, beta = π/2 and angP = 0 give (1, 0, 0, 1).
			offset.X = Math.Abs(Math.Sin(beta)) * Math.Cos(angP)
			offset.Y = Math.Abs(Math.Sin(beta)) * Math.Sin(angP)
			offset.Z = Math.Cos(beta)
			offset.W = 1

			Return offset
		End Function


		''' <summary>
		''' Performs the same construction as PerformSpecularLightRotation, but takes the plan and
		''' elevation as arguments; SetShaderParameters passes the directional light's values. Plan
		''' and elevation both 0 again return the zero vector with W = 0.
		''' </summary>
		Private Function PerformLightRotationVector(ByVal Plan As Single, ByVal Elevation As Single) As Vector4
			Dim offset As Vector4 = New Vector4(0, 0, 0, 0)
			If Plan = 0 AndAlso Elevation = 0 Then Return offset

			Dim rhs As Double
			Dim camera As Vector3 = Graphics.Camera.GetPosition
			Dim focus As Vector3 = Graphics.Camera.GetFocus

			rhs = Math.Sqrt(Math.Pow(CDbl(camera.X - focus.X), 2) + Math.Pow(CDbl(camera.Y - focus.Y), 2) + Math.Pow(CDbl(camera.Z - focus.Z), 2))
			Dim DDX As Double = camera.X - focus.X
			Dim DDY As Double = camera.Y - focus.Y
			Dim DDZ As Double = camera.Z - focus.Z
			Dim RRHS As Double

			RRHS = Math.Sqrt(Math.Pow(DDX, 2) + Math.Pow(DDY, 2))

			Dim lhs As Double
			Dim beta As Double = 0
			Dim angP As Double

			Try

				beta = Math.Acos(DDZ / rhs)
			Catch xx As Exception
				angP = angP
			End Try


			lhs = beta
			angP = CalCulateAngle2(camera.X - focus.X, camera.Y - focus.Y)
			beta = CalCulateAngle2(DDZ, RRHS)


			lhs = beta
			' Plan and Elevation are in degrees and are added here as radians.
			angP += Plan * Math.PI / 180
			beta += Elevation * Math.PI / 180
			If beta <= (-Math.PI) Then
				beta = -lhs
			End If
			If beta >= Math.PI Then
				angP = angP
			End If

			offset.X = Math.Abs(Math.Sin(beta)) * Math.Cos(angP)
			offset.Y = Math.Abs(Math.Sin(beta)) * Math.Sin(angP)
			offset.Z = Math.Cos(beta)
			offset.W = 1

			Return offset
		End Function

		''' <summary>
		''' Releases the objects in reverse creation order and nulls each one, so repeated calls
		''' skip what is already released.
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
		''' Compiles the embedded colorNvs and colorNps sources at shader model 4.0, then creates
		''' the layout and the buffer. On an error it shows a message and returns False, and objects
		''' created before the error stay assigned.
		''' </summary>
		Private Function InitializeShader(ByVal device As SharpDX.Direct3D11.Device, ByVal windowHandler As IntPtr, ByVal vsFileName As String, ByVal psFileName As String) As Boolean
			Try
				vsFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & "colorNvs.txt"
				psFileName = ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration.ShadersFilePath & "colorNps.txt"

				Dim vertexShaderByteCode = ShaderBytecode.Compile(My.Resources.colorNvs, "ColorVertexShader", "vs_4_0",
														 ShaderFlags.None, EffectFlags.None, "unknown")
				Dim pixelShaderByteCode = ShaderBytecode.Compile(My.Resources.colorNps, "ColorPixelShader", "ps_4_0",
														 ShaderFlags.None, EffectFlags.None, "unknown")

				VertexShader = New SharpDX.Direct3D11.VertexShader(device, vertexShaderByteCode)
				PixelShader = New SharpDX.Direct3D11.PixelShader(device, pixelShaderByteCode)

				Dim alignment As Integer = -1

				'MUST BE IN SAME ORDER THAT THEY ARE DECLARED IN THE SHADER
				Dim inputElements = New InputElement() {
								New InputElement() With {.SemanticName = "POSITION", .Format = Format.R32G32B32_Float, .SemanticIndex = 0, .AlignedByteOffset = 0, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0},
								New InputElement() With {.SemanticName = "NORMAL", .Format = Format.R32G32B32_Float, .SemanticIndex = 0, .AlignedByteOffset = InputElement.AppendAligned, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0},
								New InputElement() With {.SemanticName = "COLOR", .Format = Format.R32G32B32A32_Float, .SemanticIndex = 0, .AlignedByteOffset = InputElement.AppendAligned, .Slot = 0, .Classification = InputClassification.PerVertexData, .InstanceDataStepRate = 0}
							}

				' AppendAligned places NORMAL right after POSITION at offset 12 and COLOR after
				' NORMAL at offset 24, matching the Vertex structure. The layout is checked
				' against the compiled vertex shader's input signature.
				Layout = New SharpDX.Direct3D11.InputLayout(device, ShaderSignature.GetInputSignature(vertexShaderByteCode), inputElements)
				' Bytecode is needed only to create the shaders and the layout, so it is released
				' here.
				vertexShaderByteCode.Dispose()
				pixelShaderByteCode.Dispose()

				' Sizing from MatrixBuffer keeps the buffer at 336 bytes, matching what
				' SetShaderParameters writes. Dynamic usage with CPU write access is required for
				' WriteDiscard mapping.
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
				MessageBox.Show("Error initializing shader. Error is " & ex.Message)
				Return False
			End Try

		End Function

		''' <summary>
		''' MemberwiseClone shares the GPU objects and the Graphics reference with the original, so
		''' disposing either instance releases the objects for both.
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
