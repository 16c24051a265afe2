' Groups individual columns into vertical stacks and then groups matching stacks so they can share
' captions. sEDColumnsHRS reads columns from XML into a 1-based array with slot 0 unused, and
' GenerateColumnStacks links each column to the one whose base meets its top, producing
' sEDColumnStackHRS records ordered bottom to top. sEDColumnStacksHRS.GroupSimilarStacks then
' picks a master for each set of matching stacks and writes MasterID, Caption and SimilarList back
' onto the stacks. AssignIDNameFromPrefs can later renumber those captions from the same MasterID
' values. Option Compare Text makes the tag, IDName and MasterID comparisons case-insensitive.
Option Compare Text
Public Structure sEDColumnsHRS
    Public Items() As sEDColumnHRS

    ''' <summary>
    ''' Preallocates slots 0..inCount so Count returns inCount at once, with every column still
    ''' default.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
#Region "Access Methods"
    ''' <summary>
    ''' Upper bound of the array, i.e. the number of columns since slot 0 stays empty; 0 when
    ''' unallocated.
    ''' </summary>
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    ''' <summary>
    ''' Out-of-range reads return a default column and out-of-range writes are dropped.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDColumnHRS
        Get
            If Index >= 0 AndAlso Index <= Count() Then
                Item = Items(Index)
            Else
                Item = New sEDColumnHRS
            End If
        End Get
        Set(ByVal Value As sEDColumnHRS)
            If Index >= 0 AndAlso Index <= Count() Then
                Items(Index) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Appends at Count + 1; on an empty collection this creates Items(1).
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDColumnHRS)
        Dim iCount As Integer
        iCount = Count() + 1
        ReDim Preserve Items(iCount)

        Items(iCount) = inObj
    End Sub
    ''' <summary>
    ''' Copies the other collection's items 1..Count after the existing ones, e.g. 4 existing and 3
    ''' incoming fill slots 5 to 7.
    ''' </summary>
    Public Sub Add(ByVal inObjs As sEDColumnsHRS)
        Dim inCount As Integer
        Dim oldCount As Integer
        Dim i As Integer
        inCount = inObjs.Count()
        oldCount = Count()
        ReDim Preserve Items(oldCount + inCount)

        For i = 1 To inCount
            Items(oldCount + i) = inObjs.Item(i)
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Same growth scheme as the brace reader: 10 slots up front, 10 more whenever the next column
    ''' overflows, trimmed to the exact count at the end tag, where it also returns True. Reaching
    ''' end of file first leaves the result False.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim iCount As Integer
        Dim iTag As String
        iCount = 10
        ReDim Items(iCount)
        iCount = 0
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            iTag = inFile.TagText
            Select Case iTag
                Case "EDColumnHRS"
                    iCount = iCount + 1
                    If iCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(iCount + 10)
                    End If
                    ' Reads into the array element in place so the stored column receives the
                    ' parsed fields.
                    Items(iCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve Items(iCount)
                    ReadFromXML = True
                    Exit Do
            End Select
        Loop

    End Function
    ''' <summary>
    ''' Each column not yet used starts a new stack: the upward walk appends indices and the
    ''' downward walk prepends them, so each list runs from bottom to top. E.g. with column 3 below
    ''' column 1 and column 5 above it, starting at 1 gives the indices 3 1 5. tempCheck shares the
    ''' used flags across all walks, so a column belongs to one stack only.
    ''' </summary>
    Public Function GenerateColumnStacks() As sEDColumnStacksHRS
        Dim tempCheck(0) As Boolean
        Dim i, j As Integer
        Dim iStack As sEDColumnStacksHRS
        Dim tempList(0) As String
        Dim oldList As String
        Dim tempArray() As Integer
        Dim tempVal As Integer
        Dim tempCount As Integer
        Dim stackCount As Integer

        Dim kCount As Integer

        stackCount = 0
        kCount = Count()
        ReDim tempCheck(kCount)
        For i = 1 To kCount
            If tempCheck(i) = False Then
                tempCheck(i) = True
                stackCount = stackCount + 1
                ReDim Preserve tempList(stackCount)
                ' Str puts a leading space before non-negative numbers; the list is a
                ' space-separated string of column indices that ParseListToArray turns into an
                ' Integer array.
                oldList = Str(i)
                FindContColumnAbove(oldList, i, tempCheck)
                FindContColumnsBelow(oldList, i, tempCheck)
                tempList(stackCount) = oldList
            End If
        Next
        ' Allocates one stack per list found; slot 0 is again unused.
        iStack = New sEDColumnStacksHRS(stackCount)
        For i = 1 To stackCount
            oldList = tempList(i)
            tempArray = ParseListToArray(oldList)
            tempCount = UBound(tempArray)
            ' A stack is filled only when its parsed list has entries; otherwise it stays a
            ' default record.
            If tempCount > 0 Then
                With iStack.Items(i)
                    .IDName = cApp.FormatSeqNumber("", i, stackCount)
                    .Caption = cApp.FormatSeqNumber("CS-", i, stackCount)
                    ' Columns are copied in list order, so Columns.Items(1) is the bottom column
                    ' and the stack's centre line runs from its base to the top column's top.
                    ReDim .Columns.Items(tempCount)
                    For j = 1 To tempCount
                        tempVal = tempArray(j)
                        .Columns.Items(j) = Items(tempVal)
                    Next
                    .CLine.Pt1 = Items(tempArray(1)).CLine.Pt1
                    .CLine.Pt2 = Items(tempArray(tempCount)).CLine.Pt2
                End With
            End If
        Next

        Return iStack
    End Function
    ''' <summary>
    ''' Recursively extends the chain upward: the first unused column whose Pt1 meets the current
    ''' Pt2 (CheckOnPoint) and whose top passes CheckThreePointsColinear2D with the current line is
    ''' appended and marked, and the search continues from it. Exit Sub stops the scan after that
    ''' match, so at most one column is joined above each column and the recursion depth equals the
    ''' number joined.
    ''' </summary>
    Private Sub FindContColumnAbove(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
        Dim k, n As Integer
        Dim Pt1, Pt2 As sPoint3D
        Dim PtC As sPoint3D
        Dim PtN As sPoint3D
        n = UBound(isJoined)
        Pt1 = Items(curIndex).CLine.Pt1
        Pt2 = Items(curIndex).CLine.Pt2
        For k = 1 To n
            If isJoined(k) = False Then
                PtC = Items(k).CLine.Pt1
                If Pt2.CheckOnPoint(PtC) = True Then
                    PtN = Items(k).CLine.Pt2
                    If CheckThreePointsColinear2D(Pt1, Pt2, PtN) = True Then
                        oldConList = oldConList & " " & Str(k)
                        isJoined(k) = True
                        FindContColumnAbove(oldConList, k, isJoined)
                        Exit Sub
                    End If
                End If
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Mirror of the upward walk: an unused column whose Pt2 meets the current Pt1 and whose base
    ''' passes CheckThreePointsColinear2D with the current line is prepended, marked and used as the
    ''' next start point.
    ''' </summary>
    Private Sub FindContColumnsBelow(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
        Dim k, n As Integer
        Dim Pt1, Pt2 As sPoint3D
        Dim PtC As sPoint3D
        Dim PtA As sPoint3D

        n = UBound(isJoined)
        Pt1 = Items(curIndex).CLine.Pt1
        Pt2 = Items(curIndex).CLine.Pt2
        For k = 1 To n
            If isJoined(k) = False Then

                PtC = Items(k).CLine.Pt2
                If Pt1.CheckOnPoint(PtC) = True Then
                    PtA = Items(k).CLine.Pt1
                    If CheckThreePointsColinear2D(PtA, Pt1, Pt2) = True Then
                        oldConList = Str(k) & " " & oldConList
                        isJoined(k) = True
                        FindContColumnsBelow(oldConList, k, isJoined)
                        Exit Sub
                    End If
                End If
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Same segment-by-segment test as for braces, but with a fixed tolerance of 6 instead of a
    ''' multiple of PointMerge. Each hit records the column's index with MemberTypes.Column and its
    ''' StoryID, and the result keeps slot 0 empty, with upper bound 0 when nothing matches.
    ''' </summary>
    Public Function GetMembIDsAlongPolyline(ByVal inPL As sPolyLine2D) As sEDMemberID()
        Dim tempVals() As sEDMemberID
        Dim LNs As sLines2D
        Dim i, j, iCount As Integer
        Dim memCount As Integer
        Dim tol As Double
        Dim Pt1, Pt2 As sPoint2D
        tol = 6
        If inPL.Length() > 0 Then
            iCount = 100
            ReDim tempVals(iCount)
            memCount = 0
            iCount = Count()
            LNs = inPL.GetLines()
            For i = 1 To LNs.Count()
                For j = 1 To iCount
                    Pt1 = Items(j).CLine.Pt1.ToPoint2D()
                    Pt2 = Items(j).CLine.Pt2.ToPoint2D()
                    If LNs(i).IsPointOnLine(Pt1, tol) = True And _
                        LNs(i).IsPointOnLine(Pt2, tol) Then
                        memCount = memCount + 1
                        If memCount > tempVals.GetUpperBound(0) Then
                            ReDim Preserve tempVals(memCount + 100)
                        End If
                        tempVals(memCount) = New sEDMemberID(j, MemberTypes.Column, DetMaterialTypes.HRS, Items(j).StoryID)
                    End If
                Next
            Next
        End If
        ReDim Preserve tempVals(memCount)
        GetMembIDsAlongPolyline = tempVals
    End Function
End Structure
''' <summary>
''' A stack of columns joined end to end, plus the grouping data (MasterID, IsMaster, SimilarList)
''' written by sEDColumnStacksHRS.GroupSimilarStacks.
''' </summary>
Public Structure sEDColumnStackHRS
    Implements IComparable
    Public IDName As String
    Public Caption As String
    Public MasterID As String
    Public IsMaster As Boolean
    Public SimilarList As String
    Public CLine As sLine3D
    Public Columns As sEDColumnsHRS
    ''' <summary>
    ''' Sum of each column's Height(); 0 for an empty stack.
    ''' </summary>
    Public Function Height() As Double
        Dim i As Integer
        For i = 1 To Me.Columns.Count()
            Height = Height + Me.Columns.Item(i).Height()
        Next i
    End Function
    ''' <summary>
    ''' Keeps the greatest StoryID among the columns, starting from 0, so an empty stack or one with
    ''' only negative IDs returns 0; TopStoryID takes the minimum instead.
    ''' </summary>
    Public Function LowestStoryID() As Integer
        Dim i As Integer
        For i = 1 To Me.Columns.Count()
            LowestStoryID = Math.Max(LowestStoryID, Me.Columns.Item(i).StoryID)
        Next i
    End Function
    ''' <summary>
    ''' Uses the XSAngle of the first column whose StoryID equals LowestStoryID. When no column has
    ''' that ID, as when all IDs are negative, or when the stack is empty, the result is 0.
    ''' </summary>
    Public Function GetBaseAngle() As Double
        Dim kCount As Integer
        Dim j As Integer
        Dim kStoryID As Integer
        kCount = Me.Columns.Count()
        kStoryID = LowestStoryID()
        If kCount > 0 Then
            For j = 1 To kCount
                If Me.Columns.Items(j).StoryID = kStoryID Then
                    GetBaseAngle = Me.Columns.Items(j).XSAngle
                    Exit For
                End If
            Next j
        Else
            GetBaseAngle = 0
        End If
    End Function
    ''' <summary>
    ''' Smallest StoryID among the columns; an empty stack returns the start value 100000.
    ''' </summary>
    Public Function TopStoryID() As Integer
        Dim i, iCount As Integer

        iCount = Me.Columns.Count()
        TopStoryID = 100000
        For i = 1 To iCount
            TopStoryID = Math.Min(TopStoryID, Me.Columns.Item(i).StoryID)
        Next i
    End Function
    ''' <summary>
    ''' Returns Nothing when SimilarList is empty. Blank entries and this stack's own IDName are
    ''' dropped, as for the concrete column stacks.
    ''' </summary>
    Public Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean) As String()
        ' One-based: SimilarList "01,02,03" with IDName "01" sizes newList to 0..3, stores "02"
        ' and "03" at 1 and 2 and trims to upper bound 2. Zero-based sizes 0..2, starts newcount
        ' at -1, stores at 0 and 1 and trims to 1; if every entry is dropped it trims to -1, an
        ' empty array.
        If SimilarList <> "" Then
            Dim tList() As String = SimilarList.Split(",".ToCharArray)
            Dim newList(tList.Length - If(inZeroBased, 1, 0)) As String
            Dim newcount As Integer = If(inZeroBased, -1, 0)
            For Each tID As String In tList
                If tID <> "" AndAlso tID <> IDName Then
                    newcount += 1
                    newList(newcount) = tID
                End If
            Next
            ReDim Preserve newList(newcount)
            Return newList
        End If
    End Function
    Public Function IsValid() As Boolean
        If Me.CLine.Length() > 0 Then
            With Me.CLine
                If (cApp.IsEqual(.Pt1.X, .Pt2.X) = True And cApp.IsEqual(.Pt1.Y, .Pt2.Y)) Then
                    If .Pt2.Z > .Pt1.Z Then
                        Return True
                    End If
                End If
            End With
        End If
    End Function
    ''' <summary>
    ''' Splits the stack into runs of adjacent columns that share a cross-section IDName, recording
    ''' each run's section and Z range. X1 is the lowest Z seen, while X2 is taken from the run's
    ''' last column rather than maximised, so it is the run's top when columns are in the
    ''' bottom-to-top order GenerateColumnStacks stores.
    ''' </summary>
    Public Function GenerateXSRange() As sSDXSRange()
        Dim XSCount As Integer
        Dim tempInt As Integer
        Dim MaxRange As Integer
        Dim tempRange() As sSDXSRange
        MaxRange = Me.Columns.Count()
        ReDim tempRange(MaxRange)
        If MaxRange > 0 Then
            XSCount = XSCount + 1
            tempRange(XSCount).XS = Me.Columns.Item(1).XSection
            tempRange(XSCount).X1 = Math.Min(Columns.Item(1).CLine.Pt1.Z, Columns.Item(1).CLine.Pt2.Z)
            tempRange(XSCount).X2 = Math.Max(Columns.Item(1).CLine.Pt1.Z, Columns.Item(1).CLine.Pt2.Z)

            tempInt = 2
