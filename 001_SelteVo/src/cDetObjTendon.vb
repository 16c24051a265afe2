' Models a post-tensioning tendon as a detailed object tied to a parent slab or mat, and turns its
' tendon data into drawings, XML and a 3D mesh. Assigning SDTendonObject stores the tendon data,
' takes its caption and rebuilds two base views: a developed elevation and a curve-point table.
' GenerateNewView sends each view to its builder, and both builders read mySDObj and measure
' levels from its DatumOffset. Saving writes the parent's ID and the tendon data, and loading
' resolves that ID against the slab submodel and then the mat submodel. GenerateRebarCage builds
' the 3D mesh once: the tendon curve as a bar plus jack and anchor solids placed at the curve
' ends.
Option Compare Text
Imports ZENLELIX3DE_SharedComponent

Public Class cDetObjTendon
    Inherits cDetailedObject

    ''' <summary>
    ''' Sets only the tag, class name and tendon member type. mySlab, mySDObj and the material
    ''' properties stay unset until they are assigned or read from XML.
    ''' </summary>
    Public Sub New()
        XMLTag = "DetObjTendon"
        ClassName = "DetObjTendon"
        MemberType = MemberTypes.Tendon
    End Sub

    ''' <summary>
    ''' The parent kept here supplies the slab section drawn under the elevation and the SlabID
    ''' written to XML.
    ''' </summary>
    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes, ByVal inParentSlab As cDetailedObject)
        XMLTag = "DetObjTendon"
        ClassName = "DetObjTendon"
        IDName = inIDName
        MemberType = inType
        mySlab = inParentSlab
        myMatProps = New sMatPropRC(0)
    End Sub

    ''' <summary>
    ''' Tendon data that every view builder, the XML writer and the 3D mesh read from.
    ''' </summary>
    Private mySDObj As sSDTendon
    Private mySlab As cDetailedObject
    Public Property SDTendonObject() As sSDTendon
        Get
            SDTendonObject = mySDObj
        End Get
        Set(ByVal value As sSDTendon)
            ' When ToBeDetailed is False the value is ignored, so the previous data, caption and
            ' views stay. Caption is set before DefineDefaultViews because the view names are
            ' built from it.
            If (ToBeDetailed = True) Then
                mySDObj = value
                Caption = mySDObj.Caption
                DefineDefaultViews()
                IsDetailed = True
                IsMaster = True
            End If
        End Set
    End Property

    Private Sub DefineDefaultViews()
        Dim zBounds3D As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim zLine3D As sLine3D
        Dim zPt As sPoint3D
        Dim xScale As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        ' The vertical scale is a fifth of the horizontal one; for example, a horizontal scale of
        ' 50 gives 10.
        Dim yScale As Double = xScale / 5
        Dim appPrefMain As sDetailingPrefMain = cAppDet.PrefMain
        Dim key As String = Caption
        Dim lViewCount As Integer = MyBase.BaseViews.Count

        ' Clearing first means that assigning the tendon again replaces the two views instead of
        ' adding more.
        MyBase.BaseViews.Clear()

        'New Base View: Elevation
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Tendon-" & key & ":" &
                                               "Developed Elevation", MemberDetViewTypes.ElvationTendonCurve, xScale, yScale, zBounds3D, zLine3D, zPt, "")
        ' The table view uses unit scales on both axes.
        MyBase.AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Tendon-" & key & ":" &
                                               "Curve Points", MemberDetViewTypes.TendonCurvePointsTable, 1, 1, zBounds3D, zLine3D, zPt, "")

        MyBase.myBaseViews.SetDetObject(Me)
    End Sub

    ''' <summary>
    ''' Always returns an empty 2D bounds, whatever the tendon's shape.
    ''' </summary>
    Public Overrides Function PlaneBounds() As sBounds2D
        Dim zBounds As New sBounds2D(0)
        Return zBounds
    End Function

    Public Overrides Function Bounds() As sBounds3D
        Dim zBounds As sBounds3D
        Return zBounds
    End Function
    ''' <summary>
    ''' View types other than the two tendon views are left untouched, and the result is OK in every
    ''' case.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Select Case inView.ViewType
            Case MemberDetViewTypes.ElvationTendonCurve
                GenerateElevationView(inView)
            Case MemberDetViewTypes.TendonCurvePointsTable
                GenerateCurvePointsView(inView)
            Case Else
        End Select
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Draws the tendon profile at unit scale over the developed slab section. X labels go above it
    ''' and net level labels below, with a vertical line from the datum to each point, a datum
    ''' gridline and a symbol at each end.
    ''' </summary>
    Private Function GenerateElevationView(inView As cDetBaseView) As FunctionResponse
        Dim vw2D As New sView2D("Test")
        Dim xs As Double = inView.ScaleX
        Dim ys As Double = inView.ScaleY

        Dim zB As New sBounds2D(0)

        Dim objView2D As sView2D = mySDObj.GenerateElevationView(1, 1)

        Dim slb As sSDSlabThicknessProfile = GetXSProfile(mySDObj.CLPlan)

        ' Each slab section polygon gets the SlabXS display tag.
        For pgn As Integer = 1 To slb.Polygons.Count
            slb.Polygons.Polygons(pgn).DispTag = RCDetViewItems.SlabXS.ToString
        Next

        ' zB starts from sBounds2D(0) and grows with the slab polygons. When there are none it
        ' stays invalid, and the tendon points alone set it below.
        slb.Polygons.UpdateBounds(zB)

        Dim nPline As sPoints2D = objView2D.Plines(1).Points

        nPline.RemoveDuplicates(12)


        If zB.IsValid = False Then
            zB = New sBounds2D(0)
            nPline.UpdateBounds(zB)
        End If

        ' The labelled branch runs when either the slab or the tendon gave valid bounds; the other
        ' branch draws only the ordinate lines and the datum.
        If zB.IsValid = True Then
            objView2D.Areas.Add(slb.Polygons)
            ' Labels sit 2 units beyond the extents. For example, with MaxY 10 and MinY 0, the x
            ' labels are at y 12 and the level labels at y -2, all rotated 90.
            Dim yo As Double = zB.MaxY + 2
            For pt As Integer = 1 To nPline.Count
                Dim xC As Double = nPline(pt).X

                Dim zPt2 As New sPoint2D(xC, yo)
                Dim str As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(xC, DataTypes.Length)
                Dim zTB As New sTextBox(str, zPt2, 90)
                zTB.DisplayTag = RCDetViewItems.TendonEleCordX.ToString
                objView2D.Annotations.Add(zTB)
            Next
            yo = zB.MinY - 2
            For pt As Integer = 1 To nPline.Count
                Dim xC As Double = nPline(pt).X
                ' The level is measured from the datum: Y 8.5 with DatumOffset 2 is shown as 6.5,
                ' the same value the points table shows.
                Dim netY As Double = (nPline(pt).Y - mySDObj.DatumOffset)

                Dim zPt2 As New sPoint2D(xC, yo)
                Dim str As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(netY, DataTypes.XSSize)
                Dim zTB As New sTextBox(str, zPt2, 90)

                zTB.DisplayTag = RCDetViewItems.TendonEleCordy.ToString
                objView2D.Annotations.Add(zTB)
                'draw a line from Datum and y ordinate 
                Dim zL As New sLine2D(xC, mySDObj.DatumOffset, xC, nPline(pt).Y)
                zL.DispTag = RCDetViewItems.SlabOL.ToString
                objView2D.Lines.Add(zL)
            Next

            Dim zLine As New sLine2D(0, yo - 6, 1, yo - 6)
            zLine.DispTag = RCDetViewItems.Ghost.ToString
            objView2D.Lines.Add(zLine)
            ' The datum gridline lies at DatumOffset and runs from 12 before the first point to 12
            ' past the last.
            zLine = New sLine2D(nPline(1).X - 12, mySDObj.DatumOffset, nPline(nPline.Count).X + 12, mySDObj.DatumOffset)
            zLine.DispTag = RCDetViewItems.GridLine.ToString
            objView2D.Lines.Add(zLine)
            vw2D.Add(objView2D)
        Else
            For pt As Integer = 1 To nPline.Count
                'draw a line from Datum and y ordinate
                Dim xC As Double = nPline(pt).X
                Dim zL As New sLine2D(xC, mySDObj.DatumOffset, xC, nPline(pt).Y)
                zL.DispTag = RCDetViewItems.SlabOL.ToString
                objView2D.Lines.Add(zL)
            Next
            Dim zLine As New sLine2D(nPline(1).X - 12, mySDObj.DatumOffset, nPline(nPline.Count).X + 12, mySDObj.DatumOffset)
            zLine.DispTag = RCDetViewItems.GridLine.ToString
            objView2D.Lines.Add(zLine)
            vw2D.Add(objView2D)
        End If

        ' Each end symbol lies on its end segment, facing inward: the start uses points 1 to 2,
        ' and the end uses the last point to the one before it.
        Dim totCY As Integer = nPline.Count
        Dim ancHorS As New sSymbol2D
        Dim ancHore As New sSymbol2D
        ' A start or end type other than Jack or Anchor leaves a blank symbol, which is still
        ' tagged and added.
        Select Case mySDObj.StartType
            Case DetTendonEndTypes.Jack


                ancHorS = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(nPline(1), nPline(2)))

            Case DetTendonEndTypes.Anchor
                ancHorS = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(nPline(1), nPline(2)))

            Case Else
        End Select
        Select Case mySDObj.EndType
            Case DetTendonEndTypes.Jack

                ancHore = New sSymbol2D(Symbol2DTypes.TendonJack, "", New sLine2D(nPline(totCY), nPline(totCY - 1)))

            Case DetTendonEndTypes.Anchor
                ancHore = New sSymbol2D(Symbol2DTypes.TendonAnchor, "", New sLine2D(nPline(totCY), nPline(totCY - 1)))

            Case Else
        End Select

        ancHorS.DisplayTag = RCDetViewItems.TendonEnds.ToString
        ancHore.DisplayTag = RCDetViewItems.TendonEnds.ToString

        ' Both end symbols are stretched by 1.25 vertically.
        ancHorS.ScaleY = 1.25
        ancHore.ScaleY = 1.25

        ' The end symbols go on the outer view, not on objView2D.
        vw2D.Annotations.Add(ancHorS)
        vw2D.Annotations.Add(ancHore)
        vw2D.FinalizeView()
        vw2D.Scale(1, 1)


        vw2D.Caption.MainText = inView.Caption
        vw2D.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString

        inView.IsGenerated = True
        inView.View2D = vw2D

    End Function

    ''' <summary>
    ''' mySlab is a cDetObjSlabRC or a cDetObjMatRC; without either the profile is empty, and the
    ''' elevation shows the tendon alone.
    ''' </summary>
    Private Function GetXSProfile(inPL As sPolyLine2D) As sSDSlabThicknessProfile
        Dim slabRC As cDetObjSlabRC = TryCast(mySlab, cDetObjSlabRC)
        If slabRC Is Nothing = False Then
            Dim sdo As sSDSlabObject = slabRC.SDSlabObject
            ' Once the intermediate points are removed, each remaining straight run of the plan
            ' path gives one section.
            inPL.RemoveIntermediatePoints()
            Dim tExt As Integer = inPL.Points.Count
            Dim totLen As Double = 0
            Dim xs As New sSDSlabThicknessProfile
            ' Each segment's section is shifted right by the total length of the earlier segments,
            ' so the sections join along the developed length. For example, segments of 10 and 6
            ' put the second section at x 10.
            For pt As Integer = 1 To tExt - 1
                Dim zLL As New sLine2D(inPL.Points(pt), inPL.Points(pt + 1))
                Dim x As sSDSlabThicknessProfile = sdo.GetSlabSectionThicknessProfile(zLL, True, False, False, False)
                x.Move(totLen, 0)
                xs.Add(x)
                totLen += zLL.Length
            Next

            Return xs

        Else

            Dim matRC As cDetObjMatRC = TryCast(mySlab, cDetObjMatRC)
            If matRC Is Nothing Then Return New sSDSlabThicknessProfile
            Dim sdo As sSDSlabObject = matRC.SDSlabObject
            inPL.RemoveIntermediatePoints()
            Dim tExt As Integer = inPL.Points.Count
            Dim totLen As Double = 0
            Dim xs As New sSDSlabThicknessProfile
            For pt As Integer = 1 To tExt - 1
                Dim zLL As New sLine2D(inPL.Points(pt), inPL.Points(pt + 1))
                Dim x As sSDSlabThicknessProfile = sdo.GetSlabSectionThicknessProfile(zLL, True, False, False, False)
                x.Move(totLen, 0)
                xs.Add(x)
                totLen += zLL.Length
            Next

            Return xs
        End If
    End Function

    ''' <summary>
    ''' Tabulates every elevation point as serial number, distance and net level, and splits the
    ''' table into side-by-side parts when it is taller than the drawing allows.
    ''' </summary>
    Private Function GenerateCurvePointsView(inView As cDetBaseView) As FunctionResponse
        Dim vw2D As New sView2D(inView.Caption)

        Dim nPLine As sPolyLine2D = mySDObj.GenerateElevationPline(1, 1)
        Dim cntnos As Integer = nPLine.Points.Count
        ' There is one header row plus one row per point. With no points, len is raised to 2 so
        ' the table still has a body row.
        Dim len As Integer = cntnos + 1
        If len = 1 Then len = 2
        Dim wid As Integer = 3

        ' The height is 0.23 per row plus 0.5. For example, 20 points give 21 rows and a height of
        ' 5.33.
        Dim tabHt As Double = (len * 0.23) + 0.5
        ' The limit is the drawing's net height less 3.
        Dim maxTabHt As Double = (cAppDet.PrefMain.Drg.Setup.GetNetHeight) - 3
        Dim tabWidth As Double = 3
        Dim hunit1 As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQLength, True)
        Dim hunit2 As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQWPerL, True)
        Dim hunit3 As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQWeight, True)

        Dim tabTopFormat As String = "1111"

        ' The table is created with len rows and wid (3) columns, which must match the
        ' DefineColumn and DefineRow calls below.
        Dim zTable As New cGrEntTable(0, 0, tabWidth, tabHt, len, wid, True, True, True, tabTopFormat)
        zTable.HeaderLines = 1
        Dim rowN As Integer

        rowN = 1

        With zTable
            .UseAllCapText = False
            .Caption = inView.Caption
            .BorderFormat = New sDrawProperties(System.Drawing.Color.Black, 2)

            .DefineColumn(1, 0.7, "Sr. No", HorAlignTypes.Mid)
            .DefineColumn(2, 1, "Distance-X", HorAlignTypes.Left)
            .DefineColumn(3, 1, "Level", HorAlignTypes.Left)

            .DefineRow(rowN, 1.25, VerAlignTypes.Mid, New String() {"Sr. No.", "Distance-X", "Level"})
            .SetRowFormat(rowN, System.Drawing.Color.Black, System.Drawing.Color.White, 10, True, False, VerAlignTypes.Mid, False)
            Dim lact As sDetAppActivation = cAppDet.DetActivation

            For cnt As Integer = 1 To cntnos
                Dim xc As Double = nPLine.Points(cnt).X
                Dim PrintstringA As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(xc, DataTypes.Length)
                Dim netY As Double = nPLine.Points(cnt).Y - mySDObj.DatumOffset
                Dim PrintstringB As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(netY, DataTypes.XSSize)
                ' Data rows start at row 2, so point cnt fills row cnt+1. X is converted as a
                ' Length and the level as an XSSize, as in the elevation labels.
                .DefineRow(cnt + 1, 0.5, VerAlignTypes.Mid, New String() {cnt.ToString, PrintstringA, PrintstringB})
            Next
        End With

        ' The table carries the view caption itself, so the view's own caption is hidden.
        vw2D.Caption.Visible = False
        Dim nObjTables As Integer

        If tabHt > maxTabHt Then
            Dim zTextTable As sTextTable
            zTextTable = zTable.TextTable
            ' For example, tabHt 12 and maxTabHt 5 give 3 tables, each placed tabWidth + 0.5 = 3.5
            ' further right.
            nObjTables = Math.Ceiling(tabHt / maxTabHt)
            ' SplitEqually cuts the rows into nObjTables parts, which the loop below shifts
            ' sideways.
            Dim zTables As sTextTables = zTextTable.SplitEqually(nObjTables)
            For cnt As Integer = 1 To zTables.Count
                zTables.Tables(cnt).TransLocal.Dx = (cnt - 1) * (tabWidth + 0.5)
                zTables.Tables(cnt).Border.X1 = (cnt - 1) * (tabWidth + 0.5)
                vw2D.Tables.Add(zTables.Tables(cnt))
            Next
        Else
            vw2D.Tables.Add(zTable.TextTable)
        End If
        ' The entity list and bounds are refreshed after the tables are added, so they include
        ' them.
        vw2D.UpdateEntitiesList()
        vw2D.ComputeBounds()

        inView.View2D = vw2D
    End Function

    ''' <summary>
    ''' SlabID is written only when a parent exists. The tendon data follows under the SDTendon tag.
    ''' </summary>
    Protected Overrides Sub WriteLocalObjectsToXML(ByRef inFile As cXMLFile, inTabs As Integer)
        With inFile
            If (mySlab Is Nothing = False) Then
                .WriteValueLine("SlabID", mySlab.IDName, inTabs + 0)
            End If
            mySDObj.WriteToXML(inFile, inTabs + 0, "SDTendon")
        End With
    End Sub

    ''' <summary>
    ''' Reads lines until inEndTag or end of file. Option Compare Text makes the tag matches
    ''' case-insensitive.
    ''' </summary>
    Protected Overrides Sub ReadLocalObjectsFromXML(ByRef inFile As cXMLFile, inEndTag As String)
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "SlabID"
                    ' Any exception from the lookup is swallowed, and mySlab stays as it was.
                    Try
                        Dim strID As String = inFile.ValString
                        ' The slab submodel is searched, then the mats; when neither holds the ID,
                        ' mySlab keeps its previous value.
                        Dim xSC As cDetailedObject = cAppDet.DetModel(DetModelTypes.Slabs).DetObjects.FindByIDName(strID)
                        If xSC Is Nothing Then xSC = cAppDet.DetModel(DetModelTypes.Mats).DetObjects.FindByIDName(strID)
                        If xSC Is Nothing = False Then
                            mySlab = xSC
                        End If
                    Catch ex As Exception
                    End Try
                Case "SDTendon"
                    ' The tendon data reads its own lines up to the end tag of the SDTendon
                    ' element.
                    mySDObj.ReadFromXML(inFile, inFile.TagTextEnd)
                ' At the closing tag the member type is reset to Tendon when ToBeDetailed is True,
                ' and IsRebarGenerated is cleared.
                Case inEndTag
                    If ToBeDetailed = True Then
                        MemberType = MemberTypes.Tendon
                    End If
                    IsRebarGenerated = False
                    Exit Sub
                Case Else

            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Both getters return the global mesh, which Generate3DView fills through Transform.
    ''' </summary>
    Public Overrides Function GetRebarCage() As sRebarPlines3D
        Return myMeshGlobal.Rebars
    End Function

    Public Overrides Function GetConcreteSurfaces() As sGMAreas
        Return myMeshGlobal.Quads
    End Function

    ''' <summary>
    ''' The myHas3DView guard means the mesh is built once; later calls change nothing.
    ''' </summary>
    Public Overrides Function GenerateRebarCage() As FunctionResponse
        'if 3D model has not been generated, then do so
        If myHas3DView = False Then
            Generate3DView()
            IsDetailed = True
            IsRebarGenerated = True
        End If
    End Function

    ''' <summary>
    ''' Wraps the tendon curve as a single tendon bar, adds the end-device surfaces and stores both
    ''' in the local mesh before Transform sets the global one.
    ''' </summary>
    Private Function Generate3DView() As FunctionResponse
        myMeshLocal.Initialize()

        Dim oPlines As New sRebarPlines3D(1)

        Dim Mod3DScale As Double = my3DModelScale
        ' The curve's Factor of 1.25 also becomes the bar diameter before the whole set is scaled
        ' by the model scale.
        mySDObj.Curve3D.Factor = 1.25
        oPlines.Items(1).PLine = mySDObj.Curve3D
        oPlines.Items(1).MembType = Rebar3DMemberType.Tendon
        ReDim oPlines.Items(1).ModelMembID(1)
        oPlines.Items(1).ModelMembID(1) = mySDObj.ModelID
        oPlines.Items(1).DetMembID = mySDObj.IDName
        oPlines.Items(1).Dia = oPlines.Items(1).PLine.Factor
        oPlines.Items(1).ModelMembIDCount = 1
        oPlines.Scale(Mod3DScale, Mod3DScale, Mod3DScale)

        'get components of rebar cage and concrete surfaces for 3D view
        Dim oSurfaces As sGMAreas = GenerateConcsurfacesIn3D()

        'save local and global rebar cage and concrete surfaces
        myMeshLocal.Initialize()
        myMeshLocal.AddRebars(oPlines.Items)
        myMeshLocal.AddQuads(oSurfaces.Areas)
        Transform()    'set global mesh variable
        myHas3DView = True
    End Function

    ''' <summary>
    ''' End devices are built only when the curve has more than two points; otherwise the result is
    ''' empty.
    ''' </summary>
    Private Function GenerateConcsurfacesIn3D() As sGMAreas
        Dim conAreas As New sGMAreas(0)
        Dim tCnt As Integer
        tCnt = mySDObj.Curve3D.Points.Count

        If tCnt > 2 Then
            Dim oJackView As sGMAreas = Get3DJackView()
            Dim oAnchorView As sGMAreas = Get3DAnchorView()

            ' zLS points from the first point into the curve, and zLE points from the last point
            ' back along it.
            Dim zLS As New sGMLine(mySDObj.Curve3D.Points(1), mySDObj.Curve3D.Points(2))
            Dim zLE As New sGMLine(mySDObj.Curve3D.Points(tCnt), mySDObj.Curve3D.Points(tCnt - 1))
            Dim nNVec As sVector3 = zLS.ToVector
            nNVec.Normalize()
            ' The rotation turns global Z onto the end segment's direction, so each device, built
            ' along Z, lines up with the tendon before it is moved to the end point.
            Dim x As sMatrix = mVectors.GetMatrixForGlobalZToVector(nNVec)
            oJackView.TransformByMatrix(x)
            oJackView.Move(zLS.Pt1.X, zLS.Pt1.Y, zLS.Pt1.Z)
            conAreas.AddAreas(oJackView)

            nNVec = zLE.ToVector
            nNVec.Normalize()
            x = mVectors.GetMatrixForGlobalZToVector(nNVec)
            oAnchorView.TransformByMatrix(x)
            oAnchorView.Move(zLE.Pt1.X, zLE.Pt1.Y, zLE.Pt1.Z)
            conAreas.AddAreas(oAnchorView)
        End If

        Return conAreas
    End Function

    ''' <summary>
    ''' Jack: a 4 by 4 plate one unit deep in negative Z, plus a cone 1.5 wide and 9 long, shifted
    ''' 4.5 along Z. The whole set is tagged "Jack".
    ''' </summary>
    Private Function Get3DJackView() As sGMAreas
        Dim oSurfaces As New sGMAreas(0)
        Dim bS As Double = 4
        Dim bC As Double = (bS - 1) / 2
        Dim zT As Double = 9

        Dim bPlate As New sGMSolid
        bPlate.MakeCube()
        bPlate.Scale(bS, bS, -1)
        oSurfaces.AddAreas(bPlate.Faces)

        Dim jackDev As New sGMSolid
        jackDev.MakeCone(2, 16)
        jackDev.Scale(bC, bC, -zT)
        jackDev.Move(0, 0, zT / 2)
        oSurfaces.AddAreas(jackDev.Faces)
        oSurfaces.AssignDispTag("Jack")

        Return oSurfaces
    End Function

    ''' <summary>
    ''' Anchor: the same 4 by 4 plate, plus a wider, shorter cone 3 wide and 3 long, shifted 1.5
    ''' along Z. The whole set is tagged "Anchor".
    ''' </summary>
    Private Function Get3DAnchorView() As sGMAreas
        Dim oSurfaces As New sGMAreas(0)
        Dim bS As Double = 4 'large size
        Dim bC As Double = (bS - 1)
        Dim zT As Double = 3

        Dim bPlate As New sGMSolid
        bPlate.MakeCube()
        bPlate.Scale(bS, bS, -1)
        oSurfaces.AddAreas(bPlate.Faces)

        Dim jackDev As New sGMSolid
        jackDev.MakeCone(1, 16)
        jackDev.Scale(bC, bC, -zT)
        jackDev.Move(0, 0, zT / 2)
        oSurfaces.AddAreas(jackDev.Faces)
        oSurfaces.AssignDispTag("Anchor")

        Return oSurfaces
    End Function

End Class
