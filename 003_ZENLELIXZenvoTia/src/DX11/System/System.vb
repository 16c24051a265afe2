' Hosts a Direct3D 11 viewer on either its own WinForms form or a caller-supplied PictureBox, and
' owns the configuration, input and graphics objects. Setup runs through Initialize, or through
' the separate InitializeConfiguration, InitializeWindows, InitializeInput and InitializeGraphics
' steps, each of which creates its object only while it is still Nothing. Mouse handlers pick a
' mode string and then call the pan, zoom, orbit, walk and elevator routines. Those routines
' rebuild the projection from three shared values: m_ZoomFactor and the pan offsets DX and DY kept
' on Graphics.D3D. Frames are drawn either by Run's DoEvents loop for the built-in form or by
' callers invoking RenderFrame, and Shutdown releases graphics, input and windows in that order.
Imports ZENLELIX.ZenvoTia.DX11.Inputs
Imports ZENLELIX.ZenvoTia.DX11.Graphics
Imports SharpDX

Namespace DX11.System
''' <summary>
''' One instance drives one view. Every zoom, pan and limit calculation measures MainPicture when
''' UsingPictureBox is True and MainForm otherwise, so the active surface must be set before any of
''' those methods run.
''' </summary>
Public Class System
    Implements ICloneable

    Public Property Elevation As Double 'used in model 3d
    Public Property ToolDrawingMouseIsMoving As Boolean
    Public Property ToolIsDrawing As Boolean 'am I currently drawing single tools, ie cursor movement should have snap enabled?

    ''' <summary>
    ''' Starts in DynamicRotation mode with zoom 1 and OrthoView 0, and m_Perspective defaults to
    ''' True, so the first projection built is a perspective one. Turning on SharpDX's
    ''' release-on-finalizer lets DirectX objects that were never disposed be released when
    ''' collected, which pairs with the forced collections in Shutdown and Clear.
    ''' </summary>
    Public Sub New()
        SharpDX.Configuration.EnableReleaseOnFinalizer = True
        m_CurrentMouseMode = "DynamicRotation"
        m_ZoomFactor = 1
        m_OrthoView = 0
    End Sub

    ''' <summary>
    ''' Holds one of the mode strings matched in the mouse handlers: DynamicRotation, Pan, Walk,
    ''' Rotate or Elevator. Any other value makes FormMouseMove ignore drags and FormMouseUp skip
    ''' the legend refresh.
    ''' </summary>
    Public Property CurrentMouseMode As String
        Get
            Return m_CurrentMouseMode
        End Get
        Set(value As String)
            m_CurrentMouseMode = value
        End Set
    End Property
    Private m_CurrentMouseMode As String

    ''' <summary>
    ''' When True, mouse presses and releases no longer switch CurrentMouseMode. A left double-click
    ''' sets it back to False.
    ''' </summary>
    Public Property FixedMouseMode As Boolean
        Get
            Return m_FixedMouseMode
        End Get
        Set(value As Boolean)
            m_FixedMouseMode = value
        End Set
    End Property
    Private m_FixedMouseMode As Boolean = False

    ''' <summary>
    ''' Set to this instance by both InitializeWindows overloads and cleared by ShutdownWindows.
    ''' </summary>
    Private Property ApplicationHandle As ZENLELIX.ZenvoTia.DX11.System.System
        Get
            Return m_ApplicationHandle
        End Get
        Set(value As ZENLELIX.ZenvoTia.DX11.System.System)
            m_ApplicationHandle = value
        End Set
    End Property
    Private m_ApplicationHandle As ZENLELIX.ZenvoTia.DX11.System.System

    Private Property ApplicationName As String
        Get
            Return m_ApplicationName
        End Get
        Set(value As String)
            m_ApplicationName = value
        End Set
    End Property
    Private m_ApplicationName As String

    ''' <summary>
    ''' Created by InitializeWindows() when not already set. Its Handle is the render target for
    ''' Initialize(String()) and InitializeGraphics(String()), and its outer size feeds the view
    ''' math while UsingPictureBox is False.
    ''' </summary>
    Public Property MainForm As Global.System.Windows.Forms.Form
        Get
            Return m_MainForm
        End Get
        Set(value As Global.System.Windows.Forms.Form)
            m_MainForm = value
        End Set
    End Property
    Private m_MainForm As Global.System.Windows.Forms.Form

    Public Property MainPicture As Global.System.Windows.Forms.PictureBox
        Get
            Return m_MainPicture
        End Get
        Set(value As Global.System.Windows.Forms.PictureBox)
            m_MainPicture = value
        End Set
    End Property
    Private m_MainPicture As Global.System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Chooses which control every zoom, pan and limit calculation measures. Only
    ''' InitializeWindows(PictureBox) sets it True, and InitializeWindows() resets it to False.
    ''' </summary>
    Public UsingPictureBox As Boolean = False

    ''' <summary>
    ''' Last window state seen by FormResize, used to detect changes such as Normal to Maximized.
    ''' </summary>
    Private Property CurrentFormWindowState As Global.System.Windows.Forms.FormWindowState
        Get
            Return m_CurrentFormWindowState
        End Get
        Set(value As Global.System.Windows.Forms.FormWindowState)
            m_CurrentFormWindowState = value
        End Set
    End Property
    Private m_CurrentFormWindowState As Global.System.Windows.Forms.FormWindowState

    ''' <summary>
    ''' The setter is private, so only the InitializeConfiguration overloads and the Initialize
    ''' methods create the configuration. Its ScreenNear and ScreenDepth are the near and far planes
    ''' of every projection built here.
    ''' </summary>
    Public Property Configuration As SystemConfiguration
        Get
            Return m_Configuration
        End Get
        Private Set(value As SystemConfiguration)
            m_Configuration = value
        End Set
    End Property
    Private m_Configuration As SystemConfiguration

    Public Property Input As Input
        Get
            Return m_Input
        End Get
        Private Set(value As Input)
            m_Input = value
        End Set
    End Property
    Private m_Input As Input

    Public Property Graphics As Graphics.Graphics
        Get
            Return m_Graphics
        End Get
        Private Set(ByVal Value As Graphics.Graphics)
            m_Graphics = Value
        End Set
    End Property
    Private m_Graphics As Graphics.Graphics

    ''' <summary>
    ''' Forwards to the configuration, so InitializeConfiguration or Initialize must have run first.
    ''' </summary>
    Public Sub SetScreenNear(InValue As Single)
        m_Configuration.SetScreenNear(InValue)
    End Sub

    Public Sub SetScreendepth(invalue As Single)
        m_Configuration.SetScreendepth(invalue)
    End Sub

    ''' <summary>
    ''' Stores the zoom without rebuilding the projection; call RecalculateMatrices afterwards to
    ''' see it. In perspective the frustum width at the near plane equals this value, and in
    ''' orthographic views it is model units per pixel.
    ''' </summary>
    Public Sub SetZoomFactor(ByVal InValue As Single)
        m_ZoomFactor = InValue
    End Sub

    Public ReadOnly Property ZoomFactor As Single
        Get
            Return m_ZoomFactor
        End Get

    End Property
    ''' <summary>
    ''' Model distance per pixel of mouse travel in Walk and Elevator drags. For example, 0.5 turns
    ''' a 10-pixel drag into a move of 5 units.
    ''' </summary>
    Public Property WalkStep As Double
        Get
            Return m_WalkStep
        End Get
        Private Set(ByVal value As Double)
            m_WalkStep = value
        End Set
    End Property
    Private m_WalkStep As Double

    Public Sub SetWalkStep(ByVal Invalue As Double)
        m_WalkStep = Invalue
    End Sub
    ''' <summary>
    ''' Zero allows a perspective projection when Perspective is also True, and it enables the
    ''' Rotate, Walk, Elevator and orbit drags in FormMouseMove. Any other value forces orthographic
    ''' matrices and turns those drags off.
    ''' </summary>
    Public Property OrthoView As Integer
        Get
            Return m_OrthoView
        End Get
        Set(value As Integer)
            m_OrthoView = value
        End Set
    End Property
    Private m_OrthoView As Integer
    Public Sub SetOrthoView(ByVal Invalue As Integer)
        m_OrthoView = Invalue
    End Sub
    ''' <summary>
    ''' Chooses a perspective projection only while OrthoView is 0; the zoom-window code also reads
    ''' it on its own to choose its bounds formula.
    ''' </summary>
    Public Property Perspective As Boolean
        Get
            Return m_Perspective
        End Get
        Set(value As Boolean)
            m_Perspective = value
        End Set
    End Property
    Private m_Perspective As Boolean = True
    Public Sub SetPerspective(ByVal Invalue As Boolean)
        m_Perspective = Invalue
    End Sub

    ''' <summary>
    ''' RenderFrame and RenderFrameBlank draw only while this is True. Only Initialize(String())
    ''' sets it, so picture-box hosts must set it themselves.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property
    Private m_Enabled As Boolean

    ''' <summary>
    ''' Initialize(String()) sets this True after graphics start. The InitializeGraphics overloads
    ''' pass their own parameter instead and leave this property unchanged.
    ''' </summary>
    Public Property DoMultiSampling As Boolean
        Get
            Return m_DoMultiSampling
        End Get
        Set(ByVal value As Boolean)
            m_DoMultiSampling = value
        End Set
    End Property
    Private m_DoMultiSampling As Boolean

    ''' <summary>
    ''' Creates a default SystemConfiguration only if none exists, so a second call keeps the first
    ''' configuration. It always returns True.
    ''' </summary>
    Public Function InitializeConfiguration() As Boolean


        If Configuration Is Nothing Then
            Configuration = New SystemConfiguration()
        End If

        Return True

    End Function
    ''' <summary>
    ''' The title and size are used only when no configuration exists yet; if one is already present
    ''' these arguments are ignored.
    ''' </summary>
    Public Function InitializeConfiguration(ByVal intitle As String, inwidth As Integer, inheight As Integer) As Boolean
        If m_Configuration Is Nothing Then
            Configuration = New SystemConfiguration(intitle, inwidth, inheight)
        End If

        Return True

    End Function
    ''' <summary>
    ''' Creates and initializes Input once; later calls return True without touching it.
    ''' </summary>
    Public Function InitializeInput() As Boolean
        If Input Is Nothing Then
            Input = New Input()
            m_Input.Initialize()
        End If
        Return True
    End Function

#Region "Initialize"
    ''' <summary>
    ''' Renders into MainForm's handle, so InitializeWindows() must have created the form first.
    ''' Graphics is assigned before its Initialize runs and is kept even when Initialize returns
    ''' False, so a repeat call finds it set and returns True.
    ''' </summary>
    Public Function InitializeGraphics(ByVal inString As String()) As Boolean
        If Me.Graphics Is Nothing Then
            m_Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, MainForm.Handle, inString) Then
                Return False
            End If

        End If
        Return True

    End Function
    ''' <summary>
    ''' Binds graphics to the given PictureBox's handle. It does not set MainPicture or
    ''' UsingPictureBox, which the view math reads, so InitializeWindows(PictureBox) is also needed.
    ''' </summary>
    Public Function InitializeGraphics(ByVal inPictureBox As PictureBox, ByRef inString As String()) As Boolean
        If Me.Graphics Is Nothing Then
            Me.Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, inPictureBox.Handle, inString) Then
                Return False
            End If

        End If
        Return True

    End Function

    ''' <summary>
    ''' The DoMultiSampling parameter hides the property of the same name; the parameter is only
    ''' passed to Graphics.Initialize and is not stored.
    ''' </summary>
    Public Function InitializeGraphics(ByVal inPictureBox As PictureBox, ByRef inString As String(), ByVal DoMultiSampling As Boolean) As Boolean
        If Me.Graphics Is Nothing Then
            Me.Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, inPictureBox.Handle, inString, DoMultiSampling) Then
                Return False
            End If

        End If
        Return True

    End Function
    ''' <summary>
    ''' Antialiasing and multisampling flags go straight to Graphics.Initialize, and neither is
    ''' stored on this object.
    ''' </summary>
    Public Function InitializeGraphics(ByVal inPictureBox As PictureBox, ByRef inString As String(), ByVal DoAntialiasing As Boolean, ByVal DoMultiSampling As Boolean) As Boolean
        If Me.Graphics Is Nothing Then
            Me.Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, inPictureBox.Handle, inString, DoAntialiasing, DoMultiSampling) Then
                Return False
            End If

        End If
        Return True

    End Function

    ''' <summary>
    ''' Full setup for the built-in form: configuration, then the window, then input, then graphics
    ''' bound to the window's handle. The window must exist before graphics because its handle is
    ''' the render target. DoMultiSampling is set only after graphics start. On failure the method
    ''' returns False, with Enabled already True.
    ''' </summary>
    Public Function Initialize(ByRef inString As String()) As Boolean
        Enabled = True
        If Configuration Is Nothing Then
            Configuration = New SystemConfiguration()
        End If

        Call InitializeWindows()

        ' Create and initialize the input object, used to read the keyboard input from the user.
        If Input Is Nothing Then
            Input = New Input()
            m_Input.Initialize()
        End If

        If Me.Graphics Is Nothing Then
            Me.Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, MainForm.Handle, inString) Then
                Return False
            End If

        End If
        m_DoMultiSampling = True
        Return True
    End Function

    ''' <summary>
    ''' Initializes the windows.
    ''' </summary>
    Public Sub InitializeWindows()
        ' The flag is reset before the early return. Calling this after a picture-box setup
        ' therefore switches the view math back to the form even when MainForm already exists.
        UsingPictureBox = False
        If MainForm IsNot Nothing Then
            Return
        End If

        ApplicationHandle = Me
        ApplicationName = "Engine"
        MainForm = New Global.System.Windows.Forms.Form()

        'client size for windows size including icon at top of screen
        With MainForm
            ' ClientSize is set instead of Size, so the drawable area matches the configured width
            ' and height. The border style comes from a shared SystemConfiguration member.
            .ClientSize = New Global.System.Drawing.Size(Configuration.Width, Configuration.Height)
            .FormBorderStyle = SystemConfiguration.BorderStyle

            .ShowIcon = False
            .ShowInTaskbar = False
        End With

    End Sub
    ''' <summary>
    ''' Records the picture box as the surface for all view math and creates no form.
    ''' Initialize(PictureBox, String()) then binds graphics to the same control.
    ''' </summary>
    Public Sub InitializeWindows(ByVal inpictureBox As PictureBox)
        UsingPictureBox = True
        m_MainPicture = inpictureBox
        ApplicationHandle = Me
        ApplicationName = "Engine"
    End Sub
#End Region

#Region "Must Open A New Window?"

    ''' <summary>
    ''' Shows MainForm owned by the given form; MainForm must already exist.
    ''' </summary>
    Public Sub ShowWindow(ByVal inform As Form)
        MainForm.Show(inform)
    End Sub
