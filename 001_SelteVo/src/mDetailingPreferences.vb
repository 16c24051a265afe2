' Turns detailing preferences into unit choices and display settings. The module's two helpers
' parse an enum name given as text into a rebar end or stirrup code, and fall back to a default
' the caller supplies. sDOItemUnits reads the main unit preferences from cAppDet.PrefSets. It then
' derives the dependent units (stress, moment, rebar diameter, steel area, bar length) from the
' force, section and length units it picked, so those picks must come first. sDODimDispFormat
' fills its metric and imperial display structures from one combined format preference, and each
' structure copies digits, symbols and rounding into its own fields.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Module mDetailingPrefernces

  ''' <summary>
  ''' Enum.Parse throws on Nothing, empty or unknown names, and every such failure returns inDef. A
  ''' purely numeric string parses to that number even when no member has that value.
  ''' </summary>
  Public Function GetRebarEndCodeFromText(ByVal inTxt As String, ByVal inDef As RebarEndCodes) As RebarEndCodes
    Try
      GetRebarEndCodeFromText = CInt([Enum].Parse(GetType(RebarEndCodes), inTxt))
    Catch ex As Exception
      GetRebarEndCodeFromText = inDef
    End Try
  End Function

  ''' <summary>
  ''' Works the same way as GetRebarEndCodeFromText, but against RebarStirrupShapes, with inDef
  ''' returned on any parse failure.
  ''' </summary>
  Public Function GetRebarStirrupCodeFromText(ByVal inTxt As String, ByVal inDef As RebarStirrupShapes) As RebarStirrupShapes
    Try
      GetRebarStirrupCodeFromText = CInt([Enum].Parse(GetType(RebarStirrupShapes), inTxt))
    Catch ex As Exception
      GetRebarStirrupCodeFromText = inDef
    End Try
  End Function

End Module

''' <summary>
''' Holds the unit chosen for each kind of quantity. UpdateFromPrefs fills some fields straight from
''' preferences and derives the rest from those.
''' </summary>
Public Structure sDOItemUnits
  Implements iDetPrefStructure

  ''Length general used length units
  ''XSSize others dimension set
  Dim Length As BasicUnitTypes
  Dim XSSize As BasicUnitTypes

  Dim RebarDia As BasicUnitTypes
  Dim BarSpacing As BasicUnitTypes

  Dim AreaSteel As BasicUnitTypes

  Dim StressF As BasicUnitTypes
  Dim StressL As BasicUnitTypes
  Dim MomentF As BasicUnitTypes
  Dim MomentL As BasicUnitTypes

  Dim BarLength As BasicUnitTypes

  Dim Area As BasicUnitTypes
  Dim Volume As BasicUnitTypes
  Dim Weight As BasicUnitTypes
  Dim BarDim As BasicUnitTypes

  ''Others
  Dim AstPerL As BasicUnitTypes
  Dim Force As BasicUnitTypes

  Dim BOQLength As BasicUnitTypes
  Dim BOQArea As BasicUnitTypes
  Dim BOQVol As BasicUnitTypes
  Dim BOQWeight As BasicUnitTypes
  Dim BOQWPerL As BasicUnitTypes
  Dim BOQWPerA As BasicUnitTypes
  Dim BOQWPerV As BasicUnitTypes

  Dim Stress As BasicUnitTypes
  Dim Moment As BasicUnitTypes

