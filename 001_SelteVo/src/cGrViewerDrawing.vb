''' <summary>
''' Thin subclasses of the graphics framework that only call their base constructors: two GDI
''' viewers, whose second constructor also binds a PictureBox as the surface, and a graphic model
''' that adds nothing to its base.
''' </summary>
Public Class cGrViewerDrawing
    Inherits cGraphicViewerGDI
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal inPic As System.Windows.Forms.PictureBox)
        MyBase.new()
        Me.PicBox = inPic
    End Sub
End Class

Public Class cGrViewerPage
    Inherits cGraphicViewerGDI
    Dim myPages As cReportPages
    Dim myPage As cReportPage
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal inPic As System.Windows.Forms.PictureBox)
        MyBase.New()
        Me.PicBox = inPic
    End Sub
End Class
Public Class cGrViewModel
    Inherits cGraphicModel
    Public Sub New()
        MyBase.New()
    End Sub
End Class
