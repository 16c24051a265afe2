' Groups RC column segments into vertical stacks, and groups those stacks by similarity; it also
' reads column lists from XML and finds columns along a plan polyline. sEDColumnsRC holds the
' segments. GenerateColumnStacks chains segments that meet end to end with matching angle, section
' and material into sEDColumnStack entries, bottom segment first.
' sEDColumnStacks.GroupSimilarStacks then picks master stacks and records their followers' IDs,
' centre lines and captions. Each collection is 1-based: slot 0 is left unused and Count returns
' the upper bound. Option Compare Text makes the string comparisons below, such as tag names and
' ID lists, case-insensitive.
Option Compare Text

#Region " Imports "

Imports System.Math
Imports ZENLELIX.Mathematics

#End Region

Public Structure sEDColumnsRC

#Region " Properties "

    ''' <summary>
    ''' 1-based storage: Add and ReadFromXML never fill index 0, so loops here run from 1 to Count.
    ''' </summary>
    Public Items() As sEDColumnRC

#End Region

#Region " Indexing Functions "

    Public Function Count() As Integer
        ' Returns the upper bound rather than the length, which equals the number of columns
        ' because slot 0 is unused; an unallocated array gives 0.
        If Not items Is Nothing Then
            Return items.GetUpperBound(0)
        End If
    End Function

    Default Public Property Item(ByVal Index As Integer) As sEDColumnRC
        Get
            ' Index 0 is accepted though it holds no column; an out-of-range read returns a
            ' default sEDColumnRC and an out-of-range write is ignored.
            If Index >= 0 AndAlso Index <= Count() Then
                Item = items(Index)
            End If
        End Get
        Set(ByVal Value As sEDColumnRC)
            If Index >= 0 AndAlso Index <= Count() Then
                items(Index) = Value
            End If
        End Set
    End Property

#End Region

#Region " Add Functions "


    Public Sub Add(ByVal inObj As sEDColumnRC)
        Dim oldCount, Index As Integer
        oldCount = Me.Count()
        Index = oldCount + 1
        ' Grows by one slot; on an empty collection Count is 0, so the array becomes (0 To 1) and
        ' the first column lands at 1.
        ReDim Preserve items(oldCount + 1)
        items(Index) = inObj
    End Sub

    Public Sub Add(ByVal inObjs As sEDColumnsRC)
        Dim i, num, oldCount As Integer
        num = inObjs.Count
        oldCount = Me.Count
        ' Copies entries 1 to num of the other collection after the current last entry, e.g. 3
        ' existing plus 2 new gives upper bound 5 with the new ones at 4 and 5.
        ReDim Preserve items(oldCount + num)
        For i = 1 To num
            items(oldCount + i) = inObjs.Item(i)
        Next i
    End Sub

#End Region

#Region " Generate Stacks "

    ''' <summary>
    ''' Each column not yet claimed seeds a chain; the upward and downward searches extend it and
    ''' leave its indices as a space-separated string ordered bottom to top. Example: if columns 1
    ''' (z 0 to 3), 2 (3 to 6) and 3 (6 to 9) line up with equal properties and the loop first meets
    ''' 2, the upward search appends 3 and the downward search prepends 1, giving one stack ordered
    ''' 1, 2, 3.
    ''' </summary>
    Public Function GenerateColumnStacks() As sEDColumnStacks
        Dim rtnVal As String
        Dim parsedItems() As Integer
        Dim members(0) As String
        Dim numMpCCols As Integer = 0
        Dim index As Integer
        Dim numParsedMems As Integer
        Dim colJojned(0) As Boolean
        Dim totParsed As Integer
        Dim oldConList As String
        Dim tempSeq As Integer
        Dim colIndex As Integer

        totParsed = Me.Count
        ' One flag per column, indexed like items; a flag set here or during the searches stops
        ' that column from seeding or joining another chain.
        ReDim colJojned(totParsed)
        For index = 1 To totParsed ' Loop through Col's
            If Not colJojned(index) Then
                ' Marked before the searches so neither search can pick the seed itself.
                colJojned(index) = True
                numMpCCols = numMpCCols + 1
                ReDim Preserve members(numMpCCols)
                oldConList = Str(index)
                Call Me.FindContColumnAbove(oldConList, index, colJojned)
                Call Me.FindContColumnsBelow(oldConList, index, colJojned)
                members(numMpCCols) = oldConList
            End If
        Next index

        ' All Col's have been linked so make an coMpCCols array that contains all
        ' the links. Make sure link list is in sequential order.
        GenerateColumnStacks = New sEDColumnStacks(numMpCCols)
        For index = 1 To numMpCCols
            rtnVal = members(index)
            ' The loop below reads entries 1 to the upper bound, so it relies on the parsed array
            ' being 1-based; a chain that parses to no entries leaves its stack at default values.
            parsedItems = ParseListToArray(rtnVal)
            numParsedMems = UBound(parsedItems)
            If numParsedMems > 0 Then
                With GenerateColumnStacks.items(index)
                    .IDName = cApp.FormatSeqNumber("", index, numMpCCols)
                    .Caption = cApp.FormatSeqNumber("CS-", index, numMpCCols)
                    ReDim .Columns.items(numParsedMems)
                    For tempSeq = 1 To numParsedMems ' Set Continguous Col array's
                        colIndex = parsedItems(tempSeq)
                        .Columns.Item(tempSeq) = items(colIndex)
                    Next tempSeq
                    ' The stack centre line runs from the bottom of the first listed segment to
                    ' the top of the last, which are the lowest and highest ends because
                    ' below-matches are prepended and above-matches appended.
                    .CLine.Pt1 = items(parsedItems(1)).CLine.Pt1
                    .CLine.Pt2 = items(parsedItems(numParsedMems)).CLine.Pt2
                End With
            End If
        Next index
    End Function

    ''' <summary>
    ''' Looks for one unclaimed column whose bottom point meets the current column's top and that
    ''' passes the colinear check, with the same section angle, section type, Depth2, BotB and
    ''' material. The first match is appended, claimed and searched from in turn, then the loop
    ''' stops, so the chain never branches and recursion depth equals the number of segments found
    ''' above.
    ''' </summary>
    Private Sub FindContColumnAbove(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
        Dim endIndex As Integer
        Dim pt1, pt2, endPt, topPt As sPoint3D
        Dim totNumBeams As Integer

        totNumBeams = UBound(isJoined)
        pt1 = items(curIndex).CLine.Pt1
        pt2 = items(curIndex).CLine.Pt2
        For endIndex = 1 To totNumBeams
            If Not isJoined(endIndex) Then
                ' Check Start pts then 2nd pts
                endPt = items(endIndex).CLine.Pt1
                If pt2.CheckOnPoint(endPt) Then
                    topPt = items(endIndex).CLine.Pt2
                    If CheckThreePointsColinear2D(pt1, pt2, topPt) Then
                        If cApp.IsEqual(items(curIndex).XSAngle, items(endIndex).XSAngle) Then
                            With items(curIndex).XSection ' Check X-Section Properties
                                If .SectionType = items(endIndex).XSection.SectionType AndAlso .Depth2 = items(endIndex).XSection.Depth2 AndAlso .BotB = items(endIndex).XSection.BotB Then
                                    If cApp.CompareObjectsMatch(items(curIndex).MatProps, items(endIndex).MatProps, False) Then
                                        ' Add to oldConList, Mark as joined, recurse
                                        oldConList = oldConList & " " & Str(endIndex)
                                        isJoined(endIndex) = True ' don't check this beam again
                                        Call Me.FindContColumnAbove(oldConList, endIndex, isJoined)
                                        Exit Sub ' we've added to the list already!
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        Next endIndex
    End Sub

    ''' <summary>
    ''' Mirror of the upward search: the candidate's top must meet the current column's bottom, and
    ''' each match is prepended so the list stays ordered bottom to top.
    ''' </summary>
    Private Sub FindContColumnsBelow(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean)
        Dim endIndex As Integer
        Dim pt1, pt2, botPt As sPoint3D
        Dim totNumBeams As Integer

        totNumBeams = UBound(isJoined)
        pt1 = items(curIndex).CLine.Pt1
        pt2 = items(curIndex).CLine.Pt2
        For endIndex = 1 To totNumBeams
            If Not isJoined(endIndex) Then
                botPt = items(endIndex).CLine.Pt2
                If pt1.CheckOnPoint(botPt) Then
                    If CheckThreePointsColinear2D(items(endIndex).CLine.Pt1, pt1, pt2) Then
                        If cApp.IsEqual(items(curIndex).XSAngle, items(endIndex).XSAngle) Then
                            With items(curIndex).XSection ' Check X-Section Properties
                                If .SectionType = items(endIndex).XSection.SectionType AndAlso .Depth2 = items(endIndex).XSection.Depth2 AndAlso .BotB = items(endIndex).XSection.BotB Then
                                    If cApp.CompareObjectsMatch(items(curIndex).MatProps, items(endIndex).MatProps, False) Then
                                        ' Add to oldConList, Mark as joined, recurse
                                        oldConList = Str(endIndex) & " " & oldConList
                                        isJoined(endIndex) = True
                                        Me.FindContColumnsBelow(oldConList, endIndex, isJoined)
                                        Exit Sub ' we've added to the list already!
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        Next endIndex
    End Sub

#End Region

#Region " File Input Functions "

    ''' <summary>
    ''' Reads consecutive EDColumnRC elements until the line tagged inEndTag, handing each to
    ''' sEDColumnRC.ReadFromXML with its own end tag. The array starts with 11 slots and grows with
    ''' 10 spare slots whenever full; trimming to the number read happens only when the end tag is
    ''' found.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim lenItems, index As Integer
        Dim tagName As String

        lenItems = 10
        ReDim items(lenItems)
        index = 0
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            tagName = inFile.TagText
            If tagName = "EDColumnRC" Then
                index = index + 1
                ' Example: the 11th column makes index 11 exceed the upper bound 10, so the array
                ' grows to (0 To 21).
                If index > items.GetUpperBound(0) Then
                    ReDim Preserve items(index + 10)
                End If
                Call items(index).ReadFromXML(inFile, inFile.TagTextEnd)
            ElseIf tagName = inEndTag Then
                ReDim Preserve items(index)
                Exit Do
            End If
        Loop
    End Function