' When a different section is met, the next run starts there and GoTo restarts the scan just after
' it; once the For loop finishes without a change, Exit Do ends. E.g. sections A, A, B, A give
' three runs, A over columns 1-2, B over 3 and A over 4, because separated runs are not merged.
MatchFound:     Do While tempInt <= MaxRange
                For cc1 As Integer = tempInt To MaxRange
                    If Me.Columns.Item(cc1).XSection.IDName = tempRange(XSCount).XS.IDName Then
                        tempRange(XSCount).X1 = Math.Min(tempRange(XSCount).X1, Math.Min(Columns.Item(cc1).CLine.Pt1.Z, Columns.Item(cc1).CLine.Pt2.Z))
                        tempRange(XSCount).X2 = Math.Max(Columns.Item(cc1).CLine.Pt1.Z, Columns.Item(cc1).CLine.Pt2.Z)
                    Else
                        tempInt = cc1 + 1
                        XSCount = XSCount + 1
                        tempRange(XSCount).XS = Me.Columns.Item(cc1).XSection
                        tempRange(XSCount).X1 = Math.Min(Columns.Item(cc1).CLine.Pt1.Z, Columns.Item(cc1).CLine.Pt2.Z)
                        tempRange(XSCount).X2 = Math.Max(Columns.Item(cc1).CLine.Pt1.Z, Columns.Item(cc1).CLine.Pt2.Z)
                        GoTo MatchFound
                    End If
                Next cc1
                Exit Do
            Loop
            ' Trims to the runs found; with no columns the array keeps only slot 0.
            ReDim Preserve tempRange(XSCount)
        End If
        GenerateXSRange = tempRange
    End Function
    ''' <summary>
    ''' Groups this stack's columns into sets that cApp.CompareObjectsMatch reports as matching,
    ''' returning one master column per set. Each master has IsMaster True, MasterID set to its
    ''' index as a string, Caption built from the member-ID prefix preference and the set number,
    ''' and SimilarList holding the IDNames of the master and its matches joined by commas. E.g. if
    ''' column 1 matches 3, the result holds entries for 1, 2 and 4.
    ''' </summary>
    Public Function GetSimilarColumns() As sEDColumnsHRS
        Dim num As Integer
        Dim tempArr() As Boolean
        Dim similarCount As Integer
        Dim tempStacks As sEDColumnsHRS
        num = Me.Columns.Count()
        tempStacks = New sEDColumnsHRS(num)
        ReDim tempArr(num)
        similarCount = 0
        Dim tempString As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumnHRS.MemberIDPrefix)
        For i As Integer = 1 To num
            tempStacks.Items(i).IDName = cApp.FormatSeqNumber("", i, num)
        Next
        For idx1 As Integer = 1 To num
            If tempArr(idx1) = False Then
                similarCount = similarCount + 1
                tempStacks.Item(similarCount) = Me.Columns.Item(idx1)
                tempArr(idx1) = True
                tempStacks.Items(similarCount).IsMaster = True
                tempStacks.Items(similarCount).MasterID = idx1.ToString
                tempStacks.Items(similarCount).Caption = tempString & similarCount.ToString
                tempStacks.Items(similarCount).SimilarList = Columns.Item(idx1).IDName
                ' Only columns not yet placed are compared, so each column joins the first master
                ' that matches it.
                For idx2 As Integer = 1 To num
                    If tempArr(idx2) = False Then
                        If cApp.CompareObjectsMatch(Columns.Item(idx1), Columns.Item(idx2), False) = True Then
                            tempStacks.Items(similarCount).SimilarList = tempStacks.Items(similarCount).SimilarList & "," & Columns.Item(idx2).IDName
                            tempStacks.Items(similarCount).MasterID = idx1.ToString
                            tempArr(idx2) = True
                        End If
                    End If
                Next
            End If
        Next
        ' Trims the result to one entry per set.
        ReDim Preserve tempStacks.Items(similarCount)

        Return tempStacks

    End Function
    ''' <summary>
    ''' Plan outline of the bottom column's section; on an empty stack Item(1) yields a default
    ''' column.
    ''' </summary>
    Public Function GeneratePlanPolygons() As sPolygons2D
        Return Columns.Item(1).XSection.GetPolygons(True)
    End Function
    ''' <summary>
    ''' Result is None when the centre-line lengths differ or obj is not a stack. With equal lengths
    ''' and equal column counts, columns are compared position by position and any mismatch sets
    ''' kMatch, giving NoMatch; otherwise PartailMatch. When the column counts differ no column is
    ''' compared and the result is PartailMatch.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim Result As ObjectCompareResults
        Dim tempStack As sEDColumnStackHRS
        Result = ObjectCompareResults.None
        Try
            tempStack = obj
            If cApp.IsEqual(CLine.Length, tempStack.CLine.Length) Then
                Dim kMatch As Boolean
                kMatch = False
                If Columns.Count = tempStack.Columns.Count() Then
                    For cnt As Integer = 1 To Columns.Count
                        If cApp.CompareObjectsMatch(Columns.Item(cnt), tempStack.Columns.Item(cnt), False) = False Then
                            kMatch = True
                            Exit For
                        End If
                    Next
                End If
                If kMatch = True Then
                    Result = ObjectCompareResults.NoMatch
                Else
                    Result = ObjectCompareResults.PartailMatch
                End If
            End If
        Catch ex As Exception
        End Try
        CompareTo = Result
    End Function

