' Describes brace members and frames as value-type records, each brace holding a 3D centre line
' and a cross-section read from XML. The plural collection types keep their elements in 1-based
' arrays whose slot 0 is left unused, so Count returns the upper bound and loops run from 1 to
' Count. sEDBracesHRS.ReadFromXML fills its array by handing each brace element to
' sEDBraceHRS.ReadFromXML. GetMembIDsAlongPolyline later turns braces lying along a plan polyline
' into sEDMemberID records, which a frame gathers through AddIds and derives its story range from.
' Option Compare Text makes the XML tag matching case-insensitive.
Option Compare Text
Public Structure sEDBraceHRS
    Implements IComparable
    Public ModelID As Integer
    Public IDName As String
    Public Caption As String
    Public StoryID As Integer
    Public CLine As sLine3D
    Public XSection As sSDBeamXS
    ''' <summary>
    ''' Elevation of the brace base, taken from the first end point rather than the lower of the
    ''' two; IsValid requires Pt1 to be below Pt2.
    ''' </summary>
    Public Function ZOffset() As Double
        ZOffset = CLine.Pt1.Z
    End Function
    ''' <summary>
    ''' Absolute vertical extent, so it stays positive even if the end points are reversed; e.g.
    ''' Pt1.Z = 3.0 and Pt2.Z = 0.5 give 2.5.
    ''' </summary>
    Public Function Height() As Double
        Height = Math.Abs(CLine.Pt2.Z - CLine.Pt1.Z)
    End Function
    ''' <summary>
    ''' A brace counts as valid only when its centre line has length, both ends share X and Y within
    ''' cApp.IsEqual, and Pt2 is strictly above Pt1; every other case falls through and returns the
    ''' default False.
    ''' </summary>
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
    ''' Takes the cross-section outline polygons and shifts them by the plan coordinates of Pt1,
    ''' placing the section at the brace's position in plan.
    ''' </summary>
    Public Function GetPolygonsInPlan() As sPolygons2D
        Dim tempPGs As sPolygons2D
        tempPGs = XSection.GetPolygons(True)
        tempPGs.Move(CLine.Pt1.X, CLine.Pt1.Y)
        Return tempPGs
    End Function
    ''' <summary>
    ''' Consumes lines from the shared reader until the tag equal to inEndTag arrives, so the reader
    ''' is left just past this brace's closing tag for the caller to continue. Tags not listed are
    ''' skipped, and either ModelID or ObjectID fills ModelID.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim iTag As String
        Do Until inFile.EOF()
            inFile.ReadNextLine()
            iTag = inFile.TagText
            Select Case iTag
                Case "ModelID", "ObjectID"
                    ModelID = inFile.ValInteger
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "StoryID"
                    StoryID = inFile.ValInteger
                Case "Pt1"
                    ' The end point is built from the line's comma-separated attribute values
                    ' converted to doubles.
                    CLine.Pt1 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Pt2"
                    CLine.Pt2 = New sPoint3D(inFile.AttributesDouble(","))
                Case "EDFrameXS"
                    ' The cross-section reads its own nested lines, stopping at the end tag of the
                    ' element just opened, so its child tags never reach this Select.
                    XSection.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Returns an ObjectCompareResults value rather than a sort order: PartailMatch when both
    ''' centre lines have equal length and the cross-sections match, otherwise None. If obj cannot
    ''' be converted to a brace the exception is swallowed and None is returned.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim Result As ObjectCompareResults
        Dim tempBrace As sEDBraceHRS
        Result = ObjectCompareResults.None
        Try
            tempBrace = obj
            If cApp.IsEqual(CLine.Length, tempBrace.CLine.Length) = True Then
                If cApp.CompareObjectsMatch(XSection, tempBrace.XSection, False) Then
                    Result = ObjectCompareResults.PartailMatch
                End If
            End If
        Catch ex As Exception
        End Try
        CompareTo = Result
    End Function

