' Describes a beam cross-section by its type and a set of width, thickness and depth values, and
' turns them into geometry: outline polygons, dimension lines, a stirrup rectangle and the width
' across a given line. GetPolygons and GetDimLines each pick a parametric shape by section type,
' ask it for its geometry and then shift that geometry by an amount set in each case.
' WidthAlongLine builds on GetPolygons. The same fields round-trip through ReadFromXML and
' WriteToXML, and CompareTo matches two sections on type and main sizes. Option Compare Text makes
' the tag matching in ReadFromXML ignore case.
Option Compare Text
Imports System.Math

Public Structure sSDBeamXS
  Implements IComparable
  Public IDName As String       'Section Name
  Public SectionType As RALDARENBeamSectionTypes

  Public BotB As Double
  Public BotT As Double
  Public Depth As Double
  Public Depth2 As Double
  Public TopB As Double         'Stiff values if Isection is choosed
  Public TopT As Double         'Stiff values if Isection is choosed


  Private myWebT As Double
  ''' <summary>
  ''' For Rectangular sections the web is read as the narrower of TopB and BotB, so any stored value
  ''' is ignored there; other types return whatever was last set. Example: TopB 400 and BotB 300
  ''' give 300.
  ''' </summary>
  Public Property WebT() As Double
    Get
      If SectionType = RALDARENBeamSectionTypes.Rectangular Then
        WebT = Min(TopB, BotB)
      Else
        WebT = myWebT
      End If
    End Get
    Set(ByVal Value As Double)
      myWebT = Value
    End Set
  End Property


  ''' <summary>
  ''' Builds the outline, runs CheckAndFix on each polygon and shifts the set by (-LBx, -LBy). With
  ''' inIncludeFlanges False, flanged types drop their top flange and Isection falls back to a
  ''' BotB-wide rectangle.
  ''' </summary>
  Public Function GetPolygons(ByVal inIncludeFlanges As Boolean) As sPolygons2D
    Dim XSShape As cXSShapeParametric
    Dim LBx As Double
    Dim LBy As Double
    Dim Result As sPolygons2D

    ' These defaults assign to the instance's own fields, so calling this can change BotB and the
    ' stored web thickness.
    If BotB <= 0 Then BotB = TopB
    If WebT <= 0 Then WebT = BotB
    Select Case SectionType
      Case RALDARENBeamSectionTypes.Rectangular
        If BotB = TopB Then
          XSShape = New cXSShapeParamRect(BotB, Depth)
          LBx = BotB / 2
          LBy = Depth / 2
        Else
          XSShape = New cXSShapeParamTrepzoid(TopB, BotB, Depth)
          LBx = Max(BotB / 2, TopB / 2)
          LBy = Depth / 2
        End If
      Case RALDARENBeamSectionTypes.Circular
        ' No shift is set here, so LBx and LBy stay 0 and the circle keeps the position its shape
        ' gives it.
        XSShape = New cXSShapeParamCircle(0, 0, Depth, 32)
      Case RALDARENBeamSectionTypes.Tee, RALDARENBeamSectionTypes.Rib
        If inIncludeFlanges Then
          XSShape = New cXSShapeParamTee(TopB, Depth, WebT, TopT, BotB, False)
          LBx = Max(BotB, TopB) / 2
          LBy = Depth / 2
        Else
          XSShape = New cXSShapeParamTee(WebT, Depth, WebT, 0, BotB, False)
          LBx = Max(BotB, WebT) / 2
          LBy = Depth / 2
        End If
      Case RALDARENBeamSectionTypes.angle, RALDARENBeamSectionTypes.LSection
        If inIncludeFlanges Then
          XSShape = New cXSShapeParamL(TopB, Depth, WebT, TopT, BotB, False)
          LBx = BotB / 2
          LBy = Depth / 2
        Else
          XSShape = New cXSShapeParamL(WebT, Depth, WebT, TopT, BotB, False)
          LBx = BotB / 2
          LBy = Depth / 2
        End If
      Case RALDARENBeamSectionTypes.Isection
        If inIncludeFlanges Then
          XSShape = New cXSShapeParamI(TopB, Depth, BotB, TopT)
          LBx = Max(BotB, TopB) / 2
          LBy = Depth / 2
        Else
          XSShape = New cXSShapeParamRect(BotB, Depth)
          LBx = BotB / 2
          LBy = Depth / 2
        End If
      Case RALDARENBeamSectionTypes.Upturn
        If inIncludeFlanges Then
          XSShape = New cXSShapeParamTee(TopB, Depth, WebT, TopT, BotB, True)
          LBx = Max(BotB, TopB) / 2
          ' Upturn shifts y by -Depth/2 + TopT instead of Depth/2; Depth 600 and TopT 150 give LBy
          ' -150, so the move is +150 in y rather than -300.
          LBy = -Depth / 2 + TopT
        Else
          XSShape = New cXSShapeParamTee(WebT, Depth, WebT, 0, BotB, True)
          LBx = Max(BotB, WebT) / 2
          LBy = -Depth / 2 + TopT
        End If
      Case Else
        ' Unlisted types get a rectangle, with 10 substituted for a zero width or depth so that a
        ' zero size doesn't yield an empty shape.
        If BotB = 0 Then BotB = 10
        If Depth = 0 Then Depth = 10
        XSShape = New cXSShapeParamRect(BotB, Depth)
        LBx = BotB / 2
        LBy = Depth / 2
    End Select

    Result = XSShape.Polygons

    ' The polygon set is indexed from 1 to Count.
    For i = 1 To Result.Count
      Result(i).CheckAndFix()
    Next

    Result.Move(-LBx, -LBy)
    Return Result
  End Function

  ''' <summary>
  ''' Takes dimension lines from a parametric shape chosen much as in GetPolygons, except that Tee
  ''' and unlisted types use a plain BotB by Depth rectangle. inDX is passed on to the shape.
  ''' </summary>
  Public Function GetDimLines(ByVal inDX As Double, ByVal inDy As Double) As sDimLines2D
    Dim XSShape As cXSShapeParametric
    Dim LBx As Double
    Dim LBy As Double

    Select Case SectionType
      Case RALDARENBeamSectionTypes.Rectangular
        If TopB <= 0 Then TopB = BotB
        XSShape = New cXSShapeParamRect(TopB, Depth)
        LBx = TopB / 2
        LBy = Depth / 2
      Case RALDARENBeamSectionTypes.Circular
        XSShape = New cXSShapeParamCircle(0, 0, Depth, 32)
        ' The circle's x shift also takes off half of inDX; Depth 600 and inDX 100 give LBx 250.
        LBx = Depth / 2 - inDX / 2
        LBy = Depth / 2
      Case RALDARENBeamSectionTypes.Tee
        If TopB <= 0 Then TopB = BotB
        XSShape = New cXSShapeParamRect(BotB, Depth)
        LBx = BotB / 2
        LBy = Depth / 2
      Case RALDARENBeamSectionTypes.Isection
        XSShape = New cXSShapeParamI(TopB, Depth, BotB, TopT)
        LBx = Max(BotB, TopB) / 2
        LBy = Depth / 2
      Case RALDARENBeamSectionTypes.angle
        XSShape = New cXSShapeParamL(TopB, Depth, BotB, TopT, False)
        LBx = BotB / 2
        LBy = Depth / 2
      Case Else
        XSShape = New cXSShapeParamRect(BotB, Depth)
        LBx = BotB / 2
        LBy = Depth / 2
    End Select

    GetDimLines = XSShape.GetDimLines(inDX)
    GetDimLines.Move(-LBx, -LBy)
  End Function

  ''' <summary>
  ''' Returns the rectangle inside the covers: inCoverSide on the left and right, inCoverB below and
  ''' inCoverT above.
  ''' </summary>
  Public Function GetStirrupRect(ByVal inCoverT As Double, ByVal inCoverB As Double, ByVal inCoverSide As Double) As sRectangle2D
    Dim XS As sRectangle2D
    Dim L As Double

    ' These defaults, and the clamp to 1 below, stand for types not listed in the Select; each
    ' listed case recomputes all four values without the clamp.
    XS.X1 = inCoverSide
    XS.Y1 = inCoverB
    XS.Width = BotB - 2 * XS.X1
    XS.Height = Depth - XS.Y1 - inCoverT
    If XS.Width <= 0 Then XS.Width = 1
    If XS.Height <= 0 Then XS.Height = 1

    Select Case SectionType
      Case RALDARENBeamSectionTypes.Rectangular
        ' Rectangular uses coordinates centred on the section: BotB 300, Depth 500 and all covers
        ' 40 give X1 -110, Y1 -210, width 220 and height 420.
        XS.X1 = inCoverSide - BotB / 2
        XS.Y1 = inCoverB - Depth / 2
        XS.Width = BotB - 2 * inCoverSide
        XS.Height = Depth - inCoverT - inCoverB
      Case RALDARENBeamSectionTypes.Tee
        ' L is the flange overhang on each side, so X1 is measured from the flange's left edge;
        ' TopB 1000 and BotB 300 give L 350 and, with side cover 40, X1 390.
        L = (TopB - BotB) / 2
        XS.X1 = L + inCoverSide
        XS.Y1 = inCoverB
        XS.Width = BotB - 2 * inCoverSide
        XS.Height = Depth - inCoverT - inCoverB
      Case RALDARENBeamSectionTypes.Isection
        L = (TopB - BotB) / 2
        XS.X1 = L + inCoverSide
        XS.Y1 = inCoverB
        XS.Width = BotB - 2 * inCoverSide
        XS.Height = Depth - XS.Y1 - inCoverT
      Case RALDARENBeamSectionTypes.angle
        XS.X1 = inCoverSide
        XS.Y1 = inCoverB
        XS.Width = BotB - 2 * XS.X1
        XS.Height = Depth - XS.Y1 - inCoverT
      Case RALDARENBeamSectionTypes.Circular
        ' 0.707 approximates 1/√2, so the square's diagonal equals Depth less twice the bottom
        ' cover; the square is then centred in a Depth by Depth box.
        XS.Width = 0.707 * (Depth - 2 * inCoverB)
        XS.Height = XS.Width
        XS.X1 = (Depth - XS.Width) / 2
        XS.Y1 = (Depth - XS.Height) / 2
    End Select
    Return XS
  End Function


  ''' <summary>
  ''' Gives the smallest positive size among Depth, Depth2, TopB, BotB, TopT and WebT. Values that
  ''' aren't positive are skipped, and if none is positive the result stays Single.MaxValue.
  ''' Example: Depth 500, TopB 300 and TopT 0 give 300.
  ''' </summary>
  Public Function MinDimension() As Double
    MinDimension = Single.MaxValue
    If Depth > 0 Then MinDimension = Min(MinDimension, Depth)
    If Depth2 > 0 Then MinDimension = Min(MinDimension, Depth2)
    If TopB > 0 Then MinDimension = Min(MinDimension, TopB)
    If BotB > 0 Then MinDimension = Min(MinDimension, BotB)
    If TopT > 0 Then MinDimension = Min(MinDimension, TopT)
    If WebT > 0 Then MinDimension = Min(MinDimension, WebT)
  End Function

  ''' <summary>
  ''' Rotates the full outline, flanges included, by the negative of the line's angle and returns
  ''' the x-width of the rotated outline's bounds. Through GetPolygons this can also change the
  ''' section's own fields.
  ''' </summary>
  Public Function WidthAlongLine(ByVal inLine As sLine2D) As Double
    Dim AngDeg As Double
    Dim XSP As sPolygons2D
    Dim B As sBounds2D
    XSP = Me.GetPolygons(True)
    AngDeg = inLine.AngleDeg
    XSP.Rotate(-AngDeg)
    B = New sBounds2D(0)
    XSP.UpdateBounds(B)
    Return B.Width()
  End Function

  ''' <summary>
  ''' Reads tag lines until inEndTag and returns True only when that tag is met; reaching end of
  ''' file first returns False. Tags it doesn't recognise are skipped.
  ''' </summary>
  Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Dim result As Boolean
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "IDName"
          IDName = inFile.ValString
        Case "ShapeID"
          Try
            SectionType = [Enum].Parse(GetType(RALDARENBeamSectionTypes), inFile.ValString)
          Catch innerEx As Exception
            SectionType = RALDARENBeamSectionTypes.Rectangular
          End Try
        Case "BotB"
          BotB = inFile.ValDouble
        Case "BotT"
          BotT = inFile.ValDouble
        Case "Depth"
          Depth = inFile.ValDouble
        Case "Depth2"
          Depth2 = inFile.ValDouble
        Case "TopB"
          TopB = inFile.ValDouble
        Case "WebT"
          ' This goes through the WebT setter, so the value is stored even for Rectangular
          ' sections, whose getter ignores it.
          WebT = inFile.ValDouble
        Case "TopT"
          TopT = inFile.ValDouble
        Case inEndTag
          ' Once the section is complete, a missing or zero BotB takes TopB's value.
          If BotB = 0 Then BotB = TopB
          result = True
          Exit While
      End Select
    End While
    Return result
  End Function

  ''' <summary>
  ''' WebT is written through its getter, so a Rectangular section saves min(TopB, BotB) rather than
  ''' the stored value.
  ''' </summary>
  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
    With inFile
      .WriteNodeStart(inTag, inTabs)
      .WriteValueLine("IDName", IDName, inTabs + 1)
      .WriteValueLine("ShapeID", SectionType.ToString, inTabs + 1)
      .WriteValueLine("BotB", DblToStr(BotB), inTabs + 1)
      .WriteValueLine("BotT", DblToStr(BotT), inTabs + 1)
      .WriteValueLine("Depth", DblToStr(Depth), inTabs + 1)
      .WriteValueLine("Depth2", DblToStr(Depth2), inTabs + 1)
      .WriteValueLine("TopB", DblToStr(TopB), inTabs + 1)
      .WriteValueLine("WebT", DblToStr(WebT), inTabs + 1)
      .WriteValueLine("TopT", DblToStr(TopT), inTabs + 1)
      .WriteNodeEnd(inTag, inTabs)
    End With
  End Function

  ''' <summary>
  ''' Returns PartailMatch when the type and TopB, TopT, Depth, Depth2 and BotB all match by
  ''' IsEqual, and None otherwise. WebT and BotT aren't compared, and a failed cast is caught and
  ''' gives None.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim Result As ObjectCompareResults = ObjectCompareResults.None
    Try
      Dim O As sSDBeamXS = CType(obj, sSDBeamXS)
      If SectionType = O.SectionType Then
        If IsEqual(TopB, O.TopB) AndAlso
           IsEqual(TopT, O.TopT) AndAlso
           IsEqual(Depth, O.Depth) AndAlso
           IsEqual(Depth2, O.Depth2) AndAlso
           IsEqual(BotB, O.BotB) Then
          Result = ObjectCompareResults.PartailMatch
        End If
      End If
    Catch ex As Exception
    End Try
    Return Result
  End Function
End Structure