End Structure
''' <summary>
''' Collection of column stacks with the same 1-based layout and access rules as the column
''' collection.
''' </summary>
Public Structure sEDColumnStacksHRS
    Public Items() As sEDColumnStackHRS
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
#Region "Access Methods"
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sEDColumnStackHRS
        Get
            If Index >= 0 AndAlso Index <= Count() Then
                Item = Items(Index)
            Else
                Item = New sEDColumnStackHRS
            End If
        End Get
        Set(ByVal Value As sEDColumnStackHRS)
            If Index >= 0 AndAlso Index <= Count() Then
                Items(Index) = Value
            End If
        End Set
    End Property
    Public Sub Add(ByVal inObj As sEDColumnStackHRS)
        Dim iCount As Integer
        iCount = Count() + 1
        ReDim Preserve Items(iCount)

        Items(iCount) = inObj
    End Sub
    Public Sub Add(ByVal inObjs As sEDColumnStacksHRS)
        Dim inCount As Integer
        Dim oldCount As Integer
        Dim i As Integer
        inCount = inObjs.Count()
        oldCount = Count()
        ReDim Preserve Items(oldCount + inCount)

        For i = 1 To inCount
            Items(oldCount + i) = inObjs.Item(i)
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Renumbers every stack's IDName first, then groups stacks that cApp.CompareObjectsMatch
    ''' reports as matching. The first unused stack of each set becomes master: its MasterID is its
    ''' index, SimilarList starts with its IDName and Caption is the member-ID prefix plus the set
    ''' number. Each matching stack gets the master's MasterID and Caption, and its IDName is
    ''' appended to SimilarList. These writes go to this collection's own items, while the returned
    ''' collection holds only the masters.
    ''' </summary>
    Public Function GroupSimilarStacks() As sEDColumnStacksHRS
        Dim oCount As Integer
        Dim tempArr() As Boolean
        Dim similarCount As Integer
        Dim tempStacks As sEDColumnStacksHRS
        oCount = Me.Count()
        tempStacks = New sEDColumnStacksHRS(oCount)
        ReDim tempArr(oCount)
        Dim tempString As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumnHRS.MemberIDPrefix)
        similarCount = 0
        For i As Integer = 1 To oCount
            Me.Items(i).IDName = cApp.FormatSeqNumber("", i, oCount)
        Next
        For idx1 As Integer = 1 To oCount
            If tempArr(idx1) = False Then
                similarCount = similarCount + 1
                ' This copy is taken again once the master has its Caption and SimilarList.
                tempStacks.Item(similarCount) = Me.Items(idx1)
                tempArr(idx1) = True
                tempStacks.Items(similarCount).IsMaster = True
                tempStacks.Items(similarCount).MasterID = idx1.ToString
                Items(idx1).MasterID = idx1.ToString
                Items(idx1).IsMaster = True
                Items(idx1).SimilarList = Items(idx1).IDName
                Items(idx1).Caption = tempString & similarCount.ToString
                tempStacks.Item(similarCount) = Me.Items(idx1)
                ' Because placed stacks are skipped, a stack is tied to the first earlier master
                ' that matches it.
                For idx2 As Integer = 1 To oCount
                    If tempArr(idx2) = False Then
                        If cApp.CompareObjectsMatch(Items(idx1), Items(idx2), False) = True Then
                            ' SimilarList is extended on both the returned master and this
                            ' collection's master so the two stay equal; e.g. master "01" with
                            ' match "04" gives "01,04".
                            tempStacks.Items(similarCount).SimilarList = Items(idx1).SimilarList & "," & Items(idx2).IDName
                            Items(idx1).SimilarList = tempStacks.Items(similarCount).SimilarList
                            Items(idx2).MasterID = tempStacks.Items(similarCount).MasterID
                            Items(idx2).Caption = Items(idx1).Caption
                            tempArr(idx2) = True
                        End If
                    End If
                Next
            End If
        Next
        ' Trims the result to one entry per set.
        ReDim Preserve tempStacks.Items(similarCount)

        Return tempStacks
    End Function
    ''' <summary>
    ''' Rewrites Caption, not IDName: masters are numbered in array order with the prefix
    ''' preference, and every stack whose MasterID equals a master's gets that master's caption. It
    ''' depends on MasterID and IsMaster having been set, as GroupSimilarStacks does.
    ''' </summary>
    Public Sub AssignIDNameFromPrefs()
        Dim tempString As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumnHRS.MemberIDPrefix)
        Dim oCount As Integer
        oCount = Count()
        Dim similarCount As Integer
        similarCount = 0
        For i As Integer = 1 To oCount
            If Items(i).IsMaster = True Then
                similarCount = similarCount + 1
                Items(i).Caption = tempString & similarCount.ToString
                For j As Integer = 1 To oCount
                    If Items(j).MasterID = Items(i).MasterID Then
                        Items(j).Caption = tempString & similarCount.ToString
                    End If
                Next
            End If
        Next
    End Sub
End Structure
