' Loads a tagged text model into a tree of value structures, compares two such trees, and records
' successive models with their differences in a random-access change file. sXMLRoot reads lines
' from a cXMLFile cursor and hands each nested node start to sXMLNode, which consumes lines from
' that same cursor until its own end line, so parsing is one forward pass. Every collection keeps
' its entries at indices 1 to the upper bound, leaves slot 0 unused, and reports that upper bound
' as its Count. Diffing runs top-down through FindTotalChange, and WriteToXMLFile writes the
' result in the same line layout the reader accepts. Option Compare Text makes the string
' comparisons and Select Case matches below case-insensitive.
Option Compare Text
Option Explicit On


''' <summary>
''' Flat list of tag/value pairs belonging to one node, kept 1-based so that Count equals the number
''' of real entries.
''' </summary>
Public Structure sXMLTagVals
    Public Items() As sXMLTagVal
    ''' <summary>
    ''' Summary code set by Compare; Compare only ever writes Modified here, so an equal comparison
    ''' leaves whatever was stored before.
    ''' </summary>
    Public RevCode As RevisionCodes
    ''' <summary>
    ''' With inCount = 3 this gives slots 0..3, so Count is 3 and slots 1..3 are empty until filled
    ''' by index.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
    Public Function Count() As Integer
        ' Allocating slot 0 here lets callers count a never-filled list and get 0 instead of a
        ' null failure.
        If Items Is Nothing Then ReDim Items(0)
        Count = Items.GetUpperBound(0)
    End Function
    Public Sub AddNew(ByVal inTag As String, ByVal inVal As String)
        Dim myItem As sXMLTagVal
        myItem.Tag = inTag
        myItem.Value = inVal
        Me.Add(myItem)
    End Sub
    Public Sub Add(ByVal inItem As sXMLTagVal)
        If Items Is Nothing Then ReDim Items(0)
        ' Each call grows the array by exactly one, so the new item always lands at the new upper
        ' bound; appending n items copies the array n times.
        Dim myCount As Integer = Items.GetUpperBound(0) + 1
        ReDim Preserve Items(myCount)
        Items(myCount) = inItem
    End Sub
    Public Sub Add(ByVal inItems As sXMLTagVals)
        ' Count is taken before resizing because the new items go right after the current last
        ' one, at myCurrentCount + 1 onward.
        Dim myAddCount As Integer = inItems.Count()
        Dim myCurrentCount As Integer = Me.Count()
        ReDim Preserve Items(myCurrentCount + myAddCount)
        For Index As Integer = 1 To myAddCount
            Items(myCurrentCount + Index) = inItems.Items(Index)
        Next
    End Sub
    ''' <summary>
    ''' Compares position by position, so the same pairs in a different order count as Modified, as
    ''' does any difference in count.
    ''' </summary>
    Public Function Compare(ByVal inVals As sXMLTagVals) As RevisionCodes
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        If myThisCount = myThatCount Then
            For Index As Integer = 1 To myThisCount
                If Me.Items(Index).Tag = inVals.Items(Index).Tag Then
                    If Me.Items(Index).Value = inVals.Items(Index).Value Then
                        'same
                    Else
                        Me.RevCode = RevisionCodes.Modified
                        Exit For
                    End If
                Else
                    Me.RevCode = RevisionCodes.Modified
                    Exit For
                End If
            Next
        Else
            Me.RevCode = RevisionCodes.Modified
        End If
        ' When nothing differs the returned code is the prior RevCode, so a caller wanting
        ' UnChanged must set that first, as sXMLRoot.Compare does.
        Compare = Me.RevCode
    End Function
    ''' <summary>
    ''' Me is the older list and inVals the newer; for base (A,1),(B,2) and new (B,3),(C,4) the
    ''' result is A Deleted, C NewItem, B Modified with value 3, in that order.
    ''' </summary>
    Public Function FindTotalChange(ByVal inVals As sXMLTagVals) As sXMLTagVals
        FindTotalChange = New sXMLTagVals(0)
        FindTotalChange.Add(Me.Subtract(inVals, RevisionCodes.Deleted)) 'deleted
        FindTotalChange.Add(inVals.Subtract(Me, RevisionCodes.NewItem)) 'added
        FindTotalChange.Add(Me.FindModified(inVals))    'changed
    End Function
    ''' <summary>
    ''' Returns copies of the entries of Me whose tag appears nowhere in inVals, each stamped with
    ''' inRevCode; values are ignored.
    ''' </summary>
    Public Function Subtract(ByVal inVals As sXMLTagVals, ByVal inRevCode As RevisionCodes) As sXMLTagVals
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        ' Sized for the worst case where no tag matches, then trimmed once filling is done.
        Subtract = New sXMLTagVals(myThisCount)
        Dim myFill As Integer = 0
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).Tag = inVals.Items(Index2).Tag Then
                    Found = True
                    Exit For
                End If
            Next
            If Found = False Then
                myFill += 1
                Subtract.Items(myFill) = Me.Items(Index1)
                Subtract.Items(myFill).RevCode = inRevCode
            End If
        Next
        ' With no unmatched tags this leaves only slot 0, so the result's Count is 0.
        ReDim Preserve Subtract.Items(myFill)
    End Function
    ''' <summary>
    ''' Returns entries whose tag occurs on both sides with different values; only the first
    ''' same-tag entry of inVals is checked, so a duplicate tag further on is never looked at.
    ''' </summary>
    Public Function FindModified(ByVal inVals As sXMLTagVals) As sXMLTagVals
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        FindModified = New sXMLTagVals(myThisCount)
        Dim myFill As Integer = 0
        Dim jFound As Integer = 0
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            jFound = 0
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).Tag = inVals.Items(Index2).Tag Then
                    If Me.Items(Index1).Value = inVals.Items(Index2).Value Then
                        ' Equal values end the search without setting Found, so this entry is
                        ' skipped.
                        Exit For
                    End If
                    Found = True
                    jFound = Index2
                    Exit For
                End If
            Next
            If Found = True Then
                myFill += 1
                ' The newer item from inVals is kept, so the change carries the new value, not the
                ' old one.
                FindModified.Items(myFill) = inVals.Items(jFound)
                FindModified.Items(myFill).RevCode = RevisionCodes.Modified
            End If
        Next
        ReDim Preserve FindModified.Items(myFill)
    End Function
    ''' <summary>
    ''' Writes each pair at the same indent, in list order.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        Dim myCount As Integer = Me.Count()
        For Index As Integer = 1 To myCount
            Me.Items(Index).WriteToXML(inFile, inTabs)
        Next
    End Function
End Structure
''' <summary>
''' One attribute line: a tag plus its whole attribute string, compared as a single piece of text.
''' </summary>
Public Structure sXMLTagAttr
    Public Tag As String
    Public Attrs As String
    Public RevCode As RevisionCodes
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteAttributeLine(Me.Tag, inTabs, Me.Attrs)
    End Function
