Option Compare Text

''' <summary>
''' A slab system to detail (a floor, a mat or a footing): its outlines, openings, waffles,
''' supports, beams, design strips, tendons and grids, with its grouping (master, similar list).
''' </summary>
Public Structure sSDSlabObject
    Public IDName As String
    Public Caption As String
    Public StoryID As Integer
    ''' <summary>
    ''' IsMaster, MasterID and SimilarList are filled by sSDSlabObjects.GroupSimilarObjects. A
    ''' master lists its own IDName and then the IDNames of the objects like it, comma-separated,
    ''' and each object's MasterID is its master's IDName.
    ''' </summary>
    Public IsMaster As Boolean
    Public MasterID As String
    Public SimilarList As String
    Public Slabs As sSDSlabOutlines
    Public Openings As sSDOpeningOutlines
    Public Waffles As sSDWaffleOutlines
    Public Columns As sSDRCColumns
    Public Walls As sSDRCWalls
    Public ContBeams As sSDRCContBeams
    Public RebarStrips As sSDRebarStrips
    Public Tendons As sSDTendons
    Public GridSystems As sGridSystems2D
    ''' <summary>
    ''' Cached by ComputeBounds, which ReadFromXML calls at its end. It is not written to the file
    ''' and does not follow later edits to Slabs until ComputeBounds runs again.
    ''' </summary>
    Public Bounds As sBounds2D

    ''' <summary>
    ''' Plan bounds of the slab outlines (also kept in Bounds).
    ''' </summary>
    Public Function ComputeBounds() As sBounds2D
        ' Each outline widens B through UpdateBounds. With no outlines, the result is the bounds
        ' as constructed.
        Dim B As New sBounds2D(0)
        For I As Integer = 1 To Slabs.Count
            Slabs.Items(I).UpdateBounds(B)
        Next
        Bounds = B
        Return B
    End Function

    ''' <summary>
    ''' The part of the slab system inside inPG (a strip's outline): the outlines, openings and
    ''' waffles clipped by it. inLine is the strip's centre line.
    ''' </summary>
    Public Function ExtractPortion(ByVal inPG As sPolygon2D, ByVal inLine As sLine2D) As sSDSlabPortion
        Dim R As New sSDSlabPortion
        ' The lists start with only slot 0, so Add fills them from 1.
        R.Slabs = New sSDSlabOutlines(0)
        R.Openings = New sSDOpeningOutlines(0)
        R.Waffles = New sSDWaffleOutlines(0)
        ' CLine keeps the strip's centre line with the portion, next to the clipped geometry.
        R.CLine = inLine
        For I As Integer = 1 To Slabs.Count
            ' Only slabs, openings and waffles are clipped; columns, walls, beams, strips, tendons
            ' and grids do not go into the portion.
            R.Slabs.Add(Slabs.Items(I).ClipByPolygon(inPG))
        Next
        For I As Integer = 1 To Openings.Count
            ' An opening cut into several pieces gives one entry per piece, each with that piece
            ' as its mid-plane and the opening's other fields. A clip with no pieces adds nothing.
            Dim P As sPolygons2D = inPG.ClipPolygon(Openings.Items(I).MidPlane)
            For K As Integer = 1 To P.Count
                Dim O As sSDOpeningOutline = Openings.Items(I)
                O.MidPlane = P.Polygons(K)
                R.Openings.Add(O)
            Next
        Next
        For I As Integer = 1 To Waffles.Count
            ' Waffles are split the same way as openings.
            Dim P As sPolygons2D = inPG.ClipPolygon(Waffles.Items(I).MidPlane)
            For K As Integer = 1 To P.Count
                Dim W As sSDWaffleOutline = Waffles.Items(I)
                W.MidPlane = P.Polygons(K)
                R.Waffles.Add(W)
            Next
        Next
        Return R
    End Function

    ''' <summary>
    ''' The slab (and, when asked, waffle, beam and wall/column) concrete cut by a section along
    ''' inLine, with stations measured along the line.
    ''' </summary>
    Public Function GetSlabSectionThicknessProfile(ByVal inLine As sLine2D, ByVal inSlabs As Boolean, ByVal inWaffles As Boolean, _
                                                   ByVal inBeams As Boolean, ByVal inWalls As Boolean) As sSDSlabThicknessProfile
        ' Polygons from the selected slabs, waffles and walls are gathered in one list, without
        ' merging, in that order.
        Dim R As New sSDSlabThicknessProfile
        R.Polygons = New sPolygons2D(0)
        If inSlabs Then
            For I As Integer = 1 To Slabs.Count
                R.Polygons.Add(Slabs.Items(I).GetPolygonsInSection(inLine, Slabs))
            Next
        End If
        If inWaffles Then
            For I As Integer = 1 To Waffles.Count
                R.Polygons.Add(Waffles.Items(I).GetPolygonsInSection(inLine, True))
            Next
        End If
        If inWalls Then
            For I As Integer = 1 To Walls.Count
                R.Polygons.Add(Walls.Items(I).GetPolygonsInSection(inLine))
            Next
        End If
        Return R
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Each list's ReadFromXML replaces that list with what follows its tag, and a list whose
        ' tag is missing keeps its previous contents. Option Compare Text makes the tag matches
        ' ignore case.
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "StoryID" : StoryID = inFile.ValInteger
                Case "IsMaster" : IsMaster = inFile.ValBool
                Case "MasterID" : MasterID = inFile.ValString
                Case "SimilarList" : SimilarList = inFile.ValString
                ' Reads up to the list's own end tag, so tags inside the nested list, even ones
                ' named like this object's, never reach this Select.
                Case "SDSlabOutlines" : Slabs.ReadFromXML(inFile, inFile.TagTextEnd)
                ' Openings use the tag SDSlabOpenings, the same one WriteToXML writes.
                Case "SDSlabOpenings" : Openings.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDWaffleOutlines" : Waffles.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCColumns" : Columns.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCWalls" : Walls.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRCContBeams" : ContBeams.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDRebarStrips" : RebarStrips.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDTendons" : Tendons.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "GridSystems2D" : GridSystems.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag : Exit Do
            End Select
        Loop
        ' Run after the loop so that Bounds matches the outlines just read.
        ComputeBounds()
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        ' The tags mirror ReadFromXML, so the object reads back; ReadFromXML itself does not
        ' depend on their order.
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("StoryID", StoryID.ToString, inTabs + 1)
        ' Writes True or False, which ReadFromXML reads back with ValBool.
        inFile.WriteValueLine("IsMaster", IsMaster.ToString, inTabs + 1)
        inFile.WriteValueLine("MasterID", MasterID, inTabs + 1)
        inFile.WriteValueLine("SimilarList", SimilarList, inTabs + 1)
        Slabs.WriteToXML(inFile, inTabs + 1, "SDSlabOutlines")
        Openings.WriteToXML(inFile, inTabs + 1, "SDSlabOpenings")
        Waffles.WriteToXML(inFile, inTabs + 1, "SDWaffleOutlines")
        Columns.WriteToXML(inFile, inTabs + 1, "SDRCColumns")
        Walls.WriteToXML(inFile, inTabs + 1, "SDRCWalls")
        ContBeams.WriteToXML(inFile, inTabs + 1, "SDRCContBeams")
        RebarStrips.WriteToXML(inFile, inTabs + 1, "SDRebarStrips")
        Tendons.WriteToXML(inFile, inTabs + 1, "SDTendons")
        GridSystems.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
