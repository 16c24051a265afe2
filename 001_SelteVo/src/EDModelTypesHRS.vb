' Steel beam and column records are read from a model XML stream and turned into elevation and
' plan geometry and into sSDRC objects. Each record parses its own fields in ReadFromXML, and the
' beam collection reads a run of such records into its 1-based Items array, growing it as it goes.
' Beams are then grouped: GroupSimilarBeams renumbers IDNames, marks one master per group of
' matching beams and returns only the masters. AssignIDNameFromPrefs later rebuilds captions from
' the IsMaster and MasterID values that grouping leaves behind. Text comparison is
' case-insensitive for the whole file, so XML tag matching and MasterID tests ignore case.
Option Compare Text

#Region "Created Objects"

Public Structure sEDBeamHRS
    Implements IComparable  ' for sorting
    ''' <summary>
    ''' unique ID for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim ModelID As Integer
    ''' <summary>
    ''' ID Name for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim IDName As String
    ''' <summary>
    ''' Caption for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim Caption As String
    ''' <summary>
    ''' Copied into each member ID built by GetMembIDsAlongPolyline.
    ''' </summary>
    Dim StoryID As Integer
    ''' <summary>
    ''' Centerline of beam member - top of steel
    ''' </summary>
    ''' <remarks></remarks>
    Dim CLine As sLine3D

    ''' <summary>
    ''' End offsets, trimmed from the plan length in GetPolygonsInElevation; Offset1 also shifts the
    ''' result along X.
    ''' </summary>
    Dim Offset1 As Double
    Dim Offset2 As Double

    ''' <summary>
    ''' Structural Member Cross Section Shape
    ''' </summary>
    ''' <remarks></remarks>
    Dim XSection As sSDBeamXS

    ''' <summary>
    ''' Filled in by GroupSimilarBeams: MasterID holds the master's index as text, and SimilarList
    ''' holds comma-separated IDNames with the master's own name first.
    ''' </summary>
    Dim IsMaster As Boolean
    Dim MasterID As String
    Dim SimilarList As String

    ''' <summary>
    ''' Composite and reaction values are only filled by ReadFromXML in this file.
    ''' </summary>
    Dim IsComposite As Boolean
    Dim CompXS As String
    Dim CompFy As Double
    Dim StudLayout As String
    Dim StudDia As Double
    Dim Camber As Double
    Dim ReacLeft As Double
    Dim ReacRight As Double
    Dim CompRatio As Double
    Dim Shored As Boolean


    ''' <summary>
    ''' Computes the bounds of the beam in elevation
    ''' </summary>
    ''' <returns>a sBounds2D object</returns>
    ''' <remarks></remarks>
    Public Function ComputeEleBounds() As sBounds2D
        ' Works in the beam's own elevation frame: X runs from 0 to the 3D centerline length, and
        ' Y is measured from the top of steel at 0, with Depth2 above it and Depth below.
        Dim rValue As New sBounds2D(0)
        Dim d As Double
        Dim dFar As Double
        Dim yTOS As Double

        d = -Single.MaxValue
        dFar = Single.MaxValue

        rValue.MinX = 0
        rValue.MaxX = Me.CLine.Length
        yTOS = 0
        rValue.MaxY = yTOS + Me.XSection.Depth2
        rValue.MinY = yTOS - Me.XSection.Depth   ' yBOS

        ' Near and Far are symmetric about the centerline at half the narrower flange width; with
        ' BotB 8 and TopB 6, d becomes -4 and then Max gives -3, so Near is -3 and Far is 3.
        d = -Me.XSection.BotB / 2

        d = Math.Max(d, -Me.XSection.TopB / 2)

        dFar = -d
        rValue.Far = dFar
        rValue.Near = d

        Return rValue

    End Function


    Public Function ToSDRCContBeam() As sSDRCContBeam
        Dim rBeam As New sSDRCContBeam

        rBeam.CLine = CLine.ToLine2D
        ' A single cross-section range covers the whole beam, from 0 to its 3D length; slot 0 of
        ' XSRange stays default, in line with the 1-based arrays used here.
        ReDim rBeam.XSRange(1)
        rBeam.XSRange(1).XS = XSection
        rBeam.XSRange(1).X1 = 0
        rBeam.XSRange(1).X2 = CLine.Length
        Return rBeam
    End Function

    ''' <summary>
    ''' OK to modify resulting polygon object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPolygonsInElevation() As sPolygons2D
        Dim pls As sPolygons2D
        Dim sLine As sLine2D
        Dim x1 As Double
        Dim sCount As Integer
        Dim i As Integer
        Dim l As Double
        Dim pts As sPoints2D

        sLine = Me.CLine.ToLine2D()
        pls = Me.XSection.GetPolygons(True)
        ' The visible span is the plan length less both end offsets; for example, plan length 240
        ' with offsets 6 and 4 gives 230.
        l = sLine.Length - (Me.Offset1 + Me.Offset2)
        Try
            x1 = -Me.XSection.BotB / 2
        Catch ex As Exception
        End Try

        ' The section is turned 90 degrees, and the points of its first polygon that show along
        ' the X axis are collected; each neighbouring pair of those points becomes one strip.
        pls.Rotate(90)
        pts = pls(1).GetVisiblePointsOnXAxis
        sCount = pts.Count
        ' ReDim without Preserve drops the section polygons; slots 1 to sCount-1 are refilled from
        ' point pairs (i, i+1), each strip made with length l.
        ReDim pls.Polygons(sCount - 1)
        For i = 1 To sCount - 1
            pls.Polygons(i).MakeFromLineAlongX(New sLine2D(pts(i), pts(i + 1)), l, 0, False)
        Next
        ' A second 90-degree turn follows, then the strips are shifted by Offset1 so they start
        ' after the first end offset.
        pls.Rotate(90)
        pls.Move(Me.Offset1, 0)

        Return pls
    End Function

    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Dim vCount As Integer
        Dim nv As sPoint2D
        Dim i As Integer

        ' Reads line by line until a tag equal to inEndTag or end of file; unlisted tags are
        ' skipped, and Pt1 and Pt2 come from comma-separated numeric attributes.
        While inFile.EOF = False
            inFile.ReadNextLine()

            Select Case inFile.TagText
                Case "ModelID", "ObjectID"
                    Me.ModelID = inFile.ValInteger
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "Caption"
                    Me.Caption = inFile.ValString
                Case "StoryID"
                    Me.StoryID = inFile.ValInteger
                Case "Pt1"
                    Me.CLine.Pt1 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Pt2"
                    Me.CLine.Pt2 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Offset1"
                    Me.Offset1 = inFile.ValDouble
                Case "Offset2"
                    Me.Offset2 = inFile.ValDouble

                Case "IsComposite"
                    Me.IsComposite = inFile.ValBool
                Case "CompXS"
                    Me.CompXS = inFile.ValString
                Case "CompFy"
                    Me.CompFy = inFile.ValDouble

                Case "StudLayout"
                    Me.StudLayout = inFile.ValString
                Case "StudDia"
                    Me.StudDia = inFile.ValDouble
                Case "Camber"
                    Me.Camber = inFile.ValDouble

                Case "LeftR"
                    Me.ReacLeft = inFile.ValDouble
                Case "RightR"
                    Me.ReacRight = inFile.ValDouble
                Case "Ratio"
                    Me.CompRatio = inFile.ValDouble
                Case "Shored"
                    Me.Shored = inFile.ValBool

                Case "EDFrameXS"
                    ' The nested EDFrameXS block goes to the section's own reader with its end
                    ' tag, so that block is consumed there and not by this loop.
                    Me.XSection.ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag
                    Exit While
            End Select
        End While
    End Function


    ''' <summary>
    ''' used in sorting/indexing
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Returns an ObjectCompareResults code, not an ordering: PartailMatch only when both
        ' centerline lengths are equal by cApp.IsEqual and the cross sections match, otherwise
        ' None. Nothing is compared as a default beam, and any exception, such as obj not being a
        ' sEDBeamHRS, also yields None.
        Dim rValue As ObjectCompareResults = ObjectCompareResults.None
        Dim vObj As sEDBeamHRS
        Dim tol As Double

        Try

            If obj Is Nothing Then
                vObj = New sEDBeamHRS
            Else
                vObj = CType(obj, sEDBeamHRS)
            End If


            tol = cApp.Tol.PointMerge

            ' keep as single item it break up objects by where and where...
            Select Case True
                Case cApp.IsEqual(Me.CLine.Length, vObj.CLine.Length)
                    ' Must match cross section shape
                    Select Case True
                        Case cApp.CompareObjectsMatch(Me.XSection, vObj.XSection, False)
                            rValue = ObjectCompareResults.PartailMatch
                    End Select
            End Select
        Catch ex As Exception
            ' ignore errors
        End Try
        Return rValue
    End Function

End Structure
''' <summary>
''' Beams data
''' </summary>
''' <remarks></remarks>
Public Structure sEDBeamsHRS

    ''' <summary>
    ''' array of sEDBeamHRS objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Items() As sEDBeamHRS

    ''' <summary>
    ''' Arrays here are 1-based: New(n) gives upper bound n, so slots 1 to n are used and slot 0 is
    ''' spare.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Items(inCount)
    End Sub ' New()

    ''' <summary>
    ''' Count is the upper bound, not the array length; a Nothing array counts as 0.
    ''' </summary>
    Public Function Count() As Integer

        If Me.Items IsNot Nothing Then
            Return Me.Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Indexes 0 to Count are accepted; outside that the getter returns a default beam and the
    ''' setter does nothing. The getter returns a copy, so field edits must go through Items.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDBeamHRS
        Get
            If Index >= 0 AndAlso Index <= Me.Count Then Return Me.Items(Index)
            Return Nothing
        End Get
        Set(value As sEDBeamHRS)
            If Index >= 0 AndAlso Index <= Me.Count Then Me.Items(Index) = value
        End Set
    End Property


    ''' <summary>
    ''' Grows by one slot and stores the beam at the new Count; on a Nothing array, ReDim Preserve
    ''' creates it, so the first beam lands in slot 1.
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDBeamHRS)
        Dim cCount, i As Integer

        cCount = Me.Count
        ReDim Preserve Me.Items(cCount + 1)
        Me.Items(cCount + 1) = inObj

    End Sub

    ''' <summary>
    ''' Appends items 1 to inObjs.Count after the current last item; slot 0 of inObjs is not copied.
    ''' </summary>
    Public Sub Add(ByVal inObjs As sEDBeamsHRS)
        Dim i As Integer
        Dim cCount As Integer
        Dim c1Count As Integer

        cCount = inObjs.Count
        c1Count = Me.Count
        ReDim Preserve Me.Items(c1Count + cCount)
        For i = 1 To cCount
            Me.Items(c1Count + i) = inObjs(i)
        Next

    End Sub

    ''' <summary>
    ''' Each polyline segment is tested against every beam's plan line with IsSameRayAsLine, and
    ''' each hit adds a member ID holding the beam's index, Beam, HRS and its StoryID. A beam that
    ''' matches several segments is listed once per segment.
    ''' </summary>
    Function GetMembIDsAlongPolyline(ByVal inPL As sPolyLine2D) As sEDMemberID()

        Dim rValue() As sEDMemberID
        Dim mCount As Integer
        Dim iCount As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Ls As sLines2D
        Dim line2d As sLine2D

        If inPL.Length > 0 Then

            iCount = 100
            ' The buffer starts with 100 slots and grows by 100 when full; the final ReDim trims
            ' it so results sit at 1 to iCount. For a zero-length polyline, only slot 0 is
            ' created.
            ReDim rValue(iCount)
            Dim sbmid As New sEDMemberID

            iCount = 0

            ''Applying beams for polyline.
            mCount = Me.Count

            Ls = inPL.GetLines

            For i = 1 To Ls.Count
                For j = 1 To mCount
                    line2d = Me.Items(j).CLine.ToLine2D

                    If line2d.IsSameRayAsLine(Ls(i)) Then
                        iCount = iCount + 1
                        If iCount > rValue.GetUpperBound(0) Then
                            ReDim Preserve rValue(iCount + 100)
                        End If
                        sbmid = New sEDMemberID(j, MemberTypes.Beam, DetMaterialTypes.HRS, Items(j).StoryID)
                        rValue(iCount) = sbmid
                    End If
                Next
            Next
        End If
        ReDim Preserve rValue(iCount)
        Return rValue

    End Function


    ''' <summary>
    ''' Each beam first gets a sequential IDName, and then each ungrouped beam becomes a master with
    ''' MasterID set to its index and Caption set to prefix plus group number. Every later ungrouped
    ''' beam that cApp.CompareObjectsMatch finds equal takes the master's MasterID and Caption, and
    ''' its IDName is appended to SimilarList. Example: with 4 beams where 1 and 3 match and prefix
    ''' B, the captions are B1, B2, B1, B3.
    ''' </summary>
    Function GroupSimilarBeams() As sEDBeamsHRS

        Dim sCount As Integer
        Dim Beams As sEDBeamsHRS
        Dim i, j, c1 As Integer
        Dim iPrefix As String
        Dim found() As Boolean

        sCount = Me.Count
        Beams = New sEDBeamsHRS(sCount)
        ReDim found(sCount)
        c1 = 0

        iPrefix = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeamHRS.MemberIDPrefix)

        For j = 1 To sCount
            Me.Items(j).IDName = cApp.FormatSeqNumber("", j, sCount)
        Next

        For i = 1 To sCount
            If Not found(i) Then
                c1 = c1 + 1
                ' Beams receives a copy of the structure here, and again once Caption, MasterID
                ' and SimilarList are set on Me.Items(i) below. The appended names are written to
                ' both.
                Beams(c1) = Me.Items(i)
                found(i) = True
                Beams.Items(c1).IsMaster = True
                Me.Items(i).IsMaster = True
                Me.Items(i).MasterID = i.ToString
                Me.Items(i).Caption = iPrefix & c1.ToString()
                Me.Items(i).SimilarList = Me.Items(i).IDName
                Beams.Items(c1) = Me.Items(i)
                ' The loop starts at 1, but found already excludes the master itself and every
                ' beam placed in an earlier group.
                For j = 1 To sCount
                    If Not found(j) AndAlso cApp.CompareObjectsMatch(Me.Items(i), Me.Items(j), False) Then
                        Beams.Items(c1).SimilarList &= "," & Me.Items(j).IDName
                        Me.Items(i).SimilarList &= "," & Me.Items(j).IDName
                        Me.Items(j).MasterID = Me.Items(i).MasterID
                        Me.Items(j).Caption = Me.Items(i).Caption
                        found(j) = True
                    End If
                Next
            End If
        Next

        ' The result holds the c1 masters only, while Me.Items keeps every beam with its group
        ' fields filled in.
        ReDim Preserve Beams.Items(c1)
        Return Beams
    End Function

    ''' <summary>
    ''' Rebuilds Caption only (IDName is untouched) from the current prefix: masters are counted in
    ''' index order, and each beam whose MasterID equals a master's gets that master's caption. It
    ''' depends on IsMaster and MasterID already being set, for example by GroupSimilarBeams.
    ''' </summary>
    Sub AssignIDNameFromPrefs()
        Dim iPrefix As String
        Dim sCount As Integer
        Dim c1 As Integer
        Dim i As Integer
        Dim j As Integer

        iPrefix = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeamHRS.MemberIDPrefix)

        sCount = Me.Count
        c1 = 0
        For i = 1 To sCount
            If Items(i).IsMaster Then
                c1 = c1 + 1
                Items(i).Caption = iPrefix & c1.ToString()

                For j = 1 To sCount
                    If Items(j).MasterID = Items(i).MasterID Then
                        Items(j).Caption = iPrefix & c1.ToString()
                    End If
                Next
            End If

        Next

        ' nothing to return
    End Sub

    ''' <summary>
    ''' Read beams from Model file
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inEndTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim iCount As Integer
        Dim bCount As Integer
        Dim i As Integer
        Dim nv As sPoint2D
        Dim col As UIColors
        Dim w As sEDBeamHRS
        Dim ln As sLine3D

        ' Starts with 10 slots and grows by 10; each EDBeamHRS block is parsed straight into the
        ' array element Items(iCount), so the stored beam itself is filled.
        iCount = 10
        ReDim Me.Items(iCount)


        iCount = 0
        While inFile.EOF = False
            inFile.ReadNextLine()

            Select Case inFile.TagText

                Case "EDBeamHRS"
                    iCount = iCount + 1
                    If iCount > Me.Items.GetUpperBound(0) Then
                        ReDim Preserve Me.Items(iCount + 10)
                    End If
                    Me.Items(iCount).ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag
                    ' Trimming happens only on the end tag; if the file ends first, the spare
                    ' default slots stay and Count includes them.
                    ReDim Preserve Me.Items(iCount)
                    Exit While
            End Select
        End While


    End Function ' ReadFromXML(ByRef inFile as cXMLfile, ByVal inEndTag as string) as boolean


End Structure
''' <summary>
''' Steel Column created from model
''' </summary>
''' <remarks></remarks>
Public Structure sEDColumnHRS
    Implements IComparable  ' for sorting
    ''' <summary>
    ''' unique ID for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim ModelID As Integer
    ''' <summary>
    ''' ID Name for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim IDName As String
    ''' <summary>
    ''' Caption for this object
    ''' </summary>
    ''' <remarks></remarks>
    Dim Caption As String
    Dim StoryID As Integer
    ''' <summary>
    ''' Centerline of the column member
    ''' </summary>
    ''' <remarks></remarks>
    Dim CLine As sLine3D
    Dim XSAngle As Double
    ''' <summary>
    ''' Structural Member Cross Section Shape
    ''' </summary>
    ''' <remarks></remarks>
    Dim XSection As sSDBeamXS
    Dim IsMaster As Boolean
    Dim SimilarList As String
    Dim MasterID As String
    ''' <summary>
    ''' ZOffset for column
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ZOffset() As Double
        ' Base elevation, taken from Pt1, which IsValid expects to be the lower end.
        Return Me.CLine.Pt1.Z
    End Function
    ''' <summary>
    ''' Height of column
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Height() As Double
        Return Math.Abs(Me.CLine.Pt2.Z - Me.CLine.Pt1.Z)
    End Function
    ''' <summary>
    ''' true if object is valid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsValid() As Boolean
        ' Valid only for a vertical member running upward: both ends have equal plan coordinates
        ' by cApp.IsEqual, and Pt2 is above Pt1. For example, (0,0,0)-(0,0,144) passes and the
        ' reversed line fails.
        If Me.CLine.Length > 0 AndAlso
            (cApp.IsEqual(CLine.Pt1.X, CLine.Pt2.X) And
            cApp.IsEqual(CLine.Pt1.Y, CLine.Pt2.Y) And
            CLine.Pt2.Z > CLine.Pt1.Z) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Conver ted column OK to modify resulting column object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToSDRCColumn() As sSDRCColumn
        ' The plan center comes from Pt1, the height from the end elevations, and the location is
        ' always Below.
        Dim rValue As New sSDRCColumn

        rValue.Center = CLine.Pt1.ToPoint2D
        rValue.Height = Me.Height
        rValue.Location = WallColLocationTypes.Below
        rValue.XSection = Me.XSection
        Return rValue

    End Function


    ''' <summary>
    ''' OK to modify resulting polygon object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPolygonsInPlan() As sPolygons2D
        Dim rValue As sPolygons2D

        ' The section outline is moved to Pt1's plan position.
        rValue = Me.XSection.GetPolygons(True)
        rValue.Move(CLine.Pt1.X, CLine.Pt1.Y)

        Return rValue

    End Function

    ''' <summary>
    ''' OK to modify resulting polygon object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPolygonsInElevation(ByVal inLine As sLine2D, ByVal inViewDepth As Double) As sPolygons2D
        Dim inAngle As Double

        ' The column base point, and later its polygons, get the same move to the line's start and
        ' rotation by the line's angle, so local X is tested against the line length and local Y
        ' against the depth band.
        inAngle = inLine.AngleDeg
        Dim colpoint As sPoint2D = Me.CLine.Pt1.ToPoint2D  'centerline point of lower coloumn
        Dim inLength As Double = inLine.Length 'lower beam length
        Dim stPlan As sPolygons2D = New sPolygons2D(0)

        colpoint.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        colpoint.Rotate(inAngle)

        Dim lDepth As Double = Me.XSection.Depth / 2
        Dim rNVect As sPoint2D

        ' The column is drawn only when local X lies within 0 to the line length and local Y lies
        ' from minus half the section depth up to inViewDepth. With length 300 and depth 12,
        ' (100,-4) is accepted and (100,-8) is rejected, returning the empty sPolygons2D(0).
        If colpoint.X >= 0 And colpoint.X <= inLength Then
            If colpoint.Y >= -lDepth And colpoint.Y <= inViewDepth Then

                Select Case Me.XSection.SectionType
                    ' Circular sections are replaced by a single rectangle taken from their plan
                    ' bounds, stored at index 1.
                    Case RALDARENBeamSectionTypes.Circular
                        stPlan = Me.GetPolygonsInPlan
                        Dim Boundslc As New sBounds2D(0)
                        'Drawing the rectangle along the beam 
                        stPlan.UpdateBounds(Boundslc)
                        stPlan.Polygons = New sPolygon2D(1) {}
                        stPlan.Polygons(1) = New sPolygon2D(Boundslc.ToRectangle())
                    Case Else
                        stPlan = Me.GetPolygonsInPlan
                End Select

                If stPlan.Count > 0 Then
                    stPlan.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
                    stPlan.Rotate(inAngle)
                    ' After the shared transform, a further -90 degree turn and a shift of 30 in Y
                    ' are applied before the points visible along X are taken from the first
                    ' polygon.
                    stPlan.Rotate(-90)
                    stPlan.Move(0, 30)
                    Dim p As sPoints2D = stPlan.Polygons(1).GetVisiblePointsOnXAxis

                    Dim cnt As Integer = p.Count
                    ' The polygons are rebuilt as strips between neighbouring visible points, each
                    ' made with the column's Height.
                    ReDim stPlan.Polygons(cnt - 1)
                    For ib As Integer = 1 To cnt - 1
                        stPlan.Polygons(ib).MakeFromLineAlongX(New sLine2D(p(ib), p(ib + 1)), 0, Me.Height, False)
                    Next

                End If

            End If
        End If

        Return stPlan

    End Function


    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Dim vCount As Integer
        Dim nv As sPoint2D
        Dim i As Integer

        ' Uses the same loop as the beam reader, reading XSAngle in place of the offset and
        ' composite fields.
        While inFile.EOF = False
            inFile.ReadNextLine()

            Select Case inFile.TagText
                Case "ModelID", "ObjectID"
                    Me.ModelID = inFile.ValInteger
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "Caption"
                    Me.Caption = inFile.ValString
                Case "StoryID"
                    Me.StoryID = inFile.ValInteger
                Case "Pt1"
                    Me.CLine.Pt1 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Pt2"
                    Me.CLine.Pt2 = New sPoint3D(inFile.AttributesDouble(","))
                Case "XSAngle"
                    Me.XSAngle = inFile.ValDouble
                Case "EDFrameXS"
                    Me.XSection.ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag
                    Exit While
            End Select
        End While
    End Function
    ''' <summary>
    ''' used in sorting/indexing
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Uses the same rule as the beam: PartailMatch when lengths and sections match, otherwise
        ' None, and errors give None.
        Dim rValue As ObjectCompareResults = ObjectCompareResults.None
        Dim vObj As sEDColumnHRS
        Dim tol As Double

        Try
            If obj Is Nothing Then
                vObj = New sEDColumnHRS
            Else
                vObj = CType(obj, sEDColumnHRS)
            End If

            tol = cApp.Tol.PointMerge

            ' keep as single item it break up objects by where and where...
            Select Case True
                Case cApp.IsEqual(Me.CLine.Length, vObj.CLine.Length)
                    ' Must match cross section shape
                    Select Case True
                        Case cApp.CompareObjectsMatch(Me.XSection, vObj.XSection, False)
                            rValue = ObjectCompareResults.PartailMatch
                    End Select
            End Select

        Catch ex As Exception
            ' ignore errors
        End Try
        Return rValue

    End Function

End Structure

#End Region
