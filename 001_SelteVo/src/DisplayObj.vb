' Holds the value types that carry line, fill and text styling for drawn objects, and turns them
' into GDI+ pens, brushes and fonts. sDrawProperties and sTextProperties each load from an
' attribute-pair list and write themselves back as a single XML attribute line. The tag for that
' line is kept in XMLTag, so a tag set once is reused by later writes. Line thickness, dash
' lengths and font size are scaled through cApp's current basic sizes, so the pens and fonts made
' depend on the active view and output device. sDimLineProps bundles two arrowheads with one set
' of draw and text properties.
Option Compare Text
Option Strict Off
Option Explicit On

Public Structure sDrawProperties
    Dim LineColor As Color
    Dim LineWidth As Double
    Dim LineStyle As Drawing2D.DashStyle
    Dim FillColor1 As Color
    Dim FillColor2 As Color
    Dim FillGradient As Integer
    Dim Transparancy As Integer
    Dim Filled As Boolean
    Dim Outlined As Boolean
    Dim Layer As String
    Dim Visible As Boolean
    Dim TextureFile As String
    Dim Textured As Boolean       ' Flag denoting whether to use TextureFile, instead of cDetailer's drawing routine
    Dim XMLTag As String
    ''' <summary>
    ''' Sets Transparancy to 255 and Layer to "General"; FillColor2, FillGradient, TextureFile and
    ''' Textured keep their zero defaults.
    ''' </summary>
    Sub New(inLineColor As Color, inLineWidth As Double, inFillColor As Color, Optional isOutlined As Boolean = True, Optional isFilled As Boolean = False)
        LineColor = inLineColor
        LineWidth = inLineWidth
        LineStyle = Drawing2D.DashStyle.Solid
        FillColor1 = inFillColor
        Filled = isFilled
        Outlined = isOutlined
        Transparancy = 255
        Layer = "General"
        Visible = True
    End Sub
    Sub New(inLineColor As Color, inLineWidth As Double)
        LineColor = inLineColor
        LineWidth = inLineWidth
        LineStyle = Drawing2D.DashStyle.Solid
        Filled = False
        Outlined = True
        Visible = True
        Layer = "General"
        Transparancy = 255
    End Sub
    Sub New(inLineColor As Color)
        LineColor = inLineColor
        LineWidth = 1.0     ' Standard Line 1
        LineStyle = Drawing2D.DashStyle.Solid
        Filled = False
        Outlined = True
        Visible = True
        Layer = "General"
        Transparancy = 255
    End Sub
    ''' <summary>
    ''' Reads a positional array whose element 0 is skipped; each later field is set only if the
    ''' array reaches its index. For example, an upper bound of 2 sets only LineColor and LineWidth,
    ''' and every other field keeps its structure default. Boolean.Parse throws on text other than
    ''' True or False.
    ''' </summary>
    Sub New(inAttrList() As String)
        Dim i As Integer
        i = inAttrList.GetUpperBound(0)

        If i > 0 Then LineColor = cApp.StringRGBToColor(inAttrList(1))
        If i > 1 Then LineWidth = cApp.CorrectForRegionalDecimal(inAttrList(2))
        ' With Option Strict Off the string is converted implicitly to the DashStyle number.
        If i > 2 Then LineStyle = inAttrList(3)
        If i > 3 Then FillColor1 = cApp.StringRGBToColor(inAttrList(4))
        If i > 4 Then Outlined = Boolean.Parse(inAttrList(5))
        If i > 5 Then Filled = Boolean.Parse(inAttrList(6))
        ' Converting through Double lets "127.6" be read, and CInt rounds it to 128.
        If i > 6 Then Transparancy = CInt(CDbl(inAttrList(7)))
        If i > 7 Then TextureFile = inAttrList(8)
        If i > 8 Then Textured = Boolean.Parse(inAttrList(9))
        Visible = True
        Layer = "General"

    End Sub
    ''' <summary>
    ''' Any missing attribute falls back to the default given here. FillColor2, FillGradient and
    ''' XMLTag are not touched.
    ''' </summary>
    Sub FromAttrPairList(inList() As String)
        LineColor = cXMLFile.FindRGBAttrFromPairList(inList, "LineColor", Color.Black)
        FillColor1 = cXMLFile.FindRGBAttrFromPairList(inList, "FillColor", Color.White)
        LineWidth = cXMLFile.FindDblAttrFromPairList(inList, "LineWidth", 1.0)
        ' A missing LineStyle reads as DashStyle.Solid.
        LineStyle = cXMLFile.FindIntAttrFromPairList(inList, "LineStyle", Drawing2D.DashStyle.Solid)
        Transparancy = cXMLFile.FindIntAttrFromPairList(inList, "Transparency", 255)
        Outlined = cXMLFile.FindBoolAttrFromPairList(inList, "OutLined", True)
        Filled = cXMLFile.FindBoolAttrFromPairList(inList, "Filled", False)
        TextureFile = cXMLFile.FindStrAttrFromPairList(inList, "TextureFile", "")
        Textured = cXMLFile.FindBoolAttrFromPairList(inList, "Textured", False)

        ' Properties that are NOT stored in XML, but ensured for Ver. 12
        Visible = True
        Layer = "General"
    End Sub
    ''' <summary>
    ''' Attributes are passed as alternating name and value entries. The default tag is stored in
    ''' XMLTag, so it sticks for later calls.
    ''' </summary>
    Function WriteToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        If XMLTag = "" Then XMLTag = "DrawProperties"
        inFile.WriteAttributeLine(XMLTag, inTabs,
                {"LineColor", cApp.ColorARGBToStr(LineColor),
                  "LineWidth", LineWidth.ToString,
                  "LineStyle", CInt(LineStyle).ToString,
                  "FillColor", cApp.ColorARGBToStr(FillColor1),
                  "Outlined", Outlined.ToString,
                  "Filled", Filled.ToString,
                  "Transparency", Transparancy.ToString,
                  "TextureFile", TextureFile,
                  "Textured", Textured.ToString
                })
    End Function
    ''' <summary>
    ''' Sets XMLTag for good, so later calls to the two-argument overload also write with this tag.
    ''' </summary>
    Function WriteToXML(inFile As cXMLFile, inTabs As Integer, inTag As String) As FunctionResponse
        XMLTag = inTag
        WriteToXML(inFile, inTabs)
    End Function
    Sub InvertColors()
        LineColor = cApp.InvertColor(LineColor)
        FillColor1 = cApp.InvertColor(FillColor1)
    End Sub
    ''' <summary>
    ''' Multiplies LineWidth by cApp's basic thickness. On a raster device the result is truncated
    ''' to a whole number and raised to at least 1. For example, 1.5 × 0.5 = 0.75 stays 0.75 on
    ''' other devices but becomes 1 on raster.
    ''' </summary>
    Function GetDeviceLineThickness() As Single
        Dim sglT As Single
        sglT = LineWidth * cApp.GetBasicLineThickness
        If cApp.OutputDevice = DeviceTypes.Raster Then
            sglT = Int(sglT)
            If sglT < 1 Then sglT = 1
        End If
        GetDeviceLineThickness = sglT
    End Function
    ''' <summary>
    ''' Passes length 0, so a Dash style always gets the fixed pattern.
    ''' </summary>
    Function GetPen() As System.Drawing.Pen
        Dim sglT As Single
        sglT = GetDeviceLineThickness()
        GetPen = New Pen(LineColor, sglT)
        GetPen.DashStyle = LineStyle
        AdjustPenDashPattern(GetPen, 0)
    End Function
    ''' <summary>
    ''' A hidden line is always dashed, whatever LineStyle holds.
    ''' </summary>
    Function GetPen(isHidden As Boolean) As System.Drawing.Pen
        Dim sglT As Single
        sglT = GetDeviceLineThickness()
        GetPen = New Pen(LineColor, sglT)
        If isHidden Then
            GetPen.DashStyle = Drawing2D.DashStyle.Dash
        Else
            GetPen.DashStyle = LineStyle
        End If
        AdjustPenDashPattern(GetPen)
    End Function
    ''' <summary>
    ''' Passing the segment length lets a short dashed segment get a dash pattern scaled to fit it.
    ''' </summary>
    Function GetPen(isHidden As Boolean, inLength As Single) As System.Drawing.Pen
        Dim T As Single
        T = GetDeviceLineThickness()
        GetPen = New Pen(LineColor, T)
        If isHidden Then
            GetPen.DashStyle = Drawing2D.DashStyle.Dash
        Else
            GetPen.DashStyle = LineStyle
        End If
        AdjustPenDashPattern(GetPen, inLength)
    End Function
    ''' <summary>
    ''' GDI+ dash pattern entries are multiples of the pen width. The base dash is therefore 4 ×
    ''' arrow size divided by the width (at least 1), clamped to 2…200. For example, arrow size 10
    ''' and width 2 give 20. Solid, Dot and other styles keep the pattern GDI+ set.
    ''' </summary>
    Private Function AdjustPenDashPattern(ByRef inPen As System.Drawing.Pen, Optional inLength As Single = 0)
        Dim dblT As Double, dbl As Double
        Dim sglDash As Single
        dblT = inPen.Width
        If dblT < 1 Then dblT = 1
        dbl = cApp.GetBasicArrowSize
        sglDash = 4 * dbl / dblT
        If sglDash < 2 Then sglDash = 2
        If sglDash > 200 Then sglDash = 200
        Select Case inPen.DashStyle
            ' If the length is between one width and 2 × base × width, each dash and each gap is
            ' 0.2 of the length. With width 2, base 20 and length 30, the pattern is {3,3}: 6-unit
            ' dashes and gaps, which is 2.5 cycles along the segment. Otherwise the pattern is
            ' {5,5}.
            Case Drawing2D.DashStyle.Dash : If inLength > dblT And inLength < 2 * sglDash * dblT Then
                    inPen.DashPattern = {0.2 * inLength / dblT, 0.2 * inLength / dblT}
                Else
                    inPen.DashPattern = {0.25 * sglDash, 0.25 * sglDash}
                End If
            Case Drawing2D.DashStyle.DashDot : inPen.DashPattern = {sglDash, 0.25 * sglDash, 0.25 * sglDash, 0.25 * sglDash}
            Case Drawing2D.DashStyle.DashDotDot : inPen.DashPattern = {sglDash, 0.2 * sglDash, 0.2 * sglDash, 0.2 * sglDash, 0.2 * sglDash}
        End Select
    End Function
    ''' <summary>
    ''' Uses FillColor1 exactly as stored.
    ''' </summary>
    Function GetBrush() As System.Drawing.Brush
        GetBrush = New SolidBrush(FillColor1)
    End Function

    ''' <summary>
    ''' Returns Nothing when TextureFile is empty or when loading or building the brush throws,
    ''' since the Catch block swallows the error. The loaded bitmap is disposed in Finally in every
    ''' case.
    ''' </summary>
    Function GetTextureBrush() As System.Drawing.TextureBrush
        Dim BM As Bitmap

        If TextureFile <> "" Then
            Try
                BM = Image.FromFile(TextureFile, True)
                GetTextureBrush = New TextureBrush(BM)
                GetTextureBrush.WrapMode = Drawing2D.WrapMode.Tile
            Catch ex As Exception
            Finally
                If BM IsNot Nothing Then BM.Dispose()
            End Try
        End If
    End Function

