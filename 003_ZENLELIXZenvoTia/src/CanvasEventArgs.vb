' Carries what an event handler needs to draw onto a control: the DockContent it belongs to, the
' Graphics to paint with, the target rectangle, the control being drawn and an arbitrary related
' object. The constructor sets all five, and every one stays writable afterwards through its
' property, so a handler can replace any of them before the arguments are passed on.
Imports System.Drawing

Public Class CanvasEventArgs
    Inherits System.EventArgs
#Region "members"
    Private _relatedObject As Object
    Private _owner As DockContent
    Private _Graphics As Graphics
    Private _bounds As Rectangle
    Private _canvas As Control
#End Region
#Region "constructor/destructor"
    ''' <summary>
    ''' No argument is checked, so Nothing for any reference argument is stored as it is. Bounds is
    ''' a Rectangle structure, so the stored value is a copy of the caller's rectangle.
    ''' </summary>
    Public Sub New(ByVal owner__1 As DockContent, ByVal g As Graphics, ByVal bounds__2 As Rectangle, ByVal canvas__3 As Control, ByVal relatedObject__4 As Object)
        Me.Owner = owner__1
        Me.Graphics = g
        Me.Bounds = bounds__2
        Me.Canvas = canvas__3
        Me.RelatedObject = relatedObject__4
    End Sub
#End Region
#Region "properties"
    Public Property RelatedObject() As Object
        Get
            Return _relatedObject
        End Get
        Set(ByVal value As Object)
            _relatedObject = value
        End Set
    End Property

    Public Property Owner() As DockContent
        Get
            Return _owner
        End Get
        Set(ByVal value As DockContent)
            _owner = value
        End Set
    End Property

    Public Property Graphics() As Graphics
        Get
            Return _Graphics
        End Get
        Set(ByVal value As Graphics)
            _Graphics = value
        End Set
    End Property

    Public Property Bounds() As Rectangle
        Get
            Return _bounds
        End Get
        Set(ByVal value As Rectangle)
            _bounds = value
        End Set
    End Property

    Public Property Canvas() As Control
        Get
            Return _canvas
        End Get
        Set(ByVal value As Control)
            _canvas = value
        End Set
    End Property

#End Region
End Class