#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Ends both Run's loop and MainLoop. Run wires this handler to MainForm.FormClosed.
    ''' </summary>
    Public Sub FormClosed(o As [Object], args As EventArgs)
        isFormClosed = True
    End Sub

    Public Sub FormMouseEnter(o As [Object], args As EventArgs)
    End Sub

    Public Sub FormMouseLeave(o As [Object], args As EventArgs)
    End Sub


    ''' <summary>
    ''' Acts only when the window state changes, such as on maximize or restore. Size changes from
    ''' dragging the border go through FormResizeEnd instead. The state is stored after the check,
    ''' so the next event compares against it.
    ''' </summary>
    Public Sub FormResize(o As [Object], args As EventArgs)
        If MainForm.WindowState <> CurrentFormWindowState Then
            Call HandleResize(o, args)
        End If
        CurrentFormWindowState = MainForm.WindowState
    End Sub


    ''' <summary>
    ''' Set here and cleared in FormResizeEnd, which then calls HandleResize once for the whole
    ''' drag.
    ''' </summary>
    Public Sub FormResizeBegin(o As [Object], args As EventArgs)
        formIsResizing = True
    End Sub

    Public Sub FormResizeEnd(o As [Object], args As EventArgs)
        formIsResizing = False
        Call HandleResize(o, args)
    End Sub
