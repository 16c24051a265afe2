' Models reinforced-concrete columns and walls as plan and elevation outlines, and reads and
' writes them as nested XML nodes. A column places its section's polygons in plan by a fixed chain
' of steps: a 90 degree turn, a cardinal-point shift, a mirror, the offsets, its own angle, and a
' move to its centre. The elevation and support methods reuse that plan outline after moving it
' into a cutting line's local frame, where X runs along the line and Y is depth from it.
' sSDRCColumns keeps columns in a 1-based array whose Count is the upper bound. Walls build a
' rectangle along their centre line and are cut by section or elevation lines the same way. Option
' Compare Text makes the XML tag matches in the Select Case blocks ignore letter case.
Option Compare Text

''' <summary>
''' One column: a cross-section placed at Center with a cardinal-point reference, two offsets, a
''' mirror flag and a plan angle in degrees; Height and Location decide whether its elevation
''' outline hangs below the level or stands above it.
''' </summary>
Public Structure sSDRCColumn
   Public ModelID As String
   Public IDName As String 'used with EDData to Identify the Panel
   Public Caption As String
   Public GroupID As Integer  'used in DXF
   Public SectionID As String
   Public Location As WallColLocationTypes
   Public Center As sPoint2D
   Public Height As Double
   Public XSection As sSDBeamXS
   Public Angle As Double
   Public CardinalPoint As SectionCardinalPoints
   Public Offset2 As Double
   Public Offset3 As Double
   Public Mirror2 As Boolean
   Public Mirror3 As Boolean
   Public Tag As String 'used for JSON

   Public Function Duplicate() As sSDRCColumn
      Duplicate = Me
   End Function


   Public Function GetPolygonsInPlan() As sPolygons2D

      ' The section is turned 90 degrees before its bounds are taken, so the cardinal point is
      ' found on the turned outline.
      Dim pg As sPolygons2D = XSection.GetPolygons(True)
      pg.Rotate(90)
      Dim b As New sBounds2D(0)
      pg.UpdateBounds(b)
      Dim p As sPoint2D = GetXsOffsetPoint(CardinalPoint, b)
      pg.Move(p.X, p.Y)
      ' Mirroring comes after the cardinal shift but before Offset2/Offset3 and the plan turn, so
      ' the offsets act in the column's unrotated axes and then turn with it.
      If Mirror2 Then pg.FlipAboutAxis(FlipAxisTypes.LocalX, True)
      pg.Move(Offset2, Offset3)
      ' A non-zero Angle converts to True; the turn is about the origin, which is the point the
      ' last move then carries onto Center.
      If Angle Then pg.Rotate(-Angle)
      pg.Move(Center.X, Center.Y)
      GetPolygonsInPlan = pg
   End Function

   ''' <summary>
   ''' Returns the shift that carries the chosen reference point (X, y) onto the bounds' midpoint,
   ''' as (MidX - X, MidY - y). For bounds X -5..5 and Y -10..10, BotLeft picks (-5, -10) and
   ''' returns (5, 10), which puts the bottom-left corner at the origin. The centre-type cases pick
   ''' (0, 0), so their shift is just the midpoint.
   ''' </summary>
   Private Function GetXsOffsetPoint(inCD As SectionCardinalPoints, inB As sBounds2D) As sPoint2D


      Dim X As Double = 0
      Dim y As Double = 0
      Select Case inCD
         ' For Tee and L sections the reference sits half a flange thickness in from MaxX, and for
         ' L also half a web thickness up from MinY; any other section type keeps (0, 0).
         Case SectionCardinalPoints.AxesIntersection 'special
            Select Case XSection.SectionType
               Case RALDARENBeamSectionTypes.Tee
                  X = inB.MaxX - XSection.TopT / 2
               Case RALDARENBeamSectionTypes.LSection
                  X = inB.MaxX - XSection.TopT / 2
                  y = inB.MinY + XSection.WebT / 2
            End Select
         Case SectionCardinalPoints.BotCenter
            X = 0
            y = inB.MinY
         Case SectionCardinalPoints.BotLeft
            X = inB.MinX
            y = inB.MinY
         Case SectionCardinalPoints.BotRight
            X = inB.MaxX
            y = inB.MinY
         Case SectionCardinalPoints.Centroid
            X = 0
            y = 0
         Case SectionCardinalPoints.MidCenter
            X = 0
            y = 0
         Case SectionCardinalPoints.MidLeft
            X = inB.MinX
            y = 0
         Case SectionCardinalPoints.MidRight
            X = inB.MaxX
            y = 0
         Case SectionCardinalPoints.ShearCenter
            X = 0
            y = 0
         Case SectionCardinalPoints.TopCenter
            X = 0
            y = inB.MaxY
         Case SectionCardinalPoints.TopLeft
            X = inB.MinX
            y = inB.MaxY
         Case SectionCardinalPoints.TopRight
            X = inB.MaxX
            y = inB.MaxY
      End Select
      X = inB.MidX - X
      y = inB.MidY - y
      GetXsOffsetPoint = New sPoint2D(X, y)
   End Function

   Public Function GetPolygonsInElevation(inLine As sLine2D, inViewDepth As Double) As sPolygons2D

      Dim ang As Double = inLine.AngleDeg
      Dim p As sPoint2D = Center
      Dim l As Double = inLine.Length
      Dim pg As New sPolygons2D(0)
      ' Moves Center into inLine's frame: after the shift by -Pt1 and the turn by the line angle,
      ' X is distance along the line and Y is depth in front of it.
      p.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
      p.Rotate(ang)
      Dim d As Double = XSection.Depth / 2
      ' The column is kept only if its centre lies between the line's ends, and between half the
      ' section depth behind the line and inViewDepth in front of it; otherwise the empty set is
      ' returned.
      If p.X >= 0 And p.X <= l Then
         If p.Y >= -d And p.Y <= inViewDepth Then
            Select Case XSection.SectionType
               Case RALDARENBeamSectionTypes.Circular
                  pg = GetPolygonsInPlan()
                  Dim b As New sBounds2D(0)
                  pg.UpdateBounds(b)
                  ' ReDim without Preserve clears the set, so a circular section is replaced by
                  ' one rectangle taken from its plan bounds.
                  ReDim pg.Polygons(1)
                  pg.Polygons(1) = New sPolygon2D(b.ToRectangle)
               Case Else
                  pg = GetPolygonsInPlan()
            End Select
            If pg.Count > 0 Then

               pg.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
               pg.Rotate(ang)
               ' Only the first polygon is used: its points visible on the X axis mark the breaks
               ' between elevation rectangles, each running from pts(i) to pts(i+1) and Height
               ' tall, so n points give n-1 rectangles.
               Dim pts As sPoints2D = pg(1).GetVisiblePointsOnXAxis
               Dim cn As Integer = pts.Count
               ReDim pg.Polygons(cn - 1)
               For i As Integer = 1 To cn - 1
                  pg.Polygons(i).MakeFromLineAlongX(New sLine2D(pts(i), pts(i + 1)), -Height / 2, Height / 2, False)
               Next i
               ' The rectangles are built centred on Y = 0, so this shift places them from -Height
               ' to 0 for a column below the level and from 0 to Height otherwise.
               If Location = WallColLocationTypes.Below Then
                  pg.Move(0, -Height / 2)
               Else
                  pg.Move(0, Height / 2)
               End If
            End If
         End If
      End If
      GetPolygonsInElevation = pg

   End Function

   ''' <summary>
   ''' Reads line by line until the tag equal to inEndTag or the end of the file. Unknown tags are
   ''' skipped, and a Location that does not parse as a WallColLocationTypes name falls back to
   ''' Below.
   ''' </summary>
   Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
      Dim v As String
      Dim holder As Exception = Nothing

      Do Until inFile.EOF
         inFile.ReadNextLine()
         v = inFile.TagText
         Select Case v
            Case "ModelID"
               ModelID = inFile.ValString
            Case "IDName"
               IDName = inFile.ValString
            Case "GroupID"
               GroupID = inFile.ValInteger
            Case "Caption"
               Caption = inFile.ValString
            ' Either tag name is accepted; the comma-separated attribute values go to the sPoint2D
            ' constructor, and WriteToXML writes them in X, Y order.
            Case "Center", "Point2D"
               Center = New sPoint2D(inFile.AttributesDouble(","))
            Case "SDBeamXS"
               ' The nested section reads up to its own closing tag, so this loop resumes after
               ' it.
               XSection.ReadFromXML(inFile, inFile.TagTextEnd)
            Case "Height"
               Height = inFile.ValDouble
            Case "Location"
               Try
                  Location = [Enum].Parse(GetType(WallColLocationTypes), inFile.ValString)
               Catch holder
                  Location = WallColLocationTypes.Below
               End Try

            Case inEndTag
               Exit Do

         End Select
      Loop
   End Function

   ''' <summary>
   ''' Writes the fields ReadFromXML recognises, plus Tag; the section is nested one level deeper
   ''' under SDBeamXS, the tag ReadFromXML hands to the section reader.
   ''' </summary>
   Public Function WriteToXML(ByRef inFile As cXMLFile,
                              inTabs As Integer,
                              inTag As String) As Boolean

      With inFile

         .WriteNodeStart(inTag, inTabs)
         .WriteValueLine("ModelID", ModelID, inTabs)
         .WriteValueLine("IDName", IDName, inTabs)
         .WriteValueLine("Caption", Caption, inTabs)
         .WriteValueLine("GroupID", GroupID, inTabs)
         .WriteValueLine("Tag", Tag, inTabs)
         .WriteValueLine("Height", cApp.DblToStr(Height), inTabs)
         .WriteValueLine("Location", Location.ToString, inTabs)
         .WriteAttributeLine("Center", inTabs + 1,
                            "X", cApp.DblToStr(Center.X),
                            "Y", cApp.DblToStr(Center.Y))
         XSection.WriteToXML(inFile, inTabs + 1, "SDBeamXS")
         .WriteNodeEnd(inTag, inTabs)
      End With
   End Function

