' An owner-drawn ListBox that paints each item as an optional picture from its ImageList followed
' by the item's text. Items are expected to be cGraphicListBoxItem; their ImageIndex picks the
' picture, and -1 means text only. Any item of another type, or a draw request with no index,
' drops into the Catch, which draws plain text instead.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Public Class cGraphicListBox
    Inherits ListBox

    Private m_ImageList As ImageList
    Public Property ImageList() As ImageList
        Get
            Return m_ImageList
        End Get
        Set(value As ImageList)
            m_ImageList = value
        End Set
    End Property

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Designer constructor; it chains to the parameterless constructor so owner drawing is still
    ''' switched on.
    ''' </summary>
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
    Public Sub New()
        InitializeComponent()
        ' OwnerDrawFixed makes the list call OnDrawItem for every item at one fixed item height.
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        e.DrawFocusRectangle()
        Dim rect As Rectangle = e.Bounds
        ' This read is outside the Try, so an unset ImageList gives an empty image size here.
        Dim s As Size = If(m_ImageList Is Nothing, Size.Empty, m_ImageList.ImageSize)
        Dim textBrush As New SolidBrush(e.ForeColor)
        Try
            ' A non-cGraphicListBoxItem entry makes this cast throw, and an index of -1 makes
            ' Items(-1) throw; both cases reach the Catch.
            Dim tempItem As cGraphicListBoxItem = CType(Me.Items(e.Index), cGraphicListBoxItem)
            Dim iIndex As Integer = tempItem.ImageIndex
            If iIndex <> -1 Then
                ImageList.Draw(e.Graphics, rect.Left, rect.Top, iIndex)
                ' The text is pushed right by the image width. For example, with ImageSize 16x16
                ' and rect.Left 0, the text starts at x=16.
                e.Graphics.DrawString(tempItem.Text, e.Font, textBrush, rect.Left + s.Width, rect.Top)
            Else
                e.Graphics.DrawString(tempItem.Text, e.Font, textBrush, rect.Left, rect.Top)
            End If
        Catch exc As Exception
            If e.Index <> -1 Then
                e.Graphics.DrawString(Me.Items(e.Index).ToString(), e.Font, textBrush, rect.Left, rect.Top)
            Else
                e.Graphics.DrawString(MyBase.Text, e.Font, textBrush, rect.Left, rect.Top)
            End If
        Finally
            textBrush.Dispose()
        End Try

        ' Raises DrawItem for any outside handlers after the custom drawing.
        MyBase.OnDrawItem(e)
    End Sub
End Class