End Structure
''' <summary>
''' Same 1-based list and diff rules as sXMLTagVals, applied to the Attrs string instead of a value.
''' </summary>
Public Structure sXMLTagAttrs
    Public Items() As sXMLTagAttr
    Public RevCode As RevisionCodes
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
    Public Function Count() As Integer
        If Items Is Nothing Then ReDim Items(0)
        Count = Items.GetUpperBound(0)
    End Function
    Public Sub AddNew(ByVal inTag As String, ByVal inVal As String)
        Dim myItem As sXMLTagAttr
        myItem.Tag = inTag
        myItem.Attrs = inVal
        Me.Add(myItem)
    End Sub
    Public Sub Add(ByVal inItem As sXMLTagAttr)
        If Items Is Nothing Then ReDim Items(0)
        Dim myCount As Integer = Items.GetUpperBound(0) + 1
        ReDim Preserve Items(myCount)
        Items(myCount) = inItem
    End Sub
    Public Sub Add(ByVal inItems As sXMLTagAttrs)
        Dim myAddCount As Integer = inItems.Count()
        Dim myCurrentCount As Integer = Me.Count()
        ReDim Preserve Items(myCurrentCount + myAddCount)
        For Index As Integer = 1 To myAddCount
            Items(myCurrentCount + Index) = inItems.Items(Index)
        Next
    End Sub
    Public Function Compare(ByVal inVals As sXMLTagAttrs) As RevisionCodes
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        If myThisCount = myThatCount Then
            For Index As Integer = 1 To myThisCount
                If Me.Items(Index).Tag = inVals.Items(Index).Tag Then
                    If Me.Items(Index).Attrs = inVals.Items(Index).Attrs Then
                        'same
                    Else
                        Me.RevCode = RevisionCodes.Modified
                        Exit For
                    End If
                Else
                    Me.RevCode = RevisionCodes.Modified
                    Exit For
                End If
            Next
        Else
            Me.RevCode = RevisionCodes.Modified
        End If
        Compare = Me.RevCode
    End Function
    Public Function FindTotalChange(ByVal inVals As sXMLTagAttrs) As sXMLTagAttrs
        FindTotalChange = New sXMLTagAttrs(0)
        FindTotalChange.Add(Me.Subtract(inVals, RevisionCodes.Deleted)) ' deleted
        FindTotalChange.Add(inVals.Subtract(Me, RevisionCodes.NewItem)) ' added
        FindTotalChange.Add(Me.FindModified(inVals)) 'changed
    End Function
    Public Function Subtract(ByVal inVals As sXMLTagAttrs, ByVal inRevCode As RevisionCodes) As sXMLTagAttrs
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        Subtract = New sXMLTagAttrs(myThisCount)
        Dim myFill As Integer = 0
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).Tag = inVals.Items(Index2).Tag Then
                    Found = True
                    Exit For
                End If
            Next
            If Found = False Then
                myFill += 1
                Subtract.Items(myFill) = Me.Items(Index1)
                Subtract.Items(myFill).RevCode = inRevCode
            End If
        Next
        ReDim Preserve Subtract.Items(myFill)
    End Function
    Public Function FindModified(ByVal inVals As sXMLTagAttrs) As sXMLTagAttrs
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        FindModified = New sXMLTagAttrs(myThisCount)
        Dim myFill As Integer = 0
        Dim jFound As Integer = 0
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            jFound = 0
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).Tag = inVals.Items(Index2).Tag Then
                    If Me.Items(Index1).Attrs = inVals.Items(Index2).Attrs Then
                        Exit For
                    End If
                    Found = True
                    jFound = Index2
                    Exit For
                End If
            Next
            If Found = True Then
                myFill += 1
                FindModified.Items(myFill) = inVals.Items(jFound)
                FindModified.Items(myFill).RevCode = RevisionCodes.Modified
            End If
        Next
        ReDim Preserve FindModified.Items(myFill)
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        Dim myCount As Integer = Me.Count()
        For Index As Integer = 1 To myCount
            Me.Items(Index).WriteToXML(inFile, inTabs)
        Next
    End Function
End Structure
''' <summary>
''' One node of the tree: its own pairs, attribute lines and child nodes, plus an ID that stays
''' stable across saves.
''' </summary>
Public Structure sXMLNode
    Public NodeID As Integer
    Public XMLTag As String
    Public Vals As sXMLTagVals
    Public Attrs As sXMLTagAttrs
    Public Nodes As sXMLNodes
    Public RevCode As RevisionCodes
    ''' <summary>
    ''' Highest ID handed to a child so far; new children get the next numbers above it.
    ''' </summary>
    Public SubNodeCeiling As Integer
    ''' <summary>
    ''' Consumes lines from inXML until this node's end line; the caller must have just read this
    ''' node's start line, and the cursor is left right after the end line.
    ''' </summary>
    Public Sub New(ByVal inXML As cXMLFile, ByVal inTag As String)
        Me.XMLTag = inTag
        Do While inXML.EOF = False
            inXML.ReadNextLine()
            Select Case inXML.GetLineType()
                Case XMLLineTypes.NodeEnd
                    Exit Do
                Case XMLLineTypes.NodeStart
                    ' The child's constructor reads through the child's own end line, so this loop
                    ' resumes with the next sibling line.
                    Me.Nodes.AddNew(inXML, inXML.TagText)
                Case XMLLineTypes.ValPair
                    Select Case inXML.TagText
                        ' These two tags are kept as fields rather than in Vals, so they never
                        ' take part in value diffs.
                        Case "SubNodeCeiling"
                            Me.SubNodeCeiling = inXML.ValInteger
                        Case "NodeID"
                            Me.NodeID = inXML.ValInteger
                        Case Else
                            Me.Vals.AddNew(inXML.TagText, inXML.ValString)
                    End Select
                Case XMLLineTypes.Attributes
                    Me.Attrs.AddNew(inXML.TagText, inXML.ValString)
            End Select
        Loop
    End Sub
    ''' <summary>
    ''' Numbers only children still at 0 and then recurses; with ceiling 3 and child IDs 1,0,0 the
    ''' children become 1,4,5 and the ceiling 5, while each child numbers its own children from its
    ''' own ceiling.
    ''' </summary>
    Public Function AssignNodeIDs() As FunctionResponse
        Dim myCount As Integer = Me.Nodes.Count()
        For Index As Integer = 1 To myCount
            If Me.Nodes.Items(Index).NodeID = 0 Then
                Me.SubNodeCeiling += 1
                Me.Nodes.Items(Index).NodeID = Me.SubNodeCeiling
            End If
            ' Calling through the array element updates the stored structure itself rather than a
            ' copy, which is what makes the IDs persist.
            Me.Nodes.Items(Index).AssignNodeIDs()
        Next
    End Function
    ''' <summary>
    ''' Checks values, then attributes, then children, returning at the first Modified.
    ''' </summary>
    Public Function Compare(ByVal inNode As sXMLNode) As RevisionCodes
        Me.RevCode = RevisionCodes.UnChanged
        Me.RevCode = Me.Vals.Compare(inNode.Vals)
        If Me.RevCode = RevisionCodes.Modified Then
            Compare = Me.RevCode
            Exit Function
        End If
        Me.RevCode = Me.Attrs.Compare(inNode.Attrs)
        If Me.RevCode = RevisionCodes.Modified Then
            Compare = Me.RevCode
            Exit Function
        End If
        Me.RevCode = Me.Nodes.Compare(inNode.Nodes)
        If Me.RevCode = RevisionCodes.Modified Then
            Compare = Me.RevCode
            Exit Function
        End If
        ' When nothing differs this is the code from sXMLNodes.Compare, which is None.
        Compare = RevCode
    End Function
    ''' <summary>
    ''' Builds a node holding only the differences, keeping this node's ID and tag; SubNodeCeiling
    ''' is left at 0.
    ''' </summary>
    Public Function FindTotalChange(ByVal inNode As sXMLNode) As sXMLNode
        FindTotalChange = New sXMLNode
        FindTotalChange.NodeID = NodeID
        FindTotalChange.XMLTag = Me.XMLTag
        FindTotalChange.Vals = Me.Vals.FindTotalChange(inNode.Vals)
        FindTotalChange.Attrs = Me.Attrs.FindTotalChange(inNode.Attrs)
        FindTotalChange.Nodes = Me.Nodes.FindTotalChange(inNode.Nodes)
        ' Only when all three diff lists are empty is the node UnChanged; any deleted, new or
        ' modified entry makes it Modified.
        If FindTotalChange.Vals.Count() + _
            FindTotalChange.Attrs.Count() + _
            FindTotalChange.Nodes.Count() = 0 Then
            FindTotalChange.RevCode = RevisionCodes.UnChanged
        Else
            FindTotalChange.RevCode = RevisionCodes.Modified
        End If
    End Function
    ''' <summary>
    ''' The line order here matches what the constructor reads back; SubNodeCeiling is written only
    ''' when above 0, so diff nodes built by FindTotalChange omit it.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(Me.XMLTag, inTabs)
        If Me.SubNodeCeiling > 0 Then inFile.WriteValueLine("SubNodeCeiling", Me.SubNodeCeiling, inTabs + 1)
        inFile.WriteValueLine("NodeID", Me.NodeID, inTabs + 1)
        Me.Vals.WriteToXML(inFile, inTabs + 1)
        Me.Attrs.WriteToXML(inFile, inTabs + 1)
        Me.Nodes.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(Me.XMLTag, inTabs)
    End Function
End Structure
''' <summary>
''' List of child nodes; same 1-based layout as the other lists.
''' </summary>
Public Structure sXMLNodes
    Public RevCode As RevisionCodes
    Public Items() As sXMLNode
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' Unlike the value and attribute lists, a never-filled list reports 0 without allocating.
    ''' </summary>
    Public Function Count() As Integer
        If Items Is Nothing Then
            Count = 0
        Else
            Count = Items.GetUpperBound(0)
        End If
    End Function
    Public Sub AddNew(ByVal inXML As cXMLFile, ByVal inTag As String)
        Dim myItem As New sXMLNode(inXML, inTag)
        Me.Add(myItem)
    End Sub
    Public Sub Add(ByVal inItem As sXMLNode)
        If Items Is Nothing Then ReDim Items(0)
        Dim myCount As Integer = Items.GetUpperBound(0) + 1
        ReDim Preserve Items(myCount)
        Items(myCount) = inItem
    End Sub
    Public Sub Add(ByVal inItems As sXMLNodes)
        Dim myAddCount As Integer = inItems.Count()
        Dim myCurrentCount As Integer = Me.Count()
        ReDim Preserve Items(myCurrentCount + myAddCount)
        For Index As Integer = 1 To myAddCount
            Items(myCurrentCount + Index) = inItems.Items(Index)
        Next
    End Sub
    ''' <summary>
    ''' Only children found on both sides with changes are reported; a child present on one side
    ''' only does not appear in this result.
    ''' </summary>
    Public Function FindTotalChange(ByVal inVals As sXMLNodes) As sXMLNodes
        FindTotalChange = New sXMLNodes(0)
        FindTotalChange.Add(Me.FindModified(inVals)) 'changed
    End Function
    ''' <summary>
    ''' Keeps a child of Me unless some same-tag child of inVals has an empty total change, so a
    ''' child whose same-tag partners all differ is counted as missing.
    ''' </summary>
    Public Function Subtract(ByVal inVals As sXMLNodes, ByVal inRevCode As RevisionCodes) As sXMLNodes
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        Subtract = New sXMLNodes(myThisCount)
        Dim myFill As Integer = 0
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).XMLTag = inVals.Items(Index2).XMLTag Then
                    If Me.Items(Index1).FindTotalChange(inVals.Items(Index2)).RevCode = RevisionCodes.UnChanged Then
                        Found = True
                        Exit For
                    End If
                End If
            Next
            If Found = False Then
                myFill += 1
                Subtract.Items(myFill) = Me.Items(Index1)
                Subtract.Items(myFill).RevCode = inRevCode
            End If
        Next
        ReDim Preserve Subtract.Items(myFill)
    End Function
    ''' <summary>
    ''' Positional and recursive: differing counts, or any child pair at the same index reporting
    ''' Modified, give Modified; otherwise None.
    ''' </summary>
    Public Function Compare(ByVal inVals As sXMLNodes) As RevisionCodes
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        Me.RevCode = RevisionCodes.None
        If myThisCount = myThatCount Then
            For Index As Integer = 1 To myThisCount
                If Me.Items(Index).Compare(inVals.Items(Index)) = RevisionCodes.Modified Then
                    Me.RevCode = RevisionCodes.Modified
                    Exit For
                End If
            Next
        Else
            Me.RevCode = RevisionCodes.Modified
        End If
        Compare = Me.RevCode
    End Function
    ''' <summary>
    ''' Pairs children by tag only, so several siblings sharing a tag are each compared with the
    ''' first same-tag child of inVals.
    ''' </summary>
    Public Function FindModified(ByVal inVals As sXMLNodes) As sXMLNodes
        Dim myThisCount As Integer = Me.Count()
        Dim myThatCount As Integer = inVals.Count()
        Dim myFill As Integer = 0
        FindModified = New sXMLNodes(myThisCount)
        For Index1 As Integer = 1 To myThisCount
            Dim Found As Boolean = False
            Dim myNode As sXMLNode
            For Index2 As Integer = 1 To myThatCount
                If Me.Items(Index1).XMLTag = inVals.Items(Index2).XMLTag Then
                    myNode = Me.Items(Index1).FindTotalChange(inVals.Items(Index2))
                    ' An unchanged match ends the search without reporting, even if later siblings
                    ' share the tag.
                    If myNode.RevCode = RevisionCodes.UnChanged Then
                        Exit For
                    End If
                    Found = True
                    Exit For
                End If
            Next
            If Found = True Then
                myFill += 1
                ' Stores the diff node from FindTotalChange, so nested children carry only their
                ' own changes.
                FindModified.Items(myFill) = myNode
                FindModified.Items(myFill).RevCode = RevisionCodes.Modified
            End If
        Next
        ReDim Preserve FindModified.Items(myFill)
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        Dim myCount As Integer = Me.Count()
        For Index As Integer = 1 To myCount
            Me.Items(Index).WriteToXML(inFile, inTabs)
        Next
    End Function
End Structure
''' <summary>
''' Top of the tree, read from and written to a whole file; unlike sXMLNode it has no NodeID field.
''' </summary>
Public Structure sXMLRoot
    Public IDName As String
    Public XMLTag As String
    Public Vals As sXMLTagVals
    Public Attrs As sXMLTagAttrs
    Public Nodes As sXMLNodes
    Public RevCode As RevisionCodes
    Public SubNodeCeiling As Integer
    ''' <summary>
    ''' Scans the whole file and reads the contents of every block whose start line carries
    ''' inStartTag, appending them all into this root; the file is closed afterwards.
    ''' </summary>
    Public Sub New(ByVal inFileName As String, ByVal inStartTag As String)
        Dim myXML As New cXMLFile(inFileName, OpenMode.Input)
        Me.XMLTag = inStartTag
        Do While myXML.EOF = False
            myXML.ReadNextLine()
            If myXML.TagText = inStartTag Then
                Do While myXML.EOF = False
                    myXML.ReadNextLine()
                    Select Case myXML.GetLineType()
                        Case XMLLineTypes.NodeEnd
                            Exit Do
                        Case XMLLineTypes.NodeStart
                            Me.Nodes.AddNew(myXML, myXML.TagText)
                        Case XMLLineTypes.ValPair
                            ' Only SubNodeCeiling is special at this level, so a NodeID pair here
                            ' is stored among Vals.
                            If myXML.TagText = "SubNodeCeiling" Then
                                Me.SubNodeCeiling = myXML.ValInteger
                            Else
                                Me.Vals.AddNew(myXML.TagText, myXML.ValString)
                            End If
                        Case XMLLineTypes.Attributes
                            Me.Attrs.AddNew(myXML.TagText, myXML.ValString)
                    End Select
                Loop
            End If
        Loop
        myXML.CloseFile()
    End Sub

    ''' <summary>
    ''' Same numbering as sXMLNode.AssignNodeIDs, starting from the root's own ceiling.
    ''' </summary>
    Public Function AssignNodeIDs() As FunctionResponse
        Dim myCount As Integer = Me.Nodes.Count()
        For Index As Integer = 1 To myCount
            If Me.Nodes.Items(Index).NodeID = 0 Then
                Me.SubNodeCeiling += 1
                Me.Nodes.Items(Index).NodeID = Me.SubNodeCeiling
            End If
            Me.Nodes.Items(Index).AssignNodeIDs()
        Next
    End Function
    ''' <summary>
    ''' Sets Me.RevCode to Modified when values or attributes differ, then weighs the child nodes.
    ''' </summary>
    Public Function Compare(ByVal inNode As sXMLRoot) As RevisionCodes
        Dim myThisCount As Integer = Nodes.Count()
        Dim myThatCount As Integer = inNode.Nodes.Count()
        Me.RevCode = RevisionCodes.UnChanged
        ' These resets are needed because the list Compare methods leave RevCode as it was when
        ' the lists match; without them an equal list could report a stale code.
        Me.Vals.RevCode = RevisionCodes.UnChanged
        Me.Attrs.RevCode = RevisionCodes.UnChanged
        ' Or evaluates both sides, so both comparisons run and both lists' RevCode are updated
        ' even when values already differ.
        If Me.Vals.Compare(inNode.Vals) = RevisionCodes.Modified Or _
            Me.Attrs.Compare(inNode.Attrs) = RevisionCodes.Modified Then Me.RevCode = RevisionCodes.Modified
        ' Differing child counts return Modified directly without running the child comparison;
        ' equal counts run sXMLNodes.Compare, whose result is read back from Me.Nodes.RevCode.
        If myThisCount = myThatCount Then
            Me.Nodes.Compare(inNode.Nodes)
            For Index As Integer = 1 To myThisCount
                If Me.Nodes.RevCode = RevisionCodes.Modified Then
                    Me.RevCode = RevisionCodes.Modified
                    Exit For
                End If
            Next
            Compare = Me.RevCode
        Else
            Compare = RevisionCodes.Modified
        End If
    End Function
    ''' <summary>
    ''' Same as sXMLNode.FindTotalChange, copying IDName instead of an ID; SubNodeCeiling stays 0 in
    ''' the diff.
    ''' </summary>
    Public Function FindTotalChange(ByVal inNode As sXMLRoot) As sXMLRoot
        FindTotalChange = New sXMLRoot
        FindTotalChange.IDName = Me.IDName
        FindTotalChange.XMLTag = Me.XMLTag
        FindTotalChange.Vals = Me.Vals.FindTotalChange(inNode.Vals)
        FindTotalChange.Attrs = Me.Attrs.FindTotalChange(inNode.Attrs)
        FindTotalChange.Nodes = Me.Nodes.FindTotalChange(inNode.Nodes)
        If FindTotalChange.Vals.Count() + FindTotalChange.Attrs.Count() + _
                FindTotalChange.Nodes.Count() = 0 Then
            FindTotalChange.RevCode = RevisionCodes.UnChanged
        Else
            FindTotalChange.RevCode = RevisionCodes.Modified
        End If
    End Function
    ''' <summary>
    ''' Writes the tree as a complete file, root at indent 0 and contents one level deeper, then
    ''' closes it.
    ''' </summary>
    Public Function WriteToXMLFile(ByVal inFileName As String) As FunctionResponse
        Dim myOutXML As New cXMLFile(inFileName, OpenMode.Output)
        Dim myTabs As Integer = 0
        myOutXML.WriteNodeStart(Me.XMLTag, myTabs)
        ' Written unconditionally at the root, so a diff root written here carries SubNodeCeiling
        ' 0.
        myOutXML.WriteValueLine("SubNodeCeiling", Me.SubNodeCeiling, myTabs + 1)
        Me.Vals.WriteToXML(myOutXML, myTabs + 1)
        Me.Attrs.WriteToXML(myOutXML, myTabs + 1)
        Me.Nodes.WriteToXML(myOutXML, myTabs + 1)
        myOutXML.WriteNodeEnd(Me.XMLTag, myTabs)
        myOutXML.CloseFile()
    End Function
