' Collections for wall detail quads and rebar extension calls follow the same 1-based convention,
' where Count is the upper bound and slot 0 is spare. The quad collection gathers each quad's
' rebar calls, either for an elevation bar level or for quads near a plan elevation. It merges
' them into one sEDRebarExtCall through its Add, which combines the extents and the dot calls
' separately.
#Region "Created Objects"
Public Structure sEDWallDetQuads
    Dim Items() As sEDWallDetQuad

    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Items(inCount)
    End Sub ' New()

    Public Function Count() As Integer

        If Me.Items IsNot Nothing Then
            Return Me.Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Default Public Property Item(ByVal Index As Integer) As sEDWallDetQuad
        Get
            If Index >= 0 AndAlso Index <= Me.Count Then Return Me.Items(Index)
            Return Nothing
        End Get
        Set(value As sEDWallDetQuad)
            If Index >= 0 AndAlso Index <= Me.Count Then Me.Items(Index) = value
        End Set
    End Property


    ''' <summary>
    ''' Grows by one slot and stores the quad at the new Count, creating the array when it is
    ''' Nothing.
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDWallDetQuad)
        Dim cCount, i As Integer

        cCount = Me.Count
        ReDim Preserve Me.Items(cCount + 1)
        Me.Items(cCount + 1) = inObj

    End Sub


    Public Sub Add(ByVal inObjs As sEDWallDetQuads)
        Dim i, cCount, c1Count As Integer

        cCount = inObjs.Count
        c1Count = Me.Count
        ReDim Preserve Me.Items(c1Count + cCount)
        For i = 1 To cCount
            Me.Items(c1Count + i) = inObjs(i)
        Next

    End Sub ' Add(ByVal inObjs As sEDWallDetQuads)

    ''' <summary>
    ''' Starts from a default sEDRebarExtCall and merges in each quad's calls for inYBar, in index
    ''' order.
    ''' </summary>
    Function GenerateRebarCallsInElevation(ByVal inYBar As Double) As sEDRebarExtCall

        Dim rValue As sEDRebarExtCall
        Dim cCount As Integer
        Dim rObj As sEDRebarExtCall
        Dim i As Integer

        cCount = Me.Count
        For i = 1 To cCount
            rObj = Me.Items(i).GenerateRebarCallsInElevation(inYBar)
            rValue.Add(rObj)
        Next

        Return rValue


    End Function

    Function GenerateRebarCallsInPlan(ByVal inZOffset As Double) As sEDRebarExtCall

        Dim rValue As sEDRebarExtCall
        Dim cCount As Integer
        Dim bounds As sBounds2D
        Dim rObj As sEDRebarExtCall
        Dim i As Integer

        cCount = Me.Count
        For i = 1 To cCount
            bounds = New sBounds2D(0)
            Me.Items(i).Quad.UpdateBounds(bounds)
            ' A quad counts only when its lowest Y is strictly within 12 of inZOffset: with
            ' inZOffset 120, MinY 110 is taken and MinY 132 is not.
            If Math.Abs(bounds.MinY - inZOffset) < 12 Then
                rObj = Me.Items(i).GenerateRebarCallsInPlan()
                rValue.Add(rObj)
            End If

        Next
        Return rValue


    End Function


End Structure

Public Structure sEDRebarExtCall
    ''' <summary>
    ''' Extensions & laps info
    ''' </summary>
    ''' <remarks></remarks>
    Dim Exts As sRebarExtents   ' for extensions & laps, later to be moved into Excall
    ''' <summary>
    ''' output model independent text & dot calls
    ''' </summary>
    ''' <remarks></remarks>
    Dim Calls As sLineDotCalls


    ''' <summary>
    ''' Merges by handing each part to its own Add, with extents to extents and calls to calls.
    ''' </summary>
    Public Sub Add(ByVal inVal As sEDRebarExtCall)
        Me.Exts.Add(inVal.Exts)
        Me.Calls.Add(inVal.Calls)
    End Sub
End Structure 'sEDRebarExtCall

''' <summary>
''' Keeps call sets as separate items, unlike sEDRebarExtCall.Add, which merges them into one.
''' </summary>
Public Structure sEDRebarExtCalls
    Dim Items() As sEDRebarExtCall

    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Items(inCount)
    End Sub ' New()

    Public Function Count() As Integer

        If Me.Items IsNot Nothing Then
            Return Me.Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Public Sub Add(ByVal inObj As sEDRebarExtCall)
        Dim cCount, i As Integer

        cCount = Me.Count
        ReDim Preserve Me.Items(cCount + 1)
        Me.Items(cCount + 1) = inObj

    End Sub


    Public Sub Add(ByVal inObjs As sEDRebarExtCalls)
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
    ''' Out-of-range reads return a default item, and out-of-range writes are ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDRebarExtCall
        Get
            If Index >= 0 AndAlso Index <= Me.Count Then Return Me.Items(Index)
            Return Nothing
        End Get
        Set(value As sEDRebarExtCall)
            If Index >= 0 AndAlso Index <= Me.Count Then Me.Items(Index) = value
        End Set
    End Property

End Structure ' sEDRebarExtCalls

#End Region
