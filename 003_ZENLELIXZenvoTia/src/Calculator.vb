' Evaluates calculator formula text to a number and opens the calculator dialog, either directly
' or from a shift double-click on a data grid cell. CalculateFormula wraps the text in parentheses
' and tokenizes it with ParseFormula into m_Items. It then validates the tokens and records every
' bracket pair in m_ParenthesisSet together with its nesting depth. Sets are solved deepest first:
' SolveParenthesisSet applies a named function to an already solved inner set fetched through
' GetResult, then hands the flat item list to SolveParenthesisSet2, which calls
' CleanParenthesisSet and reduces ^, then * / MOD, then + -. The outermost set's result is the
' answer, and the helpers rely on the m_Items, m_ParenthesisSet and m_AngleModifier state that
' CalculateFormula fills in.
Option Strict On
Option Explicit On

Public Class Calculator

    'Structure used to solve calculator strings
    Private Structure S_ParenthesisSet
        ''' <summary>
        ''' Index in m_Items of this set's opening "("; GetResult finds a set by matching this
        ''' value.
        ''' </summary>
        Public startitem As Int32
        ''' <summary>
        ''' Index in m_Items of the matching ")"; SolveParenthesisSet stops one item before it, and
        ''' callers jump to it to skip past the whole set.
        ''' </summary>
        Public enditem As Int32
        ''' <summary>
        ''' Pass in which the set is solved: MaxNestingDepth minus this set's depth plus one, so the
        ''' deepest sets get 1 and the outer wrapper gets the highest number.
        ''' </summary>
        Public SolveOrder As Int32
        ''' <summary>
        ''' Number of sets still open when this one closed, which is the number of sets enclosing
        ''' it; the outer wrapper gets 0.
        ''' </summary>
        Public NumberInside As Int32
        ''' <summary>
        ''' 1-based indexes of those enclosing sets, filled innermost first; slot 0 is not used.
        ''' </summary>
        Public inside() As Int32
        ''' <summary>
        ''' Solved value of the set, read through GetResult when an enclosing set is solved.
        ''' </summary>
        Public result As Double

        ''' <summary>
        ''' Resets to an empty set with a one-slot inside array, so Clone never calls Clone on a
        ''' Nothing array; always returns True.
        ''' </summary>
        Public Function Initialize() As Boolean
            startitem = 0
            enditem = 0
            SolveOrder = 0
            NumberInside = 0
            ReDim inside(NumberInside)
            result = 0
            Initialize = True
        End Function
        ''' <summary>
        ''' Copies every field and gives the copy its own inside array, so later changes to one
        ''' set's enclosing list do not show up in the other.
        ''' </summary>
        Public Function Clone() As S_ParenthesisSet
            Clone = New S_ParenthesisSet
            With Clone
                .startitem = startitem
                .enditem = enditem
                .SolveOrder = SolveOrder
                .NumberInside = NumberInside
                .inside = CType(inside.Clone(), Int32())
                .result = result
            End With
        End Function
    End Structure

    ''' <summary>
    ''' Passes the description text to the base attribute and reports Calculator as the owning type
    ''' through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(Calculator)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the category text to the base attribute and reports Calculator through MyType.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(Calculator)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the display text to the base attribute and reports Calculator through MyType.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(Calculator)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the field name and both flags to the base attribute, with RepeatFieldAtTableBreaks
    ''' defaulting to False, and reports Calculator through MyType.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(Calculator)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result formats numbered 0 to 3 in declaration order; each cDescription text carries the
    ''' label together with a sample value.
    ''' </summary>
    Public Enum eFormat As Integer
        <Calculator.cDescription("General")> General
        <Calculator.cDescription("Number  (e.g., 7.43)")> Number
        <Calculator.cDescription("Percentage  (e.g., 6.89%)")> Percentage
        <Calculator.cDescription("Scientific  (e.g., 4.32E+03)")> Scientific
    End Enum

#Region "Calculator Member Variables"
    ''' <summary>
    ''' Settings object that Clone copies through CalculatorSettings.Clone and that
    ''' ClearDBInteractiveColumnUnits partly resets.
    ''' </summary>
    Private m_Settings As CalculatorSettings

    Private m_GettingUnitsOnly As Boolean
    ''' <summary>
    ''' Number of bracket pairs in the current formula, the outer wrapper included; m_ParenthesisSet
    ''' is sized to this count, and slot 0 is not used.
    ''' </summary>
    Private m_NumberParenthesisSets As Integer
    Private m_ParenthesisSet() As S_ParenthesisSet
    ''' <summary>
    ''' Token count and 1-based token array produced by ParseFormula; each set's startitem and
    ''' enditem point into this array.
    ''' </summary>
    Private m_NumberItems As Integer
    Private m_Items() As String
    ''' <summary>
    ''' Message of the most recent solve failure; SolveParenthesisSet writes it and CalculateFormula
    ''' copies it into ErrMsg.
    ''' </summary>
    Private m_FErrMsg As String
    ''' <summary>
    ''' Radians per input angle unit: PI/180 in degree mode and 1 in radian mode. Forward trig
    ''' arguments are multiplied by it and inverse trig results divided by it, so SIN(30) in degree
    ''' mode evaluates Sin(0.5236) = 0.5.
    ''' </summary>
    Private m_AngleModifier As Double
#End Region

#Region "Calculator Member Methods"
    ''' <summary>
    ''' Runs Initialize so every instance starts with settings and one-slot arrays in place.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Returns the instance to its empty state. m_Settings is replaced by a new object, so values
    ''' held in the old one are no longer reachable here, and the one-element arrays give index 0 a
    ''' slot so that later code can use them 1-based. Always returns True.
    ''' </summary>
    Public Function Initialize() As Boolean
        m_Settings = New CalculatorSettings()
        m_GettingUnitsOnly = False
        m_NumberParenthesisSets = 0
        ReDim m_ParenthesisSet(0)
        m_ParenthesisSet(0).Initialize()
        m_NumberItems = 0
        ReDim m_Items(0)
        m_FErrMsg = ""
        m_AngleModifier = 0

        Initialize = True
    End Function

    ''' <summary>
    ''' New Calculator already runs Initialize, and its fields are then overwritten with copies.
    ''' Sets 1..N are cloned so each copy has its own inside arrays, while slot 0 is reinitialized
    ''' rather than copied because it never holds a set. The item array is copied as a new array,
    ''' and CalculatorSettings.Clone returns Object, hence the CType.
    ''' </summary>
    Public Function Clone() As Calculator
        Dim CalcCopy As New Calculator
        Dim i As Integer
        With CalcCopy
            .m_Settings = CType(m_Settings.Clone(), CalculatorSettings)

            .m_GettingUnitsOnly = Me.m_GettingUnitsOnly

            .m_NumberParenthesisSets = Me.m_NumberParenthesisSets

            ReDim .m_ParenthesisSet(.m_NumberParenthesisSets)
            .m_ParenthesisSet(0).Initialize()
            For i = 1 To m_NumberParenthesisSets
                .m_ParenthesisSet(i) = m_ParenthesisSet(i).Clone()
            Next i

            .m_NumberItems = Me.m_NumberItems
            .m_Items = CType(Me.m_Items.Clone(), String())

            .m_FErrMsg = Me.m_FErrMsg

            .m_AngleModifier = Me.m_AngleModifier

            Clone = CalcCopy
        End With
    End Function