End Structure
''' <summary>
''' In-memory form of the change file: the latest model text and the change texts in Changes(1..N).
''' </summary>
Public Structure sXMLChange
    Public BaseModel As String
    Public ChangeCount As Integer
    Public Changes() As String
    ''' <summary>
    ''' The change file is a random-access file holding the base model text, then a count N, then N
    ''' change texts at 1..N. All of them are read and written in sequence with variable-length
    ''' strings, one a record of RecLen bytes, the most a string's 2-byte length can reach, so a
    ''' text of up to RecLen - 2 bytes fits.
    ''' </summary>
    Public Function UppdateChangeFile(ByVal inChangeFile As String, ByVal inNewFile As String) As FunctionResponse
        Const RecLen As Integer = 32767
        ' One file number is used for both the read and, if it fails, the close in the Catch.
        Dim fastA As Integer = FreeFile()
        Dim iFound As Integer = 0
        Dim FastAUsed As Boolean = False
        Dim aChange As String, newModel As String
        ' If the change file is missing or empty, no diff is made and the entry recorded for this
        ' run is a single space. A change file that holds data but cannot be read is an error.
        Try
            FileOpen(fastA, inChangeFile, OpenMode.Random, , , RecLen)
            FileGet(fastA, BaseModel, -1, False)
            ' The stored count sizes the array, so the texts that follow land at
            ' Changes(1..iFound).
            FileGet(fastA, iFound) : ReDim Changes(iFound)
            For i As Integer = 1 To iFound : FileGet(fastA, Changes(i), -1, False) : Next
            FileClose(fastA)
            FastAUsed = True
        Catch ex As Exception
            ' Only fastA is closed; other files this program has open stay open.
            FileClose(fastA)
            ' A bare Throw rethrows the original exception; otherwise execution continues with
            ' iFound at 0, so this run's entry becomes Changes(1).
            If IO.File.Exists(inChangeFile) AndAlso New IO.FileInfo(inChangeFile).Length > 0 Then Throw
        End Try
        ' The diff is built from the old BaseModel before it is replaced, so each entry describes
        ' the step from the previous model to the new one.
        If FastAUsed Then
            Dim TempXML1 As String = cApp.TempPath + "\TempXML1.tmp"
            ' write the base model to a temp file "TempXML1.tmp"
            Dim nFTemp1 As Integer = FreeFile()
            FileOpen(nFTemp1, TempXML1, OpenMode.Output)
            ' The stored model text has to go into a file because sXMLRoot reads only from a file
            ' name.
            Print(nFTemp1, BaseModel)
            FileClose(nFTemp1)
            Dim TempXML2 As String = inNewFile
            ' Both trees are read with the same fixed start tag; only the contents of that block
            ' take part in the diff.
            Dim baseXML As New sXMLRoot(TempXML1, "ETABSDetailingModel")
            Dim newXML As New sXMLRoot(TempXML2, "ETABSDetailingModel")
            ' The base is Me and the new model the argument, so Deleted means gone from the new
            ' file and NewItem means only in it.
            Dim difXML As sXMLRoot = baseXML.FindTotalChange(newXML)
            Dim TempXML3 As String = cApp.TempPath + "\TempXML2.tmp"
            ' The diff is written to a second temp file and then read back through cXMLFile, and
            ' what its ToString returns becomes this run's change text.
            difXML.WriteToXMLFile(TempXML3)
            Dim changeFile As New cXMLFile(TempXML3, OpenMode.Input)
            aChange = changeFile.ToString()
            changeFile.CloseFile()
        Else
            aChange = " "
        End If
        ' For a file that held 2 changes, iFound becomes 3 and the new text goes to Changes(3),
        ' with the older ones kept in place.
        iFound += 1 : ReDim Preserve Changes(iFound)
        Changes(iFound) = aChange
        Dim newFile As New cXMLFile(inNewFile, OpenMode.Input)
        newModel = newFile.ToString()
        newFile.CloseFile()
        ' An empty new model leaves the previous BaseModel in place, so the next run still diffs
        ' against the last model that had text.
        If newModel <> "" Then BaseModel = newModel
        ' write everything back to the change file
        Dim aFree As Integer = FreeFile()
        ' Records are written in the same order they are read above: model, count, then each
        ' change, so the next run can load them back.
        FileOpen(aFree, inChangeFile, OpenMode.Random, , , RecLen)
        Try
            FilePut(aFree, BaseModel, -1, False)
            FilePut(aFree, iFound)
            For ind As Integer = 1 To iFound
                FilePut(aFree, Changes(ind), -1, False)
            Next
        Finally
            FileClose(aFree)
        End Try
    End Function
End Structure
'---------------------------------------------------------------
'tools to get recent changed changes
'---------------------------------------------------------------
Public Class cXSection
    Inherits cXSShape
    ''' <summary>
    ''' cXSection keeps a shape list alongside its inherited single-shape data.
    ''' </summary>
    Private myShapes As cXSShapes
    Public Sub New()
        MyBase.New()

    End Sub
