Option Strict Off
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.RichTextBox
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing

Public Class cGeneralRTF
    ''' <summary>
    ''' File number from FreeFile, shared by FileOpen, PrintLine or FilePut, and FileClose; it
    ''' matters only while RtfDirect is False.
    ''' </summary>
    Private Shared rtfFileNo As Integer
    ''' <summary>
    ''' Makes AddContect use FilePut instead of PrintLine in file mode; modRTF_Initialize and
    ''' rtfStart both reset it to False.
    ''' </summary>
    Public Shared IsBinary As Boolean
    ''' <summary>
    ''' When True, all output accumulates in rtfText and no file is opened or closed.
    ''' </summary>
    Public Shared RtfDirect As Boolean

    ''' <summary>
    ''' The in-memory document in direct mode; rtfStart and rtfStartQuick empty it, so read it after
    ''' rtfClose to get the complete document.
    ''' </summary>
    Public Shared rtfText As String

    ''' <summary>
    ''' Windows message number for a paste operation.
    ''' </summary>
    Public Const WM_PASTE As Integer = &H302

    ''' <summary>
    ''' Colour-table indexes used by the shared-state rtfAddText; 0 writes no \highlight or \cf,
    ''' matching the empty default entry at the start of the colour table.
    ''' </summary>
    Public Shared BackColorNo As Integer
    Public Shared ForeColorNo As Integer
    ''' <summary>
    ''' First-line indent in twips; 0 leaves out \fi.
    ''' </summary>
    Public Shared IndentInTwips As Integer
    ''' <summary>
    ''' fontNO is a \f index into the font table; Fontsize is written as \fs, which RTF measures in
    ''' half-points, so 24 gives 12-point text.
    ''' </summary>
    Public Shared fontNO As Integer
    Public Shared Fontsize As Integer

    ''' <summary>
    ''' Alignment letter appended to \q: "l", "c" or "r"; rtfAddText replaces any other value with
    ''' "l".
    ''' </summary>
    Public Shared Justified As String = "l"

    ''' <summary>
    ''' Must run before rtfStart, because rtfStart reads RtfDirect to decide whether to open a file.
    ''' </summary>
    Public Shared Sub modRTF_Initialize(ByVal isRTFtext As Boolean)
        rtfFileNo = 0
        IsBinary = False
        RtfDirect = isRTFtext

    End Sub
    Public Shared Function rtfStart(ByRef rtfFileName As String, ByRef totFonts As Integer, ByRef FontNames() As String, ByRef totColors As Integer, ByRef inColors() As Integer) As Boolean
        rtfFileNo = FreeFile()
        ' IsBinary is forced to False here, so the file is always opened in Output mode below and
        ' AddContect writes with PrintLine.
        IsBinary = False
        rtfText = ""

        If RtfDirect Then
        Else
            If IsBinary Then
                FileOpen(rtfFileNo, rtfFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            Else
                FileOpen(rtfFileNo, rtfFileName, OpenMode.Output)
            End If
        End If


        Dim lineStr As String
        ' The opening brace starts the document group, which stays open until rtfClose adds the
        ' matching brace; rtfFontTable leaves its \fonttbl group open, so the "}" appended after
        ' it closes the font table before the colour table follows.
        lineStr = "{\rtf1\ansi\deff0" & Chr(13) & Chr(10)
        lineStr = lineStr & rtfFontTable(totFonts, FontNames)
        lineStr = lineStr & "}"
        lineStr = lineStr & rtfColorTable(totColors, inColors)

        ' The header is ASCII markup, so DBCS True changes it only if a font name holds characters
        ' above code 255.
        cGeneralRTF.AddContect(lineStr, True)

        Return True
    End Function
    ''' <summary>
    ''' Sets up an in-memory document with seven fonts and seven colours and never opens a file,
    ''' whatever an earlier modRTF_Initialize call chose. Index 0 of both arrays stays unused
    ''' because both table builders start at 1.
    ''' </summary>
    Public Shared Function rtfStartQuick() As Boolean


        cGeneralRTF.RtfDirect = True
        cGeneralRTF.IsBinary = False
        cGeneralRTF.rtfText = ""


        Dim FontNames(7) As String
        Dim totFonts As Integer = 7

        Dim lineStr As String
        Dim totColors As Integer = 7
        Dim inColors(totColors) As Integer

        ' These array indexes become the colour numbers used by \cf and \highlight, since the
        ' colour table starts with an empty default entry.
        inColors(1) = ColorTranslator.ToOle(Color.Blue)
        inColors(2) = &HCCFFFF
        inColors(3) = &HCCCCFF
        inColors(4) = &HDDDDDD
        inColors(5) = &HFF 'Red
        inColors(6) = &H0 'black
        inColors(7) = &HFFFFFF 'white

        ' Each entry is raw RTF, family and charset control words then the name, so FontNames(2)
        ' becomes "{\f2 \fswiss Arial;}".
        FontNames(1) = "\froman Times"
        FontNames(2) = "\fswiss Arial"
        FontNames(3) = "\fmodern \fcharset0 Courier New"
        FontNames(4) = "\froman\fprq2\fcharset2 Symbol"
        FontNames(5) = "Courier New"
        FontNames(6) = "\fmodern\fcharset134 \'d0\'c2\'cb\'ce\'cc\'e5"
        FontNames(7) = "\fmodern\fcharset134 \'ba\'da\'cc\'e5"


        lineStr = "{\rtf1\ansi\deff0" & Chr(13) & Chr(10)
        lineStr = lineStr & cGeneralRTF.rtfFontTable(totFonts, FontNames)
        lineStr = lineStr & "}"
        lineStr = lineStr & cGeneralRTF.rtfColorTable(totColors, inColors)

        cGeneralRTF.AddContect(lineStr, True)

        Return True
    End Function
    ''' <summary>
    ''' Writes the brace that closes the document group opened by rtfStart, and in file mode also
    ''' closes the file number, so nothing can be added afterwards without starting again.
    ''' </summary>
    Public Shared Function rtfClose() As Boolean
        cGeneralRTF.AddContect("}", True)

        If RtfDirect Then
        Else
            FileClose(rtfFileNo)
        End If

        Return True
    End Function


    ''' <summary>
    ''' Builds "{\fonttbl" plus one entry per font from 1 to totFonts, without the closing brace,
    ''' which the caller adds. Str gives positive numbers a leading space, hence Trim; no \f0 entry
    ''' is written although the header names \deff0.
    ''' </summary>
    Private Shared Function rtfFontTable(ByRef totFonts As Integer, ByRef FontNames() As String) As String
        Dim lineStr As String
        Dim j As Integer

        lineStr = "{\fonttbl"
        For j = 1 To totFonts
            lineStr = lineStr & "{\f" & Trim(Str(j)) & " " & FontNames(j) & ";}" & Chr(13) & Chr(10)
        Next
        rtfFontTable = lineStr
    End Function
    ''' <summary>
    ''' Returns a complete \colortbl group. The ";" right after \colortbl is an empty first entry,
    ''' so inColors(1) becomes colour 1 and colour 0 stays the reader's default.
    ''' </summary>
    Private Shared Function rtfColorTable(ByRef totColors As Integer, ByRef inColors() As Integer) As String
        Dim j, k As Integer
        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer
        Dim LineStr As String

        LineStr = "{\colortbl;"


        For j = 1 To totColors
            ' An OLE colour is laid out as 0xBBGGRR: blue is the top byte, green the middle byte
            ' and red the low byte. For &HCCFFFF: blue = 204, k = 65535, green = 255 and red = 255,
            ' giving \red255\green255\blue204.
            blue = CInt((inColors(j) \ 65536))
            k = CInt(inColors(j) - (blue) * 65536)
            green = CInt(k \ 256)
            red = k - green * 256
            LineStr = LineStr & "\red" & Trim(Str(red)) & "\green" & Trim(Str(green)) & "\blue" & Trim(Str(blue)) & ";" & Chr(13) & Chr(10)
        Next j


        LineStr = LineStr & "}"


        rtfColorTable = LineStr


    End Function

    ''' <summary>
    ''' Formats one paragraph from the shared fields fontNO, Fontsize, Justified, ForeColorNo,
    ''' BackColorNo and IndentInTwips. For example, fontNO 2, Fontsize 20, Justified "c",
    ''' ForeColorNo 5 and the text Hello give "{\pard\qc\cf5{\f2{\fs20 Hello}}\par}".
    ''' </summary>
    Public Shared Function rtfAddText(ByRef inText As String, Optional ByVal AddPageBreak As Boolean = False) As Boolean

        Dim StrText As String

        ' The comparison is exact, so a padded value such as " c" fails it and becomes "l", and
        ' the shared field itself is rewritten.
        If Justified <> "c" And Justified <> "l" And Justified <> "r" Then Justified = "l" Else Justified = Trim(Justified)

        'put code to generate background color escape sequence

        Dim backColor As String = ""

        If BackColorNo <> 0 Then
            backColor = backColor & "\highlight" & Trim(Str(BackColorNo))
        End If


        'put code to generate label foreground color escape sequence
        If ForeColorNo <> 0 Then
            backColor = backColor & "\cf" & Trim(Str(ForeColorNo))
        End If


        Dim Indent As String = ""
        If IndentInTwips <> 0 Then
            Indent = "\fi" & Trim(Str(IndentInTwips))
        End If

        Dim strPageBreak As String
        strPageBreak = ""
        If AddPageBreak = True Then
            ' \pagebb makes the paragraph start on a new page.
            strPageBreak = "\pagebb"


        End If

        ' Paragraph properties come first, then nested groups that scope the font and size to this
        ' text; the closing \par} ends the paragraph and its group so nothing carries into later
        ' paragraphs.
        StrText = "{\pard" & strPageBreak & Indent & "\q" & Justified & backColor

        StrText = StrText & "{\f" & Trim(Str(fontNO))
        StrText = StrText & "{\fs" & Trim(Str(Fontsize)) & " " & inText & "}}"


        StrText = StrText & "\par}"
        cGeneralRTF.AddContect(StrText, True)

        Return True
    End Function

    ''' <summary>
    ''' Produces the same output as the shared-state overload, but every setting comes from the
    ''' arguments, which hide the shared fields of the same names. Justified is ByRef, so an invalid
    ''' value is rewritten to "l" in the caller's own variable.
    ''' </summary>
    Public Shared Function rtfAddText(ByRef inText As String, ByRef fontNO As Integer, ByRef Fontsize As Integer, ByRef Justified As String, ByRef ForeColorNo As Integer, ByRef BackColorNo As Integer, Optional ByRef IndentInTwips As Integer = 0, Optional ByRef AddPageBreak As Boolean = False) As Boolean

        Dim StrText As String

        If Justified <> "c" And Justified <> "l" And Justified <> "r" Then Justified = "l" Else Justified = Trim(Justified)

        'put code to generate background color escape sequence

        Dim backColor As String = ""

        If BackColorNo <> 0 Then
            backColor = backColor & "\highlight" & Trim(Str(BackColorNo))
        End If


        'put code to generate label foreground color escape sequence
        If ForeColorNo <> 0 Then
            backColor = backColor & "\cf" & Trim(Str(ForeColorNo))
        End If


        Dim Indent As String = ""
        If IndentInTwips <> 0 Then
            Indent = "\fi" & Trim(Str(IndentInTwips))
        End If

        Dim strPageBreak As String
        strPageBreak = ""
        If AddPageBreak = True Then
            strPageBreak = "\pagebb"


        End If

        StrText = "{\pard" & strPageBreak & Indent & "\q" & Justified & backColor

        StrText = StrText & "{\f" & Trim(Str(fontNO))
        StrText = StrText & "{\fs" & Trim(Str(Fontsize)) & " " & inText & "}}"


        StrText = StrText & "\par}"
        cGeneralRTF.AddContect(StrText, True)

        Return True
    End Function


    ''' <summary>
    ''' The border belongs to an empty paragraph, so it draws as a full-width rule; \brdrw and \brsp
    ''' are measured in twips.
    ''' </summary>
    Public Shared Function rtfAddHorizintalLine() As Boolean
        Dim StrText As String

        'put horizontal line under header, and a spacing paragraph in between pages

        StrText = "{\pard\brdrb\brdrs\brdrw10" & "\brsp20\par}" & Chr(13) & Chr(10)


        StrText = StrText & "{\pard\par}"

        cGeneralRTF.AddContect(StrText, True)

        Return True
    End Function

    ''' <summary>
    ''' Emits a HYPERLINK field: the instruction holds the quoted URL, and the result shows the
    ''' title underlined and ended by \par.
    ''' </summary>
    Public Shared Function rtfAddHyperLink(ByRef URL As String, ByRef title As String) As Boolean
        'put hyperlink on page
        Dim StrText As String

        StrText = "{\field{\*\fldinst{HYPERLINK" & Chr(13) & Chr(10)

        StrText = StrText & Chr(34) & URL & Chr(34) & Chr(13) & Chr(10)
        StrText = StrText & "}}{\fldrslt{\ul" & Chr(13) & Chr(10)
        StrText = StrText & title & "\par" & Chr(13) & Chr(10)
        StrText = StrText & "}}}"


        cGeneralRTF.AddContect(StrText, True)
        Return True
    End Function
    ''' <summary>
    ''' \chfnt prints the automatic footnote number, once superscripted in the body and again at the
    ''' start of the text inside the \footnote destination group.
    ''' </summary>
    Public Shared Function rtfAddFootNote(ByRef inText As String) As Boolean

        Dim Intext2 As String


        Intext2 = "{\super\chfnt}{\footnote\pard\plain\chfnt" & Chr(13) & Chr(10)

        Intext2 = Intext2 & inText & "}"


        cGeneralRTF.AddContect(Intext2, True)

        Return True
    End Function


    ''' <summary>
    ''' Builds the whole table as one group with a single row definition written before the first
    ''' row, so every row shares the same cell edges and the shading colour RowColorNo(1). TableText
    ''' and ColWidthsInTwips are read from index 1.
    ''' </summary>
    Public Shared Function rtfAddTable(ByRef NumRows As Integer, ByRef NumColumns As Integer, ByRef TableText(,) As String,
                                       ByRef ColWidthsInTwips() As Integer, ByRef RowColorNo() As Integer,
                                       Optional ByRef IndentInTwips As Integer = 0, Optional ByRef GapInTwips As Integer = 180) As Boolean

        Dim ColPosition() As Integer
        ' NumColumns+1 slots are needed because the positions hold the left edge plus one right
        ' edge per column.
        ReDim ColPosition(NumColumns + 1)

        Dim r As Integer
        Dim c As Integer


        'Place "{\trowd"
        Dim line1 As String = ""
        'add column positions for each column

        For c = 1 To NumColumns + 1
            If c = 1 Then
                ColPosition(c) = IndentInTwips
            Else
                ' Each edge is the previous edge plus the previous column's width: indent 0 with
                ' widths 2000 and 3000 gives edges 0, 2000 and 5000, written as \cellx2000 and
                ' \cellx5000.
                ColPosition(c) = ColPosition(c - 1) + ColWidthsInTwips(c - 1)
            End If
        Next
        'code to start a table

        line1 = line1 & "{\trowd\trgaph" & Trim(Str(GapInTwips)) & Chr(13) & Chr(10)


        '   define positions of columns and optional cell colors
        For c = 1 To NumColumns + 1
            If c = 1 Then
                If ColPosition(1) <> 0 Then
                    line1 = line1 & "\trleft" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10)
                End If

            Else
                'cell background color = RowColorNo(1)
                line1 = line1 & "\clcbpat" & Trim(Str(RowColorNo(1)))

                ' \cellx closes each cell definition, so the \clcbpat before it applies to that
                ' cell; when RowColorNo(1) is 0, every cell gets \clcbpat0.
                line1 = line1 & "\cellx" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10)
            End If

        Next c

        For r = 1 To NumRows

            For c = 1 To NumColumns

                ' Cell text is converted here and the fragment is passed with DBCS False, so the
                ' conversion runs once; in direct mode AddContect still replaces any literal \r\n
                ' sequence with \par.
                line1 = line1 & "\pard\intbl " & ConvertTextForChinese(TableText(r, c)) & "\cell" & Chr(13) & Chr(10)

            Next c

            line1 = line1 & "\row" & Chr(13) & Chr(10)

        Next r

        'put end of table code
        line1 = line1 & "}"

        cGeneralRTF.AddContect(line1, False)
        Return True
    End Function
    ''' <summary>
    ''' Extends the table with per-cell alignment and text colour, a per-row font size, per-edge
    ''' shading and a border style. rowColorNo is read by cell edge from 2 to NumColumns+1, so
    ''' rowColorNo(c) shades column c-1 in every row.
    ''' </summary>
    Public Shared Function rtfAddTable(ByVal NumRows As Integer, ByVal NumColumns As Integer, ByVal TableText(,) As String,
                                       ByVal TableTextAlign(,) As Integer, ByRef ColWidthsInTwips() As Integer,
                                       ByVal rowColorNo() As Integer, ByVal rowFontSize() As Integer,
                                       ByVal TableTextColor(,) As Integer,
                                       Optional ByVal IndentInTwips As Integer = 0,
                                       Optional ByVal GapInTwips As Integer = 180,
                                       Optional ByVal BorderStyle As Integer = 0) As Boolean


        Dim colorText As String = ""


        Dim ColPosition() As Integer
        ReDim ColPosition(NumColumns + 1)

        Dim r As Integer
        Dim c As Integer


        'Place "{\trowd"
        Dim line1 As String = ""

        'add column positions for each column

        For c = 1 To NumColumns + 1
            If c = 1 Then
                ColPosition(c) = IndentInTwips
            Else
                ColPosition(c) = ColPosition(c - 1) + ColWidthsInTwips(c - 1)
            End If
        Next
        'code to start a table

        line1 = line1 & "{\trowd\trgaph" & Trim(Str(GapInTwips)) & Chr(13) & Chr(10)

        Dim rightCell As String = ""
        Dim leftCell As String = ""
        Dim otherCells As String = ""

        'define cell borders


        Select Case BorderStyle
            ' BorderStyle 0 writes no cell borders, 1 writes a 15-twip single line on all four
            ' sides, and any other value writes top and bottom lines only.
            Case 0  'open grid
                rightCell = ""
                leftCell = ""
                otherCells = ""
            Case 1 'full line anbove and below and on left and rigt side
                rightCell = "\clbrdrt\brdrw15\brdrs\clbrdrl\brdrw15\brdrs\clbrdrb\brdrw15\brdrs" & "\clbrdrr\brdrw15\brdrs"
                leftCell = rightCell  'add same cell borders for left cell
                otherCells = rightCell
            Case Else 'line at top and bottom
                rightCell = "\clbrdrt\brdrw15\brdrs\clbrdrb\brdrw15\brdrs"
                leftCell = rightCell  'add same cell borders for left cell
                otherCells = rightCell
        End Select


        '   define positions of columns and optional cell colors
        For c = 1 To NumColumns + 1
            If c = 1 Then
                If ColPosition(1) <> 0 Then
                    line1 = line1 & "\trleft" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10)
                    ' leftCell is written only together with \trleft, that is only when an indent
                    ' is given.
                    line1 = line1 & leftCell & Chr(13) & Chr(10)
                End If

            Else
                'cell background color = rowColorNo(c)
                colorText = ""

                If rowColorNo(c) <> 0 Then
                    colorText = "\clcbpat" + Trim(Str(rowColorNo(c)))
                End If

                ' The last edge takes rightCell and the others take otherCells; the three strings
                ' are equal in every style, so all cells get the same borders.
                If c = NumColumns + 1 Then
                    line1 = line1 & colorText & rightCell
                    line1 = line1 & "\cellx" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10)
                Else
                    line1 = line1 & colorText & otherCells
                    line1 = line1 & "\cellx" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10)
                End If



            End If

        Next c

        Dim rowString As String

        For r = 1 To NumRows

            For c = 1 To NumColumns


                rowString = ""

                ' 1 centres, 2 right-aligns, and any other value keeps the paragraph default.
                If TableTextAlign(r, c) = 1 Then
                    rowString = "\qc "
                End If
                If TableTextAlign(r, c) = 2 Then
                    rowString = "\qr "
                End If
                ' colorText is reused here for the per-cell text colour after serving as the
                ' shading string above.
                If TableTextColor(r, c) <> 0 Then
                    colorText = "\cf" & Trim(Str(TableTextColor(r, c))) & " "
                Else
                    colorText = ""
                End If
                ' The size is written only into each row's first cell, and only when
                ' rowFontSize(r) is positive; & converts it without the leading space that Str
                ' would add.
                If (c = 1) And (rowFontSize(r) > 0) Then
                    colorText = colorText & "\fs" & rowFontSize(r) & " "


                End If
                line1 = line1 & "\pard\intbl " & rowString & colorText & ConvertTextForChinese(TableText(r, c)) & "\cell" & Chr(13) & Chr(10)

            Next c

            line1 = line1 & "\row" & Chr(13) & Chr(10)

        Next r

        'put end of table code
        line1 = line1 & "}"

        cGeneralRTF.AddContect(line1, False)
        Return True
    End Function
    '========================================
    Public Shared Function rtfAddTable2(ByRef NoOfRows As Integer, ByRef NoOfColumns As Integer,
                                        ByRef TableText(,) As String,
                                        ByRef ColWidthsInTwips() As Integer,
                                        ByRef rowColorNo() As Integer,
                                        Optional ByRef IndentInTwips As Integer = 0,
                                        Optional ByRef GapInTwips As Integer = 180) As Boolean
        ' use this method to add a string array to RTF document in a given column width

        Dim ColPosition() As Integer
        ' Unlike rtfAddTable, each row is its own \trowd group with its own definition, so shading
        ' can change per row: rowColorNo(r) colours every cell of row r, and 0 leaves it unshaded.
        ReDim ColPosition(NoOfColumns + 1)

        Dim r As Integer
        Dim c As Integer


        'add column positions for each column

        For c = 1 To NoOfColumns + 1
            If c = 1 Then
                ColPosition(c) = IndentInTwips
            Else
                ColPosition(c) = ColPosition(c - 1) + ColWidthsInTwips(c - 1)
            End If

        Next

        ' Output goes to AddContect fragment by fragment rather than as one assembled string.
        For r = 1 To NoOfRows
            'code to start a table
            cGeneralRTF.AddContect("{\trowd\trgaph" & Trim(Str(GapInTwips)) & Chr(13) & Chr(10), False)

            '   define positions of columns
            For c = 1 To NoOfColumns + 1
                If c = 1 Then
                    If ColPosition(1) <> 0 Then
                        cGeneralRTF.AddContect("\trleft" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10), False)

                    End If

                Else
                    'row background color = rowColorNo(r)
                    If rowColorNo(r) <> 0 Then
                        cGeneralRTF.AddContect("\clcbpat" + Trim(Str(rowColorNo(r))), False)
                    End If

                    cGeneralRTF.AddContect("\cellx" & Trim(Str(ColPosition(c))) & Chr(13) & Chr(10), False)

                End If

            Next c

            'put table text in each line

            For c = 1 To NoOfColumns

                cGeneralRTF.AddContect("\pard\intbl " & ConvertTextForChinese(TableText(r, c)) & "\cell" & Chr(13) & Chr(10), False)

            Next c

            cGeneralRTF.AddContect("\row" & Chr(13) & Chr(10), False)
            ' Each row's group closes right after its \row, so the next row starts a fresh
            ' definition.
            cGeneralRTF.AddContect("}" & Chr(13) & Chr(10), False)
        Next r

        Return True
    End Function

    ''' <summary>
    ''' Gets picture markup by pasting the bitmap into the RichTextBox through the clipboard, cuts
    ''' the \pict group out of the control's Rtf and adds it as an aligned paragraph. The box is
    ''' emptied before and after, so it must be a scratch control whose content can be discarded.
    ''' </summary>
    Public Shared Function rtfAddPicture(ByRef myBitmap As Bitmap,
                                         ByRef rtfBox As RichTextBox,
                                         Optional alignment As String = "C") As Boolean

        rtfBox.Text = ""

        rtfBox.SelectionStart = Len(rtfBox.Rtf) - 1

        'Copy to clipboard.
        Dim LengthOfText As Integer
        Dim StartOfText As Integer
        Dim Picspec As String


        'save clipboard content before setting it with bitmap
        Dim clipData As IDataObject = Nothing

        Dim Backup As Boolean = False

        ' The clipboard is saved only when it holds audio, a file list, an image or text; any
        ' other content is overwritten by the bitmap and not restored.
        If Clipboard.ContainsAudio() OrElse
            Clipboard.ContainsFileDropList OrElse
            Clipboard.ContainsImage OrElse
            Clipboard.ContainsText Then Backup = True

        If Backup Then
            clipData = Clipboard.GetDataObject
        End If


        'set clipboard with bitmap
        Clipboard.SetDataObject(myBitmap)


        Dim dataFormat As DataFormats.Format

        dataFormat = DataFormats.GetFormat(DataFormats.Bitmap)

        ' If the box cannot paste a bitmap, the clipboard is restored and False is returned with
        ' nothing added; a paste that throws is ignored and extraction still runs.
        If rtfBox.CanPaste(dataFormat) Then
            Try
                rtfBox.Paste(dataFormat)
            Catch ex As Exception

            End Try

            'restore clipboard content
            If Backup Then
                Clipboard.SetDataObject(clipData)
            End If

        Else
            If Backup Then
                Clipboard.SetDataObject(clipData)
            End If

            Return False
        End If


        ' InStr is 1-based, and the cut runs from "{\pict" up to and including the first "}" after
        ' it, so LengthOfText+1-StartOfText is its length: a start of 10 and a brace at 50 make
        ' Mid take 41 characters.
        StartOfText = InStr(1, rtfBox.Rtf, "{\pict", CompareMethod.Text)

        LengthOfText = InStr(StartOfText, rtfBox.Rtf, "}", CompareMethod.Text)


        Picspec = Mid(rtfBox.Rtf, StartOfText, LengthOfText + 1 - StartOfText)



        ' "C", "L" and "R" pick centre, left or right; any other value gives right alignment.
        Select Case alignment
            Case "C"
                Picspec = "{\pard\qc" + Picspec + "\par}"
            Case "R"
                Picspec = "{\pard\qr" + Picspec + "\par}"
            Case "L"
                Picspec = "{\pard\ql" + Picspec + "\par}"
            Case Else
                Picspec = "{\pard\qr" + Picspec + "\par}"
        End Select


        ' The extracted markup is ASCII, so DBCS False matters only for a literal \r\n sequence in
        ' direct mode.
        cGeneralRTF.AddContect(Picspec, False)


        rtfBox.Text = ""
        rtfBox.SelectionStart = Len(rtfBox.Rtf) - 1

        Return True
    End Function

    ''' <summary>
    ''' Gives the same kind of paragraph as rtfAddPicture without the clipboard: the markup comes
    ''' from GetImageRTFtext, and rtfBox is only cleared.
    ''' </summary>
    Public Shared Function rtfAddPictureNew(ByRef myBitmap As Bitmap,
                                            ByRef rtfBox As RichTextBox,
                                            Optional alignment As String = "C") As Boolean

        Dim StrText As String

        StrText = GetImageRTFtext(myBitmap)


        Select Case alignment
            Case "C"
                StrText = "{\pard\qc" + StrText + "\par}"
            Case "R"
                StrText = "{\pard\qr" + StrText + "\par}"
            Case "L"
                StrText = "{\pard\ql" + StrText + "\par}"
            Case Else
                StrText = "{\pard\qr" + StrText + "\par}"
        End Select


        cGeneralRTF.AddContect(StrText, False)

        rtfBox.Text = ""
        rtfBox.SelectionStart = Len(rtfBox.Rtf) - 1

        Return True
    End Function


    ''' <summary>
    ''' Encodes the bitmap as PNG in memory and writes it as a \pngblip picture whose size words are
    ''' fixed, whatever the bitmap's own dimensions. If saving throws, the exception is swallowed
    ''' and the function ends without a Return, so it yields Nothing.
    ''' </summary>
    Public Shared Function GetImageRTFtext(ByVal myBitmap As Bitmap) As String
        Try
            Dim rtfText As String
            Dim imgData As Byte()
            Dim z As Integer
            Dim size As Integer
            Dim intBuffer As String
            Dim s As StringBuilder
            Dim ms As System.IO.MemoryStream

            'get binary data from image

            rtfText = "{\pict\pngblip\picw3888\pich3888\picwgoal2204\pichgoal2204 " & Chr(13) & Chr(10)

            ms = New System.IO.MemoryStream
            myBitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            imgData = ms.ToArray

            'convert binary data to hexadecimal string
            size = UBound(imgData)
            s = Nothing
            s = New System.Text.StringBuilder


            For z = 0 To size
                ' Hex adds no leading zero, so one-digit results are padded: byte 10 gives "A",
                ' written as "0A", keeping two hex digits per byte.
                If Len(Hex(imgData(z))) = 1 Then
                    s.Append("0" & Hex(imgData(z)))
                Else
                    s.Append(Hex(imgData(z)))
                End If
            Next
            intBuffer = s.ToString
            rtfText = rtfText & intBuffer & Chr(13) & Chr(10) & "}"

            Return rtfText

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Builds a page header group holding the pasted picture, inText, a bottom-border rule
    ''' paragraph and a blank paragraph. It clears the clipboard and leaves the image on it; earlier
    ''' clipboard contents are not saved.
    ''' </summary>
    Public Shared Function rtfADDHeader(ByRef Picture As Image,
                                        ByRef rtfBox As RichTextBox,
                                        ByRef inText As String) As Boolean
        Dim LengthOfText As Integer
        Dim StartOfText As Integer
        Dim Picspec As String
        Dim strText As String
        'Copy to clipboard.


        strText = "{\pard\brdrb\brdrs\brdrw10" & "\brsp20\par}{\pard\par}"

        My.Computer.Clipboard.Clear()
        My.Computer.Clipboard.SetImage(Picture)

        rtfBox.Text = ""
        rtfBox.SelectionStart = Len(rtfBox.Rtf) - 1
        rtfBox.Paste(DataFormats.GetFormat(DataFormats.Bitmap))

        ' Uses the same cut as rtfAddPicture, from "{\pict" through the first "}" after it.
        StartOfText = InStr(1, rtfBox.Rtf, "{\pict", CompareMethod.Text)
        LengthOfText = InStr(StartOfText, rtfBox.Rtf, "}", CompareMethod.Text)
        Picspec = Mid(rtfBox.Rtf, StartOfText, LengthOfText + 1 - StartOfText)


        'assemble entire header
        'include picture, text and blank line
        cGeneralRTF.AddContect("{\header{\pard\ql" & Picspec & inText & strText & "\par}}", True)

        rtfBox.Text = ""
        rtfBox.SelectionStart = Len(rtfBox.Rtf) - 1
        Return True
    End Function
    ''' <summary>
    ''' Writes a footer group with a bottom-border rule paragraph, a blank paragraph, then a
    ''' right-aligned PAGE field whose result is the current page number.
    ''' </summary>
    Public Shared Function rtfADDFooter() As Boolean

        Dim strText As String

        strText = "{\pard\brdrb\brdrs\brdrw10" & "\brsp20\par}{\pard\par}"

        cGeneralRTF.AddContect("{\footer " & strText & "\qr " & "{\field{\*\fldinst {\cs19 " & " PAGE " & "}}}}", True)

        Return True
    End Function

    'Add text to RTF document


    Public Shared Function rtfLandScape() As Boolean

        Dim s As String

        ' Sizes are in twips at 1440 per inch: 15840 by 12240 is 11 by 8.5 inches, with 1-inch
        ' left and right margins and 1.25-inch top and bottom margins. Called after rtfStart,
        ' these controls follow the colour table inside the open document group.
        s = "\paperw15840 \paperh12240" & Chr(13) & Chr(10)
        s = s & "\margl1440 \margr1440\margt1800\margb1800" & Chr(13) & Chr(10)
        s = s & "\landscape"

        cGeneralRTF.AddContect(s, True)
        Return True
    End Function
    Public Shared Function AddContect(ByVal Intext As String, ByVal DBCS As Boolean) As Boolean

        If RtfDirect Then
            If DBCS = False Then
                ' VB string literals have no escapes, so "\r\n" here is the four characters
                ' backslash, r, backslash, n, not a line break; each such sequence becomes \par
                ' plus CR LF.
                rtfText = rtfText & Intext.Replace("\r\n", "\par" & Chr(13) & Chr(10))
            Else
                ' The DBCS path skips the \r\n replacement.
                rtfText = rtfText & ConvertTextForChinese(Intext)
            End If


        Else
            If IsBinary Then
                FilePut(rtfFileNo, Intext)
            Else
                ' PrintLine adds a line ending after each fragment.
                PrintLine(rtfFileNo, Intext)
            End If
        End If

        Return True 'success

    End Function
    Public Shared Function ConvertTextForChinese(ByVal inText As String) As String


        Dim u As Text.UnicodeEncoding
        u = New Text.UnicodeEncoding
        Dim uni() As Byte = u.GetBytes(inText)

        Dim langText As String
        langText = ""
        Dim byte1 As Byte, byte2 As Byte
        Dim k As Integer

        Dim chinese As Integer
        For k = 0 To uni.Length - 1 Step 2
            byte1 = uni(k)
            byte2 = uni(k + 1)


            If byte2 = 0 Then
                langText = langText & Chr(byte1)
            Else
                chinese = byte1 + (byte2 * 256)
                langText = langText & "\u" & Trim(chinese) & "?"
            End If

        Next k

        ConvertTextForChinese = langText


    End Function
End Class
''' <summary>
''' Generic list of images that adds no members of its own.
''' </summary>
Friend Class PageImageList
    Inherits List(Of Drawing.Image)
End Class
