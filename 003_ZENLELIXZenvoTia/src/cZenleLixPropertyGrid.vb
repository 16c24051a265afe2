Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design

''' <summary>
''' Property grid that exposes its toolbar through PropertyGridToolStrip and adds buttons to it with
''' the AddButton overloads.
''' </summary>
Public Class cZenleLixPropertyGrid

	''' <summary>
	''' Constructor
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New(ByVal container As System.ComponentModel.IContainer)
		MyClass.New()

		' Required for Windows.Forms Class Composition Designer support
		If (container IsNot Nothing) Then
			' Lets the designer's container dispose this grid together with its other components.
			container.Add(Me)
		End If

	End Sub
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call.

	End Sub

    ''' <summary>
    ''' Does not run InitializeComponent. m_ToolStrip becomes the first ToolStrip found among the
    ''' grid's own child controls, and passing False empties that toolbar.
    ''' </summary>
    Public Sub New(ByVal keepExistingToolStripItems As Boolean)
		For Each item As Control In Me.Controls
			If TypeOf (item) Is ToolStrip Then
				Me.m_ToolStrip = CType(item, ToolStrip)
                Exit For
            End If
        Next
        If keepExistingToolStripItems = False Then
            Me.m_ToolStrip.Items.Clear()
        End If
	End Sub
    Public ReadOnly Property PropertyGridToolStrip() As ToolStrip
        Get
            Return m_ToolStrip
        End Get
	End Property

	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="button">The ToolStripButton to add.</param>
	Public Function AddButton(ByVal button As ToolStripButton) As Integer
		' Returns the new item's index in the toolbar's item collection.
		Return m_ToolStrip.Items.Add(button)

	End Function


	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonText">The text string to use for the property grid.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonText As String) As Integer
		Return AddButton(buttonName, buttonText, "", Nothing, False)
	End Function
	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonImage">The Image to use for the square property grid.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonImage As Image) As Integer
		' Image-only button with empty text and tooltip, starting unchecked.
		Return AddButton(buttonName, "", "", buttonImage, False)
	End Function
	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonText">The text string to use for the property grid.</param>
	''' <param name="buttonToolTip">The Tool Tip to use for the button.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonText As String, ByVal buttonToolTip As String) As Integer
		Return AddButton(buttonName, buttonText, buttonToolTip, Nothing, False)
	End Function
	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonText">The text string to use for the property grid.</param>
	''' <param name="buttonToolTip">The Tool Tip to use for the button.</param>
	''' <param name="buttonChecked">Startup checked value for the button.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonText As String, ByVal buttonToolTip As String, ByVal buttonChecked As Boolean) As Integer
		Return AddButton(buttonName, buttonText, buttonToolTip, Nothing, buttonChecked)
	End Function
	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonText">The text string to use for the property grid.</param>
	''' <param name="buttonToolTip">The Tool Tip to use for the button.</param>
	''' <param name="buttonImage">The Image to use for the square property grid.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonText As String, ByVal buttonToolTip As String, ByVal buttonImage As Image) As Integer
		Return AddButton(buttonName, buttonText, buttonToolTip, buttonImage, False)
	End Function

	''' <summary>
	''' Attempts to add a new button to the property grid.  This default implementation doesn't attempt to provide a fancy GUI or anything, but does create a
	''' mapping for the button ID to the text to see in the property grid.  
	''' </summary>
	''' <param name="buttonName">The name of the button.</param>
	''' <param name="buttonText">The text string to use for the property grid.</param>
	''' <param name="buttonToolTip">The Tool Tip to use for the button.</param>
	''' <param name="buttonImage">The Image to use for the square property grid.</param>
	''' <param name="buttonChecked">Startup checked value for the button.</param>
	Public Function AddButton(ByVal buttonName As String, ByVal buttonText As String, ByVal buttonToolTip As String, ByVal buttonImage As Image, ByVal buttonChecked As Boolean) As Integer
		'----------------------------------------------------------
		' Add the button text to the list that we keep track of.
		'---------------------------------------------------------
		Dim btn As New ToolStripButton()
		btn = New ToolStripButton()
		btn.Name = buttonName
		btn.Text = buttonText
		btn.ToolTipText = buttonToolTip
		btn.Image = buttonImage
		btn.Checked = buttonChecked

		' Names are not checked for uniqueness. A Nothing image gives a text-only button.
		Return m_ToolStrip.Items.Add(btn)
	End Function

End Class

