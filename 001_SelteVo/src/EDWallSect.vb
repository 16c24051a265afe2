' Describes one designed wall section and a 1-based list of them, both loaded from an XML file. A
' section holds its story, pier or spandrel, member lists, steel ratios, bar choices, and top and
' bottom reference points with their section-design sections. The list reader creates one section
' for each EDWallSection tag and lets it read its own tags up to the matching end tag, then
' numbers the sections. For detailing, a wall panel quad becomes a strip polygon along the panel
' centreline. The strip is carried into the bottom section's local frame through RefPointBot and
' LocalRefPoint and is used to select rebar callouts in plan or in elevation.
Option Compare Text
Imports CalvoNex.cFile.cXMLFile
Imports CalvoNex.cRebar
Imports System.Drawing.Drawing2D
Imports System.Math

Public Structure sEDWallSection
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public IDName As String
   Public ModelID As String
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public StoryID As Integer
   Public PierID As Integer
   Public SpandID As Integer
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public ObjTypeList() As Integer
   ''' <summary>
   ''' Both member lists are 1-based integer arrays parsed from comma-separated text; slot 0 holds
   ''' 0.
   ''' </summary>
   Public ObjIDList() As Integer
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public DesignType As WallDesignTypes
   Public ToBeDesigned As Boolean
   Public Seismic As Boolean
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public TotAstRTop As Double
   Public TotAstRBot As Double
   Public TotAstRShearH As Double
   Public TotAstRShearV As Double
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public CornerBarDesig As String
   Public CornerBarArea As Double
   Public SideBarDesig As String
   Public SideBarArea As Double
   Public SideBarS As Double
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public RefPointTop As sPoint3D
   ''' <summary>
   ''' The detailing functions use X and Y as the plan position and Z as a rotation angle.
   ''' </summary>
   Public RefPointBot As sPoint3D
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public SDSectionTop As sEDSDSection
   ''' <summary>
   ''' The detailing functions below read only this bottom section and its LocalRefPoint.
   ''' </summary>
   Public SDSectionBot As sEDSDSection
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   ''' <summary>
   ''' Reads Wall section or related data from a file in XML format.
   ''' </summary>
   ''' <param name="inFile">The file object from which the XML data should be read.</param>
   ''' <param name="inEndTag">The tag that indicates that all the wall section data has been read.</param>
   ''' <returns>True if there was a problem reading the wall section data.</returns>
   Public Function ReadFromXML(ByRef inFile As cXMLFile,
                               ByVal inEndTag As String) As Boolean
      Dim Tag As String
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      ReDim Me.ObjTypeList(0 To 0)
      ' ObjTypeList and ObjIDList start as one 0 slot, so they are never Nothing even when their
      ' tags are missing.
      ReDim Me.ObjIDList(0 To 0)

      ' Reads one line per pass; if the file ends before inEndTag, the loop stops and bar
      ' designations stay exactly as read.
      Do Until inFile.EOF()
         '''''''''''''''''''''''''''''''''''''''''''''''''''''
         inFile.ReadNextLine()
         ' Option Compare Text makes these tag comparisons case-insensitive, and tags not listed
         ' are skipped. Three of the ratios also accept a second tag name, such as AstTop for
         ' TotAstRatioTop.
         Tag = inFile.TagText
         '''''''''''''''''''''''''''''''''''''''''''''''''''''
         If (Tag = "ModelID") Then
            Me.ModelID = inFile.ValString
         ElseIf (Tag = "StoryID") Then
            Me.StoryID = inFile.ValInteger
         ElseIf (Tag = "PierID") Then
            PierID = inFile.ValInteger
         ElseIf (Tag = "SpandralID") Then
            SpandID = inFile.ValInteger
         ElseIf (Tag = "ObjTypeList") Then
            ObjTypeList = ConvertStringToArray(inFile.ValString)
         ElseIf (Tag = "ObjIDList") Then
            ObjIDList = ConvertStringToArray(inFile.ValString)
         ElseIf (Tag = "DesignType") Then
            ' Enum.Parse throws ArgumentException when the text is not a WallDesignTypes member
            ' name.
            DesignType = CType([Enum].Parse(GetType(WallDesignTypes), inFile.ValString), WallDesignTypes)
         ElseIf (Tag = "ToBeDesigned") Then
            ToBeDesigned = inFile.ValBool
         ElseIf (Tag = "Seismic") Then
            Seismic = inFile.ValBool
         ElseIf (Tag = "TotAstRatioTop" OrElse Tag = "AstTop") Then
            TotAstRTop = inFile.ValDouble
         ElseIf (Tag = "TotAstRatioBot" OrElse Tag = "AstBot") Then
            TotAstRBot = inFile.ValDouble
         ElseIf (Tag = "ShearAstRatio" OrElse Tag = "AstAH") Then
            TotAstRShearH = inFile.ValDouble
         ElseIf (Tag = "AstAv") Then
            TotAstRShearV = inFile.ValDouble
         ElseIf (Tag = "CornerBarArea") Then
            CornerBarArea = inFile.ValDouble
         ElseIf (Tag = "CornerBarDesig") Then
            CornerBarDesig = inFile.ValString
         ElseIf (Tag = "SideBarDesig") Then
            SideBarDesig = inFile.ValString
         ElseIf (Tag = "SideBarArea") Then
            SideBarArea = inFile.ValDouble
         ElseIf (Tag = "SideBarSpacing") Then
            SideBarS = inFile.ValDouble
         ElseIf (Tag = "RefPointTop") Then
            ' The point is built from the tag's comma-separated attribute values read as doubles.
            RefPointTop = New sPoint3D(inFile.AttributesDouble(","))
         ElseIf (Tag = "RefPointBot") Then
            RefPointBot = New sPoint3D(inFile.AttributesDouble(","))
         ElseIf (Tag = "EDSDSectionTop") Then
            ' The nested reader consumes lines up to this tag's end tag, so this loop resumes
            ' after the whole sub-element.
            SDSectionTop.ReadFromXML(inFile, inFile.TagTextEnd)
         ElseIf (Tag = "EDSDSectionBot") Then
            SDSectionBot.ReadFromXML(inFile, inFile.TagTextEnd)
         ElseIf (Tag = inEndTag) Then
            ' Designations are matched against the application's rebar set only here, after all
            ' tags are read; empty designations are left as they are.
            If (Me.SideBarDesig <> "") Then Me.SideBarDesig = cApp.RebarSet.FindMatchingDesig(Me.SideBarDesig)
            If (Me.CornerBarDesig <> "") Then
               Me.CornerBarDesig = cApp.RebarSet.FindMatchingDesig(Me.CornerBarDesig)
            End If
            Exit Do
         End If
         '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Loop

   End Function
   ''' <summary>
   ''' Splits on commas into a 1-based integer array: "3,7,9" gives slots 0..3 holding 0,3,7,9. CInt
   ''' throws InvalidCastException on an empty or non-numeric piece, so an empty string fails.
   ''' </summary>
   Private Function ConvertStringToArray(inStr As String) As Integer()
      Dim ArrayS() As String
      Dim NA As Integer
      Dim ArrayI() As Integer
      Dim inda As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''
      ArrayS = inStr.Split(",".ToCharArray)
      NA = ArrayS.GetUpperBound(0)
      ReDim ArrayI(0 To NA + 1)
      For inda = 0 To NA
         ArrayI(inda + 1) = CInt(ArrayS(inda))
      Next inda
      Return ArrayI
   End Function
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Function GetRebarExtCallInPlanForDetQuad(ByVal inQuad As sEDWallDetQuad) As sEDRebarExtCall
      ' Builds a strip covering the quad's X extent plus EXT at each end and the wall thickness
      ' plus EXT on each face. It places the strip along the panel centreline and moves it into
      ' the bottom section's frame, then selects the rebar calls inside it. The calls are mapped
      ' back to a frame with the centreline's first point as origin and its direction along X.
      Dim tempBounds As sBounds2D
      Dim tempL As sLine2D
      Dim panA As Double
      Dim panL As Double
      Dim EXT As Double = 3
      Dim Th As Double

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempBounds = New sBounds2D(0)
      ' The bounds start empty and grow to cover the quad's points; only MinX and MaxX are used
      ' below.
      inQuad.Quad.UpdateBounds(tempBounds)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempL = inQuad.PanelCL
      panA = tempL.AngleDeg
      panL = tempL.Length

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Th = CDbl(inQuad.Thickness / 2)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      'We need to define a polygon at the CL of the quad. 
      Dim polaxis As New sLine2D(tempBounds.MinX - EXT, 0, tempBounds.MaxX + EXT, 0)
      ' Example: thickness 8 gives Th 4, so the strip spans -7 to 7 across the axis; an X range of
      ' 10..50 makes it run from 7 to 53 along the axis.
      Dim tempPoly As New sPolygon2D(0)

      'Make the polygon extended at the top and bottom
      tempPoly.MakeFromLine(polaxis, -Th - EXT, Th + EXT, False)

      'Rotate the polygon to the angle of the quad to which it will be applied
      tempPoly.Rotate(-panA)
      ' Rotating by -panA and then moving by Pt1 lays the strip on the panel centreline, so the
      ' quad's X values act as distances along the line from Pt1.
      tempPoly.Move(tempL.Pt1.X, tempL.Pt1.Y)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempPoly.Move(-RefPointBot.X, -RefPointBot.Y)
      ' These three steps map model plan coordinates into the bottom section's frame: shift by
      ' RefPointBot, turn by its Z angle, then offset by LocalRefPoint.
      tempPoly.Rotate(RefPointBot.Z)
      tempPoly.Move(SDSectionBot.LocalRefPoint.X, SDSectionBot.LocalRefPoint.Y)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Dim RebarCalls As sLineDotCalls
      ' The section selects only the rebar calls that fall inside the strip, so the EXT margin
      ' also catches bars lying just outside the quad.
      RebarCalls = SDSectionBot.GenerateRebarCallsInPlanWithinPolygon(tempPoly)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      RebarCalls.Move(-SDSectionBot.LocalRefPoint.X, -SDSectionBot.LocalRefPoint.Y)
      ' The first three transforms undo the section mapping in reverse order. The last two express
      ' the calls relative to Pt1 with the centreline along X, the inverse of the placement above.
      RebarCalls.Rotate(-RefPointBot.Z)
      RebarCalls.Move(RefPointBot.X, RefPointBot.Y)
      RebarCalls.Move(-tempL.Pt1.X, -tempL.Pt1.Y)
      RebarCalls.Rotate(panA)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Return (New sEDRebarExtCall() With {.Calls = RebarCalls})

   End Function
   ''' <summary>
   ''' Builds the same strip in the section frame as the plan version, but passes the quad and
   ''' inBarX to the elevation generator. Its calls are returned without being mapped back, so they
   ''' keep whatever frame that generator gives them.
   ''' </summary>
   Public Function GetRebarExtCallInElevationForDetQuad(ByVal inQuad As sEDWallDetQuad,
                                                        ByVal inBarX As Double) As sEDRebarExtCall
      Dim tempBounds As sBounds2D
      Dim tempL As sLine2D
      Dim panA As Double
      Dim panL As Double
      Dim EXT As Double = 3
      Dim Th As Double

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempBounds = New sBounds2D(0)
      inQuad.Quad.UpdateBounds(tempBounds)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempL = inQuad.PanelCL
      panA = tempL.AngleDeg
      panL = tempL.Length

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Th = CDbl(inQuad.Thickness / 2)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      'We need to define a polygon at the CL of the quad. 
      Dim polaxis As New sLine2D(tempBounds.MinX - EXT, 0, tempBounds.MaxX + EXT, 0)
      Dim tempPoly As New sPolygon2D(0)

      'Make the polygon extended at the top and bottom
      tempPoly.MakeFromLine(polaxis, -Th - EXT, Th + EXT, False)

      'Rotate the polygon to the angle of the quad to which it will be applied
      tempPoly.Rotate(-panA)
      tempPoly.Move(tempL.Pt1.X, tempL.Pt1.Y)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      tempPoly.Move(-RefPointBot.X, -RefPointBot.Y)
      tempPoly.Rotate(RefPointBot.Z)
      tempPoly.Move(SDSectionBot.LocalRefPoint.X, SDSectionBot.LocalRefPoint.Y)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Dim RebarCalls As sLineDotCalls
      RebarCalls = SDSectionBot.GenerateRebarCallsInElevationWithinPlanPolygon(tempPoly, inQuad, inBarX)

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      Return (New sEDRebarExtCall() With {.Calls = RebarCalls})

   End Function

End Structure

''' <summary>
''' Same 1-based layout as the other lists: slot 0 unused and Count equal to the upper bound.
''' </summary>
Public Structure sEDWallSections
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Items() As sEDWallSection
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub New(ByVal inCount As Integer)
      ReDim Me.Items(0 To inCount)
   End Sub
   Public Function Count() As Integer
      If Me.Items Is Nothing = False Then
         Count = Me.Items.GetUpperBound(0)
      Else
         Count = 0
      End If
   End Function
   Default Public Property Item(ByVal Index As Integer) As sEDWallSection
      '''''''''''''''''''''''''''''''''''''''''''''''
      Get
         ' Out-of-range reads return a default section, and out-of-range writes are dropped.
         If Index >= 0 AndAlso Index <= Me.Count Then
            Item = Me.Items(Index)
         Else
            Item = New sEDWallSection
         End If
      End Get
      '''''''''''''''''''''''''''''''''''''''''''''''
      Set(ByVal Value As sEDWallSection)
         If Index >= 0 AndAlso Index <= Me.Count Then
            Me.Items(Index) = Value
         End If
      End Set
      '''''''''''''''''''''''''''''''''''''''''''''''
   End Property
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub Add(ByVal inObj As sEDWallSection)
      Dim ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      ind = Me.Count + 1
      ReDim Preserve Items(0 To ind)
      Me.Items(ind) = inObj
   End Sub
   Public Sub Add(ByVal inObjs As sEDWallSections)
      Dim IndAdd As Integer
      Dim IndTot As Integer
      Dim Ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      IndAdd = inObjs.Count
      IndTot = Me.Count
      ReDim Preserve Items(0 To IndTot + IndAdd)
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      For Ind = 1 To IndAdd
         ' Appended items follow the existing ones: 4 existing and 3 added fill slots 5 to 7.
         Me.Items(IndTot + Ind) = inObjs.Item(Ind)
      Next Ind
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
   End Sub
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   ''' <summary>
   ''' Reads Wall sections or related data from a file in XML format.
   ''' </summary>
   ''' <param name="inFile">The file object from which the XML data should be read.</param>
   ''' <param name="inEndTag">The tag that indicates that all the wall sections had been read.</param>
   ''' <returns>True if there was a problem reading the wall section data.</returns>
   Public Function ReadFromXML(ByRef inFile As cXMLFile,
                               ByVal inEndTag As String) As Boolean
      Dim Tag As String
      Dim DimArray As Integer
      Dim NG As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''
      DimArray = 10
      ' Starts with room for 10 sections, so Count means sections read only after the end tag
      ' trims the array.
      ReDim Me.Items(0 To DimArray)
      NG = 0

      Do Until inFile.EOF()
         '''''''''''''''''''''''''''''''''''''''''''''''
         inFile.ReadNextLine()
         Tag = inFile.TagText

         '''''''''''''''''''''''''''''''''''''''''''''''
         If (Tag = "EDWallSection") Then
            ' Each EDWallSection tag opens one section, which reads its own tags up to its end
            ' tag.
            NG = NG + 1
            '''''''''''''''''''''''''''''''''''''''''''''''
            If (NG > Me.Items.GetUpperBound(0)) Then
               ' Grows to NG+10 so that resizing happens about once every ten sections rather than
               ' on each one.
               ReDim Preserve Me.Items(0 To NG + 10)
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''
            Me.Items(NG).ReadFromXML(inFile, inFile.TagTextEnd)

            '''''''''''''''''''''''''''''''''''''''''''''''
         ElseIf (Tag = inEndTag) Then
            ' Trims the spare slots so that Count equals the sections read, then numbers them
            ' 1..NG with the same formatter used for wall groups. If the file ends first, the
            ' spare default slots remain.
            ReDim Preserve Me.Items(0 To NG)
            For ind = 1 To NG
               Me.Items(ind).IDName = cApp.FormatSeqNumber("", ind, NG)
            Next ind
            Exit Do
         End If

      Loop

   End Function
   ''''''''''''''''''''''''''''''''''''''''''''''''''''
End Structure
