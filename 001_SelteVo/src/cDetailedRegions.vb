' Holds 2D layout pieces for hardcoded slab detailing: collections of views and grid cells, and
' waffle-slab detail regions whose ribs become section lines, section polygons and plan bar
' callouts. The collections here leave index 0 unused and report Count as the array's upper bound,
' and a single-item Add grows the array by one slot with ReDim Preserve. ScaleToFitRectangle and
' Draw2D both do nothing while a cell view's ScaleX is zero, and a fit stores the applied X scale
' there. DrawImage reads the cell's image file again on each call. Cells round-trip through XML
' with WriteToXML and ReadFromXML, and Option Compare Text makes the reader's tag matching
' case-insensitive.
Option Compare Text
Imports System.Drawing

#Region "Hardcoded Slabs/Rafts Functionality"
#Region "Views2D Structures"
Public Structure sViews2D
    Dim Items() As sView2D
    ''' <summary>
    ''' Count is the upper bound of a 1-based array, so it equals the number of views. When the
    ''' array is Nothing it is first created with only the unused slot 0, so Count returns 0 and a
    ''' later Add appends at index 1.
    ''' </summary>
    Public Function Count() As Integer
        If Items Is Nothing Then
            ReDim Items(0)
        End If
        Return Items.GetUpperBound(0)
    End Function


    ''' <summary>
    ''' The first view goes to index 1, leaving slot 0 empty. Each later view goes one past the
    ''' current upper bound.
    ''' </summary>
    Public Sub Add(inView As sView2D)
        If Items Is Nothing Then
            ReDim Items(1)
            Items(1) = inView
        Else
            Dim aCount As Integer = Items.GetUpperBound(0) + 1
            ReDim Preserve Items(aCount)
            Items(aCount) = inView
        End If
    End Sub
End Structure
''' <summary>
''' One cell of a grid spanning Row1..Row2 and Col1..Col2. It shows either a scaled 2D view or an
''' image file, depending on which constructor or XML tag filled it.
''' </summary>
Public Structure sCellView2D
    Dim Row1 As Integer
    Dim Row2 As Integer
    Dim Col1 As Integer
    Dim Col2 As Integer
    Dim Margins As sMargins2D
    Dim View2D As sView2D
    Dim ImageFile As String

    Sub New(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inCol1 As Integer, ByVal inCol2 As Integer, ByVal inView As sView2D)
        Row1 = inRow1
        Row2 = inRow2
        Col1 = inCol1
        Col2 = inCol2
        View2D = inView
    End Sub
    Sub New(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inCol1 As Integer, ByVal inCol2 As Integer, ByVal inImageFile As String)
        Row1 = inRow1
        Row2 = inRow2
        Col1 = inCol1
        Col2 = inCol2
        ImageFile = inImageFile
    End Sub
    ''' <summary>
    ''' The view is first shifted so its bounds start at the origin, then scaled, then moved into
    ''' inRect. Worked example with KeepAspectRatio: a 50x50 view in a 200x100 rect gives X scale 4
    ''' and Y scale 2. The smaller value, 2, is used for both axes, so the view becomes 100x100 and
    ''' is centred with offsets 50 and 0 before inRect.X1 and Y1 are added.
    ''' </summary>
    Public Sub ScaleToFitRectangle(ByVal inRect As sRectangle2D, Optional ByVal KeepAspectRatio As Boolean = True)
        '12.1.0
        If View2D.ScaleX = 0 Then Exit Sub
        With View2D
            .ComputeBounds()
            .Move(-.Bounds.MinX, -.Bounds.MinY)
            .ComputeBounds()
            Dim imgNewXScale As Double
            Dim imgNewYScale As Double
            Dim imgH As Double = .Bounds.Height
            Dim imgW As Double = .Bounds.Width
            Dim imgNewX As Double
            Dim imgNewY As Double
            If KeepAspectRatio = True Then
                Dim lXScale As Double = inRect.Width / imgW
                Dim lYScale As Double = inRect.Height / imgH
                If lXScale < lYScale Then '//make condition based on aspect ratio
                    imgNewXScale = lXScale
                    imgNewYScale = lXScale
                Else
                    imgNewXScale = lYScale
                    imgNewYScale = lYScale
                End If
                '//set new Y and move by lY/2, height = original height*new scale ratio
                imgNewX = 0.5 * (inRect.Width - imgW * imgNewXScale)
                imgNewY = 0.5 * (inRect.Height - imgH * imgNewYScale)
            Else
                imgNewXScale = inRect.Width / imgW
                imgNewYScale = inRect.Height / imgH
                ' The bounds were already shifted to start at the origin, so this stretched case
                ' places the view at the rect's corner and not centred.
                imgNewX = -.Bounds.MinX
                imgNewY = -.Bounds.MinY
            End If
            imgNewX += inRect.X1
            imgNewY += inRect.Y1
            View2D.Scale(imgNewXScale, imgNewYScale)
            ' Storing the applied X scale makes ScaleX nonzero, which is what lets Draw2D and
            ' later fits proceed.
            View2D.ScaleX = imgNewXScale
            View2D.Move(imgNewX, imgNewY)
            View2D.ComputeBounds()
        End With
    End Sub
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        ' Draw2D paints nothing while ScaleX is zero, so a cell whose view was never fitted stays
        ' invisible.
        If View2D.ScaleX = 0 Then Exit Function
        View2D.Draw2D(inPaper, inViewer)
    End Function
    ''' <summary>
    ''' The target rectangle is converted to device units first, and inRect.Y1 maps to the
    ''' rectangle's bottom edge, so offsets are subtracted to reach the image's top edge. Any
    ''' exception, such as a missing or unreadable file, is caught and nothing is drawn.
    ''' </summary>
    Public Function DrawImage(ByVal inRect As sRectangle2D, ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal KeepAspectRatio As Boolean = True) As Boolean
        Try
            Using Image As Image = Image.FromFile(ImageFile)
            Dim rectX As Single = inViewer.ProjectedToDeviceX(inRect.X1)
            Dim rectY As Single = inViewer.ProjectedToDeviceY(inRect.Y1)
            Dim rectW As Single = inViewer.ProjectedToDeviceW(inRect.Width)
            Dim rectH As Single = inViewer.ProjectedToDeviceH(inRect.Height)
            Dim imgW As Double = Image.Width
            Dim imgH As Double = Image.Height
            Dim imgNewX As Single
            Dim imgNewY As Single
            ' Without aspect ratio the X offset stays zero, the Y offset is the full height and
            ' the image is stretched over the whole rectangle.
            If KeepAspectRatio = True Then
                Dim lXScale As Single = rectW / imgW
                Dim lYScale As Single = rectH / imgH
                Dim ImgScale As Single
                If lXScale < lYScale Then '//make condition based on aspect ratio
                    ImgScale = lXScale
                Else
                    ImgScale = lYScale
                End If
                '//set new Y and move by lY/2, height = original height*new scale ratio
                imgNewX = 0.5 * (rectW - imgW * ImgScale)
                ' Centres the image vertically, measured down from the bottom. Example: a 400x100
                ' image in a 200x100 device rect scales by 0.5 to 200x50. This gives imgNewY = 100
                ' - 25 = 75, so the top sits 75 above the bottom and 25 is left above and below.
                imgNewY = rectH - 0.5 * (rectH - imgH * ImgScale)
                rectW = imgW * ImgScale
                rectH = imgH * ImgScale
            Else
                imgNewY = rectH
            End If
            rectX += imgNewX
            rectY -= imgNewY
            inPaper.DrawImage(Image, rectX, rectY, rectW, rectH)
            End Using
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads child lines until EOF, the closing CellView tag or inEndTag, whichever comes first.
    ''' Tags may come in any order, and unknown tags are skipped.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Location"
                    ' The parsed values are read from index 1 onwards, in the same Row1, Row2,
                    ' Col1, Col2 order that WriteToXML writes them.
                    Dim locArgs() As Double = inFile.AttributesDouble(",")
                    Me.Row1 = CInt(locArgs(1))
                    Me.Row2 = CInt(locArgs(2))
                    Me.Col1 = CInt(locArgs(3))
                    Me.Col2 = CInt(locArgs(4))
                Case "ViewInCell"
                    Me.View2D = New sView2D("CellView")
                    ' The nested view reads its own lines up to the end tag of ViewInCell, then
                    ' this loop carries on with the cell's remaining tags.
                    Me.View2D.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "ImageFile"
                    Me.ImageFile = inFile.ValString
                Case "Margins"
                    Margins = New sMargins2D(inFile.AttributesDouble(","))
                Case "/CellView", inEndTag
                    Exit Do
            End Select
        Loop
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("CellView", inTabs)
        '<Location Row1="0" Row2="0" Col1="0" Col2="0" />
        inFile.WriteAttributeLine("Location", inTabs + 1, "Row1", cApp.DblToStr(Row1), "Row2", cApp.DblToStr(Row2), "Col1", cApp.DblToStr(Col1), "Col2", cApp.DblToStr(Col2))
        ' The view's tag is set to ViewInCell before it is written, because ReadFromXML only
        ' recognises the nested view under that name.
        View2D.XMLTag = "ViewInCell"
        Margins.WriteAttributesToXML(inFile, inTabs + 1, "Margins")
        View2D.WriteToXML(inFile, inTabs + 1)
        inFile.WriteValueLine("ImageFile", ImageFile, inTabs + 1)
        inFile.WriteNodeEnd("CellView", inTabs)
    End Function
End Structure
''' <summary>
''' A 1-based cell collection. New(inCount) creates inCount usable slots, 1 to inCount, beside the
''' unused slot 0.
''' </summary>
Public Structure sCellViews2D
    Dim Items() As sCellView2D
    Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
    Function Count() As Integer
        If Items IsNot Nothing Then Return Items.GetUpperBound(0)
        Return 0
    End Function
    Default Property Item(ByVal Index As Integer) As sCellView2D
        Get
            ' Out-of-range indexes, including 0, return an empty default cell instead of throwing,
            ' and the setter silently ignores them.
            If Index > 0 And Index <= Count() Then
                Return Items(Index)
            Else
                Return New sCellView2D
            End If
        End Get
        Set(value As sCellView2D)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' When Items is Nothing, Count returns 0, so the first Add creates the array with the new cell
    ''' at index 1.
    ''' </summary>
    Sub Add(ByVal inCall As sCellView2D)
        Dim aCount As Integer = Count() + 1
        ReDim Preserve Items(aCount)
        Items(aCount) = inCall
    End Sub
End Structure
#End Region

#Region "Waffle Detailed Regions"
''' <summary>
''' A waffle-slab detail region. Its ribs supply the geometry and rebar profiles, and Waffle
''' supplies the rib spacings used to group callouts.
''' </summary>
Public Structure sDetailRegionWaffle
    Dim IDName As String
    Dim Caption As String

    Dim DetObj As cDetObjSlabRC
    Dim CLOrginal As sLine2D 'CL of Waffle Slab Before Extens
    Dim OLine As sPolygon2D

    Dim SlabPart As sSDSlabPortion

    Dim Ribs As sDetailedRibs
    Dim Waffle As sSDWaffleOutline

    Dim LayerID As RebarStripLayerTypes
    Dim StripModelID As Integer
    Dim SegmentID As Integer

    Dim XMLTag As String

    Public Function GenerateTopSlabRebars() As Boolean

    End Function
    ''' <summary>
    ''' Produces one horizontal line per rib at the rib bottom level (slab Z minus depth), clipped
    ''' to the rib length along the cut. Only ribs running within 10 degrees of parallel to the cut,
    ''' either way, take part. The cut's midpoint offset must lie strictly between 0 and inVDepth,
    ''' and pieces of 12 or less are dropped.
    ''' </summary>
    Public Function GenerateElevationLinesForSection(ByVal inLine As sLine2D, ByVal inVDepth As Double) As sLines2D

        Dim sLSFactor As Double = 12

        Dim rVal As New sLines2D(0)

        For rIndex = 1 To Me.Ribs.Count()
            Dim RBAngle As Double = Ribs(rIndex).CLine.AngleDeg
            Dim LineRot As sLine2D = inLine.Duplicate()
            ' Moving to the rib start and rotating by the rib angle puts the cut in the rib's own
            ' frame, with X measured along the rib from its start.
            LineRot.Move(-Ribs(rIndex).CLine.Pt1.X, -Ribs(rIndex).CLine.Pt1.Y)
            LineRot.Rotate(RBAngle)

            Dim RotLAngle As Double = LineRot.AngleDeg

            Dim LineBegin As Double
            Dim LineEnd As Double

            Dim RibLength As Double = Ribs(rIndex).CLine.Length
            Dim RibBotZ As Double = Ribs(rIndex).SlabZLevel - Ribs(rIndex).Depth '//View2D Offsets

            Dim CutY As Double = LineRot.GetMidPoint.Y

            If (RotLAngle < 10 Or RotLAngle > 350) Then
                'left to right
                If (CutY > 0 And CutY < inVDepth) Then
                    ' Clips the cut to the rib span 0..RibLength, expressed from the cut's start.
                    ' Example: Pt1.X = -30, Pt2.X = 500 and RibLength = 400 give a line from 30 to
                    ' 430.
                    LineBegin = Math.Max(0, LineRot.Pt1.X) - LineRot.Pt1.X
                    LineEnd = Math.Min(RibLength, LineRot.Pt2.X) - LineRot.Pt1.X
                    If (LineEnd - LineBegin > sLSFactor) Then rVal.Add(New sLine2D(LineBegin, RibBotZ, LineEnd, RibBotZ))
                End If
            ElseIf (RotLAngle > 170 And RotLAngle < 190) Then
                If (CutY > 0 And CutY < inVDepth) Then
                    ' For a cut running against the rib, Pt2 is the upstream end, so the roles of
                    ' the two points are swapped.
                    LineBegin = Math.Max(0, LineRot.Pt2.X) - LineRot.Pt2.X
                    LineEnd = Math.Min(RibLength, LineRot.Pt1.X) - LineRot.Pt2.X
                    If (LineEnd - LineBegin > sLSFactor) Then rVal.Add(New sLine2D(LineBegin, RibBotZ, LineEnd, RibBotZ))
                End If
            End If


        Next
        Return rVal
    End Function
    ''' <summary>
    ''' Each rib appends its own section polygons for the cut line to inPgs, which is passed ByRef
    ''' so the caller's collection grows.
    ''' </summary>
    Public Sub AddRibSectionsToSection(ByVal inLine As sLine2D, ByRef inPgs As sPolygons2D)

        Dim iAngle As Double = inLine.AngleDeg

        Dim BRect As New sBounds2D(0)
        Dim SecLength As Double = inLine.Length

        For rIndex = 1 To Ribs.Count()
            Ribs(rIndex).AddSectionToPolygons(inLine, inPgs)
        Next
    End Sub
    ''' <summary>
    ''' Builds plan callouts for rib bars at the top or bottom. First it gathers the first bar
    ''' extent of each profile peak. Then it groups extents with matching angle, bar and extent
    ''' positions. It splits each group into runs of neighbouring ribs, and gives each run of three
    ''' or more ribs one dotted callout, while shorter runs get a callout per rib.
    ''' </summary>
    Public Function GenerateIndicativeBarCalls(ByVal inLocation As RebarLocations, ByVal inDispTag As String) As sLineDotCalls
        Dim rCount As Integer = Ribs.Count
        '//gather ribs extents
        Dim alExt(rCount * 20) As sRebarExtentRib
        Dim rValCount As Integer
        Dim rVal As New sLineDotCalls(rCount * 20)
        Dim extIndex As Integer = 0
        For rIndex = 1 To rCount
            With Ribs.Items(rIndex)
                If inLocation = RebarLocations.Top Then
                    For bpIndex = 1 To .TopAstProf.Peaks.Count
                        ' A peak without a first bar extent, or one that is not a rib extent,
                        ' throws and is skipped by the empty Catch.
                        Try
                            Dim barExt As iRebarExtent = .TopAstProf.Peaks(bpIndex).BarExts.Items(1)
                            Dim iExt As sRebarExtentRib = DirectCast(barExt, sRebarExtentRib)
                            ' The rib index is kept as text in ParentTag and later used directly
                            ' as the index into Ribs.
                            iExt.ParentTag = rIndex.ToString()
                            extIndex = extIndex + 1
                            alExt(extIndex) = iExt
                        Catch ex As Exception

                        End Try
                    Next
                Else
                    For bpIndex = 1 To .BotAstProf.Peaks.Count
                        Try
                            Dim barExt As iRebarExtent = .BotAstProf.Peaks(bpIndex).BarExts.Items(1)
                            Dim iExt As sRebarExtentRib = DirectCast(barExt, sRebarExtentRib)
                            iExt.ParentTag = rIndex.ToString()
                            extIndex = extIndex + 1
                            alExt(extIndex) = iExt
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End With


        Next
        ReDim Preserve alExt(extIndex)
        Dim BRect As New sBounds2D(0)
        Waffle.MidPlane.UpdateBounds(BRect)

        Dim alText() As String
        ReDim alText(extIndex)
        Dim barMarked(extIndex) As Boolean
        Dim barZ(extIndex) As Double
        Dim sLSFactor As Double = 12
        For exIndex = 1 To extIndex
            Dim iExt As sRebarExtentRib = alExt(exIndex)
            Dim rbLine As sLine2D = Ribs(iExt.ParentTag).CLine
            Dim barLine As sLine2D = Ribs(iExt.ParentTag).CLine
            Dim barLine_Z As sLine2D = Ribs(iExt.ParentTag).CLine
            Dim ba As Double = rbLine.AngleDeg
            barLine_Z.Rotate(ba)
            ' barZ holds the rib start's offset across the rib direction, found by rotating the
            ' rib line by its own angle. Later steps use this to sort ribs and place callout dots.
            barZ(exIndex) = barLine_Z.Pt1.Y
            If barMarked(exIndex) = False Then
                ' An extent already absorbed into an earlier group keeps an empty entry here and
                ' produces no callout. Otherwise it starts a group whose members are listed as
                ' indexes each followed by a pipe, for example "1|3|5|".
                alText(exIndex) = exIndex.ToString & "|"
                barLine.Move(-rbLine.Pt1.X, -rbLine.Pt1.Y)
                barLine.Rotate(ba)
                Dim bs As Double = iExt.X1 + barLine.Pt1.X
                Dim be As Double = iExt.X3 + barLine.Pt1.X
                Dim ds As Double = iExt.X2 + barLine.Pt1.X
                Dim de As Double = iExt.X4 + barLine.Pt1.X
                For barIndex = 1 To extIndex
                    If barIndex <> exIndex Then
                        If barMarked(barIndex) = False Then
                            Dim iExt2 As sRebarExtentRib = alExt(barIndex)
                            Dim rbLine2 As sLine2D = Ribs(iExt2.ParentTag).CLine
                            Dim barLine2 As sLine2D = Ribs(iExt2.ParentTag).CLine
                            Dim ba2 As Double = rbLine2.AngleDeg
                            If cApp.IsEqual(ba, ba2) = True Then
                                If iExt.BarDesig = iExt2.BarDesig And iExt.BarsTotal = iExt2.BarsTotal Then
                                    'same line, check if same start and end
                                    barLine2.Move(-rbLine.Pt1.X, -rbLine.Pt1.Y)
                                    barLine2.Rotate(ba)
                                    Dim bs2 As Double = iExt2.X1 + barLine2.Pt1.X
                                    Dim be2 As Double = iExt2.X3 + barLine2.Pt1.X
                                    Dim ds2 As Double = iExt2.X2 + barLine2.Pt1.X
                                    Dim de2 As Double = iExt2.X4 + barLine2.Pt1.X
                                    ' Two extents join a group when both are projected into the
                                    ' first rib's frame and their four positions X1 to X4 all
                                    ' differ by less than 12.
                                    If Math.Abs(bs - bs2) < sLSFactor And Math.Abs(be - be2) < sLSFactor And Math.Abs(ds - ds2) < sLSFactor And Math.Abs(de - de2) < sLSFactor Then
                                        alText(exIndex) += barIndex.ToString & "|"
                                        barMarked(barIndex) = True
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        Next
        Dim xCCount As Integer = 0
        For textIndex = 1 To extIndex
            If alText(textIndex) <> "" Then
                xCCount += 1
                ' Each group text ends with a pipe, so the split always yields a trailing empty
                ' element. The upper bound therefore equals the member count, and every group,
                ' even one with a single member, goes through this branch.
                Dim xBars() As String = alText(textIndex).Split("|".ToCharArray)
                Dim xbIndexMax As Integer = xBars.GetUpperBound(0)
                If xbIndexMax > 0 Then
                    'multi-barcall
                    Dim cBarIndex(xbIndexMax) As Integer
                    Dim cBarZ(xbIndexMax) As Double
                    Dim rbExt As sRebarExtentRib = alExt(xBars(0))

                    Dim rbLine As sLine2D = Ribs(rbExt.ParentTag).CLine
                    Dim ba As Double = rbLine.AngleDeg
                    Dim cbIndex As Integer = 0
                    For xbIndex = 0 To xbIndexMax

                        If xBars(xbIndex) <> "" Then
                            Dim rbExt2 As sRebarExtentRib = alExt(xBars(xbIndex))
                            Dim rbLine2 As sLine2D = Ribs(rbExt2.ParentTag).CLine
                            rbLine2.Rotate(ba)
                            cbIndex += 1
                            cBarZ(cbIndex) = rbLine2.Pt1.Y
                            cBarIndex(cbIndex) = CInt(xBars(xbIndex))
                        End If
                    Next
                    ReDim Preserve cBarZ(cbIndex)
                    ReDim Preserve cBarIndex(cbIndex)
                    ' Sorts the member ribs by their offset across the rib direction and carries
                    ' their extent indexes along, using 1-based slots 1..cbIndex.
                    Array.Sort(cBarZ, cBarIndex, 1, cbIndex)
                    Dim cdMin As Integer = 1
                    Dim cdMax As Integer = 1
                    ' Consecutive sorted ribs stay in one run while their gap is at most the
                    ' larger rib spacing plus 1. Example: offsets 0, 600, 1200 and 3000 with
                    ' spacing 600 give the runs "a|b|c" and "d".
                    Dim cdMaxDiff As Double = Math.Max(Waffle.RibSpacing1, Waffle.RibSpacing2)
                    Dim cdRes(cdMax) As String
                    cdRes(cdMin) = cBarIndex(1).ToString
                    Dim cRef As Double = cBarZ(1)
                    For xbIndex = 2 To xbIndexMax
                        If Math.Abs(cBarZ(xbIndex) - cRef) <= cdMaxDiff + 1 Then
                            cdRes(cdMax) += "|" & cBarIndex(xbIndex)
                            cRef = cBarZ(xbIndex)
                        Else
                            cdMax += 1
                            ReDim Preserve cdRes(cdMax)
                            cdRes(cdMax) = cBarIndex(xbIndex).ToString
                            cRef = cBarZ(xbIndex)
                        End If
                    Next

                    For cIndex = 1 To cdMax
                        If cdRes(cIndex) <> "" Then
                            Dim bars() As String = cdRes(cIndex).Split("|".ToCharArray)
                            Dim barsMax As Integer = bars.GetUpperBound(0)
                            If barsMax > 1 Then
                                'discretize
                                Dim cbIndex2 As Integer = Math.Max(2, CInt(0.3 * barsMax))
                                If cbIndex2 < barsMax Then
                                    If cApp.IsEven(xCCount) = True Then cbIndex2 += 1
                                End If
                                Dim extS As sRebarExtentRib = alExt(bars(0))
                                Dim extE As sRebarExtentRib = alExt(bars(barsMax))
                                Dim extEL As sRebarExtentRib = alExt(bars(cbIndex2))
                                Dim rbLineL As sLine2D = Ribs(extEL.ParentTag).CLine
                                Dim blLS As Double = extEL.X1
                                Dim blLE As Double = extEL.X2
                                ' The label point sits 30% of the way from X1 to X2 on the
                                ' labelled rib's extent.
                                Dim cdx As Double = blLS + (blLE - blLS) * 0.3
                                Dim rbssc As Double = barZ(bars(cbIndex2))
                                Dim rbcy As Double = barZ(bars(0))
                                Dim rbesc As Double = barZ(bars(barsMax))
                                ' Offsets are made relative to the labelled rib, so it lies on Y =
                                ' 0 with the first and last ribs of the run at signed offsets on
                                ' either side.
                                rbcy -= rbssc
                                rbesc -= rbssc
                                rbssc -= rbssc
                                Dim cdLineName As String = ""
                                Dim cdLineMark As String = ""
                                Dim cdLineLoc As String = ""
                                For xCIndex = 1 To extEL.BarsTotal
                                    cdLineName += "|" & extEL.Rebar.Desig
                                    ' A blank mark is replaced by a single space before being
                                    ' joined into the call text.
                                    If extEL.Rebar.Mark = "" Then extEL.Rebar.Mark = " "
                                    cdLineMark += "|" & extEL.Rebar.Mark
                                    cdLineLoc += "|" & extEL.Rebar.PlaceCode.ToString
                                Next
                                Dim cdCall As String = cAppDet.GenerateRebarCall(cdLineMark, cdLineName, cdLineLoc, "|")
                                ' The call text gets a multiplier equal to the number of ribs in
                                ' the run, such as " x 5 Ribs".
                                cdCall += " x " & (bars.GetUpperBound(0) + 1).ToString & " Ribs"

                                Dim rCall As New sLineDotCall
                                rCall.Alive = True
                                rCall.CallOut = New sCallOut2D(cdCall)
                                rCall.CallOut.COType = CallOutTypes.ExtentWithDots
                                rCall.CallOut.Points = New sPoints2D(3)
                                rCall.CallOut.Points.Points(1) = New sPoint2D(cdx, rbcy)
                                rCall.CallOut.Points.Points(2) = New sPoint2D(cdx, rbesc)
                                rCall.CallOut.Points.Points(3) = New sPoint2D(cdx, rbssc)
                                rCall.CallOut.PointsGlobal = True
                                rCall.Lines = New sPolyLines2D(1)
                                rCall.Lines.PLines(1) = New sPolyLine2D(New sLine2D(blLS, rbssc, blLE, rbssc))
                                ' The callout is built in the labelled rib's frame, so rotating by
                                ' the negative rib angle and moving to the rib start places it in
                                ' plan.
                                rCall.Rotate(-rbLineL.AngleDeg)
                                rCall.Move(rbLineL.Pt1.X, rbLineL.Pt1.Y)
                                rCall.Lines.AssignDispTag(inDispTag)
                                rCall.CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString()
                                rValCount = rValCount + 1
                                rVal.Items(rValCount) = rCall
                            Else
                                ' Runs of one or two ribs get a separate callout for each rib
                                ' instead of a dotted span.
                                For Bidx = 0 To barsMax
                                    Dim rExt As sRebarExtentRib = alExt(bars(Bidx))
                                    Dim rbLineName As String = ""
                                    Dim rbLineMark As String = ""
                                    Dim rbLineLoc As String = ""
                                    For extCIndex = 1 To rExt.BarsTotal
                                        rbLineName += "|" & rExt.Rebar.Desig
                                        If rExt.Rebar.Mark = "" Then rExt.Rebar.Mark = " "
                                        rbLineMark += "|" & rExt.Rebar.Mark
                                        rbLineLoc += "|" & rExt.Rebar.PlaceCode.ToString
                                    Next
                                    Dim rbLine2 As New sLine2D(0, 0, rExt.X2 - rExt.X1, 0)
                                    Dim RibExtCall As String = cAppDet.GenerateRebarCall(rbLineMark, rbLineName, rbLineLoc, "|")
                                    Dim rCallOut As New sCallOut2D(RibExtCall)
                                    Dim rCLines As New sPolyLines2D(2)
                                    Dim rCY As Double = rExt.Origin.Point.Z
                                    Dim eDP As Double = 0.3
                                    Dim eDL As Double = 6
                                    Dim rCX As Double = rExt.X1 + (rExt.X2 - rExt.X1) * eDP
                                    rCallOut = New sCallOut2D(RibExtCall, rCX, 0, eDL, eDL)
                                    rCLines(1) = New sPolyLine2D(New sLine2D(rExt.X1, 0, rExt.X2, 0))
                                    Dim rCall As New sLineDotCall(rCallOut, rCLines)
                                    ' The extent origin's Z is passed as the rotation angle, and
                                    ' its X and Y as the position.
                                    rCall.Rotate(-rCY)
                                    rCall.Move(rExt.Origin.Point.X, rExt.Origin.Point.Y)
                                    rCall.Lines.AssignDispTag(inDispTag)
                                    rCall.CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString()
                                    rValCount = rValCount + 1
                                    rVal.Items(rValCount) = rCall
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' rVal was sized to the same 20-per-rib capacity and is trimmed here to the callouts
        ' actually made.
        ReDim Preserve rVal.Items(rValCount)
        Return rVal
    End Function
End Structure
''' <summary>
''' A 1-based collection of waffle regions, with the same Count and out-of-range behaviour as the
''' cell collection.
''' </summary>
Public Structure sDetailRegionsWaffle
    Dim Items() As sDetailRegionWaffle
    Dim XMLTag As String

    Public Function Count() As Integer
        If Items IsNot Nothing Then Return Items.GetUpperBound(0)
        Return 0
    End Function
    Default Public Property Item(ByVal Index As Integer) As sDetailRegionWaffle
        Get
            If Index > 0 And Index <= Count() Then
                Return Items(Index)
            Else
                Return New sDetailRegionWaffle
            End If
        End Get
        Set(ByVal value As sDetailRegionWaffle)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index where the region was stored, which equals the new Count.
    ''' </summary>
    Public Function Add(ByVal inVal As sDetailRegionWaffle) As Integer
        Dim aCount As Integer = Me.Count() + 1
        ReDim Preserve Items(aCount)
        Items(aCount) = inVal
        Return aCount
    End Function

    ''' <summary>
    ''' Appends items 1..Count of another collection after the current ones and returns the new
    ''' total. An empty source leaves the array size unchanged.
    ''' </summary>
    Public Function Add(ByVal inVal As sDetailRegionsWaffle) As Integer
        Dim iCount As Integer = inVal.Count()
        Dim aCount As Integer = Count()
        ReDim Preserve Items(aCount + iCount)
        For index = 1 To iCount
            Items(aCount + index) = inVal(index)
        Next
        Return aCount + iCount
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    End Function
End Structure
#End Region
#End Region
