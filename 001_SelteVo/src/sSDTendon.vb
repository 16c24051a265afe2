Option Compare Text
Imports ZENLELIX_GeomMethods_NET.cGMGlobals

''' <summary>
''' structure to store tendons profiles
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendon
    Implements System.IComparable
    ''' <summary>
    ''' Model ID
    ''' </summary>
    ''' <remarks></remarks>
    Public ModelID As String
    ''' <summary>
    ''' ID Name From Schedule
    ''' </summary>
    ''' <remarks></remarks>
    Public IDName As String
    ''' <summary>
    ''' Caption Name From Schedule
    ''' </summary>
    ''' <remarks></remarks>
    Public Caption As String
    ''' <summary>
    ''' User defined group if using Benchmark, 
    ''' Assigned id in Etabs if tendons have the same label and section names
    ''' </summary>
    ''' <remarks></remarks>
    Public GroupID As Integer
    ''' <summary>
    ''' Property Type
    ''' </summary>
    ''' <remarks></remarks>
    Public PropType As String
    ''' <summary>
    ''' Layer Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Layer As String
    ''' <summary>
    ''' Center line in plan view (2d view)
    ''' </summary>
    ''' <remarks></remarks>
    Public CLPlan As sPolyLine2D
    ''' <summary>
    ''' Top of Concrete Datum Location
    ''' </summary>
    ''' <remarks></remarks>
    Public DatumOffset As Double
    ''' <summary>
    ''' start end type
    ''' </summary>
    ''' <remarks></remarks>
    Public StartType As DetTendonEndTypes
    ''' <summary>
    ''' End end type
    ''' </summary>
    ''' <remarks></remarks>
    Public EndType As DetTendonEndTypes
    ''' <summary>
    ''' Center line in 3d view in plan view (2d view)
    ''' </summary>
    ''' <remarks></remarks>
    Public Curve3D As sGMPline
    ''' <summary>
    ''' jacking force
    ''' </summary>
    ''' <remarks></remarks>
    Public JackingForce As Double

    ''' <summary>
    ''' number of strands
    ''' </summary>
    ''' <remarks></remarks>
    Public NStrands As Integer
    '***Added 4/15/2019****************************************************
    '' help for consolidate multiple tendons into one schedule
    '' tendons that have the same number strands and force, and shape
    ''*********************************************************************
    ''' <summary>
    ''' True if this tendon is the master tendon for what ever files have 
    ''' been seen so far.
    ''' </summary>
    ''' <remarks></remarks>
    Public IsMaster As Boolean
    ''' <summary>
    ''' id of save as master tendon for this one.
    ''' </summary>
    ''' <remarks></remarks>
    Public MasterID As String
    ''' <summary>
    ''' save as comma delimited list of other tendons that
    ''' are used if this was set as a master;
    ''' only filled in for the master shape
    ''' </summary>
    ''' <remarks></remarks>
    Public SimilarList As String
    ''' <summary>
    ''' duplicate the geometry of these tendons that
    ''' is not part of the public variables
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Duplicate() As sSDTendon
        ' Assigning Me copies the structure's fields by value; the plan and 3D point lists get
        ' their own copies, so editing the copy's geometry leaves this tendon alone.
        Duplicate = Me
        Duplicate.CLPlan = CLPlan.Duplicate
        Duplicate.Curve3D = Curve3D.Duplicate
    End Function

    ''' <summary>
    ''' Convert the CLine in plan to sLine2D and return the Line
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCLine2D() As sLine2D
        ' Only the first and last plan points are used, so bends in CLPlan are ignored. Points are
        ' 1-based, and CLPlan must hold at least one point.
        Dim Count As Integer = CLPlan.Points.Count
        Return New sLine2D(CLPlan.Points(1), CLPlan.Points(Count))
    End Function
    ''' <summary>
    ''' Generate the elevation view of a tendon line CLPlan.Curve3D from the top down 
    ''' use the elevation view to check if there is lone span
    ''' </summary>
    ''' <param name="inScaleX"></param>
    ''' <param name="inScaleY"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateElevationView(ByVal inScaleX As Double,
                                          ByVal inScaleY As Double) As sView2D

        ' Unrolls Curve3D: X is the running plan (XY) distance along the curve and Y is Z. For
        ' example, (0,0,5),(3,4,2) gives (0,5),(5,2).
        Dim outView As New sView2D("")
        Dim PL As New sPolyLine2D(0)

        'generate the elevation view of the tendon curve 3d
        Dim Count As Integer = Curve3D.Points.Count
        ' With fewer than two points, an empty view is returned without FinalizeView.
        If Count > 1 Then
            Dim RunToDate As Double = 0.0
            PL.Points.Add(New sPoint2D(0.0, Curve3D.Points(1).Z))
            For i As Integer = 2 To Count
                ' The step uses horizontal distance only, so a purely vertical segment adds zero
                ' run.
                RunToDate += Math.Sqrt((Curve3D.Points(i).X - Curve3D.Points(i - 1).X) ^ 2.0 + _
                                       (Curve3D.Points(i).Y - Curve3D.Points(i - 1).Y) ^ 2.0)
                Dim elev As Double = Curve3D.Points(i).Z
                PL.Points.Add(New sPoint2D(RunToDate, elev))
            Next

            ' Repeated 3D vertices add zero run and so produce coincident 2D points; duplicates
            ' are removed only after the whole list is built.
            PL.Points.RemoveDuplicates()
            ' The tag marks this pline as the tendon centerline within the view.
            PL.DisplayTag = RCDetViewItems.TendonCLine.ToString
            outView.Plines.Add(PL)
            outView.FinalizeView()
        End If

        Return outView
    End Function

    ''' <summary>
    ''' generate the elevation view of a tendon line CLPlan.Curve3D from the top down 
    ''' use the elevation view to check if there is lone span
    ''' </summary>
    ''' <param name="inScaleX"></param>
    ''' <param name="inScaleY"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateElevationPline(ByVal inScaleX As Double, 
                                           ByVal inScaleY As Double) As sPolyLine2D

        ' Applies the same unrolling as GenerateElevationView but returns the pline alone, with no
        ' display tag or view.
        Dim outView As New sView2D("")
        Dim PL As sPolyLine2D

        'generate the elevation view of the tendon curve 3d
        Dim Count As Integer = Curve3D.Points.Count
        If Count > 1 Then
            Dim RunToDate As Double = 0.0
            PL.Points.Add(New sPoint2D(0.0, Curve3D.Points(1).Z))
            For i As Integer = 2 To Count
                RunToDate += Math.Sqrt((Curve3D.Points(i).X - Curve3D.Points(i - 1).X) ^ 2.0 + _
                                       (Curve3D.Points(i).Y - Curve3D.Points(i - 1).Y) ^ 2.0)
                Dim elev As Double = Curve3D.Points(i).Z
                PL.Points.Add(New sPoint2D(RunToDate, elev))
            Next

            PL.Points.RemoveDuplicates()
        End If

        Return PL
    End Function
    ''' <summary>
    ''' find the peak points on the top portion of the line
    ''' </summary>
    ''' <param name="inPL"></param>
    ''' <param name="inPercentTol"></param>
    ''' <param name="inDistTol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTopPeakYPoints(ByVal inPL As sPolyLine2D,
                                      ByVal inPercentTol As Double,
                                      ByVal inDistTol As Double) As sPoints2D
        Dim numPoints As Integer = inPL.Points.Count
        Dim OutPoints As New sPoints2D(numPoints)
        ' Start value for the running maximum; after the shift below, every Y is at least 0.
        Dim YMax As Double = -100000.0
        Dim yDif As Double
        Dim ySum As Double
        Dim kount As Integer = 0
        'get hight of the pline
        Dim PBound As New sBounds2D(0.0)
        inPL.UpdateBounds(PBound)
        ' Shifting so the lowest point sits at Y = 0 makes the percent threshold relative to the
        ' profile's own depth. For example, Y from -2 to 6 becomes 0 to 8.
        inPL.Move(0.0, -PBound.MinY) 'move it up to be all positive

        ' Profiles with fewer than four points yield no peaks.
        If numPoints > 3 Then
            Dim PlPoints As sPoint2D() = inPL.Points.Points
            For i As Integer = 1 To numPoints
                YMax = Math.Max(PlPoints(i).Y, YMax)
            Next

            ' YMax becomes the height threshold. For example, a highest point of 8 and
            ' inPercentTol 50 give 4.
            YMax = YMax * inPercentTol / 100.0

            ' The end points need only be higher than their neighbour; they skip the height and
            ' step tests.
            If PlPoints(1).Y > PlPoints(2).Y Then 'first point is a peak
                kount += 1
                OutPoints.Points(kount).X = PlPoints(1).X
                OutPoints.Points(kount).Y = PlPoints(1).Y
            End If

            For j As Integer = 2 To numPoints - 1
                yDif = PlPoints(j).Y - PlPoints(j - 1).Y
                ySum = PlPoints(j + 1).Y - PlPoints(j).Y
                ' An interior peak rises or stays flat into j and then strictly falls. At least
                ' one side step must exceed 15% of the threshold, and the point must be at or
                ' above the threshold. With a threshold of 4, a step must exceed 0.6.
                If (yDif >= 0.0 And ySum < 0.0) AndAlso (Math.Abs(yDif) > 0.15 * YMax Or Math.Abs(ySum) > 0.15 * YMax) AndAlso PlPoints(j).Y >= YMax Then
                    kount += 1
                    OutPoints.Points(kount).X = PlPoints(j).X
                    OutPoints.Points(kount).Y = PlPoints(j).Y
                End If
            Next

            If PlPoints(numPoints).Y > PlPoints(numPoints - 1).Y Then 'last point is a peak
                kount += 1
                OutPoints.Points(kount).X = PlPoints(numPoints).X
                OutPoints.Points(kount).Y = PlPoints(numPoints).Y
            End If
            ' Trims the output to the peaks actually found.
            ReDim Preserve OutPoints.Points(kount)
        Else
            ReDim OutPoints.Points(kount)
        End If
        'purge point that close to each other
        For i As Integer = 1 To kount
            OutPoints.Points(i).Alive = True
        Next
        ' Peaks within inDistTol in X merge into the earlier one, which keeps the higher Y. When
        ' the heights differ by no more than the threshold, X moves to the midpoint. For example,
        ' (10,5) and (12,4.5) with tol 3 and threshold 4 become (11,5). The kept peak's X moves,
        ' so later comparisons use the moved X.
        For i As Integer = 1 To kount
            If OutPoints.Points(i).Alive = True Then
                For j As Integer = i + 1 To kount
                    If Math.Abs(OutPoints.Points(j).X - OutPoints.Points(i).X) <= inDistTol Then
                        OutPoints.Points(j).Alive = False
                        If Math.Abs(OutPoints.Points(j).Y - OutPoints.Points(i).Y) <= YMax Then
                            OutPoints.Points(i).X = (OutPoints.Points(j).X + OutPoints.Points(i).X) / 2.0
                        ElseIf OutPoints.Points(j).Y > OutPoints.Points(i).Y Then
                            OutPoints.Points(i).X = OutPoints.Points(j).X
                        End If
                        OutPoints.Points(i).Y = Math.Max(OutPoints.Points(j).Y, OutPoints.Points(i).Y)
                    End If
                Next
            End If
        Next
        'remove any point labeled false
        OutPoints.Purge()
        'move it back down to match input
        OutPoints.Move(0.0, PBound.MinY)
        inPL.Move(0.0, PBound.MinY)

        Return OutPoints
    End Function
    ''' <summary>
    ''' check if tendons cross the jack location bounds
    ''' </summary>
    ''' <param name="inBounds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckCrossesBounds(ByVal inBounds As sBounds2D) As Boolean

        Dim lLines2D As sLines2D = CLPlan.GetLines()
        Dim count As Integer = lLines2D.Count
        For i As Integer = 1 To count
            Dim L2d As sLine2D = lLines2D(i)
            ' Only each segment's two ends and its midpoint are tested. A segment passing through
            ' the bounds with all three points outside returns False.
            If inBounds.CheckPointInside(L2d.Pt1) Or inBounds.CheckPointInside(L2d.GetMidPoint()) Or inBounds.CheckPointInside(L2d.Pt2) Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' comparisons of tendon shapes
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
        ' The result is an ObjectCompareResults code, not an ordering. None is kept when obj
        ' cannot be converted, because the exception is swallowed.
        Dim compareResult As ObjectCompareResults = ObjectCompareResults.None
        Try
            'try to convert to this object type
            Dim CompObj As sSDTendon = CType(obj, sSDTendon)
            'check for match
            '1. check the length of the CLPlan and the number of points in the Curve3D
            Dim Tol As Double = cApp.Tol.PointMerge * 10.0

            ' Shapes count as alike when plan lengths agree within ten times the point-merge
            ' tolerance and Curve3D has the same number of points.
            If cApp.IsEqual(Me.CLPlan.Length(), CompObj.CLPlan.Length(), Tol) AndAlso
                Me.Curve3D.Points.Count = CompObj.Curve3D.Points.Count Then
                'check property by parameters
                Dim DoChkParams As Boolean = True
                ' Equal jacking force, using cApp.IsEqual's default tolerance, gives PartailMatch;
                ' a different force gives NoMatch.
                If cApp.IsEqual(Me.JackingForce, CompObj.JackingForce) Then
                    DoChkParams = False
                End If
                If DoChkParams Then
                    compareResult = ObjectCompareResults.NoMatch
                Else
                    compareResult = ObjectCompareResults.PartailMatch
                End If
            End If
        Catch ex As Exception

        End Try

        Return compareResult

    End Function


    ''' <summary>
    ''' Generate the start and end Jack and Anchor shape 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function JanckAnchor3D() As sGMAreas
        'add 3d Jack
        Dim JAOut As New sGMAreas(0)
        Dim numpoints As Integer = Curve3D.Points.Count
        ' Requires three or more points; tendons with two points or fewer get no jack or anchor.
        If numpoints > 2 Then
            Dim JanckView As sGMAreas = Get3DJackView()
            Dim AnchorView As sGMAreas = Get3DAnchorView()

            Dim StartLine As New sGMLine(Me.Curve3D.Points(1),
                                     Me.Curve3D.Points(2), "")

            ' EndLine runs from the last point back to the previous one, so the anchor faces into
            ' the tendon just as the jack does at the start.
            Dim EndLine As New sGMLine(Me.Curve3D.Points(numpoints),
                                     Me.Curve3D.Points(numpoints - 1), "")

            Dim Vect As sVector3 = StartLine.ToVector
            Vect.Normalize()
            Dim M As sMatrix = GetMatrixForGlobalZToVector(Vect)
            ' Shapes are built along global Z, rotated onto the segment direction about the
            ' origin, and only then moved to the end point. Swapping these steps would rotate the
            ' moved shape about the origin.
            JanckView.TransformByMatrix(M)
            JanckView.Move(StartLine.Pt1.X, StartLine.Pt1.Y, StartLine.Pt1.Z)
            JAOut.AddAreas(JanckView)

            Vect = EndLine.ToVector
            Vect.Normalize()
            M = GetMatrixForGlobalZToVector(Vect)
            AnchorView.TransformByMatrix(M)
            AnchorView.Move(EndLine.Pt1.X, EndLine.Pt1.Y, EndLine.Pt1.Z)
            JAOut.AddAreas(AnchorView)
        End If


        Return JAOut
    End Function

    Private Function Get3DJackView() As sGMAreas
        Get3DJackView = New sGMAreas(0)
        '*8Localize Text
        Dim LocText As String = "Jack"
        Dim CoverDepth As Double = 4.0
        'cover depth for anchor shape = cover -1
        Dim CoverDepthAnchor As Double = (CoverDepth - 1.0) / 2.0
        'assume the heigth is 9
        Dim JackHieght As Double = 9.0
        Dim Cube As New sGMSolid
        Cube.MakeCube()
        ' The Z scale of -1 places the 4 x 4 plate on the negative Z side.
        Cube.Scale(CoverDepth, CoverDepth, -1.0)
        Get3DJackView.AddAreas(Cube.Faces)

        'add a cone
        Dim Cone1 As New sGMSolid
        Cone1.MakeCone(2.0, 16)
        ' Cone X/Y scale is (4 - 1) / 2 = 1.5 and Z is -9, then it is raised 4.5. These sizes are
        ' fixed and read no tendon or slab value.
        Cone1.Scale(CoverDepthAnchor, CoverDepthAnchor, -JackHieght)
        Cone1.Move(0.0, 0.0, JackHieght / 2.0)
        Get3DJackView.AddAreas(Cone1.Faces)

        'add just to make sure that is why this is done
        Get3DJackView.AssignDispTag(LocText)
    End Function


    Private Function Get3DAnchorView() As sGMAreas
        Get3DAnchorView = New sGMAreas(0)
        '*8Localize Text
        Dim LocText As String = "Anchor"
        Dim CoverDepth As Double = 4.0
        'cover depth for anchor shape = cover -1
        Dim CoverDepthAnchor As Double = (CoverDepth - 1.0)
        'assume the length is 3 inches, may need to change this later
        Dim JackHieght As Double = 3.0
        Dim Cube As New sGMSolid
        Cube.MakeCube()
        Cube.Scale(CoverDepth, CoverDepth, -1.0)
        Get3DAnchorView.AddAreas(Cube.Faces)

        'add a small cone
        Dim Cone1 As New sGMSolid
        Cone1.MakeCone(1.0, 16)
        ' Unlike the jack, the anchor cone is not halved: X/Y scale is 3, length 3, raised 1.5.
        Cone1.Scale(CoverDepthAnchor, CoverDepthAnchor, -JackHieght)
        Cone1.Move(0.0, 0.0, JackHieght / 2.0)
        Get3DAnchorView.AddAreas(Cone1.Faces)

        'add just to make sure that is why this is done
        Get3DAnchorView.AssignDispTag(LocText)

    End Function
    ''' <summary>
    ''' save out a single tendon profile structure data into XML file
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <param name="inTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer,
                               ByVal inTag As String) As Boolean

        'set some tags
        CLPlan.XMLTag = "CLPlan"
        ' These tags must match the "CLPlan" and "Curve3D" names that ReadFromXML dispatches on.
        Curve3D.XMLTag = "Curve3D"
        'start it
        With inFile
            .WriteNodeStart(inTag, inTabs)
            ' Values are written one tab deeper than their node.
            If Me.ModelID <> "" Then .WriteValueLine("ModelID", Me.ModelID, inTabs + 1)
            .WriteValueLine("IDName", Me.IDName, inTabs + 1)
            .WriteValueLine("Caption", Me.Caption, inTabs + 1)
            .WriteValueLine("GroupID", CDbl(Me.GroupID), inTabs + 1)
            .WriteValueLine("PropType", Me.PropType, inTabs + 1)
            .WriteValueLine("Layer", Me.Layer, inTabs + 1)
            .WriteValueLine("DatumOffset", cApp.DblToStr(Me.DatumOffset), inTabs + 1)
            .WriteValueLine("JackingForce", cApp.DblToStr(Me.JackingForce), inTabs + 1)
            .WriteValueLine("NStrands", cApp.DblToStr(CDbl(Me.NStrands)), inTabs + 1)
            .WriteValueLine("StartType", Me.StartType.ToString(), inTabs + 1)
            .WriteValueLine("EndType", Me.EndType.ToString(), inTabs + 1)
            '***Added 4/15/2019****************************************************
            '' help for consolidate multiple tendons into one schedule
            '' tendons that have the same number strands and force, and shape
            ''*********************************************************************
            ' save as comma delimited list of other tendons that
            ' are used if this was set as a master;
            ' only filled in for the master shape
            If Me.SimilarList <> "" Then .WriteValueLine("SimilarList", Me.SimilarList, inTabs + 1)

            Me.CLPlan.WriteToXML(inFile, inTabs + 1)
            Me.Curve3D.WriteToXML(inFile, inTabs + 1, "Curve3D")
            .WriteNodeEnd(inTag, inTabs)
        End With

    End Function
    ''' <summary>
    ''' read from XML file for a single tendon profile structure data
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inEndTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        ' Stops at inEndTag or at end of file. Unknown tags are skipped, and fields absent from
        ' the file keep their current values. Option Compare Text makes these tag tests
        ' case-insensitive.
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim Tt As String = inFile.TagText

            If Tt = "ModelID" Then
                Me.ModelID = inFile.ValString()
            ElseIf Tt = "IDName" Then
                Me.IDName = inFile.ValString()
            ElseIf Tt = "Caption" Then
                Me.Caption = inFile.ValString()
            ElseIf Tt = "GroupID" Then
                GroupID = inFile.ValInteger
            ElseIf Tt = "PropType" Then
                Me.PropType = inFile.ValString()
            ElseIf Tt = "Layer" Then
                Me.Layer = inFile.ValString()

            ElseIf Tt = "DatumOffset" Then
                Me.DatumOffset = inFile.ValDouble()
            ElseIf Tt = "JackingForce" Then
                JackingForce = inFile.ValDouble
            ElseIf Tt = "NStrands" Then
                Me.NStrands = inFile.ValInteger()
                '***Added 4/15/2019****************************************************
                '' help for consolidate multiple tendons into one schedule
                '' tendons that have the same number strands and force, and shape
                ''*********************************************************************
            ElseIf Tt = "IsMaster" Then
                ' True if this tendon is the master tendon for what ever files have 
                ' been seen so far.
                Me.IsMaster = inFile.ValBool()
            ElseIf Tt = "MasterID" Then
                ' id of save as master tendon for this one.
                Me.MasterID = inFile.ValString()

            ElseIf Tt = "SimilarList" Then
                ' save as comma delimited list of other tendons that
                ' are used if this was set as a master;
                ' only filled in for the master shape
                Me.SimilarList = inFile.ValString()

            ElseIf Tt = "EndType" Then
                ' Enum.Parse is case-sensitive here and throws ArgumentException for a name not in
                ' DetTendonEndTypes.
                EndType = System.Enum.Parse(GetType(DetTendonEndTypes), inFile.ValString)

            ElseIf Tt = "StartType" Then
                StartType = System.Enum.Parse(GetType(DetTendonEndTypes), inFile.ValString)

            ElseIf Tt = "CLPlan" Then
                ' Passes the current end tag so the nested reader stops at the close of its own
                ' node.
                Me.CLPlan.ReadFromXML(inFile, inFile.TagTextEnd)

            ElseIf Tt = "Curve3D" Then
                Me.Curve3D.ReadFromXML(inFile, inFile.TagTextEnd)

            ElseIf Tt = inEndTag Then
                Exit Do
            End If
        Loop
    End Function

End Structure
