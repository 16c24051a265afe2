Option Compare Text

''' <summary>
''' Supports of a beam along its length. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDBeamSupports
    Public Items() As sSDBeamSupport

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
    Default Public Property Item(ByVal Index As Integer) As sSDBeamSupport
        Get
            Dim R As sSDBeamSupport
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDBeamSupport)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDBeamSupport)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub
End Structure
