Option Compare Text

''' <summary>
''' A group of connected wall panels on one story, detailed together; similar groups share a
''' master (SimilarList holds the IDs of the group and its copies).
''' </summary>
Public Structure sEDWallGroup
    Public IDName As String
    Public Caption As String
    Public StoryID As Integer
    Public IsMaster As Boolean
    Public MasterID As String
    Public SimilarList As String
    Public Panels As sEDWallPanels
    Public Columns As sSDRCColumns

    ''' <summary>
    ''' The IDs in SimilarList other than this group's own; slot 0 is left empty unless inZeroBased.
    ''' </summary>
    Public Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean) As String()
        Dim L As New List(Of String)
        If Not inZeroBased Then L.Add("")
        If SimilarList <> "" Then
            For Each S As String In SimilarList.Split(","c)
                If S <> "" And S <> IDName Then L.Add(S)
            Next
        End If
        Return L.ToArray
    End Function

    ''' <summary>
    ''' The plan outlines of all the group's panels.
    ''' </summary>
    Public Function GeneratePlanPolygons() As sPolygons2D
        Dim R As New sPolygons2D(0)
        For I As Integer = 1 To Panels.Count
            R.Add(Panels.Items(I).GeneratePlanPolygons())
        Next
        Return R
    End Function

    Public Function GeneratePlanView() As sView2D
        Dim V As New sView2D(Caption)
        Dim P As sPolygons2D = GeneratePlanPolygons()
        ' Each panel's outline (built at its local origin) is turned and moved onto its CLine.
        For I As Integer = 1 To Panels.Count
            P.Polygons(I).Rotate(-Panels.Items(I).CLine.AngleDeg)
            P.Polygons(I).Move(Panels.Items(I).CLine.Pt1.X, Panels.Items(I).CLine.Pt1.Y)
        Next
        P.AssignDispTag(RCDetViewItems.WallXS.ToString)
        V.Areas.Add(P)
        V.UpdateEntitiesList()
        V.ComputeBounds()
        Return V
    End Function

    ''' <summary>
    ''' Keeps the columns of inCols whose centre is within inTol of a panel's centre line.
    ''' </summary>
    Public Sub FindAndAddColumns(ByVal inCols As sSDRCColumns, ByVal inTol As Double)
        Columns = New sSDRCColumns(0)
        For C As Integer = 1 To inCols.Count
            For P As Integer = 1 To Panels.Count
                If inCols.Items(C).Center.DistanceFromLine(Panels.Items(P).CLine) <= inTol Then
                    Columns.Add(inCols.Items(C))
                    Exit For
                End If
            Next
        Next
    End Sub
End Structure
