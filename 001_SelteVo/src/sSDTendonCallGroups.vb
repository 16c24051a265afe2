''' <summary>
''' collection of group class object
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendonCallGroups

    ''' <summary>
    ''' array to store all of the TendonCallGroup data objects 
    ''' </summary>
    ''' <remarks></remarks>
    Public Items() As sSDTendonCallGroup

    ''' <summary>
    ''' Constructor. INcount is the initial size.  0 is acceptable.
    ''' </summary>
    ''' <param name="inCount"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal inCount As Integer)
        ' Slots run 0..inCount with 0 unused; Count returns the upper bound.
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' gets the number of calls in this structure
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
    ''' Gets one call in the structure
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As sSDTendonCallGroup
        Get
            Dim OutItem As sSDTendonCallGroup
            ' An out-of-range index returns a default group, and the setter ignores it.
            If Index > 0 And Index <= Me.Count Then
                OutItem = Items(Index)
            End If
            Return OutItem
        End Get
        Set(ByVal value As sSDTendonCallGroup)
            If Index > 0 And Index <= Me.Count Then
                Items(Index) = value
            End If
        End Set
    End Property

End Structure
