' Holds the section-designer data for reinforced concrete beams in structures that wrap 1-based
' arrays, where slot 0 is left unused and Count is the upper bound. sSDRCContBeams holds
' continuous beams. It works out each beam's end offsets from the beams or lower columns it meets,
' groups matching beams under a master with a shared caption and merged design points, and reads
' and writes its items as XML. sSDAstPeak holds design points around a peak of required steel and
' turns them and its bar extents into elevation polylines and rebar callouts; sSDAstPeaks collects
' them. Option Compare Text makes every string comparison here, including XML tag checks, ignore
' case.
Option Compare Text

Imports CalvoNex

#Region " Structures and Enumerators "


#Region " 16. Section Designer "

''' <remarks></remarks>
Public Structure sSDRCContBeams
#Region " Variables and Classes "

#Region " Structures "
    ''' <remarks></remarks>
    Public Items() As sSDRCContBeam
#End Region

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Allocates slots 0..inCount, so inCount beams can be stored at indexes 1..inCount.
    ''' </summary>
    Public Sub New(inCount As Integer)
        ReDim Items(inCount)
    End Sub
#End Region

#Region " Standard Methods "


    ''' <summary> Return Start Index of Array </summary>
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            ' The upper bound is the count because index 0 is never used. A one-element array and
            ' Nothing both give 0.
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Public Sub Add(inObj As sSDRCContBeam)
        ' Grows the array by one and stores the new beam at the new top index, so Add on an empty
        ' collection fills slot 1.
        Dim iCount As Integer = Count() + 1
        ReDim Preserve Items(iCount)
        Items(iCount) = inObj
    End Sub


    Public Sub Add(inObjs As sSDRCContBeams)
        Dim iCount As Integer = inObjs.Count()
        Dim CurCount As Integer = Count()
        ' Appends the incoming beams 1..iCount after the current last index. Reading inObjs(i)
        ' goes through its default Item property.
        ReDim Preserve Items(CurCount + iCount)
        For i As Integer = 1 To iCount
            Items(CurCount + i) = inObjs(i)
        Next i
    End Sub


    ''' <summary> Return Lift Object from Collectionm and to Set Collection Object (Sets an object using arraylist) </summary>
    ''' <param name="Index"> Index of Object in Array </param>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As sSDRCContBeam
        Get
            ' Index 0 is accepted here even though the collection never fills it. An index outside
            ' 0..Count returns a default beam instead of throwing.
            If Index >= 0 AndAlso Index <= Count() Then Return Items(Index) _
             Else Return Nothing
        End Get
        Set(ByVal Value As sSDRCContBeam)
            ' Out-of-range writes are silently ignored.
            If Index >= 0 AndAlso Index <= Count() Then Items(Index) = Value
        End Set
    End Property

#End Region

