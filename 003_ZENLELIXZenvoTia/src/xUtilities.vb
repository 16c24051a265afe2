''' ----------------------------------------------------------------------------
''' Class 	   : 	xUtilities
''' ----------------------------------------------------------------------------
''' <summary>
''' The xUtilities class is a static methods class 
''' and can not be instantiated.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
''' ----------------------------------------------------------------------------
Public Class xUtilities
    Private Const QT As String = """"  'Double Quote

    ''' ----------------------------------------------------------------------------
    ''' Function:xUtilities.ReadTextInputLine()
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This function reads a single a line from the input file. The
    ''' parameters passed to it are defined as follows:
    ''' 
    '''       Param       Type                in/out  Description
    '''       fnumber     integer             in      File number of file to be read
    '''       InputLineNumber  integer         in      Last input line read
    '''       NumberInputItems  integer        out     Number of input items parsed
    '''       MaxInputItems     integer        in      Maximum number of input items that can be parsed
    '''       InputItems() string array        out     Array containing the input items
    '''       commentchar       string         in      Comment character (usually "!")
    '''       continuationchar  string         in      Continuation character (preceded by a space)
    '''       msg2              string         out     Message line for output messages when necessary
    '''       FirstEqualsSign   integer        out     Number of input items before the first equals sign
    '''
    ''' </summary>
    ''' <returns>
    '''	True if successful
    ''' </returns>
    ''' <remarks>
    ''' 1. A space, a tab or an equals sign is a delineator so multiple spaces in a line are equivalent
    '''   to a single space.
    ''' 2. Anything in a line after a comment character is ignored. A line starting
    '''   with a comment character is skipped.
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Public Overloads Shared Function ReadTextInputLine(ByRef fnumber As Integer, ByRef InputLineNumber As Integer, ByRef NumberInputItems As Integer, ByRef MaxInputItems As Integer, ByRef InputItems() As String, ByRef commentchar As String, ByRef continuationchar As String, ByRef msg2 As String, ByRef FirstEqualsSign As Integer) As Boolean

        ' InputItems is filled from index 1 and index 0 is unused, so it needs room up to
        ' MaxInputItems. Any runtime error goes to HandlerExit, which shows a message and returns
        ' False.
        Const Delim As String = " "     ' delimiter
        Dim line As String           ' raw inputline
        Dim def As String            ' field text just before it becomes InputItem(i)
        Dim ln As Integer             ' length of the line
        Dim ch As String             ' current char in the line
        Dim CurrentChar As Integer    ' current character position in the line
        Dim Quoted As Boolean         ' currently inside a quoted string
        Dim FieldStart As Integer     ' first character of a field
        Dim InField As Boolean        ' Currently inside a field
        Dim nextch As String         ' next char after the current character
        Dim prevch As String         ' previous char before the current character
        Dim combinedLine As String

        ' File open error handler
        On Error GoTo HandlerExit

        ReadTextInputLine = False

        ' Initialize
        NumberInputItems = 0
        InField = False     ' true if reading a field
        combinedLine = ""
        FirstEqualsSign = 0
        Dim equalfound As Boolean = False

        Do ' keep into this macro to read the whole line
            ' Get the next line
            If EOF(fnumber) Then ' End of file reached
                Exit Function
            End If
            line = LineInput(fnumber)
            ' msg2 and InputLineNumber follow every physical line read, comment lines included.
            msg2 = line
            InputLineNumber += 1
            Quoted = False

            ln = Len(line)

            If ln > 0 Then
                ' Comment line
                If Mid(line, 1, 1) = commentchar Then
                    Continue Do
                End If
            End If

            CurrentChar = 0
            ' This first pass only finds comments and continuations. i is just a counter, because
            ' CurrentChar can jump by two.
            For i As Integer = 1 To ln
                CurrentChar += 1
                If CurrentChar > ln Then
                    Exit For
                End If
                ch = Mid(line, CurrentChar, 1)
                prevch = ""
                nextch = ""
                If CurrentChar > 1 Then
                    prevch = Mid(line, CurrentChar - 1, 1)
                End If
                If CurrentChar < ln Then
                    nextch = Mid(line, CurrentChar + 1, 1)
                End If

                ' Inside a quoted message?
                If Quoted = True And ch = QT And nextch = QT Then
                    CurrentChar += 2
                    If CurrentChar > ln Then
                        GoTo HandlerExit
                    End If
                    ch = Mid(line, CurrentChar, 1)
                End If

                If Quoted Then
                    If ch = QT Then
                        Quoted = False
                    End If
                Else
                    Select Case ch
                        Case QT
                            Quoted = True
                        Case commentchar
                            line = Left(line, CurrentChar - 1)
                            Exit For
                        Case continuationchar
                            ' The continuation character counts only outside quotes and after a
                            ' space. The text before it is kept with its trailing space, so fields
                            ' do not run together, and the rest of that line is dropped.
                            If prevch = " " Then
                                combinedLine = combinedLine + Left(line, CurrentChar - 1)
                                Continue Do
                            End If
                    End Select

                End If
            Next i


            Exit Do
        Loop
        combinedLine = combinedLine + line
        ln = Len(Trim(combinedLine))
        ' A blank line, or one holding only a comment after leading blanks, returns True with zero
        ' items.
        If ln = 0 Then
            Return True
        End If

        '*** Assuming we have a real line. That is, it isn't just blanks
        ln = Len(combinedLine)
        Quoted = False
        InField = False

        ' In this second pass a space, tab or "=" ends a field. A quote starts a field just after
        ' itself, and the closing quote ends it.
        CurrentChar = 0
        For i As Integer = 1 To ln
            CurrentChar += 1
            If CurrentChar > ln Then
                Exit For
            End If
            ch = Mid(combinedLine, CurrentChar, 1)
            nextch = ""
            If CurrentChar < ln Then
                nextch = Mid(combinedLine, CurrentChar + 1, 1)
            End If

            ' Inside a quoted message?
            If Quoted = True And ch = QT And nextch = QT Then
                CurrentChar += 2
                If CurrentChar > ln Then
                    GoTo HandlerExit
                End If
                ch = Mid(combinedLine, CurrentChar, 1)
            End If

            If Quoted Then
                If ch <> QT Then
                    Continue For
                End If
                ' end of a quoted field
                Quoted = False
            Else
                Select Case ch
                    Case QT
                        Quoted = True
                        FieldStart = CurrentChar + 1
                        InField = False
                        Continue For

                    Case Delim
                        'ok - keep scanning for Fst nonblank character
                    Case vbTab       'TAB
                        'ok - keep scanning for Fst nonblank character
                    Case "="
                        ' end Of a field
                    Case Else
                        If InField = False Then
                            FieldStart = CurrentChar
                            InField = True
                        End If
                        Continue For
                End Select

                ' FirstEqualsSign counts the items before the first "=", whether the "=" follows a
                ' delimiter or touches the field. Example: LOAD A=5 gives the items LOAD, A and 5
                ' with FirstEqualsSign = 2.
                If ch = "=" And NumberInputItems > 0 And equalfound = False And InField = False Then
                    equalfound = True
                    FirstEqualsSign = NumberInputItems
                End If

                If Not InField Then
                    Continue For
                End If
            End If

            ' end Of a field
            NumberInputItems += 1

            If ch = "=" And NumberInputItems > 0 And equalfound = False Then
                equalfound = True
                FirstEqualsSign = NumberInputItems
            End If

            ' The field excludes its closing delimiter or quote. Example: "a""b" is stored here as
            ' a""b and becomes a"b below.
            def = Mid(combinedLine, FieldStart, CurrentChar - FieldStart)

            InputItems(NumberInputItems) = def

            InField = False

            '*** Function can only parse up to a certain number of input items.
            '*** This "if" handles when a line exceeds that number.
            If NumberInputItems >= MaxInputItems Then
                If Mid(combinedLine, CurrentChar + 1).Trim() <> "" Then
                    def = "Can only read " & NumberInputItems & " separate items."
                    cPgmMsgBox.Display(def, MsgBoxStyle.Exclamation, "", False)
                End If
                Exit For
            End If


        Next
        '*** If we are still inside a field, then the last field ends at the end of the line.
        If InField Then
            NumberInputItems += 1
            InputItems(NumberInputItems) = Mid(combinedLine, FieldStart, ln - FieldStart + 1)
        End If

        ' Doubled quotes are collapsed in every item, quoted or not.
        For i As Integer = 1 To NumberInputItems
            InputItems(i) = StripDuplicateQuote(InputItems(i))
        Next i

        Return True

HandlerExit:
        def = "Can not read line " & InputLineNumber & " from file " & fnumber
        cPgmMsgBox.Display(def, MsgBoxStyle.OkOnly, "", False)
        Return False
    End Function
    Private Shared Function StripDuplicateQuote(ByRef s As String) As String
        ' convert any occurrence of two consecutive double quote characters into one double quote
        Dim ss As String
        Dim ch As String
        Dim l As Integer
        Dim j As Integer
        Dim i As Integer

        ' Each pair of quotes is copied once and the second one skipped, so four quotes become
        ' two. s itself is not changed.
        StripDuplicateQuote = ""
        l = Len(s)
        j = 0
        For i = 1 To l
            j += 1
            If j <= l Then
                ch = Mid(s, j, 1)
                StripDuplicateQuote = StripDuplicateQuote + ch

                ' This was an error in version 9.1.1 and earlier.  
                ' This is the error where we hit two single quotes next to each other that was not meant to be
                ' adjusted.
                If (j + 1 <= l And ch = QT) Then
                    ss = Mid(s, j + 1, 1)
                    If ss = QT Then j += 1
                End If
            End If

        Next

        Return StripDuplicateQuote
    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function  xUtilities.ExtractVersionNumber()
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Extracts the numbers from a string
    ''' </summary>
    ''' <returns>
    ''' The number, or 0 if the string holds other characters or more than two periods.
    ''' </returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Public Overloads Shared Function ExtractVersionNumber(ByRef x As String) As Double
        Dim s As String
        Dim str As String

        Dim c As Integer
        Dim i As Integer
        Dim l As Integer
        Dim periodCount As Integer

        str = ""
        s = ""
        ' Returns 0 for empty text, for any character other than a digit, space or period, and on
        ' a third period.
        ExtractVersionNumber = 0

        l = Len(x)
        periodCount = 0
        For i = 1 To l
            str = Mid(x, i, 1)
            c = Asc(str)

            ' And binds tighter than Or, so this accepts a digit, a space (32) or a period (46).
            If c > 47 And c < 58 Or c = 32 Or c = 46 Then
                ' Their can be at most two periods in the string
                If c = 46 Then
                    If periodCount = 0 Then
                        periodCount = 1
                    ElseIf periodCount = 1 Then
                        periodCount = 2
                        ' The second period is dropped, so "9.1.1" reads as 9.11 and "12.0.3" as
                        ' 12.03.
                        str = ""
                    Else
                        Exit Function
                    End If
                End If
                s = s + str
            Else
                Exit Function
            End If
        Next i

        ' Val skips the spaces left in s, so "9 .1" gives 9.1.
        ExtractVersionNumber = Val(s)

    End Function
    


    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Tool Strip Item pic tranparent color = white to make sure the entire image
    ''' is visible when the image released the toolbar and exist on the window
    ''' </summary>
    ''' <remarks>
    ''' Tool Strip Item pic tranparent color = white to make sure the entire image
    ''' is visible when the image relased the toolbar and exist on the window
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Public Shared Sub SetToolStripImageTransparentColorToWhite(ByVal myToolStrip As System.Windows.Forms.ToolStrip)
        For i As Integer = 0 To (myToolStrip.Items.Count - 1)
            ' An error on one item is swallowed so the remaining items are still set.
            Try
                myToolStrip.Items(i).ImageTransparentColor = Color.FromArgb(255, 255, 255)
            Catch myException As Exception

            End Try
        Next
    End Sub
    
    Public Shared Function IsTerminalSession() As Boolean
        ' Any nonzero metric value is taken as a remote session; zero means local.
        Dim s As Int32 = WinApi.GetSystemMetrics(4096)
        Dim ie As Boolean = 0 = s
        Return Not ie
    End Function

    Public Shared Function UCASEX(ByVal name As String) As String

        Dim s As String

        ' Trim turns Nothing into "", and the invariant culture gives the same result under every
        ' system locale.
        s = Trim(name)
        Return s.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' String compare function, ignoring Space and UPPERCASE/LOWER CASE
    ''' </summary>
    ''' <param name="nameA"></param>
    ''' <param name="nameB"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------
    Public Shared Function StrCompX(ByVal nameA As String, ByVal nameB As String) As Boolean

        Dim sA As String, sB As String
        ' Only leading and trailing spaces are ignored, so "A B" and "AB" differ. Nothing and ""
        ' compare equal.
        sA = Trim(nameA)
        sB = Trim(nameB)
        If String.Compare(sA, sB, System.StringComparison.InvariantCultureIgnoreCase) = 0 Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
