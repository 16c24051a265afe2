' Reads and writes a line-oriented XML text format, one element per line, through a TextReader or
' TextWriter opened in the constructor. ReadNextLine trims each line and splits it with
' GetTagAndValueFromXMLLine into tag, tag text and value fields. The Val and Attributes members
' then convert those fields, and GetLineType classifies the same line. All Write methods build
' indented element text and pass it to the overridable WriteLine, so a subclass overriding
' WriteLine, EOF and ReadNextLine redirects the whole API. Option Compare Text makes the = and <>
' comparisons case-insensitive, including tag lookups in the pair-list helpers.
Option Compare Text
Option Explicit On
Option Strict On

Imports System
Imports System.IO

Public Class cXMLFile
    Public Event FileReadProgress(ByVal TotLines As Long, ByVal CurrLineCount As Long, ByVal Percentage As Double, ByVal CurrLine As String)
    ''' <summary>
    ''' These fields are filled by ReadNextLine: the trimmed current line and the parts
    ''' GetTagAndValueFromXMLLine takes from it.
    ''' </summary>
    Protected myCurrLine As String
    Protected myTag As String
    Protected myTagText As String
    Protected myVal As String

    Protected myTabWidth As Integer
    Protected myTabText As String
    Protected myFileName As String
    Protected myFileSize As Long
    ''' <summary>
    ''' Line estimate and counters used for progress events; cXMLArray reuses them as its array
    ''' bound and its read/write position.
    ''' </summary>
    Protected myEstLineCount As Long
    Protected myCurrLineCount As Long
    Protected myLineProgCounter As Long
    Protected myLineCountStep As Long
    Protected myFileIsOpen As Boolean = False
    Protected myUpdateProgress As Boolean = False
    Protected myReader As TextReader
    Protected myWriter As TextWriter

    Public Sub New()
        cApp.Quotes = """"         'These can be used for search operations to resolve quotes in text strings
        myTabText = vbTab
    End Sub

    Public Sub New(ByVal inFileName As String, ByVal inMode As OpenMode)
        cApp.Quotes = """"         'These can be used for search operations to resolve quotes in text strings
        Try
            ' Input mode opens a reader only when the file exists; any other mode opens a writer
            ' that overwrites the file.
            If inMode = OpenMode.Input Then
                If My.Computer.FileSystem.FileExists(inFileName) Then
                    myReader = My.Computer.FileSystem.OpenTextFileReader(inFileName)
                    Dim fInfo As FileInfo
                    fInfo = My.Computer.FileSystem.GetFileInfo(inFileName)
                    myFileSize = fInfo.Length
                    ' For example, 40,000 bytes give an estimate of 1000 lines and a progress step
                    ' of 10.
                    myEstLineCount = CLng(myFileSize / 40) '40 bytes fairly accurate, just an estimation anyway.
                    myLineCountStep = CLng(myEstLineCount / 100)
                    myFileIsOpen = True
                Else
                    myFileIsOpen = False
                    myReader = Nothing
                End If
            Else
                myWriter = My.Computer.FileSystem.OpenTextFileWriter(inFileName, False)
                myFileIsOpen = True
            End If
            myTabText = vbTab
            myFileName = inFileName
        Catch ex As Exception
            ' Exceptions are not passed on, so callers should check IsFileOpen.
            CloseFile()
        End Try
    End Sub

    Public ReadOnly Property IsFileOpen() As Boolean
        Get
            Return myFileIsOpen
        End Get
    End Property

    Public ReadOnly Property FileSizeInBytes() As Long
        Get
            Return myFileSize
        End Get
    End Property

    Public ReadOnly Property EstimatedLines() As Long
        Get
            Return myEstLineCount
        End Get
    End Property

    Public Property RaiseProgressEvents() As Boolean
        Get
            Return myUpdateProgress
        End Get
        Set(ByVal value As Boolean)
            myUpdateProgress = value
        End Set
    End Property

    Public ReadOnly Property TagText() As String
        Get
            Return Trim(myTagText)
        End Get
    End Property

    Public ReadOnly Property TagTextEnd() As String
        Get
            ' Gives the matching closing tag name, e.g. /pt for pt.
            Return "/" & Trim(myTagText)
        End Get
    End Property

    Public ReadOnly Property Tag() As String
        Get
            Return myTag
        End Get
    End Property

    Public ReadOnly Property ValString() As String
        Get
            Return myVal
        End Get
    End Property

    ''' <summary>
    ''' CBool accepts True/False text or a number and throws on other text.
    ''' </summary>
    Public ReadOnly Property ValBool() As Boolean
        Get
            If myVal <> "" Then
                Return CBool(myVal)
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ValInteger() As Integer
        Get
            If myVal <> "" Then
                Return CInt(myVal)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ValDouble() As Double
        Get
            If myVal <> "" Then
                ' The corrected text is stored back, so ValString returns it afterwards too.
                myVal = cApp.CorrectForRegionalDecimal(myVal)
                Return CDbl(myVal)
            Else
                Return 0.0#
            End If
        End Get
    End Property

    Public ReadOnly Property ValRGBColor() As Color
        Get
            If myVal <> "" Then
                Return cApp.StringRGBToColor(myVal)
            Else
                Return Color.Black
            End If
        End Get
    End Property

    Public Function AttributeList() As String
        Return ValString
    End Function

    ''' <summary>
    ''' Returns a 1-based array. With an = in the value, names are dropped and each value between
    ''' the first two quotes after an = is kept in order. For example, x="0.9" y="0.35" splits into
    ''' x, "0.9" y and "0.35", so elements 1 and 2 become 0.9 and 0.35. Without =, the value is
    ''' split on inSep and shifted up one index. An empty value gives a one-element array holding
    ''' Nothing.
    ''' </summary>
    Public Function AttributesString(Optional ByVal inSep As String = ",") As String()
        Dim retVal() As String
        Dim i As Integer
        Dim S2() As String
        Dim tstr As String = ValString
        Dim ch() As Char = inSep.ToCharArray
        tstr.Trim()

        If tstr <> "" Then
            Dim j As Integer = InStr(tstr, "=", CompareMethod.Text)
            If j > 0 Then
                tstr += " "
                Dim ch2() As Char = "=".ToCharArray
                S2 = tstr.Split(ch2) 'y="0.9"
                i = S2.GetUpperBound(0)
                ReDim retVal(i)
                Dim k As Integer
                Dim tstr2 As String
                For i = 1 To S2.GetUpperBound(0)
                    j = InStr(S2(i), cApp.Quotes, CompareMethod.Text)
                    k = InStr(j + 1, S2(i), cApp.Quotes, CompareMethod.Text)
                    tstr2 = Mid(S2(i), j + 1, k - j - 1)
                    retVal(i) = tstr2
                Next
            Else 'no = found
                S2 = tstr.Split(ch)
                i = S2.GetUpperBound(0)
                ReDim retVal(i + 1)
                For i = 0 To S2.GetUpperBound(0)
                    retVal(i + 1) = S2(i)
                Next
            End If
        Else
            ReDim retVal(i)
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Parses the same way as AttributesString, but passes each piece through
    ''' cApp.CorrectForRegionalDecimal and CDbl, which throws on non-numeric text. An empty value
    ''' gives a single element of 0.
    ''' </summary>
    Public Function AttributesDouble(Optional ByVal inSep As String = ",") As Double()
        Dim retVal() As Double
        Dim i As Integer
        Dim S2() As String
        Dim tstr As String = ValString
        Dim ch() As Char = inSep.ToCharArray
        tstr.Trim()

        If tstr <> "" Then
            Dim j As Integer = InStr(tstr, "=", CompareMethod.Text)
            If j > 0 Then
                tstr += " "
                Dim ch2() As Char = "=".ToCharArray
                S2 = tstr.Split(ch2) 'y="0.9"
                i = S2.GetUpperBound(0)
                ReDim retVal(i)
                Dim k As Integer
                Dim tstr2 As String
                For i = 1 To S2.GetUpperBound(0)
                    j = InStr(S2(i), cApp.Quotes, CompareMethod.Text)
                    k = InStr(j + 1, S2(i), cApp.Quotes, CompareMethod.Text)
                    tstr2 = Mid(S2(i), j + 1, k - j - 1)
                    tstr2 = cApp.CorrectForRegionalDecimal(tstr2)
                    retVal(i) = CDbl(tstr2)
                Next
            Else 'no = found
                S2 = tstr.Split(ch)
                i = S2.GetUpperBound(0)
                ReDim retVal(i + 1)
                For i = 0 To S2.GetUpperBound(0)
                    S2(i) = cApp.CorrectForRegionalDecimal(S2(i))
                    retVal(i + 1) = CDbl(S2(i))
                Next
            End If
        Else
            ReDim retVal(i)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Returns names in elements 1 to n and their values in n+1 to 2n, the layout the
    ''' FindXXXAttrFromPairList helpers read. Tracing x="0.9" y="0.35": splitting on = gives x,
    ''' "0.9" y and "0.35", so n is 2. Values are taken between the first and last quote of pieces 1
    ''' and 2. The first name is piece 0 whole, and each later name is the text after the last space
    ''' of the previous piece. The result is x, y, 0.9, 0.35.
    ''' </summary>
    Public Function AttributesPairString(Optional ByVal inSep As String = ",") As String()
        Dim retVal() As String
        Dim i As Integer
        Dim S2() As String
        Dim tstr As String = ValString
        Dim ch() As Char = inSep.ToCharArray
        tstr = tstr.Trim()

        If tstr <> "" Then
            Dim j As Integer = InStr(tstr, "=", CompareMethod.Text)
            If j > 0 Then
                tstr += " "
                Dim ch2() As Char = "=".ToCharArray
                S2 = tstr.Split(ch2) 'x="0.9"
                i = S2.GetUpperBound(0)
                Dim S3(i) As String
                Dim k, m As Integer
                Dim tstr2 As String
                For m = 1 To i
                    j = InStr(S2(m), cApp.Quotes, CompareMethod.Text)
                    k = InStrRev(S2(m), cApp.Quotes, -1, CompareMethod.Text)
                    tstr2 = Mid(S2(m), j + 1, k - j - 1)
                    S3(m) = tstr2
                Next

                Dim LL As Integer
                ReDim retVal(i)
                retVal(1) = S2(0)
                For m = 1 To i - 1
                    LL = Len(S2(m))
                    For j = LL To 1 Step -1
                        If Mid(S2(m), j - 1, 1) = " " Then 'look for blank space
                            retVal(m + 1) = Right(S2(m), LL - j + 1)
                            Exit For
                        End If
                    Next
                Next

                ' Doubles the bound, keeping the names and putting the values after them.
                ReDim Preserve retVal(i * 2)
                For m = 1 To i
                    retVal(i + m) = S3(m)
                Next
                Return retVal
            Else 'no = found
                S2 = tstr.Split(ch)
                i = S2.GetUpperBound(0)
                ReDim retVal(i + 1)
                For i = 0 To S2.GetUpperBound(0)
                    retVal(i + 1) = S2(i)
                Next
            End If
        Else
            ReDim retVal(i)
        End If

        Return retVal
    End Function