#Region " Assign End Offsets "
    Public Function ComputeEndOffsets() As FunctionResponse
        Dim outRet As FunctionResponse

        ' Sets both ends of every beam from its centre line. Pt1 gives StartOffset and Pt2 gives
        ' EndOffset, each from the same neighbour search.
        For i As Integer = 1 To Count()
            Dim inLine As sLine2D = Items(i).CLine
            Items(i).StartOffset = ComputeOffsetAtEnd(i, inLine.Pt1)
            Items(i).EndOffset = ComputeOffsetAtEnd(i, inLine.Pt2)
        Next i

        Return outRet
    End Function

    ''' <summary>
    ''' Compute Offset at the End Together with a Negative for Drawing Lines in Elevation
    ''' </summary>
    ''' <param name="inID"></param>
    ''' <param name="inPt1"></param>
    ''' <returns></returns>
    Private Function ComputeOffsetAtEnd(ByVal inID As Integer, ByVal inPt1 As sPoint2D) As Double
        ' The offset is decided in three steps. A beam that continues straight through the point
        ' gives 0. Otherwise the result is half the widest crossing beam. If no beam crosses, it
        ' is half the widest lower column at the point.
        Dim inCount As Integer = Count()
        Dim inBm As sLine2D = Items(inID).CLine
        Dim BmAngleDeg As Double = inBm.AngleDeg()
        Dim PtOnBm As Boolean = False
        For i As Integer = 1 To inCount
            If i <> inID Then
                Dim sBm As sLine2D = Items(i).CLine
                ' A neighbour counts as continuing this beam when its direction is within 10
                ' degrees, its OffsetZ is within 3, and one of its end points coincides with
                ' inPt1.
                If Math.Abs(sBm.AngleDeg() - BmAngleDeg) <= 10 Then
                    If Math.Abs(Items(i).OffsetZ - Items(inID).OffsetZ) < 3 Then
                        If inPt1.CheckOnPoint(sBm.Pt1) Or inPt1.CheckOnPoint(sBm.Pt2) Then
                            PtOnBm = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next i

        Dim dRet As Double = 0
        ' Only an end that does not run on into a continuing beam is pulled back. A continued end
        ' keeps an offset of 0.
        If Not PtOnBm Then

            ' Check for Connecting Beams at Plan Level
            For i As Integer = 1 To inCount

                If i <> inID Then
                    Dim sBm As sLine2D = Items(i).CLine
                    ' Any other beam whose line passes within ten times the point-merge tolerance
                    ' of this end is treated as a support. For example, crossing beams with bottom
                    ' widths 300 and 400 give max(150, 200) = 200.
                    If sBm.IsPointOnLine(inPt1, cApp.Tol.PointMerge * 10) Then
                        ' Only beams with at least one cross-section range, stored at index 1,
                        ' contribute. Their width is taken from the first range only.
                        If Items(i).XSRange.GetUpperBound(0) > 0 Then
                            Dim dBmB As Double = Items(i).XSRange(1).XS.BotB / 2
                            dRet = Math.Max(dRet, dBmB)
                        End If
                    End If
                End If

            Next i

            ' Then Check for Columns if there is Nothing at Plan Level
            If dRet = 0 Then

                ' The column fallback runs only when no crossing beam was found. It searches only
                ' this beam's own LowerCols.
                inCount = Items(inID).LowerCols.Count()
                For i As Integer = 1 To inCount

                    Dim inSCol As sSDRCColumn = Items(inID).LowerCols(i)
                    If inSCol.Center.DistanceFromPoint(inPt1) < (cApp.Tol.PointMerge * 10) Then
                        inSCol = Items(inID).LowerCols(i)
                        ' The column width is measured along this beam's line, so a rectangular
                        ' column gives a different half-width depending on the beam's direction.
                        Dim dColW As Double = inSCol.XSection.WidthAlongLine(inBm)
                        dRet = Math.Max(dRet, dColW / 2)
                    End If

                Next i

            End If

        End If

        Return dRet
    End Function

#End Region

#Region " Group Similar Beams "
    Public Function GroupSimilarBeams() As sSDRCContBeams
#Region " Declare Variables "
        ' The output is sized for the worst case of every beam being its own group. It is trimmed
        ' to the real group count before the design points are merged.
        Dim inCount As Integer = Count()
        Dim outCBs As New sSDRCContBeams(inCount)
        Dim inDone(inCount) As Boolean
        Dim lOutCount As Integer = 0

        Dim sMemIDPre As String
        sMemIDPre = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix)
#End Region

#Region " Assign IDNames "

        For i As Integer = 1 To inCount
            ' Numbers the beams in order. These names are written into SimilarList and later
            ' converted back into array indexes.
            Items(i).IDName = cApp.FormatSeqNumber("", i, inCount)
        Next i
#End Region

#Region " Check For Similar _ Add "
        For i As Integer = 1 To inCount
            ' Any beam not yet claimed by an earlier group becomes a master, and its group number
            ' decides its caption (prefix plus 1, 2, 3...).
            If Not inDone(i) Then
                lOutCount += 1
                outCBs(lOutCount) = Items(i)
                inDone(i) = True

                outCBs.Items(lOutCount).IsMaster = True
                Items(i).IsMaster = True
                Items(i).MasterID = i.ToString
                Items(i).Caption = sMemIDPre & lOutCount.ToString
                Items(i).SimilarList = Items(i).IDName
                ' The master lists itself first in SimilarList and SimilarCLines, so a group of
                ' one still names its own beam.
                Items(i).SimilarCLines.Add(Items(i).CLine)

                For j As Integer = 1 To inCount

                    ' Only beams not already claimed are compared, so each beam joins at most one
                    ' group, namely the first master that matches it.
                    If Not inDone(j) Then

                        If cApp.CompareObjectsMatch(Items(i), Items(j), False) Then
                            outCBs.Items(lOutCount).SimilarList &= "," & Items(j).IDName
                            Items(i).SimilarList &= "," & Items(j).IDName
                            Items(i).SimilarCLines.Add(Items(j).CLine)
                            ' Members get the master's MasterID and caption. AssignIDNameFromPrefs
                            ' later relies on the shared MasterID to renumber captions.
                            Items(j).MasterID = Items(i).MasterID
                            Items(j).Caption = Items(i).Caption
                            inDone(j) = True
                        End If

                    End If
                Next j

                ' Storing Items(i) again after the inner loop puts the master's final SimilarList,
                ' SimilarCLines and flags into the output slot. Example: with four beams where
                ' only 1 and 3 match, the output holds three groups and the first lists beams 1
                ' and 3.
                outCBs(lOutCount) = Items(i)
            End If
        Next i

        ' Assign Design Points
        ReDim Preserve outCBs.Items(lOutCount)
        For i As Integer = 1 To lOutCount
            Dim inStrList As String
            inStrList = outCBs.Items(i).SimilarList
            If inStrList = "" Then Continue For
            Dim inArr() As String

            ' Each name is turned back into an index with CInt, so each entry in SimilarList must
            ' parse to the position of its beam in Items.
            inArr = inStrList.Split(",".ToCharArray)
            For j As Integer = 0 To inArr.GetUpperBound(0)
                If inArr(j) = "" Then Continue For
                Dim ID As Integer
                ID = CInt(inArr(j))
                ' The group's design points are merged as maxima over every listed beam, the
                ' master included, so the master's output envelopes the whole group.
                outCBs.Items(i).DesignPts.UpdateMaxValues(Items(ID).DesignPts)

            Next j
        Next i
