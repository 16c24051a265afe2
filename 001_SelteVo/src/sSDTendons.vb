Option Compare Text
''' <summary>
''' Nongraphic tendon profile of the same type of Posttension type structure
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendons

    ''' <summary>
    ''' array of tendons structure data
    ''' </summary>
    ''' <remarks></remarks>
    Public Items() As sSDTendon
    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="inCount"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inCount As Integer)
        ' Creates slots 0..inCount; slot 0 is unused and tendons live at 1..inCount.
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' get the number of tendons
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            ' The upper bound is the 1-based item count; ReDim Items(0) gives 0.
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    ''' <summary>
    ''' return the single tendon shape as strucure at the index number 
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As sSDTendon
        Get
            Dim OutItem As sSDTendon
            ' An out-of-range index returns a default sSDTendon, and the setter ignores it.
            If Index > 0 And Index <= Me.Count Then
                OutItem = Items(Index)
            End If
            Return OutItem
        End Get
        Set(ByVal value As sSDTendon)
            If Index > 0 And Index <= Me.Count Then
                Items(Index) = value
            End If
        End Set
    End Property

    '***Added 4/15/2019****************************************************
    '' help for consolidate multiple tendons into one schedule
    '' tendons that have the same number strands and force, and shape
    ''*********************************************************************
    ''' <summary>
    ''' Group Tendons in the Me collection
    ''' </summary>
    ''' <param name="inCheckForceOnly">
    ''' If true then end shapes are not compared only the jack force
    ''' is used to check that tendons are the same
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GroupSimilarTendons(ByVal inCheckForceOnly As Boolean) As sSDTendons
        Dim NumTdns As Integer = Count()
        Dim MasterVal As New sSDTendons(NumTdns)
        Dim Processed(NumTdns) As Boolean
        Dim TName As String = CStr(cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix))
        Dim NumGroups As Integer = 0

        For i As Integer = 1 To NumTdns
            ' Renumbers every IDName in Me.Items. GetCallGroups converts SimilarList entries back
            ' into Items indices, so these names must stay the sequence numbers written here.
            Items(i).IDName = cApp.FormatSeqNumber("", i, NumTdns)
        Next
        'save the master shape as the first shape
        For i As Integer = 1 To NumTdns
            ' Greedy grouping: the first unprocessed tendon becomes a master, and later tendons
            ' are compared only with that master, not with each other. For example, with forces
            ' 100, 100.5 and 200 and the force-only check, the groups are {1,2} and {3}.
            If Not Processed(i) Then
                NumGroups += 1
                ' The copy is taken before IsMaster and SimilarList are set on Items(i), so
                ' MasterVal's copy is updated separately below.
                MasterVal.Item(NumGroups) = Items(i)
                Processed(i) = True
                MasterVal.Items(NumGroups).IsMaster = True
                Items(i).IsMaster = True
                ' A master's MasterID is its own 1-based index.
                Items(i).MasterID = i.ToString

                ' The caption is the member ID prefix followed by the 1-based group number, in
                ' order of first appearance.
                Items(i).Caption = TName & (NumGroups).ToString
                Items(i).SimilarList = Items(i).IDName
                MasterVal.Items(NumGroups).SimilarList = Items(i).IDName
                'check for other shapes with the same force, strand, and
                'if true end shapes as the master shape
                For j As Integer = 1 To NumTdns
                    If Not Processed(j) Then
                        Dim DidMatch As Boolean = False
                        If inCheckForceOnly Then
                            ' The force-only check uses an absolute tolerance of 1.0.
                            If cApp.IsEqual(Items(i).JackingForce, Items(j).JackingForce, 1.0) Then
                                DidMatch = True
                            End If
                        Else
                            'check to see if it matches use the CompareTo within the structure 
                            If cApp.CompareObjectsMatch(Items(i), Items(j), False) Then
                                DidMatch = (True)
                            End If
                        End If
                        If DidMatch Then
                            'update the similar list for the mastervalue
                            MasterVal.Items(NumGroups).SimilarList = MasterVal.Items(NumGroups).SimilarList & "," & Items(j).IDName
                            'update the similar list and the master ID for Items(i))
                            Items(i).SimilarList = Items(i).SimilarList & "," & Items(j).IDName
                            Items(j).MasterID = Items(i).MasterID
                            Items(j).Caption = Items(i).Caption
                            Processed(j) = True
                        End If
                    End If
                Next
            End If
        Next
        'resize the array MasterVal
        ReDim Preserve MasterVal.Items(NumGroups)

        ' add the similar list to the start
        For i As Integer = 1 To NumGroups
            Dim SimilarTxt As String = MasterVal.Items(i).SimilarList
            If SimilarTxt <> "" Then
                Dim ssa() As String = SimilarTxt.Split(",".ToCharArray)
                For j As Integer = 0 To ssa.GetUpperBound(0)
                    If Not ssa(j) = "" Then Dim ck As Integer = CInt(ssa(j))
                Next
            End If
        Next

        Return MasterVal
    End Function

    ''' <summary>
    ''' use a similar tendons collection that was created from GroupSimilarTendons
    ''' to get calls in the drawing for tendons.
    ''' Think of each call as a plan view in the drawing:
    ''' group all tendons with the same jacking force into a call at one location.
    ''' </summary>
    Public Function GetCallGroups() As sSDTendonCallGroups
        'get groups of similar tendons:
        Dim SimilarTendons As sSDTendons = GroupSimilarTendons(True)

        'start a new group
        Dim groupCount As Integer = 0
        Dim allGroups As New sSDTendonCallGroups()

        'by rounded tan angle.
        Dim tendonCount As Integer = SimilarTendons.Count()
        For tdnIndex As Integer = 1 To tendonCount

            'load up a pair of arrays by the tan angle value.
            Dim indString As String = SimilarTendons.Items(tdnIndex).SimilarList
            Dim sSplit() As String = indString.Split(",".ToCharArray)
            Dim index As Integer = sSplit.GetUpperBound(0)
            ' The arrays are sized so that slots 1..index+1 hold one entry per similar tendon.
            Dim tanVal(index + 1) As Double 'by one-tenth
            Dim tdnVal(index + 1) As Integer
            Dim tdnNumber As Integer

            'initialize the array:
            For i As Integer = 0 To index
                'convert item to an int:
                tdnNumber = sSplit(i)

                'set the values
                Dim tdnPtCount As Integer = Items(tdnNumber).CLPlan.Points.Count
                Dim tdnLine As New sLine2D(Items(tdnNumber).CLPlan.Points(1), Items(tdnNumber).CLPlan.Points(tdnPtCount))
                ' This is |dx| / chord length, the absolute cosine of the chord's angle to X, in
                ' the range 0..1.
                tanVal(i + 1) = System.Math.Abs(tdnLine.GetDx() / tdnLine.Length())
                tdnVal(i + 1) = tdnNumber
            Next

            'now get the lists by the value.  assume min difference of 0.1.
            Dim ca(11) As String
            Dim ind As Integer
            For i As Integer = 1 To index + 1
                ' Buckets run from 1 to 11, and CInt rounds half to even. Horizontal (1.0) goes to
                ' 11, vertical (0) to 1, 45° (0.707) to 8, and 0.25 to 3.
                ind = CInt(tanVal(i) * 10.0) + 1
                'get the original index:
                ca(ind) = ca(ind) & "," & tdnVal(i)
            Next

            ind = 1
            ' Each non-empty direction bucket becomes its own call group, so one force group can
            ' produce several call groups.
            Do
                If Not ca(ind) = "" Then
                    'add a new group every time

                    Dim grp As New sSDTendonCallGroup()
                    Dim val As String = ca(ind)
                    Dim sGrp() As String = val.Split(",".ToCharArray)
                    Dim tendIndex As Integer = sGrp.GetUpperBound(0)
                    ' Sized 0..tendIndex to match the 1-based Count convention.
                    grp.Tendons.Items = New sSDTendon(tendIndex) {}
                    For tdn As Integer = 1 To tendIndex
                        tdnNumber = sGrp(tdn)
                        grp.Tendons.Items(tdn) = Items(tdnNumber)
                    Next

                    groupCount += 1
                    ' allGroups starts with Items Nothing and grows by one per group, with slot 0
                    ' left empty.
                    ReDim Preserve allGroups.Items(groupCount)
                    allGroups.Items(groupCount) = grp
                End If
                ind += 1
            Loop While ind <= 11
        Next

        'we are done:
        Return allGroups

    End Function

    ''' <summary>
    ''' save the set of tendon structures
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <param name="inTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean


        'start it
        With inFile
            .WriteNodeStart(inTag, inTabs)
            Dim NumTdns As Integer = Count()
            For i As Integer = 1 To NumTdns
                ' Each tendon is written under the child tag "RCBeam", so a reader must look for
                ' that tag.
                Items(i).WriteToXML(inFile, inTabs + 1, "RCBeam")
            Next
            .WriteNodeEnd(inTag, inTabs)
        End With

    End Function
    ''' <summary>
    ''' read in the  tendon set of structure values
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inEndTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim Cnt As Integer = 0
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "RCBeam"
                    Cnt += 1
                    ReDim Preserve Items(Cnt)
                    Items(Cnt).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' generate the 3d views for tendon using the Curve3D point from the tendon structures
    ''' </summary>
    ''' <returns>array of sGMPlines</returns>
    ''' <remarks></remarks>
    Public Function GetPlines3D() As sGMPlines
        Dim Plines As New sGMPlines(Count())
        Dim NumTdns As Integer = Count()
        For i As Integer = 1 To NumTdns
            ' Factor is set on the stored curve itself, so Items keep 1.25 after this call.
            Items(i).Curve3D.Factor = 1.25
            Plines(i) = Items(i).Curve3D.Duplicate()
        Next

        Plines.AssignDispTag("Tendon")
        Return Plines
    End Function
    ''' <summary>
    ''' create the start and end jack and anchor shape for certain tendons
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetJackAnchor3D() As sGMAreas
        Dim JAOut As New sGMAreas(0)
        Dim NumTdns As Integer = Count()
        For i As Integer = 1 To NumTdns
            ' Tendons with fewer than three Curve3D points add nothing.
            JAOut.AddAreas(Items(i).JanckAnchor3D())
        Next

        Return JAOut
    End Function

End Structure