#Region "Member Functions"

  ''' <summary>
  ''' Order matters here: Force, XSSize and Length are read first because the later blocks branch on
  ''' them or copy them. No value is set for the function's result.
  ''' </summary>
  Public Function UpdateFromPrefs() As FunctionResponse
    ''Update from detailing prefereances

    ''*************** Here the prefered unit types are picked ******************

    ''General use units...
    Length = Me.FindUnitType(DetDimensionUnitMain.Length)
    XSSize = Me.FindUnitType(DetDimensionUnitMain.Sections)


    BarSpacing = Me.FindUnitType(DetDimensionUnitMain.BarSpacing)

    Force = Me.FindUnitType(DetDimensionUnitMain.Force)


    Area = Me.FindUnitType(DetDimensionUnitMain.SlabArea)
    Volume = Me.FindUnitType(DetDimensionUnitMain.ConcVolume)
    Weight = Me.FindUnitType(DetDimensionUnitMain.SteelWt)
    BOQWeight = Me.FindUnitType(DetDimensionUnitMain.SteelWt)
    BOQLength = Me.FindUnitType(DetDimensionUnitMain.BarLength)

    ''***********************************************************************************
    ''***********************************************************************************
    ''Setting the force unit first since stress/moment units depends on the force unit
    ''***********************************************************************************
    ''***********************************************************************************
    Select Case Me.Force
    ''case that stress is based on force unit
      Case BasicUnitTypes.Kilogram
        ' Force selects a fixed stress and moment unit pair. A Force outside these cases leaves
        ' StressF, StressL, MomentF and MomentL unchanged from their previous values.
        Me.StressF = BasicUnitTypes.Kilogram
        Me.StressL = BasicUnitTypes.Centimeter
        Me.MomentF = BasicUnitTypes.Kilogram
        Me.MomentL = BasicUnitTypes.Centimeter

      ' Metric tonne forces still give stress in kilogram per centimeter, but moments switch to
      ' tonne and meter.
      Case BasicUnitTypes.MTon
        Me.StressF = BasicUnitTypes.Kilogram
        Me.StressL = BasicUnitTypes.Centimeter
        Me.MomentF = BasicUnitTypes.MTon
        Me.MomentL = BasicUnitTypes.Meter

      ' Newton and KiloNewton share one mapping: stress in newton per millimeter, moment in
      ' kilonewton and meter.
      Case BasicUnitTypes.Newton, BasicUnitTypes.KiloNewton
        Me.StressF = BasicUnitTypes.Newton
        Me.StressL = BasicUnitTypes.Millimeter
        Me.MomentF = BasicUnitTypes.KiloNewton
        Me.MomentL = BasicUnitTypes.Meter

      Case BasicUnitTypes.Pound
        Me.StressF = BasicUnitTypes.Pound
        Me.StressL = BasicUnitTypes.Inch
        Me.MomentF = BasicUnitTypes.Pound
        Me.MomentL = BasicUnitTypes.Inch

      ' For example, Force = Kip gives stress as kip per inch and moment as kip and foot.
      Case BasicUnitTypes.Kip
        Me.StressF = BasicUnitTypes.Kip
        Me.StressL = BasicUnitTypes.Inch
        Me.MomentF = BasicUnitTypes.Kip
        Me.MomentL = BasicUnitTypes.Foot

      ' A Ton force maps stress and moment to MTon, paired with inch for stress and foot for
      ' moment.
      Case BasicUnitTypes.Ton
        Me.StressF = BasicUnitTypes.MTon
        Me.StressL = BasicUnitTypes.Inch
        Me.MomentF = BasicUnitTypes.MTon
        Me.MomentL = BasicUnitTypes.Foot
    End Select

    ''Seting the dimenstion based unit
    ''************** Inportant */
    ''rebar dia, areatseeel and concrete cover
    Select Case Me.XSSize
      ' Rebar diameter, steel area and steel per length follow the section unit. These fields
      ' receive a length unit such as Millimeter, not an area unit. An XSSize outside these cases
      ' leaves all three unchanged.
      Case BasicUnitTypes.Millimeter
        Me.RebarDia = BasicUnitTypes.Millimeter
        Me.AreaSteel = BasicUnitTypes.Millimeter
        Me.AstPerL = BasicUnitTypes.Millimeter

      Case BasicUnitTypes.Centimeter
        Me.RebarDia = BasicUnitTypes.Centimeter
        Me.AreaSteel = BasicUnitTypes.Centimeter
        Me.AstPerL = BasicUnitTypes.Centimeter

      ' Meter-sized sections still give rebar diameters in millimeters and steel areas in
      ' centimeters.
      Case BasicUnitTypes.Meter
        Me.RebarDia = BasicUnitTypes.Millimeter
        Me.AreaSteel = BasicUnitTypes.Centimeter
        Me.AstPerL = BasicUnitTypes.Centimeter

      ' Foot-sized sections fall back to inches for all three bar quantities.
      Case BasicUnitTypes.Inch, BasicUnitTypes.Foot
        Me.RebarDia = BasicUnitTypes.Inch
        Me.AreaSteel = BasicUnitTypes.Inch
        Me.AstPerL = BasicUnitTypes.Inch

    End Select

    ''Other units ********************************
    Me.BarLength = Me.Length
    ' Bar length and bar dimension both copy the general Length unit, so they depend on Length
    ' having been read above.
    Me.BarDim = Me.Length

  End Function

  ''' <summary>
  ''' Maps the stored preference text to a unit by alias. Because of Option Compare Text, "KN", "kn"
  ''' and "Kn" all match, for example.
  ''' </summary>
  Private Function FindUnitType(ByVal inEnum As DetDimensionUnitMain) As BasicUnitTypes
    Dim LVal As String

    'Get the value of the preference
    LVal = cAppDet.PrefSets.GetPrefValUnitMain(inEnum).ToString()

    'Read the basic value for length data
    If LVal = "Foot" Or LVal = "Feet" Then
      Return BasicUnitTypes.Foot
    ElseIf LVal = "Inch" Or LVal = "Inches" Then
      Return BasicUnitTypes.Inch
    ElseIf LVal = "Millimeter" Then
      Return BasicUnitTypes.Millimeter
    ElseIf LVal = "Centimeter" Then
      Return BasicUnitTypes.Centimeter
    ElseIf LVal = "Meter" Then
      Return BasicUnitTypes.Meter
    ElseIf LVal = "Pound" Or LVal = "lb" Then
      Return BasicUnitTypes.Pound
    ElseIf LVal = "Kip" Then
      Return BasicUnitTypes.Kip
    ElseIf LVal = "TonLong" Or LVal = "Ton" Then
      Return BasicUnitTypes.Ton
    ElseIf LVal = "Newton" Then
      Return BasicUnitTypes.Newton
    ElseIf LVal = "KilloNewton" Or LVal = "KiloNewton" Or LVal = "Kn" Then
      Return BasicUnitTypes.KiloNewton
    ElseIf LVal = "Killogram" Or LVal = "Kilogram" Or LVal = "Kg" Then
      Return BasicUnitTypes.Kilogram
    ElseIf LVal = "MTon" Then
      ' Text matching no alias reaches End Function without a Return, so the function yields the
      ' enum's default value.
      Return BasicUnitTypes.MTon
    End If
  End Function

