' Holds a camera as loose position, focus and up components and turns them into right-handed view
' matrices for a Z-up world. Callers set position and focus through the setters or properties,
' then call Render or RenderReflection to rebuild a matrix. The matrices are not updated when the
' components change, so a render call must follow every change before a matrix is read.
' RenderReflection mirrors the eye height about a horizontal plane. CameraDirection and
' LightDirection derive unit vectors from the same position and focus. All state is Single or
' Matrix values, so Clone yields a fully independent copy.
Imports System.Math
Imports SharpDX
Imports ZENLELIX.ZenvoTia.DX11.System

Namespace DX11.Graphics
Public Class Camera
    Implements ICloneable

    Public Property FocusX() As Single
    Public Property FocusY() As Single
    Public Property FocusZ() As Single

    Public Property PositionX() As Single
    Public Property PositionY() As Single
    Public Property PositionZ() As Single

    ''' <summary>
    ''' A second set of position and focus components; within this class only
    ''' SetZoomAllFocusAndPosition writes them.
    ''' </summary>
    Public Property FocusXG() As Single
    Public Property FocusYG() As Single
    Public Property FocusZG() As Single

    Public Property PositionXG() As Single
    Public Property PositionYG() As Single
    Public Property PositionZG() As Single

    ''' <summary>
    ''' Rotation is stored by SetRotation and returned by GetRotation but takes no part in either
    ''' view matrix, which is built only from position, focus and up.
    ''' </summary>
    Private Property RotationX() As Single
    Private Property RotationY() As Single
    Private Property RotationZ() As Single

    Public Property ViewMatrix() As Matrix
        Get
            Return m_ViewMatrix
        End Get
        Private Set(ByVal value As Matrix)
            m_ViewMatrix = value
        End Set
    End Property

    Public Property ReflectionViewMatrix() As Matrix
        Get
            Return m_ReflectionViewMatrix
        End Get
        Private Set(ByVal value As Matrix)
            m_ReflectionViewMatrix = value
        End Set
    End Property

    Private m_ViewMatrix As Matrix
    Private m_ReflectionViewMatrix As Matrix

    ''' <summary>
    ''' The default up vector (0, 0, 1) makes Z the vertical axis. Render uses these components,
    ''' whereas RenderReflection always uses (0, 0, 1).
    ''' </summary>
    Public Property UpX() As Single = 0.0F
    Public Property UpY() As Single = 0.0F
    Public Property UpZ() As Single = 1.0F

    ''' <summary>
    ''' Snapshots the current position and focus into the G components, so later changes to the live
    ''' values leave the snapshot untouched.
    ''' </summary>
    Public Sub SetZoomAllFocusAndPosition()
        PositionXG = PositionX
        PositionYG = PositionY
        PositionZG = PositionZ
        FocusXG = FocusX
        FocusYG = FocusY
        FocusZG = FocusZ
    End Sub

    Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        PositionX = x
        PositionY = y
        PositionZ = z
    End Sub

    Public Sub SetFocus(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        FocusX = x
        FocusY = y
        FocusZ = z
    End Sub

    Public Sub SetRotation(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        RotationX = x
        RotationY = y
        RotationZ = z
    End Sub

    Public Function GetPosition() As Vector3
        Return New Vector3(PositionX, PositionY, PositionZ)
    End Function

    Public Function GetFocus() As Vector3
        Return New Vector3(FocusX, FocusY, FocusZ)
    End Function

    Public Function GetRotation() As Vector3
        Return New Vector3(RotationX, RotationY, RotationZ)
    End Function

    Public Sub Render()
        Dim position = New Vector3(PositionX, PositionY, PositionZ)
        Dim focus = New Vector3(FocusX, FocusY, FocusZ)
        Dim up = New Vector3(UpX, UpY, UpZ)

        ' LookAtRH builds a right-handed view from position toward focus. Position and focus must
        ' differ, and up must not be parallel to the line between them, or the matrix degenerates.
        ViewMatrix = Matrix.LookAtRH(position, focus, up)

    End Sub

    Public Sub RenderReflection(ByVal height As Single)
        Dim up As Vector3
        Dim position As Vector3
        Dim focus As Vector3


        ' Mirrors the eye across the plane z = height. For PositionZ 10 and height 2, Z becomes
        ' -10 + 4 = -6, which is 8 units below the plane just as the camera is 8 above it; X, Y
        ' and the focus are unchanged.
        position.X = PositionX
        position.Y = PositionY
        position.Z = -PositionZ + (height * 2.0F)

        focus = New Vector3(FocusX, FocusY, FocusZ)

        up = New Vector3(0.0F, 0.0F, 1.0F)

        ReflectionViewMatrix = Matrix.LookAtRH(position, focus, up)
    End Sub

    Public Function GetReflectionViewMatrix() As Matrix
        Return m_ReflectionViewMatrix
    End Function

    ''' <summary>
    ''' The function returns a normalized vector for camera direction
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CameraDirection() As Vector3
        Dim position = New Vector3(PositionX, PositionY, PositionZ)
        Dim focus = New Vector3(FocusX, FocusY, FocusZ)

        ' Points from the eye toward the focus. For position (0, 0, 10) and focus (0, 0, 0) the
        ' result is (0, 0, -1).
        Dim value = focus - position
        value.Normalize()
        Return value

    End Function

    ''' <summary>
    ''' The function returns a normalized vector for light direction
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LightDirection() As Vector3

        'get the vector information from the camera
        Dim camPosition = GetPosition()
        Dim camFocus = GetFocus()

        'evaluate the length of the diagonal
        Dim Length = Sqrt(Pow(CDbl(camPosition.X - camFocus.X), 2.0) +
                         Pow(CDbl(camPosition.Y - camFocus.Y), 2.0) +
                         Pow(CDbl(camPosition.Z - camFocus.Z), 2.0))

        ' These are the offsets of the camera from the focus; Length is their magnitude and dHor
        ' is their length in the XY plane.
        Dim dlx = CDbl(camPosition.X - camFocus.X)
        Dim dly = CDbl(camPosition.Y - camFocus.Y)
        Dim dlz = CDbl(camPosition.Z - camFocus.Z)

        Dim dHor = Sqrt(Pow(dlx, 2.0) + Pow(dly, 2.0))


        Dim lightAngleY As Double = 0
        Dim lightAngleX As Double
        Dim alpha As Double

        Try
            lightAngleY = Acos(dlz / Length)
        Catch ex As Exception
            alpha = alpha

        End Try

        lightAngleX = lightAngleY

        alpha = ZENLELIX.ZenvoTia.DX11.System.System.CalCulateAngle2(dlx, dly)
        ' The two CalCulateAngle2 results are used below as an azimuth (alpha, via Cos and Sin on
        ' X and Y) and a polar angle from the +Z axis (beta, via Cos on Z).
        Dim beta As Double = ZENLELIX.ZenvoTia.DX11.System.System.CalCulateAngle2(dlz, dHor)

        lightAngleY = beta
        lightAngleX = lightAngleY

        ' Swings the azimuth by a quarter of pi (45 degrees) around the vertical axis through the
        ' focus.
        alpha = alpha + (Math.PI * 1.0 / 4)

        lightAngleY = lightAngleY


        If lightAngleY <= -Math.PI Then
            lightAngleY = -lightAngleX
        End If

        If lightAngleY >= Math.PI Then
            alpha = alpha
        End If

        ' Places the light point on the sphere of radius Length around the focus; Abs keeps the
        ' horizontal radius non-negative, so alpha alone picks the XY side. Example: a polar angle
        ' of 0 puts the point straight above the focus at Z + Length, and the returned direction
        ' is (0, 0, -1).
        camPosition.X = CSng(camFocus.X + (Length * Abs(Sin(lightAngleY)) * Cos(alpha)))
        camPosition.Y = CSng(camFocus.Y + (Length * Abs(Sin(lightAngleY)) * Sin(alpha)))
        camPosition.Z = CSng(camFocus.Z + (Length * Cos(lightAngleY)))


        Dim camPos2 = New Vector3(camPosition.X, camPosition.Y, camPosition.Z)
        Dim camFocus2 = New Vector3(camFocus.X, camFocus.Y, camFocus.Z)

        'get the direction vector coming out of the camera into the focus
        Dim rspLightVector = camFocus2 - camPos2

        'normalize the vector
        rspLightVector.Normalize()

        Return rspLightVector
    End Function

    ''' <summary>
    ''' MemberwiseClone is enough here because every field is a Single or a Matrix structure, so the
    ''' copy shares nothing with the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class
End Namespace
