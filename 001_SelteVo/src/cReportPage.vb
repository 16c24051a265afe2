Option Compare Text
Imports System.Drawing

''' <summary>
''' A printed page in inches (origin at the lower left of the paper): header texts inside the
''' top margin, and views, tables and other objects in the client area.
''' </summary>
Public Class cReportPage
    Inherits cGraphicModel

    Private myWidth As Double = 8.5
    Private myHeight As Double = 11
    Private myMargins As New sMargins2D(0.5, 0.5, 0.5, 0.5, True)
    Private myStyle As StdReportPageStyles = StdReportPageStyles.SingleView
    Private myHeader As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private myGrViews As New cGrViews2D
    Private myTables As New cGrEntTables

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal inWidth As Double, ByVal inHeight As Double, ByVal inMargins As sMargins2D, ByVal inStyle As StdReportPageStyles)
        MyBase.New()
        myWidth = inWidth
        myHeight = inHeight
        myMargins = inMargins
        myStyle = inStyle
    End Sub

    Public Property GrViews As cGrViews2D
        Get
            Return myGrViews
        End Get
        Set(value As cGrViews2D)
            myGrViews = value
        End Set
    End Property
    Public ReadOnly Property Tables As cGrEntTables
        Get
            Return myTables
        End Get
    End Property
    ''' <summary>
    ''' Header entries by name ("Title", "PageNo", ...); an unknown name reads "".
    ''' </summary>
    Public Property HeaderText(ByVal inKey As String) As String
        Get
            Dim V As String = ""
            If myHeader.TryGetValue(inKey, V) Then Return V
            Return ""
        End Get
        Set(value As String)
            myHeader(inKey) = value
        End Set
    End Property
    Private Function HeaderHeight() As Double
        Return 0.3
    End Function
    ''' <summary>
    ''' The paper less its margins and the header band under the top margin.
    ''' </summary>
    Public ReadOnly Property ClientArea As sRectangle2D
        Get
            Return New sRectangle2D(myMargins.Left, myMargins.Bottom, myWidth - myMargins.Left - myMargins.Right,
                                    myHeight - myMargins.Top - myMargins.Bottom - HeaderHeight())
        End Get
    End Property
    ''' <summary>
    ''' Moves every object together so their joint bounds sit in the middle of the client area.
    ''' </summary>
    Public Sub CenterObjects()
        Dim L As cGraphicObjects = GetDisplayObjects()
        Dim B As New sBounds2D(0)
        For I As Integer = 0 To L.Count - 1
            Dim E As sBounds2D = L(I).GetBounds
            If E.IsValid Then B.Update(E)
        Next
        If Not B.IsValid Then Exit Sub
        Dim C As sRectangle2D = ClientArea
        For I As Integer = 0 To L.Count - 1
            L(I).Move(C.GetMidX - B.MidX, C.GetMidY - B.MidY)
        Next
    End Sub

    Public Overrides Function GetDisplayObjects() As cGraphicObjects
        Dim L As New cGraphicObjects
        Dim G As cGraphicObjects = GrObjects
        For I As Integer = 0 To G.Count - 1
            L.Add(G(I))
        Next
        For I As Integer = 0 To myGrViews.Count - 1
            L.Add(myGrViews(I))
        Next
        For I As Integer = 0 To myTables.Count - 1
            L.Add(myTables(I))
        Next
        Return L
    End Function
    Public Overrides Function GetBounds() As sBounds2D
        Return New sBounds2D(0, 0, myWidth, myHeight)
    End Function
    ''' <summary>
    ''' Paper edge, the title (left) and page number (right) in the header band, a rule under
    ''' it, then the objects.
    ''' </summary>
    Public Overrides Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        inViewer.DrawRectangle(inPaper, New sDrawProperties(Color.Gray, 1.0), 0, 0, myWidth, myHeight)
        Dim Y As Double = myHeight - myMargins.Top - HeaderHeight()
        inViewer.DrawLine(inPaper, New sDrawProperties(Color.Black, 1.0), myMargins.Left, Y, myWidth - myMargins.Right, Y)
        Dim FH As Single = inViewer.ProjectedToDeviceH(HeaderHeight() * 0.5)
        If FH >= 2 Then
            Using F As New Font("Arial", FH, FontStyle.Regular, GraphicsUnit.World), B As New SolidBrush(Color.Black)
                Dim Ty As Single = inViewer.ProjectedToDeviceY(myHeight - myMargins.Top)
                inPaper.DrawString(HeaderText("Title"), F, B, inViewer.ProjectedToDeviceX(myMargins.Left), Ty)
                Dim P As String = HeaderText("PageNo")
                If P <> "" Then
                    P = "Page " & P
                    Dim S As SizeF = inPaper.MeasureString(P, F)
                    inPaper.DrawString(P, F, B, inViewer.ProjectedToDeviceX(myWidth - myMargins.Right) - S.Width, Ty)
                End If
            End Using
        End If
        Return MyBase.Draw2D(inPaper, inViewer)
    End Function
End Class
