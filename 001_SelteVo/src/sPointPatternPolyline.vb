' Generates marker points for lines, polygons, circles and polylines from two patterns. Corners
' puts markers on the polyline's vertices, and Edges spreads a set number along its boundary or a
' circle's circumference. Lines and polygons become polylines and go through the polyline
' overload. Each marker gets the pattern's caption, the pattern diameter divided by DiaScale and
' the shared DrawProps. XML writes a node with Corners and Edges attribute lines, DiaScale and the
' draw properties, and reading fills these back and sets Alive at the end tag.
Option Compare Text
Imports System.Math

Public Structure sPointPatternPolyline
    Public Corners As sPointPattern
    Public Edges As sPointPattern
    Public DiaScale As Double
    Public DrawProps As sDrawProperties
    Public Alive As Boolean
    Public Sub New(ByVal inCorner As sPointPattern, ByVal inEdge As sPointPattern, ByVal inDiaScale As Double, ByVal inDispTag As String)
        Corners = inCorner
        Edges = inEdge
        DiaScale = inDiaScale
        Alive = True
    End Sub
    Public Function GeneratePoints(ByVal inLin As sLine2D) As sPoints2D
        Dim pl As New sPolyLine2D(inLin)
        GeneratePoints = GeneratePoints(pl)
    End Function
    Public Function GeneratePoints(ByVal inPG As sPolygon2D) As sPoints2D
        Dim pl As New sPolyLine2D(inPG.Points.Points)
        GeneratePoints = GeneratePoints(pl)
    End Function
    Public Function GeneratePoints(ByVal inCirc As sCircle2D) As sPoints2D
        Dim outPts As New sPoints2D

        Dim DiaScaleEff As Double
        DiaScaleEff = DiaScale
        ' A zero DiaScale, such as an unset one, is treated as 1, which avoids division by zero
        ' and leaves diameters unchanged. For example, Dia 4 with DiaScale 2 gives markers of
        ' diameter 2.
        If DiaScaleEff = 0 Then DiaScaleEff = 1

        With Me.Edges
            If .Alive Then
                If .NPoints > 0 Then
                    Dim Pos As sPoints2D = inCirc.GetPoints(.NPoints, True, True)
                    Dim C As Integer = Pos.Count
                    For i As Integer = 1 To C
                        Pos.Points(i).Dia = .Dia / DiaScaleEff
                        Pos.Points(i).IDName = .Caption
                        Pos.Points(i).DrawProps = Me.DrawProps
                    Next i
                    ' Circles have no corners, so only edge markers are produced.
                    outPts.Add(Pos)
                End If
            End If
        End With
        GeneratePoints = outPts
    End Function
    Public Function GeneratePoints(ByVal inPL As sPolyLine2D) As sPoints2D
        Dim Count As Integer = inPL.Points.Count
        Dim CountGen As Integer
        Dim outPts As New sPoints2D
        Dim DiaScaleEff As Double
        DiaScaleEff = Me.DiaScale
        If DiaScaleEff = 0 Then DiaScaleEff = 1

        With Me.Corners
            If .Alive Then
                ' NPoints 0 means every vertex; otherwise it takes the first NPoints vertices,
                ' capped at the vertex count. With 5 vertices, NPoints 3 marks vertices 1 to 3,
                ' and NPoints 8 marks all 5.
                If .NPoints = 0 Then
                    CountGen = Count
                Else
                    CountGen = Min(.NPoints, Count)
                End If
                ' Rebuilds outPts at the corner count, so corner markers come first and edge
                ' markers are appended after them. If Corners is not Alive, outPts stays empty.
                outPts = New sPoints2D(CountGen)
                For i As Integer = 1 To CountGen
                    outPts(i) = inPL.Points(i)
                    outPts.Points(i).IDName = .Caption
                    outPts.Points(i).Dia = .Dia / DiaScaleEff
                    outPts.Points(i).DrawProps = Me.DrawProps
                Next i
            End If
        End With
        With Me.Edges
            If .Alive Then
                If .NPoints > 0 Then
                    ' Edge markers are taken along the whole boundary, independent of how many
                    ' corners were marked.
                    Dim Pos As sPoints2D = inPL.GetPointsAlongBoundary(.NPoints, True)
                    Dim C As Integer = Pos.Count
                    For i As Integer = 1 To C
                        Pos.Points(i).Dia = .Dia / DiaScaleEff
                        Pos.Points(i).IDName = .Caption
                        Pos.Points(i).DrawProps = Me.DrawProps
                    Next i
                    outPts.Add(Pos)
                End If
            End If
        End With
        GeneratePoints = outPts
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        Dim F As cXMLFile = inFile

        F.WriteNodeStart(inTag, inTabs)

        ' NP is written as an integer string, while diameters go through cApp.DblToStr.
        F.WriteAttributeLine("Corners", inTabs + 1, _
                             New String() {"Cap", Me.Corners.Caption, _
                                           "NP", Me.Corners.NPoints.ToString, _
                                           "Dia", cApp.DblToStr(Me.Corners.Dia)})
        F.WriteAttributeLine("Edges", inTabs + 1, _
                             New String() {"Cap", Me.Edges.Caption, _
                                           "NP", Me.Edges.NPoints.ToString, _
                                           "Dia", cApp.DblToStr(Me.Edges.Dia)})
        F.WriteValueLine("DiaScale", Me.DiaScale, inTabs + 1)

        Me.DrawProps.WriteToXML(inFile, inTabs + 1)

        F.WriteNodeEnd(inTag, inTabs)
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim F As cXMLFile = inFile
        Dim S As String
        While Not F.EOF
            F.ReadNextLine()
            S = F.TagText
            ' Each pattern reads its own attribute pairs and marks itself Alive.
            If S = "Corners" Then
                Me.Corners.FromAttrPairList(F.AttributesPairString(","))
            ElseIf S = "Edges" Then
                Me.Edges.FromAttrPairList(F.AttributesPairString(","))
            ElseIf S = "DiaScale" Then
                Me.DiaScale = F.ValDouble
            ElseIf S = "DrawProperties" Then
                Me.DrawProps = New sDrawProperties(F.AttributesString(","))
            ElseIf S = inEndTag Then
                Me.Alive = True
                Exit While
            End If
        End While
    End Function
End Structure
