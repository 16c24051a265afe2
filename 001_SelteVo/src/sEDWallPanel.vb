' Holds one wall panel made of wall objects and turns their 3D mid-planes into 2D data in the
' panel's own elevation frame. GenerateSize must run first: it sets CLine, ZOffset, Height and
' MaxThickness. Every later method moves each mid-plane by -CLine.Pt1 and -ZOffset, then rotates
' it with a matrix that sends the first object's plane normal to global Z. The results are outline
' polygons, an elevation view with crossing panels, strip meshes, and horizontal and vertical
' detailing quads for pier and spandrel sections. ComputeLocalBounds fills the private thickness
' bounds that FindThicknessAtPoint reads, and UpdateQuadConnectivityForAdjQuads then links
' neighbouring horizontal quads.
Option Compare Text
Imports CSUnitsDLL
Imports ZENLELIXBridgeDLL
Imports CalvoNex
''' <summary>
''' IComparable is implemented to report an ObjectCompareResults value as an Integer, not to give a
''' sort order.
''' </summary>
Public Structure sEDWallPanel
    Implements IComparable
    Public IDName As String                  'User defined ID 
    Public WallObjects As sEDWallObjects             'Wall Objects defined for this wall
    ''' <summary>
    ''' Set by GenerateSize. Pt1 is the origin of every local elevation transform below, and the
    ''' length and angle feed the elevation view and CompareTo.
    ''' </summary>
    Public CLine As sLine2D                  'Location centerline on plan
    ''' <summary>
    ''' Set by GenerateSize to the lowest Z of all wall objects, so subtracting it puts the panel
    ''' base at elevation 0.
    ''' </summary>
    Public ZOffset As Double                    'Location z-offset 
    Public Height As Double                     'Wall Vertical size
    Public StoryID As Integer                'Associated StoryID, to NOT mix panels from different levels
    ''' <summary>
    ''' Used as the fallback in FindThicknessAtPoint and as the thickness given to edges marked
    ''' Continuous.
    ''' </summary>
    Public MaxThickness As Double            'Maximum Thickness Of Wall Objects
    Public TOffset As Double                 'Location of centerline offset from midpane of walls
    Public Edges As sEDWallPanelEdges        'Edge discriptions
    ''' <summary>
    ''' Both DetQuads generators append to this and DetQuadsVer and never clear them, so the quads
    ''' from repeated calls accumulate.
    ''' </summary>
    Public DetQuadsHor As sEDWallDetQuads      'Detail quads for horizontal rebar
    Public DetQuadsVer As sEDWallDetQuads      'Detailing quads for vertical rebar
    Public CrossPanels As sEDWallPanelCrossings 'Cross section information
    Public Tag As String 'Defult tag
    ''' <summary>
    ''' Sets up the panels
    ''' </summary>
    ''' <param name="inIDName">user defined ID name</param>
    ''' <param name="inStoryID">associated story ID to NOT mix panels from different levels</param>
    ''' <remarks></remarks>
    Sub New(inIDName As String, inStoryID As Integer)
        ' Only the ID and story are set here; the geometry fields keep their defaults until
        ' GenerateSize runs.
        IDName = inIDName
        StoryID = inStoryID
    End Sub
    ''' <summary>
    ''' Index 0 is unused. Entries 1..nObj hold each wall object's local elevation bounds, with Near
    ''' holding that object's thickness. Only ComputeLocalBounds fills this array.
    ''' </summary>
    Private myThicknessBounds() As sBounds2D
    Public Function GenerateSize() As FunctionResponse
        ' Takes two passes: the first builds the full 3D bounds, and the second needs those
        ' finished extents to find which mid-plane points lie at the wall ends.
        Dim nObj As Integer = WallObjects.Count()
        Dim bnds3D As New sBounds3D(0.0)
        Dim maxTH As Double = 0
        For i = 1 To nObj
            WallObjects(i).UpdateBounds3D(bnds3D)
        Next
        For i = 1 To nObj
            maxTH = Math.Max(maxTH, WallObjects(i).Thickness)
            Dim np As Integer = WallObjects(i).AreaObj.MidPlane.Points.Count()
            ' When the bounds have no X extent, the wall runs along Y. Its ends are the mid-plane
            ' points at MinY and MaxY. Every other wall, including a skewed one, uses the X
            ' branch. If several points hit the same extreme, the last one visited wins.
            If IsEqual(bnds3D.MinX, bnds3D.MaxX) Then 'On Yside
                For ip = 1 To np
                    With WallObjects(i).AreaObj.MidPlane
                        If IsEqual(.Points(ip).Y, bnds3D.MinY) Then
                            CLine.Pt1.Y = bnds3D.MinY
                            CLine.Pt1.X = .Points(ip).X
                        End If
                        If IsEqual(.Points(ip).Y, bnds3D.MaxY) Then
                            CLine.Pt2.Y = bnds3D.MaxY
                            CLine.Pt2.X = .Points(ip).X
                        End If
                    End With
                Next
            Else 'On Xside
                ' Example: objects spanning X 0..6 with mid-plane points at Y=2 give CLine
                ' (0,2)-(6,2).
                For ip = 1 To np
                    With WallObjects(i).AreaObj.MidPlane
                        If IsEqual(.Points(ip).X, bnds3D.MinX) Then
                            CLine.Pt1.X = bnds3D.MinX
                            CLine.Pt1.Y = .Points(ip).Y
                        End If
                        If IsEqual(.Points(ip).X, bnds3D.MaxX) Then
                            CLine.Pt2.X = bnds3D.MaxX
                            CLine.Pt2.Y = .Points(ip).Y
                        End If
                    End With
                Next
            End If
        Next
        ' ComputeSize runs only after all objects are in the bounds, and before HeightZ is read.
        bnds3D.ComputeSize()
        ZOffset = bnds3D.MinZ
        Height = bnds3D.HeightZ
        MaxThickness = maxTH
    End Function
    Public Function FindThicknessAtPoint(inPt As sPoint2D) As Double
        For i = 1 To myThicknessBounds.GetUpperBound(0)
            If myThicknessBounds(i).CheckPointInside(inPt) Then
                Return myThicknessBounds(i).Near
            End If
        Next
        Return MaxThickness
    End Function

    ''' <summary>
    ''' Transforms every object into the local elevation frame and shifts the result so the bounds
    ''' minimum sits at the origin. It then merges touching objects into outlines and removes
    ''' intermediate points. With no objects it returns an empty collection.
    ''' </summary>
    Public Function GetPolygonsInElevation() As sPolygons2D
        Dim nObj As Integer = WallObjects.Count()
        Dim polys As New sPolygons2D(nObj) 'allocate for booth walls
        If nObj > 0 Then
            Dim WallObj As sEDWallObject = WallObjects(1)   'get the unit vertical vector
            ' A single matrix is taken from the first object and applied to all of them, so every
            ' object is expected to share that plane orientation.
            Dim mat As sMatrix = GetMatrixForVectorToGlobalZ(WallObj.AreaObj.MidPlane.ToPlane().UnitNormal)

            For i = 1 To nObj
                WallObj = WallObjects(i)
                Dim nGMArea As sGMArea = WallObj.AreaObj.MidPlane.Duplicate()
                ' Translation happens before rotation so the wall start becomes the rotation
                ' origin and stays at 0,0.
                nGMArea.Move(-CLine.Pt1.X, -CLine.Pt1.Y, -ZOffset)   'move it
                nGMArea.TransformByMatrix(mat)      'rotate it
                polys(i) = nGMArea.ToPolygon2D(CoordinateTypes.Model)    'assign it
                ' The model ID is attached before merging, while each polygon still matches one
                ' object.
                polys.Polygons(i).IDName = WallObjects(i).AreaObj.ModelID.ToString
            Next

            Dim bnds As New sBounds2D(0.0)   'Get the bounds of the object and move it into place
            polys.UpdateBounds(bnds)
            ' The shift applies only when MinX is not zero, and then moves both axes. Example:
            ' MinX -0.1 and MinY 0 move everything by +0.1 in X.
            If Not IsEqual(bnds.MinX, 0.0) Then
                polys.Move(-bnds.MinX, -bnds.MinY)
            End If
            polys.MergeOneByOneNew()
            For i = 1 To polys.Count()
                polys.Polygons(i).RemoveIntermediatePoints()
            Next
        End If
        Return polys
    End Function
    ''' <summary>
    ''' Builds the outline the same way as GetPolygonsInElevation. It then adds each crossing panel
    ''' as a rectangle of its thickness by its height, placed at DistX with its base at MinZ -
    ''' ZOffset, and draws centerlines and hidden face lines for it. Crossings at the wall ends
    ''' merge into the outline; interior ones stay separate.
    ''' </summary>
    Public Function GenerateElevationView() As sView2D
        Dim nView As New sView2D("")
        Dim nObj As Integer = WallObjects.Count()
        Dim polys As New sPolygons2D(nObj) 'allocate for booth walls
        If nObj > 0 Then
            Dim WallObj As sEDWallObject = WallObjects(1)   'get the unit vertical vector
            Dim mat As sMatrix = GetMatrixForVectorToGlobalZ(WallObj.AreaObj.MidPlane.ToPlane().UnitNormal)

            For i = 1 To nObj
                WallObj = WallObjects(i)
                Dim nGMArea As sGMArea = WallObj.AreaObj.MidPlane.Duplicate()
                nGMArea.Move(-CLine.Pt1.X, -CLine.Pt1.Y, -ZOffset)   'move it
                nGMArea.TransformByMatrix(mat)      'rotate it
                polys(i) = nGMArea.ToPolygon2D(CoordinateTypes.Model)    'assign it
                polys.Polygons(i).IDName = WallObjects(i).AreaObj.ModelID.ToString
            Next

            Dim bnds As New sBounds2D(0.0)   'Get the bounds of the object and move it into place
            polys.UpdateBounds(bnds)
            If Not IsEqual(bnds.MinX, 0.0) Then
                polys.Move(-bnds.MinX, -bnds.MinY)
            End If
            Dim secPolys As New sPolygons2D(0)
            Dim startEndPolys As New sPolygons2D(0)
            Dim nLines As New sLines2D(0)
            'NOW CHECK THE PENETRATIONS
            Dim nCross As Integer = CrossPanels.Count()
            Dim wallLen As Double = CLine.Length()
            Dim ang As Double = CLine.AngleDeg()
            If nCross > 0 Then
                Dim nLine As New sLine2D
                For c = 1 To nCross
                    Dim crossLine As sLine2D = CrossPanels(c).CLine
                    ' The crossing centerline is brought into this panel's plan frame so its Y
                    ' values can be compared with the wall faces.
                    crossLine.Move(-CLine.Pt1.X, -CLine.Pt1.Y) 'move
                    crossLine.Rotate(ang) 'rotate
                    Dim sAng As Double = Math.Cos(crossLine.AngleRad())
                    Dim opTh As Double = CrossPanels(c).Thickness
                    Dim opH As Double = CrossPanels(c).MaxZ - CrossPanels(c).MinZ
                    ' The rectangle is built from a segment centred on x=0, so after the move
                    ' below its middle lies at DistX.
                    Dim opRec As New sLine2D(-opTh / 2, 0.0, opTh / 2, 0.0)
                    Dim crossPoly As New sPolygon2D
                    ' Heights are measured from this panel's base, matching the ZOffset shift of
                    ' the outline.
                    Dim opY As Double = CrossPanels(c).MinZ - ZOffset
                    Dim opX As Double = CrossPanels(c).DistX
                    crossPoly.MakeFromLine(opRec, 0, opH, False)
                    crossPoly.Move(CrossPanels(c).DistX, opY)
                    ' A crossing is tagged as a section when either end of its centerline lies
                    ' beyond -MaxThickness/2 in local Y. Example: MaxThickness 0.3 with an
                    ' endpoint at Y -0.5 gets the tag.
                    If crossLine.Pt1.Y < -MaxThickness / 2 Or crossLine.Pt2.Y < -MaxThickness / 2 Then
                        crossPoly.Tag = "Section"
                    End If
                    ' A crossing is treated as an end crossing when its centre lies within half
                    ' its own thickness of either wall end. Example: wallLen 6 and thickness 0.3
                    ' make DistX 0.1 the start and 5.9 the end.
                    If opX <= CrossPanels(c).Thickness * 0.5 Or opX > wallLen - CrossPanels(c).Thickness * 0.5 Then
                        If crossPoly.Tag <> "Section" Then
                            ' opX equals DistX here, so this picks the start end over the far end.
                            ' The hidden line marks the crossing's inner face at opTh/2 or wallLen
                            ' - opTh/2.
                            If CrossPanels(c).DistX <= CrossPanels(c).Thickness * 0.5 Then
                                nLine = New sLine2D(opTh / 2, opY, opTh / 2, opY + opH)
                            Else
                                nLine = New sLine2D(wallLen - opTh / 2, opY, wallLen - opTh / 2, opY + opH)
                            End If
                            nLine.DisplayTag = RCDetViewItems.WallOL.ToString
                            nLine.Hidden = True
                            nLines.Add(nLine)
                        End If
                        nLine = New sLine2D(opX, opY, opX, opY + opH)
                        nLine.DisplayTag = RCDetViewItems.WallCL.ToString
                        nLines.Add(nLine)
                        startEndPolys.Add(crossPoly)
                    Else
                        ' Interior crossings that are not sections get hidden lines at both faces.
                        ' Example: DistX 3 and thickness 0.3 give lines at 2.85 and 3.15.
                        If crossPoly.Tag <> "Section" Then
                            nLine = New sLine2D(opX - opTh / 2, opY, opX - opTh / 2, opY + opH)
                            nLine.DisplayTag = RCDetViewItems.WallOL.ToString
                            nLine.Hidden = True
                            nLines.Add(nLine)
                            nLine = New sLine2D(opX + opTh / 2, opY, opX + opTh / 2, opY + opH)
                            nLine.DisplayTag = RCDetViewItems.WallOL.ToString
                            nLine.Hidden = True
                            nLines.Add(nLine)
                        End If
                        nLine = New sLine2D(opX, opY, opX, opY + opH)
                        nLine.DisplayTag = RCDetViewItems.WallCL.ToString
                        nLines.Add(nLine)
                        secPolys.Add(crossPoly)
                    End If
                Next
            End If
            ' End crossings join the outline before merging so the wall outline extends over them;
            ' interior crossings do not change the outline.
            If startEndPolys.Count() > 0 Then
                polys.Add(startEndPolys)
            End If
            polys.MergeOneByOneNew()
            For i = 1 To polys.Count()
                polys.Polygons(i).RemoveIntermediatePoints()
            Next
            polys.AssignDispTag(RCDetViewItems.WallOL.ToString)
            'Now view
            nView.Areas.Add(polys)
            ' Option Compare Text makes this Tag test case-insensitive. Only polygons tagged as
            ' sections are drawn as separate areas, on top of the outline.
            For i = 1 To startEndPolys.Count()
                If startEndPolys(i).Tag = "Section" Then
                    startEndPolys.Polygons(i).DisplayTag = RCDetViewItems.WallXSEle.ToString
                    nView.Areas.Add(startEndPolys(i))
                End If
            Next
            For i = 1 To secPolys.Count()
                If secPolys(i).Tag = "Section" Then
                    secPolys.Polygons(i).DisplayTag = RCDetViewItems.WallXSEle.ToString
                    nView.Areas.Add(secPolys(i))
                End If
            Next
            nView.Lines.Add(nLines)
        End If
        Return nView
    End Function
    ''' <summary>
    ''' Returns one rectangle at the origin, CLine length by MaxThickness, in local plan
    ''' coordinates. Thickness changes between objects are ignored.
    ''' </summary>
    Public Function GeneratePlanPolygons() As sPolygons2D
        Dim Len As Double = CLine.Length()
        Dim polys As New sPolygons2D(1)   'AllocateMemory for 1
        polys(1) = New sPolygon2D(New sRectangle2D(0, 0, Len, MaxThickness))
        Return polys
    End Function
    ''' <summary>
    ''' Applies the same transform as the elevation methods but without the origin shift or merge,
    ''' so its bounds share a frame with the raw quads from the generators. With no objects it
    ''' returns a fresh bounds and leaves myThicknessBounds untouched.
    ''' </summary>
    Private Function ComputeLocalBounds() As sBounds2D
        Dim bnds As New sBounds2D(0.0)
        Dim nObj As Integer = WallObjects.Count()
        Dim polys As New sPolygons2D(nObj) 'allocate for booth walls
        If nObj > 0 Then
            Dim WallObj As sEDWallObject = WallObjects(1)   'get the unit vertical vector
            Dim mat As sMatrix = GetMatrixForVectorToGlobalZ(WallObj.AreaObj.MidPlane.ToPlane().UnitNormal)

            For i = 1 To nObj
                WallObj = WallObjects(i)
                Dim nGMArea As sGMArea = WallObj.AreaObj.MidPlane.Duplicate()
                nGMArea.Move(-CLine.Pt1.X, -CLine.Pt1.Y, -ZOffset)   'move it
                nGMArea.TransformByMatrix(mat)      'rotate it
                polys(i) = nGMArea.ToPolygon2D(CoordinateTypes.Model)    'assign it
            Next
            polys.UpdateBounds(bnds)
            ' ReDim to upper bound nObj gives indexes 0..nObj, matching the 1-based loop.
            ReDim myThicknessBounds(nObj)
            For i = 1 To nObj
                myThicknessBounds(i) = New sBounds2D(0.0)
                polys(i).UpdateBounds(myThicknessBounds(i))
                myThicknessBounds(i).Near = WallObjects(i).Thickness
            Next
        End If
        Return bnds
    End Function
    ''' <summary>
    ''' Generates the a trapeziodal mesh for this panel
    ''' </summary>
    ''' <param name="inDir">Direction of the mesh generation (0 top to bottom, 90 along maxLen)</param>
    ''' <returns>Returns the mesh</returns>
    ''' <remarks>Does NOT move it back into place or subtract openings</remarks>
    Public Function GenerateTrepMesh(inDir As Double) As sPolygons2D
        Dim polys As sPolygons2D = GetPolygonsInElevation()
        If inDir <> 0.0 Then
            polys.Rotate(-inDir)
        End If
        Dim meshed As sPolygons2D = polys.GetNetStripMesh()
        If inDir <> 0.0 Then
            meshed.Rotate(inDir)
        End If
        Return meshed
    End Function
    ''' <summary>
    ''' This will generate the DetQuads for the pier (based on sizes)
    ''' </summary>
    ''' <param name="inSect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateDetQuadsForPierSection(inSect As sEDWallSection, inDetType As WallDetQuadTypes) As FunctionResponse
        Dim nObj As Integer = WallObjects.Count()
        If nObj > 0 Then
            Dim localBnds As sBounds2D = ComputeLocalBounds()
            Dim startPt As New sPoint2D(localBnds.MinX, localBnds.MinY)
            Dim xsecPolys As New sPolygons2D()
            ' The ID list is scanned from index 1, so entry 0 is never matched.
            Dim uBnd As Integer = inSect.ObjIDList.GetUpperBound(0)
            Dim WallObj As sEDWallObject = WallObjects(1)   'get the unit vertical vector
            Dim mat As sMatrix = GetMatrixForVectorToGlobalZ(WallObj.AreaObj.MidPlane.ToPlane().UnitNormal)
            For obj = 1 To nObj
                With WallObjects(obj)
                    For oID = 1 To uBnd
                        If inSect.ObjIDList(oID) = .ModelID Then
                            WallObj = WallObjects(obj)
                            Dim nGMArea As sGMArea = WallObj.AreaObj.MidPlane.Duplicate()
                            nGMArea.Move(-CLine.Pt1.X, -CLine.Pt1.Y, -ZOffset)   'move it
                            nGMArea.TransformByMatrix(mat)      'rotate it
                            Dim pl As sPolygon2D = nGMArea.ToPolygon2D(CoordinateTypes.Model)
                            pl.IDName = WallObjects(obj).AreaObj.IDName
                            xsecPolys.Add(pl)
                        End If
                    Next
                End With
            Next
            xsecPolys.Merge()
            For i = 1 To xsecPolys.Count()
                xsecPolys.Polygons(i).RemoveIntermediatePoints() 'remove colinear/int
            Next
            ''First do it along X on the ends of the walls
            Dim tempsize As Double
            ' Example: TotAstRShearH 0.01 gives a size of 0.030; 0.05 stays 0.05.
            tempsize = Math.Max(inSect.TotAstRShearH, 0.030)
            Dim meshed As sPolygons2D = xsecPolys.GetNetStripMesh() 'Make it 30mm
            For i = 1 To meshed.Count()
                'First do it along X
                Dim dQd As New sEDWallDetQuad(tempsize, "#4", 0.2, 0)  '"#4"
                dQd.Quad = meshed(i)
                ' Edges must be found before the shift, because localBnds and myThicknessBounds
                ' are in the unshifted ComputeLocalBounds frame. This call also stores the quad
                ' bounds that FindThicknessAtPoint reads below.
                Me.FindEdgeConditionsForDetQuad(dQd, localBnds)
                ' Moving by startPt puts the panel's local lower-left corner at 0,0 for every
                ' quad.
                dQd.Quad.Move(-startPt.X, -startPt.Y)
                dQd.Thickness = Me.FindThicknessAtPoint(dQd.Bounds.GetMidPoint())
                dQd.DetType = inDetType
                dQd.PanelCL = CLine
                dQd.DesignType = inSect.DesignType
                dQd.WallSectID = inSect.IDName
                DetQuadsHor.Add(dQd)
            Next
            'Now do it along Y at the ends
            tempsize = Math.Max(inSect.TotAstRBot, inSect.TotAstRTop)
            ' Example: TotAstRBot 0.002 and TotAstRTop 0.001 give max 0.002, raised to 0.003.
            tempsize = Math.Max(tempsize, 0.003)
            ' Rotating the section by -90 makes the mesher strip in the other direction, and each
            ' quad is rotated +90 back before its edges are checked.
            xsecPolys.Rotate(-90)
            Dim meshedVert As sPolygons2D = xsecPolys.GetNetStripMesh()
            For i = 1 To meshedVert.Count()
                Dim dQd As New sEDWallDetQuad(tempsize, inSect.SideBarDesig, inSect.SideBarArea, 90)
                dQd.Quad = meshedVert(i)
                dQd.Quad.Rotate(90)
                Me.FindEdgeConditionsForDetQuad(dQd, localBnds)
                dQd.Quad.Move(-startPt.X, -startPt.Y)
                dQd.Thickness = Me.FindThicknessAtPoint(dQd.Bounds.GetMidPoint())
                dQd.DetType = inDetType
                dQd.PanelCL = CLine
                dQd.DesignType = inSect.DesignType
                dQd.WallSectID = inSect.IDName
                DetQuadsVer.Add(dQd)
            Next
        End If
    End Function
    ''' <summary>
    ''' This will generate the DetQuads for the spandrel (based on sizes)
    ''' </summary>
    ''' <param name="inSect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateDetQuadsForSpandrelSection(inSect As sEDWallSection, inDetType As WallDetQuadTypes) As FunctionResponse
        Dim nObj As Integer = WallObjects.Count()
        Dim prepMain As sDetailingPrefMain = cAppDet.PrefMain
        ' Designations are looked up in the application's rebar set so the chosen bars exist in
        ' that set.
        Dim barDesigBot As String = cApp.RebarSet.FindMatchingDesig("#6")   '"#6"
        Dim barDesigSide As String = cApp.RebarSet.FindMatchingDesig("#4")
        If nObj > 0 Then
            Dim localBnds As sBounds2D = ComputeLocalBounds()
            Dim startPt As New sPoint2D(localBnds.MinX, localBnds.MinY)
            Dim xsecPolys As New sPolygons2D()
            Dim uBnd As Integer = inSect.ObjIDList.GetUpperBound(0)
            Dim WallObj As sEDWallObject = WallObjects(1)   'get the unit vertical vector
            Dim mat As sMatrix = GetMatrixForVectorToGlobalZ(WallObj.AreaObj.MidPlane.ToPlane().UnitNormal)
            For obj = 1 To nObj
                With WallObjects(obj)
                    For oID = 1 To uBnd
                        If inSect.ObjIDList(oID) = .ModelID Then
                            WallObj = WallObjects(obj)
                            Dim nGMArea As sGMArea = WallObj.AreaObj.MidPlane.Duplicate()
                            nGMArea.Move(-CLine.Pt1.X, -CLine.Pt1.Y, -ZOffset)   'move it
                            nGMArea.TransformByMatrix(mat)      'rotate it
                            Dim pl As sPolygon2D = nGMArea.ToPolygon2D(CoordinateTypes.Model)
                            pl.IDName = WallObjects(obj).AreaObj.IDName
                            xsecPolys.Add(pl)
                        End If
                    Next
                End With
            Next
            xsecPolys.Merge()
            For i = 1 To xsecPolys.Count()
                xsecPolys.Polygons(i).RemoveIntermediatePoints() 'remove colinear/int
            Next
            ''First do it along X on the ends of the walls
            Dim tempsize As Double
            tempsize = Math.Max(inSect.TotAstRShearH, 0.020) 'Min 2cm
            Dim meshed As sPolygons2D = xsecPolys.GetNetStripMesh()
            For i = 1 To meshed.Count()
                'First do it along X
                Dim dQd As New sEDWallDetQuad(tempsize, "#4", 0.2, 0)  '"#4"
                ' TotAstRTop drives BarsEdge2 and TotAstRBot drives BarsEdge1. A zero or negative
                ' area falls back to two side bars, for example "2-" plus the matched "#4"
                ' designation.
                If inSect.TotAstRTop > 0 Then
                    dQd.BarsEdge2 = cApp.RebarSet.GetBarChoiceForAst(inSect.TotAstRTop, barDesigBot)
                Else
                    dQd.BarsEdge2 = "2-" & barDesigSide
                End If
                If inSect.TotAstRBot > 0 Then
                    dQd.BarsEdge1 = cApp.RebarSet.GetBarChoiceForAst(inSect.TotAstRBot, barDesigBot)
                Else
                    dQd.BarsEdge1 = "2-" & barDesigSide
                End If
                dQd.Quad = meshed(i)
                Me.FindEdgeConditionsForDetQuad(dQd, localBnds)
                dQd.Quad.Move(-startPt.X, -startPt.Y)
                dQd.Thickness = Me.FindThicknessAtPoint(dQd.Bounds.GetMidPoint())
                dQd.DetType = inDetType
                dQd.PanelCL = CLine
                DetQuadsHor.Add(dQd)
            Next
            ' Example: TotAstRShearV 0.01 is raised to the 0.02 minimum.
            tempsize = inSect.TotAstRShearV 'Might need to reverse the str sizes
            tempsize = Math.Max(tempsize, 0.02)
            xsecPolys.Rotate(-90)
            Dim meshedVert As sPolygons2D = xsecPolys.GetNetStripMesh()
            For i = 1 To meshedVert.Count()
                Dim dQd As New sEDWallDetQuad(tempsize, "#4", 0.2, 90)
                dQd.Quad = meshedVert(i)
                dQd.Quad.Rotate(90)
                Me.FindEdgeConditionsForDetQuad(dQd, localBnds)
                dQd.Quad.Move(-startPt.X, -startPt.Y)
                dQd.Thickness = Me.FindThicknessAtPoint(dQd.Bounds.GetMidPoint())
                dQd.DetType = inDetType
                dQd.PanelCL = CLine
                DetQuadsVer.Add(dQd)
            Next
        End If
    End Function
    ''' <summary>
    ''' Stores the quad's bounds, then copies the panel's start, end and top edge descriptions to
    ''' any quad side within tolerance of the matching panel bound. The bottom is never copied, so
    ''' it keeps the quad's constructed edge. Example: with a tolerance of 0.01, a quad MinX of
    ''' 0.005 against a panel MinX of 0 copies the start edge.
    ''' </summary>
    Private Sub FindEdgeConditionsForDetQuad(ByRef inQd As sEDWallDetQuad, inBound As sBounds2D)
        Dim qBounds As New sBounds2D(0.0)
        inQd.Quad.UpdateBounds(qBounds)
        inQd.Bounds = qBounds
        'left
        Dim tol As Double = cApp.Tol.PointMerge * 100
        If Math.Abs(qBounds.MinX - inBound.MinX) <= tol Then
            inQd.Edges(WallEdgeLocations.AtStart) = Edges(WallEdgeLocations.AtStart)
        End If
        'right
        If Math.Abs(qBounds.MaxX - inBound.MaxX) <= tol Then
            inQd.Edges(WallEdgeLocations.AtEnd) = Edges(WallEdgeLocations.AtEnd)
        End If
        'Top
        If Math.Abs(qBounds.MaxY - inBound.MaxY) <= tol Then
            inQd.Edges(WallEdgeLocations.Above) = Edges(WallEdgeLocations.Above)
        End If
        'no bottom
    End Sub
    ''' <summary>
    ''' Loops thru the quads and updates for edge itnormation
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateQuadConnectivityForAdjQuads() As FunctionResponse
        Dim nQd As Integer = DetQuadsHor.Count()
        Dim tol As Double = cApp.Tol.PointMerge * 100
        For i = 1 To nQd  'Go thru and check the edge conditions
            Dim bnds1 As sBounds2D = DetQuadsHor(i).Bounds
            For c = 1 To nQd
                If i <> c Then
                    Dim bnds2 As sBounds2D = DetQuadsHor(c).Bounds
                    'Check left
                    If Math.Abs(bnds1.MinX - bnds2.MaxX) <= tol Then
                        If bnds2.MinY <= bnds1.MinY And bnds2.MaxY >= bnds1.MaxY Then
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.AtStart).EdgeType = WallPanelEdgeTypes.Continuous
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.AtStart).Thickness = MaxThickness
                        End If
                    End If
                    'check right
                    If Math.Abs(bnds1.MaxX - bnds2.MinX) <= tol Then
                        If bnds2.MinY <= bnds1.MinY And bnds2.MaxY >= bnds1.MaxY Then
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.AtEnd).EdgeType = WallPanelEdgeTypes.Continuous
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.AtEnd).Thickness = MaxThickness
                        End If
                    End If
                    'check above
                    If Math.Abs(bnds1.MaxY - bnds2.MinY) <= tol Then
                        If bnds2.MinX <= bnds1.MinX And bnds2.MaxX >= bnds1.MaxX Then
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.Above).EdgeType = WallPanelEdgeTypes.Continuous
                            DetQuadsHor.Items(i).Edges.Items(WallEdgeLocations.Above).Thickness = MaxThickness
                        End If
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Returns PartailMatch only when length, angle, MaxThickness and Height are equal, both quad
    ''' counts agree, and every quad matches the quad at the same index. Any other case, including a
    ''' cast failure or any exception, returns None. Two panels with no quads match on geometry
    ''' alone.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim matched As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim nObj As sEDWallPanel = CType(obj, sEDWallPanel)
            Dim tol As sTolerances = cApp.Tol
            If IsEqual(CLine.Length(), nObj.CLine.Length()) And IsEqual(CLine.AngleDeg(), nObj.CLine.AngleDeg()) Then
                Dim boolmatch As Boolean = False
                If IsEqual(MaxThickness, nObj.MaxThickness) And IsEqual(Height, nObj.Height) Then
                    If DetQuadsHor.Count() = nObj.DetQuadsHor.Count() And DetQuadsVer.Count() = nObj.DetQuadsVer.Count() Then
                        Dim boolFail As Boolean = False
                        For i = 1 To DetQuadsHor.Count()
                            If cApp.CompareObjectsMatch(DetQuadsHor.Item(i), nObj.DetQuadsHor.Item(i), False) = False Then
                                boolFail = True
                                Exit For
                            End If
                        Next
                        For i = 1 To DetQuadsVer.Count()
                            If cApp.CompareObjectsMatch(DetQuadsVer.Item(i), nObj.DetQuadsVer.Item(i), False) = False Then
                                boolFail = True
                                Exit For
                            End If
                        Next
                        ' The match holds only if no quad comparison in either loop failed.
                        boolmatch = If(boolFail = True, False, True)
                    End If
                    If boolmatch = True Then matched = ObjectCompareResults.PartailMatch
                End If
            End If
        Catch ex As Exception
        End Try
        Return matched
    End Function
End Structure