#End Region

        Return outCBs
    End Function

#End Region

#Region " Assign IDNames from Prefs "
    ''' <summary>
    ''' Assign IDNames from Prefs
    ''' </summary>
    Public Sub AssignIDNameFromPrefs()
        ' Renumbers captions in master order. This lets the prefix preference change after
        ' grouping without rerunning GroupSimilarBeams.
        Dim sMemIDPre As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix)
        Dim inCount As Integer = Count()
        Dim lOutCount As Integer = 0

        For i As Integer = 1 To inCount
            If Items(i).IsMaster Then
                lOutCount += 1
                Items(i).Caption = sMemIDPre & lOutCount.ToString
                For j As Integer = 1 To inCount
                    ' Members are found by matching MasterID, and the master matches itself. A
                    ' caption therefore follows its group even where members sit before their
                    ' master in the array.
                    If Items(j).MasterID = Items(i).MasterID Then
                        Items(j).Caption = sMemIDPre & lOutCount.ToString
                    End If
                Next j
            End If
        Next i

    End Sub

#End Region

#Region " Write to XML "

    ''' <summary>
    ''' Write This Object's XML Data to the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inTabs">The Number of Tabs to be added to the tag</param>
    ''' <param name="inTag">The Tag to add before the data. If Empty then the Default Tag will be used</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) _
                              As Boolean

        With inFile
            ' Each beam is written one tab deeper under a fixed "RCBeamCont" tag. ReadFromXML
            ' looks for that same tag.
            .WriteNodeStart(inTag, inTabs)
            For i As Integer = 1 To Count()
                Items(i).WriteToXML(inFile, inTabs + 1, "RCBeamCont")
            Next i
            .WriteNodeEnd(inTag, inTabs)
        End With


    End Function

    ''' <summary>
    ''' Read the XML Data for This object from the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inEndTag">The EndTag to Stop Reading</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        ' Reading starts with 10 spare slots and grows in steps. Whatever was in Items before is
        ' discarded.
        Dim inInc As Integer = 10
        ReDim Items(inInc)

        Dim lCount As Integer = 0
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim sTag As String = inFile.TagText()
            If sTag = "RCBeamCont" Then
                lCount += 1
                ' When the next beam would exceed the array, it is resized to lCount plus 10 extra
                ' slots.
                If lCount > Items.GetUpperBound(0) Then
                    ReDim Preserve Items(lCount + inInc)
                End If
                ' Each beam reads up to its own closing tag, so this loop resumes after it.
                Items(lCount).ReadFromXML(inFile, inFile.TagTextEnd)
            ElseIf sTag = inEndTag Then
                ' On the end tag the array is trimmed to exactly the beams read. If the file ends
                ' first, the padded slots remain and are counted.
                ReDim Preserve Items(lCount)
                Exit Do
            End If
        Loop
    End Function

#End Region


End Structure


''' <summary> The Structure of a Design Point along a Beam </summary>
''' <remarks></remarks>
Public Structure sSDAstPointDesign

