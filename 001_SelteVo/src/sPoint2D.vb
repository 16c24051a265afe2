' Holds a mutable 2D point (X, Y, plus a third value W) with drawing settings, and plugs it into
' the program's graphic-entity interface. The constructors set Alive, red DrawProps and a Dia
' taken from the point-merge tolerance. Move, Rotate, Scale and the flips change X and Y in place,
' and FlipAboutLine is built from Move and Rotate. WriteToXML and ReadFromXML round-trip the
' fields, and CheckOnPoint and CompareTo both test nearness against cApp.Tol.PointMerge. Because
' this is a Structure, the mutating methods only change the variable they are called on, not other
' copies.
Option Compare Text
Option Strict Off
Option Explicit On

Public Structure sPoint2D
    Implements iGraphicEntity2D, IComparable

    Public IDName As String
    Public X As Double
    Public Y As Double
    ''' <summary>
    ''' Third value that is read and written with X and Y; the sPoint3D constructor fills it from Z.
    ''' </summary>
    Public W As Double
    Public DrawProps As sDrawProperties 'Basic Drawing Properties
    ''' <summary>
    ''' Set to PointMerge times 1000 by the main constructors, scaled by Scale, and written to and
    ''' read from XML.
    ''' </summary>
    Public Dia As Double
    Public Alive As Boolean
    Public DispTag As String  'OVERRIDE the default tag of p"X"
    Public Tag As String

    ''' <summary>
    ''' Element name WriteToXML uses for the start node; it becomes "Point2DFull" when empty.
    ''' </summary>
    Public XMLTag As String


    Public Sub New(inX As Double, inY As Double)
        X = inX
        Y = inY
        Alive = True
        DrawProps = New sDrawProperties(Color.Red)
        Dia = cApp.Tol.PointMerge * 1000.0#
    End Sub


    Public Sub New(inX As Double, inY As Double, inW As Double)
        X = inX
        Y = inY
        W = inW
        Alive = True
        DrawProps = New sDrawProperties(Color.Red)
        Dia = cApp.Tol.PointMerge * 1000.0#
    End Sub

    Public Sub New(inPt As sPoint3D)
        X = inPt.X
        Y = inPt.Y
        W = inPt.Z

        Alive = True
        DrawProps = New sDrawProperties(Color.Red)
        Dia = cApp.Tol.PointMerge * 1000.0#
    End Sub
    ''' <summary>
    ''' Reads from index 1 and 2, skipping index 0, so {0, 5, 7} gives X=5 and Y=7; an upper bound
    ''' of 0 leaves both at zero. Alive, DrawProps and Dia are not set here and keep their structure
    ''' defaults.
    ''' </summary>
    Public Sub New(inVars() As Double)
        Dim max As Double = inVars.GetUpperBound(0)
        If max > 0 Then X = inVars(1)
        If max > 1 Then Y = inVars(2)
    End Sub


    Public Function Duplicate() As sPoint2D
        ' Returning Me from a Structure hands back a copy of its fields, so changing the result
        ' leaves this point unchanged.
        Duplicate = Me

    End Function


    Public Property PtF() As PointF
        Get
            ' X and Y are narrowed to Single here, so very large or finely detailed coordinates
            ' lose precision; the setter widens them back.
            PtF = New PointF(CSng(X), CSng(Y))
        End Get
        Set(value As PointF)
            X = value.X
            Y = value.Y
        End Set
    End Property


    Public Function ToVector2() As Vector2
        Dim rVal As Vector2
        rVal.X = CSng(X)
        rVal.Y = CSng(Y)
        ToVector2 = rVal
    End Function
    Public Function ToGMPoint() As sGMPoint
        Return New sGMPoint(X, Y, 0, "")
    End Function

    Public Function CheckOnPoint(inPt As sPoint2D) As Boolean
        ' Returns the default False when farther than the tolerance; a distance exactly equal to
        ' PointMerge still counts as on the point.
        If DistanceFromPoint(inPt) > cApp.Tol.PointMerge Then Exit Function
        CheckOnPoint = True
    End Function

    Public Function DistanceFromPoint(inPt As sPoint2D) As Double
        Return Math.Sqrt(((X - inPt.X) ^ 2) + ((Y - inPt.Y) ^ 2))

    End Function

    Public Function DistanceFromLine(inLin As sLine2D) As Double
        ' Passes this point and the line's two end points to mVectors.
        Return mVectors.PointDistFromLineSegment2D(Me, inLin.Pt1, inLin.Pt2)
    End Function

    Public Function DistanceFromRay(inLin As sLine2D) As Double
        Return mVectors.PointDistFromRay2D(Me, inLin.Pt1, inLin.Pt2)
    End Function

    Public Sub FlipAboutX()
        Y = -Y
    End Sub

    Public Sub FlipAboutY()
        X = -X
    End Sub

    Public Function IsValid() As Boolean

        ' Only X and Y are checked; a NaN or infinite W or Dia still passes.
        If Double.IsNaN(X) Or Double.IsNegativeInfinity(X) Or Double.IsPositiveInfinity(X) Then
            IsValid = False
        ElseIf Double.IsNaN(Y) Or Double.IsNegativeInfinity(Y) Or Double.IsPositiveInfinity(Y) Then
            IsValid = False
        Else
            IsValid = True
        End If
    End Function
    Public Sub Rotate(inVal As Double) Implements iGraphicEntity2D.Rotate
        ' inVal is divided by cApp.PI180 before Cos and Sin. The matrix turns the point clockwise
        ' about the origin: when c=0 and s=1, (1,0) becomes (0,-1).
        Dim c As Double = Math.Cos(inVal / cApp.PI180)
        Dim s As Double = Math.Sin(inVal / cApp.PI180)
        Dim Xn As Double = X
        Dim Yn As Double = Y
        X = (Xn * c) + (Yn * s)
        Y = (-Xn * s) + (Yn * c)

    End Sub

    ''' <summary>
    ''' The caller supplies the cosine and sine directly, and the same matrix is applied: with (0,1)
    ''' the point (2,3) becomes (3,-2).
    ''' </summary>
    Public Sub Rotate(inCx As Double, inCy As Double) Implements iGraphicEntity2D.Rotate
        Dim Xn As Double = X
        Dim Yn As Double = Y
        X = (Xn * inCx) + (Yn * inCy)
        Y = (-Xn * inCy) + (Yn * inCx)

    End Sub


    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Move
        X += inDx
        Y += inDy
    End Sub

    Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Scale
        X *= inDx
        Y *= inDy
        ' Dia is scaled by the mean of the two factors, so factors 2 and 4 multiply it by 3.
        Dia = Dia * (inDx + inDy) / 2.0#
    End Sub

    Public Sub MirrorAboutX()
        Y = -Y
    End Sub
    Public Sub MirrorAboutY()
        X = -X
    End Sub

    ''' <summary>
    ''' The bounds passed in are widened in place, so the caller must seed them with values that any
    ''' real point will replace (for example a large MinX).
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Dim lim As Double = 1.0E+12
        ' Coordinates beyond 1e12 in magnitude are left out so that they do not stretch the
        ' bounds.
        If X < -lim Or Y < -lim Or X > lim Or Y > lim Then
            If cApp.ForTesting Then
            End If
            Exit Sub
        End If
        ' The comparisons are made in Single, matching the bounds type.
        inBound.MinX = Math.Min(inBound.MinX, CSng(X))
        inBound.MinY = Math.Min(inBound.MinY, CSng(Y))
        inBound.MaxX = Math.Max(inBound.MaxX, CSng(X))
        inBound.MaxY = Math.Max(inBound.MaxY, CSng(Y))

    End Sub
    ' ''  Subs for iGraphicEntity2D
    Public Function Draw2D(inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        inViewer.DrawPoint(inPaper, Me)
    End Function


    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        Dim tStr As String
        ' Reads line by line until the end tag or end of file. Tag names match without regard to
        ' case because of Option Compare Text, and unknown tags are skipped. Fields that are
        ' absent keep their current values.
        While inFile.EOF = False
            inFile.ReadNextLine()
            tStr = inFile.TagText
            Select Case tStr
                ' "Caption" is accepted as an alternative name for IDName.
                Case "Caption", "IDName" : IDName = inFile.ValString
                Case "X" : X = inFile.ValDouble
                Case "Y" : Y = inFile.ValDouble
                Case "W" : W = inFile.ValDouble
                Case "DispTag" : DispTag = inFile.ValString
                Case "Tag" : Tag = inFile.ValString
                Case "Dia" : Dia = inFile.ValDouble
                ' Goes through the DrawProperties property, which stores into DrawProps.
                Case "DrawProperties" : DrawProperties = New sDrawProperties(inFile.AttributesString(","))

                ' "/Point2DFull" also ends the loop, matching the closing node that WriteToXML
                ' always writes.
                Case inEndTag, "/Point2DFull" : Exit While
            End Select
        End While
    End Function


    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML

        ' The default is stored back into XMLTag, so later writes of this same variable keep it.
        If XMLTag = "" Then XMLTag = "Point2DFull"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            ' IDName, DispTag and Tag are written only when non-empty, while the numeric fields
            ' are always written.
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            .WriteValueLine("X", cApp.DblToStr(X), inTabs + 1)
            .WriteValueLine("Y", cApp.DblToStr(Y), inTabs + 1)
            .WriteValueLine("W", cApp.DblToStr(W), inTabs + 1)
            .WriteValueLine("Dia", cApp.DblToStr(Dia), inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            DrawProps.WriteToXML(inFile, inTabs + 1)

            .WriteNodeEnd("Point2DFull", inTabs)
        End With
    End Function

    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean

        With inFile
            ' The attributes are passed as alternating name and value entries: X, then its value,
            ' then Y, then its value.
            .WriteAttributeLine(inTag, inTabs, New String() {"X", cApp.DblToStr(X), "Y", cApp.DblToStr(Y)})
        End With
    End Function

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get

        Set(value As String)
            DispTag = value
        End Set
    End Property
    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return DrawProps
        End Get

        Set(value As sDrawProperties)
            DrawProps = value
        End Set
    End Property

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function

    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile


    End Function

    Public Sub ScaleToFitInRectangle(inRect As sRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function

    Public Function SelectInRectangle(inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        ' Containment is decided entirely by the rectangle's CheckPointInside.
        If inRect.CheckPointInside(Me) Then SelectInRectangle = True Else SelectInRectangle = False
    End Function

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get

        End Get
        Set(value As sTextProperties)

        End Set
    End Property

    Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WritePoint2D(Me)

    End Function
    Public Sub Clip(inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    '' ''  Function for IComparable

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' This is not an ordering: it reports only whether the other point lies within PointMerge.
        ' A failed cast is caught and yields None.
        Dim tFinalResult As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim ot As sPoint2D = CType(obj, sPoint2D)
            Dim tGap As Double = cApp.Tol.PointMerge
            Dim tDist As Double = (DistanceFromPoint(ot))
            If tDist <= tGap Then
                ' Any distance up to and including the tolerance counts, so two points 0.001 apart
                ' match when PointMerge is 0.001.
                tFinalResult = ObjectCompareResults.PartailMatch
            End If
        Catch ex As Exception
        End Try
        Return tFinalResult
    End Function

    '' '' Function for iGraphicEntity2D

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sPoint2D.ToString
    End Function
    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        Select Case inAxis
            ' A point has no local frame, so the global and local axes are handled the same way.
            Case FlipAxisTypes.GlobalX, FlipAxisTypes.LocalX : Y = -Y

            Case FlipAxisTypes.GlobalY, FlipAxisTypes.LocalY : X = -X

        End Select
    End Sub
    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
        ' With a tax of 0 and Pt1 at (0,1), the point (2,3) moves to (2,2), is negated to (2,-2),
        ' and returns to (2,-1), its mirror across y=1.
        Dim tax As Double = inLine.AngleDeg

        ' The order matters: translate to Pt1, rotate by tax (clockwise, onto X), negate Y, rotate
        ' by -tax, then translate back. Each step is undone in reverse.
        Me.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
        Me.Rotate(tax)
        Y = -Y
        Me.Rotate(-tax)

        Me.Move(inLine.Pt1.X, inLine.Pt1.Y)

    End Sub

    ''' <summary>
    ''' Exposes Tag under this private name and carries no Implements clause.
    ''' </summary>
    Private Property iGraphicEntity2D_Tag As String
        Get
            Return Tag
        End Get
        Set(value As String)
            Tag = value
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

#Region "Private Statements"
#End Region

End Structure
