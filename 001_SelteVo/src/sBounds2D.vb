' Models an axis-aligned 2D box by its min and max corners, with geometry queries, growth and XML
' output. The single-argument constructor makes an inverted empty box, Update widens it to fit
' each box merged in, and IsValid tells whether anything has been merged. Containment tests
' include the edges, and CheckPointStatus sorts an inside point into one of nine zones by its
' distance from each side. In the shown code, Near and Far are used only by Depth. Text
' comparisons are case-insensitive under Option Compare Text, which affects the tag checks in
' ReadFromXML.
Option Compare Text
Imports System.Math

Public Structure sBounds2D
    Public MinX As Double
    Public MinY As Double
    Public MaxX As Double
    Public MaxY As Double
    Public Near As Double 'for 3d perspective window
    Public Far As Double 'for 3d perspective window
    ''' <summary>
    ''' Starts inverted, with each Min above each Max by the full Single range, so the first Update
    ''' replaces all four fields with the merged box's values. inDummy only selects this overload.
    ''' </summary>
    Public Sub New(ByVal inDummy As Double)
        MinX = Single.MaxValue
        MinY = Single.MaxValue
        MaxX = -Single.MaxValue
        MaxY = -Single.MaxValue
    End Sub
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        MinX = inX1
        MinY = inY1
        MaxX = inX2
        MaxY = inY2
    End Sub
    ''' <summary>
    ''' Reads from index 1, so slot 0 is ignored. A short array leaves the later fields at zero; for
    ''' example, upper bound 2 sets only MinX and MinY.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Dim u As Double
        u = inVars.GetUpperBound(0)
        If u > 0 Then MinX = inVars(1)
        If u > 1 Then MinY = inVars(2)
        If u > 2 Then MaxX = inVars(3)
        If u > 3 Then MaxY = inVars(4)
    End Sub
    Public Sub New(ByVal inRect As sRectangle2D)
        MinX = inRect.X1
        MinY = inRect.Y1
        MaxX = inRect.GetX2
        MaxY = inRect.GetY2
    End Sub
    ''' <summary>
    ''' Abs keeps the size positive even when the corners are swapped. For the inverted empty box,
    ''' the width is about twice Single.MaxValue.
    ''' </summary>
    Public Function Width() As Double
        Width = Abs(MaxX - MinX)
    End Function
    Public Function Height() As Double
        Height = Abs(MaxY - MinY)
    End Function
    Public Function Depth() As Double
        Return Abs(Near - Far)
    End Function
    Public Function MidX() As Double
        MidX = (MaxX + MinX) / 2
    End Function
    Public Function MidY() As Double
        MidY = (MaxY + MinY) / 2
    End Function
    Public Function GetMidPoint() As sPoint2D
        Return New sPoint2D(MidX, MidY)
    End Function
    ''' <summary>
    ''' Edges 1 to 4 run left, top, right and bottom, each starting where the previous one ended, so
    ''' they form a closed loop back to (MinX, MinY).
    ''' </summary>
    Public Function GetLines() As sLines2D
        GetLines = New sLines2D(4)
        GetLines.Lines(1) = New sLine2D(MinX, MinY, MinX, MaxY)
        GetLines.Lines(2) = New sLine2D(MinX, MaxY, MaxX, MaxY)
        GetLines.Lines(3) = New sLine2D(MaxX, MaxY, MaxX, MinY)
        GetLines.Lines(4) = New sLine2D(MaxX, MinY, MinX, MinY)
    End Function
    Public Function AverageSize() As Double
        AverageSize = (Me.Width + Me.Height) / 2
    End Function
    Public Function ToRectangle() As sRectangle2D
        Return New sRectangle2D(MinX, MinY, Me.Width, Me.Height)
    End Function
    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
        If inPt.X >= MinX And inPt.X <= MaxX Then
            If inPt.Y >= MinY And inPt.Y <= MaxY Then
                CheckPointInside = True
            End If
        End If
    End Function
    ''' <summary>
    ''' A segment that crosses any edge counts. If no edge reports an intersection, the segment is
    ''' taken to lie wholly on one side, and its midpoint decides which. For example, in a box from
    ''' 0 to 10, the segment (2,2)-(4,4) crosses nothing and has midpoint (3,3) inside, so the
    ''' result is True.
    ''' </summary>
    Public Function CheckLineIntersectsOrInside(ByVal inLin As sLine2D) As Boolean
        Dim BoundLines As sLines2D = Me.GetLines
        With BoundLines
            For i As Integer = 1 To .Count
                If inLin.CheckIntersectionWithLine(BoundLines(i)) = LineLineChecks.Intersect Then
                    Return True
                End If
            Next i
        End With
        Return CheckPointInside(inLin.GetMidPoint)
    End Function
    ''' <summary>
    ''' Zones are measured from the sides. A point within AXEff of MinX is Left; otherwise, within
    ''' AXEff of MaxX it is Right; otherwise it is Mid. Y works the same way for Bot, Top and Mid,
    ''' and &lt;= puts a point on the band line into the side zone. For example, with width 100 from
    ''' 0, x = 20 gives Left, x = 80 gives Right and x = 50 gives Mid. Points outside the box return
    ''' None.
    ''' </summary>
    Public Function CheckPointStatus(ByVal inPt As sPoint2D, _
                                         ByVal inIgnoreMidX As Boolean, _
                                         ByVal inIgnoreMidY As Boolean) As BoxAlignTypes
        Dim MyStatus As BoxAlignTypes = BoxAlignTypes.None
        If CheckPointInside(inPt) Then
            Dim Mid As sPoint2D = GetMidPoint()
            Dim AYEff As Double
            Dim AXEff As Double
            Dim D As Double

            ' A half-size band reaches the middle from either side, so Mid is never chosen on an
            ' ignored axis. A point exactly halfway goes Bot (or Left) because that side is tested
            ' first.
            If inIgnoreMidY Then
                AYEff = 0.5 * Height()
            Else
                AYEff = 0.25 * Height()
            End If
            If inIgnoreMidX Then
                AXEff = 0.5 * Width()
            Else
                AXEff = 0.25 * Width()
            End If

            D = inPt.X - MinX
            If D <= AXEff Then
                D = inPt.Y - MinY
                If D <= AYEff Then
                    MyStatus = BoxAlignTypes.BotLeft
                Else
                    D = MaxY - inPt.Y
                    If D <= AYEff Then
                        MyStatus = BoxAlignTypes.TopLeft
                    Else
                        MyStatus = BoxAlignTypes.MidLeft
                    End If
                End If
            Else
                D = MaxX - inPt.X
                If D <= AXEff Then
                    D = inPt.Y - MinY
                    If D <= AYEff Then
                        MyStatus = BoxAlignTypes.BotRight
                    Else
                        D = MaxY - inPt.Y
                        If D <= AYEff Then
                            MyStatus = BoxAlignTypes.TopRight
                        Else
                            MyStatus = BoxAlignTypes.MidRight
                        End If
                    End If
                Else
                    D = inPt.Y - MinY
                    If D <= AYEff Then
                        MyStatus = BoxAlignTypes.BotMid
                    Else
                        D = MaxY - inPt.Y
                        If D <= AYEff Then
                            MyStatus = BoxAlignTypes.TopMid
                        Else
                            MyStatus = BoxAlignTypes.MidMid
                        End If
                    End If
                End If
            End If
        End If
        Return MyStatus

    End Function
    ''' <summary>
    ''' Uses fixed quarter bands with strict &lt;. Unlike the overload above, a point exactly a
    ''' quarter-size from a side falls in the middle zone: with width 100 from 0, x = 25 gives Mid
    ''' here but Left above.
    ''' </summary>
    Public Function CheckPointStatus(ByVal inPt As sPoint2D) As BoxAlignTypes
        Dim MyStatus As BoxAlignTypes = BoxAlignTypes.None
        If CheckPointInside(inPt) Then
            Dim Mid As sPoint2D = GetMidPoint()
            Dim AYEff As Double
            Dim AXEff As Double
            Dim D As Double

            AYEff = 0.25 * Height()
            AXEff = 0.25 * Width()

            D = inPt.X - MinX
            If D < AXEff Then
                D = inPt.Y - MinY
                If D < AYEff Then
                    MyStatus = BoxAlignTypes.BotLeft
                Else
                    D = MaxY - inPt.Y
                    If D < AYEff Then
                        MyStatus = BoxAlignTypes.TopLeft
                    Else
                        MyStatus = BoxAlignTypes.MidLeft
                    End If
                End If
            Else
                D = MaxX - inPt.X
                If D < AXEff Then
                    D = inPt.Y - MinY
                    If D < AYEff Then
                        MyStatus = BoxAlignTypes.BotRight
                    Else
                        D = MaxY - inPt.Y
                        If D < AYEff Then
                            MyStatus = BoxAlignTypes.TopRight
                        Else
                            MyStatus = BoxAlignTypes.MidRight
                        End If
                    End If
                Else
                    D = inPt.Y - MinY
                    If D < AYEff Then
                        MyStatus = BoxAlignTypes.BotMid
                    Else
                        D = MaxY - inPt.Y
                        If D < AYEff Then
                            MyStatus = BoxAlignTypes.TopMid
                        Else
                            MyStatus = BoxAlignTypes.MidMid
                        End If
                    End If
                End If
            End If
        End If
        Return MyStatus
    End Function
    Public Function CheckOverlap(ByVal inBound As sBounds2D) As Boolean
        ' The strict comparisons below make boxes that only share an edge or a corner count as
        ' overlapping.
        Dim MyTrue As Boolean = True 'assume overlap, then disprove
        'first, check for any separation, in which case clear overlap exists...
        If inBound.MinX > MaxX Or inBound.MinY > MaxY Or _
           inBound.MaxX < MinX Or inBound.MaxY < MinY Then MyTrue = False
        CheckOverlap = MyTrue
    End Function
    Public Sub Update(ByVal inBound As sBounds2D)
        'extend the bounds as necessary to include inBound
        MinX = Min(MinX, inBound.MinX)
        ' Only ever grows. Merging an inverted empty box leaves this box unchanged.
        MinY = Min(MinY, inBound.MinY)
        MaxX = Max(MaxX, inBound.MaxX)
        MaxY = Max(MaxY, inBound.MaxY)
    End Sub

    ''' <summary>
    ''' Relative amounts are fractions of the current size, split evenly between both sides: width
    ''' 10 with inDx 0.2 moves each side out by 1, giving 12. Absolute amounts are total growth,
    ''' also split in half. Negative values shrink the box.
    ''' </summary>
    Public Sub Inflate(ByVal inDx As Double, ByVal inDy As Double, Optional ByVal IsRelative As Boolean = True)
        Dim W, H As Double
        W = Me.Width
        H = Me.Height
        If IsRelative Then
            MinX -= W * inDx / 2
            MinY -= H * inDy / 2
            MaxX += W * inDx / 2
            MaxY += H * inDy / 2
        Else
            MinX -= inDx / 2
            MinY -= inDy / 2
            MaxX += inDx / 2
            MaxY += inDy / 2
        End If
    End Sub
    ''' <summary>
    ''' The inverted empty box has a width near twice Single.MaxValue, so this returns False until
    ''' something has been merged in.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return Me.Width < Single.MaxValue And Me.Height < Single.MaxValue
    End Function
    Public Sub Move(ByVal inDx As Double, _
                    ByVal inDy As Double)
        MinX += inDx
        MaxX += inDx
        MinY += inDy
        MaxY += inDy
    End Sub
    Public Sub Scale(ByVal inDx As Double, _
                     ByVal inDy As Double)
        ' Scales about the origin, not the centre: MinX 2 and MaxX 4 with inDx 2 become 4 and 8. A
        ' negative factor swaps which field holds the smaller value.
        MinX *= inDx
        MaxX *= inDx
        MinY *= inDy
        MaxY *= inDy
    End Sub

    Public Sub AdjustByMargins(ByVal inMar As sMargins2D)
        If inMar.Absolute Then
            'margins specified as absolute quantities 
            MinX -= inMar.Left
            MinY -= inMar.Bottom
            MaxX += inMar.Right
            MaxY += inMar.Top
        Else
            'margins specified as fractions of box
            Dim W As Double = Me.Width
            Dim H As Double = Me.Height
            ' W and H are read before any side moves, so both sides use the original size: width
            ' 10 with Left 0.1 and Right 0.2 moves MinX out by 1 and MaxX out by 2.
            MinX -= inMar.Left * W
            MinY -= inMar.Bottom * H
            MaxX += inMar.Right * W
            MaxY += inMar.Top * H
        End If
    End Sub
    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, _
                                  New String() {"X1", cApp.DblToStr(MinX), _
                                                "Y1", cApp.DblToStr(MinY), _
                                                "X2", cApp.DblToStr(MaxX), _
                                                "Y2", cApp.DblToStr(MaxY)})
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Consumes lines without storing any values and stops at "/TextBox" or inEndTag. A "Caption"
    ''' tag never triggers the end check.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim F As cXMLFile = inFile
        Dim S As String
        While Not F.EOF
            F.ReadNextLine()
            S = F.TagText
            If S <> "Caption" Then
                If S = "/TextBox" OrElse S = inEndTag Then Exit While
            End If
        End While
    End Function
End Structure
