' Builds the drawing views for a stack of columns held in an sEDColumnStackHRS. Assigning
' SDColumnObject creates the default base views: elevation views that split the columns to fit the
' page height, and one section view. Later, GenerateNewView turns each base view into 2D geometry.
' An elevation view reads its column numbers from the view's Tag, and the section view reads its
' column number from IDTag. Option Compare Text makes the string comparisons below
' case-insensitive, including the self-exclusion check in GetSimilarDetObjIDs.
Option Compare Text

Public Class cDetObjColumnStackHRS
    Inherits cDetObjectColumn
    Public Sub New()
        MyBase.New()
        XMLTag = "DetObjColumnStackHRS"
        ClassName = "DetObjColumnStackHRS"
    End Sub
    ''' <summary>
    ''' Sets the same tags as the parameterless constructor, plus the identity and member type.
    ''' </summary>
    Public Sub New(inIDName As String, inType As MemberTypes)
        MyBase.New()
        XMLTag = "DetObjColumnStackHRS"
        ClassName = "DetObjColumnStackHRS"
        IDName = inIDName
        MemberType = inType
    End Sub

    Dim mySDObj As sEDColumnStackHRS
    ''' <summary>
    ''' Assigning this creates the default views and sets IsDetailed from ToBeDetailed. It must be
    ''' set before GenerateNewView or Bounds, because both dereference mySDObj.
    ''' </summary>
    Public Property SDColumnObject As sEDColumnStackHRS
        Get
            Return mySDObj
        End Get
        Set(value As sEDColumnStackHRS)
            mySDObj = value
            DefineDefaultViews()
            IsDetailed = ToBeDetailed
        End Set
    End Property
    Private Sub DefineDefaultViews()
        Dim ip As New sPoint3D()
        Dim il As New sLine3D
        Dim ib As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim ivn As String
        Dim isc As Double
        Dim isz As Double

        '-----------------------------------------
        '1. Elevation Views
        '......Defines different elevation views based on page height and the heights
        '......of the columns in the member. 
        '-----------------------------------------
        isc = cAppDet.PrefMain.Memb.ColumnHRS.DefScales.ScaleX
        ' Elevation views use the same scale on both axes, and column heights are divided by it to
        ' compare them with the page. The usable page height is the net drawing height reduced by
        ' a fixed 4.
        isz = isc
        Dim ipgh As Double = cAppDet.PrefMain.Drg.Setup.GetNetHeight()
        ipgh -= 4

        Dim ivnHgt As Double
        Dim ncols As Integer = mySDObj.Columns.Count()

        Dim iidx As Integer = 0
        If (ncols > 0) Then
            ' If the whole stack does not fit, the first view is named with a "-1" suffix because
            ' more views will follow. Otherwise it gets the plain ":Elevation" name.
            If (mySDObj.Height() / isz > ipgh) Then
                ivn = cString.FormatText(Caption) + ":Elevation-1"
            Else
                ivn = cString.FormatText(Caption) + ":Elevation"
            End If
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), ivn, MemberDetViewTypes.Elevation, isc, isz, ib, il, ip, "")
            ' iidx is the BaseViews index of the current elevation view and starts at 0 for the
            ' first one added. Columns are indexed from 1 to ncols.
            BaseViews.Item(iidx).Tag = "1"
            ivnHgt = mySDObj.Columns(1).Height() / isz
            ' Tag holds the 1-based column numbers in this view, separated by spaces. Each column
            ' adds its scaled height to a running total. When the total reaches the usable page
            ' height, a new view starts and the total restarts at that column's height. For example, with 25
            ' usable and scaled heights 10, 10, 10, the tags are "1 2" and "3".
            For i = 2 To ncols
                ivnHgt += mySDObj.Columns(i).Height() / isz
                If (ivnHgt < ipgh) Then
                    BaseViews.Item(iidx).Tag += " " + i.ToString
                Else
                    ' The suffix is taken before iidx is incremented, so the second view is "-2",
                    ' the third "-3", and so on.
                    ivn = cString.FormatText(Caption) + ":Elevation-" + (iidx + 2).ToString
                    AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), ivn, MemberDetViewTypes.Elevation, isc, isz, ib, il, ip, "")
                    ivnHgt = mySDObj.Columns(i).Height() / isz
                    iidx += 1
                    BaseViews.Item(iidx).Tag = i.ToString
                End If
            Next
        End If

        '-----------------------------------------
        '2. Section view
        '-----------------------------------------

        isc = cAppDet.PrefMain.Memb.ColumnHRS.DefScales.ScaleXsX
        isz = isc
        ' The section view gets a fixed reference point of (500, 600, 0) and its own section
        ' scale.
        ip = New sPoint3D(500, 600, 0)
        ib = New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim ic As Integer = mySDObj.Columns.Count()

        Dim ibv As cDetBaseView = Nothing
        ' The loop runs once, so only one section view is created. Its IDTag "1" later tells
        ' GenerateSectionView to draw column 1.
        For i = 1 To 1
            Dim inm As String = CStr(i)

            ivn = cString.FormatText(Caption) + ":" + cAppDet.PrefMain.Memb.ColumnHRS.DefScales.GetSectionCaption(i)
            ibv = AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), ivn, MemberDetViewTypes.Section, isc, isz, ib, il, ip, "")
            ibv.IDTag = inm
        Next
        ' Runs after all views are added so that the collection refers back to this object.
        myBaseViews.SetDetObject(Me)
    End Sub
    ''' <summary>
    ''' Table views produce nothing, and the response is OK for every view type.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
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
        Dim ivw As New sView2D("Test")

        Dim isx As Double = inView.ScaleX
        Dim isz As Double = inView.ScaleY

        Dim ncols As Integer = mySDObj.Columns.Count
        Dim ilen As Double = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits

        Dim ipt As sPoint2D
        Dim ivpt As New sPoint3D()

        Dim iheight As Double = 0

        Dim idls As New sDimLines2D
        Dim islb As New sLines2D
        Dim ilbl As New sAnnotations2D

        Dim ilpref As sLine2D = Nothing
        ' The Tag written by DefineDefaultViews, for example "1 2", is split back into column
        ' numbers. Only those columns are drawn in this view.
        Dim ivnl() As String = CStr(inView.Tag).Split(" ".ToCharArray)
        Dim iub As Integer = ivnl.GetUpperBound(0)
        If (ncols > 0) Then
            ivpt = mySDObj.CLine.Pt1
            ipt = mySDObj.CLine.Pt1.ToPoint2D()
            ' The reference line is 200 units wide, centred on the first point of the stack's
            ' centre line and 1 unit below it. Each column's elevation polygons are built against
            ' it.
            ilpref = New sLine2D(ipt.X - 100, ipt.Y - 1, ipt.X + 100, ipt.Y - 1)
        End If
        For i = 1 To ncols
            For j = 0 To iub
                ' Every column is tested against every Tag entry, so a column is drawn only if its
                ' number appears in this view's list.
                If (CInt(ivnl(j)) = i) Then
                    Dim ipg As sPolygons2D
                    Dim ibd As sBounds2D
                    ipg = mySDObj.Columns(i).GetPolygonsInElevation(ilpref, 24)
                    ipg.AssignDispTag(RCDetViewItems.ColumnEle.ToString())
                    ibd = New sBounds2D
                    ' Bounds are measured before the polygons are shifted by Zoffset. That is why
                    ' iheight is added to the Y values below.
                    ipg.UpdateBounds(ibd)
                    iheight = mySDObj.Columns(i).Zoffset
                    ipg.Move(0, iheight)
                    ivw.Areas.Add(ipg)

                    'a. Add dimension line for the section

                    Dim ix1 As Double
                    Dim iy1 As Double
                    Dim ix2 As Double
                    Dim iy2 As Double
                    ' The dimension line is vertical and sits ilen left of the column. It spans
                    ' the column's shifted height, and its label is that length in work units.
                    ix1 = ibd.MinX - ilen
                    iy1 = ibd.MinY + iheight
                    ix2 = ibd.MaxX
                    iy2 = ibd.MaxY + iheight
                    Dim imsg As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(Math.Abs(iy2 - iy1), DataTypes.Length)
                    idls.Add(New sDimLine2D(imsg, ix1, iy1, ix1, iy2) With {
                        .DispTag = RCDetViewItems.ColumnDim.ToString
                    })

                    'b. Add story levels

                    Dim ihgt As Double = cApp.CurrentTextSizeInInch
                    ' The level line is drawn at the column's story elevation, not at its Zoffset.
                    iy1 = cAppDet.DetModel.StoryElevation(mySDObj.Columns(i).StoryID)

                    imsg = cAppDet.DetModel.StoryName(mySDObj.Columns(i).StoryID)
                    ' The label width is estimated as text size × 0.9 × ScaleX per character,
                    ' using at least 8 characters. For example, text size 0.1 at scale 50 gives
                    ' 4.5 per character, so a name "L2" still gets 36. The line then runs from 36
                    ' left of the dimension line up to it.
                    ihgt *= (inView.ScaleX * 0.9)
                    Dim iln As Integer = 0
                    If Not String.IsNullOrEmpty(imsg) Then
                        iln = imsg.Length
                    End If
                    iln = Math.Max(iln, 8)
                    ix1 -= ihgt * iln
                    ix2 = ix1 + ihgt * iln
                    Dim islvl As New sLine2D(ix1, iy1, ix2, iy1)
                    islvl.DispTag = RCDetViewItems.WallEle.ToString
                    islb.Add(islvl)
                    ' The same sTextBox object is added for the story name, then given the
                    ' elevation text, midpoint and StoryLevel tag, and added again.
                    Dim itx As New sTextBox(imsg, islvl.GetMidPoint, 0)
                    itx.DisplayTag = RCDetViewItems.StoryID.ToString
                    ilbl.Add(itx)
                    itx.Text = "(EL. " + cApp.WorkUnits.ConvertUnitAndFormatNumber(iy1, DataTypes.Length) + ")"
                    itx.RefPoint = islvl.GetMidPoint()
                    itx.DisplayTag = RCDetViewItems.StoryLevel.ToString
                    ilbl.Add(itx)

                    Dim isb As New sSymbol2D(Symbol2DTypes.LevelSymbol, "", islvl)
                    isb.DisplayTag = RCDetViewItems.ColumnDim.ToString
                    ilbl.Add(isb)

                    'c. Add section cuts.. just once per elevation..

                    If (i = 1) Then
                        ix1 = ibd.MinX - ilen / 2
                        iy1 = ibd.MinY + iheight + ibd.Height() / 2
                        ix2 = ibd.MaxX + ilen
                        iy2 = iy1

                        Dim ilsc As New sLine2D(ix1, iy1, ix2, iy2)
                        Dim svnID As String = ""
                        ' The cut points to the first Section base view found, or to an empty ID
                        ' if there is none.
                        For k = 0 To myBaseViews.Count - 1
                            If (myBaseViews.Item(k).ViewType = MemberDetViewTypes.Section) Then
                                svnID = myBaseViews.Item(k).IDName
                                Exit For
                            End If
                        Next
                        Dim icolname As String = cAppDet.PrefMain.Memb.ColumnHRS.DefScales.GetSectionName(1)
                        Dim ictp As New sSectionCut2D(icolname, DetModelTypes.ColumnsHRS, svnID, ilsc) With {
                        .DisplayTag = RCDetViewItems.SectionMarkCol.ToString()
                    }
                        ivw.Annotations.Add(ictp)
                    End If
                End If
            Next
        Next
        ' The dimension lines, level lines and labels from all drawn columns are added once, after
        ' the loop.
        ivw.DimLines.Add(idls)
        ivw.Lines.Add(islb)
        ivw.Annotations.Add(ilbl)
        '...caption
        ivw.Caption.MainText = inView.Caption
        ivw.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString

        ' The finished geometry is stored on the base view passed in.
        inView.View2D = ivw
    End Function
    Private Function GenerateSectionView(inView As cDetBaseView) As FunctionResponse
        Dim ivw As New sView2D("Test")
        Dim isc As Integer = mySDObj.Columns.Count()
        ' IDTag holds the 1-based column number set in DefineDefaultViews.
        Dim icolid As Integer = CInt(inView.IDTag)

        Dim isx As Double = inView.ScaleX
        Dim isz As Double = inView.ScaleY

        'a. Get the section
        Dim mybv As cDetBaseView = Nothing
        Dim id As sEDColumnHRS
        id = mySDObj.Columns(icolid)
        Dim ipgs As sPolygons2D = id.XSection.GetPolygons(True)
        ipgs.AssignDispTag(RCDetViewItems.ColumnXS.ToString())
        ivw.Areas.Add(ipgs)
        Dim ibds As New sBounds2D(0)
        ipgs.UpdateBounds(ibds)

        'c. Add dimension line (for each column)
        id = mySDObj.Columns(icolid)
        ' The cross-section supplies its own dimension lines, using offsets of 6 and 6.
        Dim ildc As sDimLines2D = id.XSection.GetDimLines(6, 6)
        ildc.AssignDispTag(RCDetViewItems.ColumnDimXS.ToString)
        ivw.DimLines.Add(ildc)
        ' This line runs 6 below and 6 beyond the section bounds. Its midpoint is both stored as a
        ' view point and used to anchor the label.
        Dim slow As New sLine2D(ibds.MinX - 6, ibds.MinY - 6, ibds.MaxX + 6, ibds.MinY - 6)
        ivw.Points.Add(slow.GetMidPoint)

        'd. Numbers used in labelling the... labels...
        Dim inm As String
        ' The label text is the cross-section's IDName.
        inm = mySDObj.Columns(icolid).XSection.IDName
        Dim itext As New sTextBox(inm, slow.GetMidPoint, 0)
        itext.DisplayTag = RCDetViewItems.BeamNo.ToString
        ivw.Annotations.Add(itext)

        ivw.Caption.MainText = inView.Caption
        ivw.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = ivw
    End Function

    ''' <summary>
    ''' Only a master object returns a list. Its SimilarList is split on commas, empty entries are
    ''' dropped, and its own IDName is dropped unless inIncludeSelf is set. If the list is not
    ''' zero-based, index 0 is left empty. For example, "A,B,C" with self "B" gives {"A","C"} when
    ''' zero-based and {Nothing,"A","C"} otherwise. Anything else returns Nothing.
    ''' </summary>
    Public Overrides Function GetSimilarDetObjIDs(inZeroBased As Boolean, Optional inIncludeSelf As Boolean = False) As String()
        Dim istr As String
        Dim txt() As String

        If (mySDObj.IsMaster) Then
            istr = mySDObj.SimilarList
            If (istr <> "") Then
                txt = istr.Split(",".ToCharArray)
                If (txt IsNot Nothing) Then
                    Dim iub As Integer = txt.GetUpperBound(0)
                    Dim ioffst As Integer
                    ' Starting iidx at -1 puts the first item at index 0, and starting it at 0
                    ' puts the first item at index 1. The array is sized for every entry plus that
                    ' offset.
                    If (inZeroBased) Then ioffst = -1 Else ioffst = 0
                    Dim ilst(iub + ioffst + 1) As String
                    Dim iidx As Integer = ioffst
                    For i = 0 To iub
                        If (txt(i) <> "") Then
                            If (inIncludeSelf) Then
                                iidx += 1
                                ilst(iidx) = txt(i)
                            Else
                                If (txt(i) <> mySDObj.IDName) Then
                                    iidx += 1
                                    ilst(iidx) = txt(i)
                                End If
                            End If
                        End If
                    Next
                    ' Trims the array to the last filled slot. If every entry was skipped in
                    ' zero-based mode, iidx is -1 and the result is an empty array.
                    ReDim Preserve ilst(iidx)
                    Return ilst
                Else
                    Return Nothing
                End If
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The bounds are built from the two end points of the stack's centre line.
    ''' </summary>
    Public Overrides Function Bounds() As sBounds3D
        Dim ipln As sLine3D

        ipln = mySDObj.CLine
        Return New sBounds3D(ipln.Pt1.X, ipln.Pt1.Y, ipln.Pt1.Z, ipln.Pt2.X, ipln.Pt2.Y, ipln.Pt2.Z)
    End Function
End Class
