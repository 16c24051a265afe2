Option Compare Text

''' <summary>
''' Slab systems (footings) of the model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sSDSlabObjects
    Public Items() As sSDSlabObject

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
    Default Public Property Item(ByVal Index As Integer) As sSDSlabObject
        Get
            Dim R As sSDSlabObject
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sSDSlabObject)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sSDSlabObject)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sSDSlabObjects)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, Optional ByVal inTag As String = "") As Boolean
        If inTag = "" Then inTag = "SDSlabObjects"
        inFile.WriteNodeStart(inTag, inTabs)
        For I As Integer = 1 To Count()
            Items(I).WriteToXML(inFile, inTabs + 1, "SDSlabObject")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the items (tag inItemTag) up to inEndTag; the list is replaced.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String, Optional ByVal inItemTag As String = "SDSlabObject") As Boolean
        ReDim Items(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    Dim It As New sSDSlabObject
                    It.ReadFromXML(inFile, inFile.TagTextEnd)
                    Add(It)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Groups equal objects (same number of outlines, equal thicknesses and plan sizes within
    ''' 10 x PointMerge): the first of each group is the master, and all get the caption inPrefix
    ''' and the group number.
    ''' </summary>
    Public Sub GroupSimilarObjects(ByVal inPrefix As String)
        Dim N As Integer = Count()
        Dim Used(N) As Boolean
        Dim G As Integer = 0
        For I As Integer = 1 To N
            Items(I).IDName = cApp.FormatSeqNumber("", I, N)
        Next
        For I As Integer = 1 To N
            If Not Used(I) Then
                G += 1
                Used(I) = True
                Items(I).IsMaster = True
                Items(I).MasterID = Items(I).IDName
                Items(I).SimilarList = Items(I).IDName
                Items(I).Caption = inPrefix & G.ToString
                For J As Integer = I + 1 To N
                    If Not Used(J) AndAlso IsSimilar(Items(I), Items(J)) Then
                        Used(J) = True
                        Items(J).IsMaster = False
                        Items(J).MasterID = Items(I).IDName
                        Items(J).Caption = Items(I).Caption
                        Items(I).SimilarList &= "," & Items(J).IDName
                    End If
                Next
            End If
        Next
    End Sub

    Private Shared Function IsSimilar(ByVal inA As sSDSlabObject, ByVal inB As sSDSlabObject) As Boolean
        If inA.Slabs.Count <> inB.Slabs.Count Then Return False
        Dim Tol As Double = cApp.Tol.PointMerge * 10
        For K As Integer = 1 To inA.Slabs.Count
            If Not cApp.IsEqual(inA.Slabs.Items(K).Thickness, inB.Slabs.Items(K).Thickness) Then Return False
            Dim B1 As New sBounds2D(0)
            Dim B2 As New sBounds2D(0)
            inA.Slabs.Items(K).UpdateBounds(B1)
            inB.Slabs.Items(K).UpdateBounds(B2)
            If Math.Abs(B1.Width - B2.Width) > Tol Or Math.Abs(B1.Height - B2.Height) > Tol Then Return False
        Next
        Return True
    End Function
End Structure