#Region " Shared Members - Can be used for easy parsing without opening files "
    ''' <summary>
    ''' Searches names 1 to n, where n is half the upper bound, and returns the value at n+i for the
    ''' first match, or the default if none matches.
    ''' </summary>
    Public Shared Function FindStrAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As String) As String
        Dim hv As String = inDefVal
        Dim i As Integer
        Dim n As Integer = inList.GetUpperBound(0) \ 2
        For i = 1 To n
            If inList(i) = inTag Then
                hv = inList(n + i)
                Exit For
            End If
        Next
        Return hv
    End Function

    ''' <summary>
    ''' With x, y, 0.9, 0.35, the tag Y matches element 2 case-insensitively and returns 0.35. An
    ''' empty value keeps the default, and the corrected text is written back into the caller's
    ''' array.
    ''' </summary>
    Public Shared Function FindDblAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Double) As Double
        'x="0.9" y="0.35"
        Dim hv As Double = inDefVal
        Dim i As Integer
        Dim n As Integer = inList.GetUpperBound(0) \ 2
        For i = 1 To n
            If inList(i) = inTag AndAlso inList(n + i) <> "" Then
                inList(n + i) = cApp.CorrectForRegionalDecimal(inList(n + i))
                hv = Double.Parse(inList(n + i))
                Exit For
            End If
        Next
        Return hv
    End Function

    ''' <summary>
    ''' Integer.Parse throws on text that is not a whole number, such as 0.9.
    ''' </summary>
    Public Shared Function FindIntAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Integer) As Integer
        'x="0.9" y="0.35"
        Dim hv As Integer = inDefVal
        Dim i As Integer
        Dim n As Integer = inList.GetUpperBound(0) \ 2
        For i = 1 To n
            If inList(i) = inTag AndAlso inList(n + i) <> "" Then
                hv = Integer.Parse(inList(n + i))
                Exit For
            End If
        Next
        Return hv
    End Function

    ''' <summary>
    ''' Boolean.Parse accepts only True or False text, ignoring case and surrounding white space,
    ''' and throws otherwise.
    ''' </summary>
    Public Shared Function FindBoolAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Boolean) As Boolean
        'x="0.9" y="0.35"
        Dim hv As Boolean = inDefVal
        Dim i As Integer
        Dim n As Integer = inList.GetUpperBound(0) \ 2
        For i = 1 To n
            If inList(i) = inTag AndAlso inList(n + i) <> "" Then
                hv = Boolean.Parse(inList(n + i))
                Exit For
            End If
        Next
        Return hv
    End Function

    Public Shared Function FindRGBAttrFromPairList(ByVal inList() As String, ByVal inTag As String, ByVal inDefVal As Color) As Color
        'x="0.9" y="0.35"
        Dim hv As Color = inDefVal
        Dim i As Integer
        Dim n As Integer = inList.GetUpperBound(0) \ 2
        For i = 1 To n
            If inList(i) = inTag AndAlso inList(n + i) <> "" Then
                hv = cApp.StringRGBToColor(inList(n + i))
                Return hv
            End If
        Next
        Return hv
    End Function

    ''' <summary>
    ''' Splits one line into tag, tag text and value, and returns True when the line holds a &lt;.
    ''' For a self-closing line, &lt;pt x="1" /&gt; gives tag &lt;pt&gt;, tag text "pt " with its
    ''' trailing space, and value x="1" plus a space. Otherwise, &lt;a&gt;5&lt;/a&gt; gives
    ''' &lt;a&gt;, a and 5. A lone start or end line gives an empty value, and &lt;/a&gt; gives tag
    ''' text /a. A self-closing line with no space leaves the outputs unchanged.
    ''' </summary>
    Public Shared Function GetTagAndValueFromXMLLine(ByVal inLin As String, ByRef outTag As String, ByRef outVal As String, Optional ByRef outTagText As String = "") As Boolean
        Dim j As Integer = InStr(1, inLin, "<", CompareMethod.Text)
        If j > 0 Then
            Dim k As Integer = InStr(j + 1, inLin, ">", CompareMethod.Text)
            Dim m As Integer = InStr(k + 1, inLin, "</", CompareMethod.Text)
            Dim n As Integer = InStr(j + 1, inLin, "/>", CompareMethod.Text) 'no need for a separate end tag
            If n > 0 Then
                Dim o As Integer = InStr(j + 1, inLin, (" "), CompareMethod.Text)
                If o > 0 Then
                    outTag = Mid(inLin, j, o - j) & ">"
                    outTagText = Mid(inLin, j + 1, o - j)
                    outVal = Mid(inLin, o + 1, n - o - 1)
                End If
            Else
                If k > 0 And k > j Then
                    outTag = Mid(inLin, j, k - j + 1)
                    outTagText = Mid(inLin, j + 1, k - j - 1)
                End If
                If m > 0 Then
                    Dim p As Integer = InStr(m + 1, inLin, ">", CompareMethod.Text)
                    outVal = Mid(inLin, k + 1, m - k - 1)
                Else
                    outVal = ""
                End If
            End If
            Return True
        Else
            ' outTagText is not touched here; ReadNextLine has already cleared it.
            outVal = ""
            outTag = ""
            Return False
        End If
    End Function
#End Region

#Region " Multi-purpose File Handlers "
    ''' <summary>
    ''' Closes the reader if there is one, otherwise the writer, and returns False when nothing was
    ''' open.
    ''' </summary>
    Public Function CloseFile() As Boolean
        If myFileIsOpen = True Then
            If Not myReader Is Nothing Then
                myReader.Close()
                myReader.Dispose()
                myFileIsOpen = False
                Return True
            ElseIf Not myWriter Is Nothing Then
                myWriter.Close()
                myWriter.Dispose()
                myFileIsOpen = False
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False when no file is open or when the object was opened for writing.
    ''' </summary>
    Public Overridable Function EOF() As Boolean
        If myFileIsOpen = True Then
            If Not myReader Is Nothing Then
                If myReader.Peek = -1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    Public Overridable Function ReadNextLine() As String
        ' Cleared first, so a line without a tag leaves all three fields empty.
        myTag = ""
        myVal = ""
        myTagText = ""
        If Not myFileIsOpen Then
            Return ""
        End If
        ' At the end of the stream ReadLine returns Nothing, which the VB Trim turns into an empty
        ' string.
        myCurrLine = myReader.ReadLine
        myCurrLine = Trim(myCurrLine)
        GetTagAndValueFromXMLLine(myCurrLine, myTag, myVal, myTagText)

        myLineProgCounter += 1
        myCurrLineCount += 1
        ' Fires once the counter passes the step and then restarts it, so with a step of 10 an
        ' event follows every 11th line.
        If myUpdateProgress AndAlso myLineProgCounter > myLineCountStep Then
            Dim PctDone As Double = 100 * myCurrLineCount / myEstLineCount
            If PctDone > 98 Then PctDone = 98
            RaiseEvent FileReadProgress(myEstLineCount, myCurrLineCount, PctDone, myCurrLine)
            myLineProgCounter = 0
            ' Lets the UI handle pending messages so handlers can repaint during long reads.
            System.Windows.Forms.Application.DoEvents()
        End If
        Return myCurrLine
    End Function

    Public Function ReadLineFromFile(ByVal inVal As Integer) As String

    End Function

    Public Function SetNextLineCounter(ByVal inVal As Integer) As Boolean

    End Function

    ''' <summary>
    ''' Classifies the current line from its first &lt;, the first &gt; after it, the first &lt;/
    ''' after that, any &lt;/ at all, and the first /&gt;. &lt;a&gt; is NodeStart,
    ''' &lt;a&gt;5&lt;/a&gt; is ValPair, &lt;pt x="1" /&gt; is Attributes, &lt;/a&gt; is NodeEnd,
    ''' and a line without &lt; is None.
    ''' </summary>
    Public Function GetLineType() As XMLLineTypes
        Dim j As Integer = 1, k, m, n, p, q As Integer
        Dim rv As XMLLineTypes = XMLLineTypes.None
        k = InStr(j, myCurrLine, "<", CompareMethod.Text)
        If k > 0 Then
            m = InStr(k + 1, myCurrLine, ">", CompareMethod.Text)
            n = InStr(m + 1, myCurrLine, "</", CompareMethod.Text)
            p = InStr(j, myCurrLine, "</", CompareMethod.Text)
            q = InStr(k + 1, myCurrLine, "/>", CompareMethod.Text)
            If m > 0 And n < k And q < k And p = 0 Then
                rv = XMLLineTypes.NodeStart
            ElseIf n > m Then
                rv = XMLLineTypes.ValPair
            ElseIf q > k And n < k Then
                rv = XMLLineTypes.Attributes
            ElseIf k = p Then
                rv = XMLLineTypes.NodeEnd
            End If
        End If

        Return rv

    End Function
