' Builds and holds a 2D structural grid system as one graphic entity: a set of grid lines, plus
' the dimension lines and extra segments derived from them, which it draws, moves, scales and
' serializes together. GenerateLinesForGridLines is the central step. It turns each grid line's
' coordinate into local geometry (CLLocal), applies the origin's rotation and translation to get
' CLGlobal, and copies that into CLine. Drawing, bounds, Move, Scale and GetLines then work from
' CLine. Orthogonal systems also rebuild the dimension lines, while cylindrical systems build
' radial spokes and chord segments that go into the extra-line list. Changing the origin, scale
' factor or lines does not regenerate anything by itself, so GenerateLinesForGridLines must be
' called again afterwards.
Option Compare Text
Option Strict Off

Imports System.Drawing.Drawing2D

Imports CalvoNex

''' <summary>
''' Being a structure, assigning it copies its fields; Duplcate instead takes copies of the line
''' collections through their Duplicate methods.
''' </summary>
Public Structure sGridSystem2D
    Implements iGraphicEntity2D

#Region " Public Members "

    Public IDName As String
    Public DispTag As String
    ''' <summary>
    ''' Element name used by WriteToXML; when empty it is set to GridSystem2D on the first write.
    ''' </summary>
    Public XMLTag As String

    ''' <summary>
    ''' Read only by orthogonal generation: when True, the margin on the side with more bubbles is
    ''' enlarged to leave room for dimension rows.
    ''' </summary>
    Public AddDimMargin As Boolean
    ''' <summary>
    ''' When False, orthogonal generation leaves the dimension-line set empty.
    ''' </summary>
    Public AddDimesions As Boolean


#End Region

#Region " Private Members "

    Private myType As GridSystemTypes
    Private myGLs As sGridLines2D 'the grid lines themselves
    ''' <summary>
    ''' Rebuilt from scratch by each orthogonal generation; cylindrical generation leaves it as it
    ''' was.
    ''' </summary>
    Private myDLs As sDimLines2D  ' to be used instead of myGLs if set
    ''' <summary>
    ''' Cleared and refilled by each cylindrical generation with chord segments whose IDName is the
    ''' index of the radial grid line they belong to.
    ''' </summary>
    Private myLins As sLines2D 'additional lines, used if I want to complete the gridline (in cylindrical sys)
    ''' <summary>
    ''' Cached by UpdateBounds whenever grid lines exist; GetBounds returns it without recomputing.
    ''' </summary>
    Private myBounds As sBounds2D
    ''' <summary>
    ''' Orthogonal systems use these through UpdateLocalModelBounds; cylindrical systems use Left
    ''' and Right to widen the radial range and extend the end chords. Absolute chooses model units
    ''' over fractions of the span.
    ''' </summary>
    Private myMargins As sMargins2D

    Private myDispTag As String
    ''' <summary>
    ''' Generation reads Rot.Z, Point.X and Point.Y, plus Scale.X and Scale.Y for orthogonal systems
    ''' only; the rotation is applied negated.
    ''' </summary>
    Private myOrigin As sOriginPoint
    Private myDrawProps As sDrawProperties
    Private myTextProps As sTextProperties

    ''' <summary>
    ''' A value of exactly 1 is replaced by 96 when lines are generated; the factor also divides the
    ''' fallback bounds in UpdateBounds.
    ''' </summary>
    Private myScaleFact As Double

#End Region

#Region " Constructors "

    Sub New(inCap As String)

        myMargins = New sMargins2D
        myType = GridSystemTypes.Ortho
        myBounds = New sBounds2D(0.0)
        UpdateBounds(myBounds)
        myBounds.AdjustByMargins(myMargins)
        myOrigin = New sOriginPoint(0.0)
        myScaleFact = 1.0
        myDrawProps = New sDrawProperties(Color.Red, 1.0)
        myDrawProps.LineStyle = DashStyle.DashDotDot
        myTextProps = New sTextProperties(Color.Black, "Arial", 8.0)
        myDispTag = RCDetViewItems.GridLine.ToString
        AddDimMargin = True
        AddDimesions = True

    End Sub

    ''' <summary>
    ''' Same defaults as above but with the caller's margins, type and scale factor; with no grid
    ''' lines given, nothing is generated.
    ''' </summary>
    Sub New(inMargins As sMargins2D, inSysType As GridSystemTypes, inScaleFact As Double)

        myScaleFact = inScaleFact
        myMargins = inMargins
        myType = inSysType
        myBounds = New sBounds2D(0.0)
        UpdateBounds(myBounds)
        myBounds.AdjustByMargins(inMargins)
        myOrigin = New sOriginPoint(0.0)
        myDrawProps = New sDrawProperties(Color.Red, 1.0)
        myDrawProps.LineStyle = DashStyle.DashDotDot
        myTextProps = New sTextProperties(Color.Black, "Arial", 8.0)
        myDispTag = RCDetViewItems.GridLine.ToString
        AddDimMargin = True
        AddDimesions = True

    End Sub


    ''' <summary>
    ''' Stores the lines and regenerates their geometry; the bounds are computed before generation,
    ''' from whatever CLine geometry the incoming lines already carry.
    ''' </summary>
    Sub New(inGLs As sGridLines2D, inMargins As sMargins2D, inSysType As GridSystemTypes, inScaleFact As Double)

        myGLs = inGLs
        myScaleFact = inScaleFact
        myMargins = inMargins
        myType = inSysType
        myBounds = New sBounds2D(0.0)
        UpdateBounds(myBounds)
        myBounds.AdjustByMargins(inMargins)
        myOrigin = New sOriginPoint(0.0)
        myDrawProps = New sDrawProperties(Color.Red, 1.0)
        myDrawProps.LineStyle = DashStyle.DashDotDot
        myTextProps = New sTextProperties(Color.Black, "Arial", 8.0)
        myDispTag = RCDetViewItems.GridLine.ToString
        AddDimMargin = True
        AddDimesions = True
        ' Must run after the text properties are set, because every dimension line created here
        ' takes its colors and vertical alignment from myTextProps.
        GenerateLinesForGridLines()

    End Sub

    Public Function Duplcate() As sGridSystem2D

        ' The constructor regenerates the lines using a zero origin and default flags. Origin
        ' and the flags are set afterwards, and the grid, dimension and extra lines are then
        ' replaced with copies of this instance's.
        Dim aRes As New sGridSystem2D(myGLs.Duplicate, myMargins, myType, myScaleFact)
        aRes.Origin = Origin
        aRes.AddDimesions = AddDimesions
        aRes.AddDimMargin = AddDimMargin
        aRes.SetGridLines(myGLs.Duplicate)
        aRes.SetDimLines(myDLs.Duplicate)
        aRes.SetAddinalLines(myLins.Duplicate)

        Return aRes

    End Function

    ''' <summary>
    ''' Only stores the factor; the geometry stays as it is until GenerateLinesForGridLines runs
    ''' again.
    ''' </summary>
    Public Sub SetScaleFactor(inFact As Double)

        myScaleFact = inFact

    End Sub

