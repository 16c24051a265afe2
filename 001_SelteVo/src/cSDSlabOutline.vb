' Builds the "General Notes" table of default concrete strengths, reinforcement strengths and
' covers for a detailed model, and models a slab piece as a mid-plane polygon with a Thickness and
' an OffsetZ that it turns into plan, section and elevation polygons and reads from and writes to
' XML. sGenNotes.GenerateFromModel fills one sGenNoteMatPropList per sub-model and calls
' Consolidate on each, which groups matching members and derives a default DefVal. GenerateView
' must run afterwards: it walks those lists into one sTextTable, and each list writes its caption
' and DefVal lines and moves a shared row counter that is passed ByRef. The Items and SameList
' arrays are 1-based with index 0 unused, so their upper bounds double as counts. Option Compare
' Text makes the string comparisons here case-insensitive, including Select Case on captions and
' XML tags.
Option Compare Text

''' <summary>
''' Holds one member's RC material properties and, after sGenNoteMatPropList.Consolidate, the IDs of
''' other members found to match it; SameList is filled from index 1 up to SameCount, and Alive
''' tells whether the entry still stands as its own group.
''' </summary>
Public Structure sGenNoteMatProp
    Implements IComparable
    Public MembID As String
    Public SameCount As Integer
    Public SameList As String()
    Public MatProp As sMatPropRC
    Public Alive As Boolean

    Sub New(ByVal inMembID As String, inProp As sMatPropRC)
        MembID = inMembID
        MatProp = inProp
    End Sub

    ''' <summary>
    ''' Treats the properties as present when ConcFc + CoverT + RebarFy is positive; a
    ''' default-valued structure, such as the DefVal of a list never consolidated, sums to 0 and
    ''' returns False, which makes the list's UpdateTextTable skip its whole section.
    ''' </summary>
    Public Function CheckIsAvailable() As Boolean
        If (MatProp.ConcFc + MatProp.CoverT + MatProp.RebarFy > 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the default block under a caption the caller has already put at inRow, so its lines
    ''' start at inRow + 1 in column inCol + 1, and inRow is left on the first free row. Example:
    ''' for a slab with equal covers and inRow = 2, rows 3 to 5 hold concrete, longitudinal rebar
    ''' and cover, and inRow becomes 6; for a beam with different covers, rows 3 to 7 are used and
    ''' inRow becomes 8. Nothing is written unless inRow starts inside the table.
    ''' </summary>
    Public Function UpdateTextTable(ByVal inMembType As MemberTypes,
                                    ByRef inTab As sTextTable,
                                    ByRef inRow As Integer,
                                    ByVal inCol As Integer,
                                    inLevel As Integer) As FunctionResponse

        Dim aRes As New FunctionResponse
        Dim aRowMax = inTab.NRows
        Dim aColMax = inTab.NCols - inCol - 1
        Dim aCap As String
        Dim aCol As Integer

        aCol = inCol + 1
        If (inRow < aRowMax) Then
            aCap = FormtMatProp("Concrete Strength", MatProp.ConcFc)
            inTab.Text(inRow + 1, aCol) = New sCellText(aCap, aCol, aColMax)
            aCap = FormtMatProp("Reinforcement Strength, Longitudinal ", MatProp.RebarFy)
            inTab.Text(inRow + 2, aCol) = New sCellText(aCap, aCol, aColMax)

            ' aRow is the offset of the next line below inRow: 3 after the two strength lines, 4
            ' once a transverse line has been added.
            Dim aRow As Integer = 3
            Select Case inMembType
                Case MemberTypes.CirCol, MemberTypes.RectCol,
                        MemberTypes.BeamCont, MemberTypes.BeamVar,
                        MemberTypes.RectWall, MemberTypes.CurvWall_AngleMod
                    ' A zero transverse strength falls back to the longitudinal one; the fallback
                    ' is stored in MatProp, so later reads of this instance see it too.
                    If (MatProp.RebarFys = 0) Then MatProp.RebarFys = MatProp.RebarFy
                    aCap = FormtMatProp("Reinforcement Strength, Transverse ", MatProp.RebarFys)
                    inTab.Text(inRow + aRow, aCol) = New sCellText(aCap, aCol, aColMax)
                    aRow = 4
                Case Else
            End Select

            ' Equal top and bottom covers print as one "Cover" line, and different ones as two
            ' lines, which is why inRow advances by aRow + 1 or by aRow + 2.
            If (IsEqual(MatProp.CoverB, MatProp.CoverT)) Then
                aCap = FormtCovers("Cover", MatProp.CoverT)
                inTab.Text(inRow + aRow, aCol) = New sCellText(aCap, aCol, aColMax)
                inRow = inRow + aRow + 1
            Else
                aCap = FormtCovers("Top Cover", MatProp.CoverT)
                inTab.Text(inRow + aRow, aCol) = New sCellText(aCap, aCol, aColMax)
                aCap = FormtCovers("Bot Cover", MatProp.CoverB)
                inTab.Text(inRow + aRow + 1, aCol) = New sCellText(aCap, aCol, aColMax)
                inRow = inRow + aRow + 2
            End If
        End If
        Return aRes
    End Function

    ''' <summary>
    ''' Writes only what differs from inDefVal: a bold heading at inRow, column inCol + 1, naming
    ''' this member and its SameList entries, then one line per differing value one column further
    ''' in, at inCol + 2, each line advancing inRow. If CompareObjectsMatch finds the whole
    ''' structure equal to inDefVal, nothing is written and inRow is unchanged.
    ''' </summary>
    Public Function UpdateTextTable(ByVal inDefVal As sGenNoteMatProp,
                                    ByRef inTab As sTextTable,
                                    ByRef inRow As Integer,
                                    ByVal inCol As Integer,
                                    inLevel As Integer) As FunctionResponse

        Dim aRes As New FunctionResponse
        Dim aRowMax = inTab.NRows
        Dim aColMax = inTab.NCols - inCol - 1
        Dim aCap As String
        Dim aCol As Integer

        aCol = inCol + 2
        If (inRow < aRowMax) Then
            If (Not CompareObjectsMatch(Me, inDefVal)) Then
                aCap = MembID
                ' SameList is 1-based up to SameCount, so MembID "B1" with SameList(1) = "B2" and
                ' SameList(2) = "B3" gives the heading "B1, B2, B3".
                If (SameCount > 0) Then
                    For aI = 1 To SameCount
                        aCap = aCap & ", " & Me.SameList(aI)
                    Next
                End If
                inTab.Text(inRow, inCol + 1) = New sCellText(aCap, inCol + 1, aColMax)
                inTab.Text(inRow, inCol + 1).Fmt.Bold = True
                inRow = inRow + 1

                If (Not IsEqual(MatProp.ConcFc, inDefVal.MatProp.ConcFc)) Then
                    aCap = FormtMatProp("Concrete Strength", MatProp.ConcFc)
                    inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                    inRow = inRow + 1
                End If
                If (Not IsEqual(MatProp.RebarFy, inDefVal.MatProp.RebarFy)) Then
                    aCap = FormtMatProp("Reinforcement Strength, Longitudinal ", MatProp.RebarFy)
                    inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                    inRow = inRow + 1
                End If
                If (Not IsEqual(MatProp.RebarFys, inDefVal.MatProp.RebarFys)) Then
                    aCap = FormtMatProp("Reinforcement Strength, Transverse ", MatProp.RebarFys)
                    inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                    inRow = inRow + 1
                End If

                ' Covers follow the same one-line or two-line split as the default block, but each
                ' line appears only if that cover differs from the default.
                If (IsEqual(MatProp.CoverB, MatProp.CoverT)) Then
                    If (Not IsEqual(MatProp.CoverT, inDefVal.MatProp.CoverT)) Then
                        aCap = FormtCovers("Cover", MatProp.CoverT)
                        inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                        inRow = inRow + 1
                    End If
                Else
                    If (Not IsEqual(MatProp.CoverT, inDefVal.MatProp.CoverT)) Then
                        aCap = FormtCovers("Top Cover", MatProp.CoverT)
                        inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                        inRow = inRow + 1
                    End If
                    If (Not IsEqual(MatProp.CoverB, inDefVal.MatProp.CoverB)) Then
                        aCap = FormtCovers("Bot Cover", MatProp.CoverB)
                        inTab.Text(inRow, aCol) = New sCellText(aCap, aCol, aColMax)
                        inRow = inRow + 1
                    End If
                End If
            End If
        End If
        Return aRes
    End Function

    ''' <summary>
    ''' Joins the caption, the value converted and formatted as a stress in the working units, and
    ''' the stress unit label, giving text such as "Concrete Strength = &lt;value&gt; &lt;unit&gt;".
    ''' </summary>
    Private Function FormtMatProp(ByVal inCap As String, inVal As Double) As String
        FormtMatProp = inCap & " = " & WorkUnits.ConvertUnitAndFormatNumber(inVal, DataTypes.Stress) & " " &
                     WorkUnits.UnitLabel(DataTypes.Stress, False)
    End Function

    ''' <summary>
    ''' Formats a cover as a cross-section size with ShowAllSymbols forced on, then puts back the
    ''' previous setting so the shared preference in PrefMain is left as it was for other
    ''' formatting; no separate unit label is appended.
    ''' </summary>
    Private Function FormtCovers(ByVal inCap As String, inVal As Double) As String
        Dim aShowAll = PrefMain.Units.DimFormats.ShowAllSymbols
        PrefMain.Units.DimFormats.ShowAllSymbols = True
        FormtCovers = inCap & " = " & WorkUnits.ConvertUnitAndFormatNumber(inVal, DataTypes.XSSize)
        PrefMain.Units.DimFormats.ShowAllSymbols = aShowAll
    End Function

    ''' <summary>
    ''' Reports only equality, not order: ExactMatch when CompareObjectsMatch finds the MatProp
    ''' fields equal, otherwise None, and also None when obj cannot be converted to this structure,
    ''' because the exception is swallowed.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer _
               Implements IComparable.CompareTo
        CompareTo = ObjectCompareResults.None
        Try
            Dim aVal As sGenNoteMatProp = obj
            If (CompareObjectsMatch(MatProp, aVal.MatProp)) Then
                CompareTo = ObjectCompareResults.ExactMatch
            End If
        Catch ex As Exception

        End Try
    End Function

End Structure

''' <summary>
''' Gathers the per-member material properties of one model type under a caption; after Consolidate,
''' DefVal holds the default values printed in the general notes.
''' </summary>
Public Structure sGenNoteMatPropList
    Public ModelType As DetModelTypes
    Public Caption As String
    Public Items As sGenNoteMatProp()
    Public DefVal As sGenNoteMatProp

    Sub New(ByVal inModelType As DetModelTypes, inCap As String)
        ModelType = inModelType
        Caption = inCap
    End Sub

    ''' <summary>
    ''' Items is 1-based with index 0 unused (see Add), so the upper bound equals the number of
    ''' items; a Nothing array gives 0.
    ''' </summary>
    Public Function Count() As Integer
        If (Me.Items Is Nothing) Then
            Return 0
        Else
            Return Items.GetUpperBound(0)
        End If
    End Function

    ''' <summary>
    ''' The first call allocates indices 0 to 1 and stores at 1, and each later call grows the array
    ''' by one and stores at the new top; after three calls Items runs 0 to 3 and Count returns 3.
    ''' </summary>
    Public Sub Add(ByVal inMembID As String, ByVal inProp As sMatPropRC)
        Dim i, aMax As Integer

        If (Me.Items Is Nothing) Then
            aMax = 1
            ReDim Me.Items(aMax)
        Else
            aMax = Me.Items.GetUpperBound(0) + 1
            ReDim Preserve Me.Items(aMax)
        End If

        i = aMax
        Me.Items(i) = New sGenNoteMatProp(inMembID, inProp)
    End Sub

    ''' <summary>
    ''' Prints this list's caption in bold at inRow, column inCol, then the DefVal block below it;
    ''' the list is skipped when inRow is already past the table or when DefVal holds no data.
    ''' </summary>
    Public Function UpdateTextTable(ByRef inTab As sTextTable,
                                    ByRef inRow As Integer,
                                    ByVal inCol As Integer,
                                    inLevel As Integer) As FunctionResponse

        Dim aRes As New FunctionResponse
        Dim aRowMax = inTab.NRows
        Dim aColMax = inTab.NCols - inCol - 1
        Dim aCap As String
        Dim aCount As Integer

        If (inRow < aRowMax) Then
            If (DefVal.CheckIsAvailable) Then
                aCount = Me.Count()
                aCap = Me.Caption
                inTab.Text(inRow, inCol) = New sCellText(aCap, inCol, aColMax)
                inTab.Text(inRow, inCol).Fmt.Bold = True

                ' Under Option Compare Text this match ignores case. "RC Beams" uses the beam
                ' member type, so the transverse-reinforcement line is printed; any other caption
                ' is printed as a slab, without that line.
                Select Case aCap
                    Case "RC Beams"
                        DefVal.UpdateTextTable(MemberTypes.BeamCont, inTab, inRow, inCol, inLevel)
                    Case Else
                        DefVal.UpdateTextTable(MemberTypes.Slab, inTab, inRow, inCol, inLevel)
                End Select
            End If
        End If
        Return aRes

    End Function

    ''' <summary>
    ''' Groups matching members and derives DefVal. Each item starts Alive; for every later item
    ''' that is still Alive and that CompareObjectsMatch reports equal to item i, its MembID is
    ''' appended to item i's SameList and it is marked dead, so no later item i adds it again. With
    ''' one item, that item becomes DefVal; with none, DefVal is left as it was.
    ''' </summary>
    Public Function Consolidate() As FunctionResponse
        Dim aRes As FunctionResponse
        Dim i, j, aMax As Integer
        Dim aNewMatProp As sGenNoteMatProp()

        aMax = Me.Count()
        If (aMax > 1) Then
            j = 1
            ReDim aNewMatProp(j)
            For i = 1 To aMax
                Me.Items(i).Alive = True
            Next

            aNewMatProp(j) = Me.Items(1)
            For i = 1 To aMax
                For k = i + 1 To aMax
                    If (Me.Items(k).Alive) Then
                        If (CompareObjectsMatch(Me.Items(i), Me.Items(k))) Then
                            With Me.Items(i)
                                .SameCount = .SameCount + 1
                                ReDim Preserve .SameList(.SameCount)
                                .SameList(.SameCount) = Items(k).MembID
                            End With
                            Me.Items(k).Alive = False
                        End If
                    End If
                Next
            Next

            ' DefVal is reset to a default structure. Strengths start at 0, so Math.Max leaves the
            ' largest value across items, and covers start at 1000000, so Math.Min leaves the
            ' smallest. Example: covers 1.5 and 2.0 give a default of 1.5, and strengths 4000 and
            ' 5000 give 5000. The loop includes every item, dead or alive.
            Me.DefVal = Nothing
            Me.DefVal.MatProp.CoverB = 1000000
            Me.DefVal.MatProp.CoverT = 1000000
            Me.DefVal.MatProp.CoverS = 1000000
            For i = 1 To aMax
                Me.DefVal.MatProp.ConcFc = Math.Max(Me.DefVal.MatProp.ConcFc,
                                                    Me.Items(i).MatProp.ConcFc)
                Me.DefVal.MatProp.RebarFy = Math.Max(Me.DefVal.MatProp.RebarFy,
                                                     Me.Items(i).MatProp.RebarFy)
                Me.DefVal.MatProp.RebarFys = Math.Max(Me.DefVal.MatProp.RebarFys,
                                                        Me.Items(i).MatProp.RebarFys)
                Me.DefVal.MatProp.CoverB = Math.Min(Me.DefVal.MatProp.CoverB,
                                                    Me.Items(i).MatProp.CoverB)
                Me.DefVal.MatProp.CoverT = Math.Min(Me.DefVal.MatProp.CoverT,
                                                    Me.Items(i).MatProp.CoverT)
                Me.DefVal.MatProp.CoverS = Math.Min(Me.DefVal.MatProp.CoverS,
                                                    Me.Items(i).MatProp.CoverS)
            Next
        ElseIf (aMax = 1) Then
            Me.DefVal = Me.Items(1)
        End If
        Return aRes
    End Function

End Structure

Public Structure sGenNotes
    Public Units As Single
    ''' <summary>
    ''' Index k holds sub-model k's list; unlike Items, this array is filled from index 0.
    ''' </summary>
    Public MatProps As sGenNoteMatPropList()
    Public Symbols As String

    Sub New(inDef As Double)
    End Sub

    ''' <summary>
    ''' Uses the shared DetModel, creating an empty one if none exists, and sizes MatProps for
    ''' indices 0 through the result of SubModelCount. Only sub-models that exist and have detail
    ''' objects get a list, which is then consolidated, so the other slots keep a default list with
    ''' no caption. Returns True when it completes; on any exception it returns the Boolean default,
    ''' False, and MatProps may be only partly filled.
    ''' </summary>
    Public Function GenerateFromModel() As Boolean
        Try
            Dim aDetModel As cDetailedModel
            If (DetModel Is Nothing) Then
                DetModel = New cDetailedModel
            End If
            aDetModel = DetModel

            Dim aCount = aDetModel.SubModelCount()
            ReDim MatProps(aCount)

            For aK = 0 To aCount
                Dim aSubModel = aDetModel.SubModel(aK)
                If (Not aSubModel Is Nothing) Then
                    If (aSubModel.DetObjects.Count > 0) Then
                        MatProps(aK) = aDetModel.SubModel(aK).GetMatPropList
                        MatProps(aK).Consolidate()
                    End If
                End If
            Next
            Return True

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Must run after GenerateFromModel, because MatProps.GetUpperBound throws on a Nothing array.
    ''' Lays out a borderless text table with a title row, then lets each captioned list write its
    ''' block at the row counter aI, which the lists advance ByRef.
    ''' </summary>
    Public Function GenerateView() As cGrView2D

        Dim aView As New cGrView2D
        Dim a2DView As New sView2D("General Notes")
        Dim aI As Integer = 1
        Dim aLevel As Integer = 1
        Dim aFrom As Integer = 1

        Dim aWidth As Double = 6.0
        Dim aTab As New sTextTable(0.0, 0.0, aWidth, 20.0, 200, 20, True, False, False, "1111")
        Dim aRows = aTab.NRows

        ' Every row and column is drawn without lines; rows are 0.25 high, except the taller title
        ' row.
        For aIR = 1 To aRows
            aTab.Rows(aIR).NoLine = True
            aTab.Rows(aIR).Height = 0.25
        Next
        aTab.Rows(1).Height = 0.4

        Dim aCols = aTab.NCols
        For aIC = 1 To aCols
            aTab.Cols(aIC).NoLine = True
        Next

        aTab.Text(1, 1) = New sCellText("Default Materials and Cover", 1, 18)
        aTab.Text(1, 1).Fmt.Bold = True
        aTab.Text(1, 1).Fmt.Size = 11.0
        ' aI now points at row 2, the first row after the title.
        aI = aI + 1

        Dim aCount = MatProps.GetUpperBound(0)
        For aK = 0 To aCount
            ' An unfilled slot has a Nothing caption, which VB compares equal to "", so it is
            ' skipped. The arguments map to (row, column, level) = (aI, aLevel, aFrom), so each
            ' caption lands in column 1 and its default lines in column 2.
            If (MatProps(aK).Caption <> "") Then
                MatProps(aK).UpdateTextTable(aTab, aI, aLevel, aFrom)
            End If
        Next
        aTab.TrimRowsWrapContent()
        aTab.Caption = "General Notes"
        a2DView.Tables.Add(aTab)

        a2DView.Caption.Visible = False
        a2DView.ScaleX = 1.0
        a2DView.ScaleY = 1.0

        a2DView.UpdateEntitiesList()
        a2DView.ComputeBounds()
        aView.View2D = a2DView
        aView.IsCurrent = True
        Return aView

    End Function
End Structure

''' <summary>
''' Describes one slab piece by its mid-plane polygon in plan, its Thickness and its OffsetZ; the
''' code treats OffsetZ as the top level and OffsetZ - Thickness as the bottom when it builds plan,
''' section and elevation polygons.
''' </summary>
Public Structure sSDSlabOutline
    Implements IComparable

    Public ModelID As String
    Public IDName As String
    Public Caption As String
    Public SectionID As String
    Public GroupID As Integer
    Public Thickness As Double
    Public OffsetZ As Double
    Public SectionType As RALDARENSlabSectionTypes
    Public MatProps As sMatPropRC
    Public MidPlane As sPolygon2D

    Public XMLTag As String
    Public Alive As Boolean
    Public Tag As String

    ''' <summary>
    ''' Me copies the fields, then MidPlane is replaced by MidPlane.Duplicate, so the returned
    ''' outline gets its own polygon instead of the one this outline holds.
    ''' </summary>
    Public Function Duplicate() As sSDSlabOutline
        Duplicate = Me
        Duplicate.MidPlane = MidPlane.Duplicate
    End Function

    ''' <summary>
    ''' Returns two polygons, at indices 1 and 2, at the slab's two levels. With OffsetZ 0 they sit
    ''' at 0 and -Thickness and neither is a hole. For a positive offset the bottom one is the hole
    ''' and, when inAddOutlineForOffset is set and Thickness is at most 48, it is shrunk by
    ''' Thickness; for a negative offset the top one is the hole and the bottom one is grown.
    ''' Example: Thickness 8 and OffsetZ 12 give a hole at 4 and the outline at 12; OffsetZ -10
    ''' gives a hole at -10 and the outline at -18.
    ''' </summary>
    Public Function GetPolygonsInPlan(Optional inAddOutlineForOffset As Boolean = True) As sPolygons2D
        GetPolygonsInPlan = New sPolygons2D()


        If (IsEqual(OffsetZ, 0)) Then
            GetPolygonsInPlan = New sPolygons2D(2)
            GetPolygonsInPlan.Polygons(1) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(1)
                .CheckAndFix()
                .LevelZ = 0.0
            End With
            GetPolygonsInPlan.Polygons(2) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(2)
                .CheckAndFix()
                .LevelZ = -Thickness
            End With
        ElseIf (OffsetZ > 0) Then
            GetPolygonsInPlan = New sPolygons2D(2)
            GetPolygonsInPlan.Polygons(1) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(1)
                .CheckAndFix()
                If (inAddOutlineForOffset AndAlso Thickness <= 48) Then .Expand(-Thickness)
                .LevelZ = OffsetZ - Thickness
                .IsHole = True
            End With
            GetPolygonsInPlan.Polygons(2) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(2)
                .CheckAndFix()
                .LevelZ = OffsetZ
            End With
        Else
            GetPolygonsInPlan = New sPolygons2D(2)
            GetPolygonsInPlan.Polygons(1) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(1)
                .CheckAndFix()
                .LevelZ = OffsetZ
                .IsHole = True
            End With
            GetPolygonsInPlan.Polygons(2) = MidPlane.Duplicate
            With GetPolygonsInPlan.Polygons(2)
                .CheckAndFix()
                If (inAddOutlineForOffset AndAlso Thickness <= 48) Then .Expand(Thickness)
                .LevelZ = OffsetZ - Thickness
            End With
        End If
    End Function

    ''' <summary>
    ''' Example with Thickness 8 and OffsetZ 0: Bottom gives -8, Middle -4 and Top 0; any other
    ''' location returns the copy with MidPlane's own LevelZ.
    ''' </summary>
    Public Function GetSurfaceInPlan(ByVal inLevel As SurfaceLocations) As sPolygon2D
        GetSurfaceInPlan = MidPlane.Duplicate

        Select Case inLevel
            Case SurfaceLocations.Bottom
                GetSurfaceInPlan.LevelZ = OffsetZ - Thickness
            Case SurfaceLocations.Middle
                GetSurfaceInPlan.LevelZ = OffsetZ - Thickness / 2.0
            Case SurfaceLocations.Top
                GetSurfaceInPlan.LevelZ = OffsetZ
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Cuts the slab along inLine. The mid-plane is moved so inLine.Pt1 is the origin and rotated
    ''' by the line's angle, after which the code treats the cut as the X axis from 0 to the line's
    ''' length. If the rotated bounds overlap that range and straddle Y = 0, each piece of the
    ''' polygon on that axis becomes a rectangle from OffsetZ - Thickness to OffsetZ; otherwise an
    ''' empty collection is returned.
    ''' </summary>
    Public Function GetPolygonsInSection(inLine As sLine2D, inOLS As sSDSlabOutlines) As sPolygons2D
        Dim aAngleDeg = inLine.AngleDeg
        Dim aPG As sPolygon2D = MidPlane.Duplicate
        Dim aBnds As New sBounds2D(0)
        Dim aLineLen = inLine.Length

        aPG.CheckAndFix()
        aPG.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        aPG.Rotate(aAngleDeg)
        aPG.UpdateBounds(aBnds)

        GetPolygonsInSection = New sPolygons2D()

        If ((aBnds.MaxX > 0) And (aBnds.MinX < aLineLen)) AndAlso ((aBnds.MinY < 0) And (aBnds.MaxY > 0)) Then
            ' The probe line runs 10 before and 100 past the bounds, so its ends lie outside the
            ' polygon and every crossing is found.
            Dim aLine As New sLine2D(aBnds.MinX - 10, 0, aBnds.MaxX + 100, 0)
            Dim aLns As sLines2D = aPG.ClipLine(aLine)
            Dim aCount = aLns.Count
            GetPolygonsInSection = New sPolygons2D(aCount)

            Dim aZMin As Double = OffsetZ - Thickness
            Dim aZMax As Double = OffsetZ
            Dim aFrom As Integer = aCount
            For aI = 1 To aCount
                GetPolygonsInSection.Polygons(aI) = MakeSectionPolygonFromLine(aLns(aI), aZMin, aZMax)
            Next

            ' A slab off level 0 gets extra rectangles, Thickness wide, at segment ends to join it
            ' to adjoining slabs in inOLS at other levels; an offset of exactly 0 gets none.
            If (OffsetZ <> 0) Then

                Dim aWidth = Thickness
                Dim aLnFirst As sLine2D = aLns(1)
                Dim aLnLast As sLine2D = aLns(aCount)
                ' Each neighbour line carries its top in LevelZ and a number in Tag; CDbl converts
                ' Tag and the result is subtracted to give the neighbour's bottom, so a
                ' non-numeric Tag makes CDbl throw.
                Dim aOLs As sLines2D = inOLS.GetLinesForSectionPolygons(inLine)
                aOLs.SortByStartPOint("X", False)

                Dim aPrevZMin As Double = 0.0
                Dim aPrevZMax As Double = 0.0

                Dim aProf = False
                For aK = 1 To aOLs.Count
                    ' A neighbour adjoins the first segment when its end X is within a quarter of
                    ' Thickness of that segment's start. This loop keeps the last such match,
                    ' while the next loop stops at the first match at the far end.
                    If (Math.Abs(aOLs(aK).Pt2.X - aLnFirst.Pt1.X) <= 0.25 * aWidth) Then
                        aPrevZMin = aOLs(aK).LevelZ - CDbl(aOLs(aK).Tag)
                        aPrevZMax = aOLs(aK).LevelZ
                        aProf = True
                    End If
                Next

                Dim aNextZMin As Double = 0.0
                Dim aNextZMax As Double = 0.0
                Dim aNext = False
                For aK = 1 To aOLs.Count
                    If (Math.Abs(aOLs(aK).Pt1.X - aLnLast.Pt2.X) <= 0.25 * aWidth) Then
                        aNextZMin = aOLs(aK).LevelZ - CDbl(aOLs(aK).Tag)
                        aNextZMax = aOLs(aK).LevelZ
                        aNext = True
                        Exit For
                    End If
                Next

                ' Each segment adds at most two rectangles, one at its start and one at its end,
                ' so 3 × aCount slots suffice; the array is cut down to aFrom once all of them are
                ' placed.
                ReDim Preserve GetPolygonsInSection.Polygons(aCount + aCount * 2)
                For aI = 1 To aCount
                    If (aI = 1) Then
                        If (aProf) Then
                            Dim aVal As Double, aMove As Double
                            Dim aRot As Double = 0.0

                            ' Rectangles are made at the origin with width Thickness and height
                            ' aVal, then moved by aMove in X and aRot in Y from the segment start.
                            ' Example: OffsetZ 12, Thickness 8 and a neighbour from 2 to 10. Its
                            ' top is below 12, so aVal = 12 - 2 = 10, aRot = 2 and aMove = 0,
                            ' which gives a block from 2 to 12 just inside the segment start.
                            If (OffsetZ > 0) Then
                                If (aPrevZMax >= OffsetZ) Then
                                    aVal = aPrevZMax - aZMax
                                    aRot = 0.0
                                    aMove = -aWidth
                                Else
                                    aVal = aZMax - aPrevZMin
                                    aMove = 0.0
                                    aRot = aPrevZMin
                                End If
                            Else
                                ' Below level 0 the block starts at this slab's bottom, since
                                ' -Thickness + OffsetZ equals aZMin, and rises to the neighbour's
                                ' top; it sits outside the start when the neighbour's top is above
                                ' OffsetZ. Example: OffsetZ -4, Thickness 8 and a neighbour top of
                                ' 0 give a 12-high block from -12, shifted back by 8.
                                aVal = Math.Abs(aPrevZMax - aZMin)
                                aRot = -aWidth + OffsetZ
                                If (aPrevZMax > OffsetZ) Then
                                    aMove = -aWidth
                                Else
                                    aMove = 0.0
                                End If
                            End If
                            aFrom = aFrom + 1
                            GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                            GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt1.X + aMove, aLns(aI).Pt1.Y + aRot)
                        End If
                    Else
                        Dim aVal As Double, aMove As Double
                        Dim aRot As Double = 0.0
                        ' At the start of later segments a positive offset adds nothing, while a
                        ' negative one adds a block just before the start. Example: Thickness 8
                        ' and OffsetZ -4 give aVal 12 and aRot -12, so the block spans 12 units
                        ' downward from the segment.
                        If (OffsetZ > 0) Then
                            aVal = OffsetZ
                            aRot = 0.0
                            aMove = -aWidth
                        Else
                            aVal = aWidth - OffsetZ
                            aRot = -aVal
                            aMove = -aWidth
                            aFrom = aFrom + 1
                            GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                            GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt1.X + aMove, aLns(aI).Pt1.Y + aRot)
                        End If
                    End If

                    If (aI = aCount) Then
                        If (aNext) Then
                            Dim aMove As Double
                            Dim aRot As Double = 0.0

                            ' Above level 0, a next neighbour whose top reaches OffsetZ gets a
                            ' block from this slab's bottom to that top, placed just past the end.
                            ' A lower neighbour gets a block from its own bottom to this slab's
                            ' top, placed just inside the end.
                            If (OffsetZ > 0) Then
                                If (aNextZMax >= OffsetZ) Then
                                    Dim aVal As Double = aNextZMax - aZMin
                                    aRot = aZMin
                                    aFrom = aFrom + 1
                                    aMove = 0.0
                                    GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                                    GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt2.X + aMove, aLns(aI).Pt2.Y + aRot)
                                Else
                                    Dim aVal As Double = aZMax - aNextZMin
                                    aRot = aNextZMin
                                    aFrom = aFrom + 1
                                    aMove = -aWidth
                                    GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                                    GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt2.X + aMove, aLns(aI).Pt2.Y + aRot)
                                End If
                            Else
                                ' The block rises from this slab's bottom to the neighbour's top.
                                ' aMove is never assigned in this branch, so it keeps the Double
                                ' default 0 and the block starts exactly at the segment end.
                                Dim aVal As Double = Math.Abs(aZMin - aNextZMax)
                                aRot = aZMin
                                aFrom = aFrom + 1
                                GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                                GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt2.X + aMove, aLns(aI).Pt2.Y + aRot)
                            End If
                        End If
                    Else
                        ' At the ends of other segments, only a negative offset adds a block, with
                        ' the same height as at segment starts; aMove is again never assigned and
                        ' stays 0.
                        Dim aVal As Double, aMove As Double
                        Dim aRot As Double = 0.0

                        If (OffsetZ > 0) Then
                            aVal = OffsetZ
                            aRot = 0.0
                        Else
                            aVal = aWidth - OffsetZ
                            aRot = -aVal
                            aFrom = aFrom + 1
                            GetPolygonsInSection.Polygons(aFrom) = New sPolygon2D(New sRectangle2D(0, 0, aWidth, aVal))
                            GetPolygonsInSection.Polygons(aFrom).Move(aLns(aI).Pt2.X + aMove, aLns(aI).Pt2.Y + aRot)
                        End If
                    End If
                Next
                ReDim Preserve GetPolygonsInSection.Polygons(aFrom)
            End If
        Else
            GetPolygonsInSection = New sPolygons2D(0)
        End If
    End Function

    ''' <summary>
    ''' Projects the slab onto an elevation seen from inLine. The plan polygons are moved and
    ''' rotated into the line's frame, and the slab is drawn only when the lowest Y of their bounds
    ''' lies between 0 and inViewDepth. Consecutive points from polygon 1's GetVisiblePointsOnXAxis
    ''' form pairs, and each pair becomes a rectangle from OffsetZ - Thickness to OffsetZ; four
    ''' points give three rectangles at indices 1 to 3.
    ''' </summary>
    Public Function GetPolygonsInElevation(inLine As sLine2D, inViewDepth As Double) As sPolygons2D
        Dim aAngleDeg = inLine.AngleDeg
        Dim aLineLen = inLine.Length
        GetPolygonsInElevation = New sPolygons2D(0)

        Dim aBnds As New sBounds2D(0)
        GetPolygonsInElevation = GetPolygonsInPlan(True)
        If (GetPolygonsInElevation.Count > 0) Then
            GetPolygonsInElevation.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
            GetPolygonsInElevation.Rotate(aAngleDeg)
            GetPolygonsInElevation.UpdateBounds(aBnds)

            If (aBnds.MinY > 0) And (aBnds.MinY < inViewDepth) Then
                Dim aZMin As Double = OffsetZ - Thickness
                Dim aZMax As Double = OffsetZ
                Dim aPts As sPoints2D = GetPolygonsInElevation.Polygons(1).GetVisiblePointsOnXAxis
                Dim aCount = aPts.Count

                ' The array is rebuilt with upper bound aCount - 1 and filled from index 1; with
                ' no points the bound is -1, which gives an empty array, and nothing is drawn.
                GetPolygonsInElevation.Polygons = New sPolygon2D(aCount - 1) {}
                For aI = 1 To aCount - 1
                    GetPolygonsInElevation.Polygons(aI).MakeFromLineAlongX(New sLine2D(aPts(aI), aPts(aI + 1)), aZMin, aZMax, False)
                Next
            Else
                GetPolygonsInElevation = New sPolygons2D(0)
            End If
        Else
            GetPolygonsInElevation = New sPolygons2D(0)
        End If
    End Function

    ''' <summary>
    ''' Builds the rectangle for one cut segment between inZ1 and inZ2 through MakeFromLineAlongX;
    ''' GetPolygonsInSection calls it once per segment.
    ''' </summary>
    Private Function MakeSectionPolygonFromLine(inLine As sLine2D,
                                                inZ1 As Double, inZ2 As Double,
                                                Optional inIsHole As Boolean = False) As sPolygon2D
        MakeSectionPolygonFromLine = New sPolygon2D(5)
        MakeSectionPolygonFromLine.MakeFromLineAlongX(inLine, inZ1, inZ2, inIsHole)
    End Function

    ''' <summary>
    ''' Clips MidPlane with inPG and returns one copy of this outline per piece, each with that
    ''' piece as its MidPlane and every other field kept; when ClipPolygon yields no pieces, the
    ''' result has no items.
    ''' </summary>
    Public Function ClipByPolygon(inPG As sPolygon2D) As sSDSlabOutlines
        Dim aPGs As sPolygons2D = inPG.ClipPolygon(MidPlane)
        Dim aCount As Integer = aPGs.Count

        ClipByPolygon = New sSDSlabOutlines(aCount)
        For aI = 1 To aCount
            ClipByPolygon.Items(aI) = Duplicate()
            ClipByPolygon.Items(aI).MidPlane = aPGs.Polygons(aI)
        Next
    End Function

    Public ReadOnly Property PointCordList As String
        Get
            PointCordList = MidPlane.Points.PointCordList
        End Get
    End Property

    Public Sub UpdateBounds(ByRef inBounds As sBounds2D)
        MidPlane.UpdateBounds(inBounds)
    End Sub

    ''' <summary>
    ''' Reads child lines until inEndTag or the end of the file, matching tags without regard to
    ''' case and ignoring unknown ones. RCMaterialProps and MidPlane pass the file to their own
    ''' readers along with the matching end tag. Tags may arrive in any order.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As SelteVo.cXMLFile,
                       ByVal inEndTag As String) As Boolean
        Dim aTag As String

        Do While Not inFile.EOF
            inFile.ReadNextLine()
            aTag = inFile.TagText

            Select Case aTag
                Case "Caption"
                    Caption = inFile.ValString
                Case "RCMaterialProps"
                    MatProps.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "ModelID"
                    ModelID = inFile.ValString
                Case "GroupID"
                    GroupID = inFile.ValInteger

                Case "SectionType"
                    Try
                        ' SectionType is stored by name (see WriteToXML); a name that does not
                        ' parse falls back to Regular instead of stopping the read.
                        SectionType = CInt([Enum].Parse(GetType(RALDARENSlabSectionTypes), inFile.ValString))
                    Catch ex As Exception
                        SectionType = RALDARENSlabSectionTypes.Regular
                    End Try

                Case "MidPlane"
                    MidPlane = New sPolygon2D(0)
                    MidPlane.ReadFromXML(inFile, inFile.TagTextEnd)

                Case "SectionID"
                    SectionID = inFile.ValString
                Case "Thickness"
                    Thickness = inFile.ValDouble
                Case "OffsetZ"
                    OffsetZ = inFile.ValDouble

                Case inEndTag
                    Exit Do
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Writes the fields as child lines one tab deeper than the node, using the tags ReadFromXML
    ''' looks for; MidPlane is tagged "MidPlane" first so it reads back into the right field. An
    ''' XMLTag already set is kept, and inTag is used only when it is empty.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As SelteVo.cXMLFile,
                              ByVal inTabs As Integer, inTag As String) As Boolean

        If (XMLTag = "") Then
            XMLTag = inTag
        End If

        inFile.WriteNodeStart(XMLTag, inTabs)

        inFile.WriteValueLine("ModelID", ModelID, inTabs + 1)
        inFile.WriteValueLine("GroupID", GroupID, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("SectionType", SectionType.ToString, inTabs + 1)
        inFile.WriteValueLine("SectionID", SectionID, inTabs + 1)

        inFile.WriteValueLine("Thickness", DblToStr(Thickness), inTabs + 1)
        inFile.WriteValueLine("OffsetZ", DblToStr(OffsetZ), inTabs + 1)
        MatProps.WriteToXML(inFile, inTabs + 1, "RCMaterialProps")

        MidPlane.XMLTag = "MidPlane"
        MidPlane.WriteToXML(inFile, inTabs + 1)

        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function

    ''' <summary>
    ''' Reports equality only: when section type, thickness and group all match, the result is
    ''' whatever MidPlane.CompareTo returns; otherwise, or when obj is not this structure, it is
    ''' None. OffsetZ, the IDs and the caption play no part.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer _
              Implements IComparable.CompareTo
        CompareTo = ObjectCompareResults.None
        Try
            Dim aVal As sSDSlabOutline = obj
            If (aVal.SectionType = SectionType) AndAlso
                IsEqual(aVal.Thickness, Thickness) AndAlso
                (aVal.GroupID = GroupID) Then
                CompareTo = aVal.MidPlane.CompareTo(MidPlane)
            End If
        Catch ex As Exception

        End Try
    End Function
End Structure