End Class
''' <summary>
''' Subclasses of cXSection that add nothing yet beyond calling the base constructor.
''' </summary>
Public Class cXSectionRC
    Inherits cXSection
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class cXSectionPSC
    Inherits cXSection
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class cXSectionHRS
    Inherits cXSection
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class cXSectionCFS
    Inherits cXSection
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class cXSectionComposite
    Inherits cXSection
    Public Sub New()
        MyBase.New()
    End Sub
End Class
''' <summary>
''' Collection of sections built on cBaseCollection.
''' </summary>
Public Class cXSections
    Inherits cBaseCollection
    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' Cross-section point built on cGraphicEntity, holding its own property set.
''' </summary>
Public Class cXSPoint
    Inherits cGraphicEntity
    Private myProps As sXSPointProperties
    Public Sub New()
        MyBase.New()

    End Sub

End Class
Public Class cXSPointRebar
    Inherits cXSPoint
    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Overload taking a designation, diameter and area; like the default constructor it runs the
    ''' parameterless base constructor first.
    ''' </summary>
    Public Sub New(ByVal inDesig As String, ByVal inDia As Double, ByVal inArea As Double)
    End Sub

End Class
Public Class cXSPointPSCable
    Inherits cXSPoint
    Public Sub New()
        MyBase.New()

    End Sub

End Class
''' <summary>
''' Collection of cross-section points with a property set of its own.
''' </summary>
Public Class cXSPoints
    Inherits cBaseCollection
    Private myProps As sXSProperties
    Public Sub New()
        MyBase.New()

    End Sub

