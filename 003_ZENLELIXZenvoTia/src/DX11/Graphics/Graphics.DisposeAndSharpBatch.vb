' Releases the GPU resources held by Graphics and defines SharpBatch, a text-drawing wrapper
' around a SharpDX Toolkit SpriteBatch and SpriteFont that runs on an existing Direct3D 11 device
' and context. Graphics.Dispose frees the device, floor model and shaders, then every item in each
' model, line, area and point collection. A SharpBatch is built from a device, its context and a
' font file. Text is drawn with Begin, then DrawString calls, then End, and Resize is called when
' the context's viewports change. DXTriangleX and DXTriangleCollectionX are plain storage whose
' arrays stay Nothing until initialize is called.
Option Explicit On
Option Strict On
Imports System.Collections.Generic
Imports ZENLELIX.ZenvoTia.DX11
Imports SharpDX
Imports SharpDX.Toolkit
Imports SharpDX.Toolkit.Graphics
Imports SharpDX.Direct3D11


Namespace DX11.Graphics
    Partial Public Class Graphics
        Implements ICloneable, IDisposable


#Region "DX 11"





        ''' <summary>
        ''' Each collection is disposed item by item and then cleared, so the lists keep no disposed
        ''' objects. Of all the members released here, only FontBatch is tested for Nothing first,
        ''' so every other member must already exist when Dispose runs.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            m_D3D.Dispose()

            m_FloorModel.Dispose()


            m_LightShader.Dispose()

            m_SpotLightShader.Dispose()

            m_ColorShader.Dispose()
            m_ColorShaderW.Dispose()

            m_ReflectionShader.Dispose()

            m_TextureShader.Dispose()

            m_RenderTexture.Dispose()

            m_DepthShader.Dispose()
            Dim i As Model
            For Each i In m_Models
                i.Dispose()
            Next
            m_Models.Clear()
            Dim b As Lines
            For Each b In m_Lines
                b.Dispose()
            Next
            m_Lines.Clear()
            For Each b In m_FrameLines
                b.Dispose()
            Next
            m_FrameLines.Clear()

            For Each b In m_BoundingBoxLines
                b.Dispose()
            Next
            m_BoundingBoxLines.Clear()


            For Each b In m_GridLines
                b.Dispose()
            Next
            m_GridLines.Clear()
            For Each b In m_TempLines
                b.Dispose()
            Next
            m_TempLines.Clear()

            For Each b In m_WorkingPlaneLines
                b.Dispose()
            Next
            m_WorkingPlaneLines.Clear()

            For Each b In m_LegendLines
                b.Dispose()
            Next
            m_LegendLines.Clear()

            For Each b In m_SelectionLines
                b.Dispose()
            Next
            m_SelectionLines.Clear()

            For Each b In m_TempHandleLines
                b.Dispose()
            Next
            m_TempHandleLines.Clear()

            For Each e In m_UnShaddedAreas
                e.Dispose()
            Next
            m_UnShaddedAreas.Clear()

            For Each e In m_UnShaddedLegendAreas
                e.Dispose()
            Next
            m_UnShaddedLegendAreas.Clear()
            Dim i2 As Points
            For Each i2 In m_Points
                i2.Dispose()
            Next
            m_Points.Clear()

            If Not FontBatch Is Nothing Then
                FontBatch.Dispose()
            End If


        End Sub


        ''' <summary>
        ''' SharpBatch owns everything it holds, including the device and context passed to its
        ''' constructor, because Dispose releases them too.
        ''' </summary>
        Public Class SharpBatch : Implements IDisposable

            Private disposedValue As Boolean ' To detect redundant calls

            ' IDisposable
            Protected Overridable Overloads Sub Dispose(disposing As Boolean)
                ' This overload only records the disposed flag and releases nothing. All resources
                ' are freed in the parameterless Dispose.
                If Not Me.disposedValue Then
                    If disposing Then
                    End If
                End If
                Me.disposedValue = True
            End Sub

            ''' <summary>
            ''' Resources are released in the order font, batch, toolkit device, D3D device,
            ''' context. Each one is set to Nothing after release, so a second call skips it. The
            ''' caller must not use the device or context it passed in once this has run.
            ''' </summary>
            Public Overloads Sub Dispose() Implements IDisposable.Dispose
                Me.Dispose(True)
                If font IsNot Nothing Then
                    font.Dispose()
                    font = Nothing
                End If

                If Batch IsNot Nothing Then
                    Batch.Dispose()
                    Batch = Nothing
                End If
                If SharpDevice IsNot Nothing Then
                    SharpDevice.Dispose()
                    SharpDevice = Nothing
                End If
                If GrapDevice IsNot Nothing Then
                    GrapDevice.Dispose()
                    GrapDevice = Nothing
                End If
                If SharpDeviceContext IsNot Nothing Then
                    SharpDeviceContext.Dispose()
                    SharpDeviceContext = Nothing
                End If
                GC.SuppressFinalize(Me)
            End Sub
            Public Property GrapDevice As GraphicsDevice
            Public Property SharpDevice As SharpDX.Direct3D11.Device
            Public Property SharpDeviceContext As SharpDX.Direct3D11.DeviceContext

            Public Property font As SpriteFont
            Public Property Batch As SpriteBatch
            Public Sub New(dev As SharpDX.Direct3D11.Device, devContext As SharpDX.Direct3D11.DeviceContext, filename As String)

                SharpDevice = dev
                SharpDeviceContext = devContext
                ' The Toolkit GraphicsDevice wraps the existing D3D device instead of creating a
                ' new one. Copying the context's rasterizer viewports makes sprite pixel
                ' coordinates match the current render area. The 2048 passed to SpriteBatch is its
                ' batch capacity.
                GrapDevice = GraphicsDevice.[New](dev)
                GrapDevice.SetViewports(devContext.Rasterizer.GetViewports(Of ViewportF)())
                Batch = New SpriteBatch(GrapDevice, 2048)
                font = SpriteFont.Load(GrapDevice, filename)
            End Sub
            Public Sub Begin()
                ' BackToFront orders sprites by layer depth. Every DrawString call has to fall
                ' between Begin and End.
                Batch.Begin(SpriteSortMode.BackToFront)
            End Sub

            Public Sub [End]()
                Batch.[End]()
            End Sub
            ''' <summary>
            ''' Call this after the context's viewports change, or text keeps being placed against
            ''' the old viewport size.
            ''' </summary>
            Public Sub Resize()
                GrapDevice.SetViewports(SharpDeviceContext.Rasterizer.GetViewports(Of ViewportF)())
            End Sub
            Public Sub DrawString(text As String, x As Integer, y As Integer)
                Batch.DrawString(font, text, New Vector2(x, y), SharpDX.Color.Black)
            End Sub
            Public Sub DrawString(text As String, x As Integer, y As Integer, Color As SharpDX.Color)


                Batch.DrawString(font, text, New Vector2(x, y), Color)
            End Sub
            ''' <summary>
            ''' The origin is (0,0), so the text rotates about its top-left corner at (x, y) by
            ''' Angle in radians. Size scales it uniformly, so Size 2 doubles both glyph width and
            ''' height. Layer depth is 0.
            ''' </summary>
            Public Sub DrawString(text As String, x As Integer, y As Integer, Color As SharpDX.Color, Angle As Single, Size As Single)
                Dim s2 As Vector2 = New Vector2(x, y)
                Dim origin As Vector2 = New Vector2(0, 0)
                Dim in1 As Vector2 = New Vector2(Size, Size)
                Batch.DrawString(font, text, s2, Color, Angle, origin, in1, SpriteEffects.None, 0)

            End Sub
            ''' <summary>
            ''' The returned size is for unscaled text, so it does not include the Size factor of
            ''' the rotated overload.
            ''' </summary>
            Public Function MeasureString(Instring As String) As Vector2
                Return font.MeasureString(Instring)
            End Function
        End Class


        ''' <summary>
        ''' ReDim x(3) gives four elements, indices 0 to 3.
        ''' </summary>
        Public Structure DXTriangleX
            Public x As Single()
            Public y As Single()
            Public z As Single()

            Public Sub initialize()
                ReDim x(3)
                ReDim y(3)
                ReDim z(3)
            End Sub
        End Structure
        Public Structure DXTriangleCollectionX
            Public clr As Integer
            Public alpha As Integer
            Public IsScreen As Boolean
            Public TotalTriangles As Integer
            Public Triangles As DXTriangleX()

            ''' <summary>
            ''' The array gets a single element at index 0, and TotalTriangles is not set here.
            ''' </summary>
            Public Sub initialize()
                ReDim Triangles(0)

            End Sub
        End Structure
#End Region


    End Class

End Namespace