#Region " Variables and Classes "
#Region " Structures "
    ''' <summary>
    ''' Dim fields in a structure are public, so Req is as accessible as the fields below it.
    ''' </summary>
    Dim Req As Double

    Public Prov As Double
    Public BarList As String

    Public Dist As Double
    Public Alive As Boolean

#End Region
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Only the distance and required value are set. Prov stays 0, BarList stays Nothing and Alive
    ''' stays False.
    ''' </summary>
    Public Sub New(ByVal inDist As Double, ByVal inReq As Double)
        Me.Dist = inDist
        Me.Req = inReq
    End Sub


#End Region

End Structure

''' <summary>
''' Holds the flags and values used for a peak's bar rules. The constructor sets only the four
''' switches, and AssignData sets the left/right percentages, distances, bend codes, placement codes
''' and minimum ratio.
''' </summary>
Public Structure sSDAstRuleLimits
#Region " Variables and Classes "

    Public PercL As Double
    Public PercR As Double
    Public X1L As Double
    Public X1R As Double
    Public X2L As Double
    Public X2R As Double
    Public BarBend1L As RebarEndCodes
    Public BarBend2L As RebarEndCodes
    Public BarBend1R As RebarEndCodes
    Public BarBend2R As RebarEndCodes
    Public BarPlaceType1 As RebarPlacementCodes
    Public BarPlaceType2 As RebarPlacementCodes
    Public Dim CheckCurt As Boolean
    Public Dim UseRules As Boolean
    Public Dim UseTypical As Boolean
    Public Dim CheckMin As Boolean
    Public Dim MinAstRatio As Double
    Public Dim MinAstPerL As Double
    Public Dim TypicalAstPerL As Double

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Leaves every numeric and code field at its default until AssignData is called.
    ''' </summary>
    Public Sub New(ByVal inUseRules As Boolean, ByVal inCheckCurt As Boolean, ByVal inUseTypical As Boolean, _
                  ByVal inCheckMin As Boolean)
        Me.UseRules = inUseRules
        Me.UseTypical = inUseTypical
        Me.CheckCurt = inCheckCurt
        Me.CheckMin = inCheckMin
    End Sub

#End Region

    ''' <summary>
    ''' MinAstPerL and TypicalAstPerL are not set here or in the constructor, so they must be
    ''' assigned directly.
    ''' </summary>
    Public Sub AssignData(inPercL As Double, ByVal inPercR As Double,
                          ByVal inX1L As Double, ByVal inX1R As Double,
                          ByVal inX2L As Double, ByVal inX2R As Double,
                          ByVal inMinAstRatio As Double,
                          ByVal inBend1L As RebarEndCodes, ByVal inBend1R As RebarEndCodes,
                          ByVal inBend2L As RebarEndCodes, ByVal inBend2R As RebarEndCodes,
                          ByVal inPlaceCode1 As RebarPlacementCodes, ByVal inPlaceCode2 As RebarPlacementCodes)
        Me.PercL = inPercL
        Me.PercR = inPercR
        Me.X1L = inX1L
        Me.X1R = inX1R
        Me.X2L = inX2L
        Me.X2R = inX2R
        Me.BarBend1L = inBend1L
        Me.BarBend1R = inBend1R
        Me.BarBend2L = inBend2L
        Me.BarBend2R = inBend2R
        Me.BarPlaceType1 = inPlaceCode1
        Me.BarPlaceType2 = inPlaceCode2

        Me.MinAstRatio = inMinAstRatio

    End Sub

End Structure
#End Region

#Region " 16. Section Designer "

''' <remarks></remarks>
Public Structure sSDAstPeak
#Region " Variables and Classes "
#Region " Structures "
    ''' <summary>
    ''' Seven design points describe one peak along the beam, from the outer limit P1 through the
    ''' high point to the outer limit P2. Only five of them feed the polyline and scaling methods.
    ''' </summary>
    Dim LimitP1 As sSDAstPointDesign
    Dim AtStart As sSDAstPointDesign
    Dim AtLeft50High As sSDAstPointDesign
    Dim High As sSDAstPointDesign
    Dim AtRight50High As sSDAstPointDesign
    Dim AtEnd As sSDAstPointDesign
    Dim LimitP2 As sSDAstPointDesign

    Public BarExts As sRebarExtents
    Public Location As AstPeakLocationTypes
    Public RuleLimits As sSDAstRuleLimits

    Public XMLTag As String