End Structure
''' <summary>
''' Collection of braces stored from index 1 upward.
''' </summary>
Public Structure sEDBracesHRS
    Public Items() As sEDBraceHRS
#Region "Access Methods"
    ''' <summary>
    ''' Returns the array's upper bound, which equals the number of stored braces because slot 0 is
    ''' never filled; an unallocated array gives 0.
    ''' </summary>
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    ''' <summary>
    ''' Indexes outside 0..Count give a new default brace on read and are ignored on write, so
    ''' callers never get an out-of-range exception.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDBraceHRS
        Get
            If Index >= 0 AndAlso Index <= Count() Then
                Item = Items(Index)
            Else
                Item = New sEDBraceHRS
            End If
        End Get
        Set(ByVal Value As sEDBraceHRS)
            If Index >= 0 AndAlso Index <= Count() Then
                Items(Index) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Grows the array by one and stores at the new top index. On an empty collection Count is 0,
    ''' so the array becomes Items(1) and the brace lands in slot 1.
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDBraceHRS)
        Dim iCount As Integer
        iCount = Count() + 1
        ReDim Preserve Items(iCount)

        Items(iCount) = inObj
    End Sub
    ''' <summary>
    ''' Appends the other collection's items 1..Count after the existing ones; e.g. 3 existing and 2
    ''' incoming resize to upper bound 5 and fill slots 4 and 5.
    ''' </summary>
    Public Sub Add(ByVal inObjs As sEDBracesHRS)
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
    ''' Starts with room for 10 braces and grows by 10 more each time the next index passes the
    ''' upper bound; on the closing tag the array is cut back to exactly the number read, so Count
    ''' matches it. E.g. the 11th brace resizes the array to upper bound 21.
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
                Case "EDBraceHRS"
                    iCount = iCount + 1
                    If iCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(iCount + 10)
                    End If
                    ' The array element is read in place, so the parsed fields land in the stored
                    ' structure itself.
                    Items(iCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve Items(iCount)
                    Exit Do
            End Select
        Loop
    End Function
    ''' <summary>
    ''' Returns IDs of braces whose two plan-projected end points both lie within PointMerge * 100
    ''' of one segment of the polyline. Every segment is tested against every brace, so a brace
    ''' lying on two segments, such as one at a shared vertex, is listed once per segment. IDNo is
    ''' the brace's index in this collection.
    ''' </summary>
    Public Function GetMembIDsAlongPolyline(ByVal inPL As sPolyLine2D) As sEDMemberID()
        Dim tempVals() As sEDMemberID
        Dim LNs As sLines2D
        Dim i, j, iCount As Integer
        Dim memCount As Integer
        Dim Pt1, Pt2 As sPoint2D
        If inPL.Length() > 0 Then
            iCount = 100
            ReDim tempVals(iCount)
            memCount = 0
            iCount = Count()
            LNs = inPL.GetLines()
            For i = 1 To LNs.Count()
                For j = 1 To iCount
                    Pt1 = Me.Items(j).CLine.Pt1.ToPoint2D()
                    Pt2 = Me.Items(j).CLine.Pt2.ToPoint2D()
                    If LNs(i).IsPointOnLine(Pt1, cApp.Tol.PointMerge * 100) = True And _
                        LNs(i).IsPointOnLine(Pt2, cApp.Tol.PointMerge * 100) Then
                        memCount = memCount + 1
                        If memCount > tempVals.GetUpperBound(0) Then
                            ReDim Preserve tempVals(memCount + 100)
                        End If
                        tempVals(memCount) = New sEDMemberID(j, MemberTypes.Brace, DetMaterialTypes.HRS, Items(j).StoryID)
                    End If
                Next
            Next
        End If
        ' Trims to the number found, keeping slot 0 empty; with no match or a zero-length polyline
        ' the result has upper bound 0, which sEDFrame.AddIds reads as no members.
        ReDim Preserve tempVals(memCount)
        GetMembIDsAlongPolyline = tempVals
    End Function
End Structure
''' <summary>
''' Identifies a member by its index within its collection together with member type, material type
''' and story.
''' </summary>
Public Structure sEDMemberID
    Public IDNo As Integer
    Public MembType As MemberTypes
    Public MatType As DetMaterialTypes
    Public StoryID As Integer
    Public Sub New(ByVal inID As Integer, ByVal inMemb As MemberTypes, ByVal inMat As DetMaterialTypes, ByVal inStoryID As Integer)
        IDNo = inID
        MembType = inMemb
        MatType = inMat
        StoryID = inStoryID
    End Sub
End Structure
''' <summary>
''' A frame pairs a plan polyline with the member IDs found along it; Membs follows the same
''' slot-0-unused layout.
''' </summary>
Public Structure sEDFrame
    Implements IComparable
    Public IDName As String
    Public GridID As String
    Public Caption As String
    Public StoryID As Integer
    Public PLine As sPolyLine2D
    Public Membs() As sEDMemberID
    Public Sub New(ByVal inCount As Integer)
        ReDim Membs(inCount)
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inGridID As String, ByVal inPline As sPolyLine2D)
    End Sub

    ''' <summary>
    ''' Upper bound of Membs, or 0 when it is unallocated.
    ''' </summary>
    Public Function MembCount() As Integer
        If Membs IsNot Nothing Then
            MembCount = Membs.GetUpperBound(0)
        End If
    End Function
    ''' <summary>
    ''' Appends entries 1..upper bound of inIds after the existing members, ignoring inIds(0). E.g.
    ''' Membs up to 3 and inIds up to 2 give Membs up to 5 with the new IDs in slots 4 and 5; an
    ''' input with upper bound 0 adds nothing.
    ''' </summary>
    Public Sub AddIds(ByVal inIds() As sEDMemberID)
        Dim addCount As Integer
        Dim oldCount As Integer
        Dim i As Integer
        addCount = inIds.GetUpperBound(0)
        If Membs Is Nothing Then
            ReDim Membs(addCount)
        Else
            oldCount = Membs.GetUpperBound(0)
            ReDim Preserve Membs(addCount + oldCount)
        End If
        For i = 1 To addCount
            Membs(oldCount + i) = inIds(i)
        Next
    End Sub
    ''' <summary>
    ''' Minimum StoryID over the members; the start value 1000 is returned when there are none.
    ''' </summary>
    Public Function GetMinStoryID() As Integer
        Dim mCount As Integer
        Dim i As Integer
        GetMinStoryID = 1000
        mCount = MembCount()
        For i = 1 To mCount
            GetMinStoryID = Math.Min(Membs(i).StoryID, GetMinStoryID)
        Next
    End Function
    ''' <summary>
    ''' Maximum StoryID over the members; the start value -1000 is returned when there are none.
    ''' </summary>
    Public Function GetMaxStoryID() As Integer
        Dim mCount As Integer
        Dim i As Integer
        GetMaxStoryID = -1000
        mCount = MembCount()
        For i = 1 To mCount
            GetMaxStoryID = Math.Max(Membs(i).StoryID, GetMaxStoryID)
        Next
    End Function
    Public Function Height() As Double

    End Function
    Public Function IsValid() As Boolean

    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure
''' <summary>
''' Collection of frames with the same 1-based layout and access rules as sEDBracesHRS.
''' </summary>
Public Structure sEDFrames
    Public Items() As sEDFrame
#Region "Access Methods"
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sEDFrame
        Get
            If Index >= 0 AndAlso Index <= Count() Then
                Item = Items(Index)
            Else
                Item = New sEDFrame
            End If
        End Get
        Set(ByVal Value As sEDFrame)
            If Index >= 0 AndAlso Index <= Count() Then
                Items(Index) = Value
            End If
        End Set
    End Property
    Public Sub Add(ByVal inObj As sEDFrame)
        Dim iCount As Integer
        iCount = Count() + 1
        ReDim Preserve Items(iCount)

        Items(iCount) = inObj
    End Sub
    Public Sub Add(ByVal inObjs As sEDFrames)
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


End Structure
''' <summary>
''' A caption with a selection flag; the constructor leaves Tag unset.
''' </summary>
Public Structure sTextItem
    Public Caption As String
    Public Selected As Boolean
    Public Tag As String
    Public Sub New(ByVal inCap As String, ByVal inSelected As Boolean)
        Caption = inCap
        Selected = inSelected
    End Sub
End Structure
