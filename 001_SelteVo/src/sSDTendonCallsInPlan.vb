''' <summary>
''' structure to hold Call in the Plan 
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendonCallsInPlan

    ''' <summary>
    ''' Array of call data that is catergorized by property type
    ''' </summary>
    ''' <remarks></remarks>
    Public Items() As sSDTendonCallInPlan
    ''' <summary>
    ''' Constructor, INcount is the initial count.
    ''' 0 is acceptable.
    ''' </summary>
    ''' <param name="inCount"></param>
    Public Sub New(ByVal inCount As Integer)
        ' Slots run 0..inCount with 0 unused. A parameterless New leaves Items Nothing and Count
        ' 0.
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' Function to get the Tendon count
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    ''' <summary>
    ''' Get the call for a group using an index
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As sSDTendonCallInPlan
        Get
            Dim OutItem As sSDTendonCallInPlan
            ' An out-of-range index returns a default value, and the setter ignores it.
            If Index > 0 And Index <= Me.Count Then
                OutItem = Items(Index)
            End If
            Return OutItem
        End Get
        Set(ByVal value As sSDTendonCallInPlan)
            If Index > 0 And Index <= Me.Count Then
                Items(Index) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Add a new group call data into the structure collection
    ''' </summary>
    ''' <param name="inPg">call in plan from that group</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal inPg As sSDTendonCallInPlan) As Integer
        ' Grows the array by one on every call and returns the new 1-based index.
        Dim newIndex As Integer = Count() + 1
        ReDim Preserve Items(newIndex)
        Items(newIndex) = inPg
        Return newIndex
    End Function
End Structure
