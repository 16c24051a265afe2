' Holds wall groups and panel stacks in 1-based arrays whose slot 0 is left unused, so each Count
' is the array's upper bound. GroupSimilarGroups numbers the groups and clusters matching ones
' under a master. Each cluster gets a caption built from the member ID prefix preference, and the
' master role then passes to a member on a higher story ID. AssignIDNameFromPrefs later recomputes
' those captions from the IsMaster and MasterID values. GeneratePanelStacks flattens every group's
' panels into one list and lets that list build the stacks; sEDWallPanelStack derives its height,
' base line and story range from its panels.
Option Compare Text
Option Explicit On
Imports System.Math

Public Structure sEDWallGroups
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Items() As sEDWallGroup
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub New(ByVal inCount As Integer)
      ' Allocates slots 0..inCount, so Count returns inCount at once; the entries start as default
      ' groups and are filled through Item(1) to Item(inCount).
      ReDim Me.Items(0 To inCount)
   End Sub
   ''' <summary>
   ''' Returns the upper bound rather than the length because slot 0 never holds data; an array that
   ''' was never allocated counts as 0.
   ''' </summary>
   Public Function Count() As Integer
      If Me.Items Is Nothing = False Then
         Count = Me.Items.GetUpperBound(0)
      Else
         Count = 0
      End If
   End Function
   ''' <summary>
   ''' Out-of-range reads return a fresh default group instead of throwing, and out-of-range writes
   ''' are dropped; index 0 passes the check, so it reaches the unused slot.
   ''' </summary>
   Default Public Property Item(ByVal Index As Integer) As sEDWallGroup
      '''''''''''''''''''''''''''''''''''''''''''''''
      Get
         If Index >= 0 AndAlso Index <= Me.Count Then
            Item = Me.Items(Index)
         Else
            Item = New sEDWallGroup
         End If
      End Get
      '''''''''''''''''''''''''''''''''''''''''''''''
      Set(ByVal Value As sEDWallGroup)
         If Index >= 0 AndAlso Index <= Me.Count Then
            Me.Items(Index) = Value
         End If
      End Set
      '''''''''''''''''''''''''''''''''''''''''''''''
   End Property
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub Add(ByVal inObj As sEDWallGroup)
      Dim ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      ind = Me.Count + 1
      ' ReDim Preserve also allocates when Items is still Nothing: Count is 0 there, so the array
      ' becomes 0..1 with the new group at 1.
      ReDim Preserve Items(0 To ind)
      Me.Items(ind) = inObj
   End Sub
   Public Sub Add(ByVal inObjs As sEDWallGroups)
      Dim IndAdd As Integer
      Dim IndTot As Integer
      Dim Ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      IndAdd = inObjs.Count
      IndTot = Me.Count
      ' Appends inObjs items 1..Count after the current ones; for example, 3 existing and 2 added
      ' give bounds 0..5 with the added groups at 4 and 5, and slot 0 of inObjs is not copied.
      ReDim Preserve Items(0 To IndTot + IndAdd)
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      For Ind = 1 To IndAdd
         Me.Items(IndTot + Ind) = inObjs.Item(Ind)
      Next Ind
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
   End Sub
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub AssignIDNameFromPrefs()
      ' Sets Caption and leaves IDName untouched. Each master, in array order, gets the prefix
      ' plus its running master number, and every group sharing that master's MasterID gets the
      ' same caption. Example with prefix W: masters at 2 and 5 become W1 and W2, and a group
      ' whose MasterID equals group 5's becomes W2.
      Dim IDPrefix As String
      Dim NumGroups As Integer
      Dim NumMasters As Integer = 0
      Dim Ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      IDPrefix = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainWall.MemberIDPrefix))
      NumGroups = Me.Count
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      For Ind = 1 To NumGroups
         If (Me.Items(Ind).IsMaster = True) Then
            NumMasters += 1
            Me.Items(Ind).Caption = IDPrefix & NumMasters.ToString
            ' Scans every group, the master included, so the work grows with the square of the
            ' group count; a group that matches no master keeps its earlier caption.
            For IndC = 1 To NumGroups
               If (Me.Items(IndC).MasterID = Me.Items(Ind).MasterID) Then
                  Me.Items(IndC).Caption = IDPrefix & NumMasters.ToString
               End If
            Next IndC
         End If
      Next Ind
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
   End Sub
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   '''  This routine uses sEDWallPanels structures.
   Public Function GeneratePanelStacks() As sEDWallPanelStacks
      Dim NumPanels As Integer
      Dim IndG As Integer
      Dim IndP As Integer
      Dim tempPanels As sEDWallPanels
      Dim Ind As Integer

      '''''''''''''''''''''''''''''''''''''''''''''''''''
      NumPanels = 0
      ' The first pass totals the panels so that the flat list can be sized once before the copy.
      For IndG = 1 To Me.Count
         NumPanels += Me.Items(IndG).Panels.Count
      Next IndG
      ' The stacks themselves are built by GenerateWallStacks on this combined list.
      tempPanels = New sEDWallPanels(NumPanels)

      '''''''''''''''''''''''''''''''''''''''''''''''''''
      Ind = 0
      For IndG = 1 To Me.Count
         For IndP = 1 To Me.Items(IndG).Panels.Count
            Ind += 1
            ' Ind runs on across group boundaries, so panels keep group order and then panel
            ' order; groups with 2 and 3 panels fill slots 1-2 and then 3-5.
            tempPanels.Item(Ind) = Me.Items(IndG).Panels.Item(IndP)
         Next IndP
      Next IndG

      '''''''''''''''''''''''''''''''''''''''''''''''''''
      GeneratePanelStacks = tempPanels.GenerateWallStacks
   End Function
   ''' <summary>
   ''' Runs three passes: number the groups, cluster them, then move each cluster's master to its
   ''' highest-story member. The order matters because the last pass parses the SimilarList entries
   ''' back into array indices.
   ''' </summary>
   Public Function GroupSimilarGroups() As Boolean
      Dim NumGroups As Integer
      Dim AlreadyGrouped() As Boolean
      Dim IDPrefix As String
      Dim NumMasters As Integer = 0
      Dim IndG1 As Integer
      Dim IndG2 As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      NumGroups = Me.Count
      ReDim AlreadyGrouped(0 To NumGroups)
      IDPrefix = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainWall.MemberIDPrefix))
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      For IndG1 = 1 To NumGroups
         ' IDName becomes the formatted position number, which the third pass turns back into an
         ' index with CInt.
         Me.Items(IndG1).IDName = cApp.FormatSeqNumber("", IndG1, NumGroups)
      Next IndG1

      ' Greedy clustering: the first ungrouped group becomes a master and takes every ungrouped
      ' group that CompareObjectsMatch accepts. Because every earlier index is already flagged,
      ' only later groups can join, and each group lands in exactly one cluster.
      For IndG1 = 1 To NumGroups
         If (AlreadyGrouped(IndG1) = False) Then
            NumMasters += 1
            AlreadyGrouped(IndG1) = True
            Me.Items(IndG1).IsMaster = True
            Me.Items(IndG1).SimilarList = Me.Items(IndG1).IDName
            Me.Items(IndG1).Caption = IDPrefix & NumMasters.ToString
            For IndG2 = 1 To NumGroups
               If (AlreadyGrouped(IndG2) = False) Then
                  If (cApp.CompareObjectsMatch(Me.Items(IndG1), Me.Items(IndG2), False)) Then
                     ' SimilarList holds comma-separated IDNames with the master first, for
                     ' example 1,4,7.
                     Me.Items(IndG1).SimilarList = Me.Items(IndG1).SimilarList & "," & Me.Items(IndG2).IDName
                     ' Members copy the master's MasterID value, not its index; that value is what
                     ' AssignIDNameFromPrefs matches on.
                     Me.Items(IndG2).MasterID = Me.Items(IndG1).MasterID
                     Me.Items(IndG2).Caption = Me.Items(IndG1).Caption
                     AlreadyGrouped(IndG2) = True
                  End If
               End If
            Next IndG2
         End If
      Next IndG1

      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      For IndG1 = 1 To NumGroups
         If (Me.Items(IndG1).IsMaster = True) Then
            Dim StoryID As Integer
            Dim IndC As Integer
            Dim ArrayS() As String
            Dim IndG11 As Integer
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            StoryID = Me.Items(IndG1).StoryID
            IndC = 0
            If (Me.Items(IndG1).SimilarList <> "") Then
               ArrayS = Me.Items(IndG1).SimilarList.Split(CChar(","))
               For IndG11 = 1 To ArrayS.GetUpperBound(0)
                  Dim IndG12 As Integer
                  '''''''''''''''''''''''''''''''''''''''''''''''''''''
                  IndG12 = CInt(ArrayS(IndG11))
                  If (Me.Items(IndG12).StoryID > StoryID) Then
                     StoryID = Me.Items(IndG12).StoryID
                     IndC = IndG12
                  End If
               Next IndG11
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            If (IndC > 0) Then
               Me.Items(IndC).IsMaster = True
               Me.Items(IndC).SimilarList = Me.Items(IndG1).SimilarList
               Me.Items(IndG1).IsMaster = False
               Me.Items(IndG1).SimilarList = ""
            End If
         End If
      Next IndG1

      '''''''''''''''''''''''''''''''''''''''''''''''''''''

   End Function
