' Builds 2D detailing drawings for a beam. Assigning the beam data through SDBeamObject creates an
' elevation base view and one section base view, and GenerateNewView later fills a base view's
' View2D according to its type. The elevation draws the beam outline, a section-cut mark for each
' section view, grid lines that cross the beam and the end-offset dimensions. The section draws
' the cross-section polygons, its dimensions and its ID label. Text comparison is case-insensitive
' for the whole file, so ID matching in GetSimilarDetObjIDs ignores case.
Option Compare Text

Imports ZENLELIX.Framework.Units
Imports ZENLELIX.Framework.Support
Imports ZENLELIX.Framework.Annotations


Public Class cDetModelUser
    Inherits cDetailedModel

    Public Sub New()
        ' Leaves exactly one sub-model slot, at index 0.
        ReDim mySubModels(0)
    End Sub
End Class

Public Class cDetObjBeamHRS
    Inherits cDetObjectBeam

    ''' <summary>
    ''' Beam data that both view generators read geometry from; it is set only through SDBeamObject.
    ''' </summary>
    Private mySDObj As sEDBeamHRS
    ''' <summary>
    ''' Parent slab given to the second constructor; the parameterless constructor leaves it unset.
    ''' </summary>
    Private mySlab As cDetailedObject
    Private mySupports As sSDBeamSupports
    Private mySpans As sSDBeamSpans

    Public Sub New()
        XMLTag = "DetObjBeamHRS"
        ClassName = "DetObjBeamHRS"
    End Sub

    Public Sub New(ByVal inIDName As String, inType As MemberTypes, ByVal inParentSlab As cDetailedObject)
        XMLTag = "DetObjBeamHRS"
        ClassName = "DetObjBeamHRS"
        IDName = inIDName
        MemberType = inType
        mySlab = inParentSlab
    End Sub

    Property SDBeamObject As sEDBeamHRS
        Get
            Return mySDObj
        End Get
        Set(value As sEDBeamHRS)
            mySDObj = value
            ' This reads mySDObj.CLine, so the field must be assigned on the line above first.
            ' Each assignment replaces the base views with a new elevation and section view.
            DefineDefaultViews()
            IsDetailed = ToBeDetailed
        End Set
    End Property