#End Region

#Region "Interface Implementation"
  Public Sub ConvertToModelUnits() Implements iDetPrefStructure.ConvertToModelUnits
  End Sub
#End Region

  Public Sub UpdateFromDetPrefSets() Implements iDetPrefStructure.UpdateFromDetPrefSets
  End Sub

  Public Sub InitializeForStandards(ByVal inStandards As DetStandards) Implements iDetPrefStructure.InitializeForStandards
  End Sub
End Structure

''' <summary>
''' Stores how metric values are shown: decimal digits per unit, grouping, symbol visibility and bar
''' spacing rounding. LengthRound is not set by UpdateFromPrefs.
''' </summary>
Public Structure sDOMetricDisplay
#Region "Members/Data"
  Dim DecDisplay As sDODecimalDisplay

  Dim ShowSymbols As Boolean

  Dim UnitSymbolM As String
  Dim UnitSymbolCM As String
  Dim UnitSymbolMM As String

  Dim BasicSymbolM As String
  Dim BasicSymbolCM As String
  Dim BasicSymbolMM As String


  Dim BarSpacingRound As String
  Dim LengthRound As Double

#End Region

#Region "PublicFunction"

  ''' <summary>
  ''' Each preference is looked up by the enum member's name and converted implicitly under Option
  ''' Strict Off. BasicSymbolM, BasicSymbolCM and BasicSymbolMM must already be set, because the
  ''' symbols are copied or uppercased from them.
  ''' </summary>
  Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
    Me.DecDisplay.DecimalDigitM = inPref(DetDimensionFormatMetric.DigitsM.ToString)
    Me.DecDisplay.DecimalDigitCM = inPref(DetDimensionFormatMetric.DigitsCM.ToString)
    Me.DecDisplay.DecimalDigitMM = inPref(DetDimensionFormatMetric.DigitsMM.ToString)

    Me.DecDisplay.UseGroup = inPref(DetDimensionFormatMetric.GroupByThousands.ToString)
    Me.ShowSymbols = inPref(DetDimensionFormatMetric.ShowSymbolMetric.ToString)

    Me.BarSpacingRound = inPref(DetDimensionFormatMetric.BarSpRoundMetric.ToString)

    ' When the UCase preference is true, each displayed symbol is an uppercase copy of its basic
    ' symbol. Otherwise the basic symbol is used as it is.
    If inPref(DetDimensionFormatMetric.UCase.ToString) = True Then
      Me.UnitSymbolM = Me.BasicSymbolM.ToUpper
      Me.UnitSymbolCM = Me.BasicSymbolCM.ToUpper
      Me.UnitSymbolMM = Me.BasicSymbolMM.ToUpper
    Else
      Me.UnitSymbolM = Me.BasicSymbolM
      Me.UnitSymbolCM = Me.BasicSymbolCM
      Me.UnitSymbolMM = Me.BasicSymbolMM
    End If
  End Function

#End Region

End Structure

''' <summary>
''' Stores how feet-and-inch values are shown: decimal or fractional inches, symbols, separator and
''' limits. LengthRound is not set by UpdateFromPrefs.
''' </summary>
Public Structure sDOFTInDisplay
#Region "Members/Data"
  Dim DecDisplay As sDODecimalDisplay
  Dim UseDecDisplay As Boolean

  Dim InFractOf As Integer

  Dim FtSymbol As String
  Dim FtSeperator As String
  Dim InSymbol As String

  Dim MaxInch As Double

  Dim ShowSymbols As Boolean

  Dim BarSpacingRound As String
  Dim LengthRound As Double

#End Region

#Region "PublicFunction"
  ''' <summary>
  ''' Copies each imperial format preference, looked up by enum member name, into the matching field
  ''' through implicit conversion.
  ''' </summary>
  Public Function UpdateFromPrefs(ByVal inPref As cDetPreferance) As FunctionResponse
    Me.DecDisplay.DecimalDigitFt = inPref(DetDimensionFormatImperial.DigitsFt.ToString)
    Me.DecDisplay.DecimalDigitIn = inPref(DetDimensionFormatImperial.DigitsIn.ToString)
    Me.UseDecDisplay = inPref(DetDimensionFormatImperial.UseDecimal.ToString)

    Me.FtSymbol = inPref(DetDimensionFormatImperial.FtSymbol.ToString)
    Me.FtSeperator = inPref(DetDimensionFormatImperial.Separator.ToString)
    Me.InSymbol = inPref(DetDimensionFormatImperial.InSymbol.ToString)

    Me.InFractOf = inPref(DetDimensionFormatImperial.InchFraction.ToString)

    Me.MaxInch = inPref(DetDimensionFormatImperial.MaxInch.ToString)
    Me.ShowSymbols = inPref(DetDimensionFormatImperial.ShowSymbol.ToString)

    Me.BarSpacingRound = inPref(DetDimensionFormatImperial.BarSpRound.ToString)
  End Function

#End Region

End Structure

''' <summary>
''' Pairs the metric and imperial display settings so that both can be refreshed together.
''' </summary>
Public Structure sDODimDispFormat
  Dim DispMetric As sDOMetricDisplay
  Dim DispImp As sDOFTInDisplay
  Dim ShowAllSymbols As Boolean

  Public Function UpdateFromPrefs() As FunctionResponse
    ' Both structures receive the same combined format preference, and each reads only its own
    ' keys from it. Calling through Me updates the fields in place, not copies of them.
    Me.DispMetric.UpdateFromPrefs(cAppDet.PrefSets.Gen.GetMainPreference(DetPrefOptsMain.DetDimUnitFormatCombined))
    Me.DispImp.UpdateFromPrefs(cAppDet.PrefSets.Gen.GetMainPreference(DetPrefOptsMain.DetDimUnitFormatCombined))
  End Function


End Structure
