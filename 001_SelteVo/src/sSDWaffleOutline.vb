Option Compare Text

''' <summary>
''' A waffle (ribbed) slab area: outline, level, depth and rib sizes and spacings in the two
''' directions.
''' </summary>
Public Structure sSDWaffleOutline
    ''' <summary>
    ''' Identifiers and grouping data. ReadFromXML and WriteToXML carry ModelID and GroupID but not
    ''' IDName or Caption.
    ''' </summary>
    Public ModelID As String
    Public IDName As String
    Public Caption As String
    Public GroupID As Integer
    ''' <summary>
    ''' A SectionType that will not parse on reading becomes Waffle.
    ''' </summary>
    Public SectionType As RALDARENSlabSectionTypes
    ''' <summary>
    ''' The outline in plan. Every plan and section method here clips against it.
    ''' </summary>
    Public MidPlane As sPolygon2D
    ''' <summary>
    ''' Level of the top surface. The top slab hangs below it by Thickness, and the rib soffit is at
    ''' OffsetZ - Depth.
    ''' </summary>
    Public OffsetZ As Double
    Public Thickness As Double
    ''' <summary>
    ''' Overall depth from the top surface to the rib soffit. The ribs take the part below the top
    ''' slab, Depth - Thickness.
    ''' </summary>
    Public Depth As Double
    ''' <summary>
    ''' RibTopB sets the rib width drawn in GetPolygonsInSection. RibBotB sets the fit test there
    ''' and the side-line offset in GenerateRibOutLineSegmentsInPlan.
    ''' </summary>
    Public RibTopB As Double
    Public RibBotB As Double
    ''' <summary>
    ''' RibSpacing1 sets rib lines running along X and the rib stations in sections. RibSpacing2
    ''' sets rib lines running along Y. A value of zero or less gives no ribs for that direction.
    ''' </summary>
    Public RibSpacing1 As Double
    Public RibSpacing2 As Double

    ''' <summary>
    ''' The waffle's top slab in plan at its top level and its soffit at OffsetZ - Depth.
    ''' </summary>
    Public Function GetPolygonsInPlan() As sPolygons2D
        ' Sized for two polygons, filled at slots 1 and 2.
        Dim R As New sPolygons2D(2)
        R.Polygons(1) = MidPlane.Duplicate
        R.Polygons(1).LevelZ = OffsetZ
        R.Polygons(2) = MidPlane.Duplicate
        R.Polygons(2).LevelZ = OffsetZ - Depth
        Return R
    End Function

    ''' <summary>
    ''' The section along inLine: the top slab over each crossing, and (inRibs) the ribs cut at
    ''' every RibSpacing1, with stations measured along the line.
    ''' </summary>
    Public Function GetPolygonsInSection(ByVal inLine As sLine2D, ByVal inRibs As Boolean) As sPolygons2D
        Dim R As New sPolygons2D(0)
        ' Each crossing piece is turned into stations measured from inLine.Pt1. They are ordered
        ' because a piece may run either way. For example, with Pt1 at (0,0) and a piece from
        ' (5,0) to (2,0), XA = 2 and XB = 5.
        Dim L As sLines2D = MidPlane.GetLinesInside(inLine)
        For I As Integer = 1 To L.Count
            Dim X1 As Double = inLine.Pt1.DistanceFromPoint(L.Lines(I).Pt1)
            Dim X2 As Double = inLine.Pt1.DistanceFromPoint(L.Lines(I).Pt2)
            Dim XA As Double = Math.Min(X1, X2)
            Dim XB As Double = Math.Max(X1, X2)
            ' The slab rectangle spans Thickness, from OffsetZ - Thickness up to OffsetZ.
            Dim Pg As New sPolygon2D(New sRectangle2D(XA, OffsetZ - Thickness, XB - XA, Thickness))
            Pg.LevelZ = OffsetZ
            R.Add(Pg)
            ' A positive spacing is required; otherwise X would never advance and the loop would
            ' not end.
            If inRibs AndAlso RibSpacing1 > 0 Then
                ' The first rib is half a spacing in, and a rib is kept only while half its bottom
                ' width fits before XB. For example, XA 0, XB 10, spacing 4 and RibBotB 1 give
                ' ribs at 2 and 6. The rib at 10 would reach 10.5 and is dropped.
                Dim X As Double = XA + RibSpacing1 / 2
                Do While X + RibBotB / 2 <= XB
                    ' The rib runs from the soffit up to the underside of the top slab.
                    R.Add(New sPolygon2D(New sRectangle2D(X - RibTopB / 2, OffsetZ - Depth, RibTopB, Depth - Thickness)))
                    X += RibSpacing1
                Loop
            End If
        Next
        Return R
    End Function

    ''' <summary>
    ''' The rib centre lines: along X at every RibSpacing1 (Tag "1") and along Y at every
    ''' RibSpacing2 (Tag "2"), each clipped to the waffle outline.
    ''' </summary>
    Public Function GenerateRibCenterLinesInPlan() As sLines2D
        Dim R As New sLines2D(0)
        Dim B As New sBounds2D(0)
        MidPlane.UpdateBounds(B)
        If RibSpacing1 > 0 Then
            ' For example, bounds MinY 0, MaxY 10 and spacing 4 give lines at Y = 2 and 6. Y = 10
            ' fails the strict test.
            Dim Y As Double = B.MinY + RibSpacing1 / 2
            Do While Y < B.MaxY
                ' The line is stretched one unit past the bounds on both sides, so it fully
                ' crosses the outline before clipping.
                AddRibLines(R, New sLine2D(B.MinX - 1, Y, B.MaxX + 1, Y), "1")
                Y += RibSpacing1
            Loop
        End If
        If RibSpacing2 > 0 Then
            Dim X As Double = B.MinX + RibSpacing2 / 2
            Do While X < B.MaxX
                AddRibLines(R, New sLine2D(X, B.MinY - 1, X, B.MaxY + 1), "2")
                X += RibSpacing2
            Loop
        End If
        Return R
    End Function

    ''' <summary>
    ''' inLines is ByRef so the caller's list receives the pieces. Each piece inside the outline is
    ''' tagged with its direction and set at the soffit level.
    ''' </summary>
    Private Sub AddRibLines(ByRef inLines As sLines2D, ByVal inLine As sLine2D, ByVal inTag As String)
        Dim L As sLines2D = MidPlane.GetLinesInside(inLine)
        For I As Integer = 1 To L.Count
            L.Lines(I).Tag = inTag
            L.Lines(I).LevelZ = OffsetZ - Depth
            inLines.Add(L.Lines(I))
        Next
    End Sub

    ''' <summary>
    ''' The two side lines of every rib (half the rib's bottom width each side of its centre line).
    ''' </summary>
    Public Function GenerateRibOutLineSegmentsInPlan() As sLines2D
        Dim C As sLines2D = GenerateRibCenterLinesInPlan()
        Dim R As New sLines2D(0)
        For I As Integer = 1 To C.Count
            ' Each centre line gives two side lines, one on each side of it. The result therefore
            ' holds twice as many lines as there are centre lines.
            R.Add(C.Lines(I).GetOffsetLine(RibBotB / 2))
            R.Add(C.Lines(I).GetOffsetLine(-RibBotB / 2))
        Next
        Return R
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Reads tags until inEndTag or end of file and ignores unknown tags. Tag matching is
        ' case-insensitive under Option Compare Text. True is returned even when the file ends
        ' first.
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ModelID" : ModelID = inFile.ValString
                Case "GroupID" : GroupID = inFile.ValInteger
                Case "SectionType"
                    Try
                        SectionType = CType([Enum].Parse(GetType(RALDARENSlabSectionTypes), inFile.ValString), RALDARENSlabSectionTypes)
                    Catch ex As Exception
                        SectionType = RALDARENSlabSectionTypes.Waffle
                    End Try
                Case "OffsetZ" : OffsetZ = inFile.ValDouble
                Case "Thickness" : Thickness = inFile.ValDouble
                Case "Depth" : Depth = inFile.ValDouble
                Case "RibTopB" : RibTopB = inFile.ValDouble
                Case "RibBotB" : RibBotB = inFile.ValDouble
                Case "RibSpacing1" : RibSpacing1 = inFile.ValDouble
                Case "RibSpacing2" : RibSpacing2 = inFile.ValDouble
                Case "MidPlane"
                    MidPlane = New sPolygon2D(0)
                    ' MidPlane reads its own node up to that node's closing tag, then this loop
                    ' resumes.
                    MidPlane.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("ModelID", ModelID, inTabs + 1)
        inFile.WriteValueLine("GroupID", GroupID.ToString, inTabs + 1)
        inFile.WriteValueLine("SectionType", SectionType.ToString, inTabs + 1)
        inFile.WriteValueLine("OffsetZ", cApp.DblToStr(OffsetZ), inTabs + 1)
        inFile.WriteValueLine("Thickness", cApp.DblToStr(Thickness), inTabs + 1)
        inFile.WriteValueLine("Depth", cApp.DblToStr(Depth), inTabs + 1)
        inFile.WriteValueLine("RibTopB", cApp.DblToStr(RibTopB), inTabs + 1)
        inFile.WriteValueLine("RibBotB", cApp.DblToStr(RibBotB), inTabs + 1)
        inFile.WriteValueLine("RibSpacing1", cApp.DblToStr(RibSpacing1), inTabs + 1)
        inFile.WriteValueLine("RibSpacing2", cApp.DblToStr(RibSpacing2), inTabs + 1)
        ' The tag is set so that ReadFromXML's "MidPlane" case finds the node.
        MidPlane.XMLTag = "MidPlane"
        MidPlane.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
