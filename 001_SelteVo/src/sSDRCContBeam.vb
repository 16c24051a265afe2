' Models one continuous beam that runs along the centreline CLine and is built from one or more
' member beams. Its cross-sections are held as ranges by distance from CLine.Pt1, and nearby
' columns and walls are split into those above and those below. UpdateXSRangeForSlabs splits each
' range into sub-lines and flags each one by whether it lies inside a slab. The plan, section and
' elevation builders then read those flags. They work in a local frame: move so CLine.Pt1 or the
' view line's start is the origin, rotate by the line angle, build, then rotate back and move
' back. Option Compare Text makes all string comparisons case-insensitive, so the reader's "Pt1"
' tag matches the "PT1" the writer emits.
Option Compare Text

Imports CalvoNex

''' <summary>
''' A value type, so an assignment copies it, and calls on a copy change only that copy; the Find
''' methods, the slab update and the elevation overload all change fields of the instance they are
''' called on.
''' </summary>
Public Structure sSDRCContBeam
  Implements IComparable
  '---------------------------------------------------------------------------------------------------------
  'used member of the sSDRCContBeams structure in this class.
  'Each instance of this structure can be connected to 1 or more ETABS beams to form a  longer beam
  '---------------------------------------------------------------------------------------------------------
  Public ModelID As String 'not used
  Public IDName As String
  Public Caption As String
  Public StoryID As Integer
  Public GroupID As Integer
  ''' <summary>
  ''' Reference axis for all geometry: range distances X1/X2 are measured from Pt1 along this line,
  ''' and the plan and section code moves by -Pt1 then rotates by its AngleDeg to reach the local
  ''' frame.
  ''' </summary>
  Public CLine As sLine2D
  ''' <summary>
  ''' When it holds exactly one beam whose CLine has a curve, the plan, web and section builders
  ''' take a separate path that follows that curve.
  ''' </summary>
  Public Beams As sSDRCBeams
  ''' <summary>
  ''' Filled by FindAndAddColumns with columns whose Location is Above; LowerCols takes every other
  ''' location.
  ''' </summary>
  Public UpperCols As sSDRCColumns
  Public LowerCols As sSDRCColumns
  ''' <summary>
  ''' Filled by FindAndAddWalls the same way; FindAndAddWallPanelsAsWalls appends only to
  ''' LowerWalls.
  ''' </summary>
  Public UpperWalls As sSDRCWalls
  Public LowerWalls As sSDRCWalls
  ''' <summary>
  ''' One-based array: index 0 is never read, and GetUpperBound(0) is the range count. Each entry
  ''' carries X1/X2 distances along CLine, the section XS and the InSlabLins sub-lines.
  ''' </summary>
  Public XSRange() As sSDXSRange
  Public DesignPts As sSDBeamDesignPoints
  ''' <summary>
  ''' Vertical level used as the top reference: most plan polygons take LevelZ from it, and the
  ''' elevation and section shapes are shifted by it.
  ''' </summary>
  Public OffsetZ As Double
  Public Offset1 As Double
  Public Offset2 As Double
  ''' <summary>
  ''' StartOffset and EndOffset lengthen the first and last pieces outward past the ends in plan,
  ''' web and elevation output; the four-argument elevation overload swaps them out for a while.
  ''' </summary>
  Public StartOffset As Double
  Public EndOffset As Double
  Public MatProps As sMatPropRC
  Public IsMaster As Boolean
  Public MasterID As String
  Public SimilarList As String
  Public SimilarCLines As sLines2D
  Public Alive As Boolean
  Public Tag As String
  ''' <summary>
  ''' Set by WriteToXML to the tag it was last written under.
  ''' </summary>
  Public XMLTag As String

  '---------------------------------------------------------------------------------------------------------
  '''<summary>Returns the ID's of the Etabs models for the Beams that make up this continous beam</summary>
  Public Function GetModelIDs() As Integer()
    '---------------------------------------------------------------------------------------------------------
    Dim I As Integer
    Dim cnt As Integer
    Dim iVals() As Integer
    ' ReDim to cnt gives cnt+1 slots, so IDs sit at 1..cnt and slot 0 stays 0, matching the
    ' one-based Beams collection.
    cnt = Beams.Count
    ReDim iVals(cnt)
    For I = 1 To cnt
      ' A beam with an empty ModelID leaves its slot at 0; a ModelID that is not numeric makes
      ' CInt throw.
      If Beams.Item(I).ModelID <> "" Then
        iVals(I) = CInt(Beams.Item(I).ModelID)
      End If
    Next
    Return iVals
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>compares the location of the columns (inCols) with the cont beam and
  ''' adds the cols (if any ) to the Col and InSecCol collections</summary>
  Public Sub FindAndAddColumns(ByVal inCols As sSDRCColumns, ByVal inTol As Double)
    '---------------------------------------------------------------------------------------------------------
    Dim I As Integer
    Dim cnt As Integer
    Dim u As Integer
    Dim l As Integer
    Dim pt As sPoint2D

    ' Both column arrays are sized for the worst case of every input column matching, then trimmed
    ' at the end, so earlier contents are replaced.
    cnt = inCols.Count()
    ReDim UpperCols.Items(cnt)
    ReDim LowerCols.Items(cnt)
    For I = 1 To cnt
      pt = inCols.Item(I).Center
      ' A column counts only when its centre lies on CLine within inTol; its plan size is not
      ' considered.
      If CLine.IsPointOnLine(pt, inTol) Then
        If inCols.Item(I).Location = WallColLocationTypes.Above Then
          u += 1
          UpperCols(u) = inCols.Item(I).Duplicate()
        Else
          l += 1
          LowerCols(l) = inCols.Item(I).Duplicate()
        End If
      End If
    Next
    ' Trimming to the counts keeps index 0 unused. Example: 5 input columns, 2 above and 1 below
    ' on the line, give UpperCols.Items(2) and LowerCols.Items(1).
    ReDim Preserve LowerCols.Items(l)
    ReDim Preserve UpperCols.Items(u)

  End Sub

  '---------------------------------------------------------------------------------------------------------
  '''<summary>compares the location of the walls (inWalls) with the cont beam and
  ''' adds the walls (if they touch the seg) to the walls collection</summary>
  Public Sub FindAndAddWalls(ByVal inWalls As sSDRCWalls)
    '---------------------------------------------------------------------------------------------------------
    Dim I As Integer
    Dim cnt As Integer
    Dim u As Integer
    Dim l As Integer
    Dim ln As sLine2D
    Dim retInts() As sPoint2D
    Dim res As LineLineChecks
    ' Same sizing-then-trimming pattern as the column search, but a wall matches only when its
    ' centreline crosses CLine.
    cnt = inWalls.Count()
    ReDim UpperWalls.Items(cnt)
    ReDim LowerWalls.Items(cnt)
    For I = 1 To cnt
      ' The intersection buffer is reset for each wall so a previous result is never reused.
      ReDim retInts(0)
      ln = inWalls(I).CLine
      res = CLine.CheckIntersectionWithLine(ln, retInts)
      ' Only the Intersect result counts, so walls whose centreline runs along CLine or misses it
      ' are skipped here.
      If res = LineLineChecks.Intersect Then
        If inWalls(I).Location = WallColLocationTypes.Above Then
          u += 1
          UpperWalls(u) = inWalls(I).Duplicate
        Else
          l += 1
          LowerWalls(l) = inWalls(I).Duplicate
        End If
      End If
    Next
    ' Each Redim Preserve cuts its array to the number actually found, so the unused slots from
    ' the worst-case sizing are dropped.
    ReDim Preserve LowerWalls.Items(l)
    ReDim Preserve UpperWalls.Items(u)

  End Sub

  '---------------------------------------------------------------------------------------------------------
  '''<summary>checks for wall panels that intersect with the ContBeam and adds those to the active walls collection</summary>
  Public Sub FindAndAddWallPanelsAsWalls(ByVal inPnls As sEDWallPanels, ByVal inTol As Double)
    '---------------------------------------------------------------------------------------------------------
    Dim i As Integer
    Dim cnt As Integer
    Dim ln As sLine2D
    Dim res As LineLineChecks
    Dim zo As Double
    Dim w As sSDRCWall
    Dim TLCoins As Boolean
    Dim BLCoins As Boolean
    Dim BRCoins As Boolean
    Dim TRCoins As Boolean

    ' Unlike FindAndAddWalls, this appends to LowerWalls without clearing it, so repeated calls
    ' add the same panels again.
    cnt = inPnls.Count
    LowerWalls.Count()
    For i = 1 To cnt
      ' Only panels on this beam's story are tested.
      If inPnls(i).StoryID = StoryID Then
        ln = inPnls(i).CLine
        zo = inPnls(i).ZOffset
        Dim pnl = inPnls(i)
        CLine.AngleToLineDeflected(ln)
        ' The overload without an output buffer is enough here because only the kind of relation
        ' is needed.
        res = CLine.CheckIntersectionWithLine(ln)
        Select Case res
          Case LineLineChecks.Intersect
            w = New sSDRCWall(inPnls(i))
            ' Every crossing panel becomes a new wall in LowerWalls, whatever its position above
            ' or below.
            LowerWalls.Add(w)
          ' For panels on the same ray as CLine, one of the panel's end points must lie on CLine
          ' within inTol before the panel is added.
          Case LineLineChecks.SameRay
            'test to see if 1 coincides first
            If CLine.IsPointOnLine(ln.Pt1, inTol) Or CLine.IsPointOnLine(ln.Pt2, inTol) Then
              w = New sSDRCWall(inPnls(i))
              LowerWalls.Add(w)
            End If
        End Select
      End If
    Next

  End Sub

  '---------------------------------------------------------------------------------------------------------
  '''<summary>gets the bounds required by this list in elevation</summary>
  Public Function ComputeEleBounds() As sBounds2D
    '---------------------------------------------------------------------------------------------------------
    'don't bother with pt1 because it is always 0,0
    Dim rtnVar As New sBounds2D(0.0#)
    Dim I As Integer
    Dim xsOff As Double
    Dim maxb As Double
    Dim minb As Double
    ' maxb starts very low and minb very high, so with no ranges Near ends at Single.MinValue and
    ' Far at Single.MaxValue.
    maxb = System.Single.MinValue
    minb = System.Single.MaxValue
    ' X runs in the local elevation frame from 0 at CLine.Pt1 to the full line length.
    rtnVar.MinX = 0.0#
    rtnVar.MaxX = CLine.Length()
    For I = 1 To XSRange.GetUpperBound(0)
      ' For Upturn sections the top is taken as OffsetZ plus Depth; for all others it is OffsetZ
      ' plus Depth2. The bottom is OffsetZ minus Depth in both cases.
      If XSRange(I).XS.SectionType = RALDARENBeamSectionTypes.Upturn Then
        rtnVar.MaxY = Math.Max(rtnVar.MaxY, OffsetZ + XSRange(I).XS.Depth)
        rtnVar.MinY = Math.Min(rtnVar.MinY, OffsetZ - XSRange(I).XS.Depth)
      Else
        rtnVar.MaxY = Math.Max(rtnVar.MaxY, OffsetZ + XSRange(I).XS.Depth2)
        rtnVar.MinY = Math.Min(rtnVar.MinY, OffsetZ - XSRange(I).XS.Depth)
      End If
      'use the bottom width to determine the near and far bounds
      xsOff = -XSRange(I).XS.BotB / 2.0#
      ' maxb is reset only on the first range, so later ranges can only push it more negative.
      If I = 1 Then maxb = xsOff
      maxb = Math.Min(maxb, xsOff)
      maxb = Math.Min(maxb, -XSRange(I).XS.TopB / 2.0#)
      minb = -maxb
    Next
    rtnVar.Far = minb
    rtnVar.Near = maxb
    Return rtnVar
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns the shape of this beam in plan </summary>
  Public Function GetPolygonsInPlan(ByVal inSlabOls As sSDSlabOutlines) As sPolygons2D
    '---------------------------------------------------------------------------------------------------------
    Dim polys1 As New sPolygons2D
    Dim rtnPolys As New sPolygons2D
    Dim p1Off As Double
    Dim p2Off As Double
    Dim topWidth As Double
    Dim botWidth As Double
    Dim len As Double
    Dim ang As Double
    Dim i As Integer
    Dim cnt As Integer
    Dim tVal As Double
    Dim bVal As Double

    ' The mesh length sets the point spacing used to turn the curve into a polyline; 24 is used
    ' when it is zero.
    tVal = cApp.Tol.MeshLength
    If tVal = 0.0# Then tVal = 24.0#
    ang = CLine.AngleDeg
    ' With no ranges the loop is skipped and an empty collection is returned after the final
    ' transform.
    cnt = XSRange.GetUpperBound(0)
    If cnt > 0 Then
      'start with a much more simple case of a curved single span beam
      If Beams.Count = 1 And Beams.Item(1).CLine.HasCurve = True Then
        Dim xs As sSDXSRange
        xs = XSRange(1)
        Dim bm As sSDRCBeam
        Select Case xs.XS.SectionType
          ' Rib, and any type not listed, gives no polygons for the curved case.
          Case RALDARENBeamSectionTypes.Rib
          Case RALDARENBeamSectionTypes.Rectangular
            rtnPolys = New sPolygons2D(2)
            topWidth = xs.XS.TopB
            botWidth = xs.XS.BotB
            bm = Beams.Item(1)
            ' The curve is sampled at tVal spacing in world coordinates. The two outlines made
            ' from it by GetDoubleOffsetPLine use the top width and the bottom width.
            Dim p3ds As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
            Dim pln As New sPolyLine2D(p3ds.Points)
            Dim plnOff1 As sPolyLine2D = pln.GetDoubleOffsetPLine(topWidth)
            Dim plnOff2 As sPolyLine2D = pln.GetDoubleOffsetPLine(botWidth)
            rtnPolys.Item(1) = New sPolygon2D(plnOff1.Points.Points)
            ' Polygon 1 is the top outline at OffsetZ and polygon 2 the bottom outline at OffsetZ
            ' minus Depth, the same layering as the straight case.
            rtnPolys.Polygons(1).LevelZ = OffsetZ
            ' The curved outline is built in world coordinates, so it is moved by -Pt1 and rotated
            ' by ang into the local frame. This lets the shared transform at the end bring it back
            ' the same way as the straight case.
            rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(1).Rotate(ang)
            rtnPolys.Item(2) = New sPolygon2D(plnOff2.Points.Points)
            rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            rtnPolys.Polygons(2).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(2).Rotate(ang)
          Case RALDARENBeamSectionTypes.Tee
            rtnPolys = New sPolygons2D(2)
            topWidth = xs.XS.TopB
            botWidth = xs.XS.BotB
            bm = Beams.Item(1)
            Dim p3dsT As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
            Dim plnT As New sPolyLine2D(p3dsT.Points)
            Dim plnOff1T As sPolyLine2D = plnT.GetDoubleOffsetPLine(topWidth)
            Dim plnOff2T As sPolyLine2D = plnT.GetDoubleOffsetPLine(botWidth)
            rtnPolys.Item(1) = New sPolygon2D(plnOff1T.Points.Points)
            rtnPolys.Polygons(1).LevelZ = OffsetZ
            rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(1).Rotate(ang)
            rtnPolys.Item(2) = New sPolygon2D(plnOff2T.Points.Points)
            rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            rtnPolys.Polygons(2).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(2).Rotate(ang)
          Case RALDARENBeamSectionTypes.LSection, RALDARENBeamSectionTypes.angle
            rtnPolys = New sPolygons2D(2)
            topWidth = xs.XS.TopB
            botWidth = xs.XS.BotB
            bm = Beams.Item(1)
            Dim p3dsA As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
            Dim plnA As New sPolyLine2D(p3dsA.Points)
            Dim plnOff1A As sPolyLine2D = plnA.GetDoubleOffsetPLine(topWidth)
            Dim plnOff2A As sPolyLine2D = plnA.GetDoubleOffsetPLine(botWidth)
            rtnPolys.Item(1) = New sPolygon2D(plnOff1A.Points.Points)
            rtnPolys.Polygons(1).LevelZ = OffsetZ
            rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(1).Rotate(ang)
            rtnPolys.Item(2) = New sPolygon2D(plnOff2A.Points.Points)
            rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            rtnPolys.Polygons(2).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(2).Rotate(ang)
          Case RALDARENBeamSectionTypes.Upturn
            rtnPolys = New sPolygons2D(2)
            topWidth = xs.XS.TopB
            botWidth = xs.XS.BotB
            bm = Beams.Item(1)
            Dim p3dsU As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
            Dim plnU As New sPolyLine2D(p3dsU.Points)
            Dim plnOff1U As sPolyLine2D = plnU.GetDoubleOffsetPLine(topWidth)
            Dim plnOff2U As sPolyLine2D = plnU.GetDoubleOffsetPLine(botWidth)
            rtnPolys.Item(1) = New sPolygon2D(plnOff1U.Points.Points)
            ' Upturn levels are flipped: the top outline sits at OffsetZ + Depth - TopT and the
            ' bottom outline at OffsetZ. Example: OffsetZ 0, Depth 24, TopT 6 puts the top outline
            ' at 18.
            rtnPolys.Polygons(1).LevelZ = OffsetZ + xs.XS.Depth - xs.XS.TopT
            rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(1).Rotate(ang)
            rtnPolys.Item(2) = New sPolygon2D(plnOff2U.Points.Points)
            rtnPolys.Polygons(2).LevelZ = OffsetZ
            rtnPolys.Polygons(2).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
            rtnPolys.Polygons(2).Rotate(ang)
          Case Else
        End Select
        If rtnPolys.Count > 0 Then polys1.Add(rtnPolys)
        ' Jumps past the straight-range loop so curved output goes straight to the world
        ' transform.
        GoTo SkipAdd
      End If
      For i = 1 To cnt
        Dim xs As sSDXSRange
        xs = XSRange(i)
        ' A range that UpdateXSRangeForSlabs has not processed gets one sub-line covering X1 to
        ' X2; it is not flagged alive, so Tee and L sections draw their full top flange over it.
        If xs.InSlabLins.Count = 0 Then
          xs.InSlabLins = New sLines2D(1)
          xs.InSlabLins.Lines(1) = New sLine2D(xs.X1, 0.0#, xs.X2, 0.0#)
        End If

        For j As Integer = 1 To xs.InSlabLins.Count
          'If last section then add end offset
          If i = 1 And j = 1 Then
            p1Off = StartOffset 'changed to use StartOffset & EndOffset fro here on down
          Else
            p1Off = 0.0#
          End If
          If i = XSRange.GetUpperBound(0) And j = xs.InSlabLins.Count Then
            p2Off = EndOffset 'changed to use StartOffset & EndOffset fro here on down
          Else
            p2Off = 0.0#
          End If
          ' Sub-lines flagged not alive are drawn with the full top flange; those flagged alive
          ' use only the web width for the top polygon.
          Dim fillCont As Boolean = False
          If xs.InSlabLins(j).IsAlive = False Then
            fillCont = True
          End If
          ' X is the piece's start along the beam, and the variable Y is its length. Example: a
          ' sub-line from 0 to 120 with StartOffset 6 and EndOffset 6 gives X = -6 and length 132.
          Dim X As Double = xs.InSlabLins.Lines(j).Pt1.X - p1Off
          Dim Y As Double = xs.InSlabLins.Lines(j).Length + p1Off + p2Off

          ' Reset each pass so a section type with no case, such as Rib, adds nothing.
          rtnPolys = New sPolygons2D(0)
          Select Case XSRange(i).XS.SectionType
            Case RALDARENBeamSectionTypes.Rectangular
              rtnPolys = New sPolygons2D(2)
              topWidth = xs.XS.TopB
              botWidth = xs.XS.BotB
              ' Rectangles are centred on the local X axis: a width w spans -w/2 to +w/2 across
              ' the beam.
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(X, -topWidth / 2, Y, topWidth))
              rtnPolys.Item(2) = New sPolygon2D(New sRectangle2D(X, -botWidth / 2, Y, botWidth))
              rtnPolys.Polygons(1).LevelZ = OffsetZ
              rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            Case RALDARENBeamSectionTypes.Tee
              rtnPolys = New sPolygons2D(2)
              ' Tee top polygon: full TopB when the piece is flagged not alive, WebT when it is
              ' alive.
              If fillCont = True Then
                topWidth = XSRange(i).XS.TopB
                botWidth = XSRange(i).XS.BotB
              Else
                topWidth = XSRange(i).XS.WebT
                botWidth = XSRange(i).XS.BotB
              End If
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(X, -topWidth / 2, Y, topWidth))
              rtnPolys.Item(2) = New sPolygon2D(New sRectangle2D(X, -botWidth / 2, Y, botWidth))
              rtnPolys.Polygons(1).LevelZ = OffsetZ
              rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            Case RALDARENBeamSectionTypes.LSection, RALDARENBeamSectionTypes.angle
              rtnPolys = New sPolygons2D(2)
              If fillCont = True Then
                topWidth = XSRange(i).XS.TopB
                botWidth = XSRange(i).XS.BotB
              Else
                topWidth = XSRange(i).XS.WebT
                botWidth = XSRange(i).XS.BotB
              End If
              ' The L top rectangle is shifted so its edge lines up with one web edge. Example:
              ' top 30 and bottom 12 give the flange -24 to 6 and the web -6 to 6, sharing the
              ' edge at 6.
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(X, -(topWidth - botWidth / 2), Y, topWidth))
              rtnPolys.Item(2) = New sPolygon2D(New sRectangle2D(X, -botWidth / 2, Y, botWidth))
              rtnPolys.Polygons(1).LevelZ = OffsetZ
              rtnPolys.Polygons(2).LevelZ = OffsetZ - xs.XS.Depth
            Case RALDARENBeamSectionTypes.Upturn
              rtnPolys = New sPolygons2D(2)
              topWidth = XSRange(i).XS.TopB
              botWidth = XSRange(i).XS.BotB
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(X, -topWidth / 2, Y, topWidth))
              rtnPolys.Item(2) = New sPolygon2D(New sRectangle2D(X, -botWidth / 2, Y, botWidth))
              rtnPolys.Polygons(1).LevelZ = OffsetZ
              ' Upturn places the bottom polygon at OffsetZ and the other at OffsetZ + Depth -
              ' TopT, as in the curved case.
              rtnPolys.Polygons(2).LevelZ = OffsetZ + xs.XS.Depth - xs.XS.TopT
            Case RALDARENBeamSectionTypes.Rib
          End Select
          ' Each piece's polygons are appended, so the result holds two polygons per drawn
          ' sub-line.
          If rtnPolys.Count > 0 Then polys1.Add(rtnPolys)
        Next

      Next
    End If
SkipAdd:
    ' Rotating before moving undoes the earlier move-then-rotate; swapping the order would turn
    ' the shapes about the world origin instead of Pt1.
    polys1.Rotate(-ang)
    polys1.Move(CLine.Pt1.X, CLine.Pt1.Y)

    Return polys1

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns the shape of the steel webs this beam in plan</summary>
  Public Function GetWebPolygonsInPlan() As sPolygons2D
    '---------------------------------------------------------------------------------------------------------
    Dim polys1 As New sPolygons2D
    Dim rtnPolys As New sPolygons2D
    Dim p1Off As Double
    Dim p2Off As Double
    Dim topWidth As Double
    Dim botWidth As Double
    Dim len As Double
    Dim ang As Double
    Dim cnt As Integer
    Dim tVal As Double

    ' Same sampling spacing rule as GetPolygonsInPlan.
    tVal = cApp.Tol.MeshLength
    If tVal = 0.0# Then tVal = 24.0#
    ang = CLine.AngleDeg
    cnt = XSRange.GetUpperBound(0)
    ' One pass per range. StartOffset applies only to range 1 and EndOffset only to the last
    ' range; InSlabLins are not split here.
    For i As Integer = 1 To cnt
      If i = 1 Then
        p1Off = StartOffset
      Else
        p1Off = 0.0#
      End If
      If i = cnt Then
        p2Off = EndOffset
      Else
        p2Off = 0.0#
      End If
      With XSRange(i)
        rtnPolys = New sPolygons2D(0)
        Select Case XSRange(i).XS.SectionType
          Case RALDARENBeamSectionTypes.Rectangular
            rtnPolys = New sPolygons2D(1)
            botWidth = .XS.BotB
            ' A rectangular section with no bottom width falls back to its top width for the web.
            If botWidth = 0.0# Then botWidth = .XS.TopB
            ' The curved path follows the whole curve at the web width and brings it into the
            ' local frame, like GetPolygonsInPlan.
            If Beams.Count = 1 And Beams.Item(1).CLine.HasCurve = True Then
              Dim bm As sSDRCBeam
              bm = Beams.Item(1)
              Dim p3ds As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
              Dim pln As New sPolyLine2D(p3ds.Points)
              pln = pln.GetDoubleOffsetPLine(botWidth)
              rtnPolys.Item(1) = New sPolygon2D(pln.Points.Points)
              rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
              rtnPolys.Polygons(1).Rotate(ang)
            Else
              ' Straight webs are rectangles from X1 - p1Off with length Length + p1Off + p2Off,
              ' centred on the axis.
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(.X1 - p1Off, -botWidth / 2, .Length + p1Off + p2Off, botWidth))
            End If
            rtnPolys.Polygons(1).LevelZ = OffsetZ - .XS.Depth
          ' Tee and L webs both use BotB, so they are centred on the axis at the bottom level.
          Case RALDARENBeamSectionTypes.Tee, RALDARENBeamSectionTypes.LSection
            rtnPolys = New sPolygons2D(1)
            topWidth = XSRange(i).XS.BotB
            botWidth = XSRange(i).XS.BotB
            If Beams.Count = 1 And Beams.Item(1).CLine.HasCurve = True Then
              Dim bm As sSDRCBeam
              bm = Beams.Item(1)
              Dim p3ds As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
              Dim pln As New sPolyLine2D(p3ds.Points)
              pln = pln.GetDoubleOffsetPLine(topWidth)
              rtnPolys.Item(1) = New sPolygon2D(pln.Points.Points)
              rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
              rtnPolys.Polygons(1).Rotate(ang)
            Else
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(.X1 - p1Off, -topWidth / 2, .Length + p1Off + p2Off, topWidth))
            End If
            rtnPolys.Polygons(1).LevelZ = OffsetZ - .XS.Depth
          ' For Upturn sections, the straight case makes two rectangles from TopB and BotB, with
          ' levels set as in GetPolygonsInPlan.
          Case RALDARENBeamSectionTypes.Upturn
            rtnPolys = New sPolygons2D(2)
            topWidth = XSRange(i).XS.TopB
            botWidth = XSRange(i).XS.BotB
            If Beams.Count = 1 And Beams.Item(1).CLine.HasCurve = True Then
              Dim bm As sSDRCBeam
              bm = Beams.Item(1)
              Dim p3ds As sPoints2D = bm.CLine.CurveSegment().GetGeneratedPoints(tVal)
              Dim pln As New sPolyLine2D(p3ds.Points)
              pln = pln.GetDoubleOffsetPLine(topWidth)
              rtnPolys.Item(1) = New sPolygon2D(pln.Points.Points)
              rtnPolys.Polygons(1).Move(-CLine.Pt1.X, -CLine.Pt1.Y)
              rtnPolys.Polygons(1).Rotate(ang)
            Else
              rtnPolys.Item(1) = New sPolygon2D(New sRectangle2D(.X1 - p1Off, -topWidth / 2, .Length + p1Off + p2Off, topWidth))
              rtnPolys.Item(2) = New sPolygon2D(New sRectangle2D(.X1 - p1Off, -botWidth / 2, .Length + p1Off + p2Off, botWidth))
            End If
            rtnPolys.Polygons(1).LevelZ = OffsetZ
            rtnPolys.Polygons(2).LevelZ = OffsetZ + .XS.Depth - .XS.TopT
          ' Angle and Rib sections add no web polygon.
          Case RALDARENBeamSectionTypes.angle
          Case RALDARENBeamSectionTypes.Rib
        End Select
        If rtnPolys.Count > 0 Then polys1.Add(rtnPolys)
      End With
    Next
    polys1.Rotate(-ang)
    polys1.Move(CLine.Pt1.X, CLine.Pt1.Y)
    Return polys1

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns the shape of this beam in section at the passed in location</summary>
  Public Function GetPolygonsInSection(ByVal inLine As sLine2D, ByVal inSlabOls As sSDSlabOutlines) As sPolygons2D
    '---------------------------------------------------------------------------------------------------------
    'this assumes that the inLine is orthogonal to this ContBeam
    Dim ang As Double
    Dim isctPts() As sPoint2D
    Dim isLn As sLine2D
    Dim xsCenter As sPoint2D
    Dim Polys As sPolygons2D
    Dim seg As sLine2D
    Dim tmpLine As sLine2D
    Dim polysInSec As sPolygons2D
    Dim dist As Double
    Dim botDist As Double
    Dim rotAng As Double
    Dim yVal As Double
    Dim seg2 As sLine2D
    Dim intType As LineLineChecks
    Dim scaleVal As Double = 0.0#
    Dim pLn As sPolyLine2D
    Dim pgs As sPoints2D

    'this function works in 2 parts
    'first if the cont beam is made up of 1 beam and that beam is a 
    'the second part works with groups of cont beams that are made up of more than 1 line
    ang = inLine.AngleDeg
    ' SegmentIntersection2D fills this buffer, and the code reads the crossing point from index 1.
    ReDim isctPts(0)
    polysInSec = New sPolygons2D(0)

    'rotate the input line into plan view
    'this way you don;t have to build the ang polys  from scratch
    'scroll the input line back to sX=0 and sY=0
    isLn = inLine.Duplicate
    ' The copy keeps the caller's inLine unchanged while the frame is built.
    isLn.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
    isLn.Rotate(ang)
    'only run the single line code at this time
    If Beams.Count = 1 And Beams.Item(1).CLine.HasCurve = True Then
      If XSRange IsNot Nothing Then
        If XSRange.GetUpperBound(0) > 0 Then
          ' The curve is sampled at the mesh length, or 24 when that is zero, the same spacing the
          ' plan builder uses.
          Dim tmpVal As Double = cApp.Tol.MeshLength
          If tmpVal = 0.0# Then tmpVal = 24.0#
          Dim bm As sSDRCBeam
          bm = Beams.Item(1)
          pgs = bm.CLine.CurveSegment().GetGeneratedPoints(tmpVal)
          pLn = New sPolyLine2D(pgs.Points)
          ' The sampled curve is brought into the cut's frame so each chord can be tested against
          ' the cut along X.
          pLn.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
          pLn.Rotate(ang)

          ' Each chord crossed by the cut adds its own section, so a cut that crosses the curve
          ' twice gives two sections.
          For j As Integer = 1 To pLn.Points.Count - 1
            seg = New sLine2D(pLn.Points.Item(j), pLn.Points.Item(j + 1))
            intType = mVectors.SegmentIntersection2D(seg, isLn, isctPts)
            If intType = LineLineChecks.Intersect Then
              Dim isMid As Boolean = True
              ' isMid is True, so GetPolygons always receives False here, and XSRange(1) is the
              ' only section used on a curve.
              Polys = XSRange(1).XS.GetPolygons(Not isMid)

              ' The angle is measured between the cut and the crossed chord, so it follows the
              ' curve's local direction.
              ang = mVectors.AngleBetweenLinesIn2D(isLn, seg, True)
              ang = Math.Abs(cApp.RadToDegDouble(ang))

              ' Oblique cuts widen the section by 1/cos of the skew from square. Example: a 60
              ' degree angle gives a skew of 30 and a scale of about 1.155; a square cut gives 1.
              If Math.Abs(ang) > 10.0# Then
                ang = Math.Abs(90.0# - ang)
                scaleVal = 1.0# / Math.Cos(cApp.DegToRadDouble(ang))
              Else
                ' Below 10 degrees the secant would pass about 5.76, so the stretch is held at 5.
                scaleVal = 5.0#
              End If

              ' Only the horizontal direction is stretched; depths stay true.
              Polys.Scale(scaleVal, 1.0#)
              ' The shape is placed at the crossing's X along the cut and half the depth below
              ' OffsetZ.
              yVal = OffsetZ - XSRange(1).XS.Depth / 2.0#
              Polys.Move(isctPts(1).X, yVal)
              ' A duplicate is added, so each crossing keeps its own shapes.
              polysInSec.Add(Polys.Duplicate())
            End If
          Next
        End If
      End If
    Else
      ' The straight case puts a copy of CLine into the cut's frame so the crossing and the
      ' distance along the beam can be found.
      seg = CLine.Duplicate()
      seg.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
      seg.Rotate(ang)

      ' When the cut does not cross the beam, the empty collection is returned.
      intType = mVectors.SegmentIntersection2D(seg, isLn, isctPts)
      If intType = LineLineChecks.Intersect Then
        'move the input line to the x intercept
        '  always check that A you are looking at the right range
        'and B you find the right side of the range
        dist = seg.Pt1.DistanceFromPoint(isctPts(1))
        ' The distance from the transformed Pt1 equals the distance along CLine, because moving
        ' and rotating keep lengths; it picks the first range whose X1 to X2 holds it.
        For i As Integer = 1 To XSRange.GetUpperBound(0)
          If dist >= XSRange(i).X1 And dist <= XSRange(i).X2 Then
            Dim alive As Boolean
            alive = True
            'loop throught the insecLins to see if this line goes through something we want to hide
            'and if so call up the polygons to not draw the mid plane
            For j As Integer = 1 To XSRange(i).InSlabLins.Count
              ' The first sub-line covering the distance decides the flag; if none covers it,
              ' alive stays True.
              If dist >= (XSRange(i).InSlabLins(j).Pt1.X) And dist <= (XSRange(i).InSlabLins(j).Pt2.X) Then
                alive = XSRange(i).InSlabLins(j).IsAlive
                Exit For
              End If
            Next
            ' GetPolygons gets True where the cut falls on a sub-line flagged not alive and False
            ' elsewhere. This matches the plan builder's full top flange off those sub-lines.
            polysInSec = XSRange(i).XS.GetPolygons(Not alive)

            '2 - get the cos of the angle between the two lines
            ang = mVectors.AngleBetweenLinesIn2D(inLine, Me.CLine, True)
            ang = Math.Abs(cApp.RadToDegDouble(ang))

            If Math.Abs(ang) > 10.0# Then
              ang = Math.Abs(90.0# - ang)
              scaleVal = 1.0# / Math.Cos(cApp.DegToRadDouble(ang))
            Else
              scaleVal = 5.0#
            End If
            'adjust this by the cos of the angle between the line a nd the beam that we are looking down

            'applies to both cases
            polysInSec.Scale(scaleVal, 1.0#)
            '3 - rotate the section to look down the line
            yVal = OffsetZ - XSRange(i).XS.Depth / 2.0#
            ' Placement matches the curved case: crossing X along the cut, half the depth below
            ' OffsetZ.
            polysInSec.Move(isctPts(1).X, yVal)
            ' Only the first matching range is used; at a shared boundary the lower-index range
            ' wins.
            Exit For
            'now we should have firstloc on the correct line as well as the section depth

          End If
        Next
      End If
    End If
    Return polysInSec
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns the shape of this beam in section at the passed in location</summary>
  Public Function GetPolygonsInElevation(ByVal inLine As sLine2D, ByVal inViewDepth As Double, ByVal inExtL As Double, ByVal inExtR As Double) As sPolygons2D
    '---------------------------------------------------------------------------------------------------------
    Dim oSt As Double
    Dim oEnd As Double
    Dim p As sPolygons2D
    p = New sPolygons2D(0)
    ' The current offsets are saved, replaced by the requested end extensions for the call, and
    ' restored afterwards, so the stored values end unchanged.
    oSt = StartOffset
    oEnd = EndOffset
    StartOffset = inExtL
    EndOffset = inExtR
    ' The two-argument overload reads StartOffset and EndOffset through GetPolygonsInPlan, which
    ' is how the extensions take effect.
    p = GetPolygonsInElevation(inLine, inViewDepth)
    StartOffset = oSt
    EndOffset = oEnd
    Return p
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns the shape of this beam in section at the passed in location</summary>
  Public Function GetPolygonsInElevation(ByVal inLine As sLine2D, ByVal inViewDepth As Double) As sPolygons2D
    '---------------------------------------------------------------------------------------------------------
    Dim ang As Double
    Dim len As Double
    Dim clPnt1 As sPoint2D
    Dim clPnt2 As sPoint2D
    Dim newLine As sLine2D
    Dim secPolys As sPolygons2D
    Dim secMin As Double
    Dim secTop As Double
    Dim secBot As Double
    Dim isPnt1in As Boolean
    Dim isPnt2in As Boolean
    Dim d As Double
    Dim clLine As sLine2D
    Dim seg As sLine2D
    Dim topT As Double

    'this gets called by the section view ( boundsPolyLine2D) and the model view as well
    'the problem is that for section views , the beam segment polys are clipped by the outline of the slab

    ang = inLine.AngleDeg
    len = inLine.Length
    clLine = CLine.Duplicate()
    secPolys = New sPolygons2D(0)
    Dim isUpturn As Boolean = False
    ' The first range gives the half bottom width, depth and top thickness; if reading it fails,
    ' the beam is treated as 12 deep with a zero near limit.
    Try
      secMin = -XSRange(1).XS.BotB / 2
      secBot = -XSRange(1).XS.Depth
      topT = -XSRange(1).XS.TopT
      If XSRange(1).XS.SectionType = RALDARENBeamSectionTypes.Upturn Then isUpturn = True
    Catch ex As Exception
      secMin = 0.0#
      secBot = -12
    End Try

    ' The beam centreline is brought into the view frame so its span and distance from the view
    ' line can be tested.
    clLine.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
    clLine.Rotate(ang)
    'if the first point compares to x=0 or if the length of the line and the second element...
    If clLine.Pt1.X < len And clLine.Pt2.X > 0.0# OrElse
            clLine.Pt1.X <= 0.0# And clLine.Pt2.X > 0.0# Then
      ' The beam is drawn only when one of its ends lies in front of the view line, between the
      ' negative half bottom width and inViewDepth; this follows the span check on the line above.
      If clLine.Pt1.Y > secMin And clLine.Pt1.Y < inViewDepth _
                  OrElse clLine.Pt2.Y > secMin And clLine.Pt2.Y < inViewDepth Then
        ' The full plan outline is reused: an empty slab outline set is passed, and it already
        ' includes any start and end offsets.
        secPolys = GetPolygonsInPlan(New sSDSlabOutlines(0))
        If secPolys.Count > 0 Then

          '2 - Move and  rotate the section to look down the line
          secPolys.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
          ' After the move and rotate, the plan polygons sit in the view frame, where their
          ' extents along X give the elevation breaks.
          secPolys.Rotate(ang)
          Dim bndPts As sPoints2D
          ' Each polygon reports its points on the X axis; duplicates are removed so shared
          ' corners do not make zero-length pieces.
          For i As Integer = 1 To secPolys.Count
            bndPts.Add(secPolys(i).GetVisiblePointsOnXAxis)
          Next
          bndPts.RemoveDuplicates()
          Dim pcnt As Integer = bndPts.Count
          If pcnt > 0 Then
            ' The polygon list is rebuilt from the points, one piece for each pair of neighbouring
            ' points.
            ReDim secPolys.Polygons(0 To pcnt - 1)
            For j As Integer = 1 To pcnt - 1
              ' Each piece spans the depth from secBot up to 0. Example: points at 10, 40 and 70
              ' give two pieces, 10 to 40 and 40 to 70, each Depth deep below zero.
              secPolys.Polygons(j).MakeFromLineAlongX(New sLine2D(bndPts(j), bndPts(j + 1)), secBot, 0.0#, False)
              ' Upturn pieces are lifted by the distance between secBot and -TopT. Example: Depth
              ' 24 and TopT 6 lift by 18, so the piece spans -6 to 18.
              If isUpturn = True Then
                secPolys.Polygons(j).Move(0.0#, Math.Abs(secBot - topT))
              End If
              ' The level offset is applied last, after the pieces are lifted for an Upturn
              ' section.
              If OffsetZ <> 0.0# Then
                secPolys.Polygons(j).Move(0.0#, Me.OffsetZ)
              End If
            Next
          End If
        End If
      End If
    End If

    'return the polys in the best shape
    Return secPolys

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>updates the xs range list when used with slabs </summary>
  Public Sub UpdateXSRangeForSlabs(ByVal inMod As sSDModel)
    '---------------------------------------------------------------------------------------------------------
    'this sub takes in the model and gets a list of the slab outlines, openings,
    'and waffle pans for beams and openings and goes  through each sdwrange and creates a
    'line segment that will have an start offset of x and length of y
    '(the insec lines will kick back the mid lie, in slab, stuff )
    Dim cnt As Integer
    Dim rng As sSDXSRange
    Dim xVal1 As Double
    Dim xVal2 As Double
    Dim sg As sLine2D
    Dim isCt As Integer
    Dim sctLins() As sLine2D
    ' Ranges are processed in order; each range's InSlabLins is replaced, not added to.
    cnt = XSRange.GetUpperBound(0)
    Dim ang As Double
    Dim po As sPolygons2D
    ' The beam angle is used to take each range segment to world coordinates and its pieces back
    ' again.
    ang = CLine.AngleDeg()
    po = New sPolygons2D

    Dim pcnt As Integer
    Dim pg As sPolygon2D
    Dim sl As sSDSlabOutline
    Dim wfl As sSDWaffleOutline
    Dim op As sSDOpeningOutline
    Dim sgtLins As sLines2D
    'go through and temp add all the pololys into the iterator poly

    For j As Integer = 1 To inMod.Slabs.Count
      ' Slabs and waffles are added as solid regions and openings as holes; copies are used so the
      ' model's polygons keep their own flags.
      sl = inMod.Slabs.Item(j)
      pg = sl.MidPlane.Duplicate()
      pg.IsHole = False
      po.Add(pg)
    Next

    ' Waffle mid-planes count as slab area, just like slabs.
    For j As Integer = 1 To inMod.Waffles.Count
      wfl = inMod.Waffles.Item(j)
      pg = wfl.MidPlane.Duplicate()
      pg.IsHole = False
      po.Add(pg)
    Next

    ' Openings are added after all solids, which lets the hole test in the loop below override a
    ' solid match.
    For j As Integer = 1 To inMod.Openings.Count
      op = inMod.Openings.Item(j)
      pg = op.MidPlane.Duplicate()
      pg.IsHole = True
      po.Add(pg)
    Next

    Dim segs As sLines2D
    ' All edges of every region are gathered once and reused to cut each range.
    segs = po.GetLines()

    For i As Integer = 1 To cnt
      rng = Me.XSRange(i)
      ' The range starts as a segment on the local X axis and is moved into world coordinates, the
      ' reverse of the plan builder's transform.
      sg = New sLine2D(rng.X1, 0.0#, rng.X2, 0.0#)
      sg.Rotate(-ang)
      sg.Move(CLine.Pt1.X, CLine.Pt1.Y)
      ' Cutting at every region edge leaves each piece wholly inside or outside each region, so
      ' testing its midpoint is enough.
      sgtLins = sg.DevideByLines(segs)
      'no need to return the nethods as the sLines2D are their own arrays
      'now loop through the segs and see if the midpoint is inside a slab poly
      For j As Integer = 1 To sgtLins.Count
        ' Pieces start not alive. A solid region containing the midpoint sets alive, and a hole
        ' containing it clears alive and stops the search; holes come last, so an opening inside a
        ' slab wins.
        sgtLins.Lines(j).Alive = False
        For k As Integer = 1 To po.Count
          If po.Item(k).IsHole = True Then
            If po.Item(k).CheckPointInside(sgtLins.Item(j).GetMidPoint) Then
              sgtLins.Lines(j).Alive = False
              Exit For
            End If
          Else
            If po.Item(k).CheckPointInside(sgtLins.Item(j).GetMidPoint) Then
              sgtLins.Lines(j).Alive = True
            End If
          End If
        Next
      Next
      ' Pieces are taken back to the local frame so their X values are distances along the beam,
      ' the form the plan and section builders compare against.
      sgtLins.Move(-CLine.Pt1.X, -CLine.Pt1.Y)
      sgtLins.Rotate(ang)
      ' Sorting by start X lets the builders find the first and last sub-lines for the end offsets
      ' and match distances in order.
      sgtLins.SortByStartPOint("X")
      XSRange(i).InSlabLins = sgtLins
    Next


  End Sub

  '---------------------------------------------------------------------------------------------------------
  '''<summary>tries to return the width of the section top flange at the passed in location</summary>
  Public Function XSTopWidthForDist(ByVal inX As Double) As Double
    '---------------------------------------------------------------------------------------------------------
    Dim rtnVal As Double
    Dim cnt As Integer
    cnt = XSRange.GetUpperBound(0)
    Dim tol As Double
    ' The matching tolerance is 100 times the point-merge tolerance. Example: a merge tolerance of
    ' 0.001 gives 0.1, so a distance of 100.05 still matches a range ending at 100.
    tol = cApp.Tol.PointMerge * 100
    ' With no ranges the result stays 0.
    If cnt > 0 Then
      ' Distances before the first range or past the last use that end range's value, so
      ' extensions beyond the ends still get a width.
      If inX < XSRange(1).X1 Then
        rtnVal = XSRange(1).XS.TopB
      ElseIf inX > XSRange(cnt).X2 Then
        rtnVal = XSRange(cnt).XS.TopB
      Else
        ' Ranges are checked in order and the first one that holds the distance, widened by the
        ' tolerance, wins, so a shared boundary goes to the lower index. A gap wider than twice
        ' the tolerance gives 0.
        For i As Integer = 1 To cnt
          If (inX + tol) >= XSRange(i).X1 And (inX - tol) <= XSRange(i).X2 Then
            rtnVal = XSRange(i).XS.TopB
            Exit For
          End If
        Next
      End If
    End If
    Return rtnVal

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>tries to return the width of the bottom flange at the passed in location</summary>
  Public Function XSBotWidthForDist(ByVal inX As Double) As Double
    '---------------------------------------------------------------------------------------------------------
    Dim rtnVal As Double
    Dim cnt As Integer
    cnt = XSRange.GetUpperBound(0)
    Dim tol As Double
    ' Same end-range and tolerance rules as XSTopWidthForDist, applied to the bottom width.
    tol = cApp.Tol.PointMerge * 100
    If cnt > 0 Then
      If inX < XSRange(1).X1 Then
        rtnVal = XSRange(1).XS.BotB
      ElseIf inX > XSRange(cnt).X2 Then
        rtnVal = XSRange(cnt).XS.BotB
      Else
        For i As Integer = 1 To cnt
          If (inX + tol) >= XSRange(i).X1 And (inX - tol) <= XSRange(i).X2 Then
            rtnVal = XSRange(i).XS.BotB
            Exit For
          End If
        Next
      End If
    End If
    Return rtnVal

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>tries to return the width of the section web at the passed in location
  ''' applies to steel T shapes</summary>
  Public Function XSWebWidthForDist(ByVal inX As Double) As Double
    '---------------------------------------------------------------------------------------------------------
    Dim rtnVal As Double
    Dim cnt As Integer
    cnt = XSRange.GetUpperBound(0)
    Dim tol As Double
    tol = cApp.Tol.PointMerge * 100
    If cnt > 0 Then
      If inX < XSRange(1).X1 Then
        ' The web width is capped by the bottom width, so it is never wider than the bottom
        ' flange.
        rtnVal = Math.Min(XSRange(1).XS.WebT, XSRange(1).XS.BotB)
      ElseIf inX > XSRange(cnt).X2 Then
        rtnVal = Math.Min(XSRange(cnt).XS.WebT, XSRange(cnt).XS.BotB)
      Else
        For i As Integer = 1 To cnt
          If (inX + tol) >= XSRange(i).X1 And (inX - tol) <= XSRange(i).X2 Then
            rtnVal = Math.Min(XSRange(i).XS.WebT, XSRange(i).XS.BotB)
            Exit For
          End If
        Next
      End If
    End If
    Return rtnVal

  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>tries to return the section depth at the passed in location</summary>
  Public Function XSDepthForDist(ByVal inX As Double) As Double
    '---------------------------------------------------------------------------------------------------------
    Dim rtnVal As Double
    Dim cnt As Integer
    ' Same end-range and tolerance rules as the width lookups, applied to the depth.
    cnt = XSRange.GetUpperBound(0)
    Dim tol As Double
    tol = cApp.Tol.PointMerge * 100
    If cnt > 0 Then
      If inX < XSRange(1).X1 Then
        rtnVal = XSRange(1).XS.Depth
      ElseIf inX > XSRange(cnt).X2 Then
        rtnVal = XSRange(cnt).XS.Depth
      Else
        For i As Integer = 1 To cnt
          If (inX + tol) >= XSRange(i).X1 And (inX - tol) <= XSRange(i).X2 Then
            rtnVal = XSRange(i).XS.Depth
            Exit For
          End If
        Next
      End If
    End If
    Return rtnVal
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>tries to return the section at the passed in location</summary>
  Public Function XSForDist(ByVal inX As Double) As sSDBeamXS
    '---------------------------------------------------------------------------------------------------------
    Dim cnt As Integer
    cnt = XSRange.GetUpperBound(0)
    Dim tol As Double
    tol = cApp.Tol.PointMerge * 100
    If cnt > 0 Then
      ' Same lookup, but it returns the section itself. When the distance falls in a gap or there
      ' are no ranges, the function ends without a Return and gives the type's default value.
      If inX < XSRange(1).X1 Then
        Return XSRange(1).XS
      ElseIf inX > XSRange(cnt).X2 Then
        Return XSRange(cnt).XS
      Else
        For i As Integer = 1 To cnt
          If (inX + tol) >= XSRange(i).X1 And (inX - tol) <= XSRange(i).X2 Then
            Return XSRange(i).XS
          End If
        Next
      End If
    End If
  End Function

  '--------------------------------------------------------------------------------------------
  '''<summary>returns the high and low range of the xs depth at this location </summary>
  Public Function XSDepthRange() As sBounds1D
    '--------------------------------------------------------------------------------------------
    Dim rtnVal As New sBounds1D(0.0#)
    ' Each range adds Depth plus Depth2 to the bounds set up by the sBounds1D(0.0#) constructor.
    For i As Integer = 1 To XSRange.GetUpperBound(0)
      rtnVal.UpdateFromValue(XSRange(i).XS.Depth + XSRange(i).XS.Depth2)
    Next
    Return rtnVal

  End Function

  '--------------------------------------------------------------------------------------------
  '''<summary>returns the high and low range of the xs depth at this location </summary>
  Public Function XSBotWidthRange() As sBounds1D
    '--------------------------------------------------------------------------------------------
    Dim rtnVal As New sBounds1D(0.0#)
    For i As Integer = 1 To XSRange.GetUpperBound(0)
      ' Each range adds its bottom width to bounds set up the same way.
      rtnVal.UpdateFromValue(XSRange(i).XS.BotB)
    Next
    Return rtnVal

  End Function

  '--------------------------------------------------------------------------------------------
  '''<summary>updates the passed in bounds by the cline values</summary>
  Public Sub UpdatePlanBounds(ByRef inBound As sBounds2D)
    '--------------------------------------------------------------------------------------------
    CLine.UpdateBounds(inBound)
    For i As Integer = 1 To XSRange.GetUpperBound(0)
      Dim rng As sSDXSRange = XSRange(i)
    Next

  End Sub

  '---------------------------------------------------------------------------------------------------------
  '''<summary>reads the data from file</summary>
  Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
    '---------------------------------------------------------------------------------------------------------
    ReDim XSRange(0)
    ' Each line is read until the end tag the caller gives; XSRange is reset to empty first, so a
    ' file with no XSRange node leaves zero ranges.
    While inFile.EOF = False
      inFile.ReadNextLine()
      ' Tag names are matched without regard to case because of Option Compare Text.
      Select Case inFile.TagText
        Case "ModelID"
          ModelID = inFile.ValString
        Case "IDName"
          IDName = inFile.ValString
        Case "Caption"
          Caption = inFile.ValString
        Case "StoryID"
          StoryID = inFile.ValInteger
        Case "GroupID"
          GroupID = inFile.ValInteger
        Case "OffsetZ"
          OffsetZ = inFile.ValDouble
        Case "Offset1"
          Offset1 = inFile.ValDouble
        Case "Offset2"
          Offset2 = inFile.ValDouble
        Case "StartOffset"
          StartOffset = inFile.ValDouble
        Case "EndOffset"
          EndOffset = inFile.ValDouble
        Case "IsMaster"
          IsMaster = inFile.ValBool
        Case "MasterID"
          MasterID = inFile.ValString
        Case "SimilarList"
          SimilarList = inFile.ValString
        Case "Pt1"
          ' Points are read as comma-separated doubles from the attributes, the X and Y pair the
          ' writer emits under PT1 and PT2.
          CLine.Pt1 = New sPoint2D(inFile.AttributesDouble(","))
        Case "Pt2"
          CLine.Pt2 = New sPoint2D(inFile.AttributesDouble(","))
        Case "MatProps"
          ' Each nested reader is given its node's end tag and reads up to it, so the outer loop
          ' resumes after the child node.
          MatProps.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "DsnPoints"
          DesignPts.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "SDRCBeams"
          Beams.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "ColsUpper"
          UpperCols.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "ColsLower"
          LowerCols.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "WallsUpper"
          UpperWalls.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "WallsLower"
          LowerWalls.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "MatProps"
          MatProps.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "SimilarCLines"
          SimilarCLines.ReadFromXML(inFile, inFile.TagTextEnd)
        Case "XSRange"
          ' The range block is read by ReadXSRangeFromXML, which relies on the order
          ' WriteXSRangeToXML uses.
          ReadXSRangeFromXML(inFile, inFile.TagTextEnd)
        ' Reaching the caller's end tag ends the read, leaving the file at that line for the
        ' parent reader.
        Case inEndTag
          Exit While
      End Select
    End While
  End Function

  '------------------------------------------------------------------------------
  '''<summary> Writes the data to the passed in file</summary>
  Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inTag As String) As Boolean
    '------------------------------------------------------------------------------
    'first pass in the var
    XMLTag = inTag

    With inFile
      ' The node is opened under the tag passed in, and child values are indented one level
      ' deeper.
      .WriteNodeStart(XMLTag, inTabs)
      .WriteValueLine("IDName", IDName, inTabs + 1)
      .WriteValueLine("Caption", Caption, inTabs + 1)
      .WriteValueLine("StoryID", StoryID, inTabs + 1)
      .WriteValueLine("GroupID", GroupID, inTabs + 1)
      .WriteValueLine("OffsetZ", cApp.DblToStr(OffsetZ), inTabs + 1)
      .WriteValueLine("Offset1", cApp.DblToStr(Offset1), inTabs + 1)
      .WriteValueLine("Offset2", cApp.DblToStr(Offset2), inTabs + 1)
      .WriteValueLine("StartOffset", cApp.DblToStr(StartOffset), inTabs + 1)
      .WriteValueLine("EndOffset", cApp.DblToStr(EndOffset), inTabs + 1)
      .WriteValueLine("IsMaster", IsMaster, inTabs + 1)
      .WriteValueLine("MasterID", MasterID, inTabs + 1)
      .WriteValueLine("SimilarList", SimilarList, inTabs + 1)
      ' Written as PT1 and PT2; because of Option Compare Text the reader's Pt1 and Pt2 cases
      ' still match.
      .WriteAttributeLine("PT1", inTabs + 1, New String() {"X", cApp.DblToStr(CLine.Pt1.X),
        "Y", cApp.DblToStr(CLine.Pt1.Y)})
      .WriteAttributeLine("PT2", inTabs + 1, New String() {"X", cApp.DblToStr(CLine.Pt2.X),
        "Y", cApp.DblToStr(CLine.Pt2.Y)})
      ' Child collections write their own nodes under fixed tags that ReadFromXML expects.
      MatProps.WriteToXML(inFile, inTabs + 1, "MatProps")
      DesignPts.WriteToXML(inFile, inTabs + 1, "DsnPoints")
      Beams.WriteToXML(inFile, inTabs + 1, "SDRCBeams")
      UpperCols.WriteToXML(inFile, inTabs + 1, "ColsUpper")
      LowerCols.WriteToXML(inFile, inTabs + 1, "ColsLower")
      UpperWalls.WriteToXML(inFile, inTabs + 1, "WallsUpper")
      LowerWalls.WriteToXML(inFile, inTabs + 1, "WallsLower")
      WriteXSRangeToXML(inFile, inTabs + 1, "XSRange")

      ' SimilarCLines takes its node tag from its XMLTag field, so the tag is set just before
      ' writing.
      SimilarCLines.XMLTag = "SimilarCLines"
      SimilarCLines.WriteToXML(inFile, inTabs + 1)

      ' The node is closed with the same tag it was opened with, which is what ReadFromXML looks
      ' for to stop.
      .WriteNodeEnd(XMLTag, inTabs)

    End With
  End Function

  '----------------------------------------------------------------------------
  '''<summary> Writes the data to the passed in file</summary>
  Private Function WriteXSRangeToXML(ByRef inFile As cXMLFile, inTabs As Integer, inTag As String) As Boolean
    '----------------------------------------------------------------------------
    If XSRange Is Nothing = False Then
      With inFile
        .WriteNodeStart("XSRange", inTabs)
        Dim cnt As Integer
        Dim cnt2 As Integer
        ' The count is written first because the reader sizes the array from it before any range
        ' values arrive.
        cnt = XSRange.GetUpperBound(0)
        .WriteValueLine("Count", cnt.ToString, inTabs + 1)
        For i As Integer = 1 To cnt
          ' Per range, the order is X1, X2, InSlabCount, each InSlabLine followed by its
          ' LinIsAlive, then the XSection node. The reader moves its range and line cursors on X1
          ' and InSlabLine.
          .WriteValueLine("X1", cApp.DblToStr(XSRange(i).X1), inTabs + 2)
          .WriteValueLine("X2", cApp.DblToStr(XSRange(i).X2), inTabs + 2)
          cnt2 = XSRange(i).InSlabLins.Count
          ' The sub-line count is written through DblToStr and read back with ValInteger.
          .WriteValueLine("InSlabCount", cApp.DblToStr(cnt2), inTabs + 2)
          For j As Integer = 1 To cnt2
            Dim ln As sLine2D
            ln = XSRange(i).InSlabLins(j)
            .WriteAttributeLine("InSlabLine", inTabs + 2, New String() {"P1X", cApp.DblToStr(ln.Pt1.X),
                "P1y", cApp.DblToStr(ln.Pt1.Y), "P2X", cApp.DblToStr(ln.Pt2.X), "P2y", cApp.DblToStr(ln.Pt2.Y)})
            ' The alive flag follows its line, so the reader applies it to the line just read.
            .WriteValueLine("LinIsAlive", ln.IsAlive.ToString, inTabs + 2)
          Next
          ' The section writes its own nested node, which the reader hands to the section's
          ' ReadFromXML.
          XSRange(i).XS.WriteToXML(inFile, inTabs + 2, "XSection")
        Next

        .WriteNodeEnd("XSRange", inTabs)
      End With
    End If
  End Function

  '----------------------------------------------------------------------------
  '''<summary>reads the data from file</summary>
  Public Function ReadXSRangeFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
    '----------------------------------------------------------------------------
    Dim xsCount As Integer
    xsCount = 0
    Dim itemCount As Integer
    itemCount = 0

    While inFile.EOF = False
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "Count"
          xsCount = inFile.ValInteger
          ' Count must come before any X1: it sizes the one-based array, for example Count 2 gives
          ' indexes 0 to 2, and the cursor is then reset so the first X1 fills index 1.
          ReDim XSRange(xsCount)
          xsCount = 0
        Case "X1"
          ' X1 moves the range cursor on, so X2, sub-lines and the section belong to the range
          ' whose X1 came most recently.
          xsCount += 1
          XSRange(xsCount).X1 = inFile.ValDouble
        Case "X2"
          XSRange(xsCount).X2 = inFile.ValDouble
        Case "InSlabCount"
          itemCount = inFile.ValInteger
          ' InSlabCount sizes that range's sub-lines and resets the line cursor, so each
          ' InSlabLine after it fills 1, 2 and so on.
          XSRange(xsCount).InSlabLins = New sLines2D(itemCount)
          itemCount = 0
        Case "InSlabLine"
          itemCount += 1
          XSRange(xsCount).InSlabLins.Lines(itemCount) = New sLine2D(inFile.AttributesDouble(","))
        Case "LinIsAlive"
          ' The flag goes to the line most recently read within the current range.
          XSRange(xsCount).InSlabLins.Lines(itemCount).IsAlive = inFile.ValBool
        Case "XSection"
          ' The section reads its own node up to its end tag.
          XSRange(xsCount).XS.ReadFromXML(inFile, inFile.TagTextEnd)
        Case inEndTag
          Exit While
      End Select
    End While
  End Function

  '---------------------------------------------------------------------------------------------------------
  '''<summary>returns what the passed in object is compared to this one</summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
    '---------------------------------------------------------------------------------------------------------
    Dim rtn As ObjectCompareResults
    ' None is returned when the lengths or design point counts differ, and also when any
    ' exception, such as a failed cast, is caught.
    rtn = ObjectCompareResults.None   'default

    Try
      ' obj is converted to this structure type; if the conversion fails, the Catch leaves the
      ' result at None.
      Dim icb As sSDRCContBeam = obj
      Dim tol As sTolerances
      tol = cApp.Tol

      ' Lengths are compared with the application's equality helper, and the design point counts
      ' must match exactly.
      If cApp.IsEqual(CLine.Length(), icb.CLine.Length()) _
          AndAlso DesignPts.Count = icb.DesignPts.Count Then

        Dim nomatch As Boolean = False
        ' Ranges are compared one by one only when both beams have the same number of ranges;
        ' otherwise nomatch stays False.
        If XSRange.GetUpperBound(0) = icb.XSRange.GetUpperBound(0) Then
          For i As Integer = 1 To XSRange.GetUpperBound(0)
            ' The first range pair that does not match stops the loop and gives NoMatch.
            If cApp.CompareObjectsMatch(XSRange(i), icb.XSRange(i), False) = False Then
              nomatch = True : Exit For
            End If
          Next
        End If
        If nomatch = True Then
          rtn = ObjectCompareResults.NoMatch
        Else
          ' PartailMatch covers both equal ranges and a different number of ranges, once the
          ' length and point counts agree.
          rtn = ObjectCompareResults.PartailMatch
        End If
      End If
    Catch ex As Exception

    End Try

    Return rtn
  End Function 'CompareTo
End Structure