#Region "Calculator Properties"
    ''' <summary>
    ''' The getter hands out the live object rather than a copy, so callers that change its members
    ''' change this calculator's state; the setter replaces the object outright.
    ''' </summary>
    Public Property Settings() As CalculatorSettings
        Get
            Return m_Settings
        End Get
        Set(ByVal Value As CalculatorSettings)
            m_Settings = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag stored for callers and carried over by Clone.
    ''' </summary>
    Public Property GettingUnitsOnly() As Boolean
        Get
            Return m_GettingUnitsOnly
        End Get
        Set(ByVal Value As Boolean)
            m_GettingUnitsOnly = Value
        End Set
    End Property
#End Region

#End Region

#Region "Calculator Private Member Methods"
    ''' <summary>
    ''' Evaluates Formula and returns True with Result set, leaving ErrMsg as "OK". Otherwise it
    ''' returns False with ErrMsg set to "Parenthesis", "Invalid formula", "Invalid data column", a
    ''' solver message, or "Error n: ..." from an exception. AngleInDegrees picks m_AngleModifier,
    ''' NumDataColumns above 0 turns on the column-name checks, and FromCalculator decides whether
    ''' M1 and M2 are accepted. Example: "2*(3+4)" gives Result 14.
    ''' </summary>
    Public Function CalculateFormula(ByVal Formula As String, ByVal AngleInDegrees As Boolean, ByVal NumDataColumns As Integer, ByVal FromCalculator As Boolean, ByRef Result As Double, ByRef ErrMsg As String) As Boolean
        Dim counter As Integer, i As Integer
        Dim ItemNumber As Integer, DataColumn As Integer
        Dim NumberOpenParenthesis As Integer
        Dim NumberClosedParenthesis As Integer, IsClosed() As Boolean
        Dim M1M2Start As Integer, StrToReplace As String
        Dim MaxNestingDepth As Integer

        CalculateFormula = False

        Try
            ' m_FErrMsg is cleared so that a message left by an earlier call cannot become this
            ' call's ErrMsg.
            ErrMsg = "OK"
            m_FErrMsg = ""

            If AngleInDegrees Then
                m_AngleModifier = System.Math.PI / 180
            Else
                m_AngleModifier = 1
            End If

            'Put outer parenthesis around formula
            Formula = "(" & Formula & ")"

            'Check for M1() and M2()
            For counter = 1 To 2
                ' Each memory name is scanned from position 1; i only moves the search start
                ' forward, so a match before i is not found again, and the loop ends once InStr
                ' finds nothing.
                i = 1
                Do While True
                    ' An M1 or M2 not followed by "(" or a letter, nor preceded by a letter, gets
                    ' "()" inserted after it, so a bare
                    ' memory name is solved as an empty set: "(M1+2)" becomes "(M1()+2)".
                    ' CompareMethod.Text makes the match case-insensitive.
                    M1M2Start = InStr(i, Formula, "M" & CStr(counter), CompareMethod.Text)
                    If M1M2Start > 0 Then
                        ' The letter checks leave longer names alone: in "M2IN(5)" a letter
                        ' follows M2 and in "MM2CM(5)" a letter precedes it, so neither gets "()".
                        ' Mid at M1M2Start - 1 always has a character because the wrapper "("
                        ' occupies position 1.
                        If Mid(Formula, M1M2Start + 2, 1) <> "(" And Not (Mid(Formula, M1M2Start + 2, 1) Like "[A-Za-z]") And Not (Mid(Formula, M1M2Start - 1, 1) Like "[A-Za-z]") Then
                            ' Rebuilds the text as everything up to the memory name, then "()",
                            ' then the rest; for "(M1+2)" with the match at 2, that is "(M1" &
                            ' "()" & "+2)".
                            StrToReplace = Microsoft.VisualBasic.Left(Formula, M1M2Start + 1)
                            StrToReplace = StrToReplace & "()"
                            StrToReplace = StrToReplace & Microsoft.VisualBasic.Right(Formula, Microsoft.VisualBasic.Len(Formula) - M1M2Start - 1)
                            Formula = StrToReplace
                            i = i + 2
                        Else
                            i = i + 2
                        End If
                    Else
                        Exit Do
                    End If
                Loop
            Next counter

            NumberOpenParenthesis = 0
            NumberClosedParenthesis = 0

            For counter = 1 To Len(Formula)
                If Mid(Formula, counter, 1) = "(" Then NumberOpenParenthesis = NumberOpenParenthesis + 1
                If Mid(Formula, counter, 1) = ")" Then NumberClosedParenthesis = NumberClosedParenthesis + 1
            Next counter

            ' Only the totals of "(" and ")" are compared here; a mismatch returns "Parenthesis"
            ' before any tokenizing takes place.
            If NumberOpenParenthesis <> NumberClosedParenthesis Then
                ErrMsg = "Parenthesis"
                Exit Function
            End If

            ' The fields are passed by reference, so ParseFormula fills m_Items and m_NumberItems
            ' directly and also trims Formula. For "(2*(3+4))" the items are (, 2, *, (, 3, +, 4,
            ' ), ).
            ParseFormula(Formula, m_Items, m_NumberItems)

            'Now need to check for stupid syntax that could result in an invalid result. 
            'e.g.,  "+7-10(*2)"
            For ItemNumber = 1 To m_NumberItems
                ' Each token is judged by its own text and its right-hand neighbour only; brackets
                ' pass without checks.
                Select Case m_Items(ItemNumber)
                    Case "("
                    Case ")"
                    ' ^ may not be the last item or be followed by * or /. A sign after it is
                    ' allowed, so "2^-1" passes while "2*-1" fails in the next case.
                    Case "^"
                        If ItemNumber < m_NumberItems Then
                            If Not m_Items(ItemNumber + 1) = "*" And _
                                Not m_Items(ItemNumber + 1) = "/" Then
                            Else
                                ErrMsg = "Invalid formula"
                                Exit Function
                            End If
                        Else
                            ErrMsg = "Invalid formula"
                            Exit Function
                        End If
                    ' Any of + - * / followed by one of those four is rejected, which rules out a
                    ' signed operand after these operators: "3*-2" returns "Invalid formula".
                    Case "+", "-", "*", "/"
                        If ItemNumber < m_NumberItems Then
                            If Not m_Items(ItemNumber + 1) = "+" And _
                                Not m_Items(ItemNumber + 1) = "-" And _
                                Not m_Items(ItemNumber + 1) = "*" And _
                                Not m_Items(ItemNumber + 1) = "/" Then
                            Else
                                ErrMsg = "Invalid formula"
                                Exit Function
                            End If
                        Else
                            ErrMsg = "Invalid formula"
                            Exit Function
                        End If
                    Case Else
                        ' Numbers, function names, PI and MOD pass. M1 and M2 pass only when
                        ' FromCalculator is True; otherwise "M1" drops to the column check, where
                        ' 26*13 = 338 fails whenever NumDataColumns is below 338.
                        If IsNumeric(m_Items(ItemNumber)) Then
                            'don't want decimal numbers to show up as data columns
                        ElseIf StrCompX((m_Items(ItemNumber)), "ABS") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ACOS") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ACSC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ACOT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "AHCOS") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "AHCSC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "AHCOT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "AHSEC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "AHSIN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "AHTAN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ASEC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ASIN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "ATAN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "COS") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "CSC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "COT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "EVEN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "EXP") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "FACT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "HCOS") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "HCSC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "HCOT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "HSEC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "HSIN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "HTAN") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "LN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "LOG10") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "MOD") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "ODD") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "RNDDN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "RNDUP") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "SEC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "SIN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "SQR") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "SQRT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "TAN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "TRUNC") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "IN2FT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "IN2MM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "IN2CM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "IN2M") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "FT2IN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "FT2MM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "FT2CM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "FT2M") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "MM2IN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MM2FT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MM2CM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MM2M") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "CM2IN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "CM2FT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "CM2MM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "CM2M") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "M2IN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "M2FT") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "M2MM") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "M2CM") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "LB2K") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "LB2N") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "LB2KN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "LB2KGF") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "LB2MT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "K2LB") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "K2N") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "K2KN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "K2KGF") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "K2MT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "N2LB") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "N2K") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "N2KN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "N2KGF") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "N2MT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "KN2LB") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KN2K") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KN2N") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KN2KGF") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KN2MT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "KGF2LB") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KGF2K") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KGF2N") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KGF2KN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "KGF2MT") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "MT2LB") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MT2K") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MT2N") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MT2KN") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "MT2KGF") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "F2C") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "C2F") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "DF2DC") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "DC2DF") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "D2R") Then
                        ElseIf StrCompX((m_Items(ItemNumber)), "R2D") Then

                        ElseIf StrCompX((m_Items(ItemNumber)), "PI") Then

                        ElseIf (FromCalculator = True) And StrCompX((m_Items(ItemNumber)), "M1") Then

                        ElseIf (FromCalculator = True) And StrCompX(((m_Items(ItemNumber))), "M2") Then

                        Else
                            ' Any other token is read as a letter-coded column name, but only when
                            ' NumDataColumns > 0; with no columns such tokens pass here and are
                            ' left for the solver to reject.
                            If NumDataColumns > 0 Then
                                ' One letter maps A=1 through Z=26, and a letter beyond
                                ' NumDataColumns fails; a non-letter gets -1 from GetNumber and is
                                ' not rejected here.
                                If Len(m_Items(ItemNumber)) = 1 Then
                                    'valid data columns are integer values between 1 and NumDataFields
                                    DataColumn = GetNumber(m_Items(ItemNumber))
                                    If DataColumn > 0 Then
                                        If DataColumn > NumDataColumns Then
                                            ErrMsg = "Invalid data column"
                                            Exit Function
                                        End If
                                    End If
                                ElseIf Len(m_Items(ItemNumber)) = 2 Then
                                    'valid data columns are integer values between 1 and NumDataFields
                                    DataColumn = (26 * GetNumber(Microsoft.VisualBasic.Left(m_Items(ItemNumber), 1)))
                                    ' Two letters give 26*first + second, so "AB" is 26*1 + 2 =
                                    ' 28. The first letter's 26-multiple is tested first and then
                                    ' the full value: with NumDataColumns = 27, "AB" passes the
                                    ' first test and fails the second. A non-letter in either
                                    ' position is rejected.
                                    If DataColumn > 0 Then
                                        If DataColumn > NumDataColumns Then
                                            ErrMsg = "Invalid data column"
                                            Exit Function
                                        Else
                                            DataColumn = DataColumn + GetNumber(Microsoft.VisualBasic.Right(m_Items(ItemNumber), 1))
                                            If GetNumber(Microsoft.VisualBasic.Right(m_Items(ItemNumber), 1)) > 0 Then
                                                If DataColumn <= NumDataColumns Then
                                                Else
                                                    ErrMsg = "Invalid data column"
                                                    Exit Function
                                                End If
                                            Else
                                                ErrMsg = "Invalid data column"
                                                Exit Function
                                            End If
                                        End If
                                    Else
                                        ErrMsg = "Invalid data column"
                                        Exit Function
                                    End If
                                ElseIf Len(m_Items(ItemNumber)) > 2 Then
                                    ' Tokens of three or more characters cannot be column names
                                    ' and are rejected while columns are enabled.
                                    ErrMsg = "Invalid data column"
                                    Exit Function
                                End If
                            End If
                        End If
                End Select
            Next ItemNumber

            ' Every "(" opens one set, so the set count equals the count of "(". Sets are numbered
            ' 1..N in the order their "(" appears, which makes set 1 the outer wrapper.
            m_NumberParenthesisSets = NumberOpenParenthesis

            ReDim m_ParenthesisSet(m_NumberParenthesisSets)
            For counter = 1 To m_NumberParenthesisSets
                ' Each set starts with a two-slot inside array; index 0 stays unused, and ReDim
                ' Preserve below grows the array as enclosing sets are recorded.
                ReDim m_ParenthesisSet(counter).inside(1)
            Next counter

            ' IsClosed(k) marks set k as matched. From here on, NumberClosedParenthesis counts the
            ' sets opened so far, so it is also the index of the latest set.
            ReDim IsClosed(m_NumberParenthesisSets)

            NumberClosedParenthesis = 0
            For counter = 1 To m_NumberItems
                If m_Items(counter) = "(" Then
                    NumberClosedParenthesis = NumberClosedParenthesis + 1
                    m_ParenthesisSet(NumberClosedParenthesis).startitem = counter
                End If
                If m_Items(counter) = ")" Then
                    ' A ")" closes the most recently opened set that is still open, found by
                    ' walking back from the latest index; this pairs brackets as a stack would,
                    ' without keeping one.
                    For i = NumberClosedParenthesis To 1 Step -1
                        If IsClosed(i) = False Then
                            m_ParenthesisSet(i).enditem = counter
                            IsClosed(i) = True
                            'figure out which sets are within this one
                            m_ParenthesisSet(i).NumberInside = 0
                            ' After set i closes, each set at or below the latest index that is
                            ' still open encloses it, so their count is i's depth. For
                            ' "(2*(3+4))", closing set 2 at item 8 finds set 1 open (depth 1), and
                            ' closing set 1 at item 9 finds none (depth 0). NumberOpenParenthesis
                            ' is reused as the loop index because its count is no longer needed.
                            For NumberOpenParenthesis = NumberClosedParenthesis To 1 Step -1
                                If IsClosed(NumberOpenParenthesis) = False Then
                                    m_ParenthesisSet(i).NumberInside = m_ParenthesisSet(i).NumberInside + 1
                                    ReDim Preserve m_ParenthesisSet(i).inside(m_ParenthesisSet(i).NumberInside)
                                    m_ParenthesisSet(i).inside(m_ParenthesisSet(i).NumberInside) = NumberOpenParenthesis

                                End If
                            Next NumberOpenParenthesis
                            ' Exactly one set is closed for each ")".
                            Exit For
                        End If
                    Next i
                End If
            Next counter

            'figure out the solve order 
            'start by finding the set with the most sets inside it (max number of layers of sub sets)
            MaxNestingDepth = 0
            For counter = 1 To m_NumberParenthesisSets
                If m_ParenthesisSet(counter).NumberInside > MaxNestingDepth Then
                    MaxNestingDepth = m_ParenthesisSet(counter).NumberInside
                End If
            Next counter
            'now set the solving order for each parenthesis set
            For counter = 1 To m_NumberParenthesisSets
                ' SolveOrder works out to MaxNestingDepth - depth + 1, since depth never exceeds
                ' the maximum. In the example, set 2 (depth 1) gets 1 and set 1 (depth 0) gets 2,
                ' so the inner sum is solved before the multiplication needs it.
                m_ParenthesisSet(counter).SolveOrder = Math.Abs(CInt(m_ParenthesisSet(counter).NumberInside - MaxNestingDepth)) + 1
            Next counter

            'now that the solve order is known, find out the actual starting and ending items
            ' of each parenthesis set for each group of calculations
            ItemNumber = MaxNestingDepth + 1
            ' Pass k solves every set whose SolveOrder is k, in index order. Any set nested in
            ' another lies deeper and so has a smaller SolveOrder, which means its result is
            ' already stored when GetResult asks for it.
            For counter = 1 To ItemNumber
                For i = 1 To m_NumberParenthesisSets
                    If counter = m_ParenthesisSet(i).SolveOrder Then
                        ' The first set that fails stops evaluation, and its m_FErrMsg becomes
                        ' ErrMsg.
                        If SolveParenthesisSet(i, FromCalculator) = False Then
                            ErrMsg = m_FErrMsg
                            Exit Function
                        End If
                    End If
                Next i
            Next counter
            ' Set 1 is the wrapper added at the start and encloses everything, so its result is
            ' the value of the formula.
            Result = m_ParenthesisSet(1).result
            CalculateFormula = True
        Catch ex As Exception
            ' Any exception raised during evaluation, such as CDbl on a leftover non-numeric token
            ' during the reductions, is reported through the VB Err object's number and
            ' description, and the function returns False.
            ErrMsg = "Error " & Err().Number & ": " & Err().Description
        End Try
    End Function

    ''' <summary>
    ''' Normalises one set's flat item list before the operator passes. It folds a sign into the
    ''' number after it, replaces a "(" and the bracketed run after it with that nested set's solved
    ''' result, and checks that numbers and operators alternate. On success Items2 and NumItems2 are
    ''' replaced with the cleaned list; on failure it returns False, and some entries of Items2 may
    ''' already hold folded signs. Example: "-", "5", "*", "2" becomes "-5", "*", "2".
    ''' </summary>
    Public Function CleanParenthesisSet(ByRef ParenSet As Integer, ByRef NumItems2 As Integer, ByRef Items2() As String) As Boolean
        Dim Item As Integer, NumItemsCleaned As Integer, NewItem As Integer, CheckItem As String
        Dim CleanedItems() As String, ItemsOK As Boolean, result As Double, endpoint As Int32, UCaseItem2 As String

        CleanParenthesisSet = False

        NumItemsCleaned = 0

        NewItem = 1

        CheckItem = Items2(1)

        ' A leading sign must be followed directly by a number: a leading "+" is dropped, a
        ' leading "-" negates the number, and both items are consumed.
        If CheckItem = "+" Or CheckItem = "-" Then
            'number can't follow a +/-
            If NumItems2 < 2 Then Exit Function
            UCaseItem2 = Items2(2)
            If UCaseItem2 = "+" Then Exit Function
            If UCaseItem2 = "-" Then Exit Function
            If UCaseItem2 = "*" Then Exit Function
            If UCaseItem2 = "/" Then Exit Function
            If UCaseItem2 = "^" Then Exit Function
            If Not IsNumeric(Items2(2)) Then Exit Function

            NumItemsCleaned = NumItemsCleaned + 1
            ReDim CleanedItems(NumItemsCleaned)
            If Items2(1) = "-" Then Items2(2) = CStr(-(CDblX(Items2(2))))
            CleanedItems(NumItemsCleaned) = Items2(2)

            NewItem = NewItem + 2
        ElseIf CheckItem = "*" Then
            ' A list may not start with *, / or ^.
            Exit Function
        ElseIf CheckItem = "/" Then
            Exit Function
        ElseIf CheckItem = "^" Then
            Exit Function

        ElseIf CheckItem = "(" Then
            ' The item at position k of Items2 is taken to be m_Items(startitem + k) of this set,
            ' so GetResult on that index returns the nested set's solved value, which then stands
            ' for the whole bracketed run.
            NumItemsCleaned = NumItemsCleaned + 1
            ReDim CleanedItems(NumItemsCleaned)
            Item = m_ParenthesisSet(ParenSet).startitem + NewItem
            If GetResult(Item, result, endpoint) = False Then
                Exit Function
            End If
            CleanedItems(NumItemsCleaned) = CStr(result)

            ItemsOK = False
            ' Looks for the last ")" in the list, not the first, and resumes after it. For "(",
            ' "3", "+", "4", ")", "*", "2" the resume point is 6, which leaves "*", "2" to be
            ' checked.
            For Item = NewItem To NumItems2
                If Items2(Item) = ")" Then
                    NewItem = Item + 1
                    ItemsOK = True
                End If
            Next Item

            ' A "(" with no ")" anywhere after it in the list fails.
            If ItemsOK = True Then
            Else
                Exit Function
            End If

        ElseIf IsNumeric(Items2(1)) Then
            ' A lone number is already clean; otherwise the second item must be one of the six
            ' operators, MOD included.
            If NumItems2 > 1 Then

                Select Case UCASEX((Items2(2)))
                    Case "+", "-", "*", "/", "^", "MOD"
                        NumItemsCleaned = NumItemsCleaned + 1
                        ReDim CleanedItems(NumItemsCleaned)
                        CleanedItems(NumItemsCleaned) = Items2(1)

                        NewItem = NewItem + 1
                    Case Else
                        'numbers must be followed by an operator
                        Exit Function
                End Select
            Else
                NumItemsCleaned = NumItemsCleaned + 1
                ReDim CleanedItems(NumItemsCleaned)
                CleanedItems(NumItemsCleaned) = Items2(1)

                NewItem = NewItem + 1
            End If
        Else
            Exit Function
        End If

        ' NewItem always points at the next unconsumed item, and each branch advances it past what
        ' it copied.
        Do While NewItem <= NumItems2

            Select Case UCASEX((Items2(NewItem)))
                Case "+", "-", "*", "/", "^", "MOD"
                    If NumItems2 > NewItem Then
                    Else
                        'can't end in operator
                        Exit Function
                    End If
                    ' An operator followed by a sign and a number keeps the operator and stores
                    ' the signed number, so "*", "-", "3" becomes "*", "-3". An operator followed
                    ' by *, / or ^, or by anything that is not numeric, fails.
                    Select Case Items2(NewItem + 1)
                        Case "+", "-"
                            If (NumItems2 > NewItem + 1) Then
                                If IsNumeric(Items2(NewItem + 2)) Then
                                    'got it. we're good
                                    NumItemsCleaned = NumItemsCleaned + 2
                                    ReDim Preserve CleanedItems(NumItemsCleaned)
                                    CleanedItems(NumItemsCleaned - 1) = Items2(NewItem)

                                    If Items2(NewItem + 1) = "-" Then
                                        Items2(NewItem + 2) = CStr(-(CDblX(Items2(NewItem + 2))))
                                    End If

                                    CleanedItems(NumItemsCleaned) = Items2(NewItem + 2)
                                    NewItem = NewItem + 3
                                Else
                                    Exit Function
                                End If
                            Else
                                'can't end in  +/-
                                Exit Function
                            End If
                        Case "*", "/", "^"
                            Exit Function
                        Case Else
                            If IsNumeric(Items2(NewItem + 1)) Then
                                NumItemsCleaned = NumItemsCleaned + 1
                                ReDim Preserve CleanedItems(NumItemsCleaned)
                                CleanedItems(NumItemsCleaned) = Items2(NewItem)

                                NewItem = NewItem + 1
                            Else
                                'number required after operator 
                                Exit Function
                            End If
                    End Select
                ' A later "(" is mapped back to m_Items the same way, as startitem plus its
                ' position in Items2, and scanning again resumes after the last ")" in the list.
                Case "("

                    NumItemsCleaned = NumItemsCleaned + 1
                    ReDim Preserve CleanedItems(NumItemsCleaned)
                    Item = m_ParenthesisSet(ParenSet).startitem + NewItem
                    If GetResult(Item, result, endpoint) = False Then
                        Exit Function
                    End If
                    CleanedItems(NumItemsCleaned) = CStr(result)

                    ItemsOK = False
                    For Item = NewItem To NumItems2
                        If Items2(Item) = ")" Then
                            NewItem = Item + 1
                            ItemsOK = True
                        End If
                    Next Item

                    If ItemsOK = True Then
                    Else
                        Exit Function
                    End If
                Case Else
                    ' A number is copied as it is; any other leftover, such as a name the solver
                    ' did not replace, fails the set.
                    If IsNumeric(Items2(NewItem)) Then
                        NumItemsCleaned = NumItemsCleaned + 1
                        ReDim Preserve CleanedItems(NumItemsCleaned)
                        CleanedItems(NumItemsCleaned) = Items2(NewItem)

                        NewItem = NewItem + 1
                    Else
                        Exit Function
                    End If
            End Select
        Loop

        NumItems2 = NumItemsCleaned

        ' Index 0 of CleanedItems is unused, and Items2 is rebuilt from it at the cleaned length.
        ReDim Items2(NumItems2)
        For Item = 0 To NumItems2
            Items2(Item) = CleanedItems(Item)
        Next Item

        CleanParenthesisSet = True
    End Function

    ''' <summary>
    ''' Maps a single letter, after UCASEX, to its alphabet position A=1 through Z=26, and anything
    ''' else, multi-character text included, to -1. CalculateFormula uses it to turn column names
    ''' into column numbers.
    ''' </summary>
    Public Function GetNumber(ByRef Letter As String) As Integer
        Select Case UCASEX(Letter)
            Case "A" : GetNumber = 1
            Case "B" : GetNumber = 2
            Case "C" : GetNumber = 3
            Case "D" : GetNumber = 4
            Case "E" : GetNumber = 5
            Case "F" : GetNumber = 6
            Case "G" : GetNumber = 7
            Case "H" : GetNumber = 8
            Case "I" : GetNumber = 9
            Case "J" : GetNumber = 10
            Case "K" : GetNumber = 11
            Case "L" : GetNumber = 12
            Case "M" : GetNumber = 13
            Case "N" : GetNumber = 14
            Case "O" : GetNumber = 15
            Case "P" : GetNumber = 16
            Case "Q" : GetNumber = 17
            Case "R" : GetNumber = 18
            Case "S" : GetNumber = 19
            Case "T" : GetNumber = 20
            Case "U" : GetNumber = 21
            Case "V" : GetNumber = 22
            Case "W" : GetNumber = 23
            Case "X" : GetNumber = 24
            Case "Y" : GetNumber = 25
            Case "Z" : GetNumber = 26
            Case Else : GetNumber = -1
        End Select
    End Function

    ''' <summary>
    ''' Looks up the set whose "(" sits at item startitem by a linear scan over all sets. When no
    ''' set starts there, it returns False with result and enditem left at 0. For "(2*(3+4))" after
    ''' solving, startitem 4 yields result 7 and enditem 8. The result is meaningful only once that
    ''' set's pass in CalculateFormula has run.
    ''' </summary>
    Public Function GetResult(ByRef startitem As Integer, ByRef result As Double, ByRef enditem As Integer) As Boolean
        Dim ParenthesisSet As Integer

        GetResult = False
        result = 0
        enditem = 0

        'given the startitem of a parenthesis set, function returns
        'the solved result of that set and the endpoint of the that set 
        For ParenthesisSet = 1 To m_NumberParenthesisSets
            If m_ParenthesisSet(ParenthesisSet).startitem = startitem Then
                result = m_ParenthesisSet(ParenthesisSet).result
                enditem = m_ParenthesisSet(ParenthesisSet).enditem
                GetResult = True
                Exit For
            End If
        Next ParenthesisSet

    End Function

    ''' <summary>
    ''' Splits msg into 1-based tokens, growing the array by one slot per token. "(", ")", "^", "*"
    ''' and "/" are always single-character tokens that end any pending token, so a function name
    ''' and its brackets come out as separate tokens. The parameters share the fields' names, so
    ''' inside this sub they mean whatever arrays the caller passed. A pending token is written only
    ''' when a delimiter follows it; CalculateFormula's closing ")" supplies one at the end.
    ''' </summary>
    Public Sub ParseFormula(ByRef msg As String, ByRef m_Items() As String, ByRef m_NumberItems As Integer)
        Dim PartMsg As String, StartPosition As Integer, counter As Integer
        Dim LenMsg As Integer
        Dim ItemStarted As Boolean
        'this sub seperates the msg variable into it's parts (parenthesis, operators
        'and data entries are their own items in the string array m_Items()
        'so, :  msg =  4* ( sin(30) + 6)  becomes:
        'm_Items(1) = 4
        'm_Items(2) = *
        'm_Items(3) = (
        'm_Items(4) = sin(30)
        'm_Items(5) = +
        'm_Items(6) = 6
        'm_Items(7) = )

        m_NumberItems = 0
        ' msg is ByRef, so this trim also changes the caller's Formula.
        msg = Trim(msg)
        LenMsg = Len(msg)

        ' Empty text yields zero items.
        If LenMsg = 0 Then Exit Sub

        ItemStarted = False
        StartPosition = 1
        For counter = 1 To LenMsg
            PartMsg = Microsoft.VisualBasic.Mid(msg, counter, 1)
            Select Case UCASEX(PartMsg)
                ' These delimiters first flush the pending text, trimmed, as one item and then
                ' become an item themselves: in "(12*3)" the "*" flushes "12".
                Case "(", ")", "^", "*", "/"
                    If ItemStarted = True Then
                        m_NumberItems = m_NumberItems + 1
                        ReDim Preserve m_Items(m_NumberItems)
                        m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, StartPosition, counter - StartPosition))
                        ItemStarted = False
                    End If
                    m_NumberItems = m_NumberItems + 1
                    ReDim Preserve m_Items(m_NumberItems)
                    m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, counter, 1))
                ' A + or - normally splits like the other delimiters and becomes its own token,
                ' which CleanParenthesisSet may later fold into a number. When StrCompX matches
                ' the previous character to "E", the sign stays inside the current token, so
                ' "4.32E+03" remains one number. A sign at position 1 produces no item; text
                ' coming from CalculateFormula always starts with "(".
                Case "+", "-"
                    If counter > 1 Then
                        If StrCompX((Microsoft.VisualBasic.Mid(msg, counter - 1, 1)), "E") Then
                            If counter > 2 Then
                                Select Case Microsoft.VisualBasic.Mid(msg, counter - 1, 2)
                                    Case "(", ")", "^", "+", "-", "*", "/"
                                        If ItemStarted = True Then
                                            m_NumberItems = m_NumberItems + 1
                                            ReDim Preserve m_Items(m_NumberItems)
                                            m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, StartPosition, counter - StartPosition))
                                            ItemStarted = False
                                        End If
                                        m_NumberItems = m_NumberItems + 1
                                        ReDim Preserve m_Items(m_NumberItems)
                                        m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, counter, 1))
                                    Case Else
                                        'do nothing
                                End Select
                            End If
                        Else
                            If ItemStarted = True Then
                                m_NumberItems = m_NumberItems + 1
                                ReDim Preserve m_Items(m_NumberItems)
                                m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, StartPosition, counter - StartPosition))
                                ItemStarted = False
                            End If
                            m_NumberItems = m_NumberItems + 1
                            ReDim Preserve m_Items(m_NumberItems)
                            m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, counter, 1))
                        End If
                    End If
                ' An M that starts "MOD(" (matched through StrCompX, not at position 1, and with
                ' at least two characters after the "(") flushes the text before it, emits a "MOD"
                ' token and skips "OD". "7 MOD(3)" becomes 7, MOD, (, 3, ). Any other M is an
                ' ordinary character, as in "M1" or "MM2IN".
                Case "M"
                    If (counter > 1) And (counter + 5 <= LenMsg) Then
                        If StrCompX((Microsoft.VisualBasic.Mid(msg, counter, 4)), "MOD(") Then
                            'end the item before the m
                            m_NumberItems = m_NumberItems + 1
                            ReDim Preserve m_Items(m_NumberItems)
                            m_Items(m_NumberItems) = Trim(Microsoft.VisualBasic.Mid(msg, StartPosition, counter - StartPosition))
                            ItemStarted = False
                            'start an item for the m
                            m_NumberItems = m_NumberItems + 1
                            ReDim Preserve m_Items(m_NumberItems)
                            m_Items(m_NumberItems) = "MOD"
                            ' counter + 2 lands on the D, and the For step then moves to "(",
                            ' which is handled as a delimiter.
                            counter = counter + 2
                        Else
                            If ItemStarted = False Then
                                StartPosition = counter
                                ItemStarted = True
                            End If
                        End If
                    Else
                        If ItemStarted = False Then
                            StartPosition = counter
                            ItemStarted = True
                        End If
                    End If
                ' Any other character starts or extends the pending token, and its start position
                ' is remembered so the flush can cut the token out with Mid.
                Case Else
                    If ItemStarted = False Then
                        StartPosition = counter
                        ItemStarted = True
                    End If
            End Select
        Next counter

    End Sub

    ''' <summary>
    ''' Solves set ParenSet, assuming every set nested in it has been solved. The set's inner items
    ''' are copied into CleanedItems, and at each nested "(" that set's value is taken through
    ''' GetResult. If a function name precedes the "(", the name's slot is overwritten with the
    ''' function value; otherwise the value is appended as a plain number. The flat list goes to
    ''' SolveParenthesisSet2, and the value is stored in the set's result. On failure it returns
    ''' False with m_FErrMsg set.
    ''' </summary>
    Public Function SolveParenthesisSet(ByRef ParenSet As Integer, ByVal FromCalculator As Boolean) As Boolean
        Dim NumberItems As Integer, Item As Integer, MaxMembers As Integer
        Dim NewItem As Integer, NumberItemsCleaned As Integer
        Dim CleanedItems(1) As String, result As Double, endpoint As Int32
        Dim SolveCheck As Integer

        SolveParenthesisSet = False

        'get number of items for this set
        Item = m_ParenthesisSet(ParenSet).startitem
        ' The copy loop stops at enditem - 1, so the set's own brackets are never copied.
        MaxMembers = m_ParenthesisSet(ParenSet).enditem

        'first check if first item is closing parenthesis
        If MaxMembers = Item + 1 Then
            ' Empty brackets evaluate to 0; the M1(), M2() and PI() cases depend on this because
            ' they accept only a zero argument.
            m_ParenthesisSet(ParenSet).result = 0
            SolveParenthesisSet = True
            Exit Function
        End If

        ' An inner list may not start with *, / or ^, and the message names the operator found:
        ' "(*2)" gives "Invalid placement of *".
        Select Case m_Items(Item + 1)
            Case "*", "/", "^"
                m_FErrMsg = "Invalid placement of " & m_Items(Item + 1)
                Exit Function
        End Select

        NumberItemsCleaned = 1

        If CleanedItems(NumberItemsCleaned) = "(" Then
            If GetResult(NewItem, result, endpoint) = False Then
                m_FErrMsg = "Unspecified #1"
                Exit Function
            End If
            CleanedItems(NumberItemsCleaned) = CStr(result)

            NewItem = endpoint + 1
        Else
            ' The first inner item is copied as it is, even when it is a function name or a "(". A
            ' name's slot is overwritten once its bracket is reached; a leading "(" remains a
            ' token, the nested items follow it, and CleanParenthesisSet later replaces that run
            ' with the nested result.
            CleanedItems(NumberItemsCleaned) = m_Items(Item + 1)

            'start checking items to see if they are numbers or strings
            NewItem = Item + 2
        End If

        ' NumberItems counts the filled 1-based slots of CleanedItems, and NumberItemsCleaned is
        ' always one more, the next free slot; the function cases write at NumberItemsCleaned - 1,
        ' the slot holding the name.
        NumberItems = 1
        NumberItemsCleaned = NumberItemsCleaned + 1

        ' Scans only the items strictly between the set's own brackets.
        For Item = NewItem To MaxMembers - 1
            Select Case m_Items(Item)
                Case "("
                    ' The nested set was solved in an earlier pass, so its value and closing item
                    ' are available; a miss means this "(" starts no recorded set.
                    If GetResult(Item, result, endpoint) = False Then
                        m_FErrMsg = "Unspecified #2"
                        Exit Function
                    End If

                    ' The item before the "(" decides how the nested value is used. Each function
                    ' case overwrites the name's slot and sets Item to the nested set's closing
                    ' item, so the For step continues after that ")".
                    Select Case UCASEX((m_Items(Item - 1)))

                        Case "ABS"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Abs(result))
                            Item = endpoint
                        ' EVEN rounds away from zero to an even integer: 3 gives 4, 2.3 gives Int
                        ' 2 + 1 = 3 and then 4, and -2.3 gives Int -3 and then -4; 0 and even
                        ' integers are kept.
                        Case "EVEN"
                            If result = 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(0)
                                Item = endpoint
                            ElseIf result > 0 Then
                                If Int(result) = result And result Mod 2 = 0 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                ElseIf Int(result) = result And Not result Mod 2 = 0 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result + 1)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result) + 1)
                                    If CDbl(CleanedItems(NumberItemsCleaned - 1)) Mod 2 <> 0 Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(CleanedItems(NumberItemsCleaned - 1)) + 1)
                                    End If
                                    Item = endpoint
                                End If
                            ElseIf result < 0 Then
                                If Int(result) = result And result Mod 2 = 0 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                ElseIf Int(result) = result And Not result Mod 2 = 0 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result - 1)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result))
                                    If CDbl(CleanedItems(NumberItemsCleaned - 1)) Mod 2 <> 0 Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(CleanedItems(NumberItemsCleaned - 1)) - 1)
                                    End If
                                    Item = endpoint
                                End If
                            End If
                        Case "EXP"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Exp(result))
                            Item = endpoint

                        ' FACT multiplies 2..CInt(result), so 5 gives 120. Negative values and
                        ' values above 170.9999 are rejected, which keeps whole inputs at or below
                        ' 170. CInt rounds to the nearest integer, so 4.4 is treated as 4 and 4.6
                        ' as 5.
                        Case "FACT"
                            If result = 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(1)
                                Item = endpoint
                            ElseIf result < 0 Or result > 170.9999 Then
                                m_FErrMsg = "Out of range for  FACT()"
                                Exit Function
                            Else
                                CleanedItems(NumberItemsCleaned - 1) = CStr(1)
                                For SolveCheck = 2 To CInt(result)
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(CleanedItems(NumberItemsCleaned - 1)) * SolveCheck)
                                Next SolveCheck
                                Item = endpoint
                            End If
                        ' Only an argument of exactly zero is refused here.
                        Case "LN"
                            If result <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Log(result))
                                Item = endpoint
                            Else
                                m_FErrMsg = "LN(0) not allowed"
                                Exit Function
                            End If
                        ' Base-10 logarithm computed as Log(x) / Log(10); 1000 gives 3 up to
                        ' rounding.
                        Case "LOG10"
                            If result <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Log(result) / System.Math.Log(10)))
                                Item = endpoint
                            Else
                                m_FErrMsg = "LOG(0) not allowed"
                                Exit Function
                            End If
                        ' M1 arrives with the empty brackets CalculateFormula inserted, so its
                        ' argument is 0. The value comes from
                        ' xApplication.Calculator.Settings.Memory1, the application-wide
                        ' calculator rather than necessarily this instance, and must be numeric
                        ' text.
                        Case "M1"
                            If (FromCalculator = True) Then
                                If result = 0 Then
                                    If IsNumeric(xApplication.Calculator.Settings.Memory1) Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(xApplication.Calculator.Settings.Memory1))
                                        Item = endpoint
                                    Else
                                        m_FErrMsg = "Invalid use of M1()"
                                        Exit Function
                                    End If
                                Else
                                    m_FErrMsg = "Invalid use of M1()"
                                    Exit Function
                                End If
                            Else
                                m_FErrMsg = "M1() only valid in calculator"
                                Exit Function
                            End If

                        ' Same rules as M1, reading Memory2 instead.
                        Case "M2"
                            If (FromCalculator = True) Then
                                If result = 0 Then
                                    If IsNumeric(xApplication.Calculator.Settings.Memory2) Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(xApplication.Calculator.Settings.Memory2))
                                        Item = endpoint
                                    Else
                                        m_FErrMsg = "Invalid use of M2()"
                                        Exit Function
                                    End If
                                Else
                                    m_FErrMsg = "Invalid use of M2()"
                                    Exit Function
                                End If
                            Else
                                m_FErrMsg = "M2() only valid in calculator"
                                Exit Function
                            End If

                        ' ODD rounds away from zero to an odd integer: 0 gives 1, 2 gives 3, 2.3
                        ' gives 3, and 4.5 gives 5. VB Mod keeps the dividend's sign, so for
                        ' negatives an odd value has remainder -1: -2.3 gives Int -3, which is
                        ' kept, and -2 gives -3.
                        Case "ODD"
                            If result = 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(1)
                                Item = endpoint
                            ElseIf result > 0 Then
                                If Int(result) = result And result Mod 2 = 1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                ElseIf Int(result) = result And Not result Mod 2 = 1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result + 1)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result) + 1)
                                    If CDbl(CleanedItems(NumberItemsCleaned - 1)) Mod 2 <> 1 Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(CleanedItems(NumberItemsCleaned - 1)) + 1)
                                    End If
                                    Item = endpoint
                                End If
                            ElseIf result < 0 Then
                                If Int(result) = result And result Mod 2 = -1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                ElseIf Int(result) = result And Not result Mod 2 = -1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result - 1)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result))
                                    If CDbl(CleanedItems(NumberItemsCleaned - 1)) Mod 2 <> -1 Then
                                        CleanedItems(NumberItemsCleaned - 1) = CStr(CDbl(CleanedItems(NumberItemsCleaned - 1)) - 1)
                                    End If
                                    Item = endpoint
                                End If
                            End If
                        ' PI has to be written PI() so that its argument set evaluates to 0; any
                        ' other argument is an error.
                        Case "PI"
                            If result = 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.PI)
                                Item = endpoint
                            Else
                                m_FErrMsg = "Invalid use of PI()"
                                Exit Function
                            End If
                        ' RNDDN and TRUNC both use Fix, which drops the fraction toward zero: -2.7
                        ' gives -2.
                        Case "RNDDN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(Fix(result))
                            Item = endpoint

                        ' RNDUP rounds away from zero: 2.1 gives 3 and -2.1 gives Int(-2.1) = -3;
                        ' whole numbers are kept.
                        Case "RNDUP"
                            If result = 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(0)
                                Item = endpoint
                            ElseIf result > 0 Then
                                If Int(result) = result Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result) + 1)
                                    Item = endpoint
                                End If
                            ElseIf result < 0 Then
                                If Int(result) = result Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(result)
                                    Item = endpoint
                                Else
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(Int(result))
                                    Item = endpoint
                                End If
                            End If

                        ' SQR and SQRT are the same function.
                        Case "SQR", "SQRT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Sqrt(result))
                            Item = endpoint

                        Case "TRUNC"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(Fix(result))
                            Item = endpoint

                        ' ACOS uses acos(x) = pi/2 - atan(x / sqrt(1 - x^2)), with 2*Atan(1) as
                        ' pi/2, then divides by m_AngleModifier to give degrees in that mode; 0.5
                        ' gives pi/3, or 60 in degrees. The endpoints 1 and -1 are handled
                        ' separately because the square root there is zero.
                        Case "ACOS"
                            If System.Math.Abs(result) < 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Atan(-result / System.Math.Sqrt(-result * result + 1)) + 2 * System.Math.Atan(1)) / m_AngleModifier))
                                Item = endpoint
                            ElseIf result = 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(0)
                                Item = endpoint
                            ElseIf result = -1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.PI / m_AngleModifier))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Illegal ACOS() value"
                                Exit Function
                            End If
                        ' For |x| > 1, ACSC is atan(sign(x) / sqrt(x^2 - 1)), so 2 gives pi/6, or
                        ' 30 in degrees; |x| = 1 gives sign(x) * pi/2 directly.
                        Case "ACSC"
                            If System.Math.Abs(result) > 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Atan(System.Math.Sign(result) / System.Math.Sqrt(result * result - 1)) / m_AngleModifier))
                                Item = endpoint
                            ElseIf System.Math.Abs(result) = 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Sign(result) * System.Math.PI) / m_AngleModifier / 2))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Illegal ACSC() value"
                                Exit Function
                            End If
                        ' ACOT is pi/2 - atan(x) and accepts any value: 1 gives pi/4, or 45 in
                        ' degrees.
                        Case "ACOT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((2 * System.Math.Atan(1) - System.Math.Atan(result)) / m_AngleModifier))
                            Item = endpoint

                        ' The hyperbolic inverses use log forms, and their results are never
                        ' divided by m_AngleModifier. AHCOS is ln(x + sqrt(x^2 - 1)) and needs x
                        ' >= 1; 1 gives 0.
                        Case "AHCOS"
                            If result >= 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Log(result + System.Math.Sqrt(result * result - 1))))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Illegal AHCOS() value()"
                                Exit Function
                            End If
                        ' AHCOT is ln((x + 1) / (x - 1)) / 2 for |x| > 1; x = 1 is reported as a
                        ' division by zero, and -1 as an illegal value.
                        Case "AHCOT"
                            If result <> 1 Then
                                If System.Math.Abs(result) > 1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Log((result + 1) / (result - 1))) / 2))
                                    Item = endpoint
                                Else
                                    m_FErrMsg = "Illegal value in AHCOT()"
                                    Exit Function
                                End If
                            Else
                                m_FErrMsg = "Divide by zero in AHCOT()"
                                Exit Function
                            End If

                        ' AHCSC is ln((sign(x) * sqrt(x^2 + 1) + 1) / x) for any nonzero x.
                        Case "AHCSC"
                            If result <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Log((System.Math.Sign(result) * System.Math.Sqrt(result * result + 1) + 1) / result)))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in AHCSC()"
                                Exit Function
                            End If
                        ' AHSEC is ln((sqrt(1 - x^2) + 1) / x), accepted when x is nonzero and |x|
                        ' <= 1; 1 gives 0.
                        Case "AHSEC"
                            If result <> 0 Then
                                If System.Math.Abs(result) <= 1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Log((System.Math.Sqrt(-result * result + 1) + 1) / result)))
                                    Item = endpoint
                                Else
                                    m_FErrMsg = "Illegal value in AHSEC()"
                                    Exit Function
                                End If
                            Else
                                m_FErrMsg = "Divide by zero in AHSEC()"
                                Exit Function
                            End If
                        ' AHSIN is ln(x + sqrt(x^2 + 1)) for any x; 0 gives 0.
                        Case "AHSIN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Log(result + System.Math.Sqrt(result * result + 1))))
                            Item = endpoint
                        ' AHTAN is ln((1 + x) / (1 - x)) / 2 for |x| < 1; 0.5 gives ln(3)/2, about
                        ' 0.5493.
                        Case "AHTAN"
                            If result <> 1 Then
                                If System.Math.Abs(result) < 1 Then
                                    CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Log((1 + result) / (1 - result))) / 2))
                                    Item = endpoint
                                Else
                                    m_FErrMsg = "Illegal value in AHTAN()"
                                    Exit Function
                                End If
                            Else
                                m_FErrMsg = "Divide by zero in AHTAN()"
                                Exit Function
                            End If
                        ' For |x| > 1, ASEC is pi/2 - atan(sign(x) / sqrt(x^2 - 1)), so 2 gives
                        ' pi/3, or 60 in degrees; 1 gives 0 and -1 gives pi.
                        Case "ASEC"
                            If System.Math.Abs(result) > 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(((2 * System.Math.Atan(1) - System.Math.Atan(System.Math.Sign(result) / System.Math.Sqrt(result * result - 1))) / m_AngleModifier))
                                Item = endpoint
                            ElseIf result = 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(0)
                                Item = endpoint
                            ElseIf result = -1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.PI / m_AngleModifier))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Illegal ASEC() value"
                                Exit Function
                            End If
                            Item = endpoint
                        ' For |x| < 1, ASIN is atan(x / sqrt(1 - x^2)), so 0.5 gives pi/6, or 30
                        ' in degrees; 1 and -1 give plus or minus pi/2.
                        Case "ASIN"
                            If System.Math.Abs(result) < 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Atan(result / System.Math.Sqrt(-result * result + 1)) / m_AngleModifier))
                                Item = endpoint
                            ElseIf System.Math.Abs(result) = 1 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Sign(result) * System.Math.PI) / m_AngleModifier / 2))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Illegal ASIN() value"
                                Exit Function
                            End If
                            Item = endpoint
                        Case "ATAN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((System.Math.Atan(result) / m_AngleModifier))
                            Item = endpoint
                        ' The forward trig functions multiply the argument by m_AngleModifier,
                        ' turning degrees into radians, and return plain ratios: COS(60) in degree
                        ' mode is 0.5 up to rounding.
                        Case "COS"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Cos(m_AngleModifier * result))
                            Item = endpoint
                        ' CSC is 1/sin of the converted angle and is refused when the sine is
                        ' exactly 0, as for CSC(0).
                        Case "CSC"
                            If System.Math.Sin(m_AngleModifier * result) <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((1 / System.Math.Sin(m_AngleModifier * result)))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in CSC()"
                                Exit Function
                            End If
                        ' COT is 1/tan of the converted angle and is refused when the tangent is
                        ' exactly 0.
                        Case "COT"
                            If System.Math.Tan(m_AngleModifier * result) <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((1 / System.Math.Tan(m_AngleModifier * result)))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in COT()"
                                Exit Function
                            End If

                        ' The hyperbolic functions are built from Exp(x) and Exp(-x) and use the
                        ' raw argument; HCOS(0) is (1 + 1)/2 = 1.
                        Case "HCOS"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Exp(result) + System.Math.Exp(-result)) / 2))
                            Item = endpoint
                        ' HCOT is (e^x + e^-x) / (e^x - e^-x); at x = 0 the denominator is 0, so
                        ' that value is refused.
                        Case "HCOT"
                            If result <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Exp(result) + System.Math.Exp(-result)) / (System.Math.Exp(result) - System.Math.Exp(-result))))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in HCOT()"
                                Exit Function
                            End If
                        ' HCSC is 2 / (e^x - e^-x), which is refused at x = 0 for the same reason.
                        Case "HCSC"
                            If result <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((2 / (System.Math.Exp(result) - System.Math.Exp(-result))))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in HCSC()"
                                Exit Function
                            End If
                        Case "HSEC"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((2 / (System.Math.Exp(result) + System.Math.Exp(-result))))
                            Item = endpoint
                        Case "HSIN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Exp(result) - System.Math.Exp(-result)) / 2))
                            Item = endpoint
                        Case "HTAN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((System.Math.Exp(result) - System.Math.Exp(-result)) / (System.Math.Exp(result) + System.Math.Exp(-result))))
                            Item = endpoint

                        ' SEC is 1/cos of the converted angle and is refused only when Cos is
                        ' exactly 0.
                        Case "SEC"
                            If System.Math.Cos(m_AngleModifier * result) <> 0 Then
                                CleanedItems(NumberItemsCleaned - 1) = CStr((1 / System.Math.Cos(m_AngleModifier * result)))
                                Item = endpoint
                            Else
                                m_FErrMsg = "Divide by zero in SEC()"
                                Exit Function
                            End If
                        Case "SIN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Sin(m_AngleModifier * result))
                            Item = endpoint
                        Case "TAN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(System.Math.Tan(m_AngleModifier * result))
                            Item = endpoint

                        ' Length factors: 12 between IN and FT, 25.4 from IN to MM, 2.54 to CM and
                        ' 0.0254 to M. The FT2 cases go through the IN factor first, so FT2MM(1) =
                        ' 12 * 25.4 = 304.8, and IN2FT(24) gives 2.
                        Case "IN2FT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 12))
                            Item = endpoint
                        Case "IN2MM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 25.4)
                            Item = endpoint
                        Case "IN2CM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 2.54))
                            Item = endpoint
                        Case "IN2M"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.0254))
                            Item = endpoint

                        Case "FT2IN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 12)
                            Item = endpoint
                        Case "FT2MM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 12) * 25.4))
                            Item = endpoint
                        Case "FT2CM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 12) * 2.54))
                            Item = endpoint
                        Case "FT2M"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 12) * 0.0254))
                            Item = endpoint

                        ' The reverse directions divide by the same factors: MM2FT(304.8) = 304.8
                        ' / 25.4 / 12 = 1.
                        Case "MM2IN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 25.4))
                            Item = endpoint
                        Case "MM2FT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 25.4) / 12)
                            Item = endpoint
                        Case "MM2CM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 10)
                            Item = endpoint
                        Case "MM2M"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 1000)
                            Item = endpoint

                        ' CM2FT(30.48) = 30.48 / 2.54 / 12 = 1.
                        Case "CM2IN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 2.54))
                            Item = endpoint
                        Case "CM2FT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result / 2.54) / 12))
                            Item = endpoint
                        Case "CM2MM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 10))
                            Item = endpoint
                        Case "CM2M"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 100))
                            Item = endpoint

                        ' M2IN divides by 0.0254, so 1 gives about 39.37.
                        Case "M2IN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 0.0254)
                            Item = endpoint
                        Case "M2FT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 0.0254 / 12)
                            Item = endpoint
                        Case "M2MM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 1000))
                            Item = endpoint
                        Case "M2CM"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 100))
                            Item = endpoint

                        ' Force factors: LB2K multiplies by 0.001, LB2N by 4.448222 and LB2KGF by
                        ' 0.4535924, and the KN and MT targets take a further factor of 1/1000.
                        ' LB2N(10) = 44.48222.
                        Case "LB2K"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.001))
                            Item = endpoint
                        Case "LB2N"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 4.448222))
                            Item = endpoint
                        Case "LB2KN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.004448222))
                            Item = endpoint
                        Case "LB2KGF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.4535924))
                            Item = endpoint
                        Case "LB2MT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.0004535924))
                            Item = endpoint

                        ' The K2 cases treat the input as 1000 of the LB unit, so K2LB(2) = 2000
                        ' and K2N(1) = 4448.222. K2KN and K2MT leave out the 1000 because the LB2
                        ' factors above already make KN and MT 1000 times N and KGF.
                        Case "K2LB"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000)
                            Item = endpoint
                        Case "K2N"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 4.448222) * 1000))
                            Item = endpoint
                        Case "K2KN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 4.448222)
                            Item = endpoint
                        Case "K2KGF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 0.4535924) * 1000))
                            Item = endpoint
                        Case "K2MT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 0.4535924))
                            Item = endpoint

                        ' The N2 cases divide by 4.448222 to reach LB first, so N2KGF(4.448222) =
                        ' 0.4535924.
                        Case "N2LB"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 4.448222))
                            Item = endpoint
                        Case "N2K"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 4.448222 / 1000)
                            Item = endpoint
                        Case "N2KN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 1000))
                            Item = endpoint
                        Case "N2KGF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((result * 0.4535924) / 4.448222))
                            Item = endpoint
                        Case "N2MT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 0.4535924 / 4.448222 / 1000)
                            Item = endpoint

                        ' KN2LB(1) = 1000 / 4.448222, about 224.8.
                        Case "KN2LB"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000 / 4.448222)
                            Item = endpoint
                        Case "KN2K"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result / 4.448222))
                            Item = endpoint
                        Case "KN2N"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000)
                            Item = endpoint
                        Case "KN2KGF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000 * 0.4535924 / 4.448222)
                            Item = endpoint
                        Case "KN2MT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 0.4535924 / 4.448222)
                            Item = endpoint

                        ' The KGF2 cases divide by 0.4535924; KGF2N(1) = 4.448222 / 0.4535924,
                        ' about 9.807.
                        Case "KGF2LB"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 0.4535924)
                            Item = endpoint
                        Case "KGF2K"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 0.4535924 / 1000)
                            Item = endpoint
                        Case "KGF2N"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 4.448222 / 0.4535924)
                            Item = endpoint
                        Case "KGF2KN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 4.448222 / 0.4535924 / 1000)
                            Item = endpoint
                        Case "KGF2MT"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 1000)
                            Item = endpoint

                        ' MT2LB(1) = 1000 / 0.4535924, about 2204.6.
                        Case "MT2LB"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000 / 0.4535924)
                            Item = endpoint
                        Case "MT2K"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result / 0.4535924)
                            Item = endpoint
                        Case "MT2N"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 4.448222 * 1000 / 0.4535924)
                            Item = endpoint
                        Case "MT2KN"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 4.448222 / 0.4535924)
                            Item = endpoint
                        Case "MT2KGF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * 1000)
                            Item = endpoint

                        ' F2C(212) = 5 * (212 - 32) / 9 = 100, and C2F(100) = 212.
                        Case "F2C"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((5 * (result - 32)) / 9))
                            Item = endpoint
                        Case "C2F"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(((9 * result / 5) + 32))
                            Item = endpoint

                        ' DF2DC and DC2DF scale a temperature difference without the 32 offset:
                        ' DF2DC(9) = 5.
                        Case "DF2DC"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(5 * result / 9)
                            Item = endpoint
                        Case "DC2DF"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(9 * result / 5)
                            Item = endpoint

                        ' D2R and R2D convert by pi/180 whatever the degree mode: D2R(180) = pi.
                        Case "D2R"
                            CleanedItems(NumberItemsCleaned - 1) = CStr(result * System.Math.PI / 180)
                            Item = endpoint
                        Case "R2D"
                            CleanedItems(NumberItemsCleaned - 1) = CStr((result * 180 / System.Math.PI))
                            Item = endpoint
                        ' No function name precedes the "(", so the nested value becomes a new
                        ' number item; "2*(3+4)" reaches the solver as "2", "*", "7".
                        Case Else
                            ReDim Preserve CleanedItems(NumberItemsCleaned)
                            CleanedItems(NumberItemsCleaned) = CStr(result)
                            NumberItems = NumberItems + 1
                            NumberItemsCleaned = NumberItemsCleaned + 1
                            Item = endpoint

                    End Select

                ' Operators, numbers and names are copied as text; a name followed by "(" is
                ' overwritten when that bracket is reached.
                Case Else

                    ReDim Preserve CleanedItems(NumberItemsCleaned)
                    CleanedItems(NumberItemsCleaned) = CStr(m_Items(Item))
                    NumberItems = NumberItems + 1
                    NumberItemsCleaned = NumberItemsCleaned + 1
            End Select
        Next Item

        ' Of the failures in SolveParenthesisSet2 and CleanParenthesisSet, only division by zero
        ' sets its own message, so the others are reported as "Illegal value". On success the
        ' value is stored where GetResult finds it.
        If SolveParenthesisSet2(ParenSet, NumberItems, CleanedItems, result) = False Then
            If m_FErrMsg = "" Then
                m_FErrMsg = "Illegal value"
            End If
        Else
            m_ParenthesisSet(ParenSet).result = result
            SolveParenthesisSet = True
        End If

    End Function

    ''' <summary>
    ''' Evaluates a flat list of numbers and operators with the usual precedence in three
    ''' left-to-right passes, each building a shorter list: ^ into CleanedItems, then *, / and MOD
    ''' into CalcOrder, then + and - into CleanedItems2. It returns True only when the last pass
    ''' leaves a single item. Example: 2 + 3 * 2 ^ 2 becomes 2 + 3 * 4, then 2 + 12, then 14.
    ''' </summary>
    Public Function SolveParenthesisSet2(ByRef ParenSet As Integer, ByRef NumItems2 As Integer, ByRef Items2() As String, ByRef result As Double) As Boolean
        Dim CleanedItems() As String, NumberItemsCleaned As Integer
        Dim NewItem As Integer, ProceedOrder As Integer
        Dim CalcOrder() As String, CalcItem As String, CalcOrderOld As Integer
        Dim UCaseItem2 As String, UCaseCalcItem As String, UCaseOrderItem As String, NewItem2 As Integer
        Dim CleanedItems2() As String

        SolveParenthesisSet2 = False

        'remove extra operators
        If CleanParenthesisSet(ParenSet, NumItems2, Items2) = False Then Exit Function

        'do the ^ first
        NumberItemsCleaned = 1

        ReDim CleanedItems(1)

        ' The first item seeds the power pass, and each ^ raises the last kept value, so powers
        ' chain from the left: 2^3^2 = (2^3)^2 = 64.
        CleanedItems(1) = Items2(1)

        For NewItem = 2 To NumItems2
            UCaseItem2 = UCASEX((Items2(NewItem)))
            If UCaseItem2 = "^" Then
                If NumItems2 >= NewItem + 1 Then
                    UCaseCalcItem = UCASEX((Items2(NewItem + 1)))
                    ' A sign between ^ and its exponent is folded into the exponent, so 2, ^, -, 1
                    ' gives 2^-1 = 0.5; a second sign, another operator, or a non-numeric
                    ' neighbour fails.
                    If UCaseCalcItem = "+" Or UCaseCalcItem = "-" Then
                        'most stuff can't follow a sign, except for  -1^-7  or 1^-12
                        If NumItems2 >= NewItem + 2 Then
                            UCaseOrderItem = UCASEX((Items2(NewItem + 2)))
                            If UCaseOrderItem = "+" Then
                                Exit Function
                            ElseIf UCaseOrderItem = "-" Then
                                Exit Function
                            ElseIf UCaseOrderItem = "*" Then
                                Exit Function
                            ElseIf UCaseOrderItem = "/" Then
                                Exit Function
                            ElseIf UCaseOrderItem = "^" Then
                                Exit Function
                            ElseIf UCaseOrderItem = "MOD" Then
                                Exit Function
                            ElseIf IsNumeric(Items2(NewItem + 2)) = False Or IsNumeric(Items2(NewItem - 1)) = False Then
                                Exit Function
                            Else
                                If Items2(NewItem + 1) = "-" Then Items2(NewItem + 2) = CStr(-(CDblX(Items2(NewItem + 2))))
                                CleanedItems(NumberItemsCleaned) = CStr((System.Math.Pow(CDblX(CleanedItems(NumberItemsCleaned)), CDblX(Items2(NewItem + 2)))))
                                NewItem = NewItem + 2
                            End If
                        Else
                            Exit Function
                        End If
                    ElseIf UCaseCalcItem = "*" Then
                        Exit Function
                    ElseIf UCaseCalcItem = "/" Then
                        Exit Function
                    ElseIf UCaseCalcItem = "^" Then
                        'but the problem can't end in an operator
                        Exit Function
                    ElseIf UCaseCalcItem = "MOD" Then
                        Exit Function
                    ElseIf IsNumeric(Items2(NewItem + 1)) = False Or IsNumeric(Items2(NewItem - 1)) = False Then
                        'operators requrie numbers on either side of them
                        Exit Function
                    Else
                        ' Plain exponent: both neighbours must be numeric, the kept value is
                        ' replaced by the power, and the exponent is skipped.
                        CleanedItems(NumberItemsCleaned) = CStr((System.Math.Pow(CDbl(CleanedItems(NumberItemsCleaned)), CDbl(Items2(NewItem + 1)))))
                        NewItem = NewItem + 1
                    End If
                Else
                    'need number after operator
                    Exit Function
                End If
            Else
                ' Items other than ^ are carried over unchanged.
                NumberItemsCleaned = NumberItemsCleaned + 1

                ReDim Preserve CleanedItems(NumberItemsCleaned)
                CleanedItems(NumberItemsCleaned) = CStr(Items2(NewItem))
            End If
        Next NewItem

        'now the */
        ProceedOrder = 1

        ReDim CalcOrder(1)

        ' The multiplicative pass folds each *, / or MOD into CalcOrder(ProceedOrder), the running
        ' value on its left, and starts a new entry for anything else; the GoTo labels only route
        ' between those two branches.
        CalcOrder(1) = CleanedItems(1)

        For NewItem2 = 2 To NumberItemsCleaned
            CalcItem = UCASEX(CleanedItems(NewItem2))
            If CalcItem = "*" Then
                GoTo Multiply
            ElseIf CalcItem = "/" Then
                GoTo Multiply
            ElseIf CalcItem = "MOD" Then
                GoTo Multiply
            Else
                GoTo NewProceedOrder
            End If
Multiply:
            If NumberItemsCleaned >= NewItem2 + 1 Then
                If IsNumeric(CleanedItems(NewItem2 + 1)) = True Then
                    If CleanedItems(NewItem2) = "*" Then
                        CalcOrder(ProceedOrder) = CStr(CDbl(CalcOrder(ProceedOrder)) * CDbl(CleanedItems(NewItem2 + 1)))
                    ElseIf CDbl(CleanedItems(NewItem2 + 1)) <> 0 Then
                        If CleanedItems(NewItem2) = "/" Then
                            CalcOrder(ProceedOrder) = CStr(CDbl(CalcOrder(ProceedOrder)) / CDbl(CleanedItems(NewItem2 + 1)))
                        ElseIf CleanedItems(NewItem2) = "MOD" Then
                            CalcOrder(ProceedOrder) = CStr(CDbl(CalcOrder(ProceedOrder)) Mod CDbl(CleanedItems(NewItem2 + 1)))
                        End If
                    Else
                        m_FErrMsg = "Divide by zero"
                        Exit Function
                    End If
                    ' Skips the operand that was just folded.
                    NewItem2 = NewItem2 + 1
                Else
                    'only numbers can follow an operator
                    Exit Function
                End If
            Else
                'need number following operator
                Exit Function
            End If
            GoTo NextOrderItem
NewProceedOrder:

            ' Anything that is not multiplicative, + and - and the numbers after them included,
            ' opens a new CalcOrder entry.
            ProceedOrder = ProceedOrder + 1

            ReDim Preserve CalcOrder(ProceedOrder)

            CalcOrder(ProceedOrder) = CleanedItems(NewItem2)
NextOrderItem:
        Next NewItem2

        'now the +-
        CalcOrderOld = 1

        ReDim CleanedItems2(1)

        ' The additive pass works the same way on CalcOrder, folding + and - into
        ' CleanedItems2(CalcOrderOld); for 2, +, 12, -, 3 it gives 14 and then 11.
        CleanedItems2(1) = CalcOrder(1)

        For NewItem = 2 To ProceedOrder
            UCaseOrderItem = UCASEX(CalcOrder(NewItem))
            If UCaseOrderItem = "+" Then
                GoTo Add
            ElseIf UCaseOrderItem = "-" Then
                GoTo Add
            Else
                GoTo NewCalcOrderOld
            End If
Add:
            If ProceedOrder >= NewItem + 1 Then
                If IsNumeric(CalcOrder(NewItem + 1)) = True Then
                    If CalcOrder(NewItem) = "+" Then
                        CleanedItems2(CalcOrderOld) = CStr(CDbl(CleanedItems2(CalcOrderOld)) + CDbl(CalcOrder(NewItem + 1)))
                    Else
                        CleanedItems2(CalcOrderOld) = CStr(CDbl(CleanedItems2(CalcOrderOld)) - CDbl(CalcOrder(NewItem + 1)))
                    End If
                    NewItem = NewItem + 1
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
            GoTo NewNewItem
NewCalcOrderOld:
            CalcOrderOld = CalcOrderOld + 1

            ReDim Preserve CleanedItems2(CalcOrderOld)

            CleanedItems2(CalcOrderOld) = CalcOrder(NewItem)
NewNewItem:
        Next NewItem

        ' One remaining item means the list reduced completely; two or more, such as two numbers
        ' with no operator between them, return False.
        If CalcOrderOld = 1 Then
            result = CDbl(CleanedItems2(1))
            SolveParenthesisSet2 = True
        End If
    End Function
#End Region

    ''' <summary>
    ''' Opens the calculator form modally with the application's object model and disposes it after
    ''' it closes. It then resets this instance's grid-column units, so a later opening starts with
    ''' NotApplicable units.
    ''' </summary>
    Public Sub ShowCalculator()
        Dim f As New fCalculator(xApplication.ObjectModel)

        f.ShowDialog()
        f.Dispose()

        ClearDBInteractiveColumnUnits()
    End Sub

    ''' <summary>
    ''' Sets the length, force and temperature units in m_Settings.DBInteractiveColumnUnits to
    ''' NotApplicable.
    ''' </summary>
    Public Sub ClearDBInteractiveColumnUnits()

        m_Settings.DBInteractiveColumnUnits.Length = cUnits.eLength.NotApplicable

        m_Settings.DBInteractiveColumnUnits.Force = cUnits.eForce.NotApplicable

        m_Settings.DBInteractiveColumnUnits.Temperature = cUnits.eTemperature.NotApplicable

    End Sub

    ''' <summary>
    ''' With Shift held, the column's Tag must name a non-text cDisplayUnit.eType. The cell value
    ''' seeds the calculator, the column's display units are copied into the application
    ''' calculator's settings, and after the dialog the result is written back into the cell.
    ''' Returns False when the event is left unhandled (no Shift, bad Tag, text column) and True
    ''' otherwise, a cancelled dialog included.
    ''' </summary>
    Public Function CalculatorFromDatGridShiftDoubleClick(ByRef datGrid As System.Windows.Forms.DataGridView, ColumnIndex As Int32, RowIndex As Int32) As Boolean
        If My.Computer.Keyboard.ShiftKeyDown = False Then
            Return False 'no action, do not handle event
        End If

        Dim UnitsType As cDisplayUnit.eType
        Try
            ' Enum.Parse also accepts numeric strings that match no member, hence the IsDefined
            ' check; a missing Tag becomes an empty string, which Parse rejects, sending control
            ' to the Catch.
            UnitsType = CType([Enum].Parse(GetType(cDisplayUnit.eType), CStr(datGrid.Columns(ColumnIndex).Tag)), cDisplayUnit.eType)
            If [Enum].IsDefined(GetType(cDisplayUnit.eType), UnitsType) = False Then
                Return False 'no action, do not handle event
            End If
            If cDisplayUnit.UnitsTypeIsText(UnitsType) Then
                Return False 'no action, do not handle event
            End If
        Catch ex As Exception
            Return False 'no action, do not handle event
        End Try

        Try
            ' If the cell value cannot be converted, the calculator starts at 0 rather than the
            ' handler giving up.
            xApplication.Calculator.Settings.CalculatorInput = CDblX(CStr(datGrid.Item(ColumnIndex, RowIndex).Value))
        Catch ex As Exception
            xApplication.Calculator.Settings.CalculatorInput = 0
        End Try

        xApplication.Calculator.Settings.CalculatorUnitType = UnitsType
        ' The display unit set for this column type supplies the length, force and temperature
        ' units and LengthUnitSpecial. ShowCalculator later clears the three unit fields, but not
        ' LengthUnitSpecial.
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(UnitsType).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(UnitsType).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(UnitsType).Temperature

        xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(UnitsType).LengthUnitSpecial

        ' Runs modally on the application-wide calculator, so this call blocks until the form
        ' closes.
        xApplication.Calculator.ShowCalculator()

        ' A cancelled dialog leaves the cell unchanged but still counts as handled.
        If fFormBaseZero.FormCancelled Then Return True 'event handled

        ' For integer columns, the result is converted through SetDoubleToInt32 and stored back as
        ' text before it is written to the cell.
        If UnitsType = cDisplayUnit.eType.UnitlessInteger Then
            Dim iResult As Int32 = SetDoubleToInt32(CDblX(xApplication.Calculator.Settings.CalculatorResult))
            xApplication.Calculator.Settings.CalculatorResult = CStr(iResult)
        End If

        ' RefreshEdit makes a cell that is in edit mode show the new value, and SapDoEvents runs
        ' before the handler reports success.
        datGrid.Item(ColumnIndex, RowIndex).Value = xApplication.Calculator.Settings.CalculatorResult
        datGrid.RefreshEdit()
        SapDoEvents()
        Return True
    End Function
End Class
