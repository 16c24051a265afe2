Option Compare Text
Imports System.Globalization

''' <summary>
''' The units system (cApp.WorkUnits). The unit codes (1 lb-in, 2 lb-ft, 3 kip-in, 4 kip-ft, 5 kN-mm,
''' ...) and their length and force units come from WorkUnits.ssf. Model values are in the units of
''' the model code (ModelItemUnits); they are shown in the detailing units (DetItemUnits), with the
''' dimension formats of the preferences.
''' </summary>
Public Class cWorkUnitsZENLELIX

    ''' <summary>
    ''' Unit code the model file is in (activation DataBaseUnits).
    ''' </summary>
    Public PresentUnits As Integer = 3

    ''' <summary>
    ''' The unit codes read by InitializeFromFile; AssignUnitCodes searches them by DBUnitID, and a
    ''' reload clears and refills them.
    ''' </summary>
    Private myCodes As New List(Of sGMUnits)
    ''' <summary>
    ''' Model and detailing units, both set together by ComputeCurrentUnitConversionFactors; the
    ''' factors, labels and display units below are derived from them.
    ''' </summary>
    Private myModel As sDOItemUnits
    Private myDet As sDOItemUnits
    ''' <summary>
    ''' Multipliers for model to detailing and detailing to model, one per item; Factor reads them
    ''' only once myHasFactors is set.
    ''' </summary>
    Private myToDrg As sDOItemUnitFactor
    Private myToModel As sDOItemUnitFactor
    ''' <summary>
    ''' Dimension formats used by FormatLength, written first by InitializeDimFormats and replaced
    ''' by ComputeCurrentUnitConversionFactors.
    ''' </summary>
    Private myFormats As sDODimDispFormat
    ''' <summary>
    ''' False until ComputeCurrentUnitConversionFactors runs; until then conversions multiply by 1
    ''' and the helpers assume kip-in.
    ''' </summary>
    Private myHasFactors As Boolean

#Region "Setup"
    ''' <summary>
    ''' Reads the unit codes: one line per code,
    ''' &lt;Unit Code="3" Name="kip-in" Length="Inch" Force="Kip" /&gt;. A missing file throws
    ''' "Resource Files Not Found.".
    ''' </summary>
    Public Function InitializeFromFile(ByVal inFile As String, ByVal inType As WorkUnitTypes) As FunctionResponse
        Dim xf As New cXMLFile(inFile, OpenMode.Input)
        If Not xf.IsFileOpen Then Throw New Exception("Resource Files Not Found.")
        ' Cleared only after the file opens, so a failed open leaves the earlier codes in place.
        myCodes.Clear()
        ' Reads line by line until end of file or the closing WorkUnits tag, whichever comes
        ' first.
        Do Until xf.EOF
            xf.ReadNextLine()
            If xf.TagText = "Unit" Then
                ' The attributes come back as one list joined by commas, and the lookups below
                ' search it by name with a default when absent.
                Dim lst() As String = xf.AttributesPairString(",")
                Dim u As New sGMUnits
                ' A missing Code gives 0. A decimal code is rounded by CInt, so "3.0" is stored as
                ' 3.
                u.DBUnitID = CInt(cXMLFile.FindDblAttrFromPairList(lst, "Code", 0))
                u.DetUnitID = u.DBUnitID
                u.IDName = cXMLFile.FindStrAttrFromPairList(lst, "Name", "")
                u.LengthName = cXMLFile.FindStrAttrFromPairList(lst, "Length", "Inch")
                u.ForceName = cXMLFile.FindStrAttrFromPairList(lst, "Force", "Kip")
                ' Inches per one length unit, e.g. "Foot" gives 12. A name ParseUnit does not know
                ' gives 1.0, the same as inches.
                u.LengthFactor = LengthToInch(ParseUnit(u.LengthName))
                ' Kips per one force unit, e.g. "kN" gives 1/4.448, about 0.2248.
                u.ForceFactor = ForceToKip(ParseUnit(u.ForceName))
                myCodes.Add(u)
            ElseIf xf.TagText = "/WorkUnits" Then
                Exit Do
            End If
        Loop
        xf.CloseFile()
        ' A file that opens but holds no Unit lines fails with the same message as a missing file.
        If myCodes.Count = 0 Then Throw New Exception("Resource Files Not Found.")
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Sets every item of inUnits to the length and force units of a unit code. An unknown code
    ''' keeps kip-in.
    ''' </summary>
    Public Sub AssignUnitCodes(ByRef inUnits As sDOItemUnits, ByVal inCode As Integer)
        ' Defaults used when no code matches, so an unknown code yields kip-in.
        Dim L As BasicUnitTypes = BasicUnitTypes.Inch, F As BasicUnitTypes = BasicUnitTypes.Kip
        For Each u As sGMUnits In myCodes
            If u.DBUnitID = inCode Then
                ' The first matching code wins when a code is repeated. A name that does not parse
                ' becomes None, which LF and FF later treat as a factor of 1.
                L = ParseUnit(u.LengthName) : F = ParseUnit(u.ForceName)
                Exit For
            End If
        Next
        With inUnits
            ' Area and volume items take the plain length unit here; MakeFactors squares or cubes
            ' their length factor.
            .Length = L : .XSSize = L : .RebarDia = L : .BarSpacing = L : .AreaSteel = L : .AstPerL = L
            .BarLength = L : .BarDim = L : .Area = L : .Volume = L : .BOQLength = L : .BOQArea = L : .BOQVol = L
            .StressL = L : .MomentL = L
            ' Every force-like item, including weight and the BOQ weights, gets the same force
            ' unit.
            .Force = F : .StressF = F : .MomentF = F : .Stress = F : .Moment = F
            .Weight = F : .BOQWeight = F : .BOQWPerL = F : .BOQWPerA = F : .BOQWPerV = F
        End With
    End Sub

    ''' <summary>
    ''' Metric symbols and default digits; the preferences refine them later.
    ''' </summary>
    Public Sub InitializeDimFormats(ByRef inFormats As sDODimDispFormat)
        With inFormats.DispMetric
            .BasicSymbolM = "m" : .BasicSymbolCM = "cm" : .BasicSymbolMM = "mm"
            .UnitSymbolM = "m" : .UnitSymbolCM = "cm" : .UnitSymbolMM = "mm"
            ' Default decimal digits are 2 for metres, 1 for centimetres and 0 for millimetres.
            .DecDisplay.DecimalDigitM = 2 : .DecDisplay.DecimalDigitCM = 1 : .DecDisplay.DecimalDigitMM = 0
            .ShowSymbols = False
        End With
        With inFormats.DispImp
            .FtSymbol = "'" : .InSymbol = """" : .FtSeperator = "-"
            ' Fractions of an eighth inch. Values of 12 in and up are split into feet and inches
            ' by FormatLength.
            .InFractOf = 8 : .MaxInch = 12 : .ShowSymbols = True
            .DecDisplay.DecimalDigitFt = 2 : .DecDisplay.DecimalDigitIn = 2
        End With
        myFormats = inFormats
    End Sub

    ''' <summary>
    ''' Factors model-to-detailing and back for every item, from the units held in inUnits; also
    ''' keeps the units and formats used by the conversions below.
    ''' </summary>
    Public Sub ComputeCurrentUnitConversionFactors(ByRef inUnits As sDetPrefUnits)
        ' The units are stored before the factors are built, because DisplayUnit, UnitLabel and
        ' the helpers read myDet and myModel directly.
        myModel = inUnits.ModelItemUnits
        myDet = inUnits.DetItemUnits
        myFormats = inUnits.DimFormats
        ' Both directions are built from the same pair of units, so converting to detailing units
        ' and back returns the starting value.
        myToDrg = MakeFactors(myModel, myDet)
        myToModel = MakeFactors(myDet, myModel)
        ' Also written back into the caller's preferences through ByRef, so they carry the same
        ' factors.
        inUnits.UnitConvertors.ModelToDrg = myToDrg
        inUnits.UnitConvertors.DrgToModel = myToModel
        myHasFactors = True
    End Sub

    ''' <summary>
    ''' The result multiplies a value in inA's units into inB's units; LF and FF give the base
    ''' length and force ratios.
    ''' </summary>
    Private Function MakeFactors(ByVal inA As sDOItemUnits, ByVal inB As sDOItemUnits) As sDOItemUnitFactor
        Dim r As sDOItemUnitFactor
        r.Length = LF(inA.Length, inB.Length)
        r.XSSize = LF(inA.XSSize, inB.XSSize)
        r.RebarDia = LF(inA.RebarDia, inB.RebarDia)
        r.BarSpacing = LF(inA.BarSpacing, inB.BarSpacing)
        ' Areas use the length ratio squared. Inches to millimetres gives 25.4² = 645.16.
        r.AreaSteel = LF(inA.AreaSteel, inB.AreaSteel) ^ 2
        ' Area per length is length squared over length. Inches to millimetres gives 645.16 / 25.4
        ' = 25.4.
        r.AstPerL = LF(inA.AstPerL, inB.AstPerL) ^ 2 / LF(inA.Length, inB.Length)
        r.Force = FF(inA.Force, inB.Force)
        ' Force over length squared. kip/in² to kip/ft² gives 1 / (1/12)² = 144.
        r.Stress = FF(inA.StressF, inB.StressF) / LF(inA.StressL, inB.StressL) ^ 2
        ' Force times length. kip-in to kip-ft gives 1 × 1/12.
        r.Moment = FF(inA.MomentF, inB.MomentF) * LF(inA.MomentL, inB.MomentL)
        r.BarLength = LF(inA.BarLength, inB.BarLength)
        ' Rounded to a whole number, so inches to millimetres stores 25 rather than 25.4.
        r.BarDim = CInt(Math.Round(LF(inA.BarDim, inB.BarDim)))
        r.Area = LF(inA.Area, inB.Area) ^ 2
        r.Volume = LF(inA.Volume, inB.Volume) ^ 3
        r.Weight = FF(inA.Weight, inB.Weight)
        r.BOQLength = LF(inA.BOQLength, inB.BOQLength)
        ' BOQ area and volume are built from the BOQ length unit, not from their own items.
        r.BOQArea = LF(inA.BOQLength, inB.BOQLength) ^ 2
        r.BOQVol = LF(inA.BOQLength, inB.BOQLength) ^ 3
        r.BOQWeight = FF(inA.BOQWeight, inB.BOQWeight)
        ' Derived from factors already computed. lb/in to kip/ft gives 0.001 / (1/12) = 0.012, and
        ' indeed 1 lb/in equals 12 lb/ft, which is 0.012 kip/ft.
        r.BOQWPerL = r.BOQWeight / r.BOQLength
        r.BOQWPerA = r.BOQWeight / r.BOQArea
        r.BOQWPerV = r.BOQWeight / r.BOQVol
        Return r
    End Function
#End Region

#Region "Conversions"
    ''' <summary>
    ''' A detailing-units value (as the preferences hold them) in model units.
    ''' </summary>
    Public Function ConvertToModelUnits(ByVal inVal As Double, ByVal inType As DataTypes) As Double
        ' Types with no factor, and any call made before the factors exist, multiply by 1.
        Return inVal * Factor(myToModel, inType)
    End Function

    ''' <summary>
    ''' A model value in detailing units, formatted: feet-inches with fractions for imperial
    ''' lengths (150 in gives 12'-6"), the unit's decimals for metric ones, two decimals otherwise.
    ''' </summary>
    Public Function ConvertUnitAndFormatNumber(ByVal inVal As Double, ByVal inType As DataTypes) As String
        Dim v As Double = inVal * Factor(myToDrg, inType)
        ' The unit the converted value is now in, chosen per type so that FormatLength picks the
        ' right display style.
        Dim u As BasicUnitTypes = DisplayUnit(inType)
        Select Case inType
            ' Mouse coordinates are formatted as lengths in the main length unit.
            Case DataTypes.Length, DataTypes.XSSize, DataTypes.RebarSpacing, DataTypes.RebarDia, DataTypes.BOQLength, DataTypes.MouseCord
                Return FormatLength(v, u)
            Case DataTypes.IntNumber
                ' CLng rounds half to even, so 2.5 gives "2" and 3.5 gives "4".
                Return CLng(v).ToString
            Case DataTypes.Percentage
                ' "0.##" drops trailing zeros, so 12.5 gives "12.5%" and 12 gives "12%".
                Return v.ToString("0.##", CultureInfo.CurrentCulture) & "%"
            Case Else
                Return v.ToString("0.##", CultureInfo.CurrentCulture)
        End Select
    End Function

    ''' <summary>
    ''' A bar length in the BOQ length unit, two decimals (no feet-inch split).
    ''' </summary>
    Public Function ConvertUnitAndFormatBarLengthForBOQ(ByVal inVal As Double) As String
        ' Always two decimals, so 12.5 gives "12.50", with no feet-inch formatting.
        Return (inVal * myToDrg.BOQLength).ToString("0.00", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' The detailing unit of a kind of value, e.g. "ft", "kip-ft", "in2"; in brackets when asked.
    ''' </summary>
    Public Function UnitLabel(ByVal inType As DataTypes, Optional ByVal inBrackets As Boolean = False) As String
        Dim s As String = ""
        With myDet
            Select Case inType
                ' Each label is built from the detailing units' symbols. With kip and inches,
                ' Stress reads "kip/in2" and RebarAreaPerL reads "in2/in".
                Case DataTypes.Length, DataTypes.MouseCord : s = Sym(.Length)
                Case DataTypes.XSSize : s = Sym(.XSSize)
                Case DataTypes.RebarDia : s = Sym(.RebarDia)
                Case DataTypes.RebarSpacing : s = Sym(.BarSpacing)
                Case DataTypes.RebarArea : s = Sym(.AreaSteel) & "2"
                Case DataTypes.RebarAreaPerL : s = Sym(.AstPerL) & "2/" & Sym(.Length)
                Case DataTypes.Area : s = Sym(.Area) & "2"
                Case DataTypes.Force : s = Sym(.Force)
                Case DataTypes.Stress : s = Sym(.StressF) & "/" & Sym(.StressL) & "2"
                Case DataTypes.Moment : s = Sym(.MomentF) & "-" & Sym(.MomentL)
                Case DataTypes.Angle : s = "deg"
                Case DataTypes.Percentage : s = "%"
                Case DataTypes.BOQLength : s = Sym(.BOQLength)
                Case DataTypes.BOQWeight : s = Sym(.BOQWeight)
                Case DataTypes.BOQWPerL : s = Sym(.BOQWeight) & "/" & Sym(.BOQLength)
                Case DataTypes.BOQArea : s = Sym(.BOQLength) & "2"
                Case DataTypes.BOQVol : s = Sym(.BOQLength) & "3"
                Case DataTypes.BOQWPerV : s = Sym(.BOQWeight) & "/" & Sym(.BOQLength) & "3"
                Case DataTypes.Weight : s = Sym(.Weight)
            End Select
        End With
        ' Types without a case give "", and no empty brackets are produced for them.
        If inBrackets AndAlso s <> "" Then s = "(" & s & ")"
        Return s
    End Function

    ''' <summary>
    ''' Caption of a drawing scale factor, e.g. 50 gives "(Scale = 1:50)"; "" for no scale.
    ''' </summary>
    Public Function FormatDrawingScale(ByVal inFact As Double) As String
        ' Zero or negative factors mean no scale.
        If inFact <= 0 Then Return ""
        ' When the scale list is loaded, its caption is used; otherwise the fallback below gives
        ' "(Scale = 1:50)" for 50.
        If cAppDet.DrgScales.Items IsNot Nothing Then Return cAppDet.DrgScales.GetScaleCaption(inFact)
        Return "(Scale = 1:" & inFact.ToString("0.##", CultureInfo.CurrentCulture) & ")"
    End Function

    ''' <summary>
    ''' Unit names as in sObjParam.Units ("in", "ft", "mm", "cm", "m", or the BasicUnitTypes
    ''' names). Approximate factors round to 25 mm per inch.
    ''' </summary>
    Public Function ConvertLength(ByVal inFrom As String, ByVal inTo As String, ByVal inVal As Double, Optional ByVal inApprox As Boolean = False) As Double
        Dim a As BasicUnitTypes = ParseUnit(inFrom), b As BasicUnitTypes = ParseUnit(inTo)
        ' A unit name that does not parse leaves the value unchanged rather than failing.
        If a = BasicUnitTypes.None OrElse b = BasicUnitTypes.None Then Return inVal
        ' The approximate path uses 25 mm per inch, so 100 mm gives 4 in instead of about 3.94.
        If inApprox Then Return inVal * ApproxToInch(a) / ApproxToInch(b)
        Return inVal * LF(a, b)
    End Function

    Public Function ConvertForce(ByVal inFrom As String, ByVal inTo As String, ByVal inVal As Double, Optional ByVal inApprox As Boolean = False) As Double
        Dim a As BasicUnitTypes = ParseUnit(inFrom), b As BasicUnitTypes = ParseUnit(inTo)
        If a = BasicUnitTypes.None OrElse b = BasicUnitTypes.None Then Return inVal
        Dim f As Double = FF(a, b)
        ' Rounds the factor to two significant digits. kN to kip goes from 0.2248 to 0.22, while
        ' lb to kip stays 0.001.
        If inApprox Then f = Double.Parse(f.ToString("G2", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        Return inVal * f
    End Function

    ''' <summary>
    ''' Between "C", "F" and "K" (or their names).
    ''' </summary>
    Public Function ConvertTemperature(ByVal inFrom As String, ByVal inTo As String, ByVal inVal As Double, Optional ByVal inApprox As Boolean = False) As Double
        Dim c As Double
        ' Only the first letter is used after trimming, and Option Compare Text makes it
        ' case-insensitive, so "fahrenheit" and "Kelvin" both work.
        Select Case Left(If(inFrom, "").Trim, 1)
            ' Every source is brought to Celsius first; 212 F gives 100 C.
            Case "F" : c = (inVal - 32) * 5 / 9
            Case "K" : c = inVal - 273.15
            Case "C" : c = inVal
            ' An unknown source scale returns the input as given.
            Case Else : Return inVal
        End Select
        Select Case Left(If(inTo, "").Trim, 1)
            Case "F" : Return c * 9 / 5 + 32
            Case "K" : Return c + 273.15
            Case "C" : Return c
        End Select
        ' Reached only for an unknown target scale, which also returns the input unconverted.
        Return inVal
    End Function
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Model force per model length for one pound per inch (0.001 for kip-in).
    ''' </summary>
    Friend Function LbPerInchToModel() As Double
        ' With model units kN-mm, this gives 0.001 / 0.2248 × (1/25.4), about 0.000175 kN/mm; 1
        ' lb/in is indeed 4.448 N over 25.4 mm.
        If Not myHasFactors Then Return 0.001
        Return 0.001 / ForceToKip(myModel.Force) * LengthToInch(myModel.Length)
    End Function

    ''' <summary>
    ''' Model length units per inch (1 until the factors are computed).
    ''' </summary>
    Friend Function InchToModel() As Double
        If Not myHasFactors Then Return 1.0
        ' Model length units per inch, e.g. 25.4 when the model is in millimetres.
        Return 1.0 / LengthToInch(myModel.Length)
    End Function

    ''' <summary>
    ''' Selects the factor for one value type. Angle, Percentage, IntNumber and any type not listed
    ''' use 1.
    ''' </summary>
    Private Function Factor(ByVal inF As sDOItemUnitFactor, ByVal inType As DataTypes) As Double
        If Not myHasFactors Then Return 1.0
        Select Case inType
            Case DataTypes.Length, DataTypes.MouseCord : Return inF.Length
            Case DataTypes.XSSize : Return inF.XSSize
            Case DataTypes.RebarDia : Return inF.RebarDia
            Case DataTypes.RebarSpacing : Return inF.BarSpacing
            Case DataTypes.RebarArea : Return inF.AreaSteel
            Case DataTypes.RebarAreaPerL : Return inF.AstPerL
            Case DataTypes.Area : Return inF.Area
            Case DataTypes.Force : Return inF.Force
            Case DataTypes.Stress : Return inF.Stress
            Case DataTypes.Moment : Return inF.Moment
            Case DataTypes.BOQLength : Return inF.BOQLength
            Case DataTypes.BOQWeight : Return inF.BOQWeight
            Case DataTypes.BOQWPerL : Return inF.BOQWPerL
            Case DataTypes.BOQArea : Return inF.BOQArea
            Case DataTypes.BOQVol : Return inF.BOQVol
            Case DataTypes.BOQWPerV : Return inF.BOQWPerV
            Case DataTypes.Weight : Return inF.Weight
            Case Else : Return 1.0
        End Select
    End Function

    ''' <summary>
    ''' Only four types have their own display unit; all others use the main length unit.
    ''' </summary>
    Private Function DisplayUnit(ByVal inType As DataTypes) As BasicUnitTypes
        Select Case inType
            Case DataTypes.XSSize : Return myDet.XSSize
            Case DataTypes.RebarDia : Return myDet.RebarDia
            Case DataTypes.RebarSpacing : Return myDet.BarSpacing
            Case DataTypes.BOQLength : Return myDet.BOQLength
            Case Else : Return myDet.Length
        End Select
    End Function

    Private Function FormatLength(ByVal inVal As Double, ByVal inUnit As BasicUnitTypes) As String
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        Select Case inUnit
            Case BasicUnitTypes.Foot, BasicUnitTypes.Inch
                With myFormats.DispImp
                    ' Decimal display skips the feet-inch split: 12.5 ft with 2 digits gives
                    ' "12.50'" when symbols are shown.
                    If .UseDecDisplay Then
                        If inUnit = BasicUnitTypes.Foot Then Return inVal.ToString("F" & .DecDisplay.DecimalDigitFt, ci) & If(.ShowSymbols, .FtSymbol, "")
                        Return inVal.ToString("F" & .DecDisplay.DecimalDigitIn, ci) & If(.ShowSymbols, .InSymbol, "")
                    End If
                    ' The value is worked on in positive inches; the sign is added back on the
                    ' last line.
                    Dim inches As Double = Math.Abs(If(inUnit = BasicUnitTypes.Foot, inVal * 12, inVal))
                    ' Non-positive settings fall back to eighths and 12 in, so a zeroed format
                    ' still produces text.
                    Dim den As Integer = If(.InFractOf > 0, .InFractOf, 8)
                    ' Rounded to whole fractions of an inch. 150 in in eighths gives n = 1200.
                    Dim n As Long = CLng(Math.Round(inches * den))
                    Dim ft As Long = 0
                    Dim maxIn As Double = If(.MaxInch > 0, .MaxInch, 12)
                    ' 1200 \ 96 gives 12 ft, leaving n = 48, which is 6 in with no fraction; the
                    ' result is 12'-6".
                    If inches >= maxIn Then ft = n \ (12 * den) : n -= ft * 12 * den
                    Dim whole As Long = n \ den, num As Long = n Mod den, d As Long = den
                    ' Reduces the fraction while both parts are even: 4/8 becomes 2/4, then 1/2.
                    ' So 10.5 in gives 10 1/2".
                    Do While num > 0 AndAlso num Mod 2 = 0 AndAlso d Mod 2 = 0
                        num \= 2 : d \= 2
                    Loop
                    Dim inTxt As String = whole.ToString & If(num > 0, " " & num & "/" & d, "") & .InSymbol
                    Dim s As String = If(ft > 0, ft.ToString & .FtSymbol & .FtSeperator & inTxt, inTxt)
                    Return If(inVal < 0, "-", "") & s
                End With
            Case BasicUnitTypes.Meter, BasicUnitTypes.Centimeter, BasicUnitTypes.Millimeter
                With myFormats.DispMetric
                    ' The decimal digits follow the unit: metres, centimetres or millimetres.
                    Dim dg As Integer = If(inUnit = BasicUnitTypes.Meter, .DecDisplay.DecimalDigitM, If(inUnit = BasicUnitTypes.Centimeter, .DecDisplay.DecimalDigitCM, .DecDisplay.DecimalDigitMM))
                    ' "N" adds group separators and "F" does not. Max guards against a negative
                    ' digit count, since "F-1" would not be a valid format.
                    Dim s As String = inVal.ToString(If(.DecDisplay.UseGroup, "N", "F") & Math.Max(dg, 0), ci)
                    If .ShowSymbols Then s &= " " & If(inUnit = BasicUnitTypes.Meter, .UnitSymbolM, If(inUnit = BasicUnitTypes.Centimeter, .UnitSymbolCM, .UnitSymbolMM))
                    Return s
                End With
            Case Else
                ' Non-length units and None fall back to at most two decimals.
                Return inVal.ToString("0.##", ci)
        End Select
    End Function

    ''' <summary>
    ''' Option Compare Text makes these matches case-insensitive, so "MM" and "FT" parse. Nothing,
    ''' blank or unknown names give None.
    ''' </summary>
    Private Shared Function ParseUnit(ByVal inName As String) As BasicUnitTypes
        Select Case If(inName, "").Trim
            Case "mm", "Millimeter" : Return BasicUnitTypes.Millimeter
            Case "cm", "Centimeter" : Return BasicUnitTypes.Centimeter
            Case "m", "Meter" : Return BasicUnitTypes.Meter
            Case "in", "Inch", "Inches" : Return BasicUnitTypes.Inch
            Case "ft", "Foot", "Feet" : Return BasicUnitTypes.Foot
            Case "lb", "Pound" : Return BasicUnitTypes.Pound
            Case "kip", "Kip" : Return BasicUnitTypes.Kip
            Case "Ton", "TonLong" : Return BasicUnitTypes.Ton
            Case "N", "Newton" : Return BasicUnitTypes.Newton
            Case "kN", "KiloNewton", "KilloNewton" : Return BasicUnitTypes.KiloNewton
            Case "kg", "kgf", "Kilogram", "Killogram" : Return BasicUnitTypes.Kilogram
            Case "MTon", "tonne", "t" : Return BasicUnitTypes.MTon
        End Select
        Return BasicUnitTypes.None
    End Function

    ''' <summary>
    ''' Inches per one unit. Inch, None and force units all give 1.
    ''' </summary>
    Private Shared Function LengthToInch(ByVal inUnit As BasicUnitTypes) As Double
        Select Case inUnit
            Case BasicUnitTypes.Millimeter : Return 1 / 25.4
            Case BasicUnitTypes.Centimeter : Return 1 / 2.54
            Case BasicUnitTypes.Meter : Return 1 / 0.0254
            Case BasicUnitTypes.Foot : Return 12.0
            Case Else : Return 1.0
        End Select
    End Function

    ''' <summary>
    ''' Feet and inches are exact anyway, so only metric units are rounded to 25 mm per inch.
    ''' </summary>
    Private Shared Function ApproxToInch(ByVal inUnit As BasicUnitTypes) As Double
        Select Case inUnit
            Case BasicUnitTypes.Millimeter : Return 1 / 25.0
            Case BasicUnitTypes.Centimeter : Return 1 / 2.5
            Case BasicUnitTypes.Meter : Return 40.0
            Case Else : Return LengthToInch(inUnit)
        End Select
    End Function

    ''' <summary>
    ''' Forces (and masses under gravity) in kips: lb, kip, long ton, N, kN, kgf, tonne-force.
    ''' </summary>
    Private Shared Function ForceToKip(ByVal inUnit As BasicUnitTypes) As Double
        ' 1 long ton is 2240 lb, or 2.24 kip. Newton and kilogram values go through pounds-force,
        ' and Kip, None and length units give 1.
        Select Case inUnit
            Case BasicUnitTypes.Pound : Return 0.001
            Case BasicUnitTypes.Ton : Return 2.24
            Case BasicUnitTypes.Newton : Return 0.001 / 4.4482216152605
            Case BasicUnitTypes.KiloNewton : Return 1 / 4.4482216152605
            Case BasicUnitTypes.Kilogram : Return 0.001 / 0.45359237
            Case BasicUnitTypes.MTon : Return 1 / 0.45359237
            Case Else : Return 1.0
        End Select
    End Function

    ''' <summary>
    ''' The multiplier from inA to inB, e.g. LF(Foot, Inch) = 12 / 1 = 12. None on either side gives
    ''' 1.
    ''' </summary>
    Private Shared Function LF(ByVal inA As BasicUnitTypes, ByVal inB As BasicUnitTypes) As Double
        If inA = BasicUnitTypes.None OrElse inB = BasicUnitTypes.None Then Return 1.0
        Return LengthToInch(inA) / LengthToInch(inB)
    End Function

    ''' <summary>
    ''' FF(Kip, Pound) = 1 / 0.001 = 1000; FF(KiloNewton, Kip) is about 0.2248.
    ''' </summary>
    Private Shared Function FF(ByVal inA As BasicUnitTypes, ByVal inB As BasicUnitTypes) As Double
        If inA = BasicUnitTypes.None OrElse inB = BasicUnitTypes.None Then Return 1.0
        Return ForceToKip(inA) / ForceToKip(inB)
    End Function

    ''' <summary>
    ''' Short symbols for labels; None gives "", which leaves that part of a UnitLabel string empty.
    ''' </summary>
    Private Shared Function Sym(ByVal inUnit As BasicUnitTypes) As String
        Select Case inUnit
            Case BasicUnitTypes.Millimeter : Return "mm"
            Case BasicUnitTypes.Centimeter : Return "cm"
            Case BasicUnitTypes.Meter : Return "m"
            Case BasicUnitTypes.Inch : Return "in"
            Case BasicUnitTypes.Foot : Return "ft"
            Case BasicUnitTypes.Pound : Return "lb"
            Case BasicUnitTypes.Kip : Return "kip"
            Case BasicUnitTypes.Ton : Return "ton"
            Case BasicUnitTypes.Newton : Return "N"
            Case BasicUnitTypes.KiloNewton : Return "kN"
            Case BasicUnitTypes.Kilogram : Return "kg"
            Case BasicUnitTypes.MTon : Return "tonne"
        End Select
        Return ""
    End Function
#End Region

End Class
