' Holds one two-dimensional drawing view: its caption, scale and unit settings, and separate
' collections of points, lines, polylines, areas, grid systems, annotations, dimension lines,
' tables and rebar calls. Most operations go through the Entities array, which UpdateEntitiesList
' fills with the collection fields, so that array must be rebuilt before looping methods such as
' ComputeBounds, Move, Draw2D or the property setters see the current content. A view is saved to
' and loaded from XML, and Duplicate copies it by writing to a temporary file and reading it back.
' Display, draw and text settings are not kept per item but looked up from view options by each
' item's display tag after loading or finalizing. Option Compare Text makes every string
' comparison here case-insensitive, so "View2d" matches "View2D".
Option Compare Text

Imports System.Math
Imports System.Drawing.Drawing2D
Imports SelteVo.CoreUtilities
Imports SelteVo.CoreUtilities.ModTransforms


Public Structure sView2D
    Implements SelteVo.iGraphicEntity2D


    Public IDName As String
    Public Caption As sViewCaption
    Public ViewType As String
    Public ObjType As String
    Public ObjMatType As Integer
    Public BaseViewID As String
    Public ScaleX As Double
    Public ScaleY As Double
    Public Outline As sRectangle2D
    Public Bounds As sBounds2D
    Public BoundsPrev As sBounds2D
    Public GridLines As sGridLines2D
    Public GridSystems As sGridSystems2D
    Public Points As sPoints2D
    Public Lines As sLines2D
    Public Plines As sPolyLines2D
    Public Areas As sPolygons2D
    Public Annotations As sAnnotations2D
    Public DimLines As sDimLines2D
    Public Tables As sTextTables
    Public RebarCalls As sLineDotCalls
    Public DrawObjectMode As GraphicObjectsDrawModes
    Public IsChild As Boolean
    Public XMLTag As String
    Public MembTag As String
    Public Edited As Boolean
    ''' <summary>
    ''' Upper bound of Entities; set to 9 by the constructor, so loops run over indices 0 to 9, one
    ''' per EntTypes member.
    ''' </summary>
    Dim myNEnts As Integer
    Public Tag As String
    Public UnitsType As String      'in or m
    Public BasicTextH As Double      'in or m
    Public BasicSymbH As Double      'in or m
    Public BasicLineTh As Double    'in or m
    ''' <summary>
    ''' Slot indices into Entities; the declaration order fixes each group's position and therefore
    ''' the order in which groups are drawn and written.
    ''' </summary>
    Private Enum EntTypes
        Areas
        GridLines
        GridSystems
        Points
        Lines
        PLines
        DimLines
        Tables
        Annotations
        RebarCalls
    End Enum
    ''' <summary>
    ''' Interface view of the collection fields, filled by UpdateEntitiesList; slots it does not set
    ''' stay Nothing and every loop skips them.
    ''' </summary>
    Public Entities() As iGraphicEntities2D

    ''' <summary>
    ''' Sets the caption text and starts the main collections empty with count argument 0; Tables
    ''' and GridSystems are left at their default values. Text, symbol and line sizes come from the
    ''' current application settings in inches, matching UnitsType "in", and both scales start at 1.
    ''' </summary>
    Public Sub New(ByVal inCap As String)
        Dim Ini As Integer
        Ini = 0
        Caption.MainText = inCap
        GridLines = New sGridLines2D(Ini)
        DimLines = New sDimLines2D
        Lines = New sLines2D(Ini)
        Areas = New sPolygons2D(Ini)
        Plines = New sPolyLines2D(Ini)
        Points = New sPoints2D(Ini)
        Annotations = New sAnnotations2D
        RebarCalls = New sLineDotCalls
        XMLTag = "View2D"
        myNEnts = 9
        ReDim Entities(0 To myNEnts)
        Caption.Visible = True
        UnitsType = "in"   'in or m
        BasicTextH = CurrentTextSizeInInch
        BasicSymbH = CurrentArrowSizeInInch
        BasicLineTh = CurrentLineThicknessInInch
        ScaleX = 1
        ScaleY = 1
        DrawObjectMode = GraphicObjectsDrawModes.DefaultBehaviour
    End Sub

#Region "Clipping"
    ''' <summary>
    ''' Deep copy by round trip: the view is written to a temporary "a1.xml" and read into a new
    ''' view whose end tag "/View2d" matches XMLTag through text comparison. The file is deleted
    ''' only when ForRelease is set. If any step throws, the current view itself is returned, which
    ''' for a structure is a copy sharing whatever the fields refer to.
    ''' </summary>
    Public Function Duplicate() As sView2D
        Dim NewV2 As sView2D
        Try
            Dim afn As String = cApp.TempPath & "a1.xml"
            Dim XFile As New cXMLFile(afn, OpenMode.Output)
            WriteToXML(XFile, 1)
            XFile.CloseFile()
            XFile = New cXMLFile(afn, OpenMode.Input)
            NewV2 = New sView2D("A")
            NewV2.ReadFromXML(XFile, "/View2d")
            XFile.CloseFile()
            If ForRelease Then Kill(afn)
            ' ReadFromXML already rebuilds the entity list; calling it again keeps the returned
            ' copy ready for looping methods.
            NewV2.UpdateEntitiesList()
            Return NewV2

        Catch ex As Exception
            Return Me
        End Try
    End Function
    ''' <summary>
    ''' A bound with zero or negative width or height cannot form a clip rectangle, so a plain
    ''' duplicate is returned; for example width 10 and height 0 yields an unclipped copy.
    ''' </summary>
    Public Function GetClip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) As sView2D
        If inBounds.Width > 0 And inBounds.Height > 0 Then
            Dim R1 As sRectangle2D = inBounds.ToRectangle
            Return GetClip(R1, inRetain)
        Else
            Return Me.Duplicate
        End If
    End Function
    Public Function GetClip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) As sView2D
        Dim Rect As New sPolygon2D(inRect)
        Return GetClip(Rect, inRetain)
    End Function
    ''' <summary>
    ''' Works on a duplicate so this view is untouched; only Lines and Areas are clipped, every
    ''' other group is kept whole.
    ''' </summary>
    Public Function GetClip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) As sView2D
        Dim NV As sView2D = Me.Duplicate
        NV.Lines.Clip(inPg, inRetain)
        NV.Areas.Clip(inPg, inRetain)

        Return NV
    End Function
    ''' <summary>
    ''' Marks each item alive only when its DisplayTag equals one of the given layer names and dead
    ''' otherwise. Layer names are read from index 1 up to the upper bound, so index 0 is not
    ''' examined. Items are fetched, changed and written back with SetItem so the change reaches the
    ''' collection.
    ''' </summary>
    Public Function SetAliveForLayers(ByVal inLayers() As String) As Boolean
        Dim i As Integer, ii As Integer, J As Integer
        Dim R As Integer = inLayers.GetUpperBound(0)
        For i = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C = Entities(i).Count
                For ii = 1 To C
                    Dim Prop = Entities(i).Item(ii)
                    Prop.IsAlive = False
                    For J = 1 To R
                        If Prop.DisplayTag = inLayers(J) Then
                            Prop.IsAlive = True
                            Exit For
                        End If
                    Next
                    Entities(i).SetItem(ii, Prop)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Same pattern as SetAliveForLayers, but matches each item's EntityType against the names from
    ''' index 1 upward.
    ''' </summary>
    Public Function SetAliveForEntityTypes(ByVal inTypes() As String) As Boolean
        Dim i As Integer, ii As Integer, J As Integer
        Dim R As Integer = inTypes.GetUpperBound(0)
        For i = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C = Entities(i).Count
                For ii = 1 To C
                    Dim Prop = Entities(i).Item(ii)
                    Prop.IsAlive = False
                    For J = 1 To R
                        If Prop.EntityType = inTypes(J) Then
                            Prop.IsAlive = True
                            Exit For
                        End If
                    Next
                    Entities(i).SetItem(ii, Prop)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Copies each item's Tag into its DisplayTag; Tag is reached through late binding on Object
    ''' because the interface does not expose it.
    ''' </summary>
    Public Function AssignEntityTagToDisplayTag() As Boolean
        Dim i As Integer, ii As Integer

        For i = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C = Entities(i).Count
                For ii = 1 To C
                    Dim Prop = Entities(i).Item(ii)
                    Prop.DisplayTag = CObj(Prop).Tag
                    Entities(i).SetItem(ii, Prop)
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' An item stays alive only when both its EntityType appears in inTypes and its Tag appears in
    ''' inLayers, each list scanned from index 1. For example an item of a listed type on an
    ''' unlisted layer ends up dead.
    ''' </summary>
    Public Function SetAliveForLayerAndEntityTypes(ByVal inLayers() As String, ByVal inTypes() As String) As Boolean
        Dim i As Integer, ii As Integer, J As Integer
        Dim R1 As Integer = inTypes.GetUpperBound(0)
        Dim R2 As Integer = inLayers.GetUpperBound(0)

        For i = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C = Entities(i).Count
                For ii = 1 To C
                    Entities(i).Item(ii).IsAlive = False
                    Dim TypeOK = False
                    Dim LayerOK = False
                    For J = 1 To R1
                        If Entities(i).Item(ii).EntityType = inTypes(J) Then
                            TypeOK = True
                            Exit For
                        End If
                    Next
                    For J = 1 To R2
                        If CObj(Entities(i).Item(ii)).Tag = inLayers(J) Then
                            LayerOK = True
                            Exit For
                        End If
                    Next
                    Dim Prop = Entities(i).Item(ii)
                    Prop.IsAlive = (LayerOK And TypeOK)
                    Entities(i).SetItem(ii, Prop)
                    TypeOK = Entities(i).Item(ii).IsAlive
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Sets IsAlive to inVal only for items whose DisplayTag matches, leaving all other items as
    ''' they were, so several calls can switch layers on and off independently.
    ''' </summary>
    Public Function SetAliveForDispTag(ByVal inDispTag As String, ByVal inVal As Boolean) As Boolean
        Dim i As Integer, ii As Integer

        For i = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C = Entities(i).Count
                For ii = 1 To C
                    If Entities(i).Item(ii).DisplayTag = inDispTag Then
                        Dim Prop = Entities(i).Item(ii)
                        Prop.IsAlive = inVal
                        Entities(i).SetItem(ii, Prop)
                    End If
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' True when there is at least one table and Lines, Areas and Plines each hold at most one
    ''' item; for example 2 tables, 1 line and no areas gives True, while no tables always gives
    ''' False.
    ''' </summary>
    Public Function CheckOnlyHasTables() As Boolean
        If Me.Tables.Count > 0 Then
            If Me.Lines.Count > 1 Or Me.Areas.Count > 1 Or Me.Plines.Count > 1 Then
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function

#End Region
#Region "XML"

    ''' <summary>
    ''' Writes scalar settings first, then the outline, bounds and each collection, all nested one
    ''' tab deeper inside the XMLTag node. GridLines is not written; grids are saved through
    ''' GridSystems.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            Caption.WriteToXML(inFile, inTabs + 1)
            .WriteValueLine("UnitsType", UnitsType, inTabs + 1)
            .WriteValueLine("BasicTextH", BasicTextH, inTabs + 1)
            .WriteValueLine("BasicSymbH", BasicSymbH, inTabs + 1)
            .WriteValueLine("BasicLineTh", BasicLineTh, inTabs + 1)
            .WriteValueLine("ScaleX", ScaleX, inTabs + 1)
            .WriteValueLine("ScaleY", ScaleY, inTabs + 1)
            .WriteValueLine("ObjectType", ObjType, inTabs + 1)
            .WriteValueLine("ObjMatType", ObjMatType, inTabs + 1)
            .WriteValueLine("ViewType", ViewType, inTabs + 1)
            .WriteValueLine("BaseViewID", BaseViewID, inTabs + 1)
            .WriteValueLine("MembTag", MembTag, inTabs + 1)
            ' Edited and the previous bounds are written only for edited views, so an unedited
            ' view reads back with Edited False and BoundsPrev at its default.
            If Edited Then
                .WriteValueLine("Edited", Edited.ToString, inTabs + 1)
                BoundsPrev.WriteAttributesToXML(inFile, inTabs + 1, "Bounds2DPrev")
            End If
            Outline.WriteAttributesToXML(inFile, inTabs + 1, "Outline")
            Bounds.WriteAttributesToXML(inFile, inTabs + 1, "Bounds2D")
            GridSystems.WriteToXML(inFile, inTabs + 1)
            Points.WriteToXML(inFile, inTabs + 1)
            Lines.WriteToXML(inFile, inTabs + 1)
            Areas.WriteToXML(inFile, inTabs + 1)
            Plines.WriteToXML(inFile, inTabs + 1)
            Annotations.WriteToXML(inFile, inTabs + 1)
            DimLines.WriteToXML(inFile, inTabs + 1)
            RebarCalls.WriteToXML(inFile, inTabs + 1)
            Tables.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function
    ''' <summary>
    ''' Reads line by line and dispatches on the tag name; tags not listed are ignored. Each
    ''' collection reader consumes lines up to its own closing tag, so the loop continues after that
    ''' block. Reading stops at inEndTag, at "/View2D", or at end of file.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Dim LastTag As String
        Do Until inFile.EOF
            inFile.ReadNextLine()
            LastTag = inFile.TagText
            If LastTag = "Caption" Then
                Caption.MainText = inFile.ValString
            ElseIf LastTag = "SubCaption" Then
                Caption.SubText = inFile.ValString
            ElseIf LastTag = "ViewCaption" Then
                ' A nested caption block is handed to the caption reader with its own closing tag.
                Caption.ReadFromXML(inFile, inFile.TagTextEnd)
            ElseIf LastTag = "Outline" Then
                Outline = New sRectangle2D(inFile.AttributesDouble(","))
            ElseIf LastTag = "ScaleX" Then
                ScaleX = inFile.ValDouble
            ElseIf LastTag = "ScaleY" Then
                ScaleY = inFile.ValDouble
            ElseIf LastTag = "ObjectType" Then
                ObjType = inFile.ValString
            ElseIf LastTag = "ObjMatType" Then
                ObjMatType = inFile.ValInteger
            ElseIf LastTag = "ViewType" Then
                ViewType = inFile.ValString
            ElseIf LastTag = "MembTag" Then
                MembTag = inFile.ValString
            ElseIf LastTag = "BaseViewID" Then
                BaseViewID = inFile.ValString
            ElseIf LastTag = "UnitsType" Then
                UnitsType = inFile.ValString
            ElseIf LastTag = "BasicTextH" Then
                BasicTextH = inFile.ValDouble
            ElseIf LastTag = "BasicSymbH" Then
                BasicSymbH = inFile.ValDouble
            ElseIf LastTag = "BasicLineTh" Then
                BasicLineTh = inFile.ValDouble
            ElseIf LastTag = "Edited" Then
                Edited = inFile.ValBool
            ElseIf LastTag = "Bounds2DPrev" Then
                BoundsPrev = New sBounds2D(inFile.AttributesDouble(","))
            ElseIf LastTag = "Bounds2D" Then
                Bounds = New sBounds2D(inFile.AttributesDouble(","))
            ElseIf LastTag = "GridLines" Then
                ' Older files store plain grid lines; they are wrapped into one orthogonal grid
                ' system with 0.05 margins on every side, using whatever ScaleX holds at this
                ' point, so ScaleX must appear earlier in the file to take effect here.
                GridLines.ReadFromXML(inFile, "/GridLines")
                GridSystems = New sGridSystems2D(1)
                GridSystems.GridSys(1) = New sGridSystem2D(GridLines, New sMargins2D(0.05, 0.05, 0.05, 0.05, False), GridSystemTypes.Ortho, ScaleX)
            ElseIf LastTag = "GridSystems2D" Then
                GridSystems.ReadFromXML(inFile, "/" & inFile.TagText)
            ElseIf LastTag = "Points2D" Then
                Points.ReadFromXML(inFile, "/Points2D")
            ElseIf LastTag = "Lines2D" Then
                Lines.ReadFromXML(inFile, "/Lines2D")
            ElseIf LastTag = "Polylines2D" Then
                Plines.ReadFromXML(inFile, "/Polylines2D")
            ElseIf LastTag = "Annotations2D" Then
                Annotations.ReadFromXML(inFile, "/Annotations2D")
            ElseIf LastTag = "Areas2D" Or LastTag = "Polygons2D" Then
                Areas.ReadFromXML(inFile, "/" & inFile.TagText)
            ElseIf LastTag = "DimLines" Then
                DimLines.ReadFromXML(inFile, "/" & inFile.TagText)
            ElseIf LastTag = "RebarCalls" Then
                RebarCalls.ReadFromXML(inFile, "/" & inFile.TagText)
            ElseIf LastTag = "TextTables" Then
                Tables.ReadFromXML(inFile, "/" & inFile.TagText)
            ElseIf LastTag = inEndTag Or LastTag = "/" & XMLTag Then
                Exit Do
            End If
        Loop

        ' After loading, the entity list is rebuilt and draw and text settings are reapplied from
        ' view options through each item's display tag, overriding whatever the collections read.
        UpdateEntitiesList()
        AssignDrawPropertiesFromViewOpts()
        AssignTextPropertiesFromViewOpts()
    End Function
#End Region

    ''' <summary>
    ''' Starts from an empty bound and lets each group widen it through the ByRef UpdateBounds; the
    ''' outline is then reset to the resulting rectangle. Depends on Entities being current.
    ''' </summary>
    Public Sub ComputeBounds()
        Bounds = New sBounds2D(0)
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Entities(i).UpdateBounds(Bounds)
                Bounds.IsValid()
            End If
        Next

        Outline = Bounds.ToRectangle
    End Sub
    ''' <summary>
    ''' Appends the other view's collections into this one; Tables is not merged and Entities is not
    ''' rebuilt here, so UpdateEntitiesList or FinalizeView should follow before looping methods are
    ''' used.
    ''' </summary>
    Public Sub Add(ByVal inV2 As sView2D)
        GridSystems.Add(inV2.GridSystems)
        Points.Add(inV2.Points)
        Lines.Add(inV2.Lines)
        Plines.Add(inV2.Plines)
        Areas.Add(inV2.Areas)
        Annotations.Add(inV2.Annotations)
        RebarCalls.Add(inV2.RebarCalls)
        DimLines.Add(inV2.DimLines)
    End Sub

    ''' <summary>
    ''' Shifts the stored outline, current and previous bounds together with every group, so bounds
    ''' stay valid without recomputing them.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)

        Outline.Move(inDx, inDy)
        Bounds.Move(inDx, inDy)
        BoundsPrev.Move(inDx, inDy)

        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then Entities(i).Move(inDx, inDy)
        Next

    End Sub
    ''' <summary>
    ''' Scales only the entity groups; Bounds and Outline keep their old values until ComputeBounds
    ''' is run.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double)

        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then Entities(i).Scale(inSx, inSy)
        Next

    End Sub

    ''' <summary>
    ''' Asks each group to record its current geometry as the previous state with the given offset,
    ''' the state that SynchorizeWithEditedView later matches against.
    ''' </summary>
    Public Function CopyCurrentStateToPrvious(ByVal inDx As Double, ByVal inDy As Double) As FunctionResponse
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then Entities(i).CopyCurrentToPrevious(inDx, inDy)
        Next

    End Function

    ''' <summary>
    ''' Takes edits made in another copy of the view and applies them here. An edited item is found
    ''' in this view by comparing this item's current points with the edited item's previous points;
    ''' the match is then replaced by the edited item and shifted by minus the edited view's
    ''' previous minimum corner. The point merge tolerance is set for the comparisons and restored
    ''' at the end.
    ''' </summary>
    Public Function SynchorizeWithEditedView(ByRef inView As sView2D) As FunctionResponse
        Dim C = Me.DimLines.Count
        Dim CE = inView.DimLines.Count
        Dim Ex As Double = -inView.BoundsPrev.MinX
        Dim Ey As Double = -inView.BoundsPrev.MinY
        ' Merge tolerance is one thousandth of the edited view's average size, with 0.01 as the
        ' floor; for example an average size of 50 gives 0.05, while 5 gives 0.005, raised to
        ' 0.01.
        Dim V As Double = inView.Bounds.AverageSize / 1000
        If V < 0.01 Then
            V = 0.01
        End If
        Tol.SetPointMerge(V)
        ' Dimension lines match when both endpoints agree with the edited line's previous
        ' endpoints; only the first match is replaced.
        For i As Integer = 1 To CE
            If inView.DimLines(i).Edited Then
                For ii As Integer = 1 To C
                    If CompareObjectsMatch(Me.DimLines(ii).Pt1, inView.DimLines(i).Pt1Prev, False) AndAlso CompareObjectsMatch(Me.DimLines(ii).Pt2, inView.DimLines(i).Pt2Prev, False) Then
                        Me.DimLines.DimLines(ii) = inView.DimLines(i)
                        Me.DimLines.DimLines(ii).Move(Ex, Ey)
                        Exit For
                    End If
                Next
            End If
        Next
        C = Me.Annotations.Count
        CE = inView.Annotations.Count
        For i As Integer = 1 To CE
            If inView.Annotations.Items(i).Edited Then

                ' Annotations are matched by kind: callouts by their point list against the edited
                ' callout's previous points, text boxes by reference point against the previous
                ' reference point. With no Exit For, every matching item in this view is replaced.
                Select Case inView.Annotations.Items(i).EntityType
                    Case "sCallOut2D"
                        Dim E1 As sCallOut2D = inView.Annotations.Items(i)
                        For ii As Integer = 1 To C
                            If Me.Annotations.Items(ii).EntityType = "sCallOut2D" Then
                                Dim E2 As sCallOut2D = Me.Annotations.Items(ii)
                                If CompareObjectsMatch(E2.Points, E1.PtsPrev, False) Then
                                    Me.Annotations.Items(ii) = inView.Annotations.Items(i)
                                    Me.Annotations.Items(ii).Move(Ex, Ey)
                                End If
                            End If
                        Next
                    Case "sTextBox"
                        Dim E1 As sTextBox = inView.Annotations.Items(i)
                        For ii As Integer = 1 To C
                            If Me.Annotations.Items(ii).EntityType = "sTextBox" Then
                                Dim E2 As sTextBox = Me.Annotations.Items(ii)
                                If CompareObjectsMatch(E2.RefPoint, E1.RefPtPrev, False) Then
                                    Me.Annotations.Items(ii) = inView.Annotations.Items(i)
                                    Me.Annotations.Items(ii).Move(Ex, Ey)
                                End If
                            End If
                        Next
                End Select
            End If
        Next

        C = Me.RebarCalls.Count
        CE = inView.RebarCalls.Count
        ' A rebar call matches through its callout points; the callout, lines and dots are all
        ' copied from the edited call before the shift.
        For i As Integer = 1 To CE
            If inView.RebarCalls.Items(i).CallOut.Edited Then
                For ii As Integer = 1 To C
                    If CompareObjectsMatch(Me.RebarCalls.Item(ii).CallOut.Points, inView.RebarCalls.Item(i).CallOut.PtsPrev, False) Then
                        Me.RebarCalls.Items(ii).CallOut = inView.RebarCalls.Item(i).CallOut
                        Me.RebarCalls.Items(ii).Lines = inView.RebarCalls.Item(i).Lines
                        Me.RebarCalls.Items(ii).Dots = inView.RebarCalls.Item(i).Dots
                        Me.RebarCalls.Items(ii).Move(Ex, Ey)
                        Exit For
                    End If
                Next
            End If
        Next
        ' Scalar view settings, caption and tags are taken over from the edited view
        ' unconditionally.
        Me.ViewType = inView.ViewType
        Me.ObjType = inView.ObjType
        Me.ObjMatType = inView.ObjMatType
        Me.BasicLineTh = inView.BasicLineTh
        Me.BasicSymbH = inView.BasicSymbH
        Me.BasicTextH = inView.BasicTextH
        Me.Caption = inView.Caption
        Me.MembTag = inView.MembTag
        Me.ScaleX = inView.ScaleX
        Me.ScaleY = inView.ScaleY
        Me.Tag = inView.Tag
        Tol.ReSetPointMerge()

    End Function

    ''' <summary>
    ''' Gives every item that has a non-empty display tag the draw and text settings of the Ghost
    ''' view option, whatever its own tag; items with an empty tag are left alone. Rebar calls are
    ''' handled separately, with all their lines, dots and callout restyled.
    ''' </summary>
    Public Function AssignGhostProperties() As Boolean

        Dim CV As String = RCDetViewItems.Ghost.ToString
        Dim ODev = cApp.OutputDevice
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C As Integer = Entities(i).Count
                For ii As Integer = 1 To C
                    If Entities(i).Item(ii).DisplayTag <> "" Then
                        Entities(i).SetItemDrawProperties(ii, GetDrawPropertiesFromViewOpts(CV, ODev))
                        Entities(i).SetItemTextProperties(ii, GetTextPropertiesFromViewOpts(CV, ODev))
                    End If
                Next
            End If
        Next
        With RebarCalls
            For ii As Integer = 1 To .Count
                If .Items(ii).DisplayTag <> "" Then
                    With .Items(ii).Lines
                        For i As Integer = 1 To .Count
                            .PLines(i).DrawProps = GetDrawPropertiesFromViewOpts(CV, ODev)
                        Next
                    End With
                    .Items(ii).CallOut.DrawProperties = GetDrawPropertiesFromViewOpts(CV, ODev)
                    .Items(ii).CallOut.TextProperties = GetTextPropertiesFromViewOpts(CV, ODev)
                    With .Items(ii).Dots
                        For i As Integer = 1 To .Count
                            .Points(i).DrawProps = GetDrawPropertiesFromViewOpts(CV, ODev)
                        Next
                    End With
                End If
            Next
        End With

    End Function
    ''' <summary>
    ''' Looks up draw settings and start and end arrowheads by each item's own display tag for the
    ''' current output device; items with an empty tag keep their settings.
    ''' </summary>
    Public Function AssignDrawPropertiesFromViewOpts() As Boolean
        Dim CV As String, A1 As sArrowHead, A2 As sArrowHead
        Dim ODev = cApp.OutputDevice
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C As Integer = Entities(i).Count
                For ii As Integer = 1 To C
                    CV = Entities(i).Item(ii).DisplayTag
                    If CV <> "" Then
                        A1 = GetArrow1PropsFromViewOpts(CV)
                        A2 = GetArrow2PropsFromViewOpts(CV)
                        Entities(i).SetItemDrawProperties(ii, GetDrawPropertiesFromViewOpts(CV, ODev))
                        Entities(i).SetItemArrowProperties(ii, A1, A2)
                    End If
                Next
            End If
        Next

        ' Inside a rebar call, lines, dots and callout each use their own display tag for draw
        ' settings, but the callout arrowheads come from the rebar call's display tag held in CV.
        With RebarCalls
            For ii As Integer = 1 To .Count
                CV = RebarCalls(ii).DisplayTag
                With .Items(ii).Lines
                    For i As Integer = 1 To .Count
                        If .PLines(i).DispTag <> "" Then
                            .PLines(i).DrawProps = GetDrawPropertiesFromViewOpts(.PLines(i).DispTag, ODev)
                        End If
                    Next
                End With
                If .Items(ii).CallOut.DisplayTag <> "" Then
                    .Items(ii).CallOut.DrawProperties = GetDrawPropertiesFromViewOpts(.Items(ii).CallOut.DisplayTag, ODev)
                    .Items(ii).CallOut.ArrowStart = GetArrow1PropsFromViewOpts(CV)
                    .Items(ii).CallOut.ArrowEnd = GetArrow2PropsFromViewOpts(CV)
                End If
                With .Items(ii).Dots
                    For i As Integer = 1 To .Count
                        If .Points(i).DispTag <> "" Then
                            .Points(i).DrawProps = GetDrawPropertiesFromViewOpts(.Points(i).DispTag, ODev)
                        End If
                    Next
                End With
            Next
        End With

    End Function
    ''' <summary>
    ''' Same lookup as AssignDrawPropertiesFromViewOpts, applied to text settings; rebar call lines,
    ''' dots and callouts again use their own tags and empty tags are skipped.
    ''' </summary>
    Public Function AssignTextPropertiesFromViewOpts() As Boolean
        Dim CV As String
        Dim ODev = cApp.OutputDevice
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then
                Dim C As Integer = Entities(i).Count
                For ii As Integer = 1 To C
                    CV = Entities(i).Item(ii).DisplayTag
                    If CV <> "" Then
                        Entities(i).SetItemTextProperties(ii, GetTextPropertiesFromViewOpts(CV, ODev))
                    End If
                Next
            End If
        Next
        With RebarCalls
            For ii As Integer = 1 To .Count
                With .Items(ii).Lines
                    For i As Integer = 1 To .Count
                        If .PLines(i).DispTag <> "" Then
                            .PLines(i).TextProperties = GetTextPropertiesFromViewOpts(.PLines(i).DispTag, ODev)
                        End If
                    Next
                End With
                If .Items(ii).CallOut.DisplayTag <> "" Then
                    .Items(ii).CallOut.TextProperties = GetTextPropertiesFromViewOpts(.Items(ii).CallOut.DisplayTag, ODev)
                End If
                With .Items(ii).Dots
                    For i As Integer = 1 To .Count
                        If .Points(i).DispTag <> "" Then
                            .Points(i).TextProperties = GetTextPropertiesFromViewOpts(.Points(i).DispTag, ODev)
                        End If
                    Next
                End With
            Next
        End With
    End Function

    ''' <summary>
    ''' The drawing scale is published to the application before anything is drawn. In OutlineOnly
    ''' mode just the outline rectangle and caption are drawn; every other mode draws each group in
    ''' Entities order and then the caption.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        cApp.CurrDrawScale = ScaleX
        Select Case DrawObjectMode


            Case GraphicObjectsDrawModes.OutlineOnly
                Outline.Draw2D(inPaper, inViewer)
                DrawCaption(inPaper, inViewer)


            Case Else
                For i As Integer = 0 To myNEnts
                    If Entities(i) IsNot Nothing Then Entities(i).Draw2D(inPaper, inViewer)
                Next
                DrawCaption(inPaper, inViewer)

        End Select

    End Function
    ''' <summary>
    ''' Draws the caption below the view: a small circle symbol, the title text to its right, an
    ''' underline and optionally a scale line. Positions start in projected units and are converted
    ''' to device pixels, where Y grows downward. Missing display tags fall back to "ViewCaption"
    ''' and "ViewCaptionSub".
    ''' </summary>
    Private Function DrawCaption(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Try
            Dim ODev = cApp.OutputDevice
            Dim V1 As String = Caption.MainDispTag
            Dim V2 As String = Caption.SubDispTag
            If V1 = "" Then V1 = "ViewCaption"
            If V2 = "" Then V2 = "ViewCaptionSub"
            Dim TxtProp1 As sTextProperties = GetTextPropertiesFromViewOpts(V1, ODev)
            Dim TxtProp2 As sTextProperties = GetTextPropertiesFromViewOpts(V2, ODev)
            Dim B As sBounds2D
            If Caption.MainText <> "" And TxtProp1.Size > 0 And Caption.Visible Then

                ' Gap below the view in caption text heights: 2 without grids, 5 for framing and
                ' plan views with grids, 3 for other views with grids; for example text height 0.1
                ' and BMult 5 puts the caption 0.5 below Bounds.MinY.
                Dim BMult As Double = 2
                If Me.GridSystems.Count > 0 Then
                    Select Case ViewType
                        Case MemberDetViewTypes.Framing.ToString, MemberDetViewTypes.PlanAllBars.ToString, MemberDetViewTypes.PlanAllBarsBot.ToString, _
                             MemberDetViewTypes.PlanAllBarsTop.ToString, MemberDetViewTypes.PlanBot.ToString, MemberDetViewTypes.PlanNoBars.ToString, MemberDetViewTypes.PlanTop.ToString
                            BMult = 5
                        Case Else
                            BMult = 3
                    End Select

                End If

                Dim ThisTextH As Double = TxtProp1.GetTextHeight(),
                    ThisSubTextH As Double = TxtProp2.GetTextHeight(),
                    ThisCaption As String = Caption.MainText,
                    X1 As Single = inViewer.ProjectedToDeviceX(Bounds.MinX),
                    X2 As Single = inViewer.ProjectedToDeviceX(Bounds.MaxX),
                    Y1 As Single = inViewer.ProjectedToDeviceY(Bounds.MinY - ThisTextH * BMult),
                    TxtF As System.Drawing.Font = TxtProp1.GetFont,
                    TxtB As System.Drawing.Brush = TxtProp1.GetBrush,
                    TxtP As System.Drawing.Pen = TxtProp1.GetPen,
                    TxtSz As System.Drawing.SizeF


                If TxtProp1.AllCaps Then ThisCaption = ThisCaption.ToUpper
                TxtSz = inPaper.MeasureString(ThisCaption, TxtF)
                ' Symbol size is 1.6 times the measured text height; for a 10 pixel text height
                ' the circle is 16 pixels wide and the title starts 16 + 3.2 pixels right of the
                ' view's left edge.
                Dim CSz As Single = TxtSz.Height * 1.6
                X1 += CSz
                Dim TxtP0 As New System.Drawing.PointF(X1 + CSz * 0.2, Y1)
                inPaper.DrawString(ThisCaption, TxtF, TxtB, TxtP0)
                B.MinX = X1
                B.MaxX = X1 + TxtSz.Width
                B.MaxY = Y1

                ' DrawString places text by its top-left corner, so adding the text height moves
                ' Y1 to the text's bottom, where the underline runs to the view's right edge or
                ' the end of the text, whichever is further.
                Y1 += TxtSz.Height
                X2 = Math.Max(X2, X1 + TxtSz.Width)
                inPaper.DrawLine(TxtP, X1, Y1, X2, Y1)
                X1 -= CSz
                inPaper.DrawLine(TxtP, X1, Y1, X1 + CSz, Y1)
                ' Raising Y1 by half the symbol size centres the circle on the underline.
                Y1 -= CSz / 2
                Dim R As New System.Drawing.RectangleF(X1, Y1, CSz, CSz)
                inPaper.DrawEllipse(TxtP, R)
                B.MinY = Y1
                B.MinX = X1

                ' "<Skip>" and any other non-empty sub text draw nothing here; an empty sub text
                ' draws the formatted drawing scale, if the unit settings give one, below the
                ' underline in the sub caption font.
                Select Case Caption.SubText
                    Case "<Skip>"
                    Case ""
                        If cApp.WorkUnits.FormatDrawingScale(Me.ScaleX) <> "" Then
                            ThisCaption = cApp.WorkUnits.FormatDrawingScale(Me.ScaleX)
                            If TxtProp2.AllCaps Then ThisCaption = ThisCaption.ToUpper
                            ' The title font is released before being replaced, so the Dispose
                            ' calls below free only the current font, pen and brush.
                            TxtF.Dispose()
                            TxtF = TxtProp2.GetFont
                            TxtSz = inPaper.MeasureString(ThisCaption, TxtF)
                            Y1 += TxtSz.Height * 1.25
                            X1 += CSz
                            Dim TxtP3 As New System.Drawing.PointF(X1 + CSz * 0.2, Y1)
                            inPaper.DrawString(ThisCaption, TxtF, TxtB, TxtP3)
                            B.MinY = Y1

                        End If
                    Case Else

                End Select
                TxtP.Dispose()
                TxtB.Dispose()
                TxtF.Dispose()

                ' Caption bounds are converted back to projected units and stored only once; later
                ' draws at another zoom keep the first result until MainBoundsUpdated is cleared.
                If Not Caption.MainBoundsUpdated Then
                    With Caption.Bounds
                        .MinX = inViewer.DeviceToProjectedX(CSng(B.MinX))
                        .MinY = inViewer.DeviceToProjectedY(CSng(B.MinY))
                        .MaxX = inViewer.DeviceToProjectedX(CSng(B.MaxX))
                        .MaxY = inViewer.DeviceToProjectedY(CSng(B.MaxY))
                        B = Caption.Bounds
                        Caption.MainBoundsUpdated = True
                    End With
                End If

            End If


        Catch ex As Exception
            ' Any error ends caption drawing and is reported only through this True return.
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Order matters: invalid lines and areas go first, the entity list is rebuilt so ComputeBounds
    ''' sees the cleaned collections, then settings are reapplied from view options.
    ''' </summary>
    Public Sub FinalizeView()
        Lines.RemoveInvalid()
        Areas.RemoveInvalid()
        UpdateEntitiesList()
        ComputeBounds()
        AssignDrawPropertiesFromViewOpts()
        AssignTextPropertiesFromViewOpts()
    End Sub
    ''' <summary>
    ''' Nine of the ten slots are filled; the GridLines slot is never set here.
    ''' </summary>
    Public Sub UpdateEntitiesList()
        Entities(EntTypes.Points) = Points
        Entities(EntTypes.Lines) = Lines
        Entities(EntTypes.Areas) = Areas
        Entities(EntTypes.PLines) = Plines
        Entities(EntTypes.DimLines) = DimLines
        Entities(EntTypes.Tables) = Tables
        Entities(EntTypes.Annotations) = Annotations 'Notes
        Entities(EntTypes.GridSystems) = GridSystems 'Grids
        Entities(EntTypes.RebarCalls) = RebarCalls
    End Sub

    ''' <summary>
    ''' Writes each group in Entities order, then the caption, to the graphic file.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As SelteVo.FunctionResponse
        For i As Integer = 0 To myNEnts
            If Entities(i) IsNot Nothing Then Entities(i).WriteToGraphicFile(inGRF)
        Next
        WriteCaptionToGraphicFile(inGRF)
    End Function
    ''' <summary>
    ''' Mirrors DrawCaption in drawing units for a graphic file: text is aligned left and bottom so
    ''' points are baselines, and Y grows upward, so moving down means subtracting. With no text
    ''' measurement available, the title width is taken as text height times character count; for
    ''' example 8 characters at 0.1 give 0.8.
    ''' </summary>
    Private Function WriteCaptionToGraphicFile(ByVal inGRF As cGraphicFileWriter) As Boolean
        Try
            Dim ODev = cApp.OutputDevice
            Dim V1 As String = Caption.MainDispTag
            Dim V2 As String = Caption.SubDispTag
            If V1 = "" Then V1 = "ViewCaption"
            If V2 = "" Then V2 = "ViewCaptionSub"
            Dim TxtProp1 As sTextProperties = GetTextPropertiesFromViewOpts(V1, ODev)
            Dim TxtProp2 As sTextProperties = GetTextPropertiesFromViewOpts(V2, ODev)
            Dim DrwProp As sDrawProperties = GetDrawPropertiesFromViewOpts(V2, ODev)
            TxtProp1.HAlign = HorAlignTypes.Left
            TxtProp2.HAlign = HorAlignTypes.Left
            TxtProp1.VAlign = VerAlignTypes.Bot
            TxtProp2.VAlign = VerAlignTypes.Bot
            Dim B As sBounds2D
            If Caption.MainText <> "" And TxtProp1.Size > 0 And Caption.Visible Then

                Dim BMult As Double = 2
                If Me.GridSystems.Count > 0 Then
                    Select Case ViewType
                        Case MemberDetViewTypes.Framing.ToString, MemberDetViewTypes.PlanAllBars.ToString, MemberDetViewTypes.PlanAllBarsBot.ToString, _
                             MemberDetViewTypes.PlanAllBarsTop.ToString, MemberDetViewTypes.PlanBot.ToString, MemberDetViewTypes.PlanNoBars.ToString, MemberDetViewTypes.PlanTop.ToString
                            BMult = 5
                        Case Else
                            BMult = 3
                    End Select

                End If


                Dim ThisCaption As String = Caption.MainText
                Dim ThisTextH As Double = TxtProp1.GetTextHeight,
                    ThisLen As Double = ThisTextH * ThisCaption.Length,
                    X1 As Double = Bounds.MinX,
                    X2 As Double = Bounds.MaxX,
                    Y1 As Double = Bounds.MinY - ThisTextH * BMult

                If TxtProp1.AllCaps Then ThisCaption = ThisCaption.ToUpper
                Dim CSz As Double = ThisTextH * 1.6
                X1 += CSz
                Dim P0 As New sPoint2D(X1 + CSz * 0.2, Y1)
                Dim T1 As New sTextBox(ThisCaption, P0, 0)
                T1.TextProps = TxtProp1
                inGRF.WriteTextBox2D(T1)
                B.MinX = X1
                B.MaxX = X1 + ThisLen
                B.MaxY = Y1
                ' The underline sits one tenth of a text height below the title baseline and, like
                ' the circle, uses the sub caption draw settings.
                Y1 -= ThisTextH * 0.1
                X2 = Math.Max(X2, X1 + ThisLen)
                Dim L1 As New sLine2D(X1, Y1, X2, Y1)
                L1.DrawProps = DrwProp
                inGRF.WriteLine2D(L1)
                X1 -= CSz
                L1 = New sLine2D(X1, Y1, X1 + CSz, Y1)
                L1.DrawProps = DrwProp
                inGRF.WriteLine2D(L1)
                ' Circle centre is half a symbol size right of the left end, with radius half the
                ' symbol size, so it touches the underline's left segment.
                inGRF.WriteCircle2D(New sPoint2D(X1 + CSz / 2, Y1), CSz / 2, DrwProp)
                B.MinY = Y1
                B.MinX = X1

                Select Case Caption.SubText
                    Case "<Skip>"
                    Case ""
                        If cApp.WorkUnits.FormatDrawingScale(Me.ScaleX) <> "" Then
                            ThisCaption = cApp.WorkUnits.FormatDrawingScale(Me.ScaleX)
                            If TxtProp2.AllCaps Then ThisCaption = ThisCaption.ToUpper
                            ' The scale line is placed 1.25 main-title text heights below the
                            ' underline, measured with the main title's text settings.
                            Dim CH2 As Double = TxtProp1.GetTextHeight
                            Y1 -= CH2 * 1.25
                            X1 += CSz
                            Dim PT1 As New sPoint2D(X1 + CSz * 0.2, Y1)
                            Dim TB1 As New sTextBox(ThisCaption, PT1, 0)
                            TB1.TextProps = TxtProp2
                            inGRF.WriteTextBox2D(TB1)
                            B.MinY = Y1
                        End If
                    Case Else

                End Select
            End If


        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Collects the view's lines, the edges of its areas and the segments of its polylines for
    ''' snapping.
    ''' </summary>
    Public Function GetSnapLines() As sLines2D
        GetSnapLines = Nothing
        GetSnapLines.Add(Lines)
        GetSnapLines.Add(Areas.GetLines)
        GetSnapLines.Add(Plines.GetLines)
    End Function
    ''' <summary>
    ''' Snap points are the view's own points plus the unique vertices of lines, areas and
    ''' polylines.
    ''' </summary>
    Public Function GetSnapPoints() As sPoints2D
        GetSnapPoints = New sPoints2D(0)
        GetSnapPoints.Add(Points)
        GetSnapPoints.Add(Lines.GetUniquePoints)
        GetSnapPoints.Add(Areas.GetUniquePoints)
        GetSnapPoints.Add(Plines.GetUniquePoints)
    End Function
    ''' <summary>
    ''' Members from here on satisfy iGraphicEntity2D; only the XML pair forwards to the view's own
    ''' methods, the others return default values or do nothing, so work on a view goes through the
    ''' named public methods above.
    ''' </summary>
    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            Return Nothing
        End Get
        Set(value As sArrowHead)

        End Set
    End Property

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return Nothing
        End Get
        Set(value As sArrowHead)

        End Set
    End Property

    Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inPg As sPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inRect As sRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return Nothing
        End Get
        Set(value As String)

        End Set
    End Property

    Public Function Draw2D1(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D

    End Function

    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return Nothing
        End Get
        Set(value As sDrawProperties)

        End Set
    End Property

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType

    End Function

    Public Sub FlipAboutAxis(inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Nothing
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Sub Move1(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Move

    End Sub

    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Lets a view be read through the interface by forwarding to ReadFromXML.
    ''' </summary>
    Private Function ReadFromXML1(ByRef inFile As cXMLFile, inEndTag As String) As System.Boolean Implements iGraphicEntity2D.ReadFromXML
        Return ReadFromXML(inFile, inEndTag)
    End Function

    Public Sub Rotate(inAngle As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    Public Sub Rotate(inCX As Double, inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    Public Sub Scale1(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Scale

    End Sub

    Public Sub ScaleToFitInRectangle(inRect As sRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function

    Public Function SelectInRectangle(inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function

    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return Nothing
        End Get
        Set(value As sTextProperties)

        End Set
    End Property

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

    End Sub

    Public Function WriteToGraphicFile1(inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

    End Function

    ''' <summary>
    ''' Lets a view be written through the interface by forwarding to WriteToXML.
    ''' </summary>
    Private Function WriteToXML1(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        Return WriteToXML(inFile, inTabs)
    End Function

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
End Structure
