Option Compare Text

''' <summary>
''' The detail region of one design strip segment of a mat: the strip area, its part of the
''' mat, its Ast profiles and the top and bottom detail quads with their bars.
''' Move and Rotate put the region (outline, centre line, slab part) into the strip's local frame
''' (centre line from the origin along +X) before its quads are made; CLOrginal keeps the
''' centre line in plan.
''' </summary>
Public Structure sDetailRegionMat
    Public IDName As String
    Public Caption As String
    Public DetObj As cDetObjectSlab
    Public CLOrginal As sLine2D
    Public CLine As sLine2D
    Public OLine As sPolygon2D
    Public SlabPart As sSDSlabPortion
    Public TopProf As sSDAstProfile
    Public BotProf As sSDAstProfile
    Public TopQuads As sDetailTrapezoids
    Public BotQuads As sDetailTrapezoids
    Public TopPgs As sPolygons2D
    Public BotPgs As sPolygons2D
    Public Cols As sSDRCColumns
    Public SupDistModel() As Double
    Public StripID As Integer
    Public SegmentID As Integer
    Public StripModelID As Integer
    Public LayerID As RebarStripLayerTypes
    Public RegionType As SlabRegionTypes
    Public XMLTag As String

    Public Sub New(ByVal inID As String, ByVal inType As SlabRegionTypes, ByVal inLayerID As RebarStripLayerTypes)
        IDName = inID
        RegionType = inType
        LayerID = inLayerID
        Cols = New sSDRCColumns(0)
        TopQuads = New sDetailTrapezoids(0)
        BotQuads = New sDetailTrapezoids(0)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        OLine.Move(inDx, inDy)
        CLine.Move(inDx, inDy)
        SlabPart.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double)
        OLine.Rotate(inAngle)
        CLine.Rotate(inAngle)
        SlabPart.Rotate(inAngle)
    End Sub

    ''' <summary>
    ''' Makes the top and bottom quads (see MakeRegionQuads).
    ''' </summary>
    Public Sub GenerateDetQuads(ByVal inMinW As Double, ByVal inMinH As Double, ByVal inCovT As Double, ByVal inCovB As Double, ByVal inPlanes() As sObjectsAtZPlane)
        TopQuads = MakeRegionQuads(TopPgs, TopProf, SurfaceLocations.Top, inMinW, inCovT, inCovB, OLine, SlabPart, IDName, LayerID, StripID, SegmentID, DetObj, RegionType)
        BotQuads = MakeRegionQuads(BotPgs, BotProf, SurfaceLocations.Bottom, inMinW, inCovT, inCovB, OLine, SlabPart, IDName, LayerID, StripID, SegmentID, DetObj, RegionType)
    End Sub

    ''' <summary>
    ''' Lays the bars of every quad for its peaks.
    ''' </summary>
    Public Function GenerateRebars() As FunctionResponse
        Return GenerateQuadRebars(TopQuads, BotQuads)
    End Function

    ''' <summary>
    ''' The provided area at every station of the top and bottom profiles: the bars of the quads'
    ''' extents that pass the station.
    ''' </summary>
    Public Sub UpdateProvidedProfile()
        UpdateProvidedFromQuads(TopProf, TopQuads)
        UpdateProvidedFromQuads(BotProf, BotQuads)
    End Sub

    ''' <summary>
    ''' Takes the bar extents of the matching quads of the previous detailing.
    ''' </summary>
    Public Function SynchoriseWithPrevious(ByVal inPrev As sDetailRegionMat) As FunctionResponse
        Return SynchoriseQuads(TopQuads, BotQuads, inPrev.TopQuads, inPrev.BotQuads)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        If XMLTag = "" Then XMLTag = "DetailRegionMat"
        Return WriteDetailRegion(inFile, inTabs, XMLTag, IDName, Caption, StripID, SegmentID, StripModelID, LayerID, RegionType, CLOrginal, OLine, _
                                 TopProf, BotProf, TopQuads, BotQuads)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Return ReadDetailRegion(inFile, inEndTag, IDName, Caption, StripID, SegmentID, StripModelID, LayerID, RegionType, CLOrginal, CLine, OLine, _
                                TopProf, BotProf, TopQuads, BotQuads)
    End Function
End Structure
