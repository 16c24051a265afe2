' Holds one floor's concrete model: grid systems, slab, opening and waffle outlines, beams,
' columns, walls, rebar strips and tendons, plus continuous beams, beam groups and footing objects
' derived from them. ReadFromXML fills the raw collections from an XML stream.
' GenerateAdditionalObjets then builds and groups continuous beams, merges slab outlines, turns
' merged regions that hold no slab into openings, and builds grouped footings. Filter methods
' return subsets by section type, group ID or plan bounds. GetConcereteSurfaces builds 3D areas
' from Z planes, and building those planes calls GenerateAdditionalObjets again, so Slabs,
' Openings, ContBeams and Footings are rewritten on each call.
Option Compare Text
Imports CalvoNex

Public Structure sSDModel
    Public FactLength As Double 'Factors that convert internal unit to current unit system unit.
    Public FactForce As Double 'Factors that convert internal unit to current unit system unit.
    Public GridSystems As sGridSystems2D
    Public Slabs As sSDSlabOutlines
    Public Openings As sSDOpeningOutlines
    Public Waffles As sSDWaffleOutlines
    Public Beams As sSDRCBeams
    Public Columns As sSDRCColumns
    Public Walls As sSDRCWalls
    Public RebarStrips As sSDRebarStrips
    Public Tendons As sSDTendons
    Public Groups() As sSDGroup

    ''' <summary>
    ''' Not read from XML; GenerateAdditionalObjets rebuilds it from Beams on each call and discards
    ''' the old contents.
    ''' </summary>
    Public ContBeams As sSDRCContBeams
    ''' <summary>
    ''' Holds the result of ContBeams.GroupSimilarBeams, set in GenerateAdditionalObjets right after
    ''' the end offsets are computed.
    ''' </summary>
    Public CBGroups As sSDRCContBeams

    ''' <summary>
    ''' Built by GenerateFootings with one sSDSlabObject per Footing-type slab, then grouped using
    ''' the footing member ID prefix from the preferences.
    ''' </summary>
    Public Footings As sSDSlabObjects

    ''' <summary>
    ''' Reads child sections until inEndTag or end of file, and skips unknown tags. Groups are not
    ''' read here.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim sTmp As String
        ' Each child reader is given its own closing tag, so it reads lines up to that tag and
        ' this loop then resumes with the next sibling; tags that match no case are read past and
        ' ignored.
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            sTmp = inFile.TagText
            ' Option Compare Text makes these Case matches case-insensitive, including the match
            ' against inEndTag.
            Select Case sTmp
                Case "GridSystems2D" : GridSystems.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDSlabOutlines" : Slabs.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDSlabOpenings" : Openings.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDWaffleOutlines" : Waffles.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCBeams" : Beams.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCColumns" : Columns.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCWalls" : Walls.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRebarStrips" : RebarStrips.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDTendons" : Tendons.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag : Exit Do
            End Select

        Loop
    End Function

    ''' <summary>
    ''' Counts only exact section-type matches over the 1-based Slabs list; an empty list gives 0.
    ''' </summary>
    Public Function GetSlabCount(inSlabType As RALDARENSlabSectionTypes) As Integer

        Dim m As Integer = Me.Slabs.Count
        Dim i As Integer
        Dim count As Integer = 0
        For i = 1 To m
            If Me.Slabs(i).SectionType = inSlabType Then count += 1
        Next
        Return count
    End Function
    ''' <summary>
    ''' Keeps only Suspended and Drop slabs; mats and footings are left out, unlike the
    ''' GetSlabs(inGrpID) overload, which also keeps mats.
    ''' </summary>
    Public Function GetSlabs() As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            Select Case Slabs(i).SectionType
                Case RALDARENSlabSectionTypes.Suspended, RALDARENSlabSectionTypes.Drop
                    ret.Add(Slabs(i))
            End Select
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Same filter as GetSlabs, but keeps only Mat slabs.
    ''' </summary>
    Public Function GetMats() As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            Select Case Slabs(i).SectionType
                Case RALDARENSlabSectionTypes.Mat
                    ret.Add(Slabs(i))
            End Select
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Keeps only Footing slabs; GenerateFootings uses this list to build one footing object per
    ''' entry.
    ''' </summary>
    Public Function GetFootings() As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            Select Case Slabs(i).SectionType
                Case RALDARENSlabSectionTypes.Footing
                    ret.Add(Slabs(i))
            End Select
        Next
        Return ret
    End Function
    ''' <summary>
    ''' The steps run in a fixed order. Continuous beams are built, then every beam gets its
    ''' columns, then every beam gets its walls, then every beam gets its slab section ranges. Only
    ''' then are the end offsets computed and similar beams grouped. After that the slabs are
    ''' merged, and footings are built last from the merged slab list.
    ''' </summary>
    Public Function GenerateAdditionalObjets() As FunctionResponse
        Dim fr As FunctionResponse
        Dim maxXSGap As Double = 6 '6 feet
        Dim i As Integer
        Me.ContBeams = Me.Beams.GetContinuousBeams
        For i = 1 To Me.ContBeams.Count
            ' maxXSGap is passed to each beam as the gap limit used when it looks for columns.
            Me.ContBeams.Items(i).FindAndAddColumns(Me.Columns, maxXSGap)
        Next
        For i = 1 To Me.ContBeams.Count
            Me.ContBeams.Items(i).FindAndAddWalls(Me.Walls)
        Next
        For i = 1 To Me.ContBeams.Count
            ' Each beam receives the whole model, so it can see all slabs rather than only its
            ' own.
            Me.ContBeams.Items(i).UpdateXSRangeForSlabs(Me)
        Next
        Me.ContBeams.ComputeEndOffsets()
        Me.CBGroups = Me.ContBeams.GroupSimilarBeams
        ' Slab merging is skipped when there are no slabs or quick detailing is on. In that case
        ' Slabs and Openings stay as they were read.
        If Me.Slabs.Count > 0 And cAppDet.Detailer.UseQuickDetailing = False Then
            Dim bnds As sBounds2D = New sBounds2D(0)
            For i = 1 To Me.Slabs.Count
                Dim ol As sSDSlabOutline = Slabs(i)
                ol.MidPlane.UpdateBounds(bnds)
            Next
            ' The merge tolerance scales with plan size and is clamped to 0.01–0.1. For example,
            ' an average size of 500 gives 0.05, 50 gives 0.005 and is raised to 0.01, and 2000
            ' gives 0.2 and is cut to 0.1.
            Dim asz As Double = bnds.AverageSize / 10000
            If asz > 0.1 Then asz = 0.1
            If asz < 0.01 Then asz = 0.01
            ' The point-merge tolerance is changed only while the outlines are merged, and is
            ' reset at the end of this block.
            cApp.Tol.SetPointMerge(asz)
            Dim newSlabs As sSDSlabOutlines = Me.Slabs.GetMergedOutLinesFromMesh()
            ' When the merge yields at most one outline, it replaces Slabs directly and no
            ' openings are added.
            If newSlabs.Count > 1 Then
                For i = 1 To newSlabs.Count

                    ' A merged region is kept as a slab when it contains the centroid of any
                    ' original slab.
                    Dim isInside As Boolean = False
                    For j = 1 To Me.Slabs.Count
                        Dim ol As sSDSlabOutline = newSlabs(i)
                        If ol.MidPlane.CheckPointInside(Me.Slabs.Items(j).MidPlane.Centroid) Then isInside = True : Exit For
                    Next
                    If isInside = False Then
                        ' Fallback test: each original slab is shrunk by 2 and its vertices are
                        ' tested. This catches a merged region that holds part of a slab but not
                        ' its centroid.
                        For j = 1 To Me.Slabs.Count
                            Dim pg As sPolygon2D = Me.Slabs.Items(j).MidPlane.Duplicate
                            pg.Expand(-2) 'move inside 2 inches
                            For k = 1 To pg.Points.Count
                                Dim ol As sSDSlabOutline = newSlabs(i)
                                If ol.MidPlane.CheckPointInside(pg.Points(k)) Then isInside = True : Exit For
                            Next
                            If isInside Then Exit For
                        Next
                    End If
                    If isInside Then
                        newSlabs.Items(i).Alive = True
                    Else
                        newSlabs.Items(i).Alive = False
                    End If

                Next
                ' Slabs is rebuilt from the live regions only. Every region marked not alive is
                ' appended to Openings with its mid-plane and group ID, so it becomes a hole.
                Me.Slabs = New sSDSlabOutlines(0)
                For i = 1 To newSlabs.Count
                    If newSlabs.Items(i).Alive Then
                        Me.Slabs.Add(newSlabs(i))
                    Else
                        Dim ol As New sSDOpeningOutline
                        ol.MidPlane = newSlabs.Items(i).MidPlane
                        ol.GroupID = newSlabs.Items(i).GroupID
                        Me.Openings.Add(ol)
                    End If
                Next
            Else
                Me.Slabs = newSlabs
            End If
            cApp.Tol.ReSetPointMerge()
        End If

        ' Runs on the slab list as it stands after merging, whether or not merging took place.
        GenerateFootings()
        Return fr
    End Function
    ''' <summary>
    ''' ContBeams must already exist, so GenerateAdditionalObjets has to run first.
    ''' </summary>
    Public Sub AssignIDNameFromPrefs()
        Me.ContBeams.AssignIDNameFromPrefs()

    End Sub
    ''' <summary>
    ''' Sets a stacking key on each mid-plane by band. Slabs get 1000, or 2000 when raised and 3000
    ''' when lowered, and Drop slabs get 5000 whatever their offset. Slab thickness is then added,
    ''' so an 8-thick flat slab gets 1008 and a 12-thick drop gets 5012.
    ''' </summary>
    Public Sub AssignTopOrder()
        Dim i As Integer
        For i = 1 To Me.Slabs.Count
            Me.Slabs.Items(i).MidPlane.TopOrder = 1000
            If Me.Slabs(i).OffsetZ > 0 Then Me.Slabs.Items(i).MidPlane.TopOrder = 2000
            If Me.Slabs(i).OffsetZ < 0 Then Me.Slabs.Items(i).MidPlane.TopOrder = 3000

            If Me.Slabs(i).SectionType = RALDARENSlabSectionTypes.Drop Then Me.Slabs.Items(i).MidPlane.TopOrder = 5000
            Me.Slabs.Items(i).MidPlane.TopOrder += Me.Slabs.Items(i).Thickness
        Next

        ' Waffle keys start at 10000, above the slab bands, and get no thickness added.
        For i = 1 To Me.Waffles.Count
            Me.Waffles.Items(i).MidPlane.TopOrder = 10000
            If Me.Waffles(i).OffsetZ > 0 Then Me.Waffles.Items(i).MidPlane.TopOrder = 11000
            If Me.Waffles(i).OffsetZ < 0 Then Me.Waffles.Items(i).MidPlane.TopOrder = 12000

        Next
    End Sub
    ''' <summary>
    ''' Builds a standalone object for one outline. It takes columns whose centres lie inside the
    ''' outline and rebar strips whose centre polyline crosses an outline edge. A strip lying wholly
    ''' inside, without crossing an edge, is not added. All tendons are attached without filtering.
    ''' </summary>
    Public Function GetSubSlabObject(inOL As sSDSlabOutline) As sSDSlabObject
        Dim ret As New sSDSlabObject
        ret.Slabs.Add(inOL)
        For i = 1 To Me.Columns.Count
            If inOL.MidPlane.CheckPointInside(Me.Columns(i).Center) Then ret.Columns.Add(Me.Columns(i))
        Next
        Dim lns As sLines2D = inOL.MidPlane.GetLines()
        Dim ii As Integer = Me.RebarStrips.Count
        ' The strip array is sized to the total strip count and trimmed to the number found once
        ' the loop ends.
        ret.RebarStrips = New sSDRebarStrips(ii)
        Dim ic As Integer = 0
        For i = 1 To Me.RebarStrips.Count
            For j = 1 To lns.Count
                Dim isInside As Boolean = False
                Dim clns As sLines2D = Me.RebarStrips(i).GetCLPline.GetLines
                For k = 1 To clns.Count
                    If clns.Lines(k).CheckIntersectionWithLine(lns.Lines(j)) = LineLineChecks.Intersect Then
                        ic += 1
                        ret.RebarStrips.Items(ic) = Me.RebarStrips(i)
                        isInside = True
                        Exit For
                    End If
                Next
                ' Stops at the first crossing edge, so each strip is added at most once.
                If isInside Then Exit For
            Next
        Next
        ReDim Preserve ret.RebarStrips.Items(ic)
        ret.Tendons = Me.Tendons
        Return ret

    End Function

    ''' <summary>
    ''' Footing objects are rebuilt only when Footing-type slabs exist. Otherwise Footings keeps its
    ''' previous contents and is still grouped below.
    ''' </summary>
    Private Sub GenerateFootings()
        Dim nSlabs As Integer = Me.GetSlabCount(RALDARENSlabSectionTypes.Footing)
        If nSlabs > 0 Then
            Dim slabs As sSDSlabOutlines = Me.GetFootings
            ' nSlabs is reset to the filtered list's count, and that count sizes the 1-based
            ' Footings collection.
            nSlabs = slabs.Count
            Me.Footings = New sSDSlabObjects(nSlabs)
            For i = 1 To nSlabs
                Me.Footings(i) = Me.GetSubSlabObject(slabs(i))
            Next
        End If
        Dim pre As String = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainFooting.MemberIDPrefix))

        Me.Footings.GroupSimilarObjects(pre)
    End Sub
    ''' <summary>
    ''' Greedy grouping. Each footing gets a sequence IDName. Each unused footing then becomes a
    ''' master with caption prefix plus group number. Every unused footing that compares as a
    ''' partial match joins it: it takes the master's caption and its IDName is appended to the
    ''' master's comma-joined SimilarList.
    ''' </summary>
    Public Sub GroupFootings(ByRef inFtngs As sSDSlabObjects)
        Dim pre As String = "F"
        Dim m As Integer = inFtngs.Count
        Dim isUsed(m) As Boolean
        Dim gi As Integer = 0


        For i = 1 To m
            inFtngs.Items(i).IDName = cApp.FormatSeqNumber("", i, m)
        Next
        For i = 1 To m
            If isUsed(i) = False Then
                gi += 1
                isUsed(i) = True
                inFtngs.Items(i).IsMaster = True
                inFtngs.Items(i).SimilarList = inFtngs.Items(i).IDName
                inFtngs.Items(i).Caption = pre & gi.ToString
                For j = 1 To m
                    If isUsed(j) = False Then
                        If Me.CompareFootings(inFtngs.Items(i), inFtngs.Items(j)) = ObjectCompareResults.PartailMatch Then
                            inFtngs.Items(i).SimilarList &= "," & inFtngs.Items(j).IDName
                            inFtngs.Items(j).MasterID = inFtngs.Items(i).MasterID
                            inFtngs.Items(j).Caption = inFtngs.Items(i).Caption
                            isUsed(j) = True
                        End If
                    End If
                Next
            End If
        Next
        ' Second pass moves master status to the member on the highest StoryID. The list entries
        ' after the first are parsed back to indexes with CInt, so the IDName format must convert
        ' to the footing's own index.
        For i = 1 To m
            If inFtngs.Items(i).IsMaster Then
                Dim level As Integer = inFtngs.Items(i).StoryID
                Dim ssl As Integer = 0
                If inFtngs.Items(i).SimilarList <> "" Then
                    Dim sa() As String = inFtngs.Items(i).SimilarList.Split(",".ToCharArray)
                    ' Index 0 is skipped because it holds the master's own ID. Ties keep the
                    ' earlier member: with list 1,3,5 and stories 2,4,4, footing 3 becomes master
                    ' and footing 1 loses its list.
                    For k = 1 To sa.GetUpperBound(0)
                        Dim ati As Integer = CInt(sa(k))
                        If inFtngs.Items(ati).StoryID > level Then
                            level = inFtngs.Items(ati).StoryID
                            ssl = ati
                        End If
                    Next
                End If
                If ssl > 0 Then
                    inFtngs.Items(ssl).IsMaster = True
                    inFtngs.Items(ssl).SimilarList = inFtngs.Items(i).SimilarList
                    inFtngs.Items(i).IsMaster = False
                    inFtngs.Items(i).SimilarList = ""
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns PartailMatch only when the counts of slabs, waffles, openings, walls, rebar strips
    ''' and continuous beams are all equal, and each slab pair, matched by position, has equal
    ''' thickness. Their bounding widths and heights must also differ by at most ten times the
    ''' point-merge tolerance, so a tolerance of 0.05 allows 0.5. Columns and tendons are not
    ''' compared, and any exception gives None.
    ''' </summary>
    Private Function CompareFootings(inF1 As sSDSlabObject, inF2 As sSDSlabObject) As ObjectCompareResults
        Dim ret As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim m As Integer = inF1.Slabs.Count
            Dim isEqual As Boolean
            If inF1.Slabs.Count = inF2.Slabs.Count And inF1.Waffles.Count = inF2.Waffles.Count And inF1.Openings.Count = inF2.Openings.Count And _
                inF1.Walls.Count = inF2.Walls.Count And inF1.RebarStrips.Count = inF2.RebarStrips.Count And inF1.ContBeams.Count = inF2.ContBeams.Count Then
                isEqual = True
                For j = 1 To m
                    If cApp.IsEqual(inF1.Slabs(j).Thickness, inF2.Slabs(j).Thickness) Then
                        Dim bd1 As New sBounds2D(0)
                        Dim bd2 As New sBounds2D(0)
                        inF1.Slabs(j).UpdateBounds(bd1)
                        inF2.Slabs(j).UpdateBounds(bd2)
                        If Math.Abs(bd1.Width - bd2.Width) <= cApp.Tol.PointMerge * 10 And Math.Abs(bd1.Height - bd2.Height) <= cApp.Tol.PointMerge * 10 Then
                        Else
                            isEqual = False
                            Exit For
                        End If

                    Else
                        isEqual = False
                        Exit For
                    End If
                Next
                If isEqual Then
                    ret = ObjectCompareResults.PartailMatch
                Else
                    ret = ObjectCompareResults.None
                End If
            End If
        Catch ex As Exception
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Grows the given bounds with the grid systems and slab mid-planes only. Other members are not
    ''' included.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D)
        Me.GridSystems.UpdateBounds(inBound)
        For i = 1 To Me.Slabs.Count
            Dim ol As sSDSlabOutline = Me.Slabs(i)
            ol.MidPlane.UpdateBounds(inBound)
        Next
    End Sub
    ''' <summary>
    ''' Unlike GetSlabs(), this overload also keeps Mat slabs, but only those in the given group.
    ''' </summary>
    Public Function GetSlabs(inGrpID As Integer) As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            If Slabs(i).GroupID = inGrpID Then
                Select Case Slabs(i).SectionType
                    Case RALDARENSlabSectionTypes.Suspended, RALDARENSlabSectionTypes.Drop, RALDARENSlabSectionTypes.Mat
                        ret.Add(Slabs(i))
                End Select
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns only the footing slabs in the group, as GetMats(inGrpID) returns only its
    ''' mats.
    ''' </summary>
    Public Function GetFootings(inGrpID As Integer) As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            If Slabs(i).GroupID = inGrpID Then
                If Slabs(i).SectionType = RALDARENSlabSectionTypes.Footing Then ret.Add(Slabs(i))
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns the waffles whose GroupID equals inGrpID, in their original order.
    ''' </summary>
    Public Function GetWaffles(inGrpID As Integer) As sSDWaffleOutlines
        Dim m As Integer = Waffles.Count
        Dim i As Integer
        Dim ret As New sSDWaffleOutlines
        For i = 1 To m
            If Waffles(i).GroupID = inGrpID Then
                ret.Add(Me.Waffles(i))
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns the openings whose GroupID equals inGrpID, in their original order.
    ''' </summary>
    Public Function GetOpenings(inGrpID As Integer) As sSDOpeningOutlines
        Dim m As Integer = Openings.Count
        Dim i As Integer
        Dim ret As New sSDOpeningOutlines
        For i = 1 To m
            If Openings(i).GroupID = inGrpID Then
                ret.Add(Me.Openings(i))
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Keeps only Mat slabs in the given group.
    ''' </summary>
    Public Function GetMats(inGrpID As Integer) As sSDSlabOutlines
        Dim m As Integer = Slabs.Count
        Dim i As Integer
        Dim ret As New sSDSlabOutlines
        For i = 1 To m
            If Slabs(i).GroupID = inGrpID Then
                If Slabs(i).SectionType = RALDARENSlabSectionTypes.Mat Then ret.Add(Slabs(i))
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' A beam is taken when its centre-line midpoint lies in the bounds, and the result holds
    ''' duplicates. The array is sized to the full beam count and trimmed to the number found.
    ''' </summary>
    Public Function GetBeams(inB As sBounds2D) As sSDRCBeams
        Dim ret As New sSDRCBeams(Me.Beams.Count)

        Dim k As Integer = 0
        For i = 1 To Me.Beams.Count
            If inB.CheckPointInside(Me.Beams(i).CLine.GetMidPoint) Then
                k += 1
                ret.Items(k) = Me.Beams(i).Duplicate
            End If
        Next
        ReDim Preserve ret.Items(k)
        Return ret
    End Function
    ''' <summary>
    ''' Continuous beams are formed only from the beams that GetBeams selected by midpoint.
    ''' </summary>
    Public Function GetContBeams(inB As sBounds2D) As sSDRCContBeams

        Dim allBms As sSDRCBeams = Me.GetBeams(inB)
        Return allBms.GetContinuousBeams
    End Function
    ''' <summary>
    ''' Selects columns by centre point and walls by centre-line midpoint, with the same
    ''' duplicate-and-trim pattern as GetBeams.
    ''' </summary>
    Public Function GetColumns(inB As sBounds2D) As sSDRCColumns
        Dim ret As New sSDRCColumns(Me.Columns.Count)

        Dim k As Integer = 0
        For i = 1 To Me.Columns.Count
            If inB.CheckPointInside(Me.Columns(i).Center) Then
                k += 1
                ret.Items(k) = Me.Columns(i).Duplicate
            End If
        Next
        ReDim Preserve ret.Items(k)
        Return ret
    End Function
    Public Function GetWalls(inB As sBounds2D) As sSDRCWalls
        Dim ret As New sSDRCWalls(Me.Walls.Count)

        Dim k As Integer = 0
        For i = 1 To Me.Walls.Count
            If inB.CheckPointInside(Me.Walls(i).CLine.GetMidPoint) Then
                k += 1
                ret.Items(k) = Me.Walls(i).Duplicate
            End If
        Next
        ReDim Preserve ret.Items(k)
        Return ret
    End Function
    ''' <summary>
    ''' A grid system is kept only when more than one of its grid lines falls in the bounds. Its
    ''' copy then gets just those lines and its drawing lines are regenerated from them.
    ''' </summary>
    Public Function GetGridSystems(inB As sBounds2D) As sGridSystems2D
        Dim m As Integer = Me.GridSystems.Count
        Dim ret As New sGridSystems2D(m)

        Dim kk As Integer = 0
        For i = 1 To m
            Dim grdLns As sGridLines2D = Me.GridSystems.GridSys(i).GetPlanGridLinesInBounds(inB)
            If grdLns.Count > 1 Then
                kk += 1
                ret.GridSys(kk) = Me.GridSystems.GridSys(i).Duplcate
                ret.GridSys(kk).SetGridLines(New sGridLines2D(0))
                ret.GridSys(kk).SetGridLines(grdLns)
                ret.GridSys(kk).GenerateLinesForGridLines()
            End If
        Next
        ReDim Preserve ret.GridSys(kk)
        Return ret

    End Function
    ''' <summary>
    ''' Rebar strips and tendons are selected by whether they cross the bounds, not by a midpoint
    ''' test.
    ''' </summary>
    Public Function GetRebarStrips(inB As sBounds2D) As sSDRebarStrips
        Dim ret As New sSDRebarStrips(Me.RebarStrips.Count)

        Dim k As Integer = 0
        For i = 1 To Me.RebarStrips.Count
            If Me.RebarStrips(i).CheckCrossesBounds(inB) Then
                k += 1
                ret.Items(k) = Me.RebarStrips(i).Duplicate
            End If
        Next
        ReDim Preserve ret.Items(k)
        Return ret
    End Function
    Public Function GetTendons(inB As sBounds2D) As sSDTendons
        Dim ret As New sSDTendons(Me.Tendons.Count)

        Dim k As Integer = 0
        For i = 1 To Me.Tendons.Count
            If Me.Tendons(i).CheckCrossesBounds(inB) Then
                k += 1
                ret.Items(k) = Me.Tendons(i).Duplicate
            End If
        Next
        ReDim Preserve ret.Items(k)
        Return ret
    End Function
    ''' <summary>
    ''' Plane 1 is the highest level. The first pass makes horizontal faces from each plane's net
    ''' strip mesh. The second pass extrudes plane edges downward from the edge's level to the
    ''' nearest lower plane under its midpoint, or to 0 when none is found. The optional passes then
    ''' add extruded wall and column outlines.
    ''' </summary>
    Public Function GetConcereteSurfaces(inAddSlabs As Boolean, inAddBeams As Boolean, inAddWallColBelow As Boolean, inAddWallColAbove As Boolean) As sGMAreas

        Dim inPlanes() As sObjectsAtZPlane = Me.GenerateZPlanesFor3DView(inAddSlabs, inAddBeams)
        Dim ip As Integer
        Dim planCount As Integer = inPlanes.GetUpperBound(0)
        Dim ret As New sGMAreas(0)
        Dim zTop As Double
        Dim zBot As Double
        If inAddSlabs Then
            For i = 1 To planCount
                Dim inPgs As sPolygons2D = inPlanes(i).Pgs
                ' Only the horizontal faces use the meshed polygons; the edge pass below reads the
                ' plane's original polygons again.
                inPgs = inPgs.GetNetStripMesh
                Dim pgCount As Integer = inPgs.Count
                Dim gma(pgCount) As sGMArea
                For ipg = 1 To pgCount
                    If i = 1 Then inPgs.Polygons(ipg).Reverse() 'top surfaces face should be reversed.
                    gma(ipg) = inPgs(ipg).ToGMArea
                    gma(ipg).Move(0, 0, inPlanes(i).ZLevel)
                Next
                ret.AddAreas(gma)
            Next

            For i = 1 To planCount
                Dim inPgs As sPolygons2D = inPlanes(i).Pgs
                Dim inLns As sLines2D
                For ipg = 1 To inPgs.Count
                    inPgs.Polygons(ipg).ClosePolygon()
                    inPgs.Polygons(ipg).RemoveIntermediatePoints()
                    inPgs.Polygons(ipg).LevelZ = inPlanes(i).ZLevel
                    inPgs.Polygons(ipg).Alive = True
                Next
                inLns = inPgs.GetLines
                Dim lnCount As Integer = inLns.Count
                For ip = 1 To lnCount
                    inLns.Lines(ip).Alive = True
                Next
                ' An edge is dropped when its midpoint lies inside any polygon of the plane shrunk
                ' by 2. This leaves mostly the outer boundary edges for the side faces.
                For ipg = 1 To inPlanes(i).Pgs.Count
                    Dim pgExp As sPolygon2D = inPlanes(i).Pgs(ipg).Duplicate
                    pgExp.Expand(-2)
                    For ip = 1 To lnCount
                        If pgExp.CheckPointInside(inLns.Lines(ip).GetMidPoint) Then inLns.Lines(ip).Alive = False
                    Next
                Next
                inLns.Purge()

                Dim nAreas As Integer = inLns.Count
                Dim gm(nAreas) As sGMArea
                For ip = 1 To nAreas
                    Dim pt As sPoint2D = inLns(ip).GetMidPoint
                    ' The edge's level goes into W so the nearest-plane search measures distance
                    ' from it. A plane at exactly this level is never chosen, because zero
                    ' distances are ignored.
                    pt.W = inLns(ip).LevelZ
                    zTop = pt.W
                    zBot = 0
                    Dim pId As Integer = Me.GetNearestPlaneIDForPoint(inPlanes, pt)
                    If pId > 0 Then
                        zBot = inPlanes(pId).ZLevel
                    End If


                    gm(ip) = New sGMArea(inLns(ip), zTop, zBot, "", True)
                Next
                ret.AddAreas(gm)
            Next
        End If

        ' Below-plan wall and column lines span from -12*12 up to the level of the nearest plane
        ' containing their midpoint, or to 0 when there is none.
        If inAddWallColBelow Then
            Dim inLns As sLines2D = Me.GenerateWallColumnLinesBelowPlan()
            zTop = -12 * 12
            zBot = -8
            Dim nAreas As Integer = inLns.Count
            Dim gm(nAreas) As sGMArea
            For ip = 1 To nAreas

                Dim pt As sPoint2D = inLns(ip).GetMidPoint
                pt.W = zTop
                Dim pId As Integer = Me.GetNearestPlaneIDForPoint(inPlanes, pt)
                If pId > 0 Then
                    zBot = inPlanes(pId).ZLevel
                Else
                    zBot = 0
                End If
                gm(ip) = New sGMArea(inLns(ip), zTop, zBot, "", True)
            Next
            ret.AddAreas(gm)
        End If
        ' Above-plan lines span from the nearest plane level, or 0, up to 12*12.
        If inAddWallColAbove Then
            Dim inLns As sLines2D = Me.GenerateWallColumnLinesAbovePlan()
            zTop = 0
            zBot = 12 * 12
            Dim nAreas As Integer = inLns.Count
            Dim gm(nAreas) As sGMArea
            For ip = 1 To nAreas
                Dim pt As sPoint2D = inLns(ip).GetMidPoint
                pt.W = zBot
                Dim pId As Integer = Me.GetNearestPlaneIDForPoint(inPlanes, pt)
                If pId > 0 Then
                    zTop = inPlanes(pId).ZLevel
                Else
                    zTop = 0
                End If
                gm(ip) = New sGMArea(inLns(ip), zTop, zBot, "", True)
            Next
            ret.AddAreas(gm)
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Calls GenerateAdditionalObjets first, so the model is rebuilt before any polygons are read.
    ''' Distinct polygon levels become planes, and each plane gets duplicates of the polygons at its
    ''' level. Every opening is added as a hole to every plane. Each beam web is added as a hole to
    ''' the plane nearest its centroid.
    ''' </summary>
    Private Function GenerateZPlanesFor3DView(inAddSlabs As Boolean, inAddBeams As Boolean) As sObjectsAtZPlane()
        Me.GenerateAdditionalObjets()
        Dim inPgs As sPolygons2D = Me.GetPlanPolygonsFor3D(inAddSlabs, False, inAddBeams)
        Dim pgCount As Integer = inPgs.Count
        Dim nPlane As Integer = 0
        Dim outPlanes(nPlane) As sObjectsAtZPlane
        Dim zArr(nPlane) As Double
        If pgCount > 0 Then
            For ipg = 1 To pgCount
                Dim haveIt As Boolean = False
                Dim pgz As Double = inPgs(ipg).LevelZ
                For ip = 1 To nPlane
                    ' Levels count as equal under cApp.IsEqual, so nearly equal Z values share one
                    ' plane.
                    If cApp.IsEqual(pgz, zArr(ip)) Then haveIt = True : Exit For
                Next
                If haveIt = False Then
                    nPlane += 1
                    ReDim Preserve zArr(nPlane)
                    zArr(nPlane) = pgz
                End If
            Next
            ' Slot 0 stays unused. Sorting then reversing slots 1..nPlane orders the levels
            ' downward, so levels 0, -12 and 6 become 6, 0, -12.
            Array.Sort(zArr, 1, nPlane)
            Array.Reverse(zArr, 1, nPlane)

            Dim pgs(nPlane) As sPolygons2D
            ReDim outPlanes(nPlane)
            For ip = 1 To nPlane
                outPlanes(ip).ZLevel = zArr(ip)
                For ipg = 1 To pgCount
                    If cApp.IsEqual(zArr(ip), inPgs(ipg).LevelZ) Then
                        pgs(ip).Add(inPgs(ipg).Duplicate)
                        outPlanes(ip).Pgs.Add(inPgs(ipg).Duplicate)
                    End If
                Next
            Next
        End If


        'Add openings
        pgCount = Me.Openings.Count
        ' With no polygons, outPlanes has only slot 0, so nPlane is 0 and no openings or beam webs
        ' are placed.
        nPlane = outPlanes.GetUpperBound(0)
        For k = 1 To pgCount
            Dim op As sSDOpeningOutline = Me.Openings(k)
            Dim pg As sPolygon2D = op.MidPlane.Duplicate
            pg.CheckAndFix()
            pg.IsHole = True
            For j = 1 To nPlane
                ' Each plane's polygon array grows by one, and the same opening polygon is stored
                ' at every level.
                Dim ic As Integer = outPlanes(j).Pgs.Count + 1
                ReDim Preserve outPlanes(j).Pgs.Polygons(ic)
                outPlanes(j).Pgs(ic) = pg
            Next
            op = New sSDOpeningOutline
        Next


        If inAddBeams Then
            pgCount = Me.ContBeams.Count
            For k = 1 To pgCount
                Dim cb As sSDRCContBeam = Me.ContBeams(k)
                Dim pgs As sPolygons2D = cb.GetWebPolygonsInPlan
                For kk = 1 To pgs.Count
                    Dim pt As sPoint2D = pgs(kk).Centroid
                    ' The web's own level goes into W, so the web is attached to the nearest plane
                    ' at a different level.
                    pt.W = pgs(kk).LevelZ

                    Dim j As Integer = Me.GetNearestPlaneIDForPoint(outPlanes, pt)
                    If j > 0 Then
                        Dim pg As sPolygon2D = pgs(kk).Duplicate
                        pg.CheckAndFix()
                        pg.IsHole = True
                        Dim ic As Integer = outPlanes(j).Pgs.Count + 1
                        ReDim Preserve outPlanes(j).Pgs.Polygons(ic)
                        outPlanes(j).Pgs(ic) = pg
                    End If
                Next
                cb = New sSDRCContBeam
            Next
        End If
        Return outPlanes
    End Function
    ''' <summary>
    ''' For each plane, the first polygon expanded by 2 that contains the point records the distance
    ''' between the point's W and the plane level. Hole polygons count too. The plane with the
    ''' smallest nonzero distance wins, and ties keep the higher plane. For W 0 over planes at 0,
    ''' -10 and -30, the distances are 0, 10 and 30, so the plane at -10 is returned. If no plane
    ''' matches, or all distances are 0, the result is 0.
    ''' </summary>
    Private Function GetNearestPlaneIDForPoint(inPlanes() As sObjectsAtZPlane, inPt As sPoint2D) As Integer
        Dim ic As Integer = 0
        Dim pd(ic) As Double
        Dim pe(ic) As Integer
        For ip = 1 To inPlanes.GetUpperBound(0)
            For ipg = 1 To inPlanes(ip).Pgs.Count
                Dim pg As sPolygon2D = inPlanes(ip).Pgs(ipg).Duplicate
                pg.Expand(2)
                If pg.CheckPointInside(inPt) Then
                    ic += 1
                    ReDim Preserve pd(ic), pe(ic)
                    pd(ic) = Math.Abs(inPt.W - inPlanes(ip).ZLevel)
                    pe(ic) = ip
                    Exit For
                End If
            Next
        Next
        If ic > 0 Then
            Dim ind As Integer = 0
            Dim minD As Double = 10 ^ 8
            For i = 1 To ic
                If pd(i) > 0 And pd(i) < minD Then
                    minD = pd(i)
                    ind = pe(i)
                End If
            Next
            Return ind
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Gathers faces through AddPolygonFace with a shared counter, then trims the array to the
    ''' counter. Slab polygons sit at their own levels and carry the section type name. A waffle
    ''' gives two faces, at OffsetZ and at OffsetZ minus Depth. Beam polygons are cut against Slabs
    ''' and tagged Beams.
    ''' </summary>
    Private Function GetPlanPolygonsFor3D(inAddSlabs As Boolean, inAddWaffles As Boolean, inAddBeams As Boolean) As sPolygons2D
        Dim i As Integer
        Dim ic As Integer
        Dim mC As Integer = 100
        Dim ret As New sPolygons2D(mC)
        ic = 0
        If inAddSlabs Then
            For i = 1 To Me.Slabs.Count
                Dim slOL As sSDSlabOutline = Me.Slabs(i)
                Dim slPgs As sPolygons2D = slOL.GetPolygonsInPlan(True)
                For j = 1 To slPgs.Count
                    Me.AddPolygonFace(ret, ic, slPgs(j), slPgs(j).LevelZ, slOL.SectionType.ToString)
                Next
                slOL = New sSDSlabOutline
            Next
        End If

        If inAddWaffles Then
            For i = 1 To Me.Waffles.Count
                Dim wfOL As sSDWaffleOutline = Me.Waffles(i)
                Me.AddPolygonFace(ret, ic, wfOL.MidPlane, wfOL.OffsetZ, wfOL.SectionType.ToString)
                Me.AddPolygonFace(ret, ic, wfOL.MidPlane, wfOL.OffsetZ - wfOL.Depth, wfOL.SectionType.ToString)
                wfOL = New sSDWaffleOutline
            Next
        End If

        If inAddBeams Then
            For i = 1 To Me.ContBeams.Count
                Dim cbm As sSDRCContBeam = Me.ContBeams(i)
                Dim pgs As sPolygons2D = cbm.GetPolygonsInPlan(Me.Slabs)
                For j = 1 To pgs.Count
                    Me.AddPolygonFace(ret, ic, pgs(j), pgs(j).LevelZ, "Beams")
                Next
                cbm = New sSDRCContBeam
            Next
        End If
        ReDim Preserve ret.Polygons(ic)
        Return ret
    End Function
    ''' <summary>
    ''' Increments the caller's counter before storing. When the counter passes Count, the array is
    ''' resized to the counter plus 100 spare slots, so callers must trim it to the counter
    ''' afterwards. Every point's W is set to the face level.
    ''' </summary>
    Private Sub AddPolygonFace(ByRef inPgs As sPolygons2D, ByRef inK1 As Integer, inPg As sPolygon2D, inZ As Double, inXSType As String)
        inK1 += 1
        If inK1 > inPgs.Count Then
            ReDim Preserve inPgs.Polygons(inK1 + 100)
        End If
        inPgs.Polygons(inK1) = inPg
        inPgs.Polygons(inK1).LevelZ = inZ
        inPgs.Polygons(inK1).ParentID = inXSType
        inPgs.Polygons(inK1).Points.AssignW(inZ)
    End Sub
    Private Function GenerateWallColumnLinesBelowPlan() As sLines2D
        'In plan view, walls and columns may be obscured by Slab Surfaces 
        'obscuring of walls/columns by slab surfaces happens when slab surface has zaxis value > zaxis value of wall or column.
        'This function, generate polygons that represents area of walls that are located below.
        'and returns the outer lines of these polygons that are outside column walls.
        'These outer lines are used as trim lines. Slab surfaces that are clipped by these lines are trimmed.
        'Trlines are drawn in view.

        'processing Columns below plan
        Dim i As Integer
        Dim j As Integer
        ' The column polygons start with 100 slots and a counter of 0, and are trimmed to the
        ' counter once the loop ends.
        Dim colPgs As New sPolygons2D(100)
        Dim ic As Integer
        For i = 1 To Me.Columns.Count
            Dim nc As sSDRCColumn = Me.Columns(i)
            If nc.Location = WallColLocationTypes.Below Then
                Dim cps As sPolygons2D = nc.GetPolygonsInPlan
                For j = 1 To cps.Count
                    ' Columns below the plan are placed at minus their height.
                    Me.AddPolygonFace(colPgs, ic, cps(j), -nc.Height, "Column")
                Next
            End If
            nc = New sSDRCColumn
        Next
        ReDim Preserve colPgs.Polygons(ic)

        ' Wall outlines are kept only outside the column polygons. Column edges are then kept only
        ' outside the combined wall polygons. Both sets are tagged as column outlines and joined.
        Dim lnsOut As sLines2D = Me.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Below)
        lnsOut = colPgs.GetLinesOutside(lnsOut)
        lnsOut.AssignDispTag(RCDetViewItems.ColumnOL.ToString)
        Dim lns As sLines2D
        lns.Add(lnsOut)
        lnsOut = colPgs.GetLines
        colPgs = Me.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Below)
        lnsOut = colPgs.GetLinesOutside(lnsOut)
        lnsOut.AssignDispTag(RCDetViewItems.ColumnOL.ToString)
        lns.Add(lnsOut)
        Return lns
    End Function
    Private Function GenerateWallColumnLinesAbovePlan() As sLines2D
        'In plan view, walls and columns may be obscured by Slab Surfaces 
        'obscuring of walls/columns by slab surfaces happens when slab surface has zaxis value > zaxis value of wall or column.
        'This function, generate polygons that represents area of WALLS above.
        'and returns the outer lines of these polygons that are outside coulmns.
        'These outer lines are used as trim lines. Slab surfaces that are clipped by these lines are trimmed.
        'Trlines are drawn in view.
        Dim i As Integer
        Dim j As Integer
        Dim colPgs As New sPolygons2D(100)
        Dim ic As Integer
        For i = 1 To Me.Columns.Count
            Dim nc As sSDRCColumn = Me.Columns(i)
            If nc.Location = WallColLocationTypes.Above Then
                Dim cps As sPolygons2D = nc.GetPolygonsInPlan
                For j = 1 To cps.Count
                    ' Columns above the plan are placed at plus their height.
                    Me.AddPolygonFace(colPgs, ic, cps(j), nc.Height, "Column")
                Next
            End If
            nc = New sSDRCColumn
        Next
        ReDim Preserve colPgs.Polygons(ic)

        Dim lnsM As sLines2D, lnsW As sLines2D
        lnsM = colPgs.GetLines
        Dim pgsW As sPolygons2D = Me.Walls.GetCombinedPolygonsInPlan(WallColLocationTypes.Above)
        lnsW = Me.Walls.GetCombinedOutlinesInPlan(WallColLocationTypes.Above)
        lnsW = colPgs.GetLinesOutside(lnsW)
        ' Column edges are kept outside the combined wall polygons and wall outlines outside the
        ' column polygons. The column lines are added before the wall lines.
        lnsM = pgsW.GetLinesOutside(lnsM)
        Dim lns As sLines2D
        lns.Add(lnsM)
        lns.Add(lnsW)
        Return lns
    End Function

End Structure
