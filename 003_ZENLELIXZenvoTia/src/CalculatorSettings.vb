Option Strict On
Option Explicit On

''' <summary>
''' State of the calculator (xApplication.Calculator.Settings): the value handed in and the result
''' handed back, the units of the calling field and of the calculator, the memories, the shown
''' groups and the saved format defaults.
''' </summary>
Public Class CalculatorSettings

    Public Sub New()
        CalculatorUnits = New cUnits()
        ' NotApplicable in every part means "no units given"; the calculator then falls back to
        ' the next source (fCalculator.SetCalculatorUnits, ConvertUnits).
        DBInteractiveColumnUnits = New cUnits()
        DBInteractiveColumnUnits.Clear()
        PreviousCalculatorUnits = New cUnits()
        PreviousCalculatorUnits.Clear()
        SpecialCalculatorUnits = New cUnits()
        SpecialCalculatorUnits.Clear()
        LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
        CalculatorResult = ""
        Memory1 = ""
        Memory2 = ""
        FormatShowing = True
        FunctionShowing = True
        MemoryShowing = True
        CalculatorFormat = Calculator.eFormat.General
        CalculatorInDegrees = True
    End Sub

    ''' <summary>
    ''' A copy whose unit objects are copies too.
    ''' </summary>
    Public Function Clone() As Object
        Dim c As CalculatorSettings = DirectCast(MemberwiseClone(), CalculatorSettings)
        c.CalculatorUnits = New cUnits(CalculatorUnits)
        c.DBInteractiveColumnUnits = New cUnits(DBInteractiveColumnUnits)
        c.PreviousCalculatorUnits = New cUnits(PreviousCalculatorUnits)
        c.SpecialCalculatorUnits = New cUnits(SpecialCalculatorUnits)
        Return c
    End Function

    ''' <summary>Units the calculator works in (the unit combos).</summary>
    Public Property CalculatorUnits As cUnits
    ''' <summary>Units of the grid column or field that opened the calculator.</summary>
    Public Property DBInteractiveColumnUnits As cUnits
    ''' <summary>Calculator units saved by the last OK.</summary>
    Public Property PreviousCalculatorUnits As cUnits
    ''' <summary>Units of a value typed with its own units text.</summary>
    Public Property SpecialCalculatorUnits As cUnits
    Public Property LengthUnitSpecial As cDisplayUnit.eLengthSpecial
    Public Property CalculatorUnitType As cDisplayUnit.eType

    Public Property CalculatorInput As Double
    Public Property CalculatorResult As String
    Public Property CalculatorResultToBeInteger As Boolean
    Public Property IsCalculatedValue As Boolean
    Public Property SkipUnitsMessage As Boolean
    Public Property UnitsBoxWasClicked As Boolean
    Public Property CalculatorIsRunning As Boolean

    Public Property Memory1 As String
    Public Property Memory2 As String

    Public Property FormatShowing As Boolean
    Public Property FunctionShowing As Boolean
    Public Property MemoryShowing As Boolean

    Public Property CalculatorDefaultsSaved As Boolean
    Public Property CalculatorFormat As Calculator.eFormat
    Public Property CalculatorDecimals As Integer
    Public Property CalculatorThousands As Boolean
    Public Property CalculatorInDegrees As Boolean

End Class