End Structure
''' <summary>
''' Same 1-based layout and accessors as sEDWallGroups; GeneratePanelStacks returns this type.
''' </summary>
Public Structure sEDWallPanelStacks
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Items() As sEDWallPanelStack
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
   Default Public Property Item(ByVal Index As Integer) As sEDWallPanelStack
      '''''''''''''''''''''''''''''''''''''''''''''''
      Get
         If Index >= 0 AndAlso Index <= Me.Count Then
            Item = Me.Items(Index)
         Else
            Item = New sEDWallPanelStack
         End If
      End Get
      '''''''''''''''''''''''''''''''''''''''''''''''
      Set(ByVal Value As sEDWallPanelStack)
         If Index >= 0 AndAlso Index <= Me.Count Then
            Me.Items(Index) = Value
         End If
      End Set
      '''''''''''''''''''''''''''''''''''''''''''''''
   End Property
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub Add(ByVal inObj As sEDWallPanelStack)
      Dim ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      ind = Me.Count + 1
      ReDim Preserve Items(0 To ind)
      Me.Items(ind) = inObj
   End Sub
   Public Sub Add(ByVal inObjs As sEDWallPanelStacks)
      Dim IndAdd As Integer
      Dim IndTot As Integer
      Dim Ind As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      IndAdd = inObjs.Count
      IndTot = Me.Count
      ReDim Preserve Items(0 To IndTot + IndAdd)
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
      For Ind = 1 To IndAdd
         ' Copies items 1..inObjs.Count after the current last item; slot 0 of inObjs is skipped.
         Me.Items(IndTot + Ind) = inObjs.Item(Ind)
      Next Ind
      '''''''''''''''''''''''''''''''''''''''''''''''''''''
   End Sub

End Structure
''' <summary>
''' Every value below is worked out from Panels on each call; nothing is cached.
''' </summary>
Public Structure sEDWallPanelStack
   Public IDName As String
   Public Caption As String
   '''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Panels As sEDWallPanels
   '''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Function Height() As Double
      ' Sum of the panel heights, or 0 for a stack without panels.
      Dim Ht As Double
      '''''''''''''''''''''''''''''
      For Ind = 1 To Me.Panels.Count
         Ht += Me.Panels.Item(Ind).Height
      Next Ind
      Height = Ht
   End Function
   ''' <summary>
   ''' Returns the centreline of the panel with the lowest ZOffset, and ties keep the earliest
   ''' panel. ZMin starts at 1000000, so with no panels, or none below that, PMin stays 0 and item 0
   ''' of Panels is read.
   ''' </summary>
   Public Function BaseCLine() As sLine2D
      Dim NumP As Integer
      Dim ZMin As Double = 1000000
      Dim PMin As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      NumP = Me.Panels.Count
      For IndP = 1 To NumP
         If (Me.Panels.Item(IndP).ZOffset < ZMin) Then
            ZMin = Me.Panels.Item(IndP).ZOffset
            PMin = IndP
         End If
      Next IndP
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      BaseCLine = Me.Panels.Item(PMin).CLine
   End Function
   ''' <summary>
   ''' Picks the panel with the highest StoryID above 0, and ties keep the first. With none above 0,
   ''' PMin stays 0 and item 0's StoryID is returned.
   ''' </summary>
   Public Function BaseStoryID() As Integer
      Dim NumP As Integer
      Dim StoryMax As Double = 0
      Dim PMin As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      NumP = Me.Panels.Count
      For IndP = 1 To NumP
         If (Me.Panels.Item(IndP).StoryID > StoryMax) Then
            StoryMax = Me.Panels.Item(IndP).StoryID
            PMin = IndP
         End If
      Next IndP
      '''''''''''''''''''''''''''''''''''''''''''''''''''
      BaseStoryID = Me.Panels.Item(PMin).StoryID
   End Function
   ''' <summary>
   ''' Smallest StoryID among the panels; a stack without panels yields the start value 100000.
   ''' </summary>
   Public Function TopStoryID() As Integer
      Dim NumP As Integer
      Dim StoryMin As Integer = 100000

      '''''''''''''''''''''''''''''''''''''''''''''''''''
      NumP = Me.Panels.Count
      For IndP = 1 To NumP
         StoryMin = Min(StoryMin, Me.Panels.Item(IndP).StoryID)
      Next IndP

      '''''''''''''''''''''''''''''''''''''''''''''''''''
      TopStoryID = StoryMin
   End Function
   ''' <summary>
   ''' Uses only the first panel's plan polygons.
   ''' </summary>
   Public Function GeneratePlanPolygons() As sPolygons2D
      Dim indP As Integer
      indP = 1
      GeneratePlanPolygons = Me.Panels.Item(indP).GeneratePlanPolygons
   End Function
End Structure
