' Holds one reinforced-concrete beam: its centre line, cross-section, material properties, offsets
' and design points. GetPolygonsInPlan turns the section into top and bottom plan outlines placed
' along the centre line. ReadFromXML and WriteToXML round-trip the beam, handing nested parts to
' their own readers and writers. After a read, the design points are given the line's start point.
Option Compare Text
Imports System.Math

Public Structure sSDRCBeam
  Public ModelID As String
  Public IDName As String
  Public Caption As String
  Public GroupID As Integer

  Public SectionID As String   'This is a ref to section
  Public CLine As sLine2D
  Public XSection As sSDBeamXS
  Public MatProps As sMatPropRC
  Public OffsetZ As Double
  Public OffsetI As Double
  Public OffsetJ As Double
  Public Offset2 As Double  'Mirror2 offset
  Public Offset3 As Double  'Mirror3 offset

  Public Mirror2 As Boolean 'This bar is in mirror of another one
  Public Mirror3 As Boolean 'This bar is in mirror of another one

  Public DesignPts As sSDBeamDesignPoints
  Public CardinalPoint As SectionCardinalPoints
  Public NoDesign As Boolean
  Public Tag As String

  ''' <summary>
  ''' Returns a copy by value; arrays inside nested fields, such as DesignPts.Items, stay shared
  ''' with the original.
  ''' </summary>
  Public Function Duplicate() As sSDRCBeam
    Return Me
  End Function

  Public Function GetPolygonsInPlan() As sPolygons2D
    Dim L As Double
    Dim H As Double
    Dim Result As sPolygons2D
    Result = New sPolygons2D
    ' This is the usable length between the end offsets: a 6000 line with OffsetI 200 and OffsetJ
    ' 300 gives a 5500 rectangle starting at x = 200.
    L = CLine.Length - (OffsetI + OffsetJ)
    With XSection
      ' Section types other than Rectangular and Tee return an empty polygon set.
      Select Case .SectionType
        Case RALDARENBeamSectionTypes.Rectangular
          ' There are two identical footprints, one at the top level OffsetZ and one Depth below
          ' it.
          Result = New sPolygons2D(2)
          H = Max(.TopB, .BotB)
          Result(1) = New sPolygon2D(New sRectangle2D(OffsetI, -H / 2, L, H))
          Result(2) = New sPolygon2D(New sRectangle2D(OffsetI, -H / 2, L, H))
          Result.Polygons(1).LevelZ = OffsetZ
          Result.Polygons(2).LevelZ = OffsetZ - .Depth
        Case RALDARENBeamSectionTypes.Tee
          Result = New sPolygons2D(2)
          ' Tee uses only the web width BotB, not the flange.
          H = .BotB
          Result(1) = New sPolygon2D(New sRectangle2D(OffsetI, -H / 2, L, H))
          Result(2) = New sPolygon2D(New sRectangle2D(OffsetI, -H / 2, L, H))
          Result.Polygons(1).LevelZ = OffsetZ
          Result.Polygons(2).LevelZ = OffsetZ - .Depth
      End Select
    End With
    Dim AngDeg As Double
    AngDeg = CLine.AngleDeg()
    ' The outline is built with the beam axis on x, then turned by the line's angle and moved to
    ' Pt1.
    Result.Rotate(-AngDeg)
    Result.Move(CLine.Pt1.X, CLine.Pt1.Y)
    Return Result
  End Function

  Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Dim result As Boolean
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "ModelID"
          ModelID = inFile.ValString
        Case "IDName"
          IDName = inFile.ValString
        Case "Caption"
          Caption = inFile.ValString
        Case "NotDesigned"
          NoDesign = inFile.ValBool
        Case "Pt1"
          CLine.Pt1 = New sPoint2D(inFile.AttributesDouble(","))
        Case "Pt2"
          CLine.Pt2 = New sPoint2D(inFile.AttributesDouble(","))
        Case "CurveSegment"
          CLine.CurveSegment.ReadFromXML(inFile, inFile.TagTextEnd())
        Case "OffsetZ"
          OffsetZ = inFile.ValDouble()
        Case "RCMaterialProps"
          MatProps.ReadFromXML(inFile, inFile.TagTextEnd())
        Case "SDBeamXS"
          XSection.ReadFromXML(inFile, inFile.TagTextEnd())
        Case "SDBeamDesignPoints"
          DesignPts.ReadFromXML(inFile, inFile.TagTextEnd())
        Case inEndTag
          ' Distances are computed only at the end tag, after Pt1 and the design points have been
          ' read in whatever order they appeared.
          ComputeDesignPointDist()
          Exit While
      End Select
    End While
    Return result
  End Function

  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
    With inFile
      .WriteNodeStart(inTag, inTabs)
      .WriteValueLine("ModelID", ModelID, inTabs + 1)
      .WriteValueLine("IDName", IDName, inTabs + 1)
      .WriteValueLine("Caption", Caption, inTabs + 1)
      .WriteValueLine("OffsetZ", DblToStr(OffsetZ), inTabs + 1)
      .WriteValueLine("NotDesigned", NoDesign.ToString, inTabs + 1)
      .WriteAttributeLine("Pt1", inTabs + 1, "X", DblToStr(CLine.Pt1.X), "Y", DblToStr(CLine.Pt1.Y))
      .WriteAttributeLine("Pt2", inTabs + 1, "X", DblToStr(CLine.Pt2.X), "Y", DblToStr(CLine.Pt2.Y))
      ' The curve segment is written only for curved lines; when the tag is absent on reading,
      ' CLine.CurveSegment is left as it was.
      If CLine.HasCurve Then CLine.CurveSegment.WriteToXML(inFile, inTabs + 1, "CurveSegment")
      MatProps.WriteToXML(inFile, inTabs + 1, "RCMaterialProps")
      XSection.WriteToXML(inFile, inTabs + 1, "SDBeamXS")
      DesignPts.WriteToXML(inFile, inTabs + 1, "SDBeamDesignPoints")

      .WriteNodeEnd(inTag, inTabs)
    End With
  End Function

  ''' <summary>
  ''' Gives every design point the start point's X and Y; points are indexed 1 to Count.
  ''' </summary>
  Private Function ComputeDesignPointDist() As Boolean
    Dim N As Integer = DesignPts.Count()
    Dim CurDist As Double
    CurDist = CLine.Pt1.X
    Dim curOrd As Double = CLine.Pt1.Y
    For i = 1 To N
      DesignPts.Items(i).ComputeDistance(CurDist, curOrd)
    Next
  End Function
End Structure
