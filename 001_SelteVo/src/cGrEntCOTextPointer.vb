Option Compare Text

''' <summary>
''' A text pointer callout (sCallOut2D): text at Points(1), leader through Points(2) to the
''' arrow on Points(3).
''' </summary>
Public Class cGrEntCOTextPointer
    Inherits cGraphicEntity
    Public Sub New()
        MyBase.New(New sCallOut2D(""))
    End Sub
    Public Sub New(ByVal inCall As sCallOut2D)
        MyBase.New(inCall)
    End Sub
    Public Property CallOut As sCallOut2D
        Get
            Return CType(myEnt, sCallOut2D)
        End Get
        Set(value As sCallOut2D)
            myEnt = value
        End Set
    End Property
    ''' <summary>
    ''' First point drawn is the point pointed at, the last one the text position; the leader
    ''' bends under the text.
    ''' </summary>
    Public Overrides Sub SetDrawPath(ByVal inPath As sPath2D)
        If inPath.Count < 1 Then Exit Sub
        Dim C As sCallOut2D = CallOut
        Dim M As sPoint2D = inPath(1), T As sPoint2D = inPath(inPath.Count)
        C.PointsGlobal = True
        C.MarkPt = New sPoint2D(M.X, M.Y)
        C.Points = New sPoints2D(3)
        C.Points(1) = New sPoint2D(T.X, T.Y)
        C.Points(2) = New sPoint2D(M.X, T.Y)
        C.Points(3) = New sPoint2D(M.X, M.Y)
        myEnt = C
    End Sub
    Public Overrides Function GetBounds() As sBounds2D
        Dim C As sCallOut2D = CallOut
        Dim B As New sBounds2D(0)
        For I As Integer = 1 To C.Points.Count
            B.Update(New sBounds2D(C.Points(I).X, C.Points(I).Y, C.Points(I).X, C.Points(I).Y))
        Next
        If C.Points.Count > 0 And C.TextPt.Text <> "" Then B.Update(C.TextProperties.GetTextBounds(C.Points(1), C.TextPt.Text, C.TextPt.Angle))
        Return B
    End Function
End Class