#End Region

#Region " Line Interface Functions "

    ''' <summary>
    ''' Returns IDs of columns whose base point, flattened to plan, lies within the point-merge
    ''' tolerance of any polyline segment. Each segment is tested against every column, so a column
    ''' at a vertex shared by two segments is listed once per segment. The result is 1-based; a
    ''' zero-length polyline yields an array whose only slot, 0, is empty.
    ''' </summary>
    Public Function GetMembIDsAlongPolyline(ByVal inPL As sPolyLine2D) As sEDMemberID()
        Dim totGM2DBeams As Integer
        Dim list() As sEDMemberID = Nothing
        Dim numItems As Integer = 0
        If inPL.Length > 0 Then
            ReDim list(100)
            Dim Pts2d As sLines2D = inPL.GetLines
            Dim numPts As Integer = Pts2d.Count

            totGM2DBeams = Me.Count()
            For ptIndex As Integer = 1 To numPts
                For beamIndex As Integer = 1 To totGM2DBeams
                    Dim pt As sPoint2D = items(beamIndex).CLine.Pt1.ToPoint2D
                    If Pts2d(ptIndex).IsPointOnLine(pt, cApp.Tol.PointMerge) Then
                        numItems += 1
                        If numItems > list.GetUpperBound(0) Then
                            ReDim Preserve list(numItems + 100)
                        End If
                        list(numItems) = New sEDMemberID(beamIndex, MemberTypes.Column, DetMaterialTypes.RC, items(beamIndex).StoryID)
                    End If
                Next beamIndex
            Next ptIndex
        End If
        ReDim Preserve list(numItems)
        GetMembIDsAlongPolyline = list
    End Function

