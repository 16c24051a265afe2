Option Compare Text

''' <summary>
''' A dimension line (sDimLine2D) as an editable graphic entity.
''' </summary>
Public Class cGrEntDimLine
    Inherits cGraphicEntity
    Public Sub New()
        MyBase.New(New sDimLine2D(""))
    End Sub
    Public Sub New(ByVal inDimLine As sDimLine2D)
        MyBase.New(inDimLine)
    End Sub
    ''' <summary>
    ''' Two-point dimension: the line sits on the measured points.
    ''' </summary>
    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inText As String)
        MyBase.New(New sDimLine2D(inText, inPt1.X, inPt1.Y, inPt2.X, inPt2.Y))
    End Sub
    ''' <summary>
    ''' Three-point dimension: inPt3 sets the offset of the dimension line.
    ''' </summary>
    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inText As String)
        MyBase.New(New sDimLine2D(inText, inPt1, inPt2, inPt3))
    End Sub
    Public Property DimLine As sDimLine2D
        Get
            Return CType(myEnt, sDimLine2D)
        End Get
        Set(value As sDimLine2D)
            myEnt = value
        End Set
    End Property
    ''' <summary>
    ''' The measured line Pt1-Pt2. Setting it keeps Pt3's offset from Pt1.
    ''' </summary>
    Public Property Line As sLine2D
        Get
            Dim D As sDimLine2D = DimLine
            Return New sLine2D(D.Pt1, D.Pt2)
        End Get
        Set(value As sLine2D)
            Dim D As sDimLine2D = DimLine
            Dim Dx As Double = value.Pt1.X - D.Pt1.X, Dy As Double = value.Pt1.Y - D.Pt1.Y
            D.Pt3 = New sPoint2D(D.Pt3.X + Dx, D.Pt3.Y + Dy)
            D.Pt1 = New sPoint2D(value.Pt1.X, value.Pt1.Y)
            D.Pt2 = New sPoint2D(value.Pt2.X, value.Pt2.Y)
            myEnt = D
        End Set
    End Property
    Public Overrides Function GetSnapLines() As sLines2D
        Dim R As sLines2D = Nothing
        R.Add(Line)
        Return R
    End Function
End Class
