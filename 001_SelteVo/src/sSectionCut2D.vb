' Draws a section-cut marker: a cut line with a symbol at each end and a caption. It draws on
' screen through GDI+ and writes the same marker to a graphic file as plain lines, circles and
' text boxes. Both paths first build the marks in a local frame where the cut runs from (0,0) to
' (Len,0), then map that frame onto the stored line. On screen this uses a Graphics transform that
' must be reset afterwards; for the file, each piece is rotated and moved. The mark style at each
' end comes from drawing preferences indexed by MembTag, and Option Compare Text makes every = and
' Select Case string test here case-insensitive.
Option Compare Text

Imports System.Drawing

''' <summary>
''' A value type: assigning an instance copies its fields, so changes made through a copy do not
''' reach the stored entity.
''' </summary>
Public Structure sSectionCut2D
    Implements iGraphicEntity2D

    Public IDName As String

    Public BaseViewID As String
    Public Caption As String

    ''' <summary>
    ''' The cut line in model coordinates. Move, Rotate, Scale and UpdateBounds act on it alone, and
    ''' every mark and caption position is derived from it each time the entity is drawn or written.
    ''' </summary>
    Public CLine As sLine2D
    ''' <summary>
    ''' Set by the constructors and round-tripped through XML by enum name. The drawing and
    ''' file-writing code picks mark styles from the preference lookup keyed by MembTag, not from
    ''' these two fields.
    ''' </summary>
    Public StartSymb As SectionMarkTypes
    Public EndSymb As SectionMarkTypes

    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties

    Public ModelType As DetModelTypes
    Public ViewDepth As Double
    Public Flipped As Boolean
    Public ScaleX As Double
    Public ScaleY As Double
    ''' <summary>
    ''' Text form of a model-type number. Drawing converts it to an integer index into the start and
    ''' end section-symbol preferences. An empty or unset value selects index 0, because VB string
    ''' equality treats Nothing as "".
    ''' </summary>
    Public MembTag As String
    ''' <summary>
    ''' Optional reference text placed inside the circle of a CircTriLine mark; empty means none is
    ''' drawn.
    ''' </summary>
    Public RefTag As String
    Public DispTag As String

    Public Alive As Boolean

    ''' <summary>
    ''' Element name for XML. WriteToXML fills in SectionCut2D when it is empty, and ReadFromXML
    ''' stops at its closing tag.
    ''' </summary>
    Public XMLTag As String
    Public Tag As String

    ''' <summary>
    ''' Builds a cut tied to a base view, with unit scale, Simple symbols at both ends, and MembTag
    ''' set from the model type so drawing can look up the preferred mark styles.
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inModelType As DetModelTypes, ByVal inBaseViewID As String, ByVal inLine As sLine2D)
        Caption = inCap
        CLine = inLine
        ModelType = inModelType
        ScaleX = 1 : ScaleY = 1
        Alive = True
        StartSymb = SectionMarkTypes.Simple
        EndSymb = SectionMarkTypes.Simple
        BaseViewID = inBaseViewID
        MembTag = Str(inModelType)
        ModelType = inModelType
    End Sub

    ''' <summary>
    ''' Builds a cut with explicit end symbols and no base view. MembTag stays unset, which the
    ''' drawing code treats as preference index 0.
    ''' </summary>
    Public Sub New(ByVal inStartSymb As SectionMarkTypes, ByVal inEndSymb As SectionMarkTypes, ByVal inCap As String, ByVal inLine As sLine2D)
        Caption = inCap
        CLine = inLine
        StartSymb = inStartSymb
        EndSymb = inEndSymb
        ScaleX = 1 : ScaleY = 1
        Alive = True
    End Sub

    ''' <summary>
    ''' Screen drawing entry point; all the drawing happens in DrawSectionLine.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        DrawSectionLine(inPaper, inViewer)

    End Function

    ''' <summary>
    ''' Draws in device space. It sets a transform so the cut lies on the positive x axis from its
    ''' device start point, draws the line and both end marks in that frame, then disposes the GDI
    ''' objects and resets the transform. Nothing is drawn, and the transform is left untouched,
    ''' when DrawProps.Visible is false.
    ''' </summary>
    Private Function DrawSectionLine(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim TmpLine As sLine2D = CLine

        Dim TmpAng As Double

        ' The model line's angle is negated before it becomes the device rotation;
        ' WriteToGraphicFile uses the same negated angle.
        TmpAng = TmpLine.AngleDeg
        TmpAng = -TmpAng
        If DrawProps.Visible Then
            ' Converted to device units so that its length matches the pixel distance drawn in the
            ' rotated frame.
            Dim L As sLine2D = inViewer.DeviceLineFromLine2D(TmpLine)
            ' the length used for the section marks not used in detailing
            Dim AHS As Double = cApp.GetBasicArrowSize()
            Dim AHB As Double = cApp.GetBasicArrowSize()
            Dim Len As Double
            Len = L.Length
            Dim DetFont As Font = TextProps.GetFont()
            Dim DetInner As Brush = TextProps.GetBrush
            Dim DetP As Pen = DrawProps.GetPen()
            Dim TmpCap As String = Caption
            ' The caption copy is uppercased here only for the Simple marks drawn below; the
            ' circle and triangle mark reads Caption directly.
            If TextProps.AllCaps Then
                TmpCap = TmpCap.ToUpper
            End If
            ' Origin at the device start point, rotated so local x runs along the cut. This
            ' replaces any existing transform, and ResetTransform at the end restores identity,
            ' not the earlier transform.
            Dim mP As New System.Drawing.Drawing2D.Matrix()
            mP.Translate(L.Pt1.X, L.Pt1.Y)
            mP.Rotate(CSng(TmpAng))
            inPaper.Transform = mP

            Dim MTag As Integer
            If MembTag = "" Then
                MTag = 0
            Else
                MTag = MembTag
            End If
            ' In the rotated frame, the cut runs from the origin to x = Len on the x axis.
            Dim TmpSL As New sLine2D(0, 0, Len, 0)
            ' Draw the center line
            inPaper.DrawLine(DetP, TmpSL.Pt1F, TmpSL.Pt2F)
            ' draw end mark at start point
            Dim SecMarkType As SectionMarkTypes = cAppDet.PrefMain.Drg.Symbols.SectSymbStart(MTag)
            ' Start marks rise from x = 0 toward negative local y, to twice the arrow size.
            ' Example with arrow size 10: hw = 5 and hh = -20.
            Select Case SecMarkType
                Case SectionMarkTypes.None
                    ' very little mark
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = -AHB * 2
                    ' Narrowing the pen here also affects every later line drawn with DetP in this
                    ' call, including the end mark.
                    DetP.Width = 1
                    CLS(1) = New sLine2D(0, 0, 0, hh)
                    ' A vertical tick plus a slanted line from (hw,0) that meets the tick's tip,
                    ' forming a small wedge.
                    CLS(2) = New sLine2D(hw, 0, 0, hh)
                    For i As Integer = 1 To CLX
                        inPaper.DrawLine(DetP, CLS(i).Pt1F, CLS(i).Pt2F)
                    Next
                Case SectionMarkTypes.Simple
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = -AHB * 2
                    CLS(1) = New sLine2D(0, 0, 0, hh)
                    ' Two parallel ticks hw apart. With arrow size 10 they run from y 0 to -20 at
                    ' x = 0 and x = 5.
                    CLS(2) = New sLine2D(hw, 0, hw, hh)
                    For i As Integer = 1 To CLX
                        inPaper.DrawLine(DetP, CLS(i).Pt1F, CLS(i).Pt2F)
                    Next
                    ' The caption sits beyond the tick tips at (hw, -2.5 × arrow size), for
                    ' example (5, -25), so the text starts level with the second tick.
                    hh = -AHB * 2.5
                    Dim P1 As New PointF(hw, hh)
                    inPaper.DrawString(TmpCap, DetFont, DetInner, P1)

                Case SectionMarkTypes.TriLine, SectionMarkTypes.CircTriLine
                    Dim hh As Double = -AHB * 2
                    Dim CLine1 As New sLine2D(0, 0, 0, hh)
                    DetP.Width = 1
                    ' The tick from (0,0) to (0,hh) only supplies the anchor and base length; the
                    ' helper draws the actual stem, triangle and text.
                    DrawCicleTriangleTextMark(inPaper, inViewer, CLine1, DetP, DetInner, DetFont, AHS, SecMarkType)

                ' Any other mark type draws nothing at this end.
                Case Else
            End Select
            ' fromt mark at the end of section line
            SecMarkType = cAppDet.PrefMain.Drg.Symbols.SectSymbEnd(MTag)
            ' Mirrors the start-mark cases at x = Len, with the second tick or wedge placed inward
            ' at Len - hw.
            Select Case SecMarkType
                Case SectionMarkTypes.None
                    ' very little mark
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = -AHB * 2
                    DetP.Width = 1
                    CLS(1) = New sLine2D(Len - hw, 0, Len, hh)
                    CLS(2) = New sLine2D(Len, 0, Len, hh)
                    For i As Integer = 1 To CLX
                        inPaper.DrawLine(DetP, CLS(i).Pt1F, CLS(i).Pt2F)
                    Next
                Case SectionMarkTypes.Simple
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = -AHB * 2
                    CLS(1) = New sLine2D(Len - hw, 0, Len - hw, hh)
                    CLS(2) = New sLine2D(Len, 0, Len, hh)
                    For i As Integer = 1 To CLX
                        inPaper.DrawLine(DetP, CLS(i).Pt1F, CLS(i).Pt2F)
                    Next
                    hh = -AHB * 2.5
                    Dim P1 As New PointF(hw, hh)
                    ' The caption is right-aligned so that it ends at the inner tick. Example: Len
                    ' 200, hw 5, text width 30 gives x = 165.
                    Dim sz As SizeF = inPaper.MeasureString(TmpCap, DetFont)
                    P1 = New PointF(Len - hw - sz.Width, hh)
                    inPaper.DrawString(TmpCap, DetFont, DetInner, P1)

                Case SectionMarkTypes.TriLine, SectionMarkTypes.CircTriLine
                    Dim hh As Double = -AHB * 2
                    Dim CLine1 As New sLine2D(Len, 0, Len, hh)
                    DetP.Width = 1
                    DrawCicleTriangleTextMark(inPaper, inViewer, CLine1, DetP, DetInner, DetFont, AHS, SecMarkType)

                Case Else
            End Select

            ' These were created for this call by GetFont, GetBrush and GetPen, so they are
            ' released here.
            DetFont.Dispose()
            DetP.Dispose()
            DetInner.Dispose()
            ' Without this reset, entities drawn after this one would inherit the rotation and
            ' offset.
            inPaper.ResetTransform()
        End If

    End Function

    Public Function DrawCicleTriangleTextMark(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, ByRef inLine As sLine2D, ByVal inPen As Pen, ByVal inBr As Brush, ByVal inFont As Font, ByRef inMarkW As Double, ByVal inType As SectionMarkTypes) As Boolean
        Dim TxtSz As SizeF
        Dim hw As Double
        Dim ht As Double
        Dim Rad As Double
        Dim TLen As Double
        Dim TmpA As Double
        Dim TmpB As Double
        Dim TmpP As Single
        Dim TmpY As Single

        ' A single "Z" is measured as a typical character cell; the mark is sized from that one
        ' cell, not from the caption's length.
        TxtSz = inPaper.MeasureString("Z", inFont)

        hw = 0.5 * TxtSz.Width
        ht = TxtSz.Height * 1.1
        ' Extra clearance around the circle, a quarter of the mark width passed in as the arrow
        ' size.
        TmpB = inMarkW / 4
        TLen = inLine.Length
        Dim CLX As Integer = 6
        Dim CLS As New sLines2D(CLX)
        Select Case inType
            Case SectionMarkTypes.CircTriLine
                ' find the rad of the circle that bounds the text, add an additional clearence 1/2 the mark width
                Rad = Math.Sqrt(hw ^ 2 + ht ^ 2)
                ' Example: Z measuring 10 by 12 gives hw 5 and ht 13.2, so Rad ≈ 14.115. With mark
                ' width 10, TmpB = 2.5 and TmpA = √2 × 16.615 ≈ 23.50. A tick length of 20 is
                ' therefore raised to TLen ≈ 23.50, and the stem ends at -(23.50 − 14.115) ≈
                ' -9.38, on the circle's lower edge.
                TmpA = Math.Sqrt(2 * (Rad + TmpB) ^ 2)
                ' the length must be matched to the text bounds
                If TLen < TmpA Then TLen = TmpA
                ' section line end should be at the center of the text box of the text circle
                CLS(1) = New sLine2D(0, 0, 0, -(TLen - Rad))

            Case SectionMarkTypes.TriLine
                ' The plain triangle uses a narrower text allowance and no clearance, so it is
                ' smaller than the circled form.
                hw = hw * 0.8
                Rad = Math.Sqrt(hw ^ 2 + ht ^ 2)

                TmpA = Math.Sqrt(2 * (Rad) ^ 2)
                ' the length must be matched to the text bounds
                If TLen < 0.5 * TmpA Then TLen = 0.5 * TmpA
                ' section line end should be at the center of the text box of the text circle
                CLS(1) = New sLine2D(0, 0, 0, -TLen)

            Case SectionMarkTypes.Simple
                ' line only
        End Select

        ' hw is restored to the full half-width after the TriLine case scaled it, because the text
        ' anchors below expect the unscaled value.
        hw = 0.5 * TxtSz.Width

        CLS(2) = New sLine2D(-TmpA, -TLen, TmpA, -TLen)
        CLS(3) = New sLine2D(-TmpA, -TLen, 0, -(TLen + TmpA))
        CLS(4) = New sLine2D(0, -(TLen + TmpA), TmpA, -TLen)
        ' Only the start point of this line is used: the base midpoint (0, -TLen), which is the
        ' circle's centre.
        CLS(5) = New sLine2D(0, -TLen, -hw, -(TLen + ht))

        hw = 0.5 * TxtSz.Width * 0.75
        ' Only the start point of this line is used: the caption anchor, shifted left by 0.375 of
        ' a character width.
        CLS(6) = New sLine2D(-hw, TLen, 0, 0)


        ' Moves all six lines onto the tick's start point, which is x = 0 for the start mark and x
        ' = Len for the end mark.
        CLS.Move(inLine.Pt1.X, inLine.Pt1.Y)
        For i = 1 To CLX - 2
            inPaper.DrawLine(inPen, CLS(i).Pt1F, CLS(i).Pt2F)
        Next
        If inType = SectionMarkTypes.CircTriLine Then
            ' draw circle
            Dim X1 As Single = CLS(CLX - 1).Pt1.X - Rad
            Dim y1 As Single = CLS(CLX - 1).Pt1.Y - Rad
            inPaper.DrawEllipse(inPen, X1, y1, CSng(Rad * 2), CSng(Rad * 2))
        End If


        TmpP = CSng(CLS(CLX).Pt1.X)
        ' The anchor's y is TLen after the move, so negating it and subtracting the text height
        ' puts the caption's bottom edge on the triangle base at -TLen.
        TmpY = CSng(-CLS(CLX).Pt1.Y - TxtSz.Height)
        Dim P1 As New PointF(TmpP, TmpY)
        inPaper.DrawString(Caption, inFont, inBr, P1)

        ' add section reference as needed
        If inType = SectionMarkTypes.CircTriLine AndAlso RefTag <> "" Then
            Dim RefProps As sTextProperties = TextProps
            With RefProps
                ' Short tags get size 8. Longer tags shrink as 40 divided by the length, with a
                ' floor of 6: a 6-character tag gets about 6.67, and an 8-character tag gets 5,
                ' which is raised to 6.
                If RefTag.Length <= 5 Then
                    .Size = 8
                Else
                    .Size = 40 / RefTag.Length
                End If
                If .Size < 6 Then .Size = 6
                .Bold = False

                Dim RIn As Font = .GetFont()
                Dim RBr As Brush = .GetBrush()
                TxtSz = inPaper.MeasureString(RefTag, RIn)

                ' Shifts left from the caption's x by 0.9 of half the tag's measured width, to
                ' roughly centre the tag under the caption.
                TmpP -= CSng(0.9 * (TxtSz.Width / 2))
                ' The top of the tag sits on the triangle base, so the tag fills the lower half of
                ' the circle while the caption fills the upper half.
                TmpY = CSng(-CLS(CLX).Pt1.Y)
                P1 = New PointF(TmpP, TmpY)
                inPaper.DrawString(RefTag, RIn, RBr, P1)
                RIn.Dispose()
                RBr.Dispose()
            End With
        End If

    End Function


#Region "Interface ready "


    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return DrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            DrawProps = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the default value, not computed bounds; UpdateBounds is the member that reports
    ''' extent.
    ''' </summary>
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the cut line moves; marks and caption follow automatically because they are rebuilt
    ''' from CLine on every draw or write.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        CLine.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' Reads child lines until the file ends or a closing tag is met that matches "/" plus XMLTag
    ''' or inEndTag. Recognised tags fill their fields, and unknown tags are skipped. Alive is set
    ''' only when the closing tag is reached.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML

        Do While Not inFile.EOF
            inFile.ReadNextLine()
            ' Under Option Compare Text, tag names match without regard to case.
            Select Case inFile.TagText
                Case "Caption"
                    Caption = inFile.ValString
                Case "IDName"
                    IDName = inFile.ValString
                Case "BaseViewID"
                    BaseViewID = inFile.ValString
                Case "DispTag"
                    DispTag = inFile.ValString
                Case "MembTag"
                    MembTag = inFile.ValString
                Case "RefTag"
                    RefTag = inFile.ValString
                Case "Tag"
                    Tag = inFile.ValString
                Case "ScaleX"
                    ScaleX = inFile.ValDouble
                Case "ScaleY"
                    ScaleY = inFile.ValDouble
                Case "ViewDepth"
                    ViewDepth = inFile.ValDouble
                Case "Flipped"
                    Flipped = inFile.ValBool
                Case "StartSymb"
                    ' The names parsed here are the enum names that WriteToXML writes with
                    ' ToString.
                    StartSymb = CInt(System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString))
                Case "EndSymb"
                    EndSymb = CInt(System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString))
                Case "CLine"
                    ' Parsed from the comma-separated X1, Y1, X2, Y2 attributes that WriteToXML
                    ' emits.
                    CLine = New sLine2D(inFile.AttributesDouble(","))
                Case "DrawProperties"
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                Case "TextProperties"
                    TextProperties = New sTextProperties(inFile.AttributesPairString(","))

                Case "/" + XMLTag, inEndTag
                    Alive = True
                    Exit Do
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Rotates only the cut line; the marks take their angle from CLine when drawn.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        CLine.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        CLine.Rotate(inCX, inCY)
    End Sub

    ''' <summary>
    ''' Scales only the cut line. ScaleX and ScaleY are stored settings that this method does not
    ''' change.
    ''' </summary>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        CLine.Scale(inDx, inDy)
    End Sub

    ''' <summary>
    ''' Empty: fitting into a rectangle leaves the cut unchanged.
    ''' </summary>
    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    ''' <summary>
    ''' Always reports no hit, so a section cut is never picked by a point or by a rectangle.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Return False
    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Return False
    End Function

    ''' <summary>
    ''' Extends the bounds by the cut line only; the end marks and caption are not included.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

        CLine.UpdateBounds(inBound)
    End Sub

    ''' <summary>
    ''' Writes one element. Optional values equal to their defaults (empty strings, scale 1, depth
    ''' 0, not flipped) are skipped, so reading them back leaves those fields as they were. The
    ''' symbols, line and property blocks are always written.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        If XMLTag = "" Then XMLTag = "SectionCut2D"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            If BaseViewID <> "" Then .WriteValueLine("BaseViewID", BaseViewID, inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If MembTag <> "" Then .WriteValueLine("MembTag", MembTag, inTabs + 1)
            If RefTag <> "" Then .WriteValueLine("RefTag", RefTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)

            If ScaleX <> 1 Then .WriteValueLine("ScaleX", cApp.DblToStr(ScaleX), inTabs + 1)
            If ScaleY <> 1 Then .WriteValueLine("ScaleY", cApp.DblToStr(ScaleY), inTabs + 1)
            If Flipped Then .WriteValueLine("Flipped", Str(Flipped), inTabs + 1)
            If ViewDepth <> 0 Then .WriteValueLine("ViewDepth", cApp.DblToStr(ViewDepth), inTabs + 1)

            ' Written by enum name, matching the Enum.Parse calls in ReadFromXML.
            .WriteValueLine("StartSymb", StartSymb.ToString, inTabs + 1)
            .WriteValueLine("EndSymb", EndSymb.ToString, inTabs + 1)

            .WriteAttributeLine("CLine", inTabs + 1, _
                  "X1", cApp.DblToStr(CLine.Pt1.X), _
                  "Y1", cApp.DblToStr(cApp.DblToStr(CLine.Pt1.Y)), _
                  "X2", cApp.DblToStr(CLine.Pt2.X), _
                  "Y2", cApp.DblToStr(cApp.DblToStr(CLine.Pt2.Y)))
            ' The property blocks are nested child elements, read back through the DrawProperties
            ' and TextProperties cases.
            DrawProps.WriteToXML(inFile, inTabs + 1)
            TextProps.WriteToXML(inFile, inTabs + 1)

            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function


    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return TextProps
        End Get
        Set(ByVal value As sTextProperties)
            TextProps = value
        End Set
    End Property

    ''' <summary>
    ''' Has no body, so it returns 0 and any two instances compare as equal.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

    End Function

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get
        Set(ByVal value As String)
            DispTag = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' No body: returns the default FunctionResponse and reads nothing.
    ''' </summary>
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Writes the same marker as DrawSectionLine, but in model units. Each piece is built in a
    ''' local frame along +x with marks toward positive y, given DrawProps, rotated by the negated
    ''' line angle and moved to CLine's start point, then written. Nothing is written when
    ''' DrawProps.Visible is false.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        Dim TmpLine As sLine2D = CLine
        Dim TmpAng As Double

        TmpAng = TmpLine.AngleDeg
        TmpAng = -TmpAng
        If DrawProps.Visible Then

            Dim L As sLine2D = CLine.Duplicate
            ' the length used for the section marks not used in detailing
            Dim AHS As Double = cApp.GetBasicArrowSize() / cApp.CurrDrawScale
            Dim AHB As Double = cApp.GetBasicArrowSize() / cApp.CurrDrawScale
            Dim Len As Double
            Len = L.Length
            Dim TmpCap As String = Caption
            If TextProps.AllCaps Then
                TmpCap = TmpCap.ToUpper
            End If
            Dim MTag As Integer
            If MembTag = "" Then
                MTag = 0
            Else
                MTag = MembTag
            End If
            ' The cut line is rebuilt from the local frame and not copied from CLine, so it goes
            ' through the same rotate-then-move steps as the marks.
            Dim TmpSL As New sLine2D(0, 0, Len, 0)
            TmpSL.DrawProps = DrawProps
            TmpSL.Rotate(TmpAng)
            TmpSL.Move(CLine.Pt1.X, CLine.Pt1.Y)
            inGRF.WriteLine2D(TmpSL)
            ' draw end mark at start point
            Dim SecMarkType As SectionMarkTypes = cAppDet.PrefMain.Drg.Symbols.SectSymbStart(MTag)
            Select Case SecMarkType
                Case SectionMarkTypes.None
                    ' very little mark
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    ' Positive here, while the screen code uses negative y in its device frame.
                    Dim hh As Double = AHB * 2
                    CLS(1) = New sLine2D(0, 0, 0, hh)
                    CLS(2) = New sLine2D(hw, 0, 0, hh)
                    For i As Integer = 1 To CLX
                        ' Each line is given DrawProps, rotated about the local origin and then
                        ' moved. Doing these in the other order would rotate about the world
                        ' origin.
                        CLS.Lines(i).DrawProps = DrawProps
                        CLS.Lines(i).Rotate(TmpAng)
                        CLS.Lines(i).Move(CLine.Pt1.X, CLine.Pt1.Y)
                        inGRF.WriteLine2D(CLS(i))
                    Next
                Case SectionMarkTypes.Simple
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = AHB * 2
                    CLS(1) = New sLine2D(0, 0, 0, hh)
                    CLS(2) = New sLine2D(hw, 0, hw, hh)
                    For i As Integer = 1 To CLX
                        CLS.Lines(i).DrawProps = DrawProps
                        CLS.Lines(i).Rotate(TmpAng)
                        CLS.Lines(i).Move(CLine.Pt1.X, CLine.Pt1.Y)
                        inGRF.WriteLine2D(CLS(i))
                    Next
                    hh = AHB * 2.5
                    ' The text box gets the rotation angle, but its insert point is still local,
                    ' so the point is rotated and moved separately below.
                    Dim TxtB As New sTextBox(TmpCap, New sPoint2D(hw, hh), TmpAng)
                    With TxtB
                        .TextProps = TextProps
                    End With

                    ' translate the text ins
                    TxtB.RefPoint.Rotate(TmpAng)
                    TxtB.RefPoint.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    inGRF.WriteTextBox2D(TxtB)


                Case SectionMarkTypes.TriLine, SectionMarkTypes.CircTriLine
                    Dim hh As Double = AHB * 2
                    Dim CLine1 As New sLine2D(0, 0, 0, hh)
                    CLine1.Rotate(TmpAng)
                    CLine1.Move(CLine.Pt1.X, CLine.Pt1.Y)


                    ' CLine1 is already in world coordinates here; its start point becomes the
                    ' helper's anchor and its length the minimum stem length.
                    WriteToGraphicFileCicleTriangleTextMark(inGRF, CLine1, TmpAng, AHS, SecMarkType)

                Case Else
            End Select
            ' Mirrors the start-mark cases at x = Len, with inner marks at Len - hw.
            SecMarkType = cAppDet.PrefMain.Drg.Symbols.SectSymbEnd(MTag)
            Select Case SecMarkType
                Case SectionMarkTypes.None
                    ' very little mark
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = AHB * 2
                    CLS(1) = New sLine2D(Len - hw, 0, Len, hh)
                    CLS(2) = New sLine2D(Len, 0, Len, hh)
                    For i As Integer = 1 To CLX
                        CLS.Lines(i).DrawProps = DrawProps
                        CLS.Lines(i).Rotate(TmpAng)
                        CLS.Lines(i).Move(CLine.Pt1.X, CLine.Pt1.Y)
                        inGRF.WriteLine2D(CLS(i))
                    Next
                Case SectionMarkTypes.Simple
                    Dim CLX As Integer = 2
                    Dim CLS As New sLines2D(CLX)
                    Dim hw As Double = AHS / 2
                    Dim hh As Double = AHB * 2
                    CLS(1) = New sLine2D(Len - hw, 0, Len - hw, hh)
                    CLS(2) = New sLine2D(Len, 0, Len, hh)
                    For i As Integer = 1 To CLX
                        CLS.Lines(i).DrawProps = DrawProps
                        CLS.Lines(i).Rotate(TmpAng)
                        CLS.Lines(i).Move(CLine.Pt1.X, CLine.Pt1.Y)
                        inGRF.WriteLine2D(CLS(i))
                    Next
                    hh = AHB * 2.5
                    ' The end caption starts at the inner tick (Len - hw). The screen version
                    ' instead right-aligns the text to end there, because measured widths are not
                    ' available in this writer.
                    Dim TxtB As New sTextBox(TmpCap, New sPoint2D(Len - hw, hh), TmpAng)
                    With TxtB
                        .TextProps = TextProps
                    End With

                    ' translate the text ins
                    TxtB.RefPoint.Rotate(TmpAng)
                    TxtB.RefPoint.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    inGRF.WriteTextBox2D(TxtB)

                Case SectionMarkTypes.TriLine, SectionMarkTypes.CircTriLine
                    Dim hh As Double = AHB * 2
                    Dim CLine1 As New sLine2D(Len, 0, Len, hh)

                    CLine1.Rotate(TmpAng)
                    CLine1.Move(CLine.Pt1.X, CLine.Pt1.Y)
                    WriteToGraphicFileCicleTriangleTextMark(inGRF, CLine1, TmpAng, AHS, SecMarkType)

                Case Else
            End Select

        End If

    End Function

    ''' <summary>
    ''' The file-writer counterpart of DrawCicleTriangleTextMark. It uses the current text size in
    ''' inches as both the character width and height estimate, builds the same stem, triangle and
    ''' anchor lines with positive y, rotates and moves them to inLine's start, and writes the first
    ''' four lines, the optional circle and the text boxes.
    ''' </summary>
    Private Function WriteToGraphicFileCicleTriangleTextMark(ByVal inGRF As cGraphicFileWriter, ByRef inLine As sLine2D, ByVal inAngle As Double, ByRef inMarkW As Double, ByVal inType As SectionMarkTypes) As Boolean
        Dim TxtSz As Double
        Dim hw As Double
        Dim ht As Double
        Dim Rad As Double
        Dim TLen As Double
        Dim TmpP As Double
        Dim TmpA As Double
        Dim TmpB As Double

        TxtSz = cApp.CurrentTextSizeInInch


        hw = 0.5 * TxtSz     'Width
        ht = TxtSz * 1.1 ' Height
        TmpB = inMarkW / 4
        TLen = inLine.Length
        Dim CLX As Integer = 6
        Dim CLS As New sLines2D(CLX)
        Select Case inType
            Case SectionMarkTypes.CircTriLine
                ' find the rad of the circle that bounds the text, add an additional clearence 1/2 the mark width
                Rad = Math.Sqrt(hw ^ 2 + ht ^ 2)
                TmpA = Math.Sqrt(2 * (Rad + TmpB) ^ 2)
                ' the length must be matched to the text bounds
                If TLen < TmpA Then TLen = TmpA
                ' section line end should be at the center of the text box of the text circle
                CLS(1) = New sLine2D(0, 0, 0, TLen - Rad)

            Case SectionMarkTypes.TriLine
                hw = hw * 0.8
                Rad = Math.Sqrt(hw ^ 2 + ht ^ 2)
                TmpA = Math.Sqrt(2 * (Rad) ^ 2)
                ' the length must be matched to the text bounds
                If TLen < 0.5 * TmpA Then TLen = 0.5 * TmpA
                ' section line end should be at the center of the text box of the text circle
                CLS(1) = New sLine2D(0, 0, 0, TLen)

            Case SectionMarkTypes.Simple
                ' line only
        End Select

        hw = 0.5 * TxtSz    'Width

        CLS(2) = New sLine2D(-TmpA, TLen, TmpA, TLen)
        CLS(3) = New sLine2D(-TmpA, TLen, 0, TLen + TmpA)
        CLS(4) = New sLine2D(0, TLen + TmpA, TmpA, TLen)

        CLS(5) = New sLine2D(0, TLen, -hw, TLen + ht)

        hw = 0.5 * TxtSz * 0.75
        ' Only the start point (0, TLen + 0.375 × text size) is used, as the caption insert point.
        CLS(6) = New sLine2D(0, TLen + hw, 0, 0)


        CLS.Rotate(inAngle)
        CLS.Move(inLine.Pt1.X, inLine.Pt1.Y)
        For i = 1 To CLX - 2
            CLS.Lines(i).DrawProps = DrawProps
            inGRF.WriteLine2D(CLS(i))
        Next
        If inType = SectionMarkTypes.CircTriLine Then
            ' draw circle
            Dim pc As New sPoint2D(CLS(1).Pt1.X, CLS(1).Pt1.Y)
            ' The circle is centred on the midpoint of the transformed triangle base, which
            ' matches the centre used on screen.
            pc = CLS(2).GetMidPoint
            inGRF.WriteCircle2D(pc, Rad, DrawProps)
        End If

        TmpP = CLS(CLX).Pt1.X
        TmpA = CLS(CLX).Pt1.Y
        Dim P1 As New sPoint2D(TmpP, TmpA)
        Dim TxtB As New sTextBox(Caption, P1, -inAngle)
        inGRF.WriteTextBox2D(TxtB)


        ' add section reference as needed
        If inType = SectionMarkTypes.CircTriLine AndAlso RefTag <> "" Then
            Dim RefProps As sTextProperties = TextProps
            With RefProps
                If RefTag.Length <= 5 Then
                    .Size = 8
                Else
                    .Size = 40 / RefTag.Length
                End If
                If .Size < 6 Then .Size = 6

                ' The shift uses half the text size times 0.9 and is applied to the
                ' already-transformed world X coordinate.
                TmpP = TmpP - 0.9 * (TxtSz / 2)
                TmpA = CLS(CLX).Pt1.Y
                P1 = New sPoint2D(TmpP, TmpA)
                TxtB = New sTextBox(RefTag, P1, -inAngle)
                TxtB.TextProps = RefProps
                inGRF.WriteTextBox2D(TxtB)
            End With
        End If


    End Function

    ''' <summary>
    ''' Clipping has no effect on a section cut.
    ''' </summary>
    Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inPg As sPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inRect As sRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    ''' <summary>
    ''' Type name taken from the shared entity-type enum.
    ''' </summary>
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sSectionCut2D.ToString
    End Function

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
    End Sub

    Public Sub FlipAboutLine(inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
    End Sub

    ''' <summary>
    ''' Private alias for Tag, used only through this member.
    ''' </summary>
    Private Property GraphicEntityTag As String
        Get
            Return Tag
        End Get
        Set(value As String)
            Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Always reads False, and assignments are discarded.
    ''' </summary>
    Public Property Edited As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub

    ''' <summary>
    ''' Section cuts have no arrowheads: both arrow properties return Nothing and ignore
    ''' assignments.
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

End Structure