#End Region

End Structure

''' <summary>
''' One vertical run of joined column segments, ordered bottom to top when built by
''' GenerateColumnStacks, plus the grouping fields that GroupSimilarStacks fills in.
''' </summary>
Public Structure sEDColumnStack : Implements IComparable

#Region " Variables "

    Public IDName As String
    Public Caption As String
    Public GroupID As String

    Public Columns As sEDColumnsRC
    Public CLine As sLine3D

    ' Similar Column Variables
    Public IsMaster As Boolean
    ''' <summary>
    ''' Collection index of the master stack as text; followers copy their master's value, so stacks
    ''' with equal MasterID belong to one group.
    ''' </summary>
    Public MasterID As String
    ''' <summary>
    ''' Comma-separated IDName values, starting with the master's own, as built by
    ''' GroupSimilarStacks.
    ''' </summary>
    Public SimilarList As String
    Public SimilarCLines As sLines3D

#End Region

#Region " Properties "

    Public Function Height() As Double
        Dim tHeight As Double
        Dim Index As Integer
        Dim numItems As Integer

        ' Sum of segment heights; 0 for an empty stack.
        numItems = Columns.Count
        For Index = 1 To numItems
            tHeight = tHeight + Columns.Item(Index).Height
        Next Index
        Height = tHeight
    End Function

    Public Function IsValid() As Boolean
        If CLine.Length > 0 Then
            ' Valid only for a vertical line pointing upward: equal X and Y within cApp tolerance
            ' and the second end strictly higher.
            If cApp.IsEqual(CLine.Pt1.X, CLine.Pt2.X) And cApp.IsEqual(CLine.Pt1.Y, CLine.Pt2.Y) And CLine.Pt2.Z > CLine.Pt1.Z Then
                IsValid = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets the highest story
    ''' </summary>
    Public Function TopStoryID() As Integer
        Dim index As Integer ' Now the segment index
        Dim numItems As Integer

        numItems = Columns.Count
        ' A smaller StoryID counts as higher, so the top is the minimum; an empty stack returns
        ' the 100000 start value.
        TopStoryID = 100000
        For index = 1 To numItems
            TopStoryID = Min(TopStoryID, Columns.Item(index).StoryID)
        Next index
    End Function

    ''' <summary>
    ''' Get the furtherest story
    ''' </summary>
    Public Function LowestStoryID() As Integer
        Dim index As Integer ' Now the segment index
        Dim numItems As Integer

        numItems = Columns.Count
        For index = 1 To numItems
            ' The lowest story is the largest StoryID, starting from 0, which an empty stack
            ' returns.
            LowestStoryID = Max(LowestStoryID, Columns.Item(index).StoryID)
        Next index
    End Function

    ''' <summary>
    ''' Returns the section angle of the column at the lowest story of the stack
    ''' </summary>
    Public Function GetBaseAngle() As Double
        Dim numColumns, findStoryID, Index As Integer

        numColumns = Columns.Count
        ' Takes the angle of the first column on the largest StoryID; if no column matches, the
        ' result stays 0.
        findStoryID = LowestStoryID()
        If numColumns > 0 Then
            For Index = 1 To numColumns
                If Columns.Item(Index).StoryID = findStoryID Then
                    GetBaseAngle = Columns.Item(Index).XSAngle
                    Exit For
                End If
            Next Index
        Else
            GetBaseAngle = 0
        End If
    End Function

    ''' <summary>
    ''' Returns the material properties of the column stack
    ''' </summary>
    Public Function GetMatProps() As sMatPropRC
        If Columns.Count > 0 Then
            GetMatProps = Columns.Item(1).MatProps
        End If
    End Function

