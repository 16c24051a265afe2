' Maps points between world space and the screen through the world, camera view and projection
' matrices and the first rasterizer viewport, in both directions. It also queues labels and
' temporary lines, and draws queued labels and 2D lines with GDI+. Labels live in shared 2D arrays
' plus a counter: entries start at index 1, and rows 1–9 hold colour, size, two points and an
' angle. The Add methods grow these arrays, and the Clear methods reset them to a single empty
' column. The drawing methods call CreateGraphics first, which creates the GDI+ surface once, from
' either the picture box or the main form.
Imports System.Runtime.InteropServices
Imports ZENLELIX.ZenvoTia.DX11
Imports SharpDX
Imports SharpDX.Direct3D11
Imports SharpDX.DXGI
Imports SharpDX.Toolkit
Imports SharpDX.Toolkit.Graphics

Namespace DX11.Graphics

#Region "3D Graphics"
    Partial Public Class Graphics : Implements ICloneable, IDisposable

        ''' <summary>
        ''' Projects a world point to viewport pixels (X, Y) and depth (Z). If the result has a NaN,
        ''' the input is copied to the outputs and True is still returned. Any exception, such as
        ''' indexing an empty viewport array, returns False and leaves the ByRef outputs as the
        ''' caller passed them.
        ''' </summary>
        Public Function GetProjectedCoordinates(ByVal Inx As Double, ByVal InY As Double, ByVal InZ As Double, ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double) As Boolean
            Try

                Dim InPos As Vector3 = New Vector3(Inx, InY, InZ)
                ' Only the first viewport is used, so with several bound viewports the results
                ' match viewport 0 alone.
                Dim ViewPort As ViewportF() = D3D.DeviceContext.Rasterizer.GetViewports(Of ViewportF)()
                ' SharpDX uses row vectors, so world is applied first, then view, then projection;
                ' changing the order gives a different mapping.
                Dim FinalMatrix As Matrix = D3D.WorldMatrix * Camera.ViewMatrix * D3D.ProjectionMatrix
                Dim outpos As Vector3 = Vector3.Project(InPos, ViewPort(0).X, ViewPort(0).Y, ViewPort(0).Width, ViewPort(0).Height, ViewPort(0).MinDepth, ViewPort(0).MaxDepth, FinalMatrix)
                Dim TestInPos As Vector3 = Vector3.Unproject(outpos, ViewPort(0).X, ViewPort(0).Y, ViewPort(0).Width, ViewPort(0).Height, ViewPort(0).MinDepth, ViewPort(0).MaxDepth, FinalMatrix)
                ' A NaN comes from the perspective divide, for example a point whose clip-space W
                ' is zero. Echoing the input keeps callers supplied with finite-looking numbers
                ' instead of NaN.
                If Single.IsNaN(outpos.X) Or Single.IsNaN(outpos.Y) Or Single.IsNaN(outpos.Z) Then
                    OutX = Inx
                    OutY = InY
                    OutZ = InZ
                Else
                    OutX = outpos.X
                    OutY = outpos.Y
                    OutZ = outpos.Z
                End If
                Return True
            Catch ex As Exception
                ' The message box appears only when ProgramForRelease is False; in release the
                ' failure is reported only through the False return.
                If ProgramForRelease = False Then
                    MsgBox("xx")
                End If
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Same as the Double overload. In the NaN fallback the Double inputs are narrowed to
        ''' Single when assigned to the outputs.
        ''' </summary>
        Public Function GetProjectedCoordinates(ByVal Inx As Double, ByVal InY As Double, ByVal InZ As Double, ByRef OutX As Single, ByRef OutY As Single, ByRef OutZ As Single) As Boolean
            Try

                Dim InPos As Vector3 = New Vector3(Inx, InY, InZ)
                Dim ViewPort As ViewportF() = D3D.DeviceContext.Rasterizer.GetViewports(Of ViewportF)()
                Dim FinalMatrix As Matrix = D3D.WorldMatrix * Camera.ViewMatrix * D3D.ProjectionMatrix
                Dim outpos As Vector3 = Vector3.Project(InPos, ViewPort(0).X, ViewPort(0).Y, ViewPort(0).Width, ViewPort(0).Height, ViewPort(0).MinDepth, ViewPort(0).MaxDepth, FinalMatrix)
                Dim TestInPos As Vector3 = Vector3.Unproject(outpos, ViewPort(0).X, ViewPort(0).Y, ViewPort(0).Width, ViewPort(0).Height, ViewPort(0).MinDepth, ViewPort(0).MaxDepth, FinalMatrix)
                If Single.IsNaN(outpos.X) Or Single.IsNaN(outpos.Y) Or Single.IsNaN(outpos.Z) Then
                    OutX = Inx
                    OutY = InY
                    OutZ = InZ
                Else
                    OutX = outpos.X
                    OutY = outpos.Y
                    OutZ = outpos.Z
                End If
                Return True
            Catch ex As Exception
                If ProgramForRelease = False Then
                    MsgBox("xx")
                End If
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Inverse of GetProjectedCoordinates: it unprojects a viewport position back to world
        ''' space through the same combined matrix. Exceptions are swallowed and give False, with
        ''' the outputs unchanged.
        ''' </summary>
        Public Function TransformScreenToReal(ByVal Inx As Double, ByVal InY As Double, ByVal InZ As Double, ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double) As Boolean
            Try

                Dim FinalMatrix As Matrix = D3D.WorldMatrix * Camera.ViewMatrix * D3D.ProjectionMatrix
                Dim viewport As ViewportF() = D3D.DeviceContext.Rasterizer.GetViewports(Of ViewportF)()
                Dim CenterPoint As Vector3 = New Vector3(Camera.FocusX, Camera.FocusY, Camera.FocusZ)
                Dim CenterProjected As Vector3
                Dim CenterUnProjexted As Vector3
                CenterProjected = Vector3.Project(CenterPoint, viewport(0).X, viewport(0).Y, viewport(0).Width, viewport(0).Height, viewport(0).MinDepth, viewport(0).MaxDepth, FinalMatrix)
                ' X and Y are pixels, and Z is a depth inside the viewport's MinDepth..MaxDepth
                ' range. With a 0..1 range, Z = 0 gives the point on the near plane under that
                ' pixel, and Z = 1 gives the point on the far plane.
                Dim InVector As New Vector3(Inx, InY, InZ)
                CenterUnProjexted = Vector3.Unproject(InVector, viewport(0).X, viewport(0).Y, viewport(0).Width, viewport(0).Height, viewport(0).MinDepth, viewport(0).MaxDepth, FinalMatrix)
                OutX = CenterUnProjexted.X
                OutY = CenterUnProjexted.Y
                OutZ = CenterUnProjexted.Z
                Return True
            Catch ex As Exception

            End Try
            Return False
        End Function
        ''' <summary>
        ''' Each output component is the dot product of the vector with one matrix row, so this
        ''' computes M·v with v as a column. That is the transpose of SharpDX's row-vector
        ''' transform. With a translation stored in M41..M43 and W = 1, X stays unchanged, and the
        ''' translation ends up in the output W.
        ''' </summary>
        Public Function MatrixXVector(ByVal inV As Vector4, ByVal InM As Matrix) As Vector4
            Dim InX As Single = inV.X * InM.M11 + inV.Y * InM.M12 + inV.Z * InM.M13 + inV.W * InM.M14
            Dim InY As Single = inV.X * InM.M21 + inV.Y * InM.M22 + inV.Z * InM.M23 + inV.W * InM.M24
            Dim InZ As Single = inV.X * InM.M31 + inV.Y * InM.M32 + inV.Z * InM.M33 + inV.W * InM.M34
            Dim InW As Single = inV.X * InM.M41 + inV.Y * InM.M42 + inV.Z * InM.M43 + inV.W * InM.M44
            Dim retVector As New Vector4(InX, InY, InZ, InW)
            Return retVector

        End Function
        ''' <summary>
        ''' Overload resolution picks the Double-output GetProjectedCoordinates, so NaN fallback and
        ''' error handling are the same as there.
        ''' </summary>
        Public Function TransformRealToScreen(ByVal Inx As Double, ByVal InY As Double, ByVal InZ As Double, ByRef OutX As Double, ByRef OutY As Double, ByRef OutZ As Double) As Boolean
            Return GetProjectedCoordinates(Inx, InY, InZ, OutX, OutY, OutZ)
        End Function
        ''' <summary>
        ''' Picks the Single-output overload of GetProjectedCoordinates.
        ''' </summary>
        Public Function TransformRealToScreen(ByVal Inx As Double, ByVal InY As Double, ByVal InZ As Double, ByRef OutX As Single, ByRef OutY As Single, ByRef OutZ As Single) As Boolean
            Return GetProjectedCoordinates(Inx, InY, InZ, OutX, OutY, OutZ)
        End Function

        ''' <summary>
        ''' Advances the shared Rotation by 0.015707964 per call. It subtracts 360 once when it
        ''' passes 360, so with this small step the value stays just above 0 to 360.
        ''' </summary>
        Private Shared Sub Rotate()
            Rotation += 15.707964F / 1000
            If Rotation > 360.0F Then
                Rotation -= 360.0F
            End If
        End Sub
        ''' <summary>
        ''' MemberwiseClone is shallow, so the copy shares every reference-type field, such as the
        ''' line lists and Grap, with the original.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
        ''' <summary>
        ''' Shuts down each temporary line before clearing the list. Setting the loop variable to
        ''' Nothing does not touch the list; Clear is what drops the references. The text arrays
        ''' shrink to one empty column, and the counter is reset, so the next DXAddOneTempText
        ''' writes index 1.
        ''' </summary>
        Public Function ClearTempLinesAndTexts() As Boolean
            For Each tmpLine In m_TempLines
                tmpLine.Shutdown()
                tmpLine = Nothing
            Next
            m_TempLines.Clear()
            DXNumberTempTexts = 0
            ReDim DXTempTextData(9, 0)
            ReDim DXTempTextString(0)
        End Function
        ''' <summary>
        ''' Shuts down legend lines and unshaded legend areas the same way, then empties both lists.
        ''' </summary>
        Public Function ClearLegendLines() As Boolean
            For Each LegendLine In m_LegendLines
                LegendLine.Shutdown()
                LegendLine = Nothing
            Next
            m_LegendLines.Clear()
            For Each un In m_UnShaddedLegendAreas
                un.Shutdown()
                un = Nothing
            Next
            m_UnShaddedLegendAreas.Clear()
        End Function

        ''' <summary>
        ''' Returns the direction of (xDiff, yDiff) in radians. The off-axis quadrants are folded
        ''' into 0..2π: (-1, 1) gives atan(-1) = -π/4, then π - π/4 = 3π/4, and (1, -1) gives 2π -
        ''' π/4 = 7π/4. On the axes, straight down returns -π/2 rather than 3π/2.
        ''' </summary>
        Friend Function CalCulateAngle(ByVal xDiff As Double, ByVal yDiff As Double) As Double
            Dim Angle As Double
            Dim PI As Double = Global.System.Math.PI

            If xDiff = 0 Then
                If yDiff >= 0 Then
                    Angle = PI / 2
                Else
                    Angle = -PI / 2
                End If
            End If
            ' This check runs after the xDiff = 0 check. So for (0, 0) the π/2 set above is
            ' overwritten with 0.
            If yDiff = 0 Then
                If xDiff >= 0 Then
                    Angle = 0
                Else
                    Angle = PI
                End If
            End If

            ' Atan alone only covers -π/2..π/2, so the sign tests below choose the quadrant from
            ' the two signs.
            If xDiff <> 0 And yDiff <> 0 Then
                Angle = Global.System.Math.Atan(yDiff / xDiff)
                If xDiff > 0 And yDiff > 0 Then
                    Angle = Global.System.Math.Abs(Angle)
                End If
                If xDiff < 0 And yDiff > 0 Then
                    Angle = PI - Global.System.Math.Abs(Angle)
                End If
                If xDiff < 0 And yDiff < 0 Then
                    Angle = PI + Global.System.Math.Abs(Angle)
                End If
                If xDiff > 0 And yDiff < 0 Then
                    Angle = 2 * PI - Global.System.Math.Abs(Angle)
                End If
            End If
            Return Angle
        End Function
        ''' <summary>
        ''' Adds a label between two points. The counter is incremented before storing, so entries
        ''' are 1-based and row 0 of each column is never written. If isScreen is False, both points
        ''' are projected to screen coordinates before storing.
        ''' </summary>
        Public Function DXAddOneTempText(ByVal inString As String, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, clr As Integer, Optional ByVal isScreen As Boolean = False) As Boolean
            DXNumberTempTexts += 1
            ' The arrays grow only when full. The growth step is DELTAMEMORY*100, raised to at
            ' least a tenth of MaxDxTexts, and the step itself becomes the new MaxDxTexts. For
            ' example, with a step of 1000 and MaxDxTexts = 20000, the step becomes 2000 and the
            ' bound becomes count + 2000. MaxDxTexts is shared with the legend-text growth.
            If UBound(DXTempTextString) < DXNumberTempTexts Then
                Dim TotChange As Integer = DELTAMEMORY * 100
                If TotChange < MaxDxTexts / 10 Then
                    TotChange = MaxDxTexts / 10
                End If

                MaxDxTexts = TotChange
                ReDim Preserve DXTempTextString(DXNumberTempTexts + MaxDxTexts)
                ' ReDim Preserve can only resize the last dimension, which is why the entry index
                ' is the second index and the nine data rows are the first.
                ReDim Preserve DXTempTextData(9, DXNumberTempTexts + MaxDxTexts)
            End If
            DXTempTextString(DXNumberTempTexts) = inString
            Dim x1p, y1p, z1p As Double
            Dim x2p, y2p, z2p As Double
            If isScreen = True Then
                x1p = x1
                y1p = y1
                z1p = z1

                x2p = x2
                y2p = y2
                z2p = z2
            Else
                TransformRealToScreen(x1, y1, z1, x1p, y1p, z1p)
                TransformRealToScreen(x2, y2, z2, x2p, y2p, z2p)
            End If

            Dim angle As Double

            ' The angle comes from the raw inputs, not the projected points. y1 - y2 flips the
            ' vertical sign. For example, (0,0)→(1,-1) gives Atan2(1, 1) = π/4.
            angle = Math.Atan2(y1 - y2, x2 - x1)
            ' A segment pointing left and up, for example (0,0)→(-1,-1), gives Atan2(1,-1) = 3π/4.
            ' Adding π turns it to 7π/4, so the angle points right instead of left.
            If angle > Math.PI / 2 And angle < Math.PI Then
                angle = angle + Math.PI
            End If
            ' A horizontal segment drawn right to left would give π; it is forced to 0, matching a
            ' left-to-right segment.
            If x2 < x1 And y2 - y1 = 0 Then
                angle = 0
            End If
            ' A segment pointing left and down, for example (0,0)→(-1,1), gives Atan2(-1,-1) =
            ' -3π/4. Adding π gives π/4, again turning the direction half a turn to point right.
            If x2 < x1 And (y2 - y1 > 0) Then
                angle = angle + Math.PI
            End If

            ' Row layout: 1 is the colour integer, 2 is the size (10 for temp texts), 3–5 is the
            ' first point, 6–8 is the second point, and 9 is the angle in radians.
            DXTempTextData(1, DXNumberTempTexts) = clr
            DXTempTextData(2, DXNumberTempTexts) = 10
            DXTempTextData(3, DXNumberTempTexts) = x1p
            DXTempTextData(4, DXNumberTempTexts) = y1p
            DXTempTextData(5, DXNumberTempTexts) = z1p
            DXTempTextData(6, DXNumberTempTexts) = x2p
            DXTempTextData(7, DXNumberTempTexts) = y2p
            DXTempTextData(8, DXNumberTempTexts) = z2p
            DXTempTextData(9, DXNumberTempTexts) = angle
        End Function
        ''' <summary>
        ''' Single-point overload. The same projected point fills both endpoint slots, and the angle
        ''' is given in degrees.
        ''' </summary>
        Public Function DXAddOneTempText(ByVal inString As String, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal Angle As Double, clr As Integer) As Boolean
            DXNumberTempTexts += 1
            If UBound(DXTempTextString) < DXNumberTempTexts Then
                Dim TotChange As Integer = DELTAMEMORY * 100
                If TotChange < MaxDxTexts / 10 Then
                    TotChange = MaxDxTexts / 10
                End If

                MaxDxTexts = TotChange
                ReDim Preserve DXTempTextString(DXNumberTempTexts + MaxDxTexts)
                ReDim Preserve DXTempTextData(9, DXNumberTempTexts + MaxDxTexts)
            End If
            DXTempTextString(DXNumberTempTexts) = inString
            Dim xP, yP, zP As Double
            ' The outputs are pre-filled with the raw values. If projection throws,
            ' GetProjectedCoordinates leaves them untouched, so the label keeps the raw
            ' coordinates.
            xP = x1
            yP = y1
            zP = z1
            TransformRealToScreen(x1, y1, z1, xP, yP, zP)
            DXTempTextData(1, DXNumberTempTexts) = clr
            DXTempTextData(2, DXNumberTempTexts) = 10
            DXTempTextData(3, DXNumberTempTexts) = xP
            DXTempTextData(4, DXNumberTempTexts) = yP
            DXTempTextData(5, DXNumberTempTexts) = zP

            DXTempTextData(6, DXNumberTempTexts) = xP
            DXTempTextData(7, DXNumberTempTexts) = yP
            DXTempTextData(8, DXNumberTempTexts) = zP

            ' Converts degrees to radians; for example, 90 becomes about 1.5708.
            DXTempTextData(9, DXNumberTempTexts) = (Angle * Global.System.Math.PI) / 180.0
        End Function
        ''' <summary>
        ''' Adds a legend label. X and Y are stored as given, without projection, and size is 13.
        ''' Growth follows the same rule as the temp texts and shares MaxDxTexts with them.
        ''' </summary>
        Public Function DXAddOneLegendText(ByVal inString As String, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal Angle As Double, clr As Integer) As Boolean
            DXNumberLegendTexts += 1
            If UBound(DXLegendTextString) < DXNumberLegendTexts Then
                Dim TotChange As Integer = DELTAMEMORY * 100
                If TotChange < MaxDxTexts / 10 Then
                    TotChange = MaxDxTexts / 10
                End If

                MaxDxTexts = TotChange
                ReDim Preserve DXLegendTextString(DXNumberLegendTexts + MaxDxTexts)
                ReDim Preserve DXLegendTextData(9, DXNumberLegendTexts + MaxDxTexts)
            End If
            DXLegendTextString(DXNumberLegendTexts) = inString
            Dim xP, yP, zP As Double
            xP = x1
            yP = y1
            zP = z1
            ' The depth is (ScreenNear / ScreenDepth) * 2, computed as Single. For example, with
            ' near 0.1 and depth 1000 it is 0.0002, which places the label close to the near
            ' plane.
            Dim zFactor As Single = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth * 2.0F

            xP = x1
            yP = y1
            zP = zFactor
            DXLegendTextData(1, DXNumberLegendTexts) = clr
            DXLegendTextData(2, DXNumberLegendTexts) = 13
            DXLegendTextData(3, DXNumberLegendTexts) = xP
            DXLegendTextData(4, DXNumberLegendTexts) = yP
            DXLegendTextData(5, DXNumberLegendTexts) = zP

            DXLegendTextData(6, DXNumberLegendTexts) = xP
            DXLegendTextData(7, DXNumberLegendTexts) = yP
            DXLegendTextData(8, DXNumberLegendTexts) = zP

            DXLegendTextData(9, DXNumberLegendTexts) = (Angle * Global.System.Math.PI) / 180.0
        End Function
        ''' <summary>
        ''' Builds a two-vertex line in one colour and passes it to InitializeTempLines with Nothing
        ''' as the second argument. If isScreen is True, the endpoints are screen positions
        ''' unprojected into world space. Otherwise they are world coordinates used as given.
        ''' </summary>
        Public Function DXAddOneTempLine(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, clr As Integer, ByVal isScreen As Boolean) As Boolean

            Dim TempdataB(1) As Lines.ModelFormat
            Dim sharpClr As Color4 = ConveryIntegerColor2SharpColor(clr)
            Dim x1p, y1p, z1p, x2p, y2p, z2p As Double
            Dim ZZ As Double
            If isScreen = True Then
                ZZ = DXSystem.Configuration.ScreenNear / DXSystem.Configuration.ScreenDepth
                TransformScreenToReal(x1, y1, z1, x1p, y1p, z1p)
                TransformScreenToReal(x2, y2, z2, x2p, y2p, z2p)

                ' In ortho views 3 and 4, each endpoint's Z is capped at camera Z - 10*ScreenNear.
                ' For example, camera Z 50 and near 0.1 give a cap of 49, which keeps the line in
                ' front of the camera.
                If DXSystem.OrthoView = 4 OrElse DXSystem.OrthoView = 3 Then
                    If (z1p > Camera.GetPosition.Z - 10 * DXSystem.Configuration.ScreenNear) Then
                        z1p = (Camera.GetPosition.Z - 10 * DXSystem.Configuration.ScreenNear)
                    End If
                    If (z2p > Camera.GetPosition.Z - 10 * DXSystem.Configuration.ScreenNear) Then
                        z2p = (Camera.GetPosition.Z - 10 * DXSystem.Configuration.ScreenNear)
                    End If
                End If
            Else
                x1p = x1
                y1p = y1
                z1p = z1
                x2p = x2
                y2p = y2
                z2p = z2
            End If
            TempdataB(0).x = x1p
            TempdataB(0).y = y1p
            TempdataB(0).z = z1p
            TempdataB(0).clr = sharpClr
            TempdataB(1).x = x2p
            TempdataB(1).y = y2p
            TempdataB(1).z = z2p
            TempdataB(1).clr = sharpClr
            InitializeTempLines(TempdataB, Nothing)

        End Function
        ''' <summary>
        ''' A colour of 0 becomes mid-grey 128,128,128. A negative value is read as a packed ARGB
        ''' integer. A positive value is decoded by ConvertIntegerToColor. Only RGB is carried over,
        ''' scaled to 0..1, and alpha is always 1. For example, 255 decodes to red, giving Color4(1,
        ''' 0, 0, 1).
        ''' </summary>
        Private Function ConveryIntegerColor2SharpColor(ByVal clr As Integer) As Color4
            Dim exportClr As Integer
            Dim Tfactor As Integer
            Dim TempColor As Global.System.Drawing.Color
            If clr = 0 Then
                TempColor = Global.System.Drawing.Color.FromArgb(Tfactor, 128, 128, 128)
                exportClr = TempColor.ToArgb
            ElseIf clr < 0 Then
                exportClr = clr
                TempColor = Global.System.Drawing.Color.FromArgb(clr)
            Else
                ' Tfactor is a local starting at 0, so the decoded alpha is 0 unless the value is
                ' at least 2^24. That alpha is dropped by the Color4 below anyway.
                TempColor = ConvertIntegerToColor(clr, Tfactor)
                exportClr = TempColor.ToArgb
            End If

            Return New Color4(TempColor.R / 255.0, TempColor.G / 255.0, TempColor.B / 255.0, 1.0)
        End Function
        ''' <summary>
        ''' Same as ConveryIntegerColor2SharpColor, except positive values go through the inverting
        ''' decoder. For example, 255 gives Color4(0, 1, 1, 1).
        ''' </summary>
        Private Function ConvertIntegerColor2SharpColorXOR(ByVal clr As Integer) As Color4
            Dim exportClr As Integer
            Dim Tfactor As Integer
            Dim TempColor As Global.System.Drawing.Color
            If clr = 0 Then
                TempColor = Global.System.Drawing.Color.FromArgb(Tfactor, 128, 128, 128)
                exportClr = TempColor.ToArgb
            ElseIf clr < 0 Then
                exportClr = clr
                TempColor = Global.System.Drawing.Color.FromArgb(clr)
            Else
                TempColor = ConvertIntegerToColorXOR(clr, Tfactor)
                exportClr = TempColor.ToArgb
            End If

            Return New Color4(TempColor.R / 255.0, TempColor.G / 255.0, TempColor.B / 255.0, 1.0)
        End Function
        ''' <summary>
        ''' Decodes the low 24 bits as R + 256*G + 65536*B. For example, 65280 gives R 0, G 255, B
        ''' 0. Any part at 2^24 and above becomes the alpha and is written back to the caller's
        ''' Tfactor. When no Tfactor is passed, alpha defaults to 255 (opaque).
        ''' </summary>
        Friend Function ConvertIntegerToColor(ByVal InColor As Integer, Optional ByRef Tfactor As Integer = 255) As Global.System.Drawing.Color
            Dim rRed As Integer
            Dim rGreen As Integer
            Dim rBlue As Integer

            Try
                ' Math.Abs throws for Integer.MinValue, and the catch then returns the empty
                ' default colour.
                InColor = Math.Abs(InColor)
                If InColor >= 256 * 256 * 256 Then
                    Dim TTE As Integer
                    ' Int floors a floating-point division. For example, 128*2^24 + 255 gives
                    ' alpha 128, leaving 255, which is red.
                    TTE = Int(InColor / 256 / 256 / 256)
                    Dim Tstore As Double = InColor - (TTE * 256 * 256 * 256)
                    InColor = Tstore
                    Tfactor = TTE
                End If
                rBlue = Int(InColor / 256 / 256)
                Dim prevResults As Double = InColor - rBlue * 256 * 256
                rGreen = Int(prevResults / 256)
                rRed = prevResults - (rGreen * 256)
                ' FromArgb throws if a part leaves 0..255, and the catch then returns an empty colour.
                ConvertIntegerToColor = Global.System.Drawing.Color.FromArgb(Tfactor, rRed, rGreen, rBlue)

            Catch ex As Exception

                ' Returns the function's implicit result, which is the default Color when no
                ' assignment was reached.
                Return ConvertIntegerToColor
            End Try
        End Function
        ''' <summary>
        ''' Same decoding as ConvertIntegerToColor, but each RGB channel is replaced by 255 minus
        ''' its value, while alpha is kept. For example, 65280 gives R 255, G 0, B 255.
        ''' </summary>
        Friend Function ConvertIntegerToColorXOR(ByVal InColor As Integer, Optional ByRef Tfactor As Integer = 255) As Global.System.Drawing.Color
            Dim rRed As Integer
            Dim rGreen As Integer
            Dim rBlue As Integer

            Try
                InColor = Math.Abs(InColor)
                If InColor >= 256 * 256 * 256 Then
                    Dim TTE As Integer
                    TTE = Int(InColor / 256 / 256 / 256)
                    Dim Tstore As Double = InColor - (TTE * 256 * 256 * 256)
                    InColor = Tstore
                    Tfactor = TTE
                End If
                rBlue = Int(InColor / 256 / 256)
                Dim prevResults As Double = InColor - rBlue * 256 * 256
                rGreen = Int(prevResults / 256)
                rRed = prevResults - (rGreen * 256)
                ConvertIntegerToColorXOR = Global.System.Drawing.Color.FromArgb(Tfactor, 255 - rRed, 255 - rGreen, 255 - rBlue)

            Catch ex As Exception

                Return ConvertIntegerToColorXOR
            End Try
        End Function
        ''' <summary>
        ''' The GDI+ surface used by all the drawing methods here. It stays Nothing until
        ''' CreateGraphics fills it.
        ''' </summary>
        Public Property Grap As Global.System.Drawing.Graphics
            Get
                Return _Grap
            End Get
            Set(value As Global.System.Drawing.Graphics)
                _Grap = value
            End Set
        End Property
        ''' <summary>
        ''' Creates the surface only when Grap is Nothing. Later calls reuse it, even if
        ''' UsingPictureBox changes afterwards.
        ''' </summary>
        Public Function CreateGraphics() As Boolean

            If Grap Is Nothing Then
                If DXSystem.UsingPictureBox = True Then
                    Grap = DXSystem.MainPicture.CreateGraphics
                Else
                    Grap = DXSystem.MainForm.CreateGraphics
                End If

                SetGraphicsAttributesForFasterDrawing(Grap)

            End If
            Return True
        End Function
        ''' <summary>
        ''' Chooses speed over quality: low interpolation, no pixel offset, high-speed compositing
        ''' and single-bit (non-antialiased) text. Shape anti-aliasing stays on unless
        ''' DoNotUseAntiAlias is passed.
        ''' </summary>
        Private Function SetGraphicsAttributesForFasterDrawing(ByVal g As Global.System.Drawing.Graphics, Optional DoNotUseAntiAlias As Boolean = False) As Boolean
            g.InterpolationMode = Global.System.Drawing.Drawing2D.InterpolationMode.Low
            If DoNotUseAntiAlias Then
                g.SmoothingMode = Global.System.Drawing.Drawing2D.SmoothingMode.None
            Else
                g.SmoothingMode = Global.System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            End If

            g.PixelOffsetMode = Global.System.Drawing.Drawing2D.PixelOffsetMode.None
            g.CompositingQuality = Global.System.Drawing.Drawing2D.CompositingQuality.HighSpeed
            g.TextRenderingHint = Global.System.Drawing.Text.TextRenderingHint.SingleBitPerPixel
            Return True
        End Function
        ''' <summary>
        ''' Draws segment i from (x1(i), y1(i)) to (x2(i), y2(i)) for i = 1 up to UBound(x1), so
        ''' element 0 is skipped. The other three arrays must be at least as long as x1.
        ''' ConvertIntegerToColor is called without Tfactor, so the pen is opaque unless clr is at
        ''' least 2^24.
        ''' </summary>
        Public Function DrawLines(ByVal x1() As Single, ByVal y1() As Single, ByVal x2() As Single, ByVal y2() As Single, ByVal clr As Integer, ByVal width As Single) As Boolean
            CreateGraphics()
            Dim mPen = New Global.System.Drawing.Pen(ConvertIntegerToColor(clr), width)
            For i As Integer = 1 To UBound(x1)
                Grap.DrawLine(mPen, x1(i), y1(i), x2(i), y2(i))

            Next
            ' A synchronous flush waits until the queued GDI+ drawing has been executed before
            ' returning.
            Grap.Flush(Global.System.Drawing.Drawing2D.FlushIntention.Sync)
            mPen.Dispose()
        End Function
        ''' <summary>
        ''' Unlike DrawLines, this does not flush; callers can batch lines and then call
        ''' FlushGraphics.
        ''' </summary>
        Public Function DrawOneLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal clr As Integer, ByVal width As Single, ByVal isDashed As Boolean) As Boolean

            CreateGraphics()
            Dim mPen = New Global.System.Drawing.Pen(ConvertIntegerToColor(clr), width)
            If isDashed = True Then
                mPen.DashStyle = Global.System.Drawing.Drawing2D.DashStyle.Dash
            End If
            Grap.DrawLine(mPen, x1, y1, x2, y2)
            mPen.Dispose()
            Return True
        End Function
        ''' <summary>
        ''' Requires CreateGraphics to have run; when Grap is Nothing this throws a
        ''' NullReferenceException.
        ''' </summary>
        Public Function FlushGraphics() As Boolean
            Grap.Flush(Global.System.Drawing.Drawing2D.FlushIntention.Sync)
            Return True
        End Function
        Public Function ClearDXGDITextData() As Boolean
            DXNumberGDITexts = 0
            ReDim DXGDITextString(0)
            ReDim DXGDITextData(9, 0)
        End Function
        ''' <summary>
        ''' The main text table has rows 0..11, two more than the other text tables. The names and
        ''' selection lists are replaced with new empty lists, and the GDI text table is cleared
        ''' too.
        ''' </summary>
        Public Function ClearDXTextData() As Boolean
            DXNumberTexts = 0
            ReDim DXTextString(0)
            ReDim DXTextData(11, 0)
            DXTextDataNames = New List(Of String)
            DXTextDataSelected = New List(Of Boolean)
            ClearDXGDITextData()
        End Function
        Public Function ClearDXTempTextData() As Boolean
            DXNumberTempTexts = 0
            ReDim DXTempTextString(0)
            ReDim DXTempTextData(9, 0)
        End Function
        Public Function ClearDXLegendTextData() As Boolean
            DXNumberLegendTexts = 0
            ReDim DXLegendTextString(0)
            ReDim DXLegendTextData(9, 0)
        End Function
        ''' <summary>
        ''' Draws each GDI text entry. Row 1 gives the colour, row 2 the Arial size in points, rows
        ''' 3–5 the world point (projected here), and row 9 the angle passed to RotateTransform,
        ''' which takes degrees. DrawString is called at origin (0,0) after the translate and
        ''' rotate, so the text is centred horizontally on the projected point and rotated about it.
        ''' A failing DrawString skips only that entry. The surface is flushed once after all
        ''' entries.
        ''' </summary>
        Public Function DrawTextGDIPlus2() As Boolean
            If DXNumberGDITexts = 0 Then Return True
            CreateGraphics()
            For i As Integer = 1 To DXNumberGDITexts
                Dim tClr As Integer = DXGDITextData(1, i)
                Dim cColor As Global.System.Drawing.Color = ConvertIntegerToColor(tClr)
                Dim XR, YR, ZR As Double

                Dim x, y As Double
                Dim z As Double
                Dim myt As String
                Dim angle As Single

                myt = DXGDITextString(i)
                Dim size As Single = DXGDITextData(2, i)
                angle = DXGDITextData(9, i)
                XR = DXGDITextData(3, i)
                YR = DXGDITextData(4, i)
                ZR = DXGDITextData(5, i)
                ' The projected depth is not used; only X and Y place the text.
                TransformRealToScreen(XR, YR, ZR, x, y, z)
                Dim font = New Global.System.Drawing.Font("Arial", size)
                Dim point = New Global.System.Drawing.PointF(0, 0)
                Dim b As New Global.System.Drawing.SolidBrush(cColor)
                Dim StringFormat = New Global.System.Drawing.StringFormat
                StringFormat.Alignment = Global.System.Drawing.StringAlignment.Center
                Dim P As Global.System.Drawing.Drawing2D.Matrix
                ' The Transform getter returns a copy. That is why P can be assigned back and then
                ' disposed without affecting Grap.
                P = Grap.Transform
                Grap.TranslateTransform(x, y)
                Grap.RotateTransform(angle)
                Try
                    Grap.DrawString(myt, font, b, point, StringFormat)
                Catch
                End Try
                Grap.RotateTransform(-angle)

                Grap.TranslateTransform(-x, -y)
                Grap.Transform = P
                ' Whatever P held, the loop ends with the identity transform. So each entry starts
                ' from an untransformed surface, and so does any later drawing.
                Grap.ResetTransform()
                font.Dispose()
                b.Dispose()
                StringFormat.Dispose()
                P.Dispose()

            Next
            FlushGraphics()
        End Function

        ''' <summary>
        ''' Same drawing as DrawTextGDIPlus2, but it reads the main text table, DXTextString and
        ''' DXTextData. Rows 10 and 11 are not used here.
        ''' </summary>
        Public Function DrawTextGDIPlus() As Boolean
            Dim cColor As Global.System.Drawing.Color
            If DXNumberTexts = 0 Then Return True
            CreateGraphics()
            For i As Integer = 1 To DXNumberTexts
                Dim tClr As Integer = DXTextData(1, i)
                cColor = ConvertIntegerToColor(tClr)

                Dim XR, YR, ZR As Double

                Dim x, y As Double
                Dim z As Double
                Dim myt As String
                Dim angle As Single

                myt = DXTextString(i)
                Dim size As Single = DXTextData(2, i)
                angle = DXTextData(9, i)
                XR = DXTextData(3, i)
                YR = DXTextData(4, i)
                ZR = DXTextData(5, i)
                TransformRealToScreen(XR, YR, ZR, x, y, z)
                Dim font = New Global.System.Drawing.Font("Arial", size)
                Dim point = New Global.System.Drawing.PointF(0, 0)
                Dim b As New Global.System.Drawing.SolidBrush(cColor)
                Dim StringFormat = New Global.System.Drawing.StringFormat
                StringFormat.Alignment = Global.System.Drawing.StringAlignment.Center
                Dim P As Global.System.Drawing.Drawing2D.Matrix
                P = Grap.Transform
                Grap.TranslateTransform(x, y)
                Grap.RotateTransform(angle)
                Try
                    Grap.DrawString(myt, font, b, point, StringFormat)
                Catch
                End Try
                Grap.RotateTransform(-angle)

                Grap.TranslateTransform(-x, -y)
                Grap.Transform = P
                Grap.ResetTransform()
                font.Dispose()
                b.Dispose()
                StringFormat.Dispose()
                P.Dispose()

            Next
            FlushGraphics()
        End Function
        Public Function DrawText() As Boolean

        End Function
        ''' <summary>
        ''' Shuts down each bounding-box line, then empties the list.
        ''' </summary>
        Public Function ClearBoundingBoxLines() As Boolean
            For Each BoundingLine In m_BoundingBoxLines
                BoundingLine.Shutdown()
                BoundingLine = Nothing
            Next
            m_BoundingBoxLines.Clear()
        End Function
    End Class
#End Region

End Namespace