#End Region
#End Region

    ''' <summary>
    ''' Copies every field by assignment into a new peak.
    ''' </summary>
    Public Function Duplicate() As sSDAstPeak
        Dim Retval As New sSDAstPeak
        Retval.LimitP1 = Me.LimitP1
        Retval.AtStart = Me.AtStart
        Retval.AtLeft50High = Me.AtLeft50High
        Retval.High = Me.High
        Retval.AtRight50High = Me.AtRight50High
        Retval.AtEnd = Me.AtEnd
        Retval.LimitP2 = Me.LimitP2
        Retval.BarExts = Me.BarExts
        Retval.Location = Me.Location
        Retval.RuleLimits = Me.RuleLimits
        Retval.XMLTag = Me.XMLTag

        Return Retval
    End Function

#Region " To Polyline in Elevation "
    ''' <summary>
    ''' Returns the Polyline in Elevation with Y Scaled
    ''' </summary>
    ''' <param name="inSy"></param>
    ''' <returns></returns>
    Public Function ToPolyline(ByVal inSy As Double) As sPolyLine2D
        ' Builds five vertices, at points 1..5 of the polyline, from LimitP1, AtStart, High, AtEnd
        ' and LimitP2. The two 50% points are not drawn.
        Dim lLen As Integer = 5

        Dim outPline As New sPolyLine2D(lLen)
        ' X is the distance along the beam and Y is the required area times inSy. For example, Req
        ' 1200 with inSy 0.01 plots at Y 12.
        outPline.Points(1) = New sPoint2D(LimitP1.Dist, LimitP1.Req * inSy)
        outPline.Points(2) = New sPoint2D(AtStart.Dist, AtStart.Req * inSy)
        outPline.Points(3) = New sPoint2D(High.Dist, High.Req * inSy)
        outPline.Points(4) = New sPoint2D(AtEnd.Dist, AtEnd.Req * inSy)
        outPline.Points(5) = New sPoint2D(LimitP2.Dist, LimitP2.Req * inSy)

        Return outPline
    End Function


    Public Function GetBarPLinesInElevation() As sPolyLines2D
        Dim lCount As Integer = BarExts.Count()
        Dim outPLines As New sPolyLines2D(lCount)

        For i As Integer = 1 To lCount

            Dim inExt As iRebarExtent = BarExts.Item(i)
            ' Each extent is converted to a single extent to reach its rebar shape, flip flags and
            ' origin.
            Dim sExt As sRebarExtentSingle = inExt
            Dim inPLine As sPolyLine2D = sExt.Rebar.GetElevationViewPline()
            ' The bar's own elevation polyline is duplicated, then mirrored, moved and assigned a
            ' level on the copy.
            outPLines(i) = inPLine.Duplicate

            ' Mirroring is applied before the move, so the bar flips about the axes at its local
            ' origin and not at its placed position.
            If sExt.FlipX Then outPLines(i).MirrorAboutX()
            If sExt.FlipY Then outPLines(i).MirrorAboutY()

            outPLines(i).Move(sExt.Origin.Point.X, sExt.Origin.Point.Y)
            outPLines.PLines(i).LevelZ = sExt.Origin.Point.Z
            ' The bar diameter is stored on the first vertex. Any exception from this is ignored
            ' and the polyline is returned without it.
            Try
                outPLines.PLines(i).Points.Points(1).Dia = sExt.Rebar.Dia
            Catch ex As Exception

            End Try

        Next i
        Return outPLines
    End Function

#End Region