''' <summary>
''' PropertyGrid whose toolbar and help pane follow the application-wide ToolStrip renderer.
''' </summary>
<Description("PropertyGrid with Renderer")>
<Docking(DockingBehavior.Ask)>
<ToolboxItem(True)>
Public Class cZenleLixPropertyGridBase
    Inherits PropertyGrid

#Region "Class Variables"
	Private m_HasValidationError As Boolean = False
    Private m_ValidationErrorMessage As String
    Private m_helpPane As System.Windows.Forms.Control
    Private m_helpBmp As Bitmap

#End Region

#Region "Constructor"
	Public Sub New()
		MyBase.New()
        Me.ToolStripRenderer = New ToolStripProfessionalRenderer
        ' Reaches the help pane by reading PropertyGrid's private field through reflection:
        ' "doccomment" in the .NET Framework, "help_panel" in Mono. Every use of m_helpPane depends on
        ' that framework field being found.
        Dim helpPaneFlags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic
        Dim helpPaneField As System.Reflection.FieldInfo = If(GetType(PropertyGrid).GetField("doccomment", helpPaneFlags), GetType(PropertyGrid).GetField("help_panel", helpPaneFlags))
        m_helpPane = TryCast(helpPaneField.GetValue(Me), System.Windows.Forms.Control)
    End Sub
#End Region

#Region "Public Properties"
#Region "HasValidationError"
	Public ReadOnly Property HasValidationError() As Boolean
		Get
			Return m_HasValidationError
		End Get
	End Property
#End Region

#Region "ValidationErrorMessage"
    Public Property ValidationErrorMessage() As String
        Get
            Return m_ValidationErrorMessage
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty string is ignored, so this setter can set an error but never
            ' clear one. Use ClearValidationError to clear it.
            If value IsNot Nothing AndAlso value <> "" Then
                m_ValidationErrorMessage = value
                m_HasValidationError = True
            End If
        End Set
    End Property
#End Region
#End Region

#Region "Miscellaneous Properties and Methods"
    <Category("Appearance")>
    <Browsable(True)>
    <Description("Get or set the HelpBackgroundImage")>
    Public Property HelpBackgroundImage As Image
        Get
            Return m_helpPane.BackgroundImage
        End Get
        Set(ByVal value As Image)
            ' The compare is by reference, so assigning the same image again skips the repaint.
            If (m_helpPane.BackgroundImage IsNot value) Then
                m_helpPane.BackgroundImage = value
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Theming is first applied once the handle exists. It is applied again whenever system colors
    ''' or the global renderer change.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        AddHandler Me.SystemColorsChanged, AddressOf Grid_SystemColorsChanged
        AddHandler ToolStripManager.RendererChanged, AddressOf ToolStripManager_RendererChanged
        setRendererAndColor()
    End Sub

    Protected Overrides Sub OnHandleDestroyed(ByVal e As System.EventArgs)
        RemoveHandler Me.SystemColorsChanged, AddressOf Grid_SystemColorsChanged
        RemoveHandler ToolStripManager.RendererChanged, AddressOf ToolStripManager_RendererChanged
        MyBase.OnHandleDestroyed(e)
    End Sub

    Public Sub Grid_SystemColorsChanged(ByVal sender As Object, ByVal ea As System.EventArgs)
        setRendererAndColor()
    End Sub

    Public Sub ToolStripManager_RendererChanged(ByVal sender As Object, ByVal ea As System.EventArgs)
        setRendererAndColor()
    End Sub

    Private Sub setRendererAndColor()
        Me.ToolStripRenderer = ToolStripManager.Renderer
        Select Case ToolStripManager.RenderMode
            ' System mode gives a plain border line, the default help color and no gradient image.
            Case ToolStripManagerRenderMode.System
                Me.LineColor = SystemColors.InactiveBorder
                Me.HelpBackColor = Color.Empty
                Me.HelpBackgroundImage = Nothing
            Case Else
                Dim renderer As ToolStripProfessionalRenderer = TryCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer)
                If (renderer IsNot Nothing) Then
                    ' The gradient bitmap matches the pane size, so it is rebuilt on every resize
                    ' of the help pane.
                    RemoveHandler m_helpPane.Resize, AddressOf HelpPane_Resize
                    AddHandler m_helpPane.Resize, AddressOf HelpPane_Resize
                    ' Growing and then restoring the height raises Resize right away, so HelpPane_Resize
                    ' paints the gradient at the current size without a lasting layout change.
                    m_helpPane.Height += 1 : m_helpPane.Height -= 1
                End If
        End Select
    End Sub

    Public Sub HelpPane_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Dim renderer As ToolStripProfessionalRenderer = TryCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer)
        Dim beg As Color = renderer.ColorTable.ToolStripGradientBegin
        Dim [end] As Color = renderer.ColorTable.ToolStripGradientEnd
        ' A Bitmap cannot be created with a zero dimension, for example while the pane is
        ' collapsed.
        If m_helpPane.Width = 0 OrElse m_helpPane.Height = 0 Then Return
        Dim bmp As Bitmap = New Bitmap(m_helpPane.Width, m_helpPane.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            ' Vertical gradient from the toolbar's begin color at the top to its end color at the
            ' bottom.
            Using b As New LinearGradientBrush(m_helpPane.ClientRectangle, beg, [end], LinearGradientMode.Vertical)
                g.FillRectangle(b, m_helpPane.ClientRectangle)
            End Using
        End Using
        ' Grid lines take the toolbar's middle gradient color.
        Me.LineColor = renderer.ColorTable.ToolStripGradientMiddle
        Me.HelpBackColor = beg
        Me.HelpBackgroundImage = bmp
        Dim oldBmp As Bitmap = m_helpBmp
        m_helpBmp = bmp
        If oldBmp IsNot Nothing Then oldBmp.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Clears the current error state.
    ''' </summary>
    Public Sub ClearValidationError()
		' This is the only way to return to the no-error state.
		m_ValidationErrorMessage = ""
		m_HasValidationError = False
	End Sub

End Class