End Structure
''' <summary>
''' Text styling. Size is relative: 10 means exactly cApp's current text size.
''' </summary>
Public Structure sTextProperties
    Dim Color As Color
    Dim FontName As String
    Dim Size As Double
    Dim VAlign As VerAlignTypes       'Align text in relation to the basepoint
    Dim HAlign As HorAlignTypes        'Align text in relation to the basepoint
    Dim Bold As Boolean      'Bold
    Dim Italic As Boolean      'Atalic
    Dim Special As String
    Dim FirstTab As Double
    Dim Visible As Boolean

    Dim AllCaps As Boolean

    Dim TabWidths() As Double
    Dim XMLTag As String
    ''' <summary>
    ''' Alignment is set to FullAuto, which centres on both axes. TabWidths gets a single zero
    ''' entry, and FirstTab is 20.
    ''' </summary>
    Sub New(inColor As Color, inName As String, inSize As Double)
        Dim iTabIndex As Integer
        iTabIndex = 0
        Color = inColor : FontName = inName
        Size = inSize
        VAlign = VerAlignTypes.FullAuto
        HAlign = HorAlignTypes.FullAuto
        Bold = False : Italic = False
        FirstTab = 20
        ReDim TabWidths(iTabIndex)
        Visible = True
    End Sub
    ''' <summary>
    ''' TabWidths gets two entries: index 0 stays zero and index 1 holds the first tab.
    ''' </summary>
    Sub New(inColor As Color, inName As String, inSize As Double, inAng As Double,
            Optional inVAlign As VerAlignTypes = VerAlignTypes.Mid, Optional inHAlign As HorAlignTypes = HorAlignTypes.Left,
            Optional inBold As Boolean = False, Optional inAtalic As Boolean = False, Optional inFirstTab As Double = 20)
        Dim iTabIndex As Integer
        iTabIndex = 1
        Color = inColor : FontName = inName
        Size = inSize
        VAlign = inVAlign
        HAlign = inHAlign
        Bold = inBold : Italic = inAtalic
        FirstTab = inFirstTab
        ReDim TabWidths(iTabIndex)
        TabWidths(iTabIndex) = inFirstTab
        Visible = True
    End Sub
    ''' <summary>
    ''' Matches FromAttrPairList. FirstTab, TabWidths, AllCaps and Special stay unset, and a missing
    ''' HAlign defaults to Mid.
    ''' </summary>
    Sub New(inList() As String)
        Color = cXMLFile.FindRGBAttrFromPairList(inList, "Color", Color.Black)
        FontName = cXMLFile.FindStrAttrFromPairList(inList, "FontName", "Arial")
        Size = cXMLFile.FindDblAttrFromPairList(inList, "Size", 10)
        VAlign = cXMLFile.FindIntAttrFromPairList(inList, "VAlign", VerAlignTypes.Mid)
        HAlign = cXMLFile.FindIntAttrFromPairList(inList, "HAlign", HorAlignTypes.Mid)
        Bold = cXMLFile.FindBoolAttrFromPairList(inList, "Bold", False)
        Italic = cXMLFile.FindBoolAttrFromPairList(inList, "Italic", False)
        Visible = True
    End Sub
    Function GetPen() As System.Drawing.Pen
        Dim sglT As Single
        sglT = cApp.GetBasicLineThickness
        If sglT < 1.0# Then sglT = 1.0#
        GetPen = New Pen(Color, sglT)
        GetPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
    End Function
    ''' <summary>
    ''' Bold replaces Regular and Italic is ORed on, so both give BoldItalic. If Size is not
    ''' positive, FontName is empty, or the Font constructor throws, the result is Arial 8.
    ''' </summary>
    Function GetFont() As System.Drawing.Font
        Dim dblH As Double
        Dim fstyle As System.Drawing.FontStyle
        If 0 < Size And FontName <> "" Then
            dblH = cApp.GetTextEmSize(Size)
            fstyle = Drawing.FontStyle.Regular
            If Bold = True Then fstyle = Drawing.FontStyle.Bold
            If Italic = True Then fstyle = fstyle Or Drawing.FontStyle.Italic
            Try : GetFont = New Font(FontName, CSng(dblH), fstyle)
            Catch ex As Exception : GetFont = New Font("Arial", 8)
            End Try
        Else : GetFont = New Font("Arial", 8)
        End If
    End Function
    ''' <summary>
    ''' Multiplies the em size by inFact; a zero factor gives the Arial 8 fallback.
    ''' </summary>
    Function GetFont(inFact As Double) As System.Drawing.Font
        Dim dblH As Double
        Dim fstyle As System.Drawing.FontStyle
        If 0 < Size And FontName <> "" And inFact <> 0 Then
            dblH = cApp.GetTextEmSize(Size) * inFact
            fstyle = Drawing.FontStyle.Regular
            If Bold = True Then fstyle = Drawing.FontStyle.Bold
            If Italic = True Then fstyle = fstyle Or Drawing.FontStyle.Italic
            Try : GetFont = New Font(FontName, CSng(dblH), fstyle)
            Catch ex As Exception : GetFont = New Font("Arial", 8)
            End Try
        Else : GetFont = New Font("Arial", 8)
        End If
    End Function
    Function GetBrush() As System.Drawing.Brush
        GetBrush = New SolidBrush(Color)
    End Function
    ''' <summary>
    ''' Shifts the reference point by alignment. For a 40 × 10 text box, Mid/Mid gives an offset of
    ''' (−20, −5), Right/Top gives (−40, −10), and Bot gives +1 in Y. Any other enum value leaves
    ''' that offset at 0.
    ''' </summary>
    Function GetTextStartPoint(inRefPt As PointF, inTextSize As SizeF) As PointF
        Dim sglW As Single, sglH As Single
        Dim sglX As Single
        Dim sglY As Single

        sglW = inTextSize.Width
        sglH = inTextSize.Height
        ' Calculate the X and Y coordinates of the text
        Select Case HAlign
            Case HorAlignTypes.Mid, HorAlignTypes.FullAuto
                sglX = -sglW / 2
            Case HorAlignTypes.Left, HorAlignTypes.OutLeft
                sglX = 0
            Case HorAlignTypes.Right, HorAlignTypes.OutRight
                sglX = -sglW
        End Select

        Select Case VAlign
            Case VerAlignTypes.FullAuto, VerAlignTypes.Mid : sglY = -sglH / 2
            Case VerAlignTypes.Bot, VerAlignTypes.OutBot : sglY = 0.1 * sglH
            Case VerAlignTypes.Top, VerAlignTypes.OutTop : sglY = -sglH
        End Select

        GetTextStartPoint = New PointF(inRefPt.X + sglX, inRefPt.Y + sglY)
    End Function
    Function FromAttrPairList(inList() As String)
        Color = cXMLFile.FindRGBAttrFromPairList(inList, "Color", Color.Black)
        FontName = cXMLFile.FindStrAttrFromPairList(inList, "FontName", "Arial")
        Size = cXMLFile.FindDblAttrFromPairList(inList, "Size", 10)
        VAlign = cXMLFile.FindIntAttrFromPairList(inList, "VAlign", VerAlignTypes.Mid)
        HAlign = cXMLFile.FindIntAttrFromPairList(inList, "HAlign", HorAlignTypes.Mid)
        Bold = cXMLFile.FindBoolAttrFromPairList(inList, "Bold", False)
        Italic = cXMLFile.FindBoolAttrFromPairList(inList, "Italic", False)
        Visible = True
    End Function
    ''' <summary>
    ''' At Size 10 this returns exactly CurrentTextSizeInInch.
    ''' </summary>
    Function GetTextHeight() As Double
        GetTextHeight = cApp.CurrentTextSizeInInch * Size / 10
    End Function
    ''' <summary>
    ''' Estimates every character as one text height wide, and returns 0 for empty text. With a
    ''' current size of 0.1 inch, Size 20 and "ABC", the result is 0.6.
    ''' </summary>
    Function GetTextWidth(inText As String) As Double
        Dim dblW As Double
        Dim iLen As Integer
        If Not (inText = "") Then
            iLen = inText.Length
            dblW = cApp.CurrentTextSizeInInch * Size * iLen / 10
        End If
        Return dblW
    End Function

    ''' <summary>
    ''' Only color, font name, size, alignment, bold and italic are written. Tabs, AllCaps, Special
    ''' and Visible are not stored.
    ''' </summary>
    Function WriteToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        If XMLTag = "" Then XMLTag = "TextProperties"
        inFile.WriteAttributeLine(XMLTag, inTabs,
                {"Color", cApp.ColorARGBToStr(Color),
                  "FontName", FontName,
                  "Size", Size.ToString,
                  "VAlign", CInt(VAlign).ToString,
                  "HAlign", CInt(HAlign).ToString,
                  "Bold", Bold.ToString,
                  "Italic", Italic.ToString
                })
    End Function
    ''' <summary>
    ''' The bounds always include the reference point, so empty text gives bounds around that point
    ''' only. Width is taken as 0.6 of GetTextWidth and then aligned as in GetTextStartPoint. For
    ''' example, with "ABC", Size 10 and a current size of 0.1, Mid/Mid gives a 0.18 × 0.1 box
    ''' starting at (−0.09, −0.05).
    ''' </summary>
    Function GetTextBounds(inRefPt As sPoint2D, inText As String, inAngle As Double) As sBounds2D
        Dim dblW As Double, dblH As Double, dblX As Double, dblY As Double

        GetTextBounds = New sBounds2D(0.0)
        inRefPt.UpdateBounds(GetTextBounds)
        If inText <> "" Then
            dblW = GetTextWidth(inText) * 0.6
            dblH = GetTextHeight()
            ' Calculate the X and Y coordinates of the text
            Select Case HAlign
                Case HorAlignTypes.Mid, HorAlignTypes.FullAuto : dblX = -dblW / 2
                Case HorAlignTypes.Left, HorAlignTypes.OutLeft : dblX = 0
                Case HorAlignTypes.Right, HorAlignTypes.OutRight : dblX = -dblW
            End Select

            Select Case VAlign
                Case VerAlignTypes.Mid, VerAlignTypes.FullAuto : dblY = -dblH / 2
                Case VerAlignTypes.Bot, VerAlignTypes.OutBot : dblY = 0.1 * dblH
                Case VerAlignTypes.Top, VerAlignTypes.OutTop : dblY = -dblH
            End Select

            Dim rect As sRectangle2D = New sRectangle2D(dblX, dblY, dblW, dblH)
            With rect
                If inAngle = 0 Then
                    .Move(inRefPt.X, inRefPt.Y)
                    .UpdateBounds(GetTextBounds)
                Else
                    ' A rotated text box is turned into a polygon, rotated by −inAngle about the
                    ' origin, and only then moved. This way the rotation pivots on the reference
                    ' point.
                    With New sPolygon2D(rect)
                        .Rotate(-inAngle)
                        .Move(inRefPt.X, inRefPt.Y)
                        .UpdateBounds(GetTextBounds)
                    End With
                End If
            End With
        End If
    End Function

End Structure
Public Structure sDimLineProps
    Dim Arrow1 As sArrowHead
    Dim Arrow2 As sArrowHead
    Dim DrawProps As sDrawProperties
    Dim TextProps As sTextProperties

    ''' <summary>
    ''' Always builds simple arrows, a black 1.0 line and black Arial 8 text, whatever string is
    ''' passed.
    ''' </summary>
    Sub New(inDefault As String)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple)
        Arrow2 = New sArrowHead(ArrowHeadTypes.Simple)
        DrawProps = New sDrawProperties(Color.Black, 1.0)
        TextProps = New sTextProperties(Color.Black, "Arial", 8)
    End Sub
    Sub New(inDP As sDrawProperties, inTP As sTextProperties, inAr1 As sArrowHead, inAr2 As sArrowHead)
        Arrow1 = inAr1
        Arrow2 = inAr2
        DrawProps = inDP
        TextProps = inTP
    End Sub
End Structure