#End Region
    ''' <summary>
    ''' Set by FormClosed and never cleared. Once the form closes, MainLoop and Run stop for the
    ''' rest of this instance's life.
    ''' </summary>
    Dim isFormClosed As Boolean = False
    Dim formIsResizing As Boolean = False
    ''' <summary>
    ''' One iteration of Run's loop, which draws a frame unless the form has closed. A False result
    ''' from Frame closes the main form through Exit; with the handler Run adds, that sets
    ''' isFormClosed and stops the loop.
    ''' </summary>
    Public Sub MainLoop()
        ' check if form is closed
        If isFormClosed Then
            Return

        End If

        ' check if anyone inside methods raised Exit event
        Dim result As Boolean = Frame()
        If Not result Then
            [Exit]()
        End If
    End Sub
    ''' <summary>
    ''' The field is Shared, so the re-entry guard covers every instance of this class in the
    ''' process. While any instance is inside RenderFrame, calls on all instances return at once.
    ''' </summary>
    Private Shared m_IsRendering As Boolean
    ''' <summary>
    ''' Re-entrant calls return at once instead of nesting a second frame. When Enabled is False the
    ''' flag is still set and cleared, but nothing is drawn.
    ''' </summary>
    Public Sub RenderFrame()
        'set the flag so a render is not started again before this one is completed
        If m_IsRendering Then
            Return
        End If
        m_IsRendering = True

        If Enabled Then
            Dim result As Boolean = Frame()

            If Not result Then
                [Exit]()
            End If
        End If

        m_IsRendering = False
    End Sub
    ''' <summary>
    ''' Draws through Graphics.FrameBlank instead of the full frame and, unlike RenderFrame, has no
    ''' re-entry guard.
    ''' </summary>
    Public Sub RenderFrameBlank()
        If Not Enabled Then
            Return
        End If

        Dim result As Boolean = FrameBlank()

        If Not result Then
            [Exit]()
        End If

    End Sub
    ''' <summary>
    ''' Records the press point that FormMouseMove uses as the origin for deltas, then chooses the
    ''' mode from the button unless FixedMouseMode is set. A left press leaves the mode as it is. A
    ''' right press switches to Elevator without saving the old mode, so Elevator stays in force
    ''' after release until another press changes it.
    ''' </summary>
    Public Sub FormMouseDown(sender As Object, e As Global.System.Windows.Forms.MouseEventArgs)
        m_MouseDown = True
        m_MouseDownX = e.X
        m_MouseDownY = e.Y
        ' ModifierKeys keeps Shift, Control and Alt in the bits from 16 up, so integer division by
        ' 0x10000 gives 0 for no modifier and 1 for Shift alone. Control or Alt give other values,
        ' which change nothing below.
        Dim Mods As Integer = CInt(Global.System.Windows.Forms.Control.ModifierKeys) \ &H10000
        If m_FixedMouseMode = False Then
            If e.Button = MouseButtons.Middle Then
                If Mods = 0 Then
                    ' Only a plain middle press saves the mode, and FormMouseUp restores it on the
                    ' middle release. Shift+middle switches to DynamicRotation without saving. Its
                    ' release restores whatever the last plain middle press saved, if there was
                    ' one.
                    m_PreviousMouseMode = m_CurrentMouseMode
                    m_CurrentMouseMode = "Pan"
                ElseIf Mods = 1 Then
                    m_CurrentMouseMode = "DynamicRotation"
                End If
            ElseIf e.Button = MouseButtons.Left Then

            ElseIf e.Button = MouseButtons.Right Then
                m_CurrentMouseMode = "Elevator"
            End If
        End If

        Select Case m_CurrentMouseMode

            Case "DynamicRotation"
            Case "Pan"
            Case "Walk"
            Case "Rotate"
            Case "Elevator"
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the projection from the current zoom and pan without changing them, for use after
    ''' SetZoomFactor, a view-mode change or a resize. Perspective bounds are in near-plane units:
    ''' left = -zoom/2 - DX*zoom and right = zoom/2 - DX*zoom, with top and bottom built the same
    ''' way from DY and then scaled by height/width. With zoom 1, no pan and an 800 by 600 surface,
    ''' this gives -0.5..0.5 across and -0.375..0.375 vertically.
    ''' </summary>
    Public Sub RecalculateMatrices()

        Dim PictureX, PictureY As Double
        Dim ww, hh, wTop, hBottom As Single
        Dim zoomfact As Double = m_ZoomFactor
        If UsingPictureBox Then
            PictureX = Me.MainPicture.Width
            PictureY = Me.MainPicture.Height
        Else
            PictureX = MainForm.Width
            PictureY = MainForm.Height
        End If
        ' DX * PictureX / PictureX is the stored DX again, rounded through Single.
        Dim Dx As Double = CSng(Me.Graphics.D3D.DX * PictureX / PictureX)
        Dim Dy As Double = CSng(Me.Graphics.D3D.DY * PictureY / PictureY)


        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-PictureX / 2 * zoomfact - Dx * zoomfact * PictureX) / PictureX)


            ww = ((PictureX / 2 * zoomfact - Dx * zoomfact * PictureX) / PictureX)

            wTop = ((PictureY / 2 * zoomfact + Dy * zoomfact * PictureY) / PictureY)
            hBottom = ((-PictureY / 2 * zoomfact + Dy * zoomfact * PictureY) / PictureY)

            wTop = wTop * PictureY / PictureX
            hBottom = hBottom * PictureY / PictureX
        Else
            ' Orthographic bounds are in model units: the surface's pixel width times zoom,
            ' shifted by DX*width*zoom. For an 800-pixel width, zoom 2 and DX 0.1, left is
            ' -800-160 = -960 and right is 800-160 = 640.
            hh = ((-PictureX / 2 * zoomfact - Dx * zoomfact * PictureX))


            ww = ((PictureX / 2 * zoomfact - Dx * zoomfact * PictureX))

            wTop = ((PictureY / 2 * zoomfact + Dy * zoomfact * PictureY))
            hBottom = ((-PictureY / 2 * zoomfact + Dy * zoomfact * PictureY))

        End If

        ' Perspective view instead of orthographic (show parallel walls as having a vanishing point at their extension
        Dim ProjectionMatrix As Matrix
        If m_OrthoView = 0 AndAlso m_Perspective Then
            ProjectionMatrix = SharpDX.Matrix.PerspectiveOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        Else
            ProjectionMatrix = OrthoOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        End If
        Call Me.Graphics.D3D.SetProjectMatrix(ProjectionMatrix)
        Me.Graphics.D3D.DX = Dx
        Me.Graphics.D3D.DY = Dy
        ' With zero deltas the orbit's angles stay as they are, so this call only reapplies the
        ' current camera position and focus after the projection change.
        If UsingPictureBox Then
            PerformDynamicRotation(Me.MainPicture, 0, 0, 0, 0)
        Else
            PerformDynamicRotation(Me.MainForm, 0, 0, 0, 0)
        End If

    End Sub


    ''' <summary>
    ''' Snapshot taken by SetForPreviousZoom and restored by SetToPreviousZoom. Only one level is
    ''' kept, so a second save overwrites the first.
    ''' </summary>
    Private m_PreviousZoomFactor As Single
    ''' <summary>
    ''' Saves the zoom and both pan offsets. Call it before SetToPreviousZoom, because until a save
    ''' has happened the stored values are zero.
    ''' </summary>
    Public Sub SetForPreviousZoom()

        m_PreviousZoomFactor = m_ZoomFactor
        m_previousDx = Me.Graphics.D3D.DX
        m_previousDy = Me.Graphics.D3D.DY
    End Sub
    Private m_previousDx, m_previousDy As Single
    ''' <summary>
    ''' Restores the saved zoom and pan, then rebuilds the projection with the same formulas as
    ''' RecalculateMatrices, reading DX and DY back from D3D after writing them.
    ''' </summary>
    Public Sub SetToPreviousZoom()
        m_ZoomFactor = m_PreviousZoomFactor
        Me.Graphics.D3D.DX = m_previousDx
        Me.Graphics.D3D.DY = m_previousDy
        Dim PictureX, PictureY As Double
        Dim ww, hh, wTop, hBottom As Single
        Dim zoomfact As Double = m_ZoomFactor
        If UsingPictureBox Then
            PictureX = Me.MainPicture.Width
            PictureY = Me.MainPicture.Height
        Else
            PictureX = MainForm.Width
            PictureY = MainForm.Height
        End If
        Dim Dx As Double = Me.Graphics.D3D.DX
        Dim Dy As Double = Me.Graphics.D3D.DY


        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-PictureX / 2 * zoomfact - Dx * zoomfact * PictureX) / PictureX)


            ww = ((PictureX / 2 * zoomfact - Dx * zoomfact * PictureX) / PictureX)

            wTop = ((PictureY / 2 * zoomfact + Dy * zoomfact * PictureY) / PictureY)
            hBottom = ((-PictureY / 2 * zoomfact + Dy * zoomfact * PictureY) / PictureY)

            wTop = wTop * PictureY / PictureX
            hBottom = hBottom * PictureY / PictureX
        Else
            hh = ((-PictureX / 2 * zoomfact - Dx * zoomfact * PictureX))


            ww = ((PictureX / 2 * zoomfact - Dx * zoomfact * PictureX))

            wTop = ((PictureY / 2 * zoomfact + Dy * zoomfact * PictureY))
            hBottom = ((-PictureY / 2 * zoomfact + Dy * zoomfact * PictureY))

        End If

        ' Perspective view instead of orthographic (show parallel walls as having a vanishing point at their extension
        Dim ProjectionMatrix As Matrix
        If m_OrthoView = 0 AndAlso m_Perspective Then
            ProjectionMatrix = SharpDX.Matrix.PerspectiveOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        Else
            ProjectionMatrix = OrthoOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        End If
        Call Me.Graphics.D3D.SetProjectMatrix(ProjectionMatrix)
        Me.Graphics.D3D.DX = Dx
        Me.Graphics.D3D.DY = Dy
        If UsingPictureBox Then
            PerformDynamicRotation(Me.MainPicture, 0, 0, 0, 0)
        Else
            PerformDynamicRotation(Me.MainForm, 0, 0, 0, 0)
        End If

    End Sub


    ''' <summary>
    ''' Returns the current view's left, right, top and bottom through its ByRef arguments, and
    ''' always returns True. The four assignments at the end set the returned values in every mode:
    ''' the surface size times zoom, shifted by the pan and offset by the camera focus X and Y. For
    ''' an 800-pixel width, zoom 0.5, no pan and FocusX 10, l is -190 and r is 210.
    ''' </summary>
    Public Function Getrltb(ByRef r As Double, ByRef l As Double, ByRef t As Double, ByRef b As Double) As Boolean
        Dim PictureX, PictureY As Double
        Dim DX, DY As Double
        Dim zoomfact As Double = m_ZoomFactor
        If UsingPictureBox Then
            PictureX = Me.MainPicture.Width
            PictureY = Me.MainPicture.Height
        Else
            PictureX = MainForm.Width
            PictureY = MainForm.Height
        End If

        DX = Me.Graphics.D3D.DX
        DY = Me.Graphics.D3D.DY

        If m_OrthoView = 0 AndAlso m_Perspective Then
            l = CSng((-PictureX / 2 * zoomfact - DX * zoomfact * PictureX) / PictureX)

            r = CSng((PictureX / 2 * zoomfact - DX * zoomfact * PictureX) / PictureX)

            t = CSng((PictureY / 2 * zoomfact + DY * zoomfact * PictureY) / PictureY)
            b = CSng((-PictureY / 2 * zoomfact + DY * zoomfact * PictureY) / PictureY)

            t = CSng(t * PictureY / PictureX)
            b = CSng(b * PictureY / PictureX)
        Else
            l = CSng(-PictureX / 2 * zoomfact - DX * zoomfact * PictureX)

            r = CSng(PictureX / 2 * zoomfact - DX * zoomfact * PictureX)

            t = CSng(PictureY / 2 * zoomfact + DY * zoomfact * PictureY)
            b = CSng(-PictureY / 2 * zoomfact + DY * zoomfact * PictureY)

        End If
        l = (-PictureX / 2 * zoomfact - DX * PictureX * zoomfact) + Me.Graphics.Camera.FocusX
        r = (PictureX / 2 * zoomfact - DX * PictureX * zoomfact) + Me.Graphics.Camera.FocusX
        t = (PictureY / 2 * zoomfact + DY * PictureY * zoomfact) + Me.Graphics.Camera.FocusY
        b = (-PictureY / 2 * zoomfact + DY * PictureY * zoomfact) + Me.Graphics.Camera.FocusY
        Return True
    End Function
    ''' <summary>
    ''' Moves the view by the mouse travel since the last recorded point. The pixel delta is added
    ''' to the pan expressed in pixels and divided back by the surface size. With DX 0 on an
    ''' 800-pixel width, an 80-pixel drag gives DX 0.1, which shifts orthographic bounds by 80*zoom
    ''' model units. The projection is rebuilt and DX and DY are stored, but callers must advance
    ''' their own last point, as FormMouseMove does. It always returns True.
    ''' </summary>
    Public Function PerformPan(picDX As Control, EX As Integer, EY As Integer, MouseDownX As Double, MouseDownY As Double) As Boolean
        Dim PictureX, PictureY As Double
        Dim ww, hh, wTop, hBottom As Single
        Dim DX, DY As Double

        Dim zoomfact As Double = m_ZoomFactor

        If UsingPictureBox Then
            PictureX = Me.MainPicture.Width
            PictureY = Me.MainPicture.Height
        Else
            PictureX = MainForm.Width
            PictureY = MainForm.Height
        End If

        DX = CSng((Me.Graphics.D3D.DX * PictureX + (EX - MouseDownX)) / PictureX)
        DY = CSng((Me.Graphics.D3D.DY * PictureY + (EY - MouseDownY)) / PictureY)

        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-PictureX / 2 * zoomfact - DX * zoomfact * PictureX) / PictureX)

            ww = ((PictureX / 2 * zoomfact - DX * zoomfact * PictureX) / PictureX)

            wTop = ((PictureY / 2 * zoomfact + DY * zoomfact * PictureY) / PictureY)
            hBottom = ((-PictureY / 2 * zoomfact + DY * zoomfact * PictureY) / PictureY)
            wTop = wTop * PictureY / PictureX
            hBottom = hBottom * PictureY / PictureX
        Else
            hh = ((-PictureX / 2 * zoomfact - DX * zoomfact * PictureX))

            ww = ((PictureX / 2 * zoomfact - DX * zoomfact * PictureX))

            wTop = ((PictureY / 2 * zoomfact + DY * zoomfact * PictureY))
            hBottom = ((-PictureY / 2 * zoomfact + DY * zoomfact * PictureY))

        End If
        Dim ProjectionMatrix As Matrix
        If m_OrthoView = 0 AndAlso m_Perspective Then
            ProjectionMatrix = SharpDX.Matrix.PerspectiveOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        Else
            ProjectionMatrix = OrthoOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        End If
        Call Me.Graphics.D3D.SetProjectMatrix(ProjectionMatrix)
        Me.Graphics.D3D.DX = DX
        Me.Graphics.D3D.DY = DY

        Return True
    End Function
    ''' <summary>
    ''' Last mouse point used as the origin for the next drag delta. FormMouseMove advances it after
    ''' each step, and PerformZoomWheelIn3D moves it to the wheel position.
    ''' </summary>
    Dim m_MouseDownX, m_MouseDownY As Integer
    ''' <summary>
    ''' True between press and release; FormMouseMove ignores motion while it is False.
    ''' </summary>
    Public m_MouseDown As Boolean
    ''' <summary>
    ''' Mode saved by a plain middle press. It stays Nothing until the first such press, and until
    ''' then a middle release leaves the mode alone.
    ''' </summary>
    Dim m_PreviousMouseMode As String
    ''' <summary>
    ''' Shared by every projection formula: in perspective it is the near-plane width, and in
    ''' orthographic views it is model units per pixel.
    ''' </summary>
    Public m_ZoomFactor As Single
    ''' <summary>
    ''' Zoom recorded at the end of InitializeProjectionMatrix, that is, the zoom of the last fit.
    ''' </summary>
    Public m_ZoomFactorOriginal As Single

    ''' <summary>
    ''' Each case applies the movement since the last recorded point and then moves that point to
    ''' the cursor, so each delta covers only the latest movement, not the whole drag since the
    ''' press. The orbit, Walk, Rotate and Elevator cases act only while OrthoView is 0. The orbit
    ''' pivots about the structure point under the centre of the surface.
    ''' </summary>
    Public Sub FormMouseMove(Sender As Object, e As Global.System.Windows.Forms.MouseEventArgs)
        ' Fires when the mouse is moved on top of the picture box
        If m_MouseDown Then
            Dim Delta, DeltaR, Deltat As Single
            Select Case m_CurrentMouseMode
                Case "DynamicRotation"
                    ''dynamic rotation is actually a rotation about an X axis in ortho, and panning along an X axis
                    If m_OrthoView = 0 Then
                        If UsingPictureBox Then
                            DynamicRotationAtSpecificScreenPoint(MainPicture, e.X, e.Y, m_MouseDownX, m_MouseDownY, CInt(MainPicture.Width / 2), CInt(MainPicture.Height / 2))
                        Else
                            DynamicRotationAtSpecificScreenPoint(MainForm, e.X, e.Y, m_MouseDownX, m_MouseDownY, CInt(MainForm.Width / 2), CInt(MainForm.Height / 2))
                        End If

                    End If
                    ' The point advances even when OrthoView is not 0, so motion made in that
                    ' state is not replayed later.
                    m_MouseDownX = e.X
                    m_MouseDownY = e.Y
                Case "Pan"
                    If UsingPictureBox Then
                        PerformPan(MainPicture, e.X, e.Y, m_MouseDownX, m_MouseDownY)
                    Else
                        PerformPan(MainForm, e.X, e.Y, m_MouseDownX, m_MouseDownY)
                    End If

                    m_MouseDownX = e.X
                    m_MouseDownY = e.Y

                    ' After panning, the zero-delta orbit reapplies the camera so it matches the
                    ' new projection.
                    If UsingPictureBox Then
                        PerformDynamicRotation(MainPicture, 0, 0, 0, 0)
                    Else
                        PerformDynamicRotation(MainForm, 0, 0, 0, 0)
                    End If

                Case "Walk"
                    If m_OrthoView = 0 Then
                        ' A right drag reaches this branch only with FixedMouseMode on, because a
                        ' right press otherwise switches the mode to Elevator. It moves camera and
                        ' focus along Z; any other button moves them across the horizontal plane.
                        If e.Button = MouseButtons.Right Then
                            Deltat = -(m_MouseDownY - e.Y) * m_WalkStep
                            Call MoveVertically(Deltat)
                            m_MouseDownX = e.X
                            m_MouseDownY = e.Y

                        Else

                            ' Horizontal travel moves sideways and vertical travel moves along the
                            ' viewing direction. With WalkStep 0.5, dragging 10 pixels down gives
                            ' Delta 5, which MoveFocus applies as a step backwards.
                            DeltaR = -(m_MouseDownX - e.X) * m_WalkStep
                            Delta = -(m_MouseDownY - e.Y) * m_WalkStep
                            Call MoveFocus(DeltaR, Delta)
                            m_MouseDownX = e.X
                            m_MouseDownY = e.Y
                        End If
                    End If
                Case "Rotate"

                    If m_OrthoView = 0 Then

                        ' One pixel of horizontal travel is one degree. A 10-pixel drag to the
                        ' right gives Delta 10/180*pi, about 0.1745, and Rotate receives its
                        ' negative.
                        Delta = -((m_MouseDownX - e.X) * 1) / 180 * Math.PI
                        Call Rotate(-Delta)
                        m_MouseDownX = e.X
                        m_MouseDownY = e.Y

                    End If
                Case "Elevator"
                    If m_OrthoView = 0 Then

                        ' Moving the mouse down makes Delta positive, and MoveVertically lowers
                        ' both camera and focus by that amount. For example, 4 pixels at WalkStep
                        ' 0.5 lower them by 2.
                        Delta = -(m_MouseDownY - e.Y) * m_WalkStep
                        Call MoveVertically(Delta)
                        m_MouseDownX = e.X
                        m_MouseDownY = e.Y
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' A left double-click unlocks the mouse mode and returns to the home view. PerformZoomAll
    ''' restores the stored camera, clears the pan and sets the zoom to ScreenNear. The zoom step
    ''' with factor 1 at the centre then keeps that zoom and pan but rebuilds the projection from
    ''' them. The sender's size is used as the surface size.
    ''' </summary>
    Public Sub FormMouseDoubleClick(sender As Object, e As Global.System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then

            m_FixedMouseMode = False
            Call PerformZoomAll()
            Dim Height As Double
            Dim Width As Double

            If UsingPictureBox Then
                Width = MainPicture.Width
                Height = MainPicture.Height

            Else
                Width = MainForm.Width
                Height = MainForm.Height

            End If

            Call PerformZoomWheelIn3D(sender, 1, Width / 2, Height / 2)
        End If
    End Sub
    ''' <summary>
    ''' Clears the drag flag. Unless FixedMouseMode is set, a middle release restores the mode saved
    ''' by the last plain middle press. Each of the five known modes then redraws the legend lines
    ''' once, at the end of the drag rather than during it.
    ''' </summary>
    Public Sub FormMouseUp(sender As Object, e As Global.System.Windows.Forms.MouseEventArgs)
        ' Fires when the mouse is released inside the picture box
        m_MouseDown = False
        If m_FixedMouseMode = False Then
            If e.Button = MouseButtons.Middle AndAlso m_PreviousMouseMode IsNot Nothing Then
                m_CurrentMouseMode = m_PreviousMouseMode
            End If
        End If


        Select Case m_CurrentMouseMode
            Case "DynamicRotation"
                Me.Graphics.CreateLegendLines()
            Case "Pan"
                Me.Graphics.CreateLegendLines()
            Case "Walk"

                Me.Graphics.CreateLegendLines()
            Case "Rotate"
                Me.Graphics.CreateLegendLines()
            Case "Elevator"
                Me.Graphics.CreateLegendLines()
        End Select

    End Sub
    ''' <summary>
    ''' Zooms about the cursor by a caller-chosen factor: above 1 widens the view (zooms out) and
    ''' below 1 narrows it. The legend lines are refreshed afterwards.
    ''' </summary>
    Public Sub FormMouseWheel(sender As Object, e As Global.System.Windows.Forms.MouseEventArgs, Factor As Single)
        Dim fact As Double = Factor

        Dim Width, Height As Double
        If UsingPictureBox Then
            Call PerformZoomWheelIn3D(MainPicture, fact, e.X, e.Y)
            Width = MainPicture.Width
            Height = MainPicture.Height
        Else
            Call PerformZoomWheelIn3D(MainForm, fact, e.X, e.Y)
            Width = MainForm.Width
            Height = MainForm.Height
        End If

        Me.Graphics.CreateLegendLines()

    End Sub
    ''' <summary>
    ''' Each wheel notch scales the view by 1.1 out or by 1/1.1 in, so one notch in followed by one
    ''' notch out returns to the same zoom (1.1 * 0.90909... = 1). Only the sign of Delta matters,
    ''' not its size.
    ''' </summary>
    Public Sub FormMouseWheel(sender As Object, e As Global.System.Windows.Forms.MouseEventArgs)
        Dim fact As Double
        If e.Delta < 0 Then
            fact = 1.1        'zoomout - increase size
        Else
            fact = 0.9090909090909091    'zoomin - decrease size
        End If

        Dim Width, Height As Double
        If UsingPictureBox Then
            Call PerformZoomWheelIn3D(MainPicture, fact, e.X, e.Y)
            Width = MainPicture.Width
            Height = MainPicture.Height
        Else
            Call PerformZoomWheelIn3D(MainForm, fact, e.X, e.Y)
            Width = MainForm.Width
            Height = MainForm.Height
        End If

        Me.Graphics.CreateLegendLines()

    End Sub
    ''' <summary>
    ''' Zooms to a rectangle given in pixel coordinates of rTarget2. The rectangle is first
    ''' stretched along its short side, about its centre, to the control's aspect ratio. The pan is
    ''' then changed so the rectangle's centre lands at the control's centre, and the zoom is scaled
    ''' by rectangle width over control width.
    ''' </summary>
    Public Function PerformZoomWindow3D(rTarget2 As Control, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Boolean

        Dim X, Y, z As Double
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus

        Dim wmin, hmin, W, wmax As Single
        Dim Dx, Dy As Single

        Dim DeltaX As Double = Math.Abs(X2 - X1)
        z = Math.Abs(Y2 - Y1)
        ' A rectangle wider than the control's ratio keeps its width and gets a matching height.
        ' Example: for an 800 by 600 control and a 200 by 50 rectangle, 4 > 1.333, so the height
        ' becomes 600*200/800 = 150 about the same centre. A zero-height rectangle gives Infinity
        ' here and also takes this branch.
        If DeltaX / z > rTarget2.Width / rTarget2.Height Then
            Dim y1bar As Double
            Dim y2bar As Double
            y1bar = (Y1 + Y2) / 2 - (rTarget2.Height / 2 * (DeltaX / (rTarget2.Width)))
            y2bar = (Y1 + Y2) / 2 + (rTarget2.Height / 2 * (DeltaX / (rTarget2.Width)))
            Y1 = y1bar
            Y2 = y2bar

        Else
            Dim x1bar As Double
            Dim x2bar As Double
            x1bar = (X1 + X2) / 2 - rTarget2.Width / 2 * (z / rTarget2.Height)
            x2bar = (X1 + X2) / 2 + rTarget2.Width / 2 * (z / rTarget2.Height)
            X1 = x1bar
            X2 = x2bar

        End If
        DeltaX = Math.Abs(X2 - X1)
        z = Math.Abs(Y2 - Y1)

        Dim L1 = rTarget2.Width / 2
        Dim L2 = rTarget2.Height / 2

        X = (X1 + X2) / 2
        Y = (Y1 + Y2) / 2
        Dim zoomfact As Double = m_ZoomFactor

        ' New pan, in fractions of the control size, that brings the rectangle centre to the
        ' middle. With DX 0, width 800 and centre X 500, Dx = -100/800 = -0.125.
        Dx = (Me.Graphics.D3D.DX * rTarget2.Width - (X - L1)) / (rTarget2.Width)
        Dy = (Me.Graphics.D3D.DY * rTarget2.Height - (Y - L2)) / (rTarget2.Height)
        ' The bounds are pixel-based when Perspective is False and near-plane based otherwise. The
        ' matrix type chosen below also depends on OrthoView.
        If m_Perspective = False Then
            hmin = -DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact
            wmin = DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact

            W = z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact
            wmax = -z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact
        Else
            hmin = CSng(-DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact) / rTarget2.Width
            wmin = CSng(DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact) / rTarget2.Width

            W = CSng(z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact) / rTarget2.Height
            wmax = CSng(-z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact) / rTarget2.Height
            W = W * z / DeltaX
            wmax = wmax * z / DeltaX

        End If

        Dim projectionmatrix As Matrix
        If m_OrthoView = 0 AndAlso m_Perspective Then
            projectionmatrix = SharpDX.Matrix.PerspectiveOffCenterRH(hmin, wmin, wmax, W, Configuration.ScreenNear, Configuration.ScreenDepth)
        Else
            projectionmatrix = OrthoOffCenterRH(hmin, wmin, wmax, W, Configuration.ScreenNear, Configuration.ScreenDepth)
        End If
        Call Me.Graphics.D3D.SetProjectMatrix(projectionmatrix)

        ' The new zoom is the rectangle's share of the control width times the old zoom; a
        ' 200-pixel rectangle in 800 pixels at zoom 1 gives 0.25. DX and DY are rescaled by old
        ' zoom over new zoom, so DX*zoom, the offset term every bounds formula uses, keeps the
        ' value it had in the matrix just set.
        m_ZoomFactor = DeltaX * zoomfact / rTarget2.Width
        Me.Graphics.D3D.DX = Dx * zoomfact / m_ZoomFactor
        Me.Graphics.D3D.DY = Dy * zoomfact / m_ZoomFactor

    End Function
    ''' <summary>
    ''' Fits the rectangle the same way as PerformZoomWindow3D, but it always uses pixel-based
    ''' bounds and an orthographic matrix, whatever OrthoView and Perspective hold.
    ''' </summary>
    Public Function PerformZoomWindow(rTarget2 As Control, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Boolean

        Dim X, Y, z As Double
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus

        Dim wmin, hmin, W, wmax As Single
        Dim Dx, Dy As Single

        Dim DeltaX As Double = Math.Abs(X2 - X1)
        z = Math.Abs(Y2 - Y1)
        If DeltaX / z > rTarget2.Width / rTarget2.Height Then
            Dim y1bar As Double
            Dim y2bar As Double
            y1bar = (Y1 + Y2) / 2 - (rTarget2.Height / 2 * (DeltaX / (rTarget2.Width)))
            y2bar = (Y1 + Y2) / 2 + (rTarget2.Height / 2 * (DeltaX / (rTarget2.Width)))
            Y1 = y1bar
            Y2 = y2bar

        Else
            Dim x1bar As Double
            Dim x2bar As Double
            x1bar = (X1 + X2) / 2 - rTarget2.Width / 2 * (z / rTarget2.Height)
            x2bar = (X1 + X2) / 2 + rTarget2.Width / 2 * (z / rTarget2.Height)
            X1 = x1bar
            X2 = x2bar

        End If
        DeltaX = Math.Abs(X2 - X1)
        z = Math.Abs(Y2 - Y1)

        Dim L1 = rTarget2.Width / 2
        Dim L2 = rTarget2.Height / 2

        X = (X1 + X2) / 2
        Y = (Y1 + Y2) / 2
        Dim zoomfact As Double = m_ZoomFactor

        Dx = (Me.Graphics.D3D.DX * rTarget2.Width - (X - L1)) / (rTarget2.Width)
        Dy = (Me.Graphics.D3D.DY * rTarget2.Height - (Y - L2)) / (rTarget2.Height)

        hmin = -DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact

        wmin = DeltaX / 2 * zoomfact - Dx * rTarget2.Width * zoomfact

        W = z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact
        wmax = -z / 2 * zoomfact + Dy * rTarget2.Height * zoomfact

        Dim projectionmatrix As Matrix = OrthoOffCenterRH(hmin, wmin, wmax, W, Configuration.ScreenNear, Configuration.ScreenDepth)
        Call Me.Graphics.D3D.SetProjectMatrix(projectionmatrix)

        m_ZoomFactor = DeltaX * zoomfact / rTarget2.Width
        Me.Graphics.D3D.DX = Dx * zoomfact / m_ZoomFactor
        Me.Graphics.D3D.DY = Dy * zoomfact / m_ZoomFactor

    End Function
    ''' <summary>
    ''' Zooms by fact while keeping the model point under (EX, EY) fixed on screen. The view width
    ''' becomes width*fact, and distancex = (EX - centre)*zoom*(fact - 1) shifts the bounds so the
    ''' cursor's point stays put. Orthographic example: width 800, zoom 1, fact 1.1, EX 600 and no
    ''' pan give distancex 20 and bounds -460..420. Pixel 600 maps to 200 both before (-400 + 600)
    ''' and after (-460 + 600*1.1).
    ''' </summary>
    Friend Function PerformZoomWheelIn3D(rTarget2 As Control, fact As Double, EX As Double, EY As Double) As Boolean
        Dim ww, hh, wTop, hBottom As Single
        Dim DX, DY As Double
        Dim w, W1 As Double

        Dim zoomfact As Double = m_ZoomFactor

        Dim L1 = rTarget2.Width / 2
        Dim L2 = rTarget2.Height / 2

        Dim distancex As Double
        Dim distancey As Double
        DX = Me.Graphics.D3D.DX
        DY = Me.Graphics.D3D.DY

        w = rTarget2.Width * fact
        W1 = rTarget2.Height * fact

        distancex = (EX - rTarget2.Width / 2) * fact * zoomfact - (EX - rTarget2.Width / 2) * zoomfact
        distancey = (EY - rTarget2.Height / 2) * fact * zoomfact - (EY - rTarget2.Height / 2) * zoomfact

        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = CSng(-w / 2 * zoomfact - DX * rTarget2.Width * zoomfact - distancex) / rTarget2.Width

            ww = CSng(w / 2 * zoomfact - DX * rTarget2.Width * zoomfact - distancex) / rTarget2.Width

            wTop = CSng(W1 / 2 * zoomfact + DY * rTarget2.Height * zoomfact + distancey) / rTarget2.Height
            hBottom = CSng(-W1 / 2 * zoomfact + DY * rTarget2.Height * zoomfact + distancey) / rTarget2.Height
            ' W1/w is height over width, since fact cancels out of the ratio.
            wTop = wTop * W1 / w
            hBottom = hBottom * W1 / w
        Else
            hh = ((-w / 2 * zoomfact - DX * rTarget2.Width * zoomfact - distancex))

            ww = ((w / 2 * zoomfact - DX * rTarget2.Width * zoomfact - distancex))

            wTop = ((W1 / 2 * zoomfact + DY * rTarget2.Height * zoomfact + distancey))
            hBottom = ((-W1 / 2 * zoomfact + DY * rTarget2.Height * zoomfact + distancey))
        End If
        Dim projectionmatrix As Matrix
        If m_OrthoView = 0 AndAlso m_Perspective Then
            projectionmatrix = SharpDX.Matrix.PerspectiveOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        Else
            projectionmatrix = OrthoOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
        End If
        Call Me.Graphics.D3D.SetProjectMatrix(projectionmatrix)
        Me.Graphics.D3D.DX = distancex / rTarget2.Width
        Me.Graphics.D3D.DY = distancey / rTarget2.Height

        ' The new zoom is fact times the old one. The assignments two lines below give DX and DY
        ' their final values, folding distancex into the pan so that DX*zoom*width equals the old
        ' offset plus distancex, the shift just used in the matrix.
        m_ZoomFactor = w * zoomfact / rTarget2.Width


        Me.Graphics.D3D.DX = (DX * zoomfact / m_ZoomFactor + distancex / rTarget2.Width / m_ZoomFactor)
        Me.Graphics.D3D.DY = (DY * zoomfact / m_ZoomFactor + distancey / rTarget2.Height / m_ZoomFactor)

        ' The cursor becomes the new drag origin, so a drag that follows does not jump by the
        ' distance moved since the press.
        m_MouseDownX = CInt(EX)
        m_MouseDownY = CInt(EY)

    End Function
    ''' <summary>
    ''' Returns how many pixels of rTarget2 one model unit spans at the current zoom, ignoring the
    ''' pan. Orthographic: the view is width*zoom units wide, so width 800 at zoom 0.5 gives 800/400
    ''' = 2. Perspective: the near-plane width, which equals the zoom, is scaled out to the
    ''' camera-to-focus distance, so zoom 1, ScreenNear 1 and distance 100 give 800/100 = 8 pixels
    ''' per unit at the focus.
    ''' </summary>
    Public Function FindModelPixelPerUnit(rTarget2 As Control) As Double
        Dim ww, hh, wTop, hBottom As Single
        Dim zoomfact As Double = m_ZoomFactor

        Dim L1 = rTarget2.Width / 2
        Dim L2 = rTarget2.Height / 2

        Dim distancex, distancez As Double
        Dim dx, dy As Double
        Dim w, W1 As Double
        dx = Me.Graphics.D3D.DX
        dy = Me.Graphics.D3D.DY

        w = rTarget2.Width
        W1 = rTarget2.Height
        distancex = 0
        distancez = 0

        ''Need distance from camera to origin
        Dim distancefromcamera As Double = (Me.Graphics.Camera.GetPosition - Me.Graphics.Camera.GetFocus).Length

        Dim deltaxscreen, deltaz As Double

        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = CSng(-w / 2 * zoomfact - dx * rTarget2.Width * zoomfact - distancex) / rTarget2.Width

            ww = CSng(w / 2 * zoomfact - dx * rTarget2.Width * zoomfact - distancex) / rTarget2.Width

            wTop = CSng(W1 / 2 * zoomfact + dy * rTarget2.Height * zoomfact + distancez) / rTarget2.Height
            hBottom = CSng(-W1 / 2 * zoomfact + dy * rTarget2.Height * zoomfact + distancez) / rTarget2.Height
            wTop = wTop * W1 / w
            hBottom = hBottom * W1 / w
            deltaxscreen = (ww - hh) / Configuration.ScreenNear * distancefromcamera
            deltaz = (wTop - hBottom) / Configuration.ScreenNear * distancefromcamera
        Else
            hh = ((-w / 2 * zoomfact - dx * rTarget2.Width * zoomfact - distancex))

            ww = ((w / 2 * zoomfact - dx * rTarget2.Width * zoomfact - distancex))

            wTop = ((W1 / 2 * zoomfact + dy * rTarget2.Height * zoomfact + distancez))
            hBottom = ((-W1 / 2 * zoomfact + dy * rTarget2.Height * zoomfact + distancez))
            deltaxscreen = (ww - hh)
            deltaz = (wTop - hBottom)
            ' Zero spans are replaced by 1 so that the division at the end stays finite in the
            ' orthographic case.
            If deltaxscreen = 0 Then deltaxscreen = 1
            If deltaz = 0 Then deltaz = 1

        End If


        Return w / deltaxscreen
    End Function
    ''' <summary>
    ''' Fits the model extents xmin..xmax by ymin..ymax into rTarget2 and stores the resulting zoom
    ''' and pan together with the matrix, so later pans and zooms continue from this fit. The
    ''' perspective fit uses the current camera-to-focus distance. AperAngle only matters as zero or
    ''' non-zero.
    ''' </summary>
    Public Function InitializeProjectionMatrix(rTarget2 As Control, xmin As Double, ymin As Double, xmax As Double, ymax As Double, AperAngle As Double) As Boolean
        ''new and improved version that does perspective correctly, only works if called just after fit/zoom all, etc
        If m_OrthoView = 0 AndAlso m_Perspective Then
            Dim ww, hh, wTop, hBottom As Single
            Dim zoomfact As Double = m_ZoomFactor

            Dim distancex, distancez As Double
            Dim w, W1 As Double

            w = rTarget2.Width
            W1 = rTarget2.Height
            distancex = 0
            distancez = 0
            Dim Half_AperAngle As Double = AperAngle / 2 * Math.PI / 180
            ' With a zero angle the bounds reduce to -zoom/2..zoom/2 across, scaled by
            ' height/width vertically, and the pan set below becomes zero.
            If Half_AperAngle = 0 Then
                hh = ((-w / 2 * zoomfact - distancex * zoomfact * w) / w)

                ww = ((w / 2 * zoomfact - distancex * zoomfact * w) / w)

                wTop = ((W1 / 2 * zoomfact + distancez * zoomfact * W1) / W1)
                hBottom = ((-W1 / 2 * zoomfact + distancez * zoomfact * W1) / W1)

                wTop = wTop * W1 / w
                hBottom = hBottom * W1 / w
            Else
                '' step1: find the distance from the center
                Dim distancefromcamera As Double = (Me.Graphics.Camera.GetPosition - Me.Graphics.Camera.GetFocus).Length

                ''step2--- find out which one needs a perspective projection
                If Math.Abs((xmax - xmin) / w) < Math.Abs((ymax - ymin) / W1) Then

                    ' This branch runs when Y needs more model units per pixel than X, so the Y
                    ' extent is fitted exactly. Extents at the focus distance are scaled onto the
                    ' near plane by ScreenNear / distance. Example: ymin -10, ymax 10, distance
                    ' 100 and ScreenNear 1 give hBottom -0.1 and wTop 0.1.
                    Dim midy As Double = (ymax + ymin) / 2 / distancefromcamera * Configuration.ScreenNear
                    hBottom = (-(ymax - ymin) / 2 / distancefromcamera * Configuration.ScreenNear) + midy
                    wTop = ((ymax - ymin) / 2 / distancefromcamera * Configuration.ScreenNear) + midy

                    ' fact1 and fact2 give xmin's and xmax's shares of the full width, measured
                    ' from zero; for xmin -20 and xmax 20 they are -0.5 and 0.5.
                    Dim fact2 As Double = xmax / (xmax - xmin)
                    Dim fact1 As Double = xmin / (xmax - xmin)

                    ww = (wTop - hBottom) / W1 * w * fact2
                    hh = (wTop - hBottom) / W1 * w * fact1
                    ' zoomfact is the near-plane width. The pan offsets are solved from the bounds
                    ' so that RecalculateMatrices' formulas (left = -zoom/2 - DX*zoom, vertical
                    ' centre = DY*zoom*height/width) rebuild this same frustum.
                    zoomfact = (wTop - hBottom) / W1 * w
                    distancez = midy / (wTop - hBottom)

                    distancex = -(hh + ww) / 2 / zoomfact
                Else

                    ' Here the X extent is fitted. Example: xmin -20, xmax 20, ymin -5, ymax 5,
                    ' distance 100, ScreenNear 1 and an 800 by 600 control. The test 0.05 < 0.0167
                    ' fails, so left and right are -0.2..0.2, zoomfact is 0.4, top and bottom are
                    ' ±0.15, and both pan offsets are 0.
                    Dim midx As Double = (xmax + xmin) / 2 / distancefromcamera * Configuration.ScreenNear
                    hh = (-(xmax - xmin) / 2 / distancefromcamera * Configuration.ScreenNear) + midx
                    ww = ((xmax - xmin) / 2 / distancefromcamera * Configuration.ScreenNear) + midx
                    Dim fact2 As Double = ymax / (ymax - ymin)
                    Dim fact1 As Double = ymin / (ymax - ymin)
                    wTop = (ww - hh) / w * W1 * fact2
                    hBottom = (ww - hh) / w * W1 * fact1
                    zoomfact = ww - hh

                    distancex = -midx / zoomfact
                    distancez = (hBottom + wTop) / 2 / zoomfact * w / W1

                End If

            End If

            Dim ProjectionMatrix As Matrix = SharpDX.Matrix.PerspectiveOffCenterRH(hh, ww, hBottom, wTop, Configuration.ScreenNear, Configuration.ScreenDepth)
            Me.Graphics.D3D.DX = distancex
            Me.Graphics.D3D.DY = distancez
            m_ZoomFactor = zoomfact
            Call Me.Graphics.D3D.SetProjectMatrix(ProjectionMatrix)
        Else
            ' The orthographic fit uses only the sizes of the extents: the box is recentred on
            ' zero and the pan is reset, so the camera decides where the model sits on screen. The
            ' short side is stretched to the screen ratio; a 100 by 20 model on 800 by 600 gives 5
            ' > 1.333, so the height becomes ±37.5, and the zoom is 100/800 = 0.125 units per
            ' pixel.
            Dim ScreenWidth As Double = rTarget2.Width
            Dim ScreenHeight As Double = rTarget2.Height
            Dim OrthoLeft As Single = CSng(xmin)
            Dim OrthoRight As Single = CSng(xmax)
            Dim OrthoBottom As Single = CSng(ymin)
            Dim OrthoTop As Single = CSng(ymax)
            Dim ModelWidth As Double = OrthoRight - OrthoLeft
            Dim ModelHeight As Double = OrthoTop - OrthoBottom
            Dim LeftBound As Double = -ModelWidth / 2
            Dim RightBound As Double = ModelWidth / 2
            Dim TopBound As Double = ModelHeight / 2
            Dim BottomBound As Double = -ModelHeight / 2
            OrthoLeft = CSng(LeftBound)
            OrthoRight = CSng(RightBound)
            OrthoTop = CSng(TopBound)
            OrthoBottom = CSng(BottomBound)
            ''keep the aspect ratio of the screen
            If ModelWidth / ModelHeight > ScreenWidth / ScreenHeight Then
                TopBound = (OrthoTop + OrthoBottom) / 2 + ModelWidth / ScreenWidth * ScreenHeight / 2
                BottomBound = (OrthoTop + OrthoBottom) / 2 - ModelWidth / ScreenWidth * ScreenHeight / 2
            Else
                RightBound = (OrthoRight + OrthoLeft) / 2 + ModelHeight / ScreenHeight * ScreenWidth / 2
                LeftBound = (OrthoRight + OrthoLeft) / 2 - ModelHeight / ScreenHeight * ScreenWidth / 2
            End If
            OrthoLeft = CSng(LeftBound)
            OrthoRight = CSng(RightBound)
            OrthoTop = CSng(TopBound)
            OrthoBottom = CSng(BottomBound)
            Dim OrthoMatrix As Matrix = OrthoOffCenterRH(OrthoLeft, OrthoRight, OrthoBottom, OrthoTop, Configuration.ScreenNear, Configuration.ScreenDepth)
            m_ZoomFactor = CSng((RightBound - LeftBound) / rTarget2.Width)
            Me.Graphics.D3D.DX = 0
            Me.Graphics.D3D.DY = 0
            Call Me.Graphics.D3D.SetProjectMatrix(OrthoMatrix)
        End If
        m_ZoomFactorOriginal = m_ZoomFactor
    End Function
    ''' <summary>
    ''' The matrix returned is the one SharpDX.Matrix.OrthoOffCenterRH produces for these left,
    ''' right, bottom, top, near and far values.
    ''' </summary>
    Public Function OrthoOffCenterRH(ByVal l As Single, ByVal r As Single, ByVal b As Single, ByVal t As Single, ByVal n As Single, ByVal f As Single) As SharpDX.Matrix
        Dim ortho As SharpDX.Matrix

        Dim m11 As Single = 2 / (r - l)
        Dim m12 As Single = 0
        Dim m13 As Single = 0
        Dim m14 As Single = 0

        Dim m21 As Single = 0
        Dim m22 As Single = 2 / (t - b)
        Dim m23 As Single = 0
        Dim m24 As Single = 0

        Dim m31 As Single = 0
        Dim m32 As Single = 0
        Dim m33 As Single = 1 / (n - f)
        Dim m34 As Single = 0

        Dim m41 As Single = (l + r) / (l - r)
        Dim m42 As Single = (t + b) / (b - t)
        Dim m43 As Single = n / (n - f)
        Dim m44 As Single = 1

        ortho = New SharpDX.Matrix(m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44)

        ortho = SharpDX.Matrix.OrthoOffCenterRH(l, r, b, t, n, f)
        Return ortho

    End Function
    ''' <summary>
    ''' Returns the view width divided by the zoom and by a mode-dependent constant. In perspective
    ''' ww - hh equals zoomfact, so the result is 0.01 for any zoom or pan. In orthographic views it
    ''' is width/1000, for example 0.8 for an 800-pixel surface.
    ''' </summary>
    Public Function GetPresentLensWidth() As Single
        Dim ww, hh, W, hBottom As Single
        Dim DX, DY As Single
        Dim W1 As Double
        Dim H1 As Double
        Dim zoomfact As Single = m_ZoomFactor
        If UsingPictureBox Then
            W1 = MainPicture.Width
            H1 = MainPicture.Height
        Else
            W1 = MainForm.Width
            H1 = MainForm.Height
        End If

        DX = Me.Graphics.D3D.DX
        DY = Me.Graphics.D3D.DY
        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            ww = ((W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            W = ((H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            hBottom = ((-H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            Return (ww - hh) / zoomfact / 100
        Else
            hh = ((-W1 / 2 * zoomfact - DX * W1 * zoomfact))

            ww = ((W1 / 2 * zoomfact - DX * W1 * zoomfact))

            W = ((H1 / 2 * zoomfact + DY * H1 * zoomfact))
            hBottom = ((-H1 / 2 * zoomfact + DY * H1 * zoomfact))
            Return (ww - hh) / zoomfact / 1000
        End If

    End Function
    ''' <summary>
    ''' Reports the visible model area through its ByRef arguments, trimmed by a margin and reshaped
    ''' to the surface's aspect ratio. Perspective limits are near-plane bounds scaled out to the
    ''' camera-to-focus distance and are not offset by the focus. Orthographic limits are centred on
    ''' the focus and shifted by the pan. The labels let the inner checks skip the final 0.99
    ''' adjustment when the trimmed box is already wider, or taller, than the screen ratio.
    ''' </summary>
    Public Function GetPresentLimits(ByRef Xmax As Double, ByRef Xmin As Double, ByRef Ymax As Double, ByRef Ymin As Double) As Boolean

        Dim ww, hh, W, hBottom As Single
        Dim DX, DY As Single
        Dim W1 As Double
        Dim H1 As Double
        Dim zoomfact As Single = m_ZoomFactor


        If UsingPictureBox Then
            W1 = MainPicture.Width
            H1 = MainPicture.Height
        Else
            W1 = MainForm.Width
            H1 = MainForm.Height
        End If

        DX = Me.Graphics.D3D.DX
        DY = Me.Graphics.D3D.DY

        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            ww = ((W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            W = ((H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            hBottom = ((-H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            W = W * H1 / W1
            hBottom = hBottom * H1 / W1

            ' Near-plane bounds are scaled by distance/ScreenNear to give extents at the focus
            ' distance. With zoom 1, ScreenNear 1 and distance 100 on a square surface, X spans
            ' -50..50.
            Dim distancefromcamera As Double = (Me.Graphics.Camera.GetPosition - Me.Graphics.Camera.GetFocus).Length
            Xmin = hh * distancefromcamera / Configuration.ScreenNear
            Xmax = ww * distancefromcamera / Configuration.ScreenNear

            Ymin = hBottom * distancefromcamera / Configuration.ScreenNear
            Ymax = W * distancefromcamera / Configuration.ScreenNear
            Dim deltaxScreen = ww - hh
            Dim deltaZScreen = W - hBottom

            ' Chooses the axis that sets the margin: X when the visible width, compared through
            ' the height ratio, exceeds the surface width, and Y otherwise.
            If deltaxScreen * H1 / deltaZScreen > W1 Then
                ' The span is divided by 1.1, and 5% of that becomes the margin taken from each
                ' end. The other axis is rebuilt around its midpoint to the surface ratio and
                ' trimmed by the same margin.
                Dim perspectivedeltax = deltaxScreen / 1.1
                Dim margin = perspectivedeltax * 0.05
                Dim perspectivedeltaz = H1 * deltaxScreen / W1
                Xmin = Xmin + margin
                Xmax = Xmax - margin
                Dim perspectiveplotheight = H1 * perspectivedeltax / W1
                Dim midz = (Ymin + Ymax) / 2
                Ymin = midz - perspectiveplotheight / 2
                Ymax = midz + perspectiveplotheight / 2
                Ymin = Ymin + margin
                Ymax = Ymax - margin
                perspectiveplotheight = Ymax - Ymin
                perspectivedeltax = Xmax - Xmin
                ''change according to scale instead of line length
                If perspectivedeltax > perspectiveplotheight Then
                    If perspectivedeltax / perspectiveplotheight > W1 / H1 Then
                        '' don't accidently cause recursion in zoomwindow
                        GoTo here
                    End If
                    perspectiveplotheight = H1 / W1 * perspectivedeltax * 0.99
                    Ymin = midz - perspectiveplotheight / 2 + margin
                    Ymax = midz + perspectiveplotheight / 2 - margin
                Else
                    Dim stop1 = 100
                End If
            Else
                Dim perspectiveplotheight = deltaZScreen / 1.1
                Dim margin = perspectiveplotheight * 0.05
                Dim perspectivedeltaz = W1 * deltaZScreen / H1
                Ymin = Ymin + margin
                Ymax = Ymax - margin
                Dim perspectivedeltax = W1 * perspectiveplotheight / H1
                Dim midx = (Xmin + Xmax) / 2
                Xmin = midx - perspectivedeltax / 2
                Xmax = midx + perspectivedeltax / 2
                Xmin = Xmin + margin
                Xmax = Xmax - margin
                ''change according to scale instead of line length
                If perspectiveplotheight > perspectivedeltax Then
                    If perspectivedeltax / perspectiveplotheight < W1 / H1 Then
                        ''don't accidently cause recursion in zoomwindow
                        GoTo Here2
                    End If
                    perspectivedeltax = W1 / H1 * perspectiveplotheight * 0.99
                    Xmin = midx - perspectivedeltax / 2 + margin
                    Xmax = midx + perspectivedeltax / 2 - margin
                Else
                    Dim stop2 = 100
                End If
Here2:
            End If
Here:
        Else

            ' Orthographic spans depend only on the surface size and the zoom; the focus and the
            ' pan are added to the limits below.
            hh = ((-W1 / 2 * zoomfact))

            ww = ((W1 / 2 * zoomfact))

            W = ((H1 / 2 * zoomfact))
            hBottom = ((-H1 / 2 * zoomfact))

            ' Example: width 800, zoom 0.5, FocusX 10 and no pan give Xmin -190 and Xmax 210
            ' before the margin.
            Xmin = (-(ww - hh) / 2 + Me.Graphics.Camera.GetFocus.X) - DX * W1 * zoomfact
            Xmax = ((ww - hh) / 2 + Me.Graphics.Camera.GetFocus.X) - DX * W1 * zoomfact
            Ymin = (-(W - hBottom) / 2 + Me.Graphics.Camera.GetFocus.Y) + DY * H1 * zoomfact
            Ymax = ((W - hBottom) / 2 + Me.Graphics.Camera.GetFocus.Y) + DY * H1 * zoomfact
            Dim deltax As Double = ww - hh
            Dim deltaz As Double = W - hBottom
            Dim orthodeltax As Double
            Dim orthodeltaz As Double
            ' In orthographic mode deltax*H1/deltaz works out to W1, so apart from rounding the
            ' Else branch runs.
            If deltax * H1 / deltaz > W1 Then
                orthodeltax = deltax / 1.1
                Dim margin = orthodeltax * 0.05
                orthodeltaz = H1 * deltax / W1
                Xmin = Xmin + margin
                Xmax = Xmax - margin
                Dim orthoplotheight = H1 * orthodeltax / W1
                Dim midz = (Ymin + Ymax) / 2

                Ymin = midz - orthoplotheight / 2
                Ymax = midz + orthoplotheight / 2
                Ymin = Ymin + margin
                Ymax = Ymax - margin
                orthoplotheight = Ymax - Ymin
                orthodeltax = Xmax - Xmin
                ''change according to scale instead of line length
                If orthodeltax > orthoplotheight Then
                    If orthodeltax / orthoplotheight > W1 / H1 Then
                        'don't zoom too far to try and keep from getting recursion/overflow
                        GoTo here4
                    End If
                    orthoplotheight = H1 / W1 * orthodeltax * 0.99
                    Ymin = midz - orthoplotheight / 2 + margin
                    Ymax = midz + orthoplotheight / 2 - margin
                Else
                    Dim stop3 = 100
                End If
            Else
                ' Worked case for 800 by 600 at zoom 0.5: deltaz 300, orthodeltaz 272.73 and
                ' margin 13.64, so Y shrinks to ±136.36 about its midpoint. The width is rebuilt
                ' as 800*272.73/600 = 363.64 and trimmed to ±168.18 about its midpoint.
                ' orthodeltaz is then below orthoplotwidth, so nothing further changes.
                orthodeltaz = deltaz / 1.1
                Dim margin = orthodeltaz * 0.05
                orthodeltax = W1 * deltaz / H1
                Ymin = Ymin + margin
                Ymax = Ymax - margin
                Dim orthoplotwidth = W1 * orthodeltaz / H1

                Dim midx = (Xmin + Xmax) / 2
                Xmin = midx - orthoplotwidth / 2
                Xmax = midx + orthoplotwidth / 2
                Xmin = Xmin + margin
                Xmax = Xmax - margin
                ''change according to scale instead of line length
                If orthodeltaz > orthoplotwidth Then
                    If orthoplotwidth / orthodeltaz < W1 / H1 Then
                        'don't zoom too far, cause of recursion
                        GoTo Here3
                    End If
                    orthoplotwidth = W1 / H1 * orthodeltaz * 0.99
                    Xmin = midx - orthoplotwidth / 2 + margin
                    Xmax = midx + orthoplotwidth / 2 - margin
                Else
                    Dim stop4 = 100
                End If
            End If
        End If
Here3:
Here4:

    End Function
    ''' <summary>
    ''' Gives the same limits as GetPresentLimits before any margin or aspect reshaping. Perspective
    ''' bounds are scaled to the focus distance with no focus offset; orthographic bounds are
    ''' centred on the focus and shifted by the pan.
    ''' </summary>
    Public Function GetPresentLimitsNoMargin(ByRef Xmax As Double, ByRef Xmin As Double, ByRef Ymax As Double, ByRef Ymin As Double) As Boolean

        Dim ww, hh, W, hBottom As Single
        Dim DX, DY As Single
        Dim W1 As Double
        Dim H1 As Double
        Dim zoomfact As Single = m_ZoomFactor


        If UsingPictureBox Then
            W1 = MainPicture.Width
            H1 = MainPicture.Height
        Else
            W1 = MainForm.Width
            H1 = MainForm.Height
        End If

        DX = Me.Graphics.D3D.DX
        DY = Me.Graphics.D3D.DY

        If m_OrthoView = 0 AndAlso m_Perspective Then

            hh = ((-W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            ww = ((W1 / 2 * zoomfact - DX * W1 * zoomfact) / W1)

            W = ((H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            hBottom = ((-H1 / 2 * zoomfact + DY * H1 * zoomfact) / H1)
            W = W * H1 / W1
            hBottom = hBottom * H1 / W1
            Dim distancefromcamera As Double = (Me.Graphics.Camera.GetPosition - Me.Graphics.Camera.GetFocus).Length
            Xmin = hh * distancefromcamera / Configuration.ScreenNear
            Xmax = ww * distancefromcamera / Configuration.ScreenNear

            Ymin = hBottom * distancefromcamera / Configuration.ScreenNear
            Ymax = W * distancefromcamera / Configuration.ScreenNear
        Else
            hh = ((-W1 / 2 * zoomfact))

            ww = ((W1 / 2 * zoomfact))

            W = ((H1 / 2 * zoomfact))
            hBottom = ((-H1 / 2 * zoomfact))

            Xmin = (-(ww - hh) / 2 + Me.Graphics.Camera.GetFocus.X) - DX * W1 * zoomfact
            Xmax = ((ww - hh) / 2 + Me.Graphics.Camera.GetFocus.X) - DX * W1 * zoomfact
            Ymin = (-(W - hBottom) / 2 + Me.Graphics.Camera.GetFocus.Y) + DY * H1 * zoomfact
            Ymax = ((W - hBottom) / 2 + Me.Graphics.Camera.GetFocus.Y) + DY * H1 * zoomfact
        End If

    End Function
    ''' <summary>
    ''' Home view: clears the pan, moves the camera to the position and focus held in the Camera's
    ''' G-suffixed values, and sets the zoom. It does not rebuild the projection;
    ''' FormMouseDoubleClick follows it with a zoom step that does.
    ''' </summary>
    Friend Function PerformZoomAll() As Boolean
        Me.Graphics.D3D.DX = 0.0F
        Me.Graphics.D3D.DY = 0.0F
        Dim CameraPosition As Vector3
        CameraPosition.X = Me.Graphics.Camera.PositionXG
        CameraPosition.Y = Me.Graphics.Camera.PositionYG
        CameraPosition.Z = Me.Graphics.Camera.PositionZG
        Dim CameraFocus As Vector3
        CameraFocus.X = Me.Graphics.Camera.FocusXG
        CameraFocus.Y = Me.Graphics.Camera.FocusYG
        CameraFocus.Z = Me.Graphics.Camera.FocusZG
        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)

        ' With the zoom equal to ScreenNear, a perspective frustum is as wide at the near plane as
        ' that plane is far away. That gives a horizontal view angle of 2*atan(0.5), about 53
        ' degrees.
        m_ZoomFactor = Configuration.ScreenNear

    End Function

    ''' <summary>
    ''' Orbits the camera around its focus with Z as the up axis, keeping the distance, and leaves
    ''' the focus unchanged. The offset is turned into spherical angles: phi around Z from X and Y,
    ''' and theta down from the Z axis. A drag across the full width turns phi by 2*pi, and across
    ''' the full height changes theta by pi. For example, 200 pixels to the left on an 800-pixel
    ''' control add pi/2 to phi. picDX supplies only the width and height.
    ''' </summary>
    Friend Function PerformDynamicRotation(picDX As Control, EX As Integer, EY As Integer, MouseDownX As Double, MouseDownY As Double) As Boolean
        Dim distance As Double
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus

        distance = Math.Sqrt(Math.Pow(CDbl(CameraPosition.X - CameraFocus.X), 2) + Math.Pow(CDbl(CameraPosition.Y - CameraFocus.Y), 2) + Math.Pow(CDbl(CameraPosition.Z - CameraFocus.Z), 2))
        Dim disthoriz As Double
        Dim distx, disty, distz As Double
        distx = CameraPosition.X - CameraFocus.X
        disty = CameraPosition.Y - CameraFocus.Y
        distz = CameraPosition.Z - CameraFocus.Z

        disthoriz = Math.Sqrt(Math.Pow(distx, 2) + Math.Pow(disty, 2))  'distance from camera to focus, projected down
        Dim anglephi, anglethetanew As Double
        Dim anglephiinit As Double
        Dim angletheta As Double
        Dim anglethetainit As Double

        anglethetanew = 0

        anglethetainit = 0

        Try
            'acos should give you the angle between 2 vectors
            anglethetanew = Math.Acos(distz / distance)
        Catch exc As Exception
            anglethetanew = anglethetanew
            ''this occurs near the top or bottom (angle theta) where you cannot
            ''invert the trig function

        End Try
        anglethetainit = anglethetanew

        ' CalCulateAngle2 returns an angle in 0..2*pi. disthoriz is never negative, so theta
        ' computed from it stays within 0..pi.
        anglephiinit = Me.CalCulateAngle2((CameraPosition.X - CameraFocus.X), CameraPosition.Y - CameraFocus.Y)
        anglethetanew = Me.CalCulateAngle2(CameraPosition.Z - CameraFocus.Z, disthoriz)


        anglethetainit = anglethetanew
        angletheta = anglethetanew

        anglephi = anglephiinit




        anglephi = anglephi + (MouseDownX - EX) / picDX.Width * Math.PI * 2

        angletheta = angletheta - (EY - MouseDownY) / picDX.Height * Math.PI

        ' A theta at or below -pi is replaced by the negated starting angle.
        If angletheta <= -Math.PI Then
            angletheta = -anglethetainit
        End If
        If angletheta >= Math.PI Then
            anglephi = anglephi
        End If

        ' The absolute sine mirrors a theta pushed past either pole back to the same side. Theta
        ' -0.1 gives the same position as 0.1, and pi+0.1 the same as pi-0.1, so the camera cannot
        ' flip over the top or bottom.
        CameraPosition.X = CameraFocus.X + distance * Math.Abs(Math.Sin(angletheta)) * Math.Cos(anglephi)
        CameraPosition.Y = CameraFocus.Y + distance * Math.Abs(Math.Sin(angletheta)) * Math.Sin(anglephi)
        CameraPosition.Z = CameraFocus.Z + distance * Math.Cos(angletheta)
        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)
    End Function
    ''' <summary>
    ''' Orbits like PerformDynamicRotation, then pans so that a structure point stays at (ScreenEx,
    ''' ScreenEy). The pivot is where the ray through that screen point crosses the structure's
    ''' bounding box. Without a box, or when the ray misses, it falls back to the plain orbit; in
    ''' orthographic views it returns False. Drags here turn pi/2 per full width or height, a
    ''' quarter of the plain orbit's horizontal rate and half its vertical rate.
    ''' </summary>
    Public Function DynamicRotationAtSpecificScreenPoint(picDX As Control, EX As Integer, EY As Integer, MouseDownX As Double, MouseDownY As Double, ScreenEx As Integer, ScreenEy As Integer) As Boolean
        Dim distance As Double
        If m_OrthoView <> 0 Then
            Return Nothing
        End If

        If BoundingBoxDefined = False Then
            Return PerformDynamicRotation(picDX, EX, EY, MouseDownX, MouseDownY)
        End If

        Dim snapX, snapY, snapz As Double
        Dim keepgoing As Boolean
        If FindRayIntersectionWithStructureBound(ScreenEx, ScreenEy, snapX, snapY, snapz) = True Then
            keepgoing = True
        Else
            Return PerformDynamicRotation(picDX, EX, EY, MouseDownX, MouseDownY)
        End If

        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus

        distance = Math.Sqrt(Math.Pow(CDbl(CameraPosition.X - CameraFocus.X), 2) + Math.Pow(CDbl(CameraPosition.Y - CameraFocus.Y), 2) + Math.Pow(CDbl(CameraPosition.Z - CameraFocus.Z), 2))
        Dim disthoriz As Double
        Dim distx, disty, distz As Double
        distx = CameraPosition.X - CameraFocus.X
        disty = CameraPosition.Y - CameraFocus.Y
        distz = CameraPosition.Z - CameraFocus.Z
        Dim anglephi, anglethetanew As Double
        Dim anglephiinit As Double
        Dim angletheta As Double
        Dim anglethetainit As Double
        ' The up axis is read from the camera. When UpX is 1, the polar angle is measured from X
        ' and phi runs in the Y-Z plane; when UpY is 1, the axes are permuted the same way around
        ' Y; otherwise Z is up, as in PerformDynamicRotation.
        If Me.Graphics.Camera.UpX = 1 Then
            disthoriz = Math.Sqrt(Math.Pow(disty, 2) + Math.Pow(distz, 2))  'distance from camera to focus, projected down

            anglethetanew = 0

            anglethetainit = 0

            Try
                'acos should give you the angle between 2 vectors
                anglethetanew = Math.Acos(distx / distance)
            Catch exc As Exception
                anglethetanew = anglethetanew
                ''this occurs near the top or bottom (angle theta) where you cannot
                ''invert the trig function

            End Try
            anglethetainit = anglethetanew

            anglephiinit = Me.CalCulateAngle2(CameraPosition.Y - CameraFocus.Y, CameraPosition.Z - CameraFocus.Z)
            anglethetanew = Me.CalCulateAngle2(distx, disthoriz)


            anglethetainit = anglethetanew
            angletheta = anglethetanew

            anglephi = anglephiinit



            anglephi = anglephi + (MouseDownX - EX) / picDX.Width * Math.PI / 2

            angletheta = angletheta - (EY - MouseDownY) / picDX.Height * Math.PI / 2

            If angletheta <= -Math.PI Then
                angletheta = -anglethetainit
            End If
            If angletheta >= Math.PI Then
                anglephi = anglephi
            End If

            CameraPosition.X = CameraFocus.X + distance * Math.Cos(angletheta)

            CameraPosition.Y = CameraFocus.Y + distance * Math.Abs(Math.Sin(angletheta)) * Math.Cos(anglephi)
            CameraPosition.Z = CameraFocus.Z + distance * Math.Abs(Math.Sin(angletheta)) * Math.Sin(anglephi)
        ElseIf Me.Graphics.Camera.UpY = 1 Then
            disthoriz = Math.Sqrt(Math.Pow(distz, 2) + Math.Pow(distx, 2))  'distance from camera to focus, projected down

            anglethetanew = 0

            anglethetainit = 0

            Try
                'acos should give you the angle between 2 vectors
                anglethetanew = Math.Acos(disty / distance)
            Catch exc As Exception
                anglethetanew = anglethetanew
                ''this occurs near the top or bottom (angle theta) where you cannot
                ''invert the trig function

            End Try
            anglethetainit = anglethetanew

            anglephiinit = Me.CalCulateAngle2(CameraPosition.Z - CameraFocus.Z, CameraPosition.X - CameraFocus.X)
            anglethetanew = Me.CalCulateAngle2(disty, disthoriz)


            anglethetainit = anglethetanew
            angletheta = anglethetanew

            anglephi = anglephiinit



            anglephi = anglephi + (MouseDownX - EX) / picDX.Width * Math.PI / 2

            angletheta = angletheta - (EY - MouseDownY) / picDX.Height * Math.PI / 2

            If angletheta <= -Math.PI Then
                angletheta = -anglethetainit
            End If
            If angletheta >= Math.PI Then
                anglephi = anglephi
            End If

            CameraPosition.Z = CameraFocus.Z + distance * Math.Abs(Math.Sin(angletheta)) * Math.Cos(anglephi)
            CameraPosition.X = CameraFocus.X + distance * Math.Abs(Math.Sin(angletheta)) * Math.Sin(anglephi)
            CameraPosition.Y = CameraFocus.Y + distance * Math.Cos(angletheta)

        Else
            disthoriz = Math.Sqrt(Math.Pow(distx, 2) + Math.Pow(disty, 2))  'distance from camera to focus, projected down

            anglethetanew = 0

            anglethetainit = 0

            Try
                'acos should give you the angle between 2 vectors
                anglethetanew = Math.Acos(distz / distance)
            Catch exc As Exception
                anglethetanew = anglethetanew
                ''this occurs near the top or bottom (angle theta) where you cannot
                ''invert the trig function

            End Try
            anglethetainit = anglethetanew

            anglephiinit = Me.CalCulateAngle2((CameraPosition.X - CameraFocus.X), CameraPosition.Y - CameraFocus.Y)
            anglethetanew = Me.CalCulateAngle2(distz, disthoriz)


            anglethetainit = anglethetanew
            angletheta = anglethetanew

            anglephi = anglephiinit



            anglephi = anglephi + (MouseDownX - EX) / picDX.Width * Math.PI / 2

            angletheta = angletheta - (EY - MouseDownY) / picDX.Height * Math.PI / 2

            If angletheta <= -Math.PI Then
                angletheta = -anglethetainit
            End If
            If angletheta >= Math.PI Then
                anglephi = anglephi
            End If

            CameraPosition.X = CameraFocus.X + distance * Math.Abs(Math.Sin(angletheta)) * Math.Cos(anglephi)
            CameraPosition.Y = CameraFocus.Y + distance * Math.Abs(Math.Sin(angletheta)) * Math.Sin(anglephi)
            CameraPosition.Z = CameraFocus.Z + distance * Math.Cos(angletheta)

        End If
        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)
        ' The camera is rendered in its new placement before the pivot is projected to screen, so
        ' the pan below starts from where the pivot now appears.
        Me.Graphics.Camera.Render()
        Dim PanX, PanY, PanZ As Double
        ' PerformPan from the pivot's screen position to (ScreenEx, ScreenEy) shifts the view by
        ' exactly that difference, bringing the pivot back under the chosen point. A marker text
        ' is then placed 7 units above the pivot's screen position.
        If keepgoing AndAlso Me.Graphics.TransformRealToScreen(snapX, snapY, snapz, PanX, PanY, PanZ) Then
            PerformPan(picDX, ScreenEx, ScreenEy, PanX, PanY)
            Me.Graphics.SnapTextClr = 255
            Me.Graphics.SnapText = "O"
            Me.Graphics.SnapTextX = PanX
            Me.Graphics.SnapTextY = PanY - 7
            Me.Graphics.SnapTextZ = PanZ
        End If
        Return True
    End Function

#Region "Bounding box around the structure"
    ''' <summary>
    ''' Box used to pick the orbit pivot; SetBoundingBox sets it and also raises BoundingBoxDefined.
    ''' </summary>
    Public Property StructureBound As BoundingBox

        Get
            Return _StructureBound
        End Get
        Set(value As BoundingBox)
            _StructureBound = value
        End Set
    End Property
    Dim _StructureBound As BoundingBox
    ''' <summary>
    ''' False until SetBoundingBox runs, and reset by Initialize(PictureBox, String()). While it is
    ''' False, the orbit has no pivot and uses the plain rotation.
    ''' </summary>
    Public Property BoundingBoxDefined As Boolean
        Get
            Return _BoundingBoxDefined
        End Get
        Set(value As Boolean)
            _BoundingBoxDefined = value
        End Set
    End Property
    Dim _BoundingBoxDefined As Boolean
    ''' <summary>
    ''' The Double arguments are narrowed to Single in the Vector3 values. Min and max are used as
    ''' given, so each min should not exceed its max for the box to be valid.
    ''' </summary>
    Public Sub SetBoundingBox(xMin As Double, yMin As Double, zMin As Double, xMax As Double, yMax As Double, zMax As Double)
        Dim ptmin As New Vector3(xMin, yMin, zMin)
        Dim ptmax As New Vector3(xMax, yMax, zMax)
        Me.StructureBound = New BoundingBox(ptmin, ptmax)
        BoundingBoxDefined = True

    End Sub
    ''' <summary>
    ''' Finds the point inside the structure box along the line of sight through screen pixel (x,
    ''' y). The pixel is unprojected at depth 0 and depth 1 to get near and far points. One ray runs
    ''' from near toward far and another from far back toward near; when both hit the box, the
    ''' result is the midpoint of the two hits. Example: entering at z 0 and leaving at z 10 gives z
    ''' 5. Returns False when the box is undefined or either ray misses.
    ''' </summary>
    Private Function FindRayIntersectionWithStructureBound(x As Integer, y As Integer, ByRef outx As Double, ByRef outY As Double, ByRef outz As Double) As Boolean
        If BoundingBoxDefined = False Then
            Return False
        End If
        Dim vecDiff As Vector3
        Dim xBack, yBack, zBack As Double
        Dim xStructure, ystructure, zstructure As Double
        Dim intersectiondistance As Single
        Dim mask As Vector3 = New Vector3(0, 0, 0)
        Dim ray, ray2 As Ray
        Dim foundfirst, foundBack As Boolean

        Dim nearpointx, nearpointy, nearpointz, farpointx, farpointy, farpointz As Double
        Graphics.TransformScreenToReal(x, y, 0, nearpointx, nearpointy, nearpointz)
        Graphics.TransformScreenToReal(x, y, 1, farpointx, farpointy, farpointz)

        Dim View As Matrix = Me.Graphics.Camera.ViewMatrix
        Dim World As Matrix = Me.Graphics.D3D.WorldMatrix
        Dim Projection As Matrix = Me.Graphics.D3D.ProjectionMatrix
        Dim pickMat As Matrix = World * View * Projection

        Dim viewport = Me.Graphics.D3D.DeviceContext.Rasterizer.GetViewports(Of ViewportF)()
        Dim ptNear, ptFar As Vector3
        ptNear = New Vector3(CSng(nearpointx), CSng(nearpointy), CSng(nearpointz))
        ptFar = New Vector3(CSng(farpointx), CSng(farpointy), CSng(farpointz))
        vecDiff = New Vector3(ptFar.X - ptNear.X, ptFar.Y - ptNear.Y, ptFar.Z - ptNear.Z)
        vecDiff.Normalize()
        ray = New Ray(ptNear, vecDiff)
        ' The direction was normalized above, so the returned distance is in model units and the
        ' hit is origin + direction*distance.
        foundfirst = ray.Intersects(StructureBound, intersectiondistance)
        If foundfirst Then
            xStructure = CDbl(ptNear.X + (vecDiff.X * intersectiondistance))
            ystructure = CDbl(ptNear.Y + (vecDiff.Y * intersectiondistance))
            zstructure = CDbl(ptNear.Z + (vecDiff.Z * intersectiondistance))

        End If

        vecDiff = New Vector3(-ptFar.X + ptNear.X, -ptFar.Y + ptNear.Y, -ptFar.Z + ptNear.Z)
        vecDiff.Normalize()
        ray2 = New Ray(ptFar, vecDiff)
        foundBack = ray2.Intersects(StructureBound, intersectiondistance)
        If foundBack Then
            xBack = CDbl(ptFar.X + (vecDiff.X * intersectiondistance))
            yBack = CDbl(ptFar.Y + (vecDiff.Y * intersectiondistance))
            zBack = CDbl(ptFar.Z + (vecDiff.Z * intersectiondistance))

        End If
        If foundfirst And foundBack Then
            outx = (xBack + xStructure) / 2
            outY = (yBack + ystructure) / 2
            outz = (zBack + zstructure) / 2
            Return True
        End If
        ray = Nothing
        ray2 = Nothing

        Return Nothing

    End Function

    ''' <summary>
    ''' Works like Atan2 shifted to non-negative values. Examples: (1, 1) gives pi/4, (-1, 1) gives
    ''' 3*pi/4, (-1, -1) gives 5*pi/4 and (1, -1) gives 7*pi/4. On the axes it gives 0, pi/2, pi or
    ''' 3*pi/2. For (0, 0) the y = 0 check runs last and gives 0.
    ''' </summary>
    Friend Shared Function CalCulateAngle2(ByVal xDiff As Double, ByVal yDiff As Double) As Double
        ''Multiple solutions if going through y=0, infinite solutions if x is zero
        ''generates an angle between 0 and 2*pi that gives the x and y coordinates.
        CalCulateAngle2 = Nothing
        Dim pi As Double = 3.141592653589793
        If xDiff = 0 Then
            If yDiff >= 0 Then
                CalCulateAngle2 = pi / 2
            Else
                CalCulateAngle2 = pi / 2 * 3
            End If

        End If
        If yDiff = 0 Then
            If xDiff >= 0 Then
                CalCulateAngle2 = 0
            Else
                CalCulateAngle2 = pi
            End If
        End If
        If xDiff <> 0 And yDiff <> 0 Then

            CalCulateAngle2 = Math.Atan(yDiff / xDiff)
            If xDiff > 0 And yDiff > 0 Then

                CalCulateAngle2 = Math.Abs(CalCulateAngle2)

            End If
            If xDiff < 0 And yDiff > 0 Then
                CalCulateAngle2 = pi - Math.Abs(CalCulateAngle2)

            End If
            If xDiff < 0 And yDiff < 0 Then
                CalCulateAngle2 = pi + Math.Abs(CalCulateAngle2)


            End If
            If xDiff > 0 And yDiff < 0 Then

                CalCulateAngle2 = 2 * pi - Math.Abs(CalCulateAngle2)

            End If

        End If
        Return CalCulateAngle2
    End Function
#End Region
    ''' <summary>
    ''' Moves camera and focus together across the horizontal plane, keeping the view direction and
    ''' the height. DY moves along the horizontal view direction, with positive values moving
    ''' backward. DX moves along the perpendicular, with positive values moving to the right with Z
    ''' up. The unit direction comes from dividing by the horizontal camera-to-focus distance, so
    ''' that distance must be non-zero.
    ''' </summary>
    Friend Function MoveFocus(DX As Double, DY As Double) As Boolean
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus
        Dim DistanceHorizontal As Double
        Dim DistanceAlonghz As Double
        Dim DistanceAlongy As Double
        DistanceAlongy = DY
        DistanceAlonghz = DX
        ''DistanceHorizontal = distance along camera to focus, projected on the horizontal plane
        DistanceHorizontal = Math.Sqrt(Math.Pow(CDbl(CameraPosition.X - CameraFocus.X), 2) + Math.Pow(CDbl(CameraPosition.Y - CameraFocus.Y), 2))
        ''Move both points by same amount
        Dim origx As Double = CameraPosition.X
        Dim origy As Double = CameraPosition.Y

        ' Example: camera at (0, 0), focus at (0, 10), DX 2 and DY 3. The camera goes to (2, -3),
        ' and the focus gets the same offset, ending at (2, 7).
        CameraPosition.X = CSng((CameraPosition.X - (CameraFocus.X - CameraPosition.X) / DistanceHorizontal * DistanceAlongy + (CameraFocus.Y - CameraPosition.Y) / DistanceHorizontal * DistanceAlonghz))
        CameraPosition.Y = CSng((CameraPosition.Y - (CameraFocus.Y - CameraPosition.Y) / DistanceHorizontal * DistanceAlongy - (CameraFocus.X - CameraPosition.X) / DistanceHorizontal * DistanceAlonghz))

        CameraFocus.X = CameraFocus.X + (CameraPosition.X - origx)
        CameraFocus.Y = CameraFocus.Y + (CameraPosition.Y - origy)

        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)

    End Function
    ''' <summary>
    ''' Lowers camera and focus together by DY along Z, or raises them when DY is negative, so the
    ''' view direction is kept.
    ''' </summary>
    Friend Function MoveVertically(DY As Double) As Boolean
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus

        Dim Distancealongz As Double
        Distancealongz = DY
        Dim original As Double = CameraPosition.Z
        CameraPosition.Z = CameraPosition.Z - Distancealongz
        CameraFocus.Z = CameraFocus.Z + (CameraPosition.Z - original)
        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)

    End Function
    ''' <summary>
    ''' Turns the view in place. The camera stays put and the focus swings around it in the
    ''' horizontal plane by DX radians, keeping its horizontal distance and height.
    ''' </summary>
    Friend Function Rotate(DX As Double) As Boolean
        Dim CameraPosition As Vector3 = Me.Graphics.Camera.GetPosition
        Dim CameraFocus As Vector3 = Me.Graphics.Camera.GetFocus
        Dim disthoriz As Double
        Dim distx, disty As Double
        distx = -(CameraPosition.X - CameraFocus.X)

        disty = -(CameraPosition.Y - CameraFocus.Y)

        disthoriz = Math.Sqrt(Math.Pow(distx, 2) + Math.Pow(disty, 2))  'distance from camera to focus
        Dim anglephi, anglephiinit As Double
        anglephiinit = Me.CalCulateAngle2(distx, disty)
        anglephi = anglephiinit

        anglephi = anglephi + DX

        ' When the focus is straight above or below the camera there is no horizontal direction to
        ' turn, so the unchanged points are simply re-sent.
        If disthoriz > 0 Then
            CameraFocus.X = CameraPosition.X + disthoriz * Math.Cos(anglephi)
            CameraFocus.Y = CameraPosition.Y + disthoriz * Math.Sin(anglephi)
        End If

        Me.Graphics.Camera.SetPosition(CameraPosition.X, CameraPosition.Y, CameraPosition.Z)
        Me.Graphics.Camera.SetFocus(CameraFocus.X, CameraFocus.Y, CameraFocus.Z)

    End Function

#Region "Run Procedures"
    ''' <summary>
    ''' Self-hosted mode: initializes with the built-in form and wires its keyboard, mouse, resize
    ''' and close events to the handlers here. It then runs MainLoop with Application.DoEvents until
    ''' FormClosed sets isFormClosed.
    ''' </summary>
    Public Sub Run(ByRef inString As String())
        Initialize(inString)

        AddHandler MainForm.KeyDown, New Global.System.Windows.Forms.KeyEventHandler(AddressOf HandleKeyDown)
        AddHandler MainForm.KeyUp, New Global.System.Windows.Forms.KeyEventHandler(AddressOf HandleKeyUp)
        AddHandler MainForm.FormClosed, New Global.System.Windows.Forms.FormClosedEventHandler(AddressOf FormClosed)
        AddHandler MainForm.MouseEnter, New Global.System.EventHandler(AddressOf FormMouseEnter)
        AddHandler MainForm.MouseLeave, New Global.System.EventHandler(AddressOf FormMouseLeave)

        AddHandler MainForm.MouseDown, New Global.System.Windows.Forms.MouseEventHandler(AddressOf FormMouseDown)
        AddHandler MainForm.MouseMove, New Global.System.Windows.Forms.MouseEventHandler(AddressOf FormMouseMove)
        AddHandler MainForm.MouseUp, New Global.System.Windows.Forms.MouseEventHandler(AddressOf FormMouseUp)
        AddHandler MainForm.MouseDoubleClick, New Global.System.Windows.Forms.MouseEventHandler(AddressOf FormMouseDoubleClick)
        AddHandler MainForm.MouseWheel, New Global.System.Windows.Forms.MouseEventHandler(AddressOf FormMouseWheel)
        AddHandler MainForm.Resize, New Global.System.EventHandler(AddressOf FormResize)
        AddHandler MainForm.ResizeBegin, New Global.System.EventHandler(AddressOf FormResizeBegin)
        AddHandler MainForm.ResizeEnd, New Global.System.EventHandler(AddressOf FormResizeEnd)
        ' Loop until there is a quit message from the window or the user.

        While Not isFormClosed
            MainLoop()
            Global.System.Windows.Forms.Application.DoEvents()
        End While

    End Sub
    ''' <summary>
    ''' Picture-box mode only initializes; the caller wires the events and calls RenderFrame itself.
    ''' </summary>
    Public Sub Run(ByRef InPictureBox As PictureBox, ByRef instring As String())

        Initialize(InPictureBox, instring)

    End Sub
    ''' <summary>
    ''' Same order as Initialize(String()), but graphics are bound to the picture box handle and no
    ''' form is created. It sets neither Enabled nor MainPicture and UsingPictureBox. Callers
    ''' therefore also use InitializeWindows(PictureBox) and set Enabled before RenderFrame draws
    ''' anything.
    ''' </summary>
    Public Function Initialize(ByRef InPictureBox As PictureBox, ByRef instring As String()) As Boolean

        If Configuration Is Nothing Then
            Configuration = New SystemConfiguration()
        End If

        If Input Is Nothing Then
            Input = New Input()
            m_Input.Initialize()
        End If

        If Me.Graphics Is Nothing Then
            Me.Graphics = New Graphics.Graphics(Me)
            If Not Graphics.Initialize(Configuration, InPictureBox.Handle, instring) Then
                Return False
            End If
        End If
        ' Clearing the flag means the orbit starts without a pivot box until SetBoundingBox is
        ' called.
        BoundingBoxDefined = False
        Return True

    End Function


#End Region

#Region "Exit Procedures"


    ''' <summary>
    ''' Closing the form raises FormClosed, which ends Run's loop. In picture-box mode there is no
    ''' form, and this does nothing.
    ''' </summary>
    Private Sub [Exit]()
        If MainForm IsNot Nothing Then
            MainForm.Close()
        End If
    End Sub


#End Region

#Region "Frame"
    ''' <summary>
    ''' Returns True without drawing while Input is Nothing, that is, before initialization or after
    ''' Shutdown. GDI+ text is drawn after every frame, whatever Graphics.Frame returned; a False
    ''' result makes the caller close the window.
    ''' </summary>
    Private Function Frame() As Boolean
        If Input Is Nothing Then
            Return True
        End If

        Dim result As Boolean
        ' Render the graphics scene.
        result = Me.Graphics.Frame()

        Me.Graphics.DrawTextGDIPlus2()

        Return result
    End Function
    ''' <summary>
    ''' Graphics must exist here; unlike Frame, there is no Input check.
    ''' </summary>
    Private Function FrameBlank() As Boolean

        ' Render the graphics scene.
        Return Me.Graphics.FrameBlank()

    End Function

#End Region

#Region "Shutdown"

    'Called from main loop when screen is closed
    Public Sub Shutdown(ByVal DoWindows As Boolean)
        ' Release the graphics object.
        If Me.Graphics IsNot Nothing Then
            ' Graphics is shut down before its reference is cleared, so its own resources are
            ' released first. Windows are disposed only when DoWindows is True.
            Me.Graphics.Shutdown()
            Me.Graphics = Nothing
        End If

        ' Release the input object.
        If Input IsNot Nothing Then
            Input = Nothing
        End If

        ' Shutdown the window.
        If DoWindows Then
            ShutdownWindows()
        End If
        ''reduce memory usage
        GC.Collect()
        ' The forced collection followed by a wait for finalizers runs pending finalizers now.
        ' With release-on-finalizer turned on in the constructor, this frees SharpDX objects that
        ' were left to the collector.
        GC.WaitForPendingFinalizers()

    End Sub
    ''' <summary>
    ''' Clears the scene through Graphics.Clear and then forces a collection. Graphics, input and
    ''' windows stay alive.
    ''' </summary>
    Public Sub Clear()
        ' Release the graphics object.
        If Me.Graphics IsNot Nothing Then
            Me.Graphics.Clear()
        End If

        ''reduce memory usage
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub
    ''' <summary>
    ''' Same as Shutdown(True), except there is no forced collection.
    ''' </summary>
    Public Sub Shutdown()    'handles ending of call
        ' Release the graphics object.
        If Me.Graphics IsNot Nothing Then
            Me.Graphics.Shutdown()
            Me.Graphics = Nothing
        End If

        ' Release the input object.
        If Input IsNot Nothing Then
            Input = Nothing
        End If

        ' Shutdown the window.
        ShutdownWindows()

    End Sub

    ''' <summary>
    ''' Disposes the light and texture child forms before the main form, then clears every
    ''' reference, so a later InitializeWindows() creates a fresh form.
    ''' </summary>
    Private Sub ShutdownWindows()
        'Remove any child forms
        If m_LightForm IsNot Nothing Then
            m_LightForm.Dispose()
        End If
        If m_TextureForm IsNot Nothing Then
            m_TextureForm.Dispose()
        End If
        If MainForm IsNot Nothing Then
            MainForm.Dispose()
        End If

        m_TextureForm = Nothing
        m_LightForm = Nothing

        MainForm = Nothing

        ApplicationHandle = Nothing
    End Sub

#End Region

#Region "Message Handler"

    ''' <summary>
    ''' MemberwiseClone is shallow. The copy shares Graphics, Input, Configuration and the forms
    ''' with this instance, so shutting down either one affects both.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

#End Region

#Region "Input Methods"

    ' HandleKeyDown type method for the key down event.
    Dim m_LightForm As LightForm
    ''' <summary>
    ''' Child windows toggled by the L and T keys; ShutdownWindows disposes both.
    ''' </summary>
    Dim m_TextureForm As TextureForm
    ''' <summary>
    ''' L and T toggle their child forms, and every key, those two included, is then passed to
    ''' KeyDown for the input object. For L, a hidden form is shown again, and a visible one is
    ''' closed, disposed and dropped.
    ''' </summary>
    Private Sub HandleKeyDown(sender As [Object], e As Global.System.Windows.Forms.KeyEventArgs)
        Select Case (e.KeyCode)

            Case Global.System.Windows.Forms.Keys.L
                If m_LightForm Is Nothing Then
                    m_LightForm = New LightForm
                    m_LightForm.sys = Me
                    m_LightForm.Show()
                Else
                    If m_LightForm.Visible = False Then
                        ' If showing the existing hidden form throws, a new form replaces it and
                        ' is shown instead.
                        Try
                            m_LightForm.Show()
                        Catch ex As Exception
                            m_LightForm = New LightForm
                            m_LightForm.sys = Me
                            m_LightForm.Show()
                        End Try

                    Else
                        m_LightForm.Close()
                        m_LightForm.Dispose()
                        m_LightForm = Nothing

                    End If
                End If

            Case Global.System.Windows.Forms.Keys.T
                If m_TextureForm Is Nothing Then
                    m_TextureForm = New TextureForm
                    m_TextureForm.sys = Me
                    m_TextureForm.Show()
                Else
                    ' When a form already exists, T closes it and clears the reference, so
                    ' the next T press creates a new one.
                    m_TextureForm.Close()
                    m_TextureForm.Dispose()
                    m_TextureForm = Nothing
                End If

        End Select

        KeyDown(e)
    End Sub

    ' HandleKeyUp type method for the key up event.
    Private Sub HandleKeyUp(sender As [Object], e As Global.System.Windows.Forms.KeyEventArgs)
        KeyUp(e)
    End Sub

#End Region

#Region "HandleResize"

    ''' <summary>
    ''' Returns early when the window is minimized. Nothing else is done here, so the projection is
    ''' rebuilt on resize only if a caller runs RecalculateMatrices.
    ''' </summary>
    Private Sub HandleResize(sender As [Object], e As Global.System.EventArgs)
        ' handle the case where the window is minimized.
        If MainForm.WindowState = FormWindowState.Minimized Then
            Return
        End If

    End Sub

#End Region

#Region "Form Key Press Events"

    ''' <summary>
    ''' Overridable so a subclass can change key handling. The base version needs Input, which
    ''' Initialize creates and Shutdown clears.
    ''' </summary>
    Protected Overridable Sub KeyDown(e As Global.System.Windows.Forms.KeyEventArgs)
        ' Tells the input object which key is currently being pressed.
        Input.KeyDown(e.KeyCode)
    End Sub

    Protected Overridable Sub KeyUp(e As Global.System.Windows.Forms.KeyEventArgs)
        ' Tells the input object which key is no longer being pressed.
        Input.KeyUp(e.KeyCode)
    End Sub

#End Region

#Region "Exceptions"

    ''' <summary>
    ''' Raised only through RaiseGraphicsCardFailed, with this instance as sender; value and ex are
    ''' passed through unchanged.
    ''' </summary>
    Public Delegate Sub GraphicsCardFailedDelegate(sender As Object, value As Boolean, ex As Exception)
    Public Event GraphicsCardFailed As GraphicsCardFailedDelegate
    Public Sub RaiseGraphicsCardFailed(value As Boolean, ex As Exception)
        RaiseEvent GraphicsCardFailed(Me, value, ex)
    End Sub

#End Region

#Region "CONTROLE D'IMPRESSION"

    ''' <summary>
    '''   Renders the view and captures it from the screen as a bitmap.
    ''' </summary>
    ''' <returns>
    '''   The captured image.</returns>
    Public Function GetBitmap() As Global.System.Drawing.Bitmap
        ' Both branches render a frame first so the screen shows the current view, then copy
        ' pixels from the screen. Anything covering the area at that moment is captured too.
        If UsingPictureBox Then

            RenderFrame()

            ' ClientRectangle is in the control's own client coordinates, so RectangleToScreen
            ' gives the screen origin of the drawing area.
            Dim PRSConsol1Rectangle = MainPicture.RectangleToScreen(MainPicture.ClientRectangle)
            Dim X = 0
            Dim y = 0

            ' Gets the screen position of the window
            X = PRSConsol1Rectangle.X
            y = PRSConsol1Rectangle.Y

            Dim bmp2 As Global.System.Drawing.Bitmap
            bmp2 = New Global.System.Drawing.Bitmap(MainPicture.Bounds.Width,
                                                     MainPicture.Bounds.Height,
                                                     Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            ' Saves a screen capture to the bitmap
            Dim grp1 As Global.System.Drawing.Graphics
            grp1 = Global.System.Drawing.Graphics.FromImage(bmp2)
            ' grp1 is disposed straight after the copy; the bitmap goes back to the caller, who
            ' owns it.
            grp1.CopyFromScreen(X, y, 0, 0, MainPicture.Bounds.Size, Global.System.Drawing.CopyPixelOperation.SourceCopy)
            grp1.Dispose()

            Return bmp2
        Else


            RenderFrame()

            ' A form's Bounds are already in screen coordinates.
            Dim PRSConsol1Rectangle = MainForm.Bounds
            Dim X = 0
            Dim y = 0

            ' Gets the screen position of the window
            X = PRSConsol1Rectangle.X
            y = PRSConsol1Rectangle.Y

            Dim bmp2 As Global.System.Drawing.Bitmap
            ' For the form, Bounds is the whole window, so the capture includes the title bar and
            ' borders.
            bmp2 = New Global.System.Drawing.Bitmap(MainForm.Bounds.Width,
                                                     MainForm.Bounds.Height,
                                                     Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            ' Saves a screen capture to the bitmap
            Dim grp1 As Global.System.Drawing.Graphics
            grp1 = Global.System.Drawing.Graphics.FromImage(bmp2)
            grp1.CopyFromScreen(X, y, 0, 0, MainForm.Bounds.Size, Global.System.Drawing.CopyPixelOperation.SourceCopy)
            grp1.Dispose()

            Return bmp2

        End If


    End Function
    ''' <summary>
    ''' Saves a screen capture of the picture box to outputFileName; in form mode nothing is
    ''' captured. The capture's size comes from the control's Bounds.
    ''' </summary>
    Public Function GetScreenData2(width As Integer, height As Integer, outputFileName As String) As Boolean

        If UsingPictureBox Then
            RenderFrame()

            Dim PRSConsol1Rectangle = MainPicture.RectangleToScreen(MainPicture.ClientRectangle)
            Dim X = 0
            Dim y = 0

            ' Gets the screen position of the window
            X = PRSConsol1Rectangle.X
            y = PRSConsol1Rectangle.Y

            Dim bmp2 As Global.System.Drawing.Bitmap
            bmp2 = New Global.System.Drawing.Bitmap(MainPicture.Bounds.Width,
                                                     MainPicture.Bounds.Height,
                                                     Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            ' Saves a screen capture to the bitmap
            Dim grp1 As Global.System.Drawing.Graphics
            grp1 = Global.System.Drawing.Graphics.FromImage(bmp2)
            grp1.CopyFromScreen(X, y, 0, 0, MainPicture.Bounds.Size, Global.System.Drawing.CopyPixelOperation.SourceCopy)
            grp1.Dispose()

            ' The bitmap is disposed after saving, so nothing from it outlives the call.
            bmp2.Save(outputFileName)
            bmp2.Dispose()
        End If

    End Function
    Public Function RenderOutputToBitmap() As Global.System.Drawing.Bitmap

    End Function

    ''' <summary>
    ''' Tries ImageConverter first and, if that throws, decodes from a MemoryStream. If both
    ''' attempts throw, the function returns Nothing.
    ''' </summary>
    Public Function ConvertByteToBitmap(bytes() As Byte) As Bitmap

        Try
            Dim myImageConverter As New ImageConverter()
            Dim bmp As Image
            bmp = CType(myImageConverter.ConvertFrom(bytes), Image)
            Return CType(bmp, Bitmap)
        Catch ex As Exception

        End Try

        ' An image from Image.FromStream needs its stream kept open. Copying it into a new Bitmap
        ' before both are disposed gives a result that does not depend on the stream.
        Try
            Using memoryStream = New Global.System.IO.MemoryStream(bytes)

                Using streamImage = Image.FromStream(memoryStream)

                    Return New Bitmap(streamImage)
                End Using
            End Using
        Catch ex As Exception

        End Try


    End Function
    ''' <summary>
    ''' Copies a tightly packed buffer of 4 bytes per pixel from a SharpDX DataStream into a new
    ''' 32-bit ARGB bitmap. Each pixel is read from offset (row*Width + column)*4 into the same
    ''' offset of a byte array. The array then goes to the locked bitmap in one Marshal.Copy. Bytes
    ''' are copied as they are, so the stream's channel order must match the bitmap's.
    ''' </summary>
    Public Function getImageFromDXStream(ByVal Width As Integer, ByVal Height As Integer, stream As SharpDX.DataStream) As Bitmap

        Dim img As Bitmap = New Bitmap(Width, Height, Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim rect As Global.System.Drawing.Rectangle = New Global.System.Drawing.Rectangle(0, 0, Width, Height)
        Dim bmpData As Global.System.Drawing.Imaging.BitmapData = img.LockBits(rect, Global.System.Drawing.Imaging.ImageLockMode.WriteOnly,
                                                                       img.PixelFormat)

        ' For 32-bit pixels Stride is Width*4, so the byte-array offsets line up with the bitmap
        ' rows. For example, with Width 2, pixel (1, 1) is at byte 12.
        Dim lenbytes As Integer = bmpData.Stride * img.Height
        Dim bytes(lenbytes * 4) As Byte
        For j As Integer = 0 To Height - 1
            For i As Integer = 0 To Width - 1
                stream.Seek((j * (Width * 4)) + i * 4, Global.System.IO.SeekOrigin.Begin)
                stream.Read(bytes, (j * (Width * 4)) + i * 4, 4)
            Next
        Next

        Global.System.Runtime.InteropServices.Marshal.Copy(bytes, 0, bmpData.Scan0, lenbytes)

        img.UnlockBits(bmpData)
        Return img

    End Function

    ''' <summary>
    ''' Writes 1 to one argument and the long side over the short side to the other. For 800 by 600,
    ''' ww is 1 and hh is 1.333; for 600 by 800, hh is 1 and ww is 1.333.
    ''' </summary>
    Public Sub AspectRatio(ByRef hh As Single, ByRef ww As Single)
        Dim H, W As Double

        If UsingPictureBox Then
            W = MainPicture.Width
            H = MainPicture.Height
        Else
            W = MainForm.Width
            H = MainForm.Height
        End If

        If H > W Then
            hh = 1
            ww = CSng(H / W)
        Else
            ww = 1
            hh = CSng(W / H)
        End If
    End Sub
    ''' <summary>
    ''' The value returned is 1 divided by the surface width, for example 0.00125 for 800 pixels;
    ''' the zoom and the pan do not affect it.
    ''' </summary>
    Public Function UnitPerPixel() As Double
        Dim ww, hh, W, hBottom As Single
        Dim DX, DY As Double
        Dim W1 As Double
        Dim H1 As Double
        Dim zoomfact As Double = m_ZoomFactor
        If UsingPictureBox Then


            W1 = MainPicture.Width
            H1 = MainPicture.Height
        Else
            W1 = MainForm.Width
            H1 = MainForm.Height
        End If


        DX = CSng(Me.Graphics.D3D.DX * W1)
        DY = CSng(Me.Graphics.D3D.DY * H1)

        If m_OrthoView = 0 AndAlso m_Perspective Then
            hh = ((-W1 / 2 * zoomfact - DX * zoomfact * W1) / W1)

            ww = ((W1 / 2 * zoomfact - DX * zoomfact * W1) / W1)

            W = ((H1 / 2 * zoomfact + DY * zoomfact * H1) / H1)
            hBottom = ((-H1 / 2 * zoomfact + DY * zoomfact * H1) / H1)

            W = W * H1 / W1
            hBottom = hBottom * H1 / W1
        Else
            hh = ((-W1 / 2 * zoomfact - DX * zoomfact * W1))

            ww = ((W1 / 2 * zoomfact - DX * zoomfact * W1))

            W = ((H1 / 2 * zoomfact + DY * zoomfact * H1))
            hBottom = ((-H1 / 2 * zoomfact + DY * zoomfact * H1))
        End If


        UnitPerPixel = 1 / W1
    End Function

#End Region

End Class
End Namespace
