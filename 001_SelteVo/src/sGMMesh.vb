Option Compare Text

''' <summary>
''' The 3D model of a detailed object for the 3D view: its rebar cage (bars as 3D polylines),
''' other polylines and its concrete surfaces.
''' </summary>
Public Structure sGMMesh
    Public Rebars As sRebarPlines3D
    Public Plines As sGMPlines
    Public Quads As sGMAreas

    Public Sub Initialize()
        Rebars = New sRebarPlines3D(0)
        Plines = New sGMPlines(0)
        Quads = New sGMAreas(0)
    End Sub

    Public Sub AddRebars(ByVal inItems() As sRebarPline3D)
        If inItems Is Nothing Then Exit Sub
        Dim N As Integer = Rebars.Count
        ReDim Preserve Rebars.Items(N + inItems.GetUpperBound(0))
        For I As Integer = 1 To inItems.GetUpperBound(0)
            Rebars.Items(N + I) = inItems(I)
        Next
    End Sub

    Public Sub AddPLines(ByVal inPlines() As sGMPline)
        Plines.AddPlines(inPlines)
    End Sub

    Public Sub AddQuads(ByVal inAreas() As sGMArea)
        Quads.AddAreas(inAreas)
    End Sub

    Public Function Duplicate() As sGMMesh
        Dim R As New sGMMesh
        R.Initialize()
        If Rebars.Items IsNot Nothing Then R.AddRebars(Rebars.Items)
        If Plines.Plines IsNot Nothing Then R.AddPLines(Plines.Plines)
        If Quads.Areas IsNot Nothing Then R.Quads = Quads.Duplicate
        Return R
    End Function

    ''' <summary>
    ''' Hands the cage, polylines and surfaces to the 3D viewer.
    ''' </summary>
    Public Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        If inViewer Is Nothing Then Return FunctionResponse.NotOK
        inViewer.AddRebars(Rebars)
        inViewer.AddPlines(Plines)
        inViewer.AddAreas(Quads)
        Return FunctionResponse.OK
    End Function
End Structure
