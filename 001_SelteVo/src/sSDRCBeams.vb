' Holds a 1-based list of beams and groups them into continuous beams. For each designable beam
' not yet used, GetContinuousBeams grows a chain by calling FindContBeamOnRight and then
' FindContBeamOnLeft. These share one isJoined array, so no beam lands in two chains. Each chain
' is kept as a space-separated string of indices and becomes one continuous beam with merged
' geometry, a material envelope and design points. ReadFromXML and WriteToXML round-trip the items
' under SDRCBeam tags.
Option Compare Text
Imports System.Math

Public Structure sSDRCBeams
  Public IDName As String
  ''' <summary>
  ''' Slot 0 is unused; beams live at 1..Count.
  ''' </summary>
  Public Items() As sSDRCBeam

  Public Sub New(ByVal inCount As Integer)
    ReDim Items(inCount)
  End Sub

  ''' <summary>
  ''' Count is the array's upper bound, so it equals the number of beams only while slot 0 stays
  ''' unused.
  ''' </summary>
  Public Function Count() As Integer
    If Items IsNot Nothing Then
      Return Items.GetUpperBound(0)
    End If
    Return 0
  End Function

  ''' <summary>
  ''' Reads outside 0..Count return a default beam, and writes outside that range are ignored.
  ''' </summary>
  Default Public Property Item(ByVal Index As Integer) As sSDRCBeam
    Get
      If Index >= 0 AndAlso Index <= Count() Then
        Return Items(Index)
      End If
      Return Nothing
    End Get
    Set(ByVal Value As sSDRCBeam)
      If Index >= 0 AndAlso Index <= Count() Then
        Items(Index) = Value
      End If
    End Set
  End Property

  Public Function GetPolygonsInPlan() As sPolygons2D
    GetPolygonsInPlan = New sPolygons2D
    For i = 1 To Count()
      GetPolygonsInPlan.Add(Items(i).GetPolygonsInPlan)
    Next
  End Function

  ''' <summary>
  ''' Each chain yields one item. It gets IDs from FormatSeqNumber and a line from the first beam's
  ''' Pt1 to the last beam's Pt2. It has a single section range spanning the whole length with the
  ''' first beam's section, and design points laid end to end.
  ''' </summary>
  Public Function GetContinuousBeams() As sSDRCContBeams
    Dim n As Integer
    Dim NCBeams As Integer
    Dim i As Integer
    Dim BeamIndex As Integer
    Dim k As Integer
    Dim curData As String

    'parsenumbers
    Dim conList(0) As String
    Dim numbers() As Integer
    Dim isJoined(0) As Boolean

    NCBeams = Count()
    ' isJoined is indexed like Items, and its upper bound also tells the search routines how many
    ' beams to scan.
    ReDim isJoined(NCBeams)

    NCBeams = 0
    For i = 1 To Count()
      ' NoDesign beams never seed a chain, and the search routines never join them.
      If Not isJoined(i) And
         Not Items(i).NoDesign Then
        isJoined(i) = True
        NCBeams += 1
        ReDim Preserve conList(NCBeams)

        ' Str puts a leading space before positive numbers; ParseListToArray turns the list back
        ' into indices.
        curData = Str(i)
        ' Right is searched first, so the chain grows forward from beam i and then backward, with
        ' left neighbours prepended.
        FindContBeamOnRight(curData, i, isJoined)
        FindContBeamOnLeft(curData, i, isJoined)
        conList(NCBeams) = curData
      End If
    Next

    GetContinuousBeams = New sSDRCContBeams(NCBeams)
    With GetContinuousBeams
      For n = 1 To NCBeams
        curData = conList(n)
        numbers = ParseListToArray(curData)
        ' numbers is used from index 1, so k is the number of beams in the chain.
        k = UBound(numbers)
        If k > 0 Then
          With .Items(n)
            .IDName = FormatSeqNumber("", n, NCBeams)
            .Caption = FormatSeqNumber("CB-", n, NCBeams)
            .MatProps = Me.Items(numbers(1)).MatProps
            ReDim .Beams.Items(k)
            For i = 1 To k
              BeamIndex = numbers(i)
              .Beams(i) = Items(BeamIndex).Duplicate()
            Next
            .CLine.Pt1 = Items(numbers(1)).CLine.Pt1
            .CLine.Pt2 = Items(numbers(k)).CLine.Pt2
            ' OffsetZ comes from the last beam; the searches join only beams with equal OffsetZ,
            ' so every member has the same value.
            .OffsetZ = Items(numbers(k)).OffsetZ
            .Offset1 = Items(numbers(1)).OffsetI
            .Offset2 = Items(numbers(k)).OffsetJ

            Dim XSL As Integer = 1
            ReDim .XSRange(XSL)
            .XSRange(XSL).XS = Items(numbers(1)).XSection
            .XSRange(XSL).X1 = 0
            .XSRange(XSL).X2 = .CLine.Length()


            ' This is the material envelope: starting from the first beam's properties, strengths
            ' take the largest value in the chain and covers the smallest.
            For i = 1 To k
              BeamIndex = numbers(i)
              .MatProps.ConcFc = Max(.MatProps.ConcFc, Items(BeamIndex).MatProps.ConcFc)
              .MatProps.RebarFy = Max(.MatProps.RebarFy, Items(BeamIndex).MatProps.RebarFy)
              .MatProps.RebarFys = Max(.MatProps.RebarFys, Items(BeamIndex).MatProps.RebarFys)
              .MatProps.CoverB = Min(.MatProps.CoverB, Items(BeamIndex).MatProps.CoverB)
              .MatProps.CoverT = Min(.MatProps.CoverT, Items(BeamIndex).MatProps.CoverT)
              .MatProps.CoverS = Min(.MatProps.CoverS, Items(BeamIndex).MatProps.CoverS)
            Next

            'Implementing DesignPoints
            Dim MaxPts As Integer
            Dim ip As Integer
            MaxPts = 0
            For i = 1 To k
              BeamIndex = numbers(i)
              MaxPts += Items(BeamIndex).DesignPts.Count()
            Next
            ReDim .DesignPts.Items(MaxPts)
            Dim curDist As Double
            curDist = 0
            ip = 0
            For i = 1 To k
              BeamIndex = numbers(i)
              For j = 1 To Items(BeamIndex).DesignPts.Count()
                ip += 1
                .DesignPts.Items(ip) = Items(BeamIndex).DesignPts(j)
                ' Each point's distance is shifted by the lengths of earlier beams: for beams of
                ' 4000 and 5000, a point at 1000 on the second becomes 5000.
                .DesignPts.Items(ip).Dist = curDist + Items(BeamIndex).DesignPts(j).Dist
              Next
              curDist += Items(BeamIndex).CLine.Length()
            Next
          End With
        End If
      Next
    End With
  End Function

  ''' <summary>
  ''' Joins the first free, designable, straight beam whose Pt1 meets the current Pt2 and whose Pt2
  ''' is colinear with the current line. OffsetZ, SectionType, Depth2, BotB and Depth must also
  ''' match exactly. It then recurses from that beam, so the chain stops where no candidate passes.
  ''' </summary>
  Private Sub FindContBeamOnRight(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
    Dim nCBeams As Integer
    Dim i As Integer
    Dim Pt1 As sPoint2D
    Dim Pt2 As sPoint2D
    Dim PtOld As sPoint2D
    Dim PtPrev As sPoint2D
    nCBeams = UBound(isJoined)

    PtPrev = Items(curIndex).CLine.Pt1
    PtOld = Items(curIndex).CLine.Pt2

    For i = 1 To nCBeams
      If Not isJoined(i) AndAlso Not Items(i).NoDesign Then
        Pt1 = Items(i).CLine.Pt1
        If PtOld.CheckOnPoint(Pt1) Then
          Pt2 = Items(i).CLine.Pt2
          If CheckThreePointsColinear2D(PtPrev, PtOld, Pt2) Then
            If Not Items(i).CLine.HasCurve() Then
              If Items(curIndex).OffsetZ = Items(i).OffsetZ Then
                With Items(curIndex).XSection
                  If .SectionType = Items(i).XSection.SectionType AndAlso
                   .Depth2 = Items(i).XSection.Depth2 AndAlso
                   .BotB = Items(i).XSection.BotB AndAlso
                   .Depth = Items(i).XSection.Depth Then
                    oldConList &= " " & Str(i)
                    isJoined(i) = True
                    FindContBeamOnRight(oldConList, i, isJoined)
                    ' Leaving after the first match keeps the chain a single path even when
                    ' several beams meet at one point.
                    Exit Sub
                  End If
                End With
              End If
            End If
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Mirrors FindContBeamOnRight: it looks for a beam ending at the current Pt1 whose own Pt1 is
  ''' colinear with the current line, and prepends that beam's index.
  ''' </summary>
  Private Sub FindContBeamOnLeft(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
    Dim nCBeams As Integer
    Dim i As Integer
    Dim Pt1 As sPoint2D
    Dim Pt2 As sPoint2D
    Dim PtOld As sPoint2D
    Dim PtNext As sPoint2D
    nCBeams = UBound(isJoined)

    PtNext = Items(curIndex).CLine.Pt1
    PtOld = Items(curIndex).CLine.Pt2

    For i = 1 To nCBeams
      If Not isJoined(i) AndAlso Not Items(i).NoDesign Then
        Pt2 = Items(i).CLine.Pt2
        If PtNext.CheckOnPoint(Pt2) Then
          Pt1 = Items(i).CLine.Pt1
          If CheckThreePointsColinear2D(Pt1, PtNext, PtOld) Then
            If Not Items(i).CLine.HasCurve() Then
              If Items(curIndex).OffsetZ = Items(i).OffsetZ Then
                With Items(curIndex).XSection
                  If .SectionType = Items(i).XSection.SectionType AndAlso
                   .Depth2 = Items(i).XSection.Depth2 AndAlso
                   .BotB = Items(i).XSection.BotB AndAlso
                   .Depth = Items(i).XSection.Depth Then
                    oldConList = Str(i) & " " & oldConList
                    isJoined(i) = True
                    FindContBeamOnLeft(oldConList, i, isJoined)
                    Exit Sub
                  End If
                End With
              End If
            End If
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Items are written under SDRCBeam, the tag ReadFromXML looks for.
  ''' </summary>
  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
    With inFile
      .WriteNodeStart(inTag, inTabs)
      For Index = 1 To Count()
        Items(Index).WriteToXML(inFile, inTabs + 1, "SDRCBeam")
      Next
      .WriteNodeEnd(inTag, inTabs)
    End With
  End Function

  Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Dim result As Boolean
    Dim Cnt As Integer
    Dim NS As Integer = 10
    ' Reading replaces any items already held.
    ReDim Items(NS)
    Cnt = 0
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "SDRCBeam"
          Cnt += 1
          ' The array grows 10 slots at a time and is trimmed to Cnt when reading stops.
          If Cnt > Items.GetUpperBound(0) Then ReDim Preserve Items(Cnt + 10)
          Items(Cnt).ReadFromXML(inFile, inFile.TagTextEnd())
        Case inEndTag
          result = True
          Exit While
      End Select
    End While
    ' After trimming, Count equals the number of beams read, which may be 0.
    ReDim Preserve Items(Cnt)
    Return result
  End Function
End Structure
