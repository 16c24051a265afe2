Option Compare Text

''' <summary>
''' A two-dot callout (sCallOut2D of type TwoDotCall): a dimension line between Points(3) and
''' Points(4) for the measured points Points(1) and Points(2).
''' </summary>
Public Class cGrEntCOTwoDotCall
    Inherits cGraphicEntity
    Private myAutoDim As Boolean

    Public Sub New()
        MyBase.New(New sCallOut2D(""))
    End Sub
    ''' <summary>
    ''' inPointsGlobal marks the callout's points as drawing (not local) coordinates.
    ''' </summary>
    Public Sub New(ByVal inCall As sCallOut2D, ByVal inPointsGlobal As Boolean)
        MyBase.New()
        inCall.COType = CallOutTypes.TwoDotCall
        inCall.PointsGlobal = inPointsGlobal
        myEnt = inCall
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
    ''' When set, the text is the measured distance times ScaleFactor in length units.
    ''' </summary>
    Public Property AutoDimension As Boolean
        Get
            Return myAutoDim
        End Get
        Set(value As Boolean)
            myAutoDim = value
        End Set
    End Property
    ''' <summary>
    ''' The two points drawn are the measured points; the dimension line starts on them.
    ''' </summary>
    Public Overrides Sub SetDrawPath(ByVal inPath As sPath2D)
        If inPath.Count < 1 Then Exit Sub
        Dim C As sCallOut2D = CallOut
        Dim P1 As sPoint2D = inPath(1), P2 As sPoint2D = inPath(inPath.Count)
        C.Points = New sPoints2D(4)
        C.Points(1) = New sPoint2D(P1.X, P1.Y)
        C.Points(2) = New sPoint2D(P2.X, P2.Y)
        C.Points(3) = New sPoint2D(P1.X, P1.Y)
        C.Points(4) = New sPoint2D(P2.X, P2.Y)
        If myAutoDim Then
            Dim D As Double = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2) * myScaleFactor
            C.TextPt.Text = cApp.WorkUnits.ConvertUnitAndFormatNumber(D, DataTypes.Length)
        End If
        myEnt = C
    End Sub
    Public Overrides Function GetBounds() As sBounds2D
        Dim C As sCallOut2D = CallOut
        Dim B As New sBounds2D(0)
        For I As Integer = 1 To C.Points.Count
            B.Update(New sBounds2D(C.Points(I).X, C.Points(I).Y, C.Points(I).X, C.Points(I).Y))
        Next
        Return B
    End Function
End Class
