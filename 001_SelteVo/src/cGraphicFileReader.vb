Option Compare Text
Imports System.Globalization
Imports System.IO

''' <summary>
''' Reads a file written by cGraphicFileWriter back into entities: lines, points, circles (as
''' points whose Dia is the diameter), rectangles, polygons, dimension lines and text boxes.
''' Arrow heads and pointers are kept as their raw fields in Records, like every line.
''' </summary>
Public Class cGraphicFileReader
    ''' <summary>
    ''' Every non-empty line after the header is kept here as its tab-split fields, including ARROW
    ''' and POINTER, which have no typed list.
    ''' </summary>
    Public ReadOnly Records As New List(Of String())
    Public ReadOnly Lines As New List(Of sLine2D)
    Public ReadOnly Points As New List(Of sPoint2D)
    Public ReadOnly Circles As New List(Of sPoint2D)
    Public ReadOnly Rectangles As New List(Of sRectangle2D)
    Public ReadOnly Polygons As New List(Of sPoint2D())
    Public ReadOnly DimLines As New List(Of sDimLine2D)
    Public ReadOnly TextBoxes As New List(Of sTextBox)

    ''' <summary>
    ''' A file that does not start with the writer's header reads as empty.
    ''' </summary>
    Public Sub New(ByVal inFileName As String)
        ' A missing or unreadable file throws from the constructor.
        Dim All() As String = File.ReadAllLines(inFileName, Text.Encoding.UTF8)
        ' The header must equal the writer's constant; case is ignored under Option Compare Text.
        If All.Length = 0 OrElse All(0) <> cGraphicFileWriter.Header Then Exit Sub
        For I As Integer = 1 To All.Length - 1
            If All(I) = "" Then Continue For
            ' Tabs inside text were written as \t, so this split only separates fields.
            Dim F() As String = All(I).Split(ChrW(9))
            Records.Add(F)
            ' A malformed record (bad number or bool, or too few fields) throws here and stops
            ' reading the rest of the file.
            ReadRecord(F)
        Next
    End Sub

    Private Shared Function D(ByVal inS As String) As Double
        ' The invariant culture matches the writer's "R" format, so "1.5" parses the same under
        ' any locale.
        Return Double.Parse(inS, CultureInfo.InvariantCulture)
    End Function
    Private Shared Function Unesc(ByVal inS As String) As String
        Dim R As New Text.StringBuilder
        Dim I As Integer = 0
        While I < inS.Length
            ' "\t" gives a tab, "\n" a line feed, and a backslash before any other character gives
            ' that character, so "\\" gives "\". A lone backslash at the end is kept.
            If inS(I) = "\"c And I + 1 < inS.Length Then
                Select Case inS(I + 1)
                    Case "t"c : R.Append(vbTab)
                    Case "n"c : R.Append(vbLf)
                    Case Else : R.Append(inS(I + 1))
                End Select
                I += 2
            Else
                R.Append(inS(I))
                I += 1
            End If
        End While
        Return R.ToString
    End Function
    ''' <summary>
    ''' Style fields (6) starting at inAt.
    ''' </summary>
    Private Shared Function Style(ByVal F() As String, ByVal inAt As Integer) As sDrawProperties
        ' Offsets are: +0 line colour, +1 width, +2 dash, +3 fill colour, +4 filled, +5 outlined.
        ' The constructor takes the outlined field (+5) before the filled field (+4).
        Dim P As New sDrawProperties(Color.FromArgb(CInt(F(inAt))), D(F(inAt + 1)), Color.FromArgb(CInt(F(inAt + 3))), Boolean.Parse(F(inAt + 5)), Boolean.Parse(F(inAt + 4)))
        P.LineStyle = CType(CInt(F(inAt + 2)), Drawing2D.DashStyle)
        Return P
    End Function
    Private Sub ReadRecord(ByVal F() As String)
        Select Case F(0)
            Case "LINE"
                Dim L As New sLine2D(D(F(1)), D(F(2)), D(F(3)), D(F(4)))
                L.DrawProps = Style(F, 5)
                ' Only lines are marked alive here.
                L.Alive = True
                Lines.Add(L)
            Case "POINT"
                Dim P As New sPoint2D(D(F(1)), D(F(2)))
                P.Dia = D(F(3))
                P.DrawProps = Style(F, 4)
                Points.Add(P)
            Case "CIRCLE"
                Dim P As New sPoint2D(D(F(1)), D(F(2)))
                ' The file holds the radius, so a stored 2.5 gives Dia 5.
                P.Dia = 2 * D(F(3))
                P.DrawProps = Style(F, 4)
                Circles.Add(P)
            Case "RECT"
                Dim X1 As Double = D(F(1)), Y1 As Double = D(F(2)), X2 As Double = D(F(3)), Y2 As Double = D(F(4))
                ' Corners are normalised: (4,1) and (1,3) give X 1, Y 1, width 3, height 2.
                Dim R As New sRectangle2D(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Abs(X2 - X1), Math.Abs(Y2 - Y1))
                R.DrawProps = Style(F, 5)
                Rectangles.Add(R)
            Case "POLYGON"
                ' Fields 1 to 6 are style, field 7 is the point count, and coordinates start at
                ' field 8. With Np = 3, X is read from fields 8, 10 and 12 and Y from 9, 11 and
                ' 13.
                Dim Np As Integer = CInt(F(7))
                ' The array has Np + 1 slots; slot 0 keeps its default, matching the writer's
                ' 1-based points.
                Dim Pts(Np) As sPoint2D
                For I As Integer = 1 To Np
                    Pts(I) = New sPoint2D(D(F(8 + 2 * (I - 1))), D(F(9 + 2 * (I - 1))))
                Next
                Polygons.Add(Pts)
            Case "DIMLINE"
                ' Three points come from fields 1 to 6, style from 7 to 12, text size from 13 and
                ' the caption from 14.
                Dim M As New sDimLine2D(Unesc(F(14)), New sPoint2D(D(F(1)), D(F(2))), New sPoint2D(D(F(3)), D(F(4))), New sPoint2D(D(F(5)), D(F(6))))
                M.DrawProps = Style(F, 7)
                M.TextProps.Size = D(F(13))
                DimLines.Add(M)
            Case "TEXT"
                Dim T As New sTextBox(Unesc(F(16)), New sPoint2D(D(F(1)), D(F(2))), D(F(3)))
                ' Fields are: 4 size, 5 HAlign, 6 VAlign, 7 bold, 8 italic, 9 colour, 10 font. The
                ' constructor takes VAlign before HAlign. Fields 11 to 15 are the fit flag and
                ' rectangle, and field 16 is the text.
                T.TextProps = New sTextProperties(Color.FromArgb(CInt(F(9))), F(10), D(F(4)), 0, CType(CInt(F(6)), VerAlignTypes), CType(CInt(F(5)), HorAlignTypes), Boolean.Parse(F(7)), Boolean.Parse(F(8)))
                T.FitInRect = Boolean.Parse(F(11))
                T.Rectangle = New sRectangle2D(D(F(12)), D(F(13)), D(F(14)), D(F(15)))
                TextBoxes.Add(T)
        End Select
    End Sub
End Class