#End Region

#Region " Writing Functions "
    Public Function WriteHeaderLine(ByVal inTag As String) As Boolean
        Dim outStr As String = "<?" & "xml version=" & cApp.Quotes & "1.0" & cApp.Quotes & "?>"
        Return WriteLine(outStr)
    End Function

    Public Function WriteNodeStart(ByVal inTag As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outStr As String = GetIndentTabs(inTabs) & "<" & inTag & ">"
        WriteLine(outStr)
    End Function

    Public Function WriteNodeEnd(ByVal inTag As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outStr As String = GetIndentTabs(inTabs) & "</" & inTag & ">"
        WriteLine(outStr)
    End Function

    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As String, ByVal inTabs As Integer) As FunctionResponse
        Dim outStr As String = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal & "</" & inTag & ">"
        WriteLine(outStr)
    End Function

    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As Double, ByVal inTabs As Integer) As FunctionResponse
        ' Double.ToString uses the current culture, so the decimal separator follows the machine's
        ' regional settings.
        Dim outStr As String = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal.ToString & "</" & inTag & ">"
        WriteLine(outStr)
    End Function

    Public Function WriteValueLine(ByVal inTag As String, ByVal inVal As Object, ByVal inTabs As Integer) As FunctionResponse
        ' A Nothing value writes no line at all.
        If Not inVal Is Nothing Then
            Dim outStr As String = GetIndentTabs(inTabs) & "<" & inTag & ">" & inVal.ToString & "</" & inTag & ">"
            WriteLine(outStr)
        End If
    End Function

    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, ByVal inList As String) As FunctionResponse
        Dim outStr As String = GetIndentTabs(inTabs)
        outStr &= "<" & inTag & " "
        ' inList is written as given, so it must already hold name="value" text.
        outStr &= inList & " "
        outStr &= "/>"
        WriteLine(outStr)
    End Function

    ''' <summary>
    ''' Takes name/value pairs: ("x","1","y","2") gives x="1" y="2". The loop stops at n-1, so an
    ''' unpaired last name is dropped.
    ''' </summary>
    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, ByVal ParamArray inVals() As String) As FunctionResponse
        Dim i As Integer, n As Integer = inVals.GetUpperBound(0)
        Dim outStr As String = GetIndentTabs(inTabs)
        outStr &= "<" & inTag & " "

        For i = 0 To n - 1 Step 2
            outStr &= inVals(i) & "=" & cApp.Quotes _
               & inVals(i + 1) & cApp.Quotes & " "
        Next

        outStr &= "/>"
        WriteLine(outStr)
    End Function

    ''' <summary>
    ''' Pairs inTags(i) with inVals(i) from index 1, skipping index 0, and writes nothing when the
    ''' two upper bounds differ.
    ''' </summary>
    Public Function WriteAttributeLine(ByVal inTag As String, ByVal inTabs As Integer, ByVal inTags() As String, ByVal inVals() As Double) As FunctionResponse
        Dim i As Integer
        Dim n As Integer = inTags.GetUpperBound(0)
        Dim m As Integer = inVals.GetUpperBound(0)
        Dim outStr As String = GetIndentTabs(inTabs)
        If n = m Then
            outStr &= "<" & inTag & " "
            For i = 1 To n
                outStr &= inTags(i) & "=" & cApp.Quotes & CStr(inVals(i)) & cApp.Quotes & " "
            Next
            outStr &= "/>"
            WriteLine(outStr)
        End If
    End Function

    ''' <summary>
    ''' Returns True only when a writer is open and the write succeeds, and False on an exception or
    ''' when no writer is open.
    ''' </summary>
    Public Overridable Function WriteLine(ByVal inText As String) As Boolean
        If myFileIsOpen Then
            Try
                If Not myWriter Is Nothing Then
                    myWriter.WriteLine(inText)
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' A count of zero or less gives an empty string.
    ''' </summary>
    Private Function GetIndentTabs(ByVal inN As Integer) As String
        Dim outTabs As String = ""
        Dim i As Integer
        For i = 1 To inN
            outTabs &= myTabText
        Next
        Return outTabs
    End Function
#End Region

    Public Function SubtractFiles(ByVal inFile1 As String, ByVal inFile2 As String) As String

    End Function

    ''' <summary>
    ''' Returns and consumes the unread rest of the input, so later ReadNextLine calls reach the
    ''' end. Returns an empty string when there is no reader or on error.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            If Not myReader Is Nothing Then
                Return myReader.ReadToEnd
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function


End Class
