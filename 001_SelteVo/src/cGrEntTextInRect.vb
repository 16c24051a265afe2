Option Compare Text

''' <summary>
''' A text box (sTextBox) placed at a point of a rectangle, as an editable graphic entity.
''' </summary>
Public Class cGrEntTextInRect
    Inherits cGraphicEntity
    Public Sub New()
        MyBase.New(New sTextBox(""))
    End Sub
    Public Sub New(ByVal inBox As sTextBox)
        MyBase.New(inBox)
    End Sub
    ''' <summary>
    ''' Text anchored at (inX, inY), the lower-left corner of the inW by inH rectangle, reading
    ''' from that corner.
    ''' </summary>
    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inW As Double, ByVal inH As Double, ByVal inText As String)
        MyBase.New()
        Dim T As New sTextBox(inText, New sPoint2D(inX, inY), 0)
        T.Rectangle = New sRectangle2D(inX, inY, inW, inH)
        T.TextProps = New sTextProperties(Color.Black, "Arial", 8, 0, VerAlignTypes.Bot, HorAlignTypes.Left)
        T.DrawProps = New sDrawProperties(Color.Black, 1.0)
        myEnt = T
    End Sub
    Public Property TextBox As sTextBox
        Get
            Return CType(myEnt, sTextBox)
        End Get
        Set(value As sTextBox)
            myEnt = value
        End Set
    End Property
    Public Property Text As String
        Get
            Return TextBox.Text
        End Get
        Set(value As String)
            Dim T As sTextBox = TextBox
            T.Text = value
            myEnt = T
        End Set
    End Property
    ''' <summary>
    ''' Text angle in degrees, counter-clockwise.
    ''' </summary>
    Public Property Angle As Double
        Get
            Return TextBox.Angle
        End Get
        Set(value As Double)
            Dim T As sTextBox = TextBox
            T.Angle = value
            myEnt = T
        End Set
    End Property
    ''' <summary>
    ''' The reference point and the text's box placed from it as Draw2D places it (GDI's y points
    ''' down, so the start point's y offset is turned over); the box has the size it was last drawn
    ''' at, or the estimated text extent before a first draw. Placed from RefPoint, it follows Move
    ''' and Scale.
    ''' </summary>
    Public Overrides Function GetBounds() As sBounds2D
        Dim T As sTextBox = TextBox
        Dim B As New sBounds2D(0)
        B.Update(New sBounds2D(T.RefPoint.X, T.RefPoint.Y, T.RefPoint.X, T.RefPoint.Y))
        If T.Text = "" Then Return B
        Dim W As Double = T.DrawnRect.Width, H As Double = T.DrawnRect.Height
        If W = 0 Then W = T.TextProps.GetTextWidth(T.Text) * 0.6 : H = T.TextProps.GetTextHeight()
        Dim P As PointF = T.TextProps.GetTextStartPoint(New PointF(0, 0), New SizeF(W, H))
        With New sPolygon2D(New sRectangle2D(P.X, -P.Y - H, W, H))
            .Rotate(-T.Angle)
            .Move(T.RefPoint.X, T.RefPoint.Y)
            .UpdateBounds(B)
        End With
        Return B
    End Function
    Public Overrides Function GetSnapPoints() As sPoints2D
        Dim R As New sPoints2D(0)
        R.Add(TextBox.RefPoint)
        Return R
    End Function
End Class