End Structure

''' <summary>
''' Columns held in a 1-based array: slot 0 is allocated but not used by the loops, and Count is the
''' array's upper bound, or 0 when Items is Nothing.
''' </summary>
Public Structure sSDRCColumns

   Public IDName As String 'Stories/1/Beams/1/RCBeams/1
   Public Items() As sSDRCColumn

   ''' <summary>
   ''' New(3) allocates slots 0..3, so Count is 3 with three default columns.
   ''' </summary>
   Public Sub New(inCount As Integer)

      ReDim Items(inCount)
   End Sub

   Public Function Count() As Integer
      If Items IsNot Nothing Then Count = Items.GetUpperBound(0)
   End Function

   ''' <summary>
   ''' Grows the array by one with ReDim Preserve on each call and returns the new 1-based index.
   ''' </summary>
   Public Function Add([inPg] As sSDRCColumn) As Integer

      Add = Count() + 1
      ReDim Preserve Items(Add)
      Items(Add) = [inPg]
   End Function

   ''' <summary>
   ''' Index 0 passes the range check and reaches the unused slot. Out-of-range reads return a
   ''' default column and out-of-range writes are ignored; since the item is a structure, changing a
   ''' returned item leaves the array unchanged.
   ''' </summary>
   Default Public Property Item([Index] As Integer) As sSDRCColumn
      Get
         If ([Index] >= 0 AndAlso [Index] <= Count()) Then
            Item = Items([Index])
         Else
            Item = Nothing
         End If
      End Get
      Set(ByVal value As sSDRCColumn)
         If ([Index] >= 0 AndAlso [Index] <= Count()) Then
            Items([Index]) = value
         End If
      End Set
   End Property

   ''' <summary>
   ''' Only the centres move; each column's offsets, angle and section stay as they are.
   ''' </summary>
   Public Sub Move(inDx As Double,
                   inDy As Double)
      Dim cn As Integer = Count()
      For i As Integer = 1 To cn
         Items(i).Center.Move(inDx, inDy)
      Next i
   End Sub

   Public Sub Rotate(inVal As Double)
      ' The cosine and sine are worked out once and passed to every centre's Rotate.
      Dim cs As Double = Math.Cos(inVal / cApp.PI180)
      Dim sn As Double = Math.Sin(inVal / cApp.PI180)
      Dim cn As Integer = Count()
      For i As Integer = 1 To cn
         Items(i).Center.Rotate(cs, sn)
      Next i
   End Sub


   Public Function GetPolygonsInPlan() As sPolygons2D
      'Gets the SDBeamXS polygons in plan
      Dim pn As Integer = Count() * 4
      Dim cn As Integer
      Dim i As Integer
      ' Reserves four slots per column, fills them in column order and trims to the number filled;
      ' ParentID records the 1-based column index of each polygon.
      Dim b As New sPolygons2D(pn)
      Dim Slv As sPolygons2D
      pn = 0
      For i = 1 To Count()
         Slv = Items(i).GetPolygonsInPlan
         cn = Slv.Count
         For j As Integer = 1 To cn
            pn += 1
            b(pn) = Slv(j)
            b.Polygons(pn).ParentID = i
         Next j
      Next i
      ReDim Preserve b.Polygons(pn)
      GetPolygonsInPlan = b
   End Function

   ''' <summary>
   ''' Each point's IDName is set to the column's 1-based index, so points can be matched back to
   ''' Items.
   ''' </summary>
   Public Function GetCenterPoints() As sPoints2D
      Dim cn As Integer = Count()
      Dim b As New sPoints2D(cn)
      For i As Integer = 1 To cn
         b(i) = Items(i).Center
         b.Points(i).IDName = i
      Next i
      GetCenterPoints = b
   End Function

   ''' <summary>
   ''' The first plan polygon of each column is moved into inLine's frame, and its X bounds give the
   ''' support's start, middle and end along the line. No distance check is made, so every column
   ''' with a plan polygon yields a support, in column order.
   ''' </summary>
   Public Function GetSupportsAlongLine(inLine As sLine2D) As sSDBeamSupports
      'only the first visible support section for each beam is used
      Dim ang As Double = inLine.AngleDeg
      Dim j As Integer
      Dim bb As New sPolygons2D(Count)
      For i As Integer = 1 To Count()
         Dim pg As sPolygons2D = Items(i).GetPolygonsInPlan
         If pg.Count() > 0 Then
            j += 1
            bb(j) = pg(1)
         End If
      Next i
      ' Trims to the polygons found, which is fewer than Count when a column has no plan outline.
      ReDim Preserve bb.Polygons(j)
      bb.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
      bb.Rotate(ang)

      Dim cn As Integer = bb.Count
      Dim sups As New sSDBeamSupports(cn)
      For i As Integer = 1 To cn
         Dim b As New sBounds2D(0)
         bb(i).UpdateBounds(b)
         sups(i) = New sSDBeamSupport(b.MinX, b.MidX, b.MaxX, BeamSupportTypes.Column)
      Next i
      GetSupportsAlongLine = sups
   End Function

   ''' <summary>
   ''' Starts with ten slots and, when full, grows to ten past the needed index. Each RCColumn node
   ''' is read straight into its array slot, since an array element of a structure is changed in
   ''' place, and reaching inEndTag trims the array to the count read.
   ''' </summary>
   Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
      Dim v As String
      Dim bn As Integer = 10
      Dim i As Integer
      ReDim Items(bn)
      i = 0
      Do While Not inFile.EOF
         inFile.ReadNextLine()
         v = inFile.TagText
         Select Case v
            Case "RCColumn"
               i = i + 1
               If i > Items.GetUpperBound(0) Then ReDim Preserve Items(i + 10)
               Items(i).ReadFromXML(inFile, inFile.TagTextEnd)
            Case inEndTag
               ReDim Preserve Items(i)
               Exit Do
         End Select
      Loop
   End Function

   ''' <summary>
   ''' Each column goes under the RCColumn tag that ReadFromXML looks for, one tab deeper than the
   ''' list node.
   ''' </summary>
   Public Function WriteToXML(ByRef inFile As cXMLFile,
                              inTabs As Integer,
                              inTag As String) As Boolean
      Dim cn As Integer = Count()
      With inFile
         .WriteNodeStart(inTag, inTabs)
         For i As Integer = 1 To cn
            Items(i).WriteToXML(inFile, inTabs + 1, "RCColumn")
         Next
         .WriteNodeEnd(inTag, inTabs)
      End With
   End Function