#Region " Update Callouts "
    ''' <summary>
    ''' Groups the bars crossing the peak position by level and returns one callout per occupied
    ''' level, with leaders stacked upward from inY0. It also adds one callout for hanger bars, and
    ''' raises outMaxY to the highest leader end.
    ''' </summary>
    Public Function GetCalloutsInElevation(ByVal inSupp As sSDBeamSupports, ByVal inDx As Double, ByVal inDy As Double, _
                                          ByVal inY0 As Double, ByRef outMaxY As Double) As sAnnotations2D
        Dim outAnnots As New sAnnotations2D

        ' Levels are indexed by each extent's LevelID, which must stay within 0..50 to fit these
        ' arrays.
        Dim inLevels As Integer = 50
        Dim sRebarDesig(inLevels) As String
        Dim sBarMark(inLevels) As String
        Dim sRebarPlacement(inLevels) As String
        Dim dBarY(inLevels) As Double

        Dim inSuppCount As Integer = inSupp.Count()
        Dim inY As Double = High.Dist
        Dim lCount As Integer = BarExts.Count()

        For i As Integer = 1 To lCount
            Dim inBound As sBounds3D = BarExts.Item(i).Bounds
            ' A bar is included if its X range covers High.Dist, or if one end lies within 6 units
            ' of it while the other end reaches it.
            If (inBound.MinX <= inY And inBound.MaxX >= inY) _
            Or (Math.Abs(inBound.MinX - inY) < 6 And inBound.MaxX >= inY) _
            Or (inBound.MinX <= inY And Math.Abs(inBound.MaxX - inY) < 6) Then
                Dim lLevelID As Integer = BarExts.Item(i).LevelID
                ' Several bars on one level are joined with "|" separators, which
                ' GenerateRebarCall later splits. The level keeps the MaxY of the last bar added.
                sRebarDesig(lLevelID) &= "|" & BarExts.Item(i).BarDesig
                sBarMark(lLevelID) &= "|" & BarExts.Item(i).BarMark
                sRebarPlacement(lLevelID) &= "|" & BarExts.Item(i).BarPlace.ToString
                dBarY(lLevelID) = inBound.MaxY
            End If
        Next i

        Dim sJumpFac As Double = 1
        ' First peaks place callouts 2 steps to the right, intermediate peaks 1 step, and last
        ' peaks 2 steps to the left.
        Select Case Location
            Case AstPeakLocationTypes.First
                sJumpFac = 2
            Case AstPeakLocationTypes.Intermediate
                sJumpFac = 1
            Case AstPeakLocationTypes.Last
                sJumpFac = -2
        End Select

        If inSuppCount > 0 Then
            For i As Integer = 1 To inSuppCount
                ' A peak that falls inside a support is moved off it. A last peak moves from X1 to
                ' the left, and the others move from X2 to the right.
                If (inY >= inSupp.Item(i).X1 And inY <= inSupp.Item(i).X2) Then
                    If Location = AstPeakLocationTypes.Last Then
                        inY = inSupp.Item(i).X1 + (inDx * sJumpFac)
                    Else
                        inY = inSupp.Item(i).X2 + (inDx * sJumpFac)
                    End If
                End If
            Next i
        End If

        Dim lDrawCount As Integer = 0
        ' Levels are walked from the top down, so level 50 gets the lowest leader and level 1 the
        ' highest. Level 0 is never drawn.
        For i As Integer = inLevels To 1 Step -1
            If sRebarDesig(i) <> "" Then
                lDrawCount += 1
                Dim sTxt As String = cAppDet.GenerateRebarCall(sBarMark(i), sRebarDesig(i), sRebarPlacement(i), "|")
                ' The further a level is from the bottom, the further its callout is pushed
                ' sideways. For example, inY 5000, inDx 100, level 3 and factor 2 give X 5600.
                Dim inX As Double = inY + (inDx * i * sJumpFac)
                Dim inY1 As Double = dBarY(i)
                Dim inY2 As Double = inY0 + (inDy * lDrawCount)
                Dim inCall As New sCallOut2D(sTxt, inX, inY1, inDx * sJumpFac, inY2)
                outAnnots.Add(inCall)

                outMaxY = Math.Max(outMaxY, inY2)
            End If
        Next i

        ' The designation arrays are reset to two slots for the hanger callout. dBarY is not
        ' reset, so the hanger leader starts at level 1's bar Y from above.
        inLevels = 1
        ReDim sRebarDesig(inLevels)
        ReDim sBarMark(inLevels)
        ReDim sRebarPlacement(inLevels)
        For i As Integer = 1 To lCount
            Select Case BarExts(i).Tag
                Case "Hanger1", "Hanger2"
                    Dim sBarExt As sRebarExtentSingle = CType(BarExts.Item(i), sRebarExtentSingle)
                    Dim inBound As sBounds3D = BarExts.Item(i).Bounds
                    sRebarDesig(1) &= "|" & BarExts.Item(i).BarDesig
                    sBarMark(1) &= "|" & BarExts.Item(i).BarMark
                    sRebarPlacement(1) &= "|" & BarExts.Item(i).BarPlace
                    ' The callout sits at the midpoint of the last hanger bar found. All hanger
                    ' bars are listed in the one callout.
                    inY = (sBarExt.X1 + sBarExt.X2) / 2
            End Select
        Next i

        ' The hanger callout is drawn only when at least one level callout was drawn. Its leader
        ' ends at the first row above inY0.
        If sRebarDesig(1) <> "" And lDrawCount > 0 Then
            lDrawCount += 1
            Dim sTxt As String = cAppDet.GenerateRebarCall(sBarMark(1), sRebarDesig(1), sRebarPlacement(1), "|")
            Dim inX As Double = inY
            Dim inY1 As Double = dBarY(1)
            Dim inCall As New sCallOut2D(sTxt, inX, inY1, inDx, inY0 + inDy)
            outAnnots.Add(inCall)
        End If

        Return outAnnots
    End Function

#End Region

#Region " Beam Spans Update Callouts "
    ''' <summary>
    ''' A simpler variant with a fixed sideways step of 1. It takes only bars whose X range strictly
    ''' covers the peak, anchors leaders at each level's MinY, and stacks leader ends from 0 rather
    ''' than from a base Y.
    ''' </summary>
    Public Function GetCalloutsInElevation(ByVal inSpans As sSDBeamSpans, ByVal inDx As Double, ByVal inDy As Double) As sAnnotations2D
        Dim outAnnots As New sAnnotations2D

        Dim inLevels As Integer = 50
        Dim dBarY(inLevels) As Double
        Dim sRebarDesig(inLevels) As String
        Dim sBarMark(inLevels) As String
        Dim sRebarPlacement(inLevels) As String

        Dim inSpanCount As Integer = inSpans.Count()

        Dim inY As Double = Me.High.Dist
        Dim lCount As Integer = BarExts.Count()

        For i As Integer = 1 To lCount
            Dim inBound As sBounds3D = BarExts.Item(i).Bounds
            If inBound.MinX <= inY And inBound.MaxX >= inY Then
                Dim lLevelID As Integer = BarExts.Item(i).LevelID
                sRebarDesig(lLevelID) &= "|" & BarExts.Item(i).BarDesig
                sBarMark(lLevelID) &= "|" & BarExts.Item(i).BarMark
                sRebarPlacement(lLevelID) &= "|" & BarExts.Item(i).BarPlace.ToString
                dBarY(lLevelID) = inBound.MinY
            End If
        Next i

        Dim sJumpFac As Double = 1

        Dim lDrawCount As Integer = 0
        For i As Integer = inLevels To 1 Step -1
            If sRebarDesig(i) <> "" Then
                lDrawCount += 1
                Dim sTxt As String = cAppDet.GenerateRebarCall(sBarMark(i), sRebarDesig(i), sRebarPlacement(i), "|")
                Dim inX As Double = inY + (inDx * i * sJumpFac)
                Dim inY1 As Double = dBarY(i)
                Dim inCall As New sCallOut2D(sTxt, inX, inY1, inDx * sJumpFac, inDy * lDrawCount)
                outAnnots.Add(inCall)
            End If
        Next i

        Return outAnnots
    End Function

    ''' <summary>
    ''' Multiplies Req and Prov of the five plotted points in place. The two 50% points are left
    ''' unscaled, and ToPolyline applies its own factor on top of this one.
    ''' </summary>
    Public Sub ScaleAstVals(ByVal inSy As Double)

        High.Req *= inSy
        High.Prov *= inSy

        AtStart.Req *= inSy
        AtStart.Prov *= inSy

        AtEnd.Req *= inSy
        AtEnd.Prov *= inSy

        LimitP1.Req *= inSy
        LimitP1.Prov *= inSy

        LimitP2.Req *= inSy
        LimitP2.Prov *= inSy

    End Sub

