' Keeps a 1-based list of wall objects, loads it from XML and groups it into wall panels.
' GenerateWallPanels first buckets items by story. Within each story it floods through items that
' touch, have close thickness and lie on matching planes, calling GetConnectedList recursively
' with a shared Joined array. Each connected group becomes one panel. Option Compare Text makes
' the Done tag check and the XML tag matching case-insensitive.
Option Compare Text
Option Explicit On
Imports ZenleLixDatabase
Public Structure sEDWallObjects

    Public IDName As String
    Public Items() As sEDWallObject
    ''' <summary>
    ''' Returns the upper bound, which equals the item count because slot 0 is unused; an unset
    ''' array gives 0.
    ''' </summary>
    Public Function Count() As Integer
        If (Not Items Is Nothing) Then Count = Items.GetUpperBound(0)
    End Function
    Default Public Property Item(ByVal Index As Integer) As sEDWallObject
        Get
            If (Index >= 0 AndAlso Index <= Count()) Then Item = Items(Index)
        End Get
        Set(ByVal Value As sEDWallObject)
            If (Index >= 0 AndAlso Index <= Count()) Then Items(Index) = Value
        End Set
    End Property
    Public Sub Add(ByVal inObj As sEDWallObject)
        Dim UB As Integer = Count() + 1
        ReDim Preserve Items(UB)
        Items(UB) = inObj
    End Sub
    ''' <summary>
    ''' Appends items 1 to inObjs.Count() after the current top, so adding 2 items to a list whose
    ''' Count is 3 fills slots 4 and 5.
    ''' </summary>
    Public Sub Add(ByVal inObjs As sEDWallObjects)
        Dim NewCount As Integer = inObjs.Count()
        Dim UB As Integer = Count()
        ReDim Preserve Items(UB + NewCount)
        Dim Count2 As Integer
        For Count2 = 1 To NewCount
            Items(UB + Count2) = inObjs(Count2)
        Next Count2
    End Sub
    Public Function GenerateWallPanels() As sEDWallPanels
        Dim MaxCount As Integer = Count()
        Dim StoryIDs(0) As sEDStoryList
        Dim StoryCount = 0
        Dim Count1 As Integer
        Dim Count2 As Integer
        Dim Done As Boolean
        'Make the Story List
        For Count1 = 1 To MaxCount
            ' Uses a linear search of the story list. For story IDs 5, 7, 5 on items 1 to 3, story
            ' 5 gets items 1 and 3 and story 7 gets item 2.
            Dim inID As Integer = Items(Count1).StoryID
            Done = False
            For Count2 = 1 To StoryCount
                If (StoryIDs(Count2).StoryID = inID) Then
                    StoryIDs(Count2).Add(Count1)
                    Done = True
                    Exit For
                End If
            Next Count2
            If (Done = False) Then
                StoryCount += 1
                ReDim Preserve StoryIDs(StoryCount)
                StoryIDs(StoryCount) = New sEDStoryList(inID)
                StoryIDs(StoryCount).Add(Count1)
            End If
        Next Count1
        'Now find the areaobjects on the same plane
        GenerateWallPanels = New sEDWallPanels
        ' curPanel is never reset per story, so panel IDs run 1, 2, 3 across all stories instead
        ' of restarting.
        Dim curPanel As Integer
        Dim WallPanels As sEDWallPanels
        Dim ConLinks() As String
        Dim ConLinkCount As Integer
        Dim Activity As cActivity
        Activity = cApp.ActivityLog.AddToCurrent(" Processing Story-")
        For Count1 = 1 To StoryCount
            Activity.Caption = " Story " & CStr(Count1) & " of " & CStr(StoryCount)
            Activity.ChangeStatus(FunctionResponse.None)
            Dim UB As Integer = StoryIDs(Count1).List.GetUpperBound(0)
            ' Joined is indexed by position in the story's list, not by item index. The recursive
            ' search shares it, so a position reached from an earlier seed never starts a group of
            ' its own.
            Dim Joined(UB) As Boolean
            Dim Count3 As Integer
            ConLinkCount = 0
            ReDim ConLinks(0)
            For Count2 = 1 To UB
                If (Not Joined(Count2)) Then
                    Joined(Count2) = True
                    ConLinkCount += 1
                    ReDim Preserve ConLinks(ConLinkCount)
                    ' Each group is stored as a space-separated string of item indexes. Str puts a
                    ' leading space before non-negative numbers, which is why the split below
                    ' yields empty tokens to skip.
                    ConLinks(ConLinkCount) = Str(StoryIDs(Count1).List(Count2))
                    Call GetConnectedList(StoryIDs(Count1).List, ConLinks(ConLinkCount), Count2, Joined, True)
                End If
            Next Count2
            WallPanels = New sEDWallPanels(ConLinkCount)
            For Count2 = 1 To ConLinkCount
                curPanel += 1
                WallPanels(Count2) = New sEDWallPanel(curPanel.ToString, StoryIDs(Count1).StoryID)
                Dim TODoList() As String = ConLinks(Count2).Split(" ".ToCharArray())
                Dim IndexID As Integer
                For Count3 = 0 To TODoList.GetUpperBound(0)
                    If (TODoList(Count3) <> "") Then
                        IndexID = TODoList(Count3)
                        ' The Done tag stops an item from being added twice if its index appears
                        ' more than once in the string. The tag stays set on this list's items
                        ' afterwards, so a later call skips them.
                        If (Items(IndexID).Tag <> "Done") Then
                            WallPanels.Items(Count2).WallObjects.Add(Items(IndexID))
                            Items(IndexID).Tag = "Done"
                        End If
                    End If
                Next Count3
                WallPanels.Items(Count2).GenerateSize()
            Next Count2
            GenerateWallPanels.Add(WallPanels)
        Next Count1
        Activity.ChangeStatus(FunctionResponse.OK)
    End Function
    ''' <summary>
    ''' Works as a depth-first step from list position inID. A candidate joins when its thickness is
    ''' within 1.0 and any pair of mid-plane points coincide within the point-merge tolerance. With
    ''' inCheckPlane set and three or more candidate points, the planes through each item's first
    ''' three points must also match; candidates with fewer points join on the shared point alone.
    ''' Each join is appended to inConList and the search recurses from it.
    ''' </summary>
    Private Function GetConnectedList(ByVal inObjList() As Integer, ByRef inConList As String, ByVal inID As Integer, ByRef isJoined() As Boolean, ByVal inCheckPlane As Boolean) As FunctionResponse
        Dim UB As Integer = UBound(isJoined, 1)
        Dim Count As Integer
        Dim Index1 As Integer = inObjList(inID)
        Dim Index2 As Integer
        Dim Pts1 As sGMPoints = Items(Index1).AreaObj.MidPlane.Points
        Dim Pts2 As sGMPoints
        ' An item with fewer than three mid-plane points defines no plane, so nothing is joined
        ' through it.
        If (Pts1.Count() > 2) Then
            Dim Plane2 As sPlane
            Dim Pts1Count = Pts1.Count()
            Dim Pts2Count As Integer
            Dim Plane1 = New sPlane(Pts1.Item(1).Model, Pts1.Item(2).Model, Pts1.Item(3).Model)
            For Count = 1 To UB
                If (Not isJoined(Count)) Then
                    Index2 = inObjList(Count)
                    If (Math.Abs(Items(Index1).Thickness - Items(Index2).Thickness) <= 1.0) Then
                        Pts2 = Items(Index2).AreaObj.MidPlane.Points
                        Pts2Count = Pts2.Count()
                        Dim Count1 As Integer
                        Dim Count2 As Integer
                        For Count1 = 1 To Pts1Count
                            For Count2 = 1 To Pts2Count
                                If (Pts1(Count1).CheckOnPoint(Pts2(Count2), cApp.Tol.PointMerge)) Then
                                    If (inCheckPlane And Pts2Count > 2) Then
                                        Plane2 = New sPlane(Pts2.Item(1).Model, Pts2.Item(2).Model, Pts2.Item(3).Model)
                                        If (cApp.CompareObjectsMatch(Plane1, Plane2, False)) Then
                                            inConList &= " " & Str(Index2)
                                            isJoined(Count) = True
                                            Call GetConnectedList(inObjList, inConList, Count, isJoined, inCheckPlane)
                                        End If
                                    Else
                                        inConList &= " " & Str(Index2)
                                        isJoined(Count) = True
                                        Call GetConnectedList(inObjList, inConList, Count, isJoined, inCheckPlane)
                                    End If
                                End If
                            Next Count2
                        Next Count1
                    End If
                End If
            Next Count
        End If
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Starts with ten spare slots and grows by ten more whenever the count passes the top; the
        ' 11th object raises the upper bound to 21.
        Dim Count As Integer = 10
        ReDim Me.Items(Count)
        Count = 0
        While Not inFile.EOF()
            Call inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "EDWallObject"
                    Count += 1
                    If (Count > Me.Items.GetUpperBound(0)) Then ReDim Preserve Me.Items(Count + 10)
                    Call Me.Items(Count).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ' Reaching the end tag trims the array, so Count() equals the number of
                    ' objects read.
                    ReDim Preserve Me.Items(Count)
                    Exit While
            End Select
        End While
    End Function
End Structure
