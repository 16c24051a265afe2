Option Compare Text

''' <summary>
''' The bar extents laid for one Ast peak (or one column's bars): strip, rib, single or stirrup
''' extents behind iRebarExtent. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sRebarExtents
    ''' <summary>
    ''' Slot 0 is never used. Count is the upper bound, so slots 1 to Count hold the extents, and
    ''' any of them may be Nothing.
    ''' </summary>
    Public Items() As iRebarExtent

    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub

    Public Function Count() As Integer
        ' A default instance has no array, so Count is 0 and the first Add creates the array with
        ' slot 1.
        If Items Is Nothing Then Return 0
        Return Items.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As iRebarExtent
        Get
            ' Outside 1 to Count, a read gives Nothing and a write is ignored.
            If Index > 0 And Index <= Count() Then Return Items(Index)
            Return Nothing
        End Get
        Set(ByVal value As iRebarExtent)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inExt As iRebarExtent)
        Dim N As Integer = Count() + 1
        ' Grows by one slot per call, copying the array each time.
        ReDim Preserve Items(N)
        Items(N) = inExt
    End Sub

    Public Sub Add(ByVal inExts As sRebarExtents)
        For I As Integer = 1 To inExts.Count
            Add(inExts.Items(I))
        Next
    End Sub

    Public Function Duplicate() As sRebarExtents
        ' Each copy comes from the item's own Duplicate, and Nothing slots stay Nothing.
        Dim R As New sRebarExtents(Count)
        For I As Integer = 1 To Count()
            If Items(I) IsNot Nothing Then R.Items(I) = Items(I).Duplicate
        Next
        Return R
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        For I As Integer = 1 To Count()
            If Items(I) IsNot Nothing Then Items(I).Move(inDx, inDy, inDz)
        Next
    End Sub

    Public Sub RotateZ(ByVal inRz As Double)
        For I As Integer = 1 To Count()
            If Items(I) IsNot Nothing Then Items(I).RotateZ(inRz)
        Next
    End Sub

    ''' <summary>
    ''' The plan callout of each live extent, in order; -1 keeps each extent's own offsets.
    ''' </summary>
    Public Function GetCalloutsInPlan(Optional ByVal inCallX As Double = -1, Optional ByVal inBarY As Double = -1, Optional ByVal inDy As Double = -1, _
                                      Optional ByVal inLocation As SurfaceLocations = SurfaceLocations.Top, Optional ByVal inLayerID As RebarStripLayerTypes = RebarStripLayerTypes.StripA) As sLineDotCalls
        Dim L As New List(Of sLineDotCall)
        For I As Integer = 1 To Count()
            ' Nothing, dead and hidden extents are skipped, so the result can be shorter than
            ' Count: four extents with one hidden give three callouts.
            If Items(I) IsNot Nothing AndAlso Items(I).Alive AndAlso Not Items(I).HideInExtents Then
                ' With the default -1, each extent keeps its own offsets. A non-negative value is
                ' passed to every extent, and a strip extent stores it.
                L.Add(Items(I).GetCalloutInPlan(inCallX, inBarY, inDy, inLocation, inLayerID))
            End If
        Next
        Dim R As New sLineDotCalls(L.Count)
        For I As Integer = 1 To L.Count
            R.Items(I) = L(I - 1)
        Next
        Return R
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("RebarExtents", inTabs)
        For I As Integer = 1 To Count()
            If Items(I) IsNot Nothing Then Items(I).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd("RebarExtents", inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Each extent's node name gives its kind (RebarExtentStrip, RebarExtentRib,
    ''' RebarExtentSingle, RebarExtentStirrup).
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Clears the list first, so reading replaces the contents rather than appending to them.
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Dim E As iRebarExtent = Nothing
            Select Case inFile.TagText
                Case "RebarExtentStrip" : E = New sRebarExtentStrip
                Case "RebarExtentRib" : E = New sRebarExtentRib
                Case "RebarExtentSingle" : E = New sRebarExtentSingle
                Case "RebarExtentStirrup" : E = New sRebarExtentStirrup
                ' Node names are matched without regard to case, and lines with any other tag are
                ' skipped.
                Case inEndTag : Exit Do
            End Select
            If E IsNot Nothing Then
                ' Each extent reads up to its own end tag before it is added.
                E.ReadFromXML(inFile, inFile.TagTextEnd)
                Add(E)
            End If
        Loop
        Return True
    End Function
End Structure
