' Wraps a Direct3D 11 device and swap chain through SharpDX for one window, along with the render
' states a frame needs. Initialize reads the first adapter and output and picks a refresh rate
' that matches the configured size. It then creates the device, swap chain, views, depth/stencil,
' rasterizer and blend states, and finally sets the viewport and matrices, appending progress and
' failures to the caller's string array. Each frame, BeginScene clears, drawing toggles states
' through the TurnZBuffer, alpha-blending and depth-bias methods, and EndScene presents. The
' toggle methods use objects that Initialize creates, so they need a successful Initialize first;
' Shutdown or Dispose releases those objects.
Imports System.Runtime.InteropServices
Imports SharpDX
Imports SharpDX.DXGI
Imports SharpDX.Direct3D11
Imports SharpDX.Direct3D

Namespace DX11.Graphics
Public Class DX11
    Implements IDisposable


#Region "Properties"

    ''' <summary>
    ''' Cull mode written into every rasterizer state that TurnOnDepthBias and TurnOffDepthBias
    ''' build; None draws front and back faces alike.
    ''' </summary>
    Private CurrentCullMode As CullMode = CullMode.None

    Private m_VerticalSyncEnabled As Boolean
    Private Property VerticalSyncEnabled() As Boolean
        Get
            Return Me.m_VerticalSyncEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_VerticalSyncEnabled = value
        End Set
    End Property

    Private m_VideoCardMemory As Long
    Public Property VideoCardMemory() As Long
        Get
            Return Me.m_VideoCardMemory
        End Get
        Private Set(ByVal value As Long)
            Me.m_VideoCardMemory = value
        End Set
    End Property

    Private m_VideoCardDescription As String
    Public Property VideoCardDescription() As String
        Get
            Return Me.m_VideoCardDescription
        End Get
        Private Set(ByVal value As String)
            Me.m_VideoCardDescription = value
        End Set
    End Property

    Private m_SwapChain As SwapChain
    Public Property SwapChain() As SwapChain
        Get
            Return Me.m_SwapChain
        End Get
        Set(ByVal value As SwapChain)
            Me.m_SwapChain = value
        End Set
    End Property

    Private m_Device As SharpDX.Direct3D11.Device
    Public Property Device() As SharpDX.Direct3D11.Device
        Get
            Return Me.m_Device
        End Get
        Private Set(ByVal value As SharpDX.Direct3D11.Device)
            Me.m_Device = value
        End Set
    End Property

    Private m_DeviceContext As DeviceContext
    Public Property DeviceContext() As DeviceContext
        Get
            Return Me.m_DeviceContext
        End Get
        Private Set(ByVal value As DeviceContext)
            Me.m_DeviceContext = value
        End Set
    End Property

    Private m_RenderTargetView As RenderTargetView
    Public Property RenderTargetView() As RenderTargetView
        Get
            Return Me.m_RenderTargetView
        End Get
        Set(ByVal value As RenderTargetView)
            Me.m_RenderTargetView = value
        End Set
    End Property

    Private m_DepthStencilBuffer As Texture2D
    Public Property DepthStencilBuffer() As Texture2D
        Get
            Return Me.m_DepthStencilBuffer
        End Get
        Set(ByVal value As Texture2D)
            Me.m_DepthStencilBuffer = value
        End Set
    End Property

    Private m_DepthStencilState As DepthStencilState
    Public Property DepthStencilState() As DepthStencilState
        Get
            Return Me.m_DepthStencilState
        End Get
        Set(ByVal value As DepthStencilState)
            Me.m_DepthStencilState = value
        End Set
    End Property

    Private m_DepthStencilView As DepthStencilView
    Public Property DepthStencilView() As DepthStencilView
        Get
            Return Me.m_DepthStencilView
        End Get
        Set(ByVal value As DepthStencilView)
            Me.m_DepthStencilView = value
        End Set
    End Property

    Private m_RasterState As RasterizerState
    Public Property RasterState() As RasterizerState
        Get
            Return Me.m_RasterState
        End Get
        Set(ByVal value As RasterizerState)
            Me.m_RasterState = value
        End Set
    End Property

    Private m_ProjectionMatrix As SharpDX.Matrix
    Public Property ProjectionMatrix() As SharpDX.Matrix
        Get
            Return Me.m_ProjectionMatrix
        End Get
        Private Set(ByVal value As SharpDX.Matrix)
            Me.m_ProjectionMatrix = value
        End Set
    End Property

    Private m_WorldMatrix As SharpDX.Matrix
    Public Property WorldMatrix() As SharpDX.Matrix
        Get
            Return Me.m_WorldMatrix
        End Get
        Set(ByVal value As SharpDX.Matrix)
            Me.m_WorldMatrix = value
        End Set
    End Property
    Public Sub SetWorldMatrix(ByVal InMat As SharpDX.Matrix)
        Me.m_WorldMatrix = InMat
    End Sub

    Private m_OrthoMatrix As SharpDX.Matrix
    Public Property OrthoMatrix() As SharpDX.Matrix
        Get
            Return Me.m_OrthoMatrix
        End Get
        Private Set(ByVal value As SharpDX.Matrix)
            Me.m_OrthoMatrix = value
        End Set
    End Property

    Private m_DX As Single
    Public Property DX() As Single
        Get
            Return Me.m_DX
        End Get
        Set(ByVal value As Single)
            Me.m_DX = value
        End Set
    End Property

    Private m_DY As Single
    Public Property DY() As Single
        Get
            Return Me.m_DY
        End Get
        Set(ByVal value As Single)
            Me.m_DY = value
        End Set
    End Property


    Private m_depthDisabledStencilState As DepthStencilState
    Public Property depthDisabledStencilState() As DepthStencilState
        Get
            Return Me.m_depthDisabledStencilState
        End Get
        Set(ByVal value As DepthStencilState)
            Me.m_depthDisabledStencilState = value
        End Set
    End Property

    Private m_alphaEnableBlendingState As BlendState
    Public Property alphaEnableBlendingState() As BlendState
        Get
            Return Me.m_alphaEnableBlendingState
        End Get
        Set(ByVal value As BlendState)
            Me.m_alphaEnableBlendingState = value
        End Set
    End Property

    Private m_alphaDisableBlendingState As BlendState
    Public Property alphaDisableBlendingState() As BlendState
        Get
            Return Me.m_alphaDisableBlendingState
        End Get
        Set(ByVal value As BlendState)
            Me.m_alphaDisableBlendingState = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Initialize when it creates the swap chain and depth buffer (4 samples when True, 1
    ''' when False) and by every later rasterizer rebuild. Changing it after Initialize therefore
    ''' alters only the rasterizer state, not the buffers.
    ''' </summary>
    Private m_DoMultiSampling As Boolean
    Public Property DoMultiSampling() As Boolean
        Get
            Return Me.m_DoMultiSampling
        End Get
        Set(ByVal value As Boolean)
            Me.m_DoMultiSampling = value
        End Set
    End Property

    Private m_DoAntialisaing As Boolean
    Public Property DoAntialisaing() As Boolean
        Get
            Return Me.m_DoAntialisaing
        End Get
        Set(ByVal value As Boolean)
            Me.m_DoAntialisaing = value
        End Set
    End Property

    Private m_Graphics As Graphics
    Public Property DXGraphics() As Graphics
        Get
            Return Me.m_Graphics
        End Get
        Set(ByVal value As Graphics)
            Me.m_Graphics = value
        End Set
    End Property

    ''' <summary>
    ''' Back-buffer count and flags for the swap chain description in Initialize; GdiCompatible lets
    ''' GDI draw onto the back buffer.
    ''' </summary>
    Dim DX_BufferCount As Integer = 4
    Dim SwapChainFlag As SwapChainFlags = SwapChainFlags.GdiCompatible

#End Region

    ''' <summary>
    ''' Keeps the owner so that failures in Initialize and EndScene can be reported through
    ''' DXGraphics.DXSystem.
    ''' </summary>
    Public Sub New(ByVal inGraphics As Graphics)
        m_Graphics = inGraphics
    End Sub

    ''' <summary>
    ''' Appends one line to a growable array. A Nothing array is first made one element long, so the
    ''' first text lands at index 1 and index 0 stays Nothing. An array with UBound 2 grows to
    ''' UBound 3 and takes the text there.
    ''' </summary>
    Private Sub AddOutput(ByVal InText As String, ByRef inString() As String)
        If inString Is Nothing Then ReDim inString(0)

        Dim PostitionTo As Integer = UBound(inString)
        PostitionTo += 1

        ReDim Preserve inString(PostitionTo)
        inString(PostitionTo) = InText
    End Sub

    ''' <summary>
    ''' Tries the six format and flag pairs in turn, swallowing each failed query's exception. It
    ''' returns True with inmodes filled on the first success, or False when all six fail, leaving
    ''' inmodes as it was.
    ''' </summary>
    Private Function GetDeviceModes(ByRef monitor As Output, ByRef inmodes() As ModeDescription) As Boolean
        Try
            inmodes = monitor.GetDisplayModeList(Format.R8G8B8A8_UNorm, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
        End Try

        Try
            inmodes = monitor.GetDisplayModeList(Format.R8G8B8A8_SNorm, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
        End Try

        Try
            inmodes = monitor.GetDisplayModeList(Format.R8G8B8A8_UInt, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
        End Try

        Try
            inmodes = monitor.GetDisplayModeList(Format.R8G8B8A8_SInt, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
        End Try

        Try
            inmodes = monitor.GetDisplayModeList(Format.D16_UNorm, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
        End Try

        Try
            inmodes = monitor.GetDisplayModeList(Format.D16_UNorm, DisplayModeEnumerationFlags.Scaling)
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Single-format query used by Initialize; any exception becomes False, so the caller falls
    ''' back to the default refresh rate.
    ''' </summary>
    Private Function GetDeviceModes(ByVal fformat As Format, ByRef monitor As Output, ByRef inmodes() As ModeDescription) As Boolean
        Try
            inmodes = monitor.GetDisplayModeList(fformat, DisplayModeEnumerationFlags.Interlaced)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets only the multisampling flag before delegating; DoAntialisaing keeps whatever value it
    ''' already had.
    ''' </summary>
    Public Function Initialize(ByVal configuration As ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration, ByVal windowHandle As IntPtr, ByRef inString() As String, ByVal inDoMultiSampling As Boolean) As Boolean
        DoMultiSampling = inDoMultiSampling
        Return Initialize(configuration, windowHandle, inString)
    End Function

    ''' <summary>
    ''' Stores both flags on the instance before delegating, so they stay in effect for later
    ''' rasterizer rebuilds.
    ''' </summary>
    Public Function Initialize(ByVal configuration As ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration, ByVal windowHandle As IntPtr, ByRef inString() As String, ByVal inDoAntialiasing As Boolean, ByVal inDoMultiSampling As Boolean) As Boolean
        DoAntialisaing = inDoAntialiasing
        DoMultiSampling = inDoMultiSampling
        Return Initialize(configuration, windowHandle, inString)
    End Function

    ''' <summary>
    ''' Creates the device and swap chain for the window, the back-buffer target, the depth buffer
    ''' and its two states, the raster and blend states, the viewport and the matrices, adding a
    ''' line to inString for the card found. When Direct3D 11 can't be had (no driver, no
    ''' d3d11/dxgi library), the failure is added to inString, what was made is released,
    ''' GraphicsCardFailed is raised and False returned.
    ''' </summary>
    Public Function Initialize(ByVal configuration As ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration, ByVal windowHandle As IntPtr, ByRef inString() As String) As Boolean
        Try
            ' 0/1 is the refresh rate the swap chain gets when no mode matches the configured size
            ' or the mode query fails.
            Dim numerator As Integer = 0
            Dim denominator As Integer = 1
            Using factory As New Factory1()
                Using adapter = factory.GetAdapter1(0)
                    ' DedicatedVideoMemory is in bytes; integer division by 1048576 gives whole
                    ' megabytes, for example 4294967296 \ 1048576 = 4096.
                    VideoCardMemory = CLng(adapter.Description1.DedicatedVideoMemory) \ (1024 * 1024)
                    ' The adapter description comes from a fixed-length field, so trailing null
                    ' characters are trimmed before it is shown.
                    VideoCardDescription = adapter.Description1.Description.Trim(ChrW(0))
                    AddOutput("Video card: " & VideoCardDescription & " (" & VideoCardMemory & " MB)", inString)
                    Using monitor = adapter.GetOutput(0)
                        Dim modes() As ModeDescription = Nothing
                        ' Modes are listed in R8G8B8A8 only to find a refresh rate. Each entry
                        ' with matching width and height overwrites the previous one, so the last
                        ' match wins; 1920x1080 listed at 59.94 Hz and then at 60 Hz keeps 60.
                        If GetDeviceModes(Format.R8G8B8A8_UNorm, monitor, modes) AndAlso modes IsNot Nothing Then
                            For Each mode In modes
                                If mode.Width = configuration.Width AndAlso mode.Height = configuration.Height Then
                                    numerator = mode.RefreshRate.Numerator
                                    denominator = mode.RefreshRate.Denominator
                                End If
                            Next
                        End If
                    End Using
                End Using
            End Using

            ' Four samples with quality 0 when multisampling, otherwise one. The depth buffer
            ' below reuses this count because its sample description must match the back buffer's.
            Dim sampleCount As Integer = If(DoMultiSampling, 4, 1)
            ' Windowed swap chain in B8G8R8A8, the byte order that matches the BgraSupport device
            ' flag, using the refresh rate found above.
            Dim swapChainDesc As New SwapChainDescription With {
                .BufferCount = DX_BufferCount,
                .ModeDescription = New ModeDescription(configuration.Width, configuration.Height, New Rational(numerator, denominator), Format.B8G8R8A8_UNorm),
                .Usage = Usage.RenderTargetOutput,
                .OutputHandle = windowHandle,
                .SampleDescription = New SampleDescription(sampleCount, 0),
                .IsWindowed = True,
                .SwapEffect = SwapEffect.Discard,
                .Flags = SwapChainFlag}
            ' Device creation tries these levels in this order and takes the first one the
            ' hardware supports.
            Dim levels() As FeatureLevel = {FeatureLevel.Level_11_0, FeatureLevel.Level_10_1, FeatureLevel.Level_10_0}
            Dim newDevice As SharpDX.Direct3D11.Device = Nothing
            Dim newSwapChain As SwapChain = Nothing
            ' Device and swap chain are created together on the hardware driver; a failure here
            ' throws and is handled by the Catch at the end.
            SharpDX.Direct3D11.Device.CreateWithSwapChain(DriverType.Hardware, DeviceCreationFlags.BgraSupport, levels, swapChainDesc, newDevice, newSwapChain)
            Device = newDevice
            SwapChain = newSwapChain
            ' All later clears and state changes go through this immediate context.
            DeviceContext = Device.ImmediateContext

            ' Buffer 0 of the swap chain is wrapped only long enough to build the render-target
            ' view, and the wrapper is disposed at End Using once the view exists.
            Using backBuffer = SharpDX.Direct3D11.Resource.FromSwapChain(Of Texture2D)(SwapChain, 0)
                RenderTargetView = New RenderTargetView(Device, backBuffer)
            End Using

            ' Depth buffer sized to the configured window, with 24-bit depth and 8-bit stencil in
            ' one texture.
            DepthStencilBuffer = New Texture2D(Device, New Texture2DDescription With {
                .Width = configuration.Width, .Height = configuration.Height, .MipLevels = 1, .ArraySize = 1,
                .Format = Format.D24_UNorm_S8_UInt, .SampleDescription = New SampleDescription(sampleCount, 0),
                .Usage = ResourceUsage.Default, .BindFlags = BindFlags.DepthStencil,
                .CpuAccessFlags = CpuAccessFlags.None, .OptionFlags = ResourceOptionFlags.None})

            ' Depth testing keeps nearer fragments (Less) and writes depth. The stencil test
            ' always passes, and on a depth failure the stencil is incremented for front faces and
            ' decremented for back faces.
            Dim depthDesc As New DepthStencilStateDescription With {
                .IsDepthEnabled = True, .DepthWriteMask = DepthWriteMask.All, .DepthComparison = Comparison.Less,
                .IsStencilEnabled = True, .StencilReadMask = &HFF, .StencilWriteMask = &HFF,
                .FrontFace = New DepthStencilOperationDescription With {.FailOperation = StencilOperation.Keep, .DepthFailOperation = StencilOperation.Increment, .PassOperation = StencilOperation.Keep, .Comparison = Comparison.Always},
                .BackFace = New DepthStencilOperationDescription With {.FailOperation = StencilOperation.Keep, .DepthFailOperation = StencilOperation.Decrement, .PassOperation = StencilOperation.Keep, .Comparison = Comparison.Always}}
            DepthStencilState = New DepthStencilState(Device, depthDesc)
            ' The disabled state reuses the same description with only depth testing turned off,
            ' so both states share the stencil behaviour.
            depthDesc.IsDepthEnabled = False
            depthDisabledStencilState = New DepthStencilState(Device, depthDesc)
            ' Binds the depth-enabled state as the starting default.
            TurnZBufferOn()

            ' The view dimension must follow the multisampling choice, because a multisampled
            ' texture needs a Texture2DMultisampled view.
            DepthStencilView = New DepthStencilView(Device, DepthStencilBuffer, New DepthStencilViewDescription With {
                .Format = Format.D24_UNorm_S8_UInt,
                .Dimension = If(DoMultiSampling, DepthStencilViewDimension.Texture2DMultisampled, DepthStencilViewDimension.Texture2D)})
            ' Binds the color and depth views to the output merger together; both views must exist
            ' before this call.
            SetBackBufferRenderTarget()
            ' Builds and binds the first rasterizer state, with zero bias and the current cull
            ' mode.
            TurnOnDepthBias(0)

            DeviceContext.Rasterizer.SetViewport(New ViewportF(0, 0, configuration.Width, configuration.Height, 0.0F, 1.0F))
            ' 45-degree field of view. VB's / operator divides in floating point, so 1920/1080
            ' gives an aspect of about 1.778, not 1.
            ProjectionMatrix = SharpDX.Matrix.PerspectiveFovLH(CSng(Math.PI / 4), CSng(configuration.Width / configuration.Height), configuration.ScreenNear, configuration.ScreenDepth)
            WorldMatrix = SharpDX.Matrix.Identity
            ' Orthographic matrix spanning Width by Height units centered on the origin, between
            ' the same near and far planes as the perspective matrix.
            OrthoMatrix = SharpDX.Matrix.OrthoLH(configuration.Width, configuration.Height, configuration.ScreenNear, configuration.ScreenDepth)

            ' Color becomes srcAlpha*src + (1-srcAlpha)*dst, so a source alpha of 0.25 gives 25%
            ' new color over 75% existing. Alpha uses One/Zero, so the written alpha equals the
            ' source alpha.
            Dim blendDesc As New BlendStateDescription()
            blendDesc.RenderTarget(0).IsBlendEnabled = True
            blendDesc.RenderTarget(0).SourceBlend = BlendOption.SourceAlpha
            blendDesc.RenderTarget(0).DestinationBlend = BlendOption.InverseSourceAlpha
            blendDesc.RenderTarget(0).BlendOperation = BlendOperation.Add
            blendDesc.RenderTarget(0).SourceAlphaBlend = BlendOption.One
            blendDesc.RenderTarget(0).DestinationAlphaBlend = BlendOption.Zero
            blendDesc.RenderTarget(0).AlphaBlendOperation = BlendOperation.Add
            blendDesc.RenderTarget(0).RenderTargetWriteMask = ColorWriteMaskFlags.All
            alphaEnableBlendingState = New BlendState(Device, blendDesc)
            ' The disabling state is the same description with blending off, so source color is
            ' written straight through.
            blendDesc.RenderTarget(0).IsBlendEnabled = False
            alphaDisableBlendingState = New BlendState(Device, blendDesc)

            Return True
        Catch ex As Exception
            ' Cleanup runs on any exception. Because Shutdown checks each resource for Nothing, a
            ' partly built set is released without touching the missing parts.
            AddOutput("Could not initialize Direct3D 11: " & ex.Message, inString)
            Shutdown()
            DXGraphics.DXSystem.RaiseGraphicsCardFailed(True, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases the states, views, depth buffer, device and swap chain in that order, setting each
    ''' to Nothing so a repeated call finds nothing left to release.
    ''' </summary>
    Sub Shutdown()

        If SwapChain IsNot Nothing Then
            ' DXGI requires a swap chain to be out of full-screen mode before it is released, so
            ' this happens before anything else.
            SwapChain.SetFullscreenState(False, Nothing)     'Reset device if in windowed mode. apparnetluy there is an error if the device is in full screen
        End If

        If Me.depthDisabledStencilState IsNot Nothing Then
            Me.depthDisabledStencilState.Dispose()
            Me.depthDisabledStencilState = Nothing
        End If

        If Me.alphaEnableBlendingState IsNot Nothing Then
            Me.alphaEnableBlendingState.Dispose()
            Me.alphaEnableBlendingState = Nothing
        End If

        If Me.alphaDisableBlendingState IsNot Nothing Then
            Me.alphaDisableBlendingState.Dispose()
            Me.alphaDisableBlendingState = Nothing
        End If

        If RasterState IsNot Nothing Then
            RasterState.Dispose()
            RasterState = Nothing
        End If

        If DepthStencilView IsNot Nothing Then
            DepthStencilView.Dispose()
            DepthStencilView = Nothing
        End If

        If DepthStencilState IsNot Nothing Then
            DepthStencilState.Dispose()
            DepthStencilState = Nothing
        End If

        If DepthStencilBuffer IsNot Nothing Then
            DepthStencilBuffer.Dispose()
            DepthStencilBuffer = Nothing
        End If

        If RenderTargetView IsNot Nothing Then
            RenderTargetView.Dispose()
            RenderTargetView = Nothing
        End If

        If Device IsNot Nothing Then
            Device.Dispose()
            Device = Nothing
        End If

        If SwapChain IsNot Nothing Then
            SwapChain.Dispose()
            SwapChain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Packs the four components into a Color4 and clears with the overload below.
    ''' </summary>
    Public Sub BeginScene(ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
        Dim color As New Color4(red, green, blue, alpha)
        Me.BeginScene(color)
    End Sub

    Public Sub BeginScene(ByVal color As Color4)
        ' Depth is reset to 1.0, the far plane, so the Less comparison lets the first surface
        ' drawn at any pixel pass. The stencil is left as it was because only the Depth flag is
        ' given.
        Me.DeviceContext.ClearDepthStencilView(Me.DepthStencilView, SharpDX.Direct3D11.DepthStencilClearFlags.Depth, 1.0F, 0)
        Me.DeviceContext.ClearRenderTargetView(Me.RenderTargetView, color)
    End Sub

    ''' <summary>
    ''' Sync interval 1 waits for the next vertical blank, and 0 presents at once. A failed Present
    ''' is reported through the failure event instead of being thrown to the caller.
    ''' </summary>
    Public Sub EndScene()
        Try
            If Me.VerticalSyncEnabled Then
                Me.SwapChain.Present(1, SharpDX.DXGI.PresentFlags.None)
            Else
                Me.SwapChain.Present(0, SharpDX.DXGI.PresentFlags.None)
            End If
        Catch ex As Exception
            DXGraphics.DXSystem.RaiseGraphicsCardFailed(True, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the projection built in Initialize; BeginScene and EndScene do not read it.
    ''' </summary>
    Public Sub SetProjectMatrix(ByVal inmatrix As SharpDX.Matrix)
        Me.ProjectionMatrix = inmatrix
    End Sub

    Public Sub SetBackBufferRenderTarget()
        Me.DeviceContext.OutputMerger.SetTargets(Me.DepthStencilView, Me.RenderTargetView)
    End Sub

    ''' <summary>
    ''' Switching only swaps which prebuilt state is bound; both depth states are created once in
    ''' Initialize.
    ''' </summary>
    Public Sub TurnZBufferOn()
        Me.DeviceContext.OutputMerger.DepthStencilState = Me.DepthStencilState
    End Sub

    Public Sub TurnZBufferOff()
        Me.DeviceContext.OutputMerger.DepthStencilState = Me.depthDisabledStencilState
    End Sub

    ''' <summary>
    ''' &amp;HFFFFFFFF is the Integer -1 with all 32 bits set, so every sample is written. The blend
    ''' factor is read only by blend-factor options, which neither of these states uses.
    ''' </summary>
    Public Sub TurnOnAlphaBlending()
        Dim blendfactor As New Color4(0, 0, 0, 0)

        Dim samplemask As Integer = &HFFFFFFFF
        Me.DeviceContext.OutputMerger.SetBlendState(Me.alphaEnableBlendingState, blendfactor, samplemask)
    End Sub

    ''' <summary>
    ''' Creates and binds a new rasterizer state on every call, with inValue as the constant depth
    ''' bias in depth-buffer units. Antialiased lines are on only when multisampling is off, and the
    ''' multisample setting follows DoMultiSampling.
    ''' </summary>
    Public Sub TurnOnDepthBias(ByVal inValue As Integer)
        Dim rasterDesc As RasterizerStateDescription = Nothing
        If Me.m_DoMultiSampling = True Then
            rasterDesc.IsAntialiasedLineEnabled = False
        Else
            rasterDesc.IsAntialiasedLineEnabled = True
        End If
        rasterDesc.CullMode = Me.CurrentCullMode
        rasterDesc.DepthBias = inValue
        rasterDesc.DepthBiasClamp = 0.0F
        rasterDesc.IsDepthClipEnabled = True
        rasterDesc.FillMode = FillMode.Solid
        ' Counter-clockwise triangles count as front-facing; this matters only once
        ' CurrentCullMode is something other than None.
        rasterDesc.IsFrontCounterClockwise = True
        rasterDesc.IsMultisampleEnabled = Me.m_DoMultiSampling
        rasterDesc.IsScissorEnabled = False
        rasterDesc.SlopeScaledDepthBias = 0.0F
        Me.RasterState = New RasterizerState(Me.Device, rasterDesc)
        Me.DeviceContext.Rasterizer.State = Me.RasterState
    End Sub

    ''' <summary>
    ''' Builds the same rasterizer state as TurnOnDepthBias, but with a fixed bias of 0 and a clamp
    ''' of 10.
    ''' </summary>
    Public Sub TurnOffDepthBias(ByVal inValue As Integer)
        Dim rasterDesc As RasterizerStateDescription = Nothing
        If Me.m_DoMultiSampling = True Then
            rasterDesc.IsAntialiasedLineEnabled = False
        Else
            rasterDesc.IsAntialiasedLineEnabled = True
        End If
        rasterDesc.CullMode = Me.CurrentCullMode
        rasterDesc.DepthBias = 0
        rasterDesc.DepthBiasClamp = 10.0F
        rasterDesc.IsDepthClipEnabled = True
        rasterDesc.FillMode = FillMode.Solid
        rasterDesc.IsFrontCounterClockwise = True
        rasterDesc.IsMultisampleEnabled = Me.m_DoMultiSampling
        rasterDesc.IsScissorEnabled = False
        rasterDesc.SlopeScaledDepthBias = 0.0F
        Me.RasterState = New RasterizerState(Me.Device, rasterDesc)
        Me.DeviceContext.Rasterizer.State = Me.RasterState
    End Sub

    ''' <summary>
    ''' Binds the non-blending state with the same all-bits sample mask used by TurnOnAlphaBlending.
    ''' </summary>
    Public Sub TurnOffAlphaBlending()
        Dim blendfactor As New Color4(0, 0, 0, 0)

        Dim samplemask As Integer = &HFFFFFFFF
        Me.DeviceContext.OutputMerger.SetBlendState(Me.alphaDisableBlendingState, blendfactor, samplemask)
    End Sub

    ''' <summary>
    ''' Disposes every field with no Nothing check, so all eleven resources must exist. Shutdown leaves
    ''' them Nothing, so this method is meant as an alternative to Shutdown, not a call after it.
    ''' </summary>
    Public Sub Dispose() Implements Global.System.IDisposable.Dispose
        Me.m_SwapChain.Dispose()
        Me.m_Device.Dispose()
        Me.m_DeviceContext.Dispose()
        Me.m_RenderTargetView.Dispose()
        Me.m_DepthStencilBuffer.Dispose()
        Me.m_DepthStencilState.Dispose()
        Me.m_DepthStencilView.Dispose()
        Me.m_RasterState.Dispose()
        Me.m_depthDisabledStencilState.Dispose()
        Me.m_alphaEnableBlendingState.Dispose()
        Me.m_alphaDisableBlendingState.Dispose()
    End Sub

End Class
End Namespace