#End Region

#Region " Write to XML "


    ''' <summary>
    ''' Write This Object's XML Data to the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inTabs">The Number of Tabs to be added to the tag</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) _
                              As Boolean

        ' An empty tag falls back to "SDAstPeak", which is the tag sSDAstPeaks.ReadFromXML looks
        ' for.
        If XMLTag = "" Then XMLTag = "SDAstPeak"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)

            ' Only the bar extents are written. The design points, location and rule limits are
            ' not saved in this node.
            BarExts.WriteToXML(inFile, inTabs + 1)

            .WriteNodeEnd(XMLTag, inTabs)
        End With


    End Function

    ''' <summary>
    ''' Read the XML Data for This object from the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inEndTag">The EndTag to Stop Reading</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean


        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim sTag As String = inFile.TagText()
            If sTag = "RebarExtents" Then
                BarExts.ReadFromXML(inFile, inFile.TagTextEnd)
            ElseIf sTag = inEndTag OrElse sTag = "/" & XMLTag Then
                Exit Do
            End If
        Loop
    End Function

#End Region


    ''' <summary>
    ''' Pairs extents by index with the previous peak, and only when both have the same count.
    ''' Otherwise nothing is synchronised.
    ''' </summary>
    Public Function SynchoriseWithPrevious(ByVal inPrev As sSDAstPeak) As FunctionResponse
        Dim RetVal As FunctionResponse
        If BarExts.Count = inPrev.BarExts.Count Then
            For i As Integer = 1 To BarExts.Count
                BarExts(i).SynchoriseWithPrevious(inPrev.BarExts(i))
            Next
        End If
        Return RetVal
    End Function
End Structure

''' <remarks></remarks>
Public Structure sSDAstPeaks
#Region " Variables and Classes "
#Region " Structures "
    ''' <remarks></remarks>
    Public Items() As sSDAstPeak
    Public XMLTag As String
