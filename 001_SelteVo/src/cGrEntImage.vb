Option Compare Text
Imports System.Drawing

''' <summary>
''' An image file shown stretched over a rectangle (drawing units).
''' </summary>
Public Class cGrEntImage
    Inherits cGraphicEntity
    ''' <summary>
    ''' An empty name makes Draw2D return False before any file is opened.
    ''' </summary>
    Private myFile As String = ""
    ''' <summary>
    ''' Starts as a 1 by 1 rectangle at the origin, so GetBounds and Move have a rectangle to work
    ''' on before Rectangle is set.
    ''' </summary>
    Private myRect As New sRectangle2D(0, 0, 1, 1)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Property FileName As String
        Get
            Return myFile
        End Get
        Set(value As String)
            myFile = value
        End Set
    End Property
    Public Property Rectangle As sRectangle2D
        Get
            Return myRect
        End Get
        Set(value As sRectangle2D)
            myRect = value
        End Set
    End Property
    ''' <summary>
    ''' A missing or unreadable file draws nothing.
    ''' </summary>
    Public Overrides Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        If Not Alive Or myFile = "" Then Return False
        Try
            ' The file is loaded on every draw and the Using disposes the image afterwards, so
            ' Image.FromFile does not keep the file locked between draws.
            Using Img As Image = Image.FromFile(myFile)
                ' DrawImage with a target rectangle stretches the picture to fill it, so the
                ' image's own aspect ratio is not kept.
                inPaper.DrawImage(Img, inViewer.DeviceRectFromRect2D(myRect))
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Overrides Function GetBounds() As sBounds2D
        Return New sBounds2D(myRect)
    End Function
    Public Overrides Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        ' Only the rectangle's position changes; its size stays.
        myRect.Move(inDx, inDy)
    End Sub
End Class
