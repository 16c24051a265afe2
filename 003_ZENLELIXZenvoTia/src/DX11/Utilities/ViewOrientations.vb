Namespace DX11.Utilities
    ''' <summary>
    ''' Values of DX11.System.System.OrthoView; 0 with Perspective on gives the perspective view.
    ''' </summary>
    Public Enum ViewOrientations
        Perspective = 0
    End Enum
End Namespace
