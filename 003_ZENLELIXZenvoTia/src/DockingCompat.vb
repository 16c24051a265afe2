''' <summary>
''' The library's docking window: DockPanelSuite's DockContent with the members the library's
''' forms use from the docking library they were written for (Show2, TitlebarPop, and a
''' DockHandler with the window's position and size).
''' </summary>
Public Class DockContent
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private m_DockHandler As DockContentHandler

    ''' <summary>The title-bar tool tip currently shown for this window.</summary>
    Public Property TitlebarPop As TitlebarToolTip

    Public Shadows ReadOnly Property DockHandler As DockContentHandler
        Get
            If m_DockHandler Is Nothing Then m_DockHandler = New DockContentHandler(MyBase.DockHandler)
            Return m_DockHandler
        End Get
    End Property

    ''' <summary>Docks this window beside previousPane, taking proportion of its space.</summary>
    Public Sub Show2(ByVal previousPane As DockPane, ByVal alignment As DockAlignment, ByVal proportion As Double)
        MyBase.Show(previousPane, alignment, proportion)
    End Sub
End Class

''' <summary>
''' DockPanelSuite's handler of a DockContent, with the window's Left, Top, Width and Height.
''' </summary>
Public Class DockContentHandler
    Private ReadOnly m_Handler As WeifenLuo.WinFormsUI.Docking.DockContentHandler

    Public Sub New(ByVal handler As WeifenLuo.WinFormsUI.Docking.DockContentHandler)
        m_Handler = handler
    End Sub

    Public ReadOnly Property Form As Form
        Get
            Return m_Handler.Form
        End Get
    End Property

    Public ReadOnly Property FloatPane As DockPane
        Get
            Return m_Handler.FloatPane
        End Get
    End Property

    Public Sub Activate()
        m_Handler.Activate()
    End Sub

    Public Sub Hide()
        m_Handler.Hide()
    End Sub

    Public Property Left As Integer
        Get
            Return m_Handler.Form.Left
        End Get
        Set(ByVal value As Integer)
            m_Handler.Form.Left = value
        End Set
    End Property

    Public Property Top As Integer
        Get
            Return m_Handler.Form.Top
        End Get
        Set(ByVal value As Integer)
            m_Handler.Form.Top = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return m_Handler.Form.Width
        End Get
        Set(ByVal value As Integer)
            m_Handler.Form.Width = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return m_Handler.Form.Height
        End Get
        Set(ByVal value As Integer)
            m_Handler.Form.Height = value
        End Set
    End Property
End Class

''' <summary>
''' DockPanelSuite's DockPanel with the default position of new float windows.
''' </summary>
Public Class DockPanel
    Inherits WeifenLuo.WinFormsUI.Docking.DockPanel

    Public Property DefaultFloatWindowLeft As Integer
    Public Property DefaultFloatWindowTop As Integer
End Class
