Option Compare Text
''' <summary>
''' Scale lists are kept 1-based. Slot 0 of Items is never filled, and ScalesID picks the active
''' list (1 Engineering, 2 Metric, 3 US Architectural).
''' </summary>
Public Structure sDODrawingScalesList
    Public IDName As String
    Public Items() As sDODrawingScales
    Public ScalesID As Integer

    ''' <summary>
    ''' Each list is added in descending factor order. GetIndex and GetIndexForNextHigherFactor walk
    ''' the lists top-down and depend on that order.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)
        AddNew("In", "Engineering")

        ' Index 1 holds because AddNew appends at Count() + 1, and Count() is 0 while Items is
        ' Nothing.
        With Items(1)
            .AddNew("1''=40'-0''", 480)
            .AddNew("1''=32'-0''", 384)
            .AddNew("1''=24'-0''", 288)
            .AddNew("1''=16'-0''", 192)
            .AddNew("1''=12'-0''", 144)
            .AddNew("1''=8'-0''", 96)
            .AddNew("1''=6'-0''", 72)
            .AddNew("1''=4'-0''", 48)
            .AddNew("1''=3'-0''", 36)
            .AddNew("1''=2'-0''", 24)
            .AddNew("1''=1'-6''", 18)
            .AddNew("1''=1'-0''", 12)
            .AddNew("1''=0'-6''", 6)
            .AddNew("1''=0'-3''", 3)
            .AddNew("1''=0'-2''", 2)
            .AddNew("1''=0'-1''", 1)
        End With

        AddNew("SI", "Metric")

        With Items(2)
            .AddNew("1:500", 500)
            .AddNew("1:400", 400)
            .AddNew("1:300", 300)
            .AddNew("1:200", 200)
            .AddNew("1:150", 150)
            .AddNew("1:100", 100)
            .AddNew("1:75", 75)
            .AddNew("1:50", 50)
            .AddNew("1:40", 40)
            .AddNew("1:25", 25)
            .AddNew("1:20", 20)
            .AddNew("1:15", 15)
            .AddNew("1:10", 10)
            .AddNew("1:5", 5)
            .AddNew("1:2", 2)
            .AddNew("1:1", 1)
        End With

        AddNew("In", "US Architectural")

        With Items(3)
            .AddNew("1/32''=1'-0''", 384)
            .AddNew("1/16''=1'-0''", 192)
            .AddNew("1/8''=1'-0''", 96)
            .AddNew("1/4''=1'-0''", 48)
            .AddNew("1/2''=1'-0''", 24)
            .AddNew("1''= 1'-0''", 12)
            .AddNew("2''=1'-0''", 6)
            .AddNew("6''=1'-0''", 2)
            .AddNew("1'=1'-0''", 1)
        End With
        ScalesID = 1
    End Sub

    ''' <summary>
    ''' The upper bound equals the number of lists because slot 0 stays empty.
    ''' </summary>
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Searches every list for the caption, then returns the nearest caption in the active list.
    ''' E.g. "1:50" (factor 50) with Engineering active: the tolerance is 5, so 48 matches, giving
    ''' "1''=4'-0''". An unknown caption leaves the factor at 0, which maps to the smallest scale.
    ''' </summary>
    Public Function FindMatchingScaleCaption(ByVal inCap As String) As String
        Dim mFact As Double = 0
        For mM As Integer = 1 To Count()
            For mS As Integer = 1 To Items(mM).Count
                ' Option Compare Text makes this caption match case-insensitive.
                If Items(mM).Items(mS).Caption = inCap Then
                    mFact = Items(mM).Items(mS).Factor
                    Exit For
                End If
            Next
            ' The Exit For above leaves only the inner loop. This stops the outer one, so the
            ' first list holding the caption wins.
            If mFact > 0 Then Exit For
        Next
        Dim mIndex As Integer = GetIndex(mFact)
        Return Items(ScalesID).Items(mIndex).Caption
    End Function

    ''' <summary>
    ''' Returns 0 when the caption is not in the active list. The loop starts at 1 because element 0
    ''' of the caption array is empty.
    ''' </summary>
    Public Function GetIndex(ByVal inCap As String) As Integer
        Dim mScaleList As String() = CurrentScaleList()
        For mM As Integer = 1 To mScaleList.GetUpperBound(0)
            If inCap = mScaleList(mM) Then Return mM
        Next
    End Function
    ''' <summary>
    ''' Returns the first factor within 10% of the input, else the smallest factor still above it.
    ''' E.g. Engineering, 45: the tolerance is 4.5, so 48 matches. For 60, no factor is within 6;
    ''' the first smaller factor is 48 at index 8, so index 7 (72) is returned.
    ''' </summary>
    Public Function GetIndex(ByVal inScaleFact As Double) As Integer
        Dim mCount As Integer = Items(ScalesID).Count
        'first check to see if the factor is within 10% of any of the scales
        'if it is, use that one. Otherwise, find the smaller one
        'check for extremes first
        If inScaleFact > Items(ScalesID).Items(1).Factor Then Return 1 'higher than the 1 inch =40 feet
        ' Inputs below the last factor return the last index.
        If inScaleFact < Items(ScalesID).Items(mCount).Factor Then Return mCount 'smaller than 1 foot=1 foot
        'it's somewhere in the middle
        Dim mTol As Double = inScaleFact / 10
        For mS As Integer = 1 To mCount
            If Math.Abs(inScaleFact - Items(ScalesID).Items(mS).Factor) <= mTol Then Return mS
        Next
        'if it got to here then there's no match, so just find the 1st one that's smaller than inScaleDen
        For mS As Integer = 1 To mCount
            If Items(ScalesID).Items(mS).Factor < inScaleFact Then Return mS - 1
        Next
    End Function
    ''' <summary>
    ''' Returns the smallest factor not below the input. E.g. Engineering, 50 gives 72, while 48
    ''' gives 48 itself. Inputs below the smallest factor return the second smallest.
    ''' </summary>
    Public Function GetIndexForNextHigherFactor(ByVal inScaleFact As Double) As Integer
        Dim mCount As Integer = Items(ScalesID).Count
        'check for extremes first
        If inScaleFact > Items(ScalesID).Items(1).Factor Then Return 1 'higher than the 1 inch =40 feet
        If inScaleFact < Items(ScalesID).Items(mCount).Factor Then Return mCount - 1 'smaller than 1 foot=1 foot
        'it's somewhere in the middle
        'find the 1st one that's smaller than inScaleFact
        For mS As Integer = 1 To mCount
            If Items(ScalesID).Items(mS).Factor < inScaleFact Then Return mS - 1
        Next
        Return mCount
    End Function

    ''' <summary>
    ''' Tries the active list by position first, then every list. Returns 0 when no caption matches.
    ''' </summary>
    Public Function GetFactor(ByVal inCap As String) As Double
        Dim mScaleList As String() = CurrentScaleList()
        For mM As Integer = 1 To mScaleList.GetUpperBound(0)
            If inCap = mScaleList(mM) Then
                Return Items(ScalesID).Items(mM).Factor
            End If
        Next

        For mM As Integer = 1 To Count()
            For mS As Integer = 1 To Items(mM).Count
                If inCap = Items(mM).Items(mS).Caption Then
                    Return Items(mM).Items(mS).Factor
                End If
            Next
        Next

    End Function
    ''' <summary>
    ''' An index outside 1..Count falls back to the first (largest) factor.
    ''' </summary>
    Public Function GetFactor(ByVal inIndex As Integer) As Double
        Dim mCount As Integer = Items(ScalesID).Count
        If inIndex > 0 And inIndex <= mCount Then
            Return Items(ScalesID).Items(inIndex).Factor
        End If
        Return Items(ScalesID).Items(1).Factor
    End Function
    ''' <summary>
    ''' Looks only in the active list and keeps inOldFact when the caption is not there.
    ''' </summary>
    Public Function GetFactor(ByVal inCap As String, ByVal inOldFact As Double) As Double
        Dim mScaleList As String() = CurrentScaleList()
        Dim mNewFact As Double
        For mM As Integer = 1 To mScaleList.GetUpperBound(0)

            If inCap = mScaleList(mM) Then
                mNewFact = Items(ScalesID).Items(mM).Factor
                Exit For
            End If
        Next
        If mNewFact > 0 Then
            Return (mNewFact)
        Else
            Return inOldFact
        End If
    End Function
    Public Function FindClosestScaleFact(ByVal inFact As Double) As Double
        'this will get called when the units change from one type (engl to metric) to the other
        'if the units are just inches to feet then _
        'there is no need to change the scale to the closest because the number doesn't change
        Dim mScIndex As Integer = GetIndex(inFact)
        Return Items(ScalesID).Items(mScIndex).Factor
    End Function

    Public Function FindClosestHigherScaleFact(ByVal inFact As Double) As Double
        'this is useful for finding the next higer scale factor for a particular factor
        'for example, say the exiting drawing views (pieces) are 1/4" = 1' and you want to export info on that detail to _
        'CAD for layout purposes. You don't want information on top of each other so you set the export scale to 1/2" = 1' _
        'using this function, you could automatically start scales at the next larger size
        Dim mScIndex As Integer = GetIndexForNextHigherFactor(inFact)
        Return Items(ScalesID).Items(mScIndex).Factor
    End Function
    Public Function GetScaleCaption(ByVal inScaleFact As Double,
            Optional inIncludeParenthesis As Boolean = True) As String
        Dim mIndex As Integer = GetIndex(inScaleFact)
        Dim mStr As String = Items(ScalesID).Items(mIndex).Caption
        If inIncludeParenthesis Then
            mStr = "(Scale = " & mStr & ")"
        Else
            mStr = "Scale = " & mStr
        End If
        Return mStr
    End Function
    ''' <summary>
    ''' ReDim Preserve grows the array by one slot. The first call creates slots 0 and 1, leaving 0
    ''' empty.
    ''' </summary>
    Public Sub AddNew(ByVal inUnits As String, ByVal inCap As String)
        Dim mM As Integer = Count() + 1
        ReDim Preserve Items(mM)
        Items(mM) = New sDODrawingScales(inCap, inUnits)
    End Sub

    ''' <summary>
    ''' Without isZeroBased, element 0 is Nothing and names start at 1, matching Items. With it,
    ''' names start at 0. E.g. three lists give 4 or 3 elements.
    ''' </summary>
    Public Function Captions(Optional ByVal isZeroBased As Boolean = False) As String()
        Dim mMax As Integer = Count()
        Dim mAdjust As Integer = 0
        If isZeroBased Then mAdjust = 1
        Dim mRetVal(mMax - mAdjust) As String
        For mN As Integer = 1 To mMax
            mRetVal(mN - mAdjust) = Items(mN).IDName
        Next
        Return mRetVal
    End Function

    ''' <summary>
    ''' Indices outside 1..Count() return a default structure on get and are ignored on set.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sDODrawingScales
        Get
            If Index > 0 And Index <= Count() Then
                Return Items(Index)
            End If
        End Get
        Set(ByVal value As sDODrawingScales)
            If Index > 0 And Index <= Count() Then
                Items(Index) = value
            End If
        End Set
    End Property
    Public Function CurrentScaleList(Optional ByVal isZeroBased As Boolean = False) As String()
        'this is an array string of captions of the scale list that is currently active based on model type (etc.)
        Return Items(ScalesID).Captions(isZeroBased)

    End Function

    ''' <summary>
    ''' Unit codes 1 to 4 choose Engineering. Every other code, including 0, chooses Metric, so the
    ''' Architectural list is never picked here.
    ''' </summary>
    Public Sub InitializeForUnits(ByVal inUnitCode As Integer)
        If inUnitCode - 1 >= 0 And inUnitCode - 1 <= 3 Then
            ScalesID = 1
        Else
            ScalesID = 2
        End If

    End Sub

End Structure