End Structure

''' <summary>
''' One wall: a centre line in plan with Thickness across it and Height above or below ZOffset, as
''' Location says.
''' </summary>
Public Structure sSDRCWall
   Public ModelID As String
   Public IDName As String 'used with EDData to Identify the Panel
   Public Caption As String
   Public GroupID As Integer  'used in DXF
   Public SectionID As String

   Public Location As WallColLocationTypes
   Public CLine As sLine2D
   Public Height As Double
   Public Thickness As Double
   Public ZOffset As Double
   Public Tag As String 'used for JSON

   ''' <summary>
   ''' Takes the panel's greatest thickness as the wall thickness.
   ''' </summary>
   Public Sub New(inPnl As sEDWallPanel)

      CLine = inPnl.CLine
      Me.Height = inPnl.Height
      Me.Thickness = inPnl.MaxThickness
      Me.ZOffset = inPnl.ZOffset
   End Sub

   Public Function Duplicate() As sSDRCWall
      Duplicate = Me
   End Function

   ''' <summary>
   ''' Builds the wall along +X from the origin, as long as CLine and centred on Y = 0, then turns
   ''' it by the negative CLine angle and moves it to Pt1. Turning before moving keeps the pivot at
   ''' the wall's start. LevelZ is ZOffset - Height below the level and ZOffset + Height above it.
   ''' </summary>
   Public Function GetPolygonsInPlan() As sPolygons2D
      Dim p As sPolygons2D = Nothing
      Dim sl As Double = CLine.Length
      Dim w As Double = Thickness

      p = New sPolygons2D(1)
      p(1) = New sPolygon2D(New sRectangle2D(0, -w / 2, sl, w))
      p(1).CheckAndFix()

      If Location = WallColLocationTypes.Below Then
         p.Polygons(1).LevelZ = ZOffset - Height
      Else
         p.Polygons(1).LevelZ = ZOffset + Height
      End If

      Dim ang As Double = CLine.AngleDeg
      ' changed back to rotate about origin
      p.Rotate(-ang)
      p.Move(CLine.Pt1.X, CLine.Pt1.Y)
      GetPolygonsInPlan = p
   End Function


   ''' <summary>
   ''' Cuts the wall with inLine and returns one rectangle per crossing in the line's frame, with X
   ''' along the line and Y as elevation.
   ''' </summary>
   Public Function GetPolygonsInSection(inLine As sLine2D) As sPolygons2D
      'gets only the polygons that  intersect in plan with inLine


      Dim ang As Double = inLine.AngleDeg
      Dim pts(0) As sPoint2D
      Dim p As New sPolygons2D(0)
      Dim ll As sLine2D = inLine.Duplicate
      ll.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
      ll.Rotate(ang)
      If CLine.HasCurve Then
         ' A curve is split into straight pieces at the tolerance mesh length, or 24 when that is
         ' zero, and each piece is tested on its own, so a curve crossed twice gives two
         ' rectangles.
         Dim spc As Double = cApp.Tol.MeshLength
         If spc = 0 Then spc = 24
         Dim pl As sPoints2D = CLine.CurveSegment.GetGeneratedPoints(spc)
         Dim pln As New sPolyLine2D(pl.Points)
         pln.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
         pln.Rotate(ang)
         For i As Integer = 1 To pln.Points.Count - 1
            Dim l1 As New sLine2D(pln.Points(i), pln.Points(i + 1))

            ' A result of 0 is taken as a crossing, with the point read from pts(1).
            If mVectors.SegmentIntersection2D(l1, ll, pts) = 0 Then
               Dim pp As New sPolygon2D(New sRectangle2D(-0.5 * Thickness, -0.5 * Height, Thickness, Height))
               ang = mVectors.AngleBetweenLinesIn2D(ll, l1, True)
               ang = Math.Abs(cApp.RadToDegDouble(ang))
               Dim d1 As Double
               ' The cut width grows as the wall meets the line obliquely, scaled by 1/cos of the
               ' angle's distance from 90 degrees. At 90 degrees the factor is 1, and at 60
               ' degrees it is 1/cos 30, about 1.155. At 10 degrees or less 1/cos grows without
               ' bound, so a fixed factor of 5 is used.
               If Math.Abs(ang) > 10 Then
                  ang = Math.Abs(90 - ang)
                  d1 = 1 / Math.Cos(cApp.DegToRadDouble(ang))
               Else
                  d1 = 5
               End If
               pp.Scale(d1, 1)
               Dim v As Double
               ' The rectangle is centred at the crossing and half a height above or below
               ' ZOffset, so it spans from ZOffset to ZOffset plus or minus Height.
               If Location = WallColLocationTypes.Above Then
                  v = ZOffset + Me.Height / 2
               Else
                  v = ZOffset - Me.Height / 2
               End If
               pp.Move(pts(1).X, v)
               p.Add(pp.Duplicate)
            End If
         Next
      Else
         Dim ln As sLine2D = CLine.Duplicate
         ln.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
         ln.Rotate(ang)

         ' Same cut as the curved case for one straight crossing; the angle is taken from the
         ' untransformed lines, which equals the angle between the moved and turned ones.
         If mVectors.SegmentIntersection2D(ln, ll, pts) = 0 Then
            Dim z As Double = ln.Pt1.DistanceFromPoint(pts(1))
            ' ReDim without Preserve resets the set to a single fresh polygon slot.
            ReDim p.Polygons(1)
            p.Polygons(1) = New sPolygon2D(New sRectangle2D(-0.5 * Thickness, -0.5 * Height, Thickness, Height))
            ang = mVectors.AngleBetweenLinesIn2D(inLine, CLine, True)
            ang = Math.Abs(cApp.RadToDegDouble(ang))
            Dim d1 As Double
            If Math.Abs(ang) > 10 Then
               ang = Math.Abs(90 - ang)
               d1 = 1 / Math.Cos(cApp.DegToRadDouble(ang))
            Else
               d1 = 5
            End If
            p.Scale(d1, 1)
            Dim v As Double
            If Location = WallColLocationTypes.Above Then
               v = ZOffset + Height / 2
            Else
               v = ZOffset - Height / 2
            End If
            p.Move(pts(1).X, v)
         End If

      End If
      GetPolygonsInSection = p

   End Function

   ''' <summary>
   ''' The wall shows only when its moved centre line overlaps the line's length and at least one
   ''' end lies strictly between 0 and inViewDepth in front of it. A wall lying exactly on the line,
   ''' or with both ends outside that band, gives an empty set. The visible extents and the
   ''' below/above shift work as in the column version.
   ''' </summary>
   Public Function GetPolygonsInElevation(inLine As sLine2D, inViewDepth As Double) As sPolygons2D

      Dim ang As Double = inLine.AngleDeg
      Dim l As Double = inLine.Length

      Dim ln As sLine2D = CLine.Duplicate
      Dim p As New sPolygons2D(0)
      ln.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
      ln.Rotate(ang)
      If (ln.Pt1.X < l And ln.Pt2.X > 0) OrElse (ln.Pt2.X < l And ln.Pt1.X > 0) Then
         If (ln.Pt1.Y > 0 And ln.Pt1.Y < inViewDepth) OrElse (ln.Pt2.Y > 0 And ln.Pt2.Y < inViewDepth) Then
            p = GetPolygonsInPlan()
            If p.Count > 0 Then
               p.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
               p.Rotate(ang)
               Dim pts As sPoints2D = p(1).GetVisiblePointsOnXAxis
               Dim cn As Integer = pts.Count
               ReDim p.Polygons(cn - 1)
               For i As Integer = 1 To cn - 1
                  p.Polygons(i).MakeFromLineAlongX(New sLine2D(pts(i), pts(i + 1)), -Height / 2, Height / 2, False)
               Next i
               If Location = WallColLocationTypes.Below Then
                  p.Move(0, -Height / 2)
               Else
                  p.Move(0, Height / 2)
               End If
            End If
         End If
      End If
      GetPolygonsInElevation = p


   End Function

   ''' <summary>
   ''' Reads the centre line from Pt1 and Pt2 attribute lines until inEndTag or the end of the file;
   ''' unknown tags are skipped, and a Location that does not parse falls back to Below.
   ''' </summary>
   Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
      Dim v As String
      Dim holder As Exception = Nothing

      Do Until inFile.EOF
         inFile.ReadNextLine()
         v = inFile.TagText
         Select Case v
            Case "ModelID"
               ModelID = inFile.ValString
            Case "IDName"
               IDName = inFile.ValString
            Case "Caption"
               Caption = inFile.ValString
            Case "GroupID"
               GroupID = inFile.ValInteger
            Case "Pt1"
               Me.CLine.Pt1 = New sPoint2D(inFile.AttributesDouble(","))
            Case "Pt2"
               Me.CLine.Pt2 = New sPoint2D(inFile.AttributesDouble(","))
            Case "Thickness"
               Me.Thickness = inFile.ValDouble
            Case "Height"
               Me.Height = inFile.ValDouble
            Case "Location"
               Try
                  Me.Location = [Enum].Parse(GetType(WallColLocationTypes), inFile.ValString)
               Catch holder
                  Location = WallColLocationTypes.Below
               End Try
            Case inEndTag
               Exit Do

         End Select
      Loop
   End Function

   ''' <summary>
   ''' Writes the fields ReadFromXML recognises, plus Tag; the two end points go one tab deeper as
   ''' X/Y attribute lines.
   ''' </summary>
   Public Function WriteToXML(ByRef inFile As cXMLFile,
                              inTabs As Integer,
                              inTag As String) As Boolean

      With inFile
         .WriteNodeStart(inTag, inTabs)
         .WriteValueLine("ModelID", ModelID, inTabs)
         .WriteValueLine("IDName", IDName, inTabs)
         .WriteValueLine("Caption", Caption, inTabs)
         .WriteValueLine("GroupID", GroupID, inTabs)
         .WriteValueLine("Tag", Tag, inTabs)

         .WriteValueLine("Height", cApp.DblToStr(Height), inTabs)
         .WriteValueLine("Thickness", cApp.DblToStr(Thickness), inTabs)
         .WriteValueLine("Location", Location.ToString, inTabs)
         .WriteAttributeLine("Pt1", inTabs + 1,
                             "X", cApp.DblToStr(CLine.Pt1.X),
                             "Y", cApp.DblToStr(CLine.Pt1.Y))
         .WriteAttributeLine("Pt2", inTabs + 1,
                             "X", cApp.DblToStr(CLine.Pt2.X),
                             "Y", cApp.DblToStr(CLine.Pt2.Y))
         .WriteNodeEnd(inTag, inTabs)
      End With

   End Function


End Structure