#End Region

#Region " Similar Column Functions "


    ''' <summary>
    ''' Returns the other members of this group from SimilarList, dropping empty entries and this
    ''' stack's own IDName. With inZeroBased the first ID goes to slot 0, otherwise to slot 1 with
    ''' slot 0 left empty. Example: SimilarList "01,03,05" and IDName "01" give {"03","05"}
    ''' zero-based, or upper bound 2 with them at 1 and 2. An empty SimilarList returns Nothing.
    ''' </summary>
    Public Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean) As String()
        If SimilarList <> "" Then
            Dim tList() As String
            tList = SimilarList.Split(",".ToCharArray)
            If Not tList Is Nothing Then
                Dim newList() As String
                Dim lenItems, minVal, newcount, index As Integer
                lenItems = tList.GetUpperBound(0)
                If inZeroBased Then
                    minVal = 0
                Else
                    minVal = -1
                End If
                ReDim newList(lenItems - minVal)
                ' Starts one below the first slot to fill: -1 when zero-based, 0 when one-based.
                newcount = -minVal - 1
                For index = 0 To lenItems
                    If tList(index) <> "" AndAlso tList(index) <> IDName Then
                        newcount = newcount + 1
                        newList(newcount) = tList(index)
                    End If
                Next index
                ReDim Preserve newList(newcount)
                Return newList
            End If
        End If
    End Function

#End Region

#Region " Interface Functions "

    Public Function GeneratePlanPolygons() As sPolygons2D
        Dim col1 As sEDColumnRC
        ' Takes the plan outline from Columns(1), the bottom segment for stacks built by
        ' GenerateColumnStacks.
        col1 = Columns.Item(1)
        GeneratePlanPolygons = col1.XSection.GetPolygons(True)
    End Function

