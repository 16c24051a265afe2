Option Compare Text

''' <summary>
''' Bar centre lines of a region or quad. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sRebarShapeClines
    Public Items() As sRebarShapeCline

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
    Default Public Property Item(ByVal Index As Integer) As sRebarShapeCline
        Get
            Dim R As sRebarShapeCline
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sRebarShapeCline)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sRebarShapeCline)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sRebarShapeClines)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function Duplicate() As sRebarShapeClines
        Dim R As New sRebarShapeClines(Count)
        For I As Integer = 1 To Count()
            R.Items(I) = Items(I).Duplicate
        Next
        Return R
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        For I As Integer = 1 To Count()
            Items(I).CLine.Move(inDx, inDy)
        Next
    End Sub

    Public Sub Rotate(ByVal inAngle As Double)
        For I As Integer = 1 To Count()
            Items(I).CLine.Rotate(inAngle)
        Next
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String)
        For I As Integer = 1 To Count()
            Items(I).CLine.DispTag = inTag
        Next
    End Sub

    Public Function GetLines() As sLines2D
        Dim R As New sLines2D(Count)
        For I As Integer = 1 To Count()
            R.Lines(I) = Items(I).CLine
        Next
        Return R
    End Function

    ''' <summary>
    ''' Adds each bar as a 3D polyline at its slab level to inPls (from slot inID + 1 on; inID is
    ''' left at the last slot written), tagged with its location and strip.
    ''' </summary>
    Public Sub AddToRebar3DPlines(ByRef inPls As sRebarPlines3D, ByRef inID As Integer, ByVal inLoc As Rebar3DLocation, _
                                  ByVal inMemb As Rebar3DMemberType, ByVal inStripID As Integer, ByVal inStripModelID As String)
        For I As Integer = 1 To Count()
            inID += 1
            If inPls.Items Is Nothing Then ReDim inPls.Items(0)
            If inID > inPls.Items.GetUpperBound(0) Then ReDim Preserve inPls.Items(inID + 100)
            With inPls.Items(inID)
                .PLine = New sGMPline(Items(I).CLine)
                .MembType = inMemb
                .DetMembID = inStripID.ToString
                ReDim .ModelMembID(1)
                .ModelMembID(1) = inStripModelID
                .ModelMembIDCount = 1
                .Dia = Items(I).Dia
            End With
        Next
    End Sub
End Structure
