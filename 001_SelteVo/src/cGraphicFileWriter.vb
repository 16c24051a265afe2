Option Compare Text
Imports System.Globalization
Imports System.IO

''' <summary>
''' Writes 2D entities to a plain vector text file, one entity per line: a keyword, then its
''' coordinates (drawing units) and style as tab-separated fields, text last. The first line is
''' "SelteVoGRF 1". cGraphicFileReader reads it back. Style fields are line colour (ARGB),
''' line width, dash style, fill colour (ARGB), filled, outlined.
''' </summary>
Public Class cGraphicFileWriter
    Private myFile As StreamWriter
    Private myCount As Integer

    Public Const Header As String = "SelteVoGRF 1"

    Public Sub New(ByVal inFileName As String)
        myFile = New StreamWriter(inFileName, False, Text.Encoding.UTF8)
        myFile.WriteLine(Header)
    End Sub
    ''' <summary>
    ''' Number of entities written so far.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return myCount
        End Get
    End Property
    Public Sub Close()
        If myFile IsNot Nothing Then myFile.Close()
        myFile = Nothing
    End Sub

    Friend Shared Function N(ByVal inVal As Double) As String
        Return inVal.ToString("R", CultureInfo.InvariantCulture)
    End Function
    Friend Shared Function Esc(ByVal inText As String) As String
        If inText Is Nothing Then Return ""
        Return inText.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "").Replace(vbLf, "\n")
    End Function
    Private Shared Function Style(ByVal inP As sDrawProperties) As String
        Return String.Join(vbTab, {inP.LineColor.ToArgb.ToString, N(inP.LineWidth), CInt(inP.LineStyle).ToString,
                                   inP.FillColor1.ToArgb.ToString, inP.Filled.ToString, inP.Outlined.ToString})
    End Function
    Private Sub Put(ByVal inKey As String, ByVal ParamArray inFields() As String)
        myFile.WriteLine(inKey & vbTab & String.Join(vbTab, inFields))
        myCount += 1
    End Sub

    Public Function WriteLine2D(ByVal inLine As sLine2D) As FunctionResponse
        Put("LINE", N(inLine.Pt1.X), N(inLine.Pt1.Y), N(inLine.Pt2.X), N(inLine.Pt2.Y), Style(inLine.DrawProps))
        Return FunctionResponse.OK
    End Function
    Public Function WritePoint2D(ByVal inPt As sPoint2D) As FunctionResponse
        Put("POINT", N(inPt.X), N(inPt.Y), N(inPt.Dia), Style(inPt.DrawProps))
        Return FunctionResponse.OK
    End Function
    Public Function WriteCircle2D(ByVal inCentre As sPoint2D, ByVal inRadius As Double, ByVal inProps As sDrawProperties) As FunctionResponse
        Put("CIRCLE", N(inCentre.X), N(inCentre.Y), N(inRadius), Style(inProps))
        Return FunctionResponse.OK
    End Function
    Public Function WriteRectangle(ByVal inProps As sDrawProperties, ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As FunctionResponse
        Put("RECT", N(inX1), N(inY1), N(inX2), N(inY2), Style(inProps))
        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Vertices in order; the polygon closes back to its first point.
    ''' </summary>
    Public Function WritePolygon2D(ByVal inPg As sPolygon2D) As FunctionResponse
        Dim Pts As Object = inPg.Points
        Dim Arr() As sPoint2D
        If TypeOf Pts Is sPoints2D Then Arr = CType(Pts, sPoints2D).Points Else Arr = CType(Pts, sPoint2D())
        Dim F As New List(Of String)
        If Arr IsNot Nothing Then
            ' Points are held from index 1.
            For I As Integer = 1 To Arr.GetUpperBound(0)
                F.Add(N(Arr(I).X)) : F.Add(N(Arr(I).Y))
            Next
        End If
        Put("POLYGON", Style(inPg.DrawProps), (F.Count \ 2).ToString, String.Join(vbTab, F))
        Return FunctionResponse.OK
    End Function
    Public Function WriteArrowHead(ByVal inArrow As sArrowHead, ByVal inPt As sPoint2D, ByVal isLeftSide As Boolean, ByVal inAngle As Double, ByVal inProps As sDrawProperties) As FunctionResponse
        If inArrow.HeadType = ArrowHeadTypes.None Then Return FunctionResponse.OK
        Put("ARROW", N(inPt.X), N(inPt.Y), N(inAngle), isLeftSide.ToString, inArrow.HeadType.ToString, N(inArrow.ScaleX), N(inArrow.ScaleY), inArrow.Filled.ToString, Style(inProps))
        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Leader inPt1-inPt2-inPt3 with the arrow on inPt3.
    ''' </summary>
    Public Function WriteArrowPointer(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inArrow As sArrowHead, ByVal inProps As sDrawProperties) As FunctionResponse
        Put("POINTER", N(inPt1.X), N(inPt1.Y), N(inPt2.X), N(inPt2.Y), N(inPt3.X), N(inPt3.Y), inArrow.HeadType.ToString, N(inArrow.ScaleX), N(inArrow.ScaleY), inArrow.Filled.ToString, Style(inProps))
        Return FunctionResponse.OK
    End Function
    Public Function WriteDimLine2D(ByVal inDim As sDimLine2D) As FunctionResponse
        Put("DIMLINE", N(inDim.Pt1.X), N(inDim.Pt1.Y), N(inDim.Pt2.X), N(inDim.Pt2.Y), N(inDim.Pt3.X), N(inDim.Pt3.Y), Style(inDim.DrawProps), N(inDim.TextProps.Size), Esc(inDim.Caption))
        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Reference point, angle, size, alignments, bold, italic, colour, font, then the fitting
    ''' rectangle (used when FitInRect) and the text.
    ''' </summary>
    Public Function WriteTextBox2D(ByVal inBox As sTextBox) As FunctionResponse
        If inBox.Text = "" Then Return FunctionResponse.OK
        With inBox.TextProps
            Put("TEXT", N(inBox.RefPoint.X), N(inBox.RefPoint.Y), N(inBox.Angle), N(.Size), CInt(.HAlign).ToString, CInt(.VAlign).ToString,
                .Bold.ToString, .Italic.ToString, .Color.ToArgb.ToString, If(.FontName, ""), inBox.FitInRect.ToString,
                N(inBox.Rectangle.X1), N(inBox.Rectangle.Y1), N(inBox.Rectangle.Width), N(inBox.Rectangle.Height), Esc(inBox.Text))
        End With
        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Factor by which the text's size must be multiplied to fit inside the rectangle, from the
    ''' estimated text extent (a character 0.6 of the text height wide, one line per line break).
    ''' </summary>
    Public Function ComputeTextScaleToFitRectangle(ByVal inText As String, ByVal inProps As sTextProperties, ByVal inRect As sRectangle2D) As Double
        If inText = "" Then Return 1
        Dim Lines() As String = inText.Replace(vbCr, "").Split(ChrW(10))
        Dim Longest As String = Lines.OrderByDescending(Function(s) s.Length).First
        Dim W As Double = inProps.GetTextWidth(Longest) * 0.6
        Dim H As Double = inProps.GetTextHeight() * Lines.Length
        If W <= 0 Or H <= 0 Then Return 1
        Return Math.Min(inRect.Width / W, inRect.Height / H)
    End Function
End Class
