' A Component that holds a display text and an image index for cGraphicListBox. The constructors
' chain down to the (text, index) form, so a bare item gets an empty text and index -1 (no image).
' ToString returns the text, which is what the list box's fallback path draws.
Imports System.ComponentModel

Public Class cGraphicListBoxItem
    Inherits Component

    Private components As System.ComponentModel.IContainer

    Private m_Text As String

    Private m_ImageIndex As Integer

    Public Sub New(container As System.ComponentModel.IContainer)
        MyClass.New()

        '
        'Required for Windows.Forms Class Composition Designer support
        '
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New(text As String)
        ' -1 tells cGraphicListBox to draw only text, at the item's left edge.
        Me.New(text, -1)
        InitializeComponent()
    End Sub

    Public Sub New()
        Me.New("")
        InitializeComponent()
    End Sub

    Public Sub New(text As String, index As Integer)
        InitializeComponent()
        m_Text = text
        m_ImageIndex = index
    End Sub

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property

    Public Property ImageIndex() As Integer
        Get
            Return m_ImageIndex
        End Get
        Set(value As Integer)
            m_ImageIndex = value
        End Set
    End Property


    ''' <summary>
    ''' Lets a plain ListBox, or the Catch branch in cGraphicListBox, show the item by its text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_Text
    End Function
End Class
