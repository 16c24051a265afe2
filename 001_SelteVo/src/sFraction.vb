Imports System.Math


''' <summary>
''' Exact fraction kept in lowest terms with a non-negative denominator. A zero denominator stands
''' for infinity or NaN instead of raising an error. A default value has all fields 0, so it is 0/0
''' and reads as NaN.
''' </summary>
Public Structure sFraction
    Private num As Long, den As Long

    Sub New(ByVal num As Long, ByVal den As Long)
        Me.num = num
        Me.den = den
        Normalize()   ' make the denominator positive and reduce to lowest terms
    End Sub


    ' --- Overloading common methods of all objects

    Public Overrides Function ToString() As String
        ' Normalize leaves whole numbers with den 1. For example, 6/-3 is stored as -2/1 and
        ' prints "-2".
        If den = 1 Then   ' it is an integer    
            Return num.ToString()
        ElseIf den <> 0 Then
            Return String.Format("{0}/{1}", num, den)
        ElseIf num > 0 Then
            Return "Infinity"
        ElseIf num < 0 Then
            Return "-Infinity"
        Else
            Return "NaN"
        End If
    End Function


    ''' <summary>
    ''' Comparing fields gives value equality only because every construction normalizes: 2/4 and
    ''' 1/2 both store 1/2. Two NaN values compare equal here.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim f As sFraction = CType(obj, sFraction)
        Return (num = f.num AndAlso den = f.den)
    End Function


    Public Overrides Function GetHashCode() As Integer
        '  XOR the LARGE numbers together
        Return Convert.ToInt32((num Xor den) And &H7FFFFFFFL)
    End Function


    ' --- Properties

    Public ReadOnly Property Numerator() As Long
        Get
            Return num
        End Get
    End Property

    Public ReadOnly Property Denominator() As Long
        Get
            Return den
        End Get
    End Property


    ' --- Methods

    Public Function Add(ByVal op As sFraction) As sFraction
        ' (a/b) + (c/d) = (ad + bc)/bd
        Dim den As Long = Me.den * op.den
        ' For example, 1/6 + 1/3 = (3 + 6)/18 = 9/18, which the constructor reduces to 1/2.
        Dim num As Long = Me.num * op.den + op.num * Me.den
        Return New sFraction(num, den)
    End Function


    Public Function Subtract(ByVal op As sFraction) As sFraction
        ' (a/b) - (c/d) = (ad - bc)/bd
        Dim den As Long = Me.den * op.den
        Dim num As Long = Me.num * op.den - op.num * Me.den
        Return New sFraction(num, den)
    End Function


    Public Function Multiply(ByVal op As sFraction) As sFraction
        ' (a/b)(c/d) = (ac)/(bd)
        Return New sFraction(Me.num * op.num, Me.den * op.den)
    End Function


    ''' <summary>
    ''' Dividing by a zero fraction returns Infinity or NaN rather than throwing: (1/2)/(0/1) gives
    ''' 1/0. A negative divisor moves its sign down, so (1/2)/(-1/3) = 3/-2, which is stored as
    ''' -3/2.
    ''' </summary>
    Public Function Divide(ByVal op As sFraction) As sFraction
        ' (a/b)(d/c) = (ad)/(bc)
        Return New sFraction(Me.num * op.den, Me.den * op.num)
    End Function


    Public Function NotEqual(ByVal op As sFraction) As Boolean
        Return Not Me.Equals(op)
    End Function


    ''' <summary>
    ''' Cross-multiplying keeps the order only because both denominators are kept non-negative.
    ''' </summary>
    Public Function LessThan(ByVal op As sFraction) As Boolean
        ' (a/b) < (c/d)   if   (ad) < (bc)
        Return (Me.num * op.den) < (op.num * Me.den)
    End Function


    Public Function LessOrEqual(ByVal op As sFraction) As Boolean
        ' (a/b) <= (c/d)   if   (ad) <= (bc)
        Return (Me.num * op.den) <= (op.num * Me.den)
    End Function


    Public Function GreaterThan(ByVal op As sFraction) As Boolean
        ' (a/b) > (c/d)   if   (ad) > (bc)
        Return (Me.num * op.den) > (op.num * Me.den)
    End Function


    Public Function GreaterOrEqual(ByVal op As sFraction) As Boolean
        ' (a/b) >= (c/d)   if   (ad) >= (bc)
        Return (Me.num * op.den) >= (op.num * Me.den)
    End Function


    Public Function IsNaN() As Boolean
        Return (num = 0 AndAlso den = 0)
    End Function


    Public Function IsInfinity() As Boolean
        ' (num / 0) with a nonzero numerator
        Return (den = 0 AndAlso num <> 0)
    End Function


    Public Function IsPositiveInfinity() As Boolean
        Return (den = 0 AndAlso num > 0)
    End Function


    Public Function IsNegativeInfinity() As Boolean
        Return (den = 0 AndAlso num < 0)
    End Function


    Public Function Sign() As Integer
        ' This also works for Infinity and Nan
        Return Math.Sign(num)
    End Function


    ''' <summary>
    ''' The denominator is already non-negative, so only the numerator needs its sign dropped.
    ''' </summary>
    Public Function Abs() As sFraction
        Return New sFraction(Math.Abs(num), den)
    End Function


    ' --- Private methods

    ' Return the greatest common divisor of n1 and n2
    Private Shared Function GCD(ByVal n1 As Long, ByVal n2 As Long) As Long
        ' the gcd is always positive
        If n1 < 0 Then n1 = -n1
        If n2 < 0 Then n2 = -n2

        ' use Euclid's algorithm
        Do While n1 <> 0 AndAlso n2 <> 0
            ' We want n1 to be the larger number
            If n1 < n2 Then
                ' The swap keeps n1 >= n2, so n2 stays nonzero inside the loop and the loop ends
                ' when n1 reaches 0. For 12 and 18: 18 mod 12 = 6, then 12 mod 6 = 0, leaving 6.
                Dim tmp As Long = n1
                n1 = n2
                n2 = tmp
            End If
            ' Replace n1 with the remainder of its division by n2
            n1 = n1 Mod n2
        Loop

        ' If we get this far n2 contains the gcd (0 for a zero denominator)
        Return n2
    End Function


    ''' <summary>
    ''' This must run after every construction, because Equals, Sign and the comparisons rely on den
    ''' &gt;= 0 and lowest terms. 0/5 becomes 0/1. With den 0 the divisor is 0, so infinities and
    ''' NaN keep their numerator unchanged.
    ''' </summary>
    Private Sub Normalize()
        Dim divisor As Long
        ' Make the denominator be positive
        If den < 0 Then
            num = -num
            den = -den
        End If
        ' Reduce to lowest terms by dividing by the GCD
        divisor = GCD(num, den)
        ' Avoid division by 0 or 1
        If divisor <> 0 AndAlso divisor <> 1 Then
            ' This division is guaranteed to be exact
            num \= divisor
            den \= divisor
        End If
    End Sub
End Structure