#End Region

    ''' <summary>
    ''' Returns an ObjectCompareResults value, not an ordering: None when the centre-line lengths or
    ''' base angles differ or obj is not a sEDColumnStack (the cast exception is swallowed), NoMatch
    ''' when a pair of segments at the same position fails CompareObjectsMatch, otherwise
    ''' PartailMatch.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim rtnValue As ObjectCompareResults = ObjectCompareResults.None

        Try
            Dim comp As sEDColumnStack = CType(obj, sEDColumnStack)
            With cApp.Tol
                If cApp.IsEqual(CLine.Length, comp.CLine.Length) And cApp.IsEqual(Me.GetBaseAngle(), comp.GetBaseAngle()) Then
                    Dim MemberMismatch As Boolean = False
                    If Columns.Count() = comp.Columns.Count() Then
                        For index As Integer = 1 To Columns.Count()
                            If cApp.CompareObjectsMatch(Columns(index), comp.Columns(index), False) = False Then
                                MemberMismatch = True
                                Exit For
                            End If
                        Next
                    End If
                    If MemberMismatch Then
                        rtnValue = ObjectCompareResults.NoMatch
                    Else
                        rtnValue = ObjectCompareResults.PartailMatch
                    End If
                End If
            End With
        Catch ex As Exception

        End Try

        Return rtnValue
    End Function

End Structure

Public Structure sEDColumnStacks

#Region " Variables "

    Public Items() As sEDColumnStack

#End Region

#Region " Initialization Methods "

    ''' <summary>
    ''' Creates a stack list with the total number of items readed to be added to the list.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ' Allocates slots 0 to inCount, so Count returns inCount at once and slots 1 to inCount
        ' can be filled through Item.
        ReDim Items(inCount)
    End Sub

#End Region

#Region " Indexing Functions "

    Public Function Count() As Integer
        If Not items Is Nothing Then
            Return items.GetUpperBound(0)
        End If
    End Function

    Default Public Property Item(ByVal Index As Integer) As sEDColumnStack
        Get
            If Index >= 0 AndAlso Index <= Count() Then
                Item = items(Index)
            End If
        End Get
        Set(ByVal Value As sEDColumnStack)
            If Index >= 0 AndAlso Index <= Count() Then
                items(Index) = Value
            End If
        End Set
    End Property

#End Region

#Region " Add Functions "

    Public Sub Add(ByVal inObj As sEDColumnStack)
        Dim oldCount, Index As Integer
        oldCount = Me.Count()
        Index = oldCount + 1
        ReDim Preserve items(oldCount + 1)
        items(Index) = inObj
    End Sub

    Public Sub Add(ByVal inObjs As sEDColumnStacks)
        Dim i, num, oldCount As Integer
        num = inObjs.Count
        oldCount = Me.Count
        ReDim Preserve items(oldCount + num)
        For i = 1 To num
            items(oldCount + i) = inObjs.Item(i)
        Next i
    End Sub

#End Region

#Region " Similar Columns Functions "

    ''' <summary>
    ''' Adds Similar beam information to this beam collection
    ''' </summary>
    Public Function GroupSimilarStacks() As sEDColumnStacks
        ' Renumbers IDName for every stack, then walks them in order: each stack not yet grouped
        ' becomes a master, and every still ungrouped stack that CompareObjectsMatch pairs with it
        ' becomes a follower. Matching is against the master only, never chained through
        ' followers. This collection's array is changed in place, keeping masters and followers
        ' with their MasterID, Caption and group data; the returned collection holds only the
        ' masters.
        Dim totItems As Integer
        totItems = Count()
        GroupSimilarStacks = New sEDColumnStacks(totItems)

        Dim doneBeams(totItems) As Boolean
        Dim masterCount As Integer = 0
        Dim MasterID As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumn.MemberIDPrefix)
        ' IDs are reassigned from position here, so SimilarList entries refer to the current
        ' order.
        For compIndex As Integer = 1 To totItems
            items(compIndex).IDName = cApp.FormatSeqNumber("", compIndex, totItems)
        Next compIndex
        For masterIndex As Integer = 1 To totItems
            If Not doneBeams(masterIndex) Then
                masterCount += 1
                ' The returned copy is taken again once this collection's master has its
                ' MasterID, Caption, SimilarList and SimilarCLines.
                GroupSimilarStacks.Item(masterCount) = Me.items(masterIndex)
                doneBeams(masterIndex) = True
                GroupSimilarStacks.items(masterCount).IsMaster = True
                Me.items(masterIndex).IsMaster = True
                Me.items(masterIndex).MasterID = masterIndex.ToString
                Me.items(masterIndex).Caption = MasterID & masterCount.ToString
                Me.items(masterIndex).SimilarList = Me.items(masterIndex).IDName ' Set Master index to itself
                Me.items(masterIndex).SimilarCLines.Add(Me.items(masterIndex).CLine)

                For compIndex As Integer = 1 To totItems
                    ' Example with prefix C where stack 1 matches 3 and 2 matches 4: stack 1
                    ' becomes master C1 with MasterID "1", stack 3 takes MasterID "1" and caption
                    ' C1, stack 2 becomes master C2 and takes stack 4, and the result holds two
                    ' stacks.
                    If Not doneBeams(compIndex) AndAlso cApp.CompareObjectsMatch(Me.items(masterIndex), Me.items(compIndex), False) Then
                        GroupSimilarStacks.items(masterCount).SimilarList += "," & Me.items(compIndex).IDName
                        Me.items(masterIndex).SimilarList += "," & Me.items(compIndex).IDName
                        Me.items(masterIndex).SimilarCLines.Add(Me.items(compIndex).CLine)
                        Me.items(compIndex).MasterID = Me.items(masterIndex).MasterID
                        Me.items(compIndex).Caption = Me.items(masterIndex).Caption
                        doneBeams(compIndex) = True
                    End If
                Next compIndex
                GroupSimilarStacks.Item(masterCount) = Me.items(masterIndex)
            End If
        Next masterIndex
        ' Drops the unused slots left from sizing for one master per stack.
        ReDim Preserve GroupSimilarStacks.Items(masterCount)
    End Function

    ''' <summary>
    ''' Reassignes the ID Caption based on the current 
    ''' </summary>
    Public Sub AssignIDNameFromPrefs()
        ' Rebuilds captions from the current prefix preference: masters are numbered 1, 2 and so
        ' on in collection order, and every stack sharing a master's MasterID, the master
        ' included, takes that caption. It needs MasterID values already set, as
        ' GroupSimilarStacks does.
        Dim MasterID As String = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainColumn.MemberIDPrefix)
        Dim numItems As Integer = Count()
        Dim masterCount As Integer = 0
        For beamIndex As Integer = 1 To numItems
            If Items(beamIndex).IsMaster = True Then
                masterCount = masterCount + 1
                Items(beamIndex).Caption = MasterID & masterCount.ToString
                For compIndex As Integer = 1 To numItems
                    If Items(compIndex).MasterID = Items(beamIndex).MasterID Then
                        Items(compIndex).Caption = MasterID & masterCount.ToString
                    End If
                Next
            End If
        Next
    End Sub

#End Region

End Structure

Public Structure sEDLineBars

#Region " Variables "

    Public Desig As String
    Public Spacing As Double
    Public Cover As Double

#End Region

#Region " Initialization Functions "

    Public Sub New(ByVal inDesig As String, ByVal inSpacing As Double, ByVal inCover As Double)
        Desig = inDesig
        Spacing = inSpacing
        Cover = inCover
    End Sub

    Public Sub New(ByVal inList As String())
        ' Builds the bar set from a name/value pair list using the Size, Spacing and Cover
        ' attributes; a missing Spacing or Cover falls back to the text "0", which becomes 0 when
        ' assigned to the Double field.
        Desig = cXMLFile.FindStrAttrFromPairList(inList, "Size", "")
        Spacing = cXMLFile.FindStrAttrFromPairList(inList, "Spacing", "0")
        Cover = cXMLFile.FindStrAttrFromPairList(inList, "Cover", "0")
    End Sub

#End Region

End Structure

Public Structure sEDPointBar

#Region " Variables "

    Public Desig As String

#End Region

#Region " Initialization Functions "

    Public Sub New(ByVal inDesig As String)
        Desig = inDesig
    End Sub

    Public Sub New(ByVal inList As String())
        ' Only the Size attribute is read; Desig is empty when it is absent.
        Desig = cXMLFile.FindStrAttrFromPairList(inList, "Size", "")
    End Sub

#End Region

End Structure