#End Region

#Region " Properties "


    ''' <summary>
    ''' Setting the origin does not move existing lines; the new translation and rotation take
    ''' effect at the next GenerateLinesForGridLines call.
    ''' </summary>
    Public Property Origin As sOriginPoint
        Get
            Return myOrigin
        End Get
        Set(value As sOriginPoint)
            myOrigin = value
        End Set
    End Property

    Public ReadOnly Property SystemType As GridSystemTypes
        Get
            Return myType
        End Get
    End Property

    ''' <summary>
    ''' Appends without regenerating, so the new line has no computed geometry until the next
    ''' generation.
    ''' </summary>
    Public Sub AddToGridLines(inGL As sGridLine2D)

        myGLs.Add(inGL)

    End Sub

    ''' <summary>
    ''' Returns a collection of gridlines that intersect with incoming bounds(plan gridline only)
    ''' </summary>
    ''' <param name="inB"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPlanGridLinesInBounds(inB As sBounds2D) As sGridLines2D

        ' Every grid line is tested against inB through its CLGlobal line, whatever its GridType,
        ' so CLGlobal must already have been generated.
        Dim aRes As New sGridLines2D

        For aCt As Integer = 1 To myGLs.Count

            If (inB.CheckLineIntersectsOrInside(myGLs.Item(aCt).CLGlobal)) Then

                aRes.Add(myGLs.GridLines(aCt))

            End If

        Next

        'shrink array if no length 
        If (aRes.Count() = 0) Then

            ' With no matches, the result keeps only slot 0, since items are stored from index 1.
            ReDim aRes.GridLines(0)

        End If
        Return aRes

    End Function
    ''' <summary>
    ''' Turns the plan grid lines crossed by inLine into a one-dimensional set along it. Each
    ''' crossing becomes an X-direction line whose coordinate is the distance from inLine.Pt1, with
    ''' its bubble at the end. For example, a line from (0,0) to (10000,0) that crosses plan lines
    ''' at x = 2000 and x = 7000 yields lines at 2000 and 7000, followed by a Y-direction guide line
    ''' at 0.
    ''' </summary>
    Public Function GetPlanGridLinesAccrossLine(inLine As sLine2D) As sGridLines2D

        Dim aPts(0) As sPoint2D
        Dim aGLCt As Integer = myGLs.Count()
        Dim aCt As Integer = 0
        ' Sized to twice the grid-line count, which is always enough for the crossings plus one
        ' guide line; the excess is trimmed at the end.
        Dim aRes As New sGridLines2D(aGLCt * 2)


        For aCtr As Integer = 1 To aGLCt

            If (myGLs.Item(aCtr).GridType = GridLineTypes.Plan) Then

                'check intersection of line with the global gridline
                If inLine.CheckIntersectionWithLine(myGLs.Item(aCtr).CLGlobal, aPts) = LineLineChecks.Intersect Then

                    Dim aDist As Double = inLine.Pt1.DistanceFromPoint(aPts(1))
                    aCt += 1
                    aRes(aCt) = New sGridLine2D(myGLs.Item(aCtr).Caption, GridLineDirections.X, aDist)
                    aRes.GridLines(aCt).BubbleLoc = GridBubleLocations.AtEnd

                End If

            End If

        Next

        'add last line as a plain system line
        If aCt > 0 Then

            ' The guide line across the new X lines is appended only when at least one crossing
            ' was found.
            aCt += 1
            aRes(aCt) = New sGridLine2D("", GridLineDirections.Y, 0)
            aRes.GridLines(aCt).GridType = GridLineTypes.Guide

        End If

        ' Trims the array to the entries written; with no crossings, only slot 0 remains.
        ReDim Preserve aRes.GridLines(aCt)
        Return aRes

    End Function
    ''' <summary>
    ''' Returns the drawable geometry: each grid line's CLine first, then the extra chord segments,
    ''' so the first GridLines.Count items line up with GridLines by index.
    ''' </summary>
    Public Function GetLines() As sLines2D

        Dim aCt As Integer
        Dim aLCt As Integer
        Dim aRes As sLines2D

        aLCt = GridLines.Count
        aRes = New sLines2D(aLCt)
        For aCt = 1 To aLCt

            aRes(aCt) = GridLines(aCt).CLine

        Next

        'check if there are additional lines added
        aLCt = myLins.Count
        For aCt = 1 To aLCt

            aRes.Add(myLins.Item(aCt))

        Next

        Return aRes

    End Function

    Public ReadOnly Property GridLines As sGridLines2D
        Get
            Return myGLs
        End Get
    End Property

    Public Sub SetGridLines(inGLs As sGridLines2D)

        myGLs = inGLs

    End Sub

    Public ReadOnly Property DimLines As sDimLines2D
        Get
            Return myDLs
        End Get
    End Property

    Public Sub SetAddinalLines(inLins As sLines2D)

        myLins = inLins

    End Sub

    Public Sub SetDimLines(inGLs As sDimLines2D)
        myDLs = inGLs
    End Sub

    ''' <summary>
    ''' inMargin is the bubble radius from GenerateLinesForGridLines; it sets the base margin on all
    ''' four sides and the offsets of the dimension rows. Only Plan lines get new CLLocal and
    ''' CLGlobal. Lines of other types keep what they had, yet every line gets CLine copied from
    ''' CLGlobal at the end.
    ''' </summary>
    Private Function GenerateLinesForOrthoSystem(inMargin As Double) As FunctionResponse

        Dim aBnds As New sBounds2D(0.0)
        UpdateLocalModelBounds(aBnds)

        ' A width above Single.MaxValue / 10 is treated as having no usable X extent, so the unit
        ' range 0 to 1 is used instead; the Y check below works the same way.
        If (aBnds.Width() > Single.MaxValue / 10) Then

            aBnds.MinX = 0
            aBnds.MaxX = 1

        End If
        If (aBnds.Height() > Single.MaxValue / 10) Then

            aBnds.MinY = 0
            aBnds.MaxY = 1

        End If

        'get the margins
        Dim aMgn As New sMargins2D(inMargin, inMargin, inMargin, inMargin, True)
        ' Bubble counts per side decide where dimensions go. X-direction lines bubbling at start
        ' count toward the bottom and at end toward the top; Y-direction lines at start count
        ' toward the left and at end toward the right.
        Dim aLeftCt As Integer = 0
        Dim aRightCt As Integer = 0
        Dim aDownCnt As Integer = 0
        Dim aTopCt As Integer = 0

        Dim aDM As Boolean
        Dim aVDM As Boolean
        For aCtr As Integer = 1 To myGLs.Count()

            Select Case myGLs.Item(aCtr).Direction
                Case GridLineDirections.X

                    Select Case myGLs.Item(aCtr).BubbleLoc
                        Case GridBubleLocations.AtStart
                            aDownCnt += 1
                        Case GridBubleLocations.AtEnd
                            aTopCt += 1
                    End Select

                Case GridLineDirections.Y
                    Select Case myGLs.Item(aCtr).BubbleLoc
                        Case GridBubleLocations.AtStart
                            aLeftCt += 1
                        Case GridBubleLocations.AtEnd
                            aRightCt += 1
                    End Select
            End Select
        Next

        ''if the number of start bubles is bigger than end bubles, assign a dimension at start. Otherwise 
        ''at the end
        aDM = True
        aVDM = True
        ' Ties go to the right and top. For example, with 3 left and 3 right bubbles, aDM is
        ' False, the right margin becomes 4 * inMargin, and dimensions between Y-direction lines
        ' sit at MaxX + inMargin. With AddDimMargin off, aDM and aVDM stay True, so dimensions go
        ' left and bottom.
        If (AddDimMargin) Then
            If (aLeftCt > aRightCt) Then

                aMgn.Left = 2 * inMargin
                aDM = True

            Else

                aMgn.Right = 4 * inMargin
                aDM = False

            End If
            If (aDownCnt > aTopCt) Then

                aMgn.Bottom = 2 * inMargin
                aVDM = True

            Else

                aMgn.Top = 4 * inMargin
                aVDM = False

            End If
        End If


        'reverse the origin rotation
        Dim aAngRads As Double = -myOrigin.Rot.Z

        'build translate matrix from origin
        Dim aDX As Double = myOrigin.Point.X
        ' The rotation is applied negated and only when it is nonzero; the origin point then
        ' translates each line.
        Dim aDY As Double = myOrigin.Point.Y

        'build scale matrix from origin
        Dim aUX As Double = myOrigin.Scale.X
        Dim aUY As Double = myOrigin.Scale.Y

        ' Each grid line spans the local bounds, which already include myMargins, widened again by
        ' aMgn. Lines therefore run past the outermost grid lines into the bubble and dimension
        ' area.
        Dim aMnX As Double = aBnds.MinX - aMgn.Left
        Dim aMnY As Double = aBnds.MinY - aMgn.Bottom
        Dim aMxX As Double = aBnds.MaxX + aMgn.Right
        Dim aMxY As Double = aBnds.MaxY + aMgn.Top
        ' Coordinate lists indexed from 1; each holds at most 200 plan lines per direction, and a
        ' 201st would index past the array.
        Dim aParas(200) As Double
        Dim aPerps(200) As Double
        Dim aPrCt As Integer 'para grid cnt part
        Dim aParaCnt As Integer

        ' A zero scale would collapse every line to a point, so it is treated as 1.
        If aUX = 0 Then

            aUX = 1

        End If
        If aUY = 0 Then

            aUY = 1

        End If

        aPrCt = 0
        aParaCnt = 0
        ' X-direction lines become vertical segments at x = Cord across the Y extent, and
        ' Y-direction lines become horizontal segments at y = Cord across the X extent. Each is
        ' scaled about the local origin and stored as CLLocal, then rotated and moved to give
        ' CLGlobal.
        For aCt As Integer = 1 To myGLs.Count

            Dim aPara, aPerp As Double

            Select Case myGLs.Item(aCt).Direction
                Case GridLineDirections.X

                    aPara = myGLs.Item(aCt).Cord
                    'add local coords to scale out
                    Select Case myGLs.Item(aCt).GridType
                        Case GridLineTypes.Plan
                            Dim aLl As New sLine2D(aPara, aMnY, aPara, aMxY)
                            aLl.Scale(aUX, aUY)
                            myGLs.GridLines(aCt).CLLocal = aLl.Duplicate

                            'add global coords
                            If aAngRads <> 0 Then

                                aLl.Rotate(aAngRads)

                            End If
                            aLl.Move(aDX, aDY)
                            myGLs.GridLines(aCt).CLGlobal = aLl
                            aPrCt += 1
                            aParas(aPrCt) = myGLs.Item(aCt).Cord

                    End Select

                Case GridLineDirections.Y

                    aPerp = myGLs.Item(aCt).Cord
                    Select Case myGLs.Item(aCt).GridType
                        Case GridLineTypes.Plan
                            'add local coords to scale out
                            Dim aLl As New sLine2D(aMnX, aPerp, aMxX, aPerp)
                            aLl.Scale(aUX, aUY)
                            myGLs.GridLines(aCt).CLLocal = aLl.Duplicate

                            'add global coords
                            If aAngRads <> 0 Then

                                aLl.Rotate(aAngRads)

                            End If
                            aLl.Move(aDX, aDY)
                            myGLs.GridLines(aCt).CLGlobal = aLl
                            aParaCnt += 1
                            aPerps(aParaCnt) = myGLs.Item(aCt).Cord
                    End Select

            End Select


        Next
        'redim dimsions
        ReDim Preserve aParas(aPrCt)
        ReDim Preserve aPerps(aParaCnt)

        ' Only indices 1 to the count are sorted, leaving slot 0 out, so neighbouring entries give
        ' the spans between adjacent grid lines.
        Array.Sort(aParas, 1, aPrCt)
        Array.Sort(aPerps, 1, aParaCnt)

        'generate dimension lines
        myDLs = New sDimLines2D(aPrCt + aParaCnt)
        ' The capacity equals the number of plan lines, because n lines give n - 1 chain
        ' dimensions plus one total when n > 2. For example, X coordinates 0, 6000 and 12000 give
        ' spans of 6000 and 6000 and a total of 12000: three dimensions for three lines.
        Dim aDLSCt As Integer = 0
        If AddDimesions Then

            ' Chain dimensions between X-direction lines run horizontally at MinY or at MaxY +
            ' inMargin. They are built in local coordinates, then rotated and moved like the grid
            ' lines, but the origin scale is not applied to them.
            For aCt As Integer = 1 To aPrCt - 1

                aMnX = aParas(aCt)
                aMxX = aParas(aCt + 1)

                If (aVDM) Then

                    aMnY = aBnds.MinY

                Else

                    aMnY = aBnds.MaxY + inMargin

                End If
                Dim aDL As sDimLine2D = GetDimensionLine(aMnX, aMnY, aMxX, aMnY)
                ' GetDimensionLine returns an empty caption for spans within ten times the merge
                ' tolerance, so coincident grid lines produce no dimension and aDLSCt does not
                ' advance.
                If (aDL.Caption <> "") Then
                    aDLSCt += 1
                    If aAngRads <> 0 Then
                        aDL.Rotate(aAngRads)
                    End If
                    aDL.Move(aDX, aDY)
                    myDLs(aDLSCt) = aDL
                End If


            Next

            ''add a total dimension 
            If (aPrCt > 2) Then

                ' The total row sits further out than the chain row: 1.25 margins below MinY, or
                ' 2.25 margins above MaxY.
                aMnX = aParas(1)
                aMxX = aParas(aPrCt)
                If (aVDM) Then
                    aMnY = aBnds.MinY - inMargin * 1.25
                Else
                    aMnY = aBnds.MaxY + inMargin * 2.25
                End If

                Dim aDL As sDimLine2D = GetDimensionLine(aMnX, aMnY, aMxX, aMnY)
                If (aDL.Caption <> "") Then
                    aDLSCt += 1
                    If aAngRads <> 0 Then
                        aDL.Rotate(aAngRads)
                    End If
                    aDL.Move(aDX, aDY)
                    myDLs(aDLSCt) = aDL
                End If

            End If

            ' Same as above for Y-direction lines, with dimensions running vertically at MinX or
            ' at MaxX + inMargin, and the total row at 1.25 or 2.25 margins out.
            For aCt As Integer = 1 To aParaCnt - 1

                aMnY = aPerps(aCt)
                aMxY = aPerps(aCt + 1)

                If (aDM) Then

                    aMnX = aBnds.MinX

                Else

                    aMnX = aBnds.MaxX + inMargin

                End If

                Dim aDL As sDimLine2D = GetDimensionLine(aMnX, aMnY, aMnX, aMxY)
                If (aDL.Caption <> "") Then
                    aDLSCt += 1
                    If aAngRads <> 0 Then
                        aDL.Rotate(aAngRads)
                    End If
                    aDL.Move(aDX, aDY)
                    myDLs(aDLSCt) = aDL
                End If


            Next

            ''add a total dimension
            If aParaCnt > 2 Then

                aMnY = aPerps(1)
                aMxY = aPerps(aParaCnt)
                If (aDM) Then
                    aMnX = aBnds.MinX - inMargin * 1.25
                Else
                    aMnX = aBnds.MaxX + inMargin * 2.25
                End If

                Dim aDL As sDimLine2D = GetDimensionLine(aMnX, aMnY, aMnX, aMxY)
                If (aDL.Caption <> "") Then
                    aDLSCt += 1
                    If aAngRads <> 0 Then
                        aDL.Rotate(aAngRads)
                    End If
                    aDL.Move(aDX, aDY)
                    myDLs(aDLSCt) = aDL
                End If

            End If


        End If
        ' Trims to the dimensions actually created; with AddDimesions off, only slot 0 remains.
        ReDim Preserve myDLs.DimLines(aDLSCt)

        'duplicate the line to the gridline set
        For aCt As Integer = 1 To myGLs.Count
            ' CLine is the geometry used by drawing, bounds, Move, Scale and GetLines, so it is
            ' refreshed from CLGlobal for every line.
            Dim aLine As sLine2D = myGLs.Item(aCt).CLGlobal
            myGLs.GridLines(aCt).CLine = aLine
        Next

    End Function

    ''' <summary>
    ''' Rebuilds all derived geometry from the grid lines' coordinates, choosing the method by
    ''' system type; only Ortho and Cylindrical are handled.
    ''' </summary>
    Public Sub GenerateLinesForGridLines()

        'get the bubble circle radius
        If myScaleFact = 1 Then myScaleFact = 96
        ' The bubble radius is twice the current text height in inches times the scale factor,
        ' where a factor of exactly 1 has just been replaced by 96 and kept in myScaleFact. For
        ' example, a text size of 0.1 inch gives 2 * 0.1 * 96 = 19.2.
        Dim aCircRad As Double = 2 * cApp.CurrentTextSizeInInch * myScaleFact

        'check system type
        Select Case myType

            Case GridSystemTypes.Ortho

                Call GenerateLinesForOrthoSystem(aCircRad)

            Case GridSystemTypes.Cylindrical

                Call GenerateLinesForCylidrical()


        End Select


    End Sub

    ''' <summary>
    ''' Radial (R) lines supply radii and theta (T) lines supply angles in degrees. T lines become
    ''' spokes running from the smallest to the largest margin-widened radius. Each R line becomes
    ''' straight chords between consecutive sorted angles: one chord is kept as the grid line itself
    ''' and the rest go to myLins. The origin scale is not applied here.
    ''' </summary>
    Private Function GenerateLinesForCylidrical() As FunctionResponse

        If SystemType = GridSystemTypes.Cylindrical Then

            'get the total number of gridlines
            Dim aCt As Integer = myGLs.Count
            'get the max and min RadialGrid lne limits
            Dim aRMin As Double = 10000000.0
            Dim aRmax As Double = -10000000.0
            Dim aTAngs(aCt) As Double
            Dim aTCt As Integer = 0
            For aCnt As Integer = 1 To aCt

                If myGLs.Item(aCnt).Direction = GridLineDirections.R Then

                    aRMin = Math.Min(aRMin, myGLs.Item(aCnt).Cord)
                    aRmax = Math.Max(aRmax, myGLs.Item(aCnt).Cord)

                ElseIf myGLs.Item(aCnt).Direction = GridLineDirections.T Then

                    aTCt += 1
                    aTAngs(aTCt) = myGLs.Item(aCnt).Cord

                End If

            Next
            'redim the angles array to the correct number
            ReDim Preserve aTAngs(aTCt)
            ' Sorting indices 1 to aTCt puts the angles in ascending order, so each chord joins
            ' neighbouring spokes.
            Array.Sort(aTAngs, 1, aTCt)

            'expand according to the radial margins
            If myMargins.Absolute Then

                'margins are absolute units 
                aRMin -= myMargins.Left
                aRmax += myMargins.Right

            Else

                Dim aSpan As Double = aRmax - aRMin
                aRMin -= aSpan * myMargins.Left
                ' The relative branch widens both ends by a fraction of the original span. For
                ' example, with radii 10 to 20 and margins of 0.1, aRMin becomes 9 and aRmax
                ' becomes 20 + 10 * 0.1 = 21.
                aRmax += aSpan * myMargins.Right

            End If
            'update the theta cord based on the initial radial coord
            For aCnt As Integer = 1 To aCt

                Select Case myGLs.Item(aCnt).Direction
                    Case GridLineDirections.T

                        ' Each spoke runs outward along its angle from aRMin to aRmax; CLLocal is
                        ' written field by field and marked alive.
                        Dim aCurCord As Double = cApp.DegToRadDouble(myGLs.Item(aCnt).Cord)
                        myGLs.GridLines(aCnt).CLLocal.Pt1.X = aRMin * Math.Cos(aCurCord)
                        myGLs.GridLines(aCnt).CLLocal.Pt1.Y = aRMin * Math.Sin(aCurCord)
                        myGLs.GridLines(aCnt).CLLocal.Pt2.X = aRmax * Math.Cos(aCurCord)
                        myGLs.GridLines(aCnt).CLLocal.Pt2.Y = aRmax * Math.Sin(aCurCord)
                        myGLs.GridLines(aCnt).CLLocal.Alive = True

                End Select

            Next
            ' myLins is rebuilt on every call, so chord segments do not pile up across
            ' regenerations.
            myLins = New sLines2D(0)
            For aCnt As Integer = 1 To aCt

                Select Case myGLs.Item(aCnt).Direction
                    Case GridLineDirections.R
                        'check bubble location, for the start end the outer bound is the radial margin outside the anchor radial line
                        If myGLs.GridLines(aCnt).BubbleLoc = GridBubleLocations.AtStart Then

                            ' Chords need at least two T angles; with fewer, R lines keep their
                            ' previous CLLocal. With the bubble at start, the grid line is the
                            ' first chord, extended at its start by myMargins.Left, and the chords
                            ' from the second angle onward go to myLins. For example, angles 0,
                            ' 30, 60 and 90 give the grid line from 0 to 30 and extra chords from
                            ' 30 to 60 and 60 to 90.
                            If aTCt > 1 Then

                                Dim aCnt1 As Double = cApp.DegToRadDouble(aTAngs(1))
                                Dim aCnt2 As Double = cApp.DegToRadDouble(aTAngs(2))

                                Dim aCns As Double = myGLs.GridLines(aCnt).Cord
                                myGLs.GridLines(aCnt).CLLocal.Pt1.X = aCns * Math.Cos(aCnt1)
                                myGLs.GridLines(aCnt).CLLocal.Pt1.Y = aCns * Math.Sin(aCnt1)
                                myGLs.GridLines(aCnt).CLLocal.Pt2.X = aCns * Math.Cos(aCnt2)
                                myGLs.GridLines(aCnt).CLLocal.Pt2.Y = aCns * Math.Sin(aCnt2)
                                myGLs.GridLines(aCnt).CLLocal.ExpandShrink(myMargins.Left, 0, False)
                                myGLs.GridLines(aCnt).CLLocal.Alive = True

                                For aTCnt As Integer = 2 To aTCt - 1

                                    aCnt1 = cApp.DegToRadDouble(aTAngs(aTCnt))
                                    aCnt2 = cApp.DegToRadDouble(aTAngs(aTCnt + 1))
                                    Dim aLine As New sLine2D(0, 0, 0, 0)
                                    aLine.Pt1.X = aCns * Math.Cos(aCnt1)
                                    aLine.Pt1.Y = aCns * Math.Sin(aCnt1)
                                    aLine.Pt2.X = aCns * Math.Cos(aCnt2)
                                    aLine.Pt2.Y = aCns * Math.Sin(aCnt2)
                                    ' IDName records the index of the owning R line.
                                    aLine.IDName = aCnt.ToString
                                    aLine.Alive = True
                                    myLins.Add(aLine)

                                Next

                            End If
                        Else
                            'if the bubble loc is at the end, the outer bound is the bound 
                            If aTCt > 1 Then

                                Dim aCnt1 As Double
                                Dim aCnt2 As Double
                                Dim aCns As Double = myGLs.GridLines(aCnt).Cord
                                For aTCnt As Integer = 1 To aTCt - 2

                                    aCnt1 = cApp.DegToRadDouble(aTAngs(aTCnt))
                                    aCnt2 = cApp.DegToRadDouble(aTAngs(aTCnt + 1))
                                    Dim aLine As New sLine2D(0, 0, 0, 0)
                                    aLine.Pt1.X = aCns * Math.Cos(aCnt1)
                                    aLine.Pt1.Y = aCns * Math.Sin(aCnt1)
                                    aLine.Pt2.X = aCns * Math.Cos(aCnt2)
                                    aLine.Pt2.Y = aCns * Math.Sin(aCnt2)
                                    aLine.IDName = aCnt.ToString
                                    aLine.Alive = True
                                    myLins.Add(aLine)

                                Next

                                aCnt1 = cApp.DegToRadDouble(aTAngs(aTCt - 1))
                                aCnt2 = cApp.DegToRadDouble(aTAngs(aTCt))
                                myGLs.GridLines(aCnt).CLLocal.Pt1.X = aCns * Math.Cos(aCnt1)
                                myGLs.GridLines(aCnt).CLLocal.Pt1.Y = aCns * Math.Sin(aCnt1)
                                myGLs.GridLines(aCnt).CLLocal.Pt2.X = aCns * Math.Cos(aCnt2)
                                myGLs.GridLines(aCnt).CLLocal.Pt2.Y = aCns * Math.Sin(aCnt2)
                                myGLs.GridLines(aCnt).CLLocal.ExpandShrink(0, myMargins.Right, False)
                                myGLs.GridLines(aCnt).CLLocal.Alive = True

                            End If

                        End If
                End Select
            Next

            'reverse the origin rotation
            Dim aAngRads As Double = -myOrigin.Rot.Z

            'build translate matrix from origin
            Dim aDX As Double = myOrigin.Point.X
            Dim aDY As Double = myOrigin.Point.Y

            'main gridlines
            For aCnt As Integer = 1 To aCt

                ' Every grid line, spoke or chord, gets CLGlobal and CLine from its CLLocal after
                ' rotation and translation.
                Dim aLL As sLine2D = myGLs.GridLines(aCnt).CLLocal

                If (aAngRads <> 0) Then

                    aLL.Rotate(aAngRads)

                End If
                aLL.Move(aDX, aDY)
                myGLs.GridLines(aCnt).CLGlobal = aLL
                myGLs.GridLines(aCnt).CLine = aLL

            Next

            'additional lines
            For aCnt As Integer = 1 To myLins.Count

                ' Extra chords have no separate local copy, so they are rotated and moved where
                ' they are stored.
                If (aAngRads <> 0) Then

                    myLins.Lines(aCnt).Rotate(aAngRads)

                End If
                myLins.Lines(aCnt).Move(aDX, aDY)

            Next

        End If

    End Function

#End Region

#Region " Drawing "

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return myDispTag
        End Get
        Set(value As String)
            myDispTag = value
        End Set
    End Property

    ''' <summary>
    ''' Every instance compares equal, so sorting never orders grid systems against each other.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Return 0
    End Function

    ''' <summary>
    ''' Before drawing, the system's draw and text properties are pushed onto every grid line and
    ''' extra line, overriding their own. Dimension lines take their line, fill and text colors from
    ''' the text color. The order is grid lines, then extra lines, then dimensions, so dimensions
    ''' paint on top.
    ''' </summary>
    Public Function Draw2D(inPaper As Graphics, inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D

        Dim aCt As Integer
        Dim aLCt As Integer
        Dim aRes As Boolean

        aLCt = myGLs.Count
        For aCt = 1 To aLCt

            myGLs.GridLines(aCt).DrawProperties = myDrawProps
            myGLs.GridLines(aCt).TextProperties = myTextProps
            myGLs.Item(aCt).Draw2D(inPaper, inViewer)

        Next

        'if there are additional lines, draw them 
        aLCt = myLins.Count
        For aCt = 1 To aLCt

            myLins.Lines(aCt).DrawProperties = myDrawProps
            myLins.Lines(aCt).TextProperties = myTextProps
            myLins.Item(aCt).Draw2D(inPaper, inViewer)

        Next

        'and dimlines
        aLCt = myDLs.Count
        For aCt = 1 To aLCt

            Dim aDl As sDimLine2D = myDLs.Item(aCt)
            aDl.DrawProps.LineColor = myTextProps.Color
            aDl.DrawProps.FillColor1 = myTextProps.Color
            aDl.DrawProps.Filled = True
            aDl.TextProps.Color = myTextProps.Color
            aDl.TextProps.VAlign = myTextProps.VAlign
            aDl.Draw2D(inPaper, inViewer)

        Next

        Return aRes

    End Function

#Region " Saved Properties "


    ''' <summary>
    ''' Builds a dimension between two points, captioned with the length in the current work units.
    ''' A span no longer than ten times the point-merge tolerance returns a dimension with an empty
    ''' caption, which callers treat as none.
    ''' </summary>
    Private Function GetDimensionLine(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As sDimLine2D

        Dim aLine As New sLine2D(inX1, inY1, inX2, inY2)
        Dim aLen As Double = aLine.Length
        If (aLen > cApp.Tol.PointMerge * 10) Then

            Dim aCaption As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(aLen, DataTypes.Length)
            Dim aDL As New sDimLine2D(aCaption, aLine.Pt1, aLine.Pt2, aLine.Pt2)
            aDL.DrawProps.LineColor = myTextProps.Color
            aDL.DrawProps.FillColor1 = myTextProps.Color
            aDL.DrawProps.Filled = True
            aDL.TextProps.Color = myTextProps.Color
            aDL.TextProps.VAlign = myTextProps.VAlign

            Return aDL

        Else

            Return New sDimLine2D("")

        End If

    End Function
    ''' <summary>
    ''' Same as GetDimensionLine, except the length is multiplied by the scale factor before the
    ''' tolerance test and the caption, and the result is written to inGRF instead of returned.
    ''' </summary>
    Private Function WriteDimensionToGrFile(inGRF As cGraphicFileWriter, inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As FunctionResponse

        Dim aLine As New sLine2D(inX1, inY1, inX2, inY2)
        Dim aLen As Double = aLine.Length * myScaleFact
        If (aLen > cApp.Tol.PointMerge * 10) Then

            Dim aCaption As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(aLen, DataTypes.Length)
            Dim aDL As New sDimLine2D(aCaption, aLine.Pt1, aLine.Pt2, aLine.Pt2)
            aDL.DrawProps.LineColor = myTextProps.Color
            aDL.DrawProps.FillColor1 = myTextProps.Color
            aDL.DrawProps.Filled = True
            aDL.TextProps.Color = myTextProps.Color
            aDL.TextProps.VAlign = myTextProps.VAlign
            inGRF.WriteDimLine2D(aDL)

        End If

    End Function

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return myDrawProps
        End Get
        Set(value As sDrawProperties)
            myDrawProps = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the value cached by the last UpdateBounds call that found grid lines.
    ''' </summary>
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        Return myBounds
    End Function

    ''' <summary>
    ''' Moves only the current drawable geometry: CLine, dimensions and extra lines. CLLocal,
    ''' CLGlobal and the origin are untouched, so the next generation rebuilds CLine from CLGlobal
    ''' and the move is lost.
    ''' </summary>
    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Move

        For aCt As Integer = 1 To myGLs.Count

            myGLs.GridLines(aCt).CLine.Move(inDx, inDy)

        Next
        For aCt As Integer = 1 To myDLs.Count

            myDLs.DimLines(aCt).Move(inDx, inDy)

        Next
        For aCt As Integer = 1 To myLins.Count

            myLins.Lines(aCt).Move(inDx, inDy)

        Next

    End Sub
    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads tags until '/GridSystem2D' or inEndTag. Translation and Rotation are held until that
    ''' end tag and then placed on a fresh origin, so the origin scale returns to its default.
    ''' Nothing is regenerated here.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML


        Dim inTr As Boolean
        Dim aTrans As sPoint2D
        Dim aRot = New sPoint3D

        Do While (inFile.EOF = False)

            inFile.ReadNextLine()
            ' Option Compare Text makes these tag matches case-insensitive.
            Select Case inFile.TagText()

                Case "SysType"

                    Try

                        ' Option Strict Off lets the Object returned by Enum.Parse be assigned
                        ' directly; any name that fails to parse falls back to Ortho.
                        myType = [Enum].Parse(GetType(GridSystemTypes), inFile.ValString)

                    Catch ex As Exception

                        myType = GridSystemTypes.Ortho

                    End Try

                Case "Translation"

                    aTrans = New sPoint2D(inFile.AttributesDouble(","))

                Case "Rotation"

                    aRot = New sPoint3D(inFile.AttributesDouble(","))

                Case "DrawLocation"

                    Dim aPt As New sPoint2D(inFile.AttributesDouble(","))

                Case "AddDimMargin"
                    AddDimMargin = inFile.ValBool

                Case "AddDimesions"
                    AddDimesions = inFile.ValBool

                Case "ScaleFactor"

                    myScaleFact = inFile.ValDouble

                Case "Margins"
                    myMargins = New sMargins2D(inFile.AttributesDouble(","))

                Case "GridLines2D"
                    ' The grid-line end tag is fixed, while dimension and extra lines end at the
                    ' closing tag derived from the current line.
                    myGLs.ReadFromXML(inFile, "/GridLines2D")

                Case "DimLines"

                    myDLs.ReadFromXML(inFile, inFile.TagTextEnd())

                Case "Lines2D"

                    myLins.ReadFromXML(inFile, inFile.TagTextEnd())

                Case "/GridSystem2D", inEndTag

                    myOrigin = New sOriginPoint(0.0)
                    myOrigin.Rot = aRot
                    myOrigin.Point.X = aTrans.X
                    myOrigin.Point.Y = aTrans.Y
                    Exit Do

            End Select

        Loop

        Return inTr

    End Function

    Public Sub Rotate(inAngle As Double) Implements iGraphicEntity2D.Rotate


    End Sub

    Public Sub Rotate(inCX As Double, inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    ''' <summary>
    ''' Scales CLine, dimensions and extra lines, as Move does; the local and global lines and the
    ''' origin keep their values.
    ''' </summary>
    Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Scale

        For aCt As Integer = 1 To myGLs.Count

            myGLs.GridLines(aCt).CLine.Scale(inDx, inDy)

        Next
        For aCt As Integer = 1 To myDLs.Count

            myDLs.DimLines(aCt).Scale(inDx, inDy)

        Next
        For aCt As Integer = 1 To myLins.Count

            myLins.Lines(aCt).Scale(inDx, inDy)

        Next
    End Sub

    Public Sub ScaleToFitInRectangle(inRect As sRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Return Nothing
    End Function

    Public Function SelectInRectangle(inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Return Nothing
    End Function

    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return myTextProps
        End Get
        Set(value As sTextProperties)
            myTextProps = value
        End Set
    End Property
    ''' <summary>
    ''' Produces the local input class boundaries
    ''' </summary>
    ''' <param name="inBound"></param>
    Private Sub UpdateLocalModelBounds(ByRef inBound As sBounds2D)

        Dim aCt As Integer
        Dim aLCt As Integer
        ' Only coordinates strictly between -1e6 and 1e6 are used. X-direction coordinates set the
        ' X range, Y-direction ones set the Y range, and T lines add their CLine bounds; R lines
        ' add nothing here.
        Dim aMX As Double = 1000000.0

        aLCt = myGLs.Count
        Dim aLocalBnds As New sBounds2D(0.0)
        For aCt = 1 To aLCt

            If (myGLs.Item(aCt).Cord > -aMX) And (myGLs.Item(aCt).Cord < aMX) Then

                Select Case myGLs.Item(aCt).Direction
                    Case GridLineDirections.X
                        aLocalBnds.MinX = Math.Min(aLocalBnds.MinX, myGLs.Item(aCt).Cord)
                        aLocalBnds.MaxX = Math.Max(aLocalBnds.MaxX, myGLs.Item(aCt).Cord)
                    Case GridLineDirections.Y
                        aLocalBnds.MinY = Math.Min(aLocalBnds.MinY, myGLs.Item(aCt).Cord)
                        aLocalBnds.MaxY = Math.Max(aLocalBnds.MaxY, myGLs.Item(aCt).Cord)
                    Case GridLineDirections.T


                        myGLs.Item(aCt).CLine.UpdateBounds(aLocalBnds)

                End Select

            End If

        Next

        'if there are still invalid bounds, update by the default bounds
        If (aLocalBnds.Width > Single.MaxValue / 10) Then

            ' An axis still wider than Single.MaxValue / 10 takes its range from the incoming
            ' bounds instead.
            aLocalBnds.MinX = inBound.MinX
            aLocalBnds.MaxX = inBound.MaxX

        End If
        If (aLocalBnds.Height > Single.MaxValue / 10) Then

            aLocalBnds.MinY = inBound.MinY
            aLocalBnds.MaxY = inBound.MaxY

        End If

        ' Absolute margins are added per side in model units; otherwise AdjustByMargins applies
        ' them. For example, X coordinates 0 to 12000 with absolute left and right margins of 500
        ' give a range of -500 to 12500.
        If (myMargins.Absolute = True) Then

            aLocalBnds.MinX -= myMargins.Left
            aLocalBnds.MinY -= myMargins.Bottom

            aLocalBnds.MaxX += myMargins.Right
            aLocalBnds.MaxY += myMargins.Top

        Else

            aLocalBnds.AdjustByMargins(myMargins)

        End If
        inBound.Update(aLocalBnds)

    End Sub

    ''' <summary>
    ''' Returns the overall bounds of the grid system
    ''' </summary>
    ''' <param name="inBound"></param>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

        ' Bounds come from the CLine geometry of grid lines and extra lines, skipping zero-length
        ' ones. Only if that result is invalid does it fall back to coordinate-based bounds,
        ' scaled by 1 over the scale factor. With no grid lines, neither myBounds nor inBound is
        ' touched.
        Dim aCt As Integer
        Dim aLCt As Integer

        aLCt = myGLs.Count
        If aLCt > 0 Then 'there's no point in saving in the data for empty grid

            'get the starting bounds from the gridlines
            Dim aBnd As New sBounds2D(0.0)
            For aCt = 1 To aLCt

                If myGLs.Item(aCt).CLine.Length() > 0 Then

                    myGLs.Item(aCt).CLine.UpdateBounds(aBnd)

                End If

            Next

            'if there are additional lines, add them as well to the general bounds
            For aCt = 1 To myLins.Count

                If (myLins.Item(aCt).Length() > 0) Then

                    myLins.Item(aCt).UpdateBounds(aBnd)

                End If

            Next

            'if the limits are improper, then get the limits from default method
            If aBnd.IsValid = False Then

                UpdateLocalModelBounds(aBnd)
                If myScaleFact <> 0 Then

                    aBnd.Scale(1 / myScaleFact, 1 / myScaleFact)

                End If

            End If
            myBounds = aBnd
            inBound.Update(aBnd)

        End If

    End Sub

    ''' <summary>
    ''' Writes in the same order and with the same property overrides as Draw2D.
    ''' </summary>
    Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

        Dim aCt As Integer
        Dim aLCt As Integer

        aLCt = myGLs.Count
        For aCt = 1 To aLCt

            myGLs.GridLines(aCt).DrawProperties = myDrawProps
            myGLs.GridLines(aCt).TextProperties = myTextProps
            myGLs.Item(aCt).WriteToGraphicFile(inGRF)

        Next

        'if there are additional lines, draw them 
        aLCt = myLins.Count
        For aCt = 1 To aLCt

            myLins.Lines(aCt).DrawProperties = myDrawProps
            myLins.Lines(aCt).TextProperties = myTextProps
            myLins.Lines(aCt).WriteToGraphicFile(inGRF)

        Next

        'and dimlines
        aLCt = myDLs.Count
        For aCt = 1 To aLCt

            Dim aDl As sDimLine2D = myDLs.Item(aCt)
            aDl.DrawProps.LineColor = myTextProps.Color
            aDl.DrawProps.FillColor1 = myTextProps.Color
            aDl.DrawProps.Filled = True
            aDl.TextProps.Color = myTextProps.Color
            aDl.TextProps.VAlign = myTextProps.VAlign
            aDl.WriteToGraphicFile(inGRF)

        Next

    End Function

    ''' <summary>
    ''' Writes this annotaion to the XML file
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML

        ' Element names match the cases in ReadFromXML. Only the origin point and rotation are
        ' written, not its scale. When XMLTag differs from GridSystem2D, readers must pass its end
        ' tag as inEndTag.
        Dim aTab As Integer

        'check xml tag
        If (XMLTag = "") Then

            XMLTag = "GridSystem2D"

        End If

        With inFile

            aTab = inTabs

            'node start
            .WriteNodeStart(XMLTag, inTabs)

            .WriteValueLine("AddDimMargin", AddDimMargin, aTab + 1)
            .WriteValueLine("AddDimesions", AddDimesions.ToString, aTab + 1)
            .WriteValueLine("ScaleFactor", cApp.DblToStr(myScaleFact), aTab + 1)

            .WriteValueLine("SysType", SystemType.ToString, aTab + 1)
            myOrigin.Point.WriteToXML(inFile, aTab + 1, "Translation")
            myOrigin.Rot.WriteToXML(inFile, aTab + 1, "Rotation")
            myMargins.WriteAttributesToXML(inFile, aTab + 1, "Margins")

            myGLs.WriteToXML(inFile, aTab + 1)
            myDLs.WriteToXML(inFile, aTab + 1)
            myLins.WriteToXML(inFile, aTab + 1)

            'node end
            .WriteNodeEnd(XMLTag, inTabs)

        End With

    End Function

    Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(inPg As sPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(inRect As sRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

#End Region

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        ' Option Strict Off converts the number 9 into the String return value.
        Return 9
    End Function

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Sub FlipAboutAxis(inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
    End Sub

    Public Sub FlipAboutLine(inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
    End Sub

    Public Property Tag As String
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property Edited As Boolean
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub

    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get

        End Get
        Set(value As sArrowHead)

        End Set
    End Property

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get

        End Get
        Set(value As sArrowHead)

        End Set
    End Property
#End Region

End Structure