#Region "iDetailedObject Functions"

    ''' <summary>
    ''' Rebuilds the base views from scratch, so the list always holds one elevation and one section
    ''' after each call. Needs mySDObj already set because the section position comes from its
    ''' centerline length.
    ''' </summary>
    Private Sub DefineDefaultViews()
        Dim b As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim L As sLine3D
        Dim pt As sPoint3D
        Dim s As Double = cAppDet.PrefMain.Memb.BeamHRS.DefScales.ScaleX
        Dim ss As Double = s
        Dim S2D As String
        Dim ID As String

        myBaseViews.Clear()
        ' The elevation view gets all-zero bounds and the declared L and pt, with no assignment to
        ' either here.
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":Elevation", MemberDetViewTypes.Elevation,
                                        s, ss, b, L, pt, "")

        s = cAppDet.PrefMain.Memb.BeamHRS.DefScales.ScaleXsX
        ss = s
        pt = New sPoint3D(500, 600, 0)
        b = New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim Loc As Double
        Dim id1 As Integer = 1
        ' Places the section cut a third of the way along the centerline, for example at 10 on a
        ' beam of length 30. The line has zero length, so only its X matters.
        Loc = mySDObj.CLine.Length / 3
        L = New sLine3D(Loc, 0, 0, Loc, 0, 0)
        ' The integer becomes the text "1" here. GenerateElevationView reads this IDTag back to
        ' look up the section-mark name.
        ID = id1
        S2D = Caption & ":" & cAppDet.PrefMain.Memb.BeamHRS.DefScales.GetSectionCaption(id1)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView),
                                            S2D, MemberDetViewTypes.Section, s, ss, b, L, pt, "").IDTag = ID
        ' Runs after both views are added so each of them is linked back to this beam.
        myBaseViews.SetDetObject(Me)

    End Sub

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        ' A Table view is left untouched, and the function returns OK for every view type.
        Select Case inView.ViewType
            Case MemberDetViewTypes.Elevation
                GenerateElevationView(inView)
            Case MemberDetViewTypes.Section
                GenerateSectionView(inView)
            Case MemberDetViewTypes.Table

        End Select

        Return FunctionResponse.OK

    End Function

    Private Function GenerateElevationView(inView As cDetBaseView) As FunctionResponse
        Dim V As New sView2D("Test")
        Dim i As Integer
        Dim Loc As sLine2D = mySDObj.CLine.ToLine2D
        Dim bb As New sBounds2D(0)
        Dim Ids As sPolygons2D = mySDObj.GetPolygonsInElevation

        Ids.AssignDispTag(RCDetViewItems.BeamEle.ToString)
        V.Areas.Add(Ids)
        Ids.UpdateBounds(bb)

        'Make Grid and Grid Lines
        'Create Glide lines to match the LengthLine
        Dim G As sGridLines2D
        Dim Ext As Double = 12
        ' The section-cut lines extend half of ScaleY beyond the outline. For example, outline Y
        ' 0..24 with ScaleY 48 gives cut lines from -24 to 48.
        Dim minY As Double = bb.MinY - 0.5 * inView.ScaleY
        Dim MaxY As Double = bb.MaxY + 0.5 * inView.ScaleY
        Dim artsx As Double = inView.ScaleX
        Dim ArtscaleY As Double = inView.ScaleY

        Dim GridLines As New sLines2D(0)
        Dim sectionCutLines As New sAnnotations2D(0)
        Dim sml As String
        ' Every section base view adds one cut mark at the X of its view line, so more sections
        ' added later show up here too.
        For i = 0 To myBaseViews.Count - 1
            With myBaseViews.Item(i)
                If .ViewType = MemberDetViewTypes.Section Then
                    Loc = New sLine2D(.ViewLine.Pt1.X, minY, .ViewLine.Pt1.X, MaxY)
                    GridLines.Add(Loc)
                    sml = cAppDet.PrefMain.Memb.BeamHRS.DefScales.GetSectionName(.IDTag)
                    Dim SectionCut As New sSectionCut2D(sml, DetModelTypes.BeamsHRS,
                                                                             myBaseViews.Item(i).IDName, Loc)
                    sectionCutLines.Add(SectionCut)
                End If
            End With
        Next
        sectionCutLines.AssignDispTag(RCDetViewItems.SectionMarkBeam.ToString)
        V.Annotations.Add(sectionCutLines)

        ' Loc is reused here: it held the last cut line and now holds the beam centerline for the
        ' grid query.
        Loc = mySDObj.CLine.ToLine2D
        V.UpdateEntitiesList()
        V.ComputeBounds()

        ' These limits now come from the whole view, including the cut marks, plus 12 on each
        ' side. They are used for the two horizontal guide grid lines.
        MaxY = V.Bounds.MaxY + Ext
        minY = V.Bounds.MinY - Ext

        G = cAppDet.DetModel.GetPlanGridLinesAccrossLine(Loc)
        Dim GP As New sGridLine2D("", GridLineDirections.Y, MaxY, GridLineTypes.Guide)
        G.Add(GP)
        GP = New sGridLine2D("", GridLineDirections.Y, minY, GridLineTypes.Guide)
        G.Add(GP)
        V.GridSystems = New sGridSystems2D(1)
        ' Only the entry at index 1 of the grid-system collection is filled.
        V.GridSystems.GridSys(1) = New sGridSystem2D(G, New sMargins2D(0, 0, 0, 0, True), GridSystemTypes.Ortho, artsx)

        Dim DimLine As sDimLine2D
        Dim DimText As String
        Dim sow, eow As Double
        sow = mySDObj.Offset1
        eow = mySDObj.Offset2
        ' The dimension row sits 12 below the outline bounds, not the full view bounds.
        Dim DimY As Double = bb.MinY - 12
        If sow > 0 Then                                                   'add start width dimension
            DimText = cApp.WorkUnits.ConvertUnitAndFormatNumber(sow, DataTypes.Length)
            DimLine = New sDimLine2D(DimText, 0, DimY, sow, DimY)
            DimLine.DispTag = RCDetViewItems.BeamDimXS.ToString
            V.DimLines.Add(DimLine)
        End If

        If mySDObj.Offset2 > 0 Then                                                   'add end width demension
            Dim Len As Double = mySDObj.CLine.Length       'total length of beamline
            DimText = cApp.WorkUnits.ConvertUnitAndFormatNumber(eow, DataTypes.Length)
            ' The end dimension is measured back from the beam length. For example, length 300 and
            ' Offset2 20 span from 280 to 300.
            DimLine = New sDimLine2D(DimText, Len - eow, DimY, Len, DimY)
            DimLine.DispTag = RCDetViewItems.BeamDimXS.ToString
            V.DimLines.Add(DimLine)
        End If

        ' Bounds are computed again so that they take in the dimension lines just added.
        V.UpdateEntitiesList()
        V.ComputeBounds()
        V.ScaleX = artsx
        V.ScaleY = ArtscaleY
        V.Caption.MainText = inView.Caption
        V.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString

        inView.View2D = V

    End Function

    Private Function GenerateSectionView(inView As cDetBaseView) As FunctionResponse
        Dim V As New sView2D("Test")
        Dim s As Double = inView.ScaleX
        Dim ss As Double = inView.ScaleY
        ' Gap used both as the dimension offset and as the distance of the label line below the
        ' section.
        Dim gom As Double = 6.0

        Dim Ids As sPolygons2D = mySDObj.XSection.GetPolygons(True)
        Ids.AssignDispTag(RCDetViewItems.BeamXS.ToString)
        V.Areas.Add(Ids)
        Dim bb As New sBounds2D(0)
        Ids.UpdateBounds(bb)

        Dim DimLines As sDimLines2D = mySDObj.XSection.GetDimLines(gom, gom)
        DimLines.AssignDispTag(RCDetViewItems.BeamDimXS.ToString)
        V.DimLines.Add(DimLines)

        'Add Additional Lines to host the label
        Dim bottmline As New sLine2D(bb.MinX - gom, bb.MinY - gom, bb.MaxX + gom, bb.MinY - gom)
        ' The label line runs 6 below the section and 6 past each side, so its midpoint is
        ' centered under the shape.
        V.Points.Add(bottmline.GetMidPoint)
        Dim tag As New sTextBox(mySDObj.XSection.IDName, bottmline.GetMidPoint, 0)
        tag.DisplayTag = RCDetViewItems.BeamNo.ToString
        V.Annotations.Add(tag)

        V.FinalizeView()
        V.ComputeBounds()
        V.ScaleX = s
        V.ScaleY = ss
        V.Caption.MainText = inView.Caption
        V.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = V

    End Function

    ''' <summary>
    ''' Returns the comma-separated SimilarList of a master beam, skipping blank entries and, unless
    ''' inIncludeSelf is True, this beam's own ID. For non-master beams, and for an empty list, the
    ''' function returns Nothing.
    ''' </summary>
    Public Overrides Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean, Optional inIncludeSelf As Boolean = False) As String()
        ' if not inIncludeSelf then do not retutn self ID
        ' use if to populate a a listbox of similar items

        If mySDObj.IsMaster Then
            Dim Sim As String = mySDObj.SimilarList
            If Sim <> "" Then
                Dim Ary As String() = Sim.Split(",".ToCharArray)
                If Ary IsNot Nothing Then
                    Dim ub As Integer = Ary.GetUpperBound(0)
                    Dim B As Integer
                    If inZeroBased = True Then
                        B = -1
                    Else
                        B = 0
                    End If
                    ' The array is sized for the worst case and then trimmed. In one-based mode,
                    ' index 0 stays empty and filling starts at 1.
                    Dim sAry(ub + B + 1) As String
                    Dim count As Integer = B

                    For i As Integer = 0 To ub
                        If Ary(i) <> "" Then
                            If inIncludeSelf = True Then
                                count += 1
                                sAry(count) = Ary(i)
                            ElseIf Ary(i) <> mySDObj.IDName Then
                                count += 1
                                sAry(count) = Ary(i)
                            End If
                        End If
                    Next
                    ' Example: the list "B1,B2,,B3" for self B2, zero-based, gives {B1,B3}.
                    ' One-based gives three slots with B1 and B3 at indices 1 and 2. If no entries
                    ' pass, zero-based gives an empty array.
                    ReDim Preserve sAry(count)
                    Return sAry
                Else
                    Return Nothing
                End If
            End If
        End If
    End Function

#End Region

End Class