End Class
''' <summary>
''' Two-dimensional shape that carries cross-section properties.
''' </summary>
Public Class cXSShape
    Inherits cGRShape2D
    Private myProps As sXSProperties
    Public Sub New()
        MyBase.New()

    End Sub

End Class

''' <summary>
''' Shape defined by named numeric parameters, looked up by ID through the default property.
''' </summary>
Public Class cXSShapeParametric
    Inherits cXSShape
    Protected myParams() As sXSParameter
    Protected myUpturn As Boolean
    Public Sub New()
        MyBase.New()
        Dim intParameter As Integer = 0
        ' Slot 0 is a placeholder so parameters occupy 1..upper bound, matching the lookup loops
        ' below.
        ReDim myParams(intParameter)
    End Sub
    Public Sub AddParameter(ByVal inID As String, ByVal inCap As String, _
                                ByVal inDefVal As Double, ByVal inDesc As String)
        ' Each call adds one slot at the end; an ID already present is not checked, so the same ID
        ' can be added twice.
        Dim myCount As Integer = myParams.GetUpperBound(0) + 1
        ReDim Preserve myParams(myCount)
        With myParams(myCount)
            .Caption = inCap
            .IDName = inID
            .Desc = inDesc
            .Value = inDefVal
        End With
    End Sub
    ''' <summary>
    ''' Default property, so Me("B") inside the class reads the parameter with ID B.
    ''' </summary>
    Default Property Parameter(ByVal inID As String) As Double
        Get
            Dim myReturn As Double
            ' Returns the first match by ID, compared case-insensitively; an unknown ID returns 0.
            For Index As Integer = 1 To myParams.GetUpperBound(0)
                If myParams(Index).IDName = inID Then
                    myReturn = myParams(Index).Value
                    Exit For
                End If
            Next
            Parameter = myReturn
        End Get
        Set(ByVal Value As Double)
            ' Without an Exit For every parameter with that ID is set; an unknown ID changes
            ' nothing.
            For Index As Integer = 1 To myParams.GetUpperBound(0)
                If myParams(Index).IDName = inID Then
                    myParams(Index).Value = Value
                End If
            Next

        End Set
    End Property
    ''' <summary>
    ''' Builds a depth dimension on the left and a width dimension above, both offset by inGap from
    ''' the shape.
    ''' </summary>
    Public Overridable Function GetDimLines(ByVal inGap As Double) As sDimLines2D
        GetDimLines = New sDimLines2D(2)
        ' B is the width and H the depth; a shape without these IDs gets 0 for the missing one.
        Dim myWidth As Double = Me("B")
        Dim myDepth As Double = Me("H")
        Dim myH As String = cApp.WorkUnits.ConvertUnitAndFormatNumber( _
            myDepth, DataTypes.XSSize)
        Dim myW As String = cApp.WorkUnits.ConvertUnitAndFormatNumber( _
            myWidth, DataTypes.XSSize)
        ' With B = 300, H = 500 and inGap = 50, the depth line runs from (-50,0) to (-50,500),
        ' labelled with H in work units.
        GetDimLines.DimLines(1) = New sDimLine2D(myH, New sPoint2D(-inGap, 0), _
            New sPoint2D(-inGap, myDepth), New sPoint2D(0, 0))
        ' With the same numbers, the width line runs from (0,550) to (300,550), labelled with B.
        GetDimLines.DimLines(2) = New sDimLine2D(myW, New sPoint2D(0, myDepth + inGap), _
            New sPoint2D(myWidth, myDepth + inGap), New sPoint2D(0, 0))
    End Function
End Class