#End Region

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Allocates slots 0..inCount, with peaks stored at 1..inCount.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
#End Region


    ''' <summary>
    ''' Each peak is copied with its own Duplicate. The collection's XMLTag is not carried over, so
    ''' the copy writes under the default tag unless one is set.
    ''' </summary>
    Public Function Duplicate() As sSDAstPeaks
        Dim lLen As Integer = Count()
        Dim outVal As New sSDAstPeaks(lLen)
        For i As Integer = 1 To lLen
            outVal.Items(i) = Items(i).Duplicate
        Next i
        Return outVal
    End Function

    ''' <summary> Return Start Index of Array </summary>
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary> Return Lift Object from Collectionm and to Set Collection Object (Sets an object using arraylist) </summary>
    ''' <param name="Index"> Index of Object in Array </param>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As sSDAstPeak
        Get
            ' Unlike sSDRCContBeams, index 0 is rejected here. Any index outside 1..Count returns
            ' a default peak.
            If Index > 0 And Index <= Count() Then Return Items(Index) _
            Else Return Nothing
        End Get
        Set(ByVal value As sSDAstPeak)
            ' Writes outside 1..Count are ignored.
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inVal As sSDAstPeak)
        ' Grows by one and stores at the new top index.
        Dim lNum As Integer = Count() + 1
        ReDim Preserve Items(lNum)
        Items(lNum) = inVal
    End Sub

    Public Sub Add(ByVal inVal As sSDAstPeaks)
        Dim inC As Integer = inVal.Count
        Dim myC As Integer = Count()

        ' Appends the incoming peaks 1..inC after the current ones, reading them through Item.
        ReDim Preserve Items(myC + inC)
        For i As Integer = 1 To inC
            Items(myC + i) = inVal.Item(i)
        Next i

    End Sub

#Region " Write to XML "


    ''' <summary>
    ''' Write This Object's XML Data to the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inTabs">The Number of Tabs to be added to the tag</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) _
                              As Boolean
        ' An empty tag falls back to "SDAstPeaks". Each child writes under its own XMLTag, which
        ' defaults to "SDAstPeak".
        If XMLTag = "" Then XMLTag = "SDAstPeaks"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            For i As Integer = 1 To Count()
                Items(i).WriteToXML(inFile, inTabs + 1)
            Next i
            .WriteNodeEnd(XMLTag, inTabs)
        End With


    End Function

    ''' <summary>
    ''' Read the XML Data for This object from the Inputted XMLFile
    ''' </summary>
    ''' <param name="inFile">The XMLFile to Read from</param>
    ''' <param name="inEndTag">The EndTag to Stop Reading</param>
    ''' <returns>Returns false if the End Tag was not found</returns>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Dim inInc As Integer = 10
        Dim lCount As Integer = 0
        ' Starts with 10 slots and adds 10 whenever the count passes the current size. Any
        ' existing items are discarded.
        ReDim Items(inInc)
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim sTag As String = inFile.TagText()
            ' Only child nodes tagged "SDAstPeak" are read, so a peak written under another tag is
            ' skipped.
            If sTag = "SDAstPeak" Then
                lCount += 1
                If lCount > inInc Then
                    inInc += 10
                    ReDim Preserve Items(inInc)
                End If
                ' Each peak is read into a default instance whose XMLTag is empty, so it stops at
                ' its own end tag.
                Items(lCount).ReadFromXML(inFile, inFile.TagTextEnd)
            ElseIf sTag = inEndTag OrElse sTag = "/" & XMLTag Then
                ' Trims the array to the peaks read once the closing tag is reached.
                ReDim Preserve Items(lCount)
                Exit Do
            End If
        Loop
    End Function

#End Region

End Structure

''' <summary> The Structure of a Design Point along a Beam </summary>
''' <remarks></remarks>
Partial Public Structure sSDAstPointsTB

#Region " Variables and Classes "
#Region " Structures "
    ''' <remarks></remarks>
    Public Items() As sSDAstPointTB
#End Region
#End Region

#Region " Constructors "
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
#End Region

#Region " Standard Methods "


    ''' <summary> Return Start Index of Array </summary>
    Public Function Count() As Integer
        ' Count is the upper bound, so slot 0 is unused as in the other collections.
        If Not Items Is Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

#End Region

End Structure

''' <summary> The Structure of a Design Point along a Beam </summary>
''' <remarks></remarks>
Public Structure sSDAstPoint

#Region " Variables and Classes "
#Region " Structures "
    Dim Req As Double

    Public Prov As Double
    Public Min As Double
    Public Dist As Double
    Public Alive As Boolean

#End Region
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Unlike sSDAstPointDesign, these constructors mark the point Alive.
    ''' </summary>
    Public Sub New(ByVal inDist As Double, ByVal inReq As Double)
        Me.Dist = inDist
        Me.Req = inReq
        Me.Alive = True
    End Sub

    Public Sub New(ByVal inDist As Double, ByVal inReq As Double, ByVal inProv As Double)
        Me.Dist = inDist
        Me.Req = inReq
        Me.Prov = inProv
        Me.Alive = True
    End Sub

#End Region

    ''' <summary>
    ''' Scales the three area values in place and leaves Dist unchanged, so the point stays at the
    ''' same position along the beam.
    ''' </summary>
    Public Sub Scale(ByVal inS As Double)
        Req *= inS
        Min *= inS
        Prov *= inS
    End Sub

End Structure
#End Region

#End Region
