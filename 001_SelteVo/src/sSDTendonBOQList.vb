Option Compare Text

''' <summary>
''' Tendon quantities. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDTendonBOQList
    Public Items() As sSDTendonBOQItem

    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub

    Public Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' An index outside 1 to Count reads a default item, and a write there is ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sSDTendonBOQItem
        Get
            Dim R As sSDTendonBOQItem
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDTendonBOQItem)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDTendonBOQItem)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    ''' <summary>
    ''' Total length per tendon type (SectID), one item per type in order of first appearance.
    ''' </summary>
    Public Function GetSectionLengthSummary() As sSDTendonBOQList
        Dim R As New sSDTendonBOQList(0)
        For I As Integer = 1 To Count()
            Dim K As Integer = 0
            For J As Integer = 1 To R.Count
                If R.Items(J).SectID = Items(I).SectID Then K = J : Exit For
            Next
            If K = 0 Then
                R.Add(New sSDTendonBOQItem(Items(I).SectID, Items(I).SectID, Items(I).Length, DetTendonEndTypes.None, DetTendonEndTypes.None))
            Else
                R.Items(K).Length += Items(I).Length
            End If
        Next
        Return R
    End Function

    ''' <summary>
    ''' Number of tendon ends of type inType.
    ''' </summary>
    Public Function GetAnchorCount(ByVal inType As DetTendonEndTypes) As Integer
        Dim N As Integer = 0
        For I As Integer = 1 To Count()
            If Items(I).StartType = inType Then N += 1
            If Items(I).EndType = inType Then N += 1
        Next
        Return N
    End Function
End Structure
