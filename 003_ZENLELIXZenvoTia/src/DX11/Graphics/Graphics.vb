' Holds one Direct3D 11 scene: the device wrapper, a camera, shader and light objects, many lists
' of drawable geometry (models, line sets, point sets, unshaded areas) and text and handle data
' kept as separate count-and-array fields. The constructor stores the owning System, creates the
' geometry lists, sets a white background and then initializes the working plane. InitializeD3D
' must run before any geometry initializer, because each of those passes D3D.Device to the object
' it builds. Each geometry initializer appends a fresh object to its list and then initializes
' that last entry, so an object's list index matches the order of the calls that made it.
Imports SharpDX
Imports SharpDX.Toolkit.Graphics
Imports SharpDX.Direct3D

Namespace DX11.Graphics
Partial Public Class Graphics
    Implements ICloneable
    Implements IDisposable
    ''' <summary>
    ''' Set to white by the constructor. It is a System.Drawing color, not a SharpDX vector.
    ''' </summary>
    Public Property BackGroundColor As Drawing.Color

    ''' <summary>
    ''' Assigned only in the constructor and exposed read-only, so a Graphics stays tied to the
    ''' System it was built with.
    ''' </summary>
    Private m_DXSystem As ZENLELIX.ZenvoTia.DX11.System.System
    Public ReadOnly Property DXSystem() As ZENLELIX.ZenvoTia.DX11.System.System
        Get
            Return m_DXSystem
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until InitializeD3D runs. Every Initialize* geometry method reads D3D.Device,
    ''' so calling one earlier raises a NullReferenceException.
    ''' </summary>
    Private m_D3D As DX11
    Public Property D3D() As DX11
        Get
            Return m_D3D
        End Get
        Set(ByVal Value As DX11)
            m_D3D = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeCamera replaces the whole Camera object rather than adjusting the existing one.
    ''' </summary>
    Private m_Camera As Camera
    Public Property Camera() As Camera
        Get
            Return m_Camera
        End Get
        Set(ByVal Value As Camera)
            m_Camera = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from m_Models, so the indexed Models property and list counts never include the
    ''' floor. InitializeFloorModel replaces it.
    ''' </summary>
    Private m_FloorModel As Model
    Public Property FloorModel() As Model
        Get
            Return m_FloorModel
        End Get
        Set(ByVal Value As Model)
            m_FloorModel = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor creates none of the shader, light and render-texture objects from here to
    ''' ShadowShader. Each stays Nothing until it is set through its property.
    ''' </summary>
    Private m_LightShader As LightShader
    Public Property LightShader() As LightShader
        Get
            Return m_LightShader
        End Get
        Set(ByVal Value As LightShader)
            m_LightShader = Value
        End Set
    End Property

    Private m_SpotLightShader As SpotLightShader
    Public Property SpotLightShader() As SpotLightShader
        Get
            Return m_SpotLightShader
        End Get
        Set(ByVal Value As SpotLightShader)
            m_SpotLightShader = Value
        End Set
    End Property

    Private m_ColorShader As ColorShader
    Public Property ColorShader() As ColorShader
        Get
            Return m_ColorShader
        End Get
        Set(ByVal Value As ColorShader)
            m_ColorShader = Value
        End Set
    End Property

    Private m_ColorShaderW As ColorShaderW
    Public Property ColorShaderW() As ColorShaderW
        Get
            Return m_ColorShaderW
        End Get
        Set(ByVal Value As ColorShaderW)
            m_ColorShaderW = Value
        End Set
    End Property

    Private m_ColorNormalShader As ColorNormalShader
    Public Property ColorNormalShader() As ColorNormalShader
        Get
            Return m_ColorNormalShader
        End Get
        Set(ByVal Value As ColorNormalShader)
            m_ColorNormalShader = Value
        End Set
    End Property

    Private m_ColorNormal2Shader As ColorNormal2Shader
    Public Property ColorNormal2Shader() As ColorNormal2Shader
        Get
            Return m_ColorNormal2Shader
        End Get
        Set(ByVal Value As ColorNormal2Shader)
            m_ColorNormal2Shader = Value
        End Set
    End Property

    ''' <summary>
    ''' SpotLight and Light are separate slots, so the spot light and the general light can be set
    ''' and replaced independently.
    ''' </summary>
    Private m_SpotLight As Light
    Public Property SpotLight() As Light
        Get
            Return m_SpotLight
        End Get
        Set(ByVal Value As Light)
            m_SpotLight = Value
        End Set
    End Property

    Private m_Light As Light
    Public Property Light() As Light
        Get
            Return m_Light
        End Get
        Set(ByVal Value As Light)
            m_Light = Value
        End Set
    End Property

    Private m_ReflectionShader As ReflectionShader
    Public Property ReflectionShader() As ReflectionShader
        Get
            Return m_ReflectionShader
        End Get
        Set(ByVal Value As ReflectionShader)
            m_ReflectionShader = Value
        End Set
    End Property

    Private m_TextureShader As TextureShader
    Public Property TextureShader() As TextureShader
        Get
            Return m_TextureShader
        End Get
        Set(ByVal Value As TextureShader)
            m_TextureShader = Value
        End Set
    End Property


    Private m_RenderTexture As RenderTexture
    Public Property RenderTexture() As RenderTexture
        Get
            Return m_RenderTexture
        End Get
        Set(ByVal Value As RenderTexture)
            m_RenderTexture = Value
        End Set
    End Property

    Private m_DepthShader As DepthsShaderClass
    Public Property DepthShader() As DepthsShaderClass
        Get
            Return m_DepthShader
        End Get
        Set(ByVal Value As DepthsShaderClass)
            m_DepthShader = Value
        End Set
    End Property

    Private m_ShadowShader As ShadowShaderClass
    Public Property ShadowShader() As ShadowShaderClass
        Get
            Return m_ShadowShader
        End Get
        Set(ByVal Value As ShadowShaderClass)
            m_ShadowShader = Value
        End Set
    End Property
    ''' <summary>
    ''' The geometry lists are public fields, so callers can Add, Remove or Clear them directly
    ''' without going through the Initialize* methods.
    ''' </summary>
    Public m_Models As Generic.List(Of Model)

    ''' <summary>
    ''' Each list below holds one Lines object per matching Initialize* call, grouped by the role
    ''' its name gives.
    ''' </summary>
    Public m_Lines As Generic.List(Of Lines)
    Public m_FrameLines As Generic.List(Of Lines)
    Public m_BoundingBoxLines As Generic.List(Of Lines)
    Public m_GridLines As Generic.List(Of Lines)
    Public m_TempLines As Generic.List(Of Lines)
    Public m_WorkingPlaneLines As Generic.List(Of Lines)
    Public m_LegendLines As Generic.List(Of Lines)
    Public m_TempHandleLines As Generic.List(Of Lines)
    Public m_SelectionLines As Generic.List(Of Lines)
    ''' <summary>
    ''' m_UnShaddedFrameAreas and m_UnShaddedLegendAreas reuse the UnShaddedAreas type, and
    ''' m_UnShaddedFrameNormalAreas reuses UnShaddedNormalAreas.
    ''' </summary>
    Public m_UnShaddedAreas As Generic.List(Of UnShaddedAreas)
    Public m_UnShaddedNormalAreas As Generic.List(Of UnShaddedNormalAreas)
    ''' <summary>
    ''' The constructor does not create these two lists, so they are Nothing until assigned.
    ''' </summary>
    Public ShaddedNormalAreasNames As Generic.List(Of String)
    Public ShaddedNormalAreasSelected As Generic.List(Of Boolean)
    Public m_UnShaddedNormalAreas2 As Generic.List(Of UnShaddedNormalAreas2)
    Public m_UnShaddedFrameAreas As Generic.List(Of UnShaddedAreas)
    Public m_UnShaddedFrameNormalAreas As Generic.List(Of UnShaddedNormalAreas)
    Public m_UnShaddedLegendAreas As Generic.List(Of UnShaddedAreas)
    Public m_Points As Generic.List(Of Points)
    ''' <summary>
    ''' Creates every geometry list before anything can add to them, so the Initialize* methods can
    ''' call Add without a null check.
    ''' </summary>
    Public Sub New(ByVal inDXSystem As ZENLELIX.ZenvoTia.DX11.System.System)
        m_DXSystem = inDXSystem
        Me.m_Models = New Generic.List(Of Model)
        Me.m_Lines = New Generic.List(Of Lines)
        Me.m_FrameLines = New Generic.List(Of Lines)
        Me.m_GridLines = New Generic.List(Of Lines)
        Me.m_TempLines = New Generic.List(Of Lines)
        Me.m_WorkingPlaneLines = New Generic.List(Of Lines)
        Me.m_BoundingBoxLines = New Generic.List(Of Lines)
        Me.m_LegendLines = New Generic.List(Of Lines)
        Me.m_SelectionLines = New Generic.List(Of Lines)
        Me.m_Points = New Generic.List(Of Points)
        Me.m_TempHandleLines = New Generic.List(Of Lines)
        Me.m_UnShaddedAreas = New Generic.List(Of UnShaddedAreas)
        Me.m_UnShaddedFrameAreas = New Generic.List(Of UnShaddedAreas)
        Me.m_UnShaddedNormalAreas = New Generic.List(Of UnShaddedNormalAreas)
        Me.m_UnShaddedNormalAreas2 = New Generic.List(Of UnShaddedNormalAreas2)
        Me.m_UnShaddedFrameNormalAreas = New Generic.List(Of UnShaddedNormalAreas)
        Me.m_UnShaddedLegendAreas = New Generic.List(Of UnShaddedAreas)
        ' This default can be overwritten through the public property at any time after
        ' construction.
        Me.BackGroundColor = Drawing.Color.White

        ' Runs last, after the lists exist and the background is set, and hands this instance to
        ' the working plane.
        Me.WorkingPlane.Initialize(Me)
    End Sub
    ''' <summary>
    ''' Default property, so graphics(i) reads m_Models(i). An index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException. The setter only replaces an existing entry and cannot append
    ''' one.
    ''' </summary>
    Default Public Property Models(ByVal index As Integer) As Model
        Get
            Return Me.m_Models(index)
        End Get
        Set(ByVal value As Model)
            Me.m_Models(index) = value
        End Set
    End Property
    ''' <summary>
    ''' The property has the same name as the Lines type. Like the indexed properties after it, it
    ''' only reads or replaces an existing element of its list.
    ''' </summary>
    Public Property Lines(ByVal index As Integer) As Lines
        Get
            Return Me.m_Lines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_Lines(index) = value
        End Set
    End Property
    Public Property FrameLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_FrameLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_FrameLines(index) = value
        End Set
    End Property
    Public Property BoundingBoxLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_BoundingBoxLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_BoundingBoxLines(index) = value
        End Set
    End Property
    Public Property GridLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_GridLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_GridLines(index) = value
        End Set
    End Property
    Public Property TempLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_TempLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_TempLines(index) = value
        End Set
    End Property
    Public Property WorkingPlaneLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_WorkingPlaneLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_WorkingPlaneLines(index) = value
        End Set
    End Property
    Public Property LegendLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_LegendLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_LegendLines(index) = value
        End Set
    End Property
    Public Property TempHandleLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_TempHandleLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_TempHandleLines(index) = value
        End Set
    End Property
    Public Property SelectionLines(ByVal index As Integer) As Lines
        Get
            Return Me.m_SelectionLines(index)
        End Get
        Set(ByVal value As Lines)
            Me.m_SelectionLines(index) = value
        End Set
    End Property
    ''' <summary>
    ''' Index 0 here is the first object made by InitializeUnShaddedAreas, including any empty
    ''' placeholder that call left behind.
    ''' </summary>
    Public Property UnShaddedAreas(ByVal index As Integer) As UnShaddedAreas
        Get
            Return Me.m_UnShaddedAreas(index)
        End Get
        Set(ByVal value As UnShaddedAreas)
            Me.m_UnShaddedAreas(index) = value
        End Set
    End Property
    Public Property UnShaddedNormalAreas(ByVal index As Integer) As UnShaddedNormalAreas
        Get
            Return Me.m_UnShaddedNormalAreas(index)
        End Get
        Set(ByVal value As UnShaddedNormalAreas)
            Me.m_UnShaddedNormalAreas(index) = value
        End Set
    End Property
    Public Property UnShaddedNormalAreas2(ByVal index As Integer) As UnShaddedNormalAreas2
        Get
            Return Me.m_UnShaddedNormalAreas2(index)
        End Get
        Set(ByVal value As UnShaddedNormalAreas2)
            Me.m_UnShaddedNormalAreas2(index) = value
        End Set
    End Property
    Public Property UnShaddedFrameAreas(ByVal index As Integer) As UnShaddedAreas
        Get
            Return Me.m_UnShaddedFrameAreas(index)
        End Get
        Set(ByVal value As UnShaddedAreas)
            Me.m_UnShaddedFrameAreas(index) = value
        End Set
    End Property
    Public Property UnShaddedFrameNormalAreas(ByVal index As Integer) As UnShaddedNormalAreas
        Get
            Return Me.m_UnShaddedFrameNormalAreas(index)
        End Get
        Set(ByVal value As UnShaddedNormalAreas)
            Me.m_UnShaddedFrameNormalAreas(index) = value
        End Set
    End Property
    Public Property UnShaddedLegendAreas(ByVal index As Integer) As UnShaddedAreas
        Get
            Return Me.m_UnShaddedLegendAreas(index)
        End Get
        Set(ByVal value As UnShaddedAreas)
            Me.m_UnShaddedLegendAreas(index) = value
        End Set
    End Property
    ''' <summary>
    ''' Same indexing rule as the others, for the list filled by InitializePoints.
    ''' </summary>
    Public Property Points(ByVal index As Integer) As Points
        Get
            Return Me.m_Points(index)
        End Get
        Set(ByVal value As Points)
            Me.m_Points(index) = value
        End Set
    End Property


    ''' <summary>
    ''' Both flags default to False.
    ''' </summary>
    Public Property DoNotShowFloor As Boolean
    Public Property DoNotShowTexture As Boolean

    Public Property ToolIsDrawing As Boolean


    Public Property FontBatch As SharpBatch

    ''' <summary>
    ''' Zero until InitializeD3D sets it to 1.
    ''' </summary>
    Private m_FrameLineThickness As Single
    Public Property FrameLineThickness() As Single
        Get
            Return m_FrameLineThickness
        End Get
        Set(ByVal Value As Single)
            m_FrameLineThickness = Value
        End Set
    End Property

    ''' <summary>
    ''' Private and starts as False.
    ''' </summary>
    Private m_useLineThickness As Boolean = False

    ''' <summary>
    ''' The lighting switches are Integers that default to 0. SpecularPower defaults to 10 and
    ''' BackFaceRendering to True. The plan and elevation values, and AmbientFactor, start at 0.
    ''' </summary>
    Public Property UseBackFaceColor As Integer = 0
    Public Property UseDirectionalLight As Integer = 0
    Public Property UseSpecularLight As Integer = 0
    Public Property UseLightDarkness As Integer = 0
    Public Property UseMaterialForLighting As Integer = 0
    Public Property BackFaceColor As New Vector4(0, 0, 0, 0)
    Public Property SpecularLightPlan As Single = 0
    Public Property SpecularLightElevation As Single = 0
    Public Property DirectionalLightPlan As Single = 0
    Public Property DirectionalLightElevation As Single = 0
    Public Property SpecularPower As Single = 10
    Public Property AmbientFactor As Single = 0
    Public Property BackFaceRendering As Boolean = True

    ''' <summary>
    ''' Public field initialized by the constructor with this instance.
    ''' </summary>
    Public WorkingPlane As StrWorkingPlane

    ''' <summary>
    ''' Shared, so one rotation value is common to every Graphics instance, and it is private to
    ''' this class.
    ''' </summary>
    Private Shared m_Rotation As Single
    Private Shared Property Rotation() As Single
        Get
            Return m_Rotation
        End Get
        Set(ByVal Value As Single)
            m_Rotation = Value
        End Set
    End Property

    ''' <summary>
    ''' Public matrix field with no assignment in this class. Its value is whatever the last writer
    ''' stored.
    ''' </summary>
    Public CurrentWVP As Matrix

    ''' <summary>
    ''' Creates the DX11 wrapper and passes configuration, window handle and inString through to its
    ''' Initialize. It returns False when that call returns False or throws. Exceptions never reach
    ''' the caller: the user sees a message box with the message, stack trace and source.
    ''' </summary>
    Public Function InitializeD3D(ByVal configuration As ZENLELIX.ZenvoTia.DX11.System.SystemConfiguration, ByVal windowHandle As IntPtr, ByRef inString() As String) As Boolean
        Try
            ' D3D is assigned before Initialize runs. After a failure it still points to that DX11
            ' object instead of Nothing.
            D3D = New DX11(Me)
            m_FrameLineThickness = 1
            Dim result As Boolean

            ' inString is ByRef, so any change DX11.Initialize makes to the array reaches the
            ' caller.
            result = D3D.Initialize(configuration, windowHandle, inString)
            If Not result Then
                Return False
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Could not initialize Direct3D" + ControlChars.Lf + "Error is '" + ex.Message + "'!" + ControlChars.NewLine + ex.StackTrace + ControlChars.NewLine + ex.Source)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a new camera and applies the steps in order: eye position, focus point, then
    ''' SetZoomAllFocusAndPosition. It always returns True.
    ''' </summary>
    Public Function InitializeCamera(ByVal Eyex As Single, ByVal EyeY As Single, ByVal EyeZ As Single, ByVal FocusX As Single, ByVal FocusY As Single, ByVal FocusZ As Single) As Boolean
        Camera = New Camera()
        Camera.SetPosition(Eyex, EyeY, EyeZ)
        Camera.SetFocus(FocusX, FocusY, FocusZ)
        Camera.SetZoomAllFocusAndPosition()

        Return True
    End Function
    ''' <summary>
    ''' Appends a new Model and initializes it with inModel and a bitmap. The bitmap is inbmp when
    ''' it is given. Otherwise it is My.Resources.conc when IsConcrete is True, or
    ''' My.Resources.Steel when it is False. The new model's index is the old Count. For example,
    ''' with 3 models the new one is m_Models(3).
    ''' </summary>
    Public Function InitializeOneModel(ByVal inModel() As Model.ModelFormat, ByVal IsConcrete As Boolean, ByVal inbmp As Bitmap) As Boolean
        Dim _Result As Boolean
        ' The model is added before the checks below, so the list grows by one on every call, even
        ' when the method returns early or fails.
        Me.m_Models.Add(New Model())
        Dim indexModels As Integer = Me.m_Models.Count - 1
        ' An empty inModel returns True and leaves an uninitialized Model in the list as a
        ' placeholder that keeps later indices in call order.
        If inModel.Count = 0 Then
            Return True
        End If

        ' A supplied bitmap overrides IsConcrete completely. The flag matters only when inbmp is
        ' Nothing.
        If inbmp Is Nothing Then
            If IsConcrete Then
                _Result = Me.m_Models(indexModels).Initialize(D3D.Device, inModel, "seafloor.dds", My.Resources.conc)
                If Not _Result Then
                    MessageBox.Show("Could not initialize the model object.")
                    Return False
                End If
            Else
                ' On failure the message names model2 in both the Steel branch and the
                ' supplied-bitmap branch.
                _Result = Me.m_Models(indexModels).Initialize(D3D.Device, inModel, "seafloor.dds", My.Resources.Steel)
                If Not _Result Then
                    MessageBox.Show("Could not initialize the model2 object.")
                    Return False
                End If
            End If
        Else
            _Result = Me.m_Models(indexModels).Initialize(D3D.Device, inModel, "seafloor.dds", inbmp)
            If Not _Result Then
                MessageBox.Show("Could not initialize the model2 object.")
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' FloorModel is replaced before Initialize runs. If that call returns False, the new, failed
    ''' Model remains in FloorModel. Nothing here skips an empty inModel.
    ''' </summary>
    Public Function InitializeFloorModel(ByVal inModel() As Model.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        FloorModel = New Model()

        _Result = FloorModel.Initialize(D3D.Device, inModel, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the floor model object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same append-then-initialize pattern as InitializeOneModel, for m_Lines. The new set's index
    ''' is the list Count before the call, and a failed set stays in the list.
    ''' </summary>
    Public Function InitializeLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_Lines.Add(New Lines)
        Dim indexLines As Integer = Me.m_Lines.Count - 1
        ' An empty array returns True and leaves an uninitialized Lines placeholder at the new
        ' index.
        If inLines.Count = 0 Then
            Return True
        End If

        _Result = Me.m_Lines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same as InitializeLines but for m_FrameLines, including the early return on an empty array.
    ''' </summary>
    Public Function InitializeFrameLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_FrameLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_FrameLines.Count - 1
        If inLines.Count = 0 Then
            Return True
        End If

        _Result = Me.m_FrameLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same as InitializeLines but for m_GridLines.
    ''' </summary>
    Public Function InitializeGridLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_GridLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_GridLines.Count - 1
        If inLines.Count = 0 Then
            Return True
        End If

        _Result = Me.m_GridLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Unlike the methods above, this one has no empty-array check. An empty inLines goes straight
    ''' to Lines.Initialize, and its result decides the return value. The working-plane,
    ''' bounding-box, legend, temp-handle, selection and point initializers below follow the same
    ''' path.
    ''' </summary>
    Public Function InitializeTempLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_TempLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_TempLines.Count - 1
        _Result = Me.m_TempLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_WorkingPlaneLines, which the WorkingPlane uses through this instance only if
    ''' its own code reads this list.
    ''' </summary>
    Public Function InitializeWorkingPlaneLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_WorkingPlaneLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_WorkingPlaneLines.Count - 1
        _Result = Me.m_WorkingPlaneLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_BoundingBoxLines. It is separate from the DXBoundingBoxLines array declared
    ''' further down, which this method never reads.
    ''' </summary>
    Public Function InitializeBoundingBoxLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_BoundingBoxLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_BoundingBoxLines.Count - 1
        _Result = Me.m_BoundingBoxLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_LegendLines. Like the other line sets, it is addressed later by its call order.
    ''' </summary>
    Public Function InitializeLegendLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_LegendLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_LegendLines.Count - 1
        _Result = Me.m_LegendLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_TempHandleLines. Every call adds an entry, so callers that rebuild these lines
    ''' must clear the list themselves, or it keeps growing.
    ''' </summary>
    Public Function InitializeTempHandleLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_TempHandleLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_TempHandleLines.Count - 1
        _Result = Me.m_TempHandleLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_SelectionLines with the same growth rule as the temporary handle lines.
    ''' </summary>
    Public Function InitializeSelectionLines(ByVal inLines() As Lines.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_SelectionLines.Add(New Lines)
        Dim indexLines As Integer = Me.m_SelectionLines.Count - 1
        _Result = Me.m_SelectionLines(indexLines).Initialize(D3D.Device, inLines, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_Points and initializes the new set with inPoints. It has no empty-array check,
    ''' and a failed set stays in the list.
    ''' </summary>
    Public Function InitializePoints(ByVal inPoints() As Points.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_Points.Add(New Points)
        Dim indexPoints As Integer = Me.m_Points.Count - 1
        _Result = Me.m_Points(indexPoints).Initialize(D3D.Device, inPoints, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the points object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Appends to m_UnShaddedAreas and returns True early on an empty array, leaving a placeholder
    ''' at the new index. The failure message says lines object even though it builds areas.
    ''' </summary>
    Public Function InitializeUnShaddedAreas(ByVal inUnShaddedAreas() As UnShaddedAreas.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_UnShaddedAreas.Add(New UnShaddedAreas)
        Dim index As Integer = Me.m_UnShaddedAreas.Count - 1
        If inUnShaddedAreas.Count = 0 Then
            Return True
        End If


        _Result = Me.m_UnShaddedAreas(index).Initialize(D3D.Device, inUnShaddedAreas, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same pattern for m_UnShaddedNormalAreas2, with the same early return on an empty array.
    ''' </summary>
    Public Function InitializeUnShaddedNormalAreas2(ByVal inUnShaddedNormalAreas2() As UnShaddedNormalAreas2.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_UnShaddedNormalAreas2.Add(New UnShaddedNormalAreas2)
        Dim index As Integer = Me.m_UnShaddedNormalAreas2.Count - 1
        If inUnShaddedNormalAreas2.Count = 0 Then
            Return True
        End If


        _Result = Me.m_UnShaddedNormalAreas2(index).Initialize(D3D.Device, inUnShaddedNormalAreas2, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Builds an UnShaddedAreas object but stores it in m_UnShaddedFrameAreas, so frame areas and
    ''' plain areas keep separate index sequences.
    ''' </summary>
    Public Function InitializeUnShaddedFrameAreas(ByVal inUnShaddedFrameAreas() As UnShaddedAreas.ModelFormat, ByVal inBMP As Bitmap) As Boolean
        Dim _Result As Boolean
        Me.m_UnShaddedFrameAreas.Add(New UnShaddedAreas)
        Dim index As Integer = Me.m_UnShaddedFrameAreas.Count - 1
        If inUnShaddedFrameAreas.Count = 0 Then
            Return True
        End If

        _Result = Me.m_UnShaddedFrameAreas(index).Initialize(D3D.Device, inUnShaddedFrameAreas, "seafloor.dds", inBMP)
        If Not _Result Then
            MessageBox.Show("Could not initialize the lines object.")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' These Direct3D state objects are private fields that this class never creates. Each is
    ''' Nothing until assigned.
    ''' </summary>
    Private _rasterState As SharpDX.Direct3D11.RasterizerState
    Private _blendState As SharpDX.Direct3D11.BlendState
    Private _depthState As SharpDX.Direct3D11.DepthStencilState
    Private _samplerState As SharpDX.Direct3D11.SamplerState

    ''' <summary>
    ''' NumberStorys and the Story* integer arrays are public fields with no allocation here. The
    ''' arrays stay Nothing until a caller assigns them.
    ''' </summary>
    Public RenderForStorys As Boolean
    Public NumberStorys As Integer
    Public StoryFrameLine() As Integer
    Public StoryLine() As Integer
    Public StoryUnShaddedFrameArea() As Integer
    Public StoryUnShaddedArea() As Integer
    Public StoryModel() As Integer

    ''' <summary>
    ''' A private GDI+ Graphics reference, separate from this class despite the shared name.
    ''' </summary>
    Private _Grap As Drawing.Graphics

    ''' <summary>
    ''' Each text group is a count plus a string array plus a two-dimensional Single array. The
    ''' arrays are neither allocated nor resized here, so the count and the array lengths are kept
    ''' in step only by whoever writes them.
    ''' </summary>
    Public DXNumberTexts As Integer
    Public DXTextString() As String
    Public DXTextData(,) As Single


    ''' <summary>
    ''' These lists are not created by the constructor, unlike the geometry lists, so they are
    ''' Nothing until assigned.
    ''' </summary>
    Public DXTextDataNames As Generic.List(Of String)
    Public DXTextDataSelected As Generic.List(Of Boolean)

    Public DXNumberGDITexts As Integer
    Public DXGDITextString() As String
    Public DXGDITextData(,) As Single


    ''' <summary>
    ''' Public defaults, 100 and 10. Nothing in this class reads them.
    ''' </summary>
    Public MaxDxTexts As Integer = 100
    Public DELTAMEMORY As Short = 10


    Public DXNumberTempTexts As Integer
    Public DXTempTextString() As String
    Public DXTempTextData(,) As Single

    ''' <summary>
    ''' SnapText starts as an empty string. Its coordinates are Doubles, and its color is an
    ''' Integer.
    ''' </summary>
    Public SnapText As String = ""
    Public SnapTextX As Double
    Public SnapTextY As Double
    Public SnapTextZ As Double
    Public SnapTextClr As Integer

    ''' <summary>
    ''' Legend texts follow the same count-and-arrays layout as the other text groups.
    ''' </summary>
    Public DXNumberLegendTexts As Integer
    Public DXLegendTextString() As String
    Public DXLegendTextData(,) As Single


    ''' <summary>
    ''' Count plus a two-dimensional Single array of line data. This is independent of the
    ''' m_BoundingBoxLines list of Lines objects.
    ''' </summary>
    Public DXNumberBoundingBoxLines As Integer
    Public DXBoundingBoxLines(,) As Single

    Public DXNumberLegendLines As Integer
    Public DXLegendLines(,) As Single


    Public DXNumberSelectionLines As Integer
    Public DXSelectionLines(,) As Single
    ''' <summary>
    ''' The handle line and handle text coordinate arrays use Double, while the other line arrays
    ''' above use Single.
    ''' </summary>
    Public DXHandleLines(,) As Double
    Public DXNumberHandleLines As Integer
    Public DXNumberHandleTexts As Integer
    Public DXHandleTexts() As String
    Public DXHandleTextsCoord(,) As Double
    Public DXNumberHandleAreas As Integer
    ''' <summary>
    ''' An array of DXTriangleCollectionX paired with DXNumberHandleAreas. Like the other arrays
    ''' here, it is not allocated in this class.
    ''' </summary>
    Public DXHandleAreas() As DXTriangleCollectionX
End Class
End Namespace
