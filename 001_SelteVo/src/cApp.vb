Option Compare Text
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Reflection

Namespace Globals

    ''' <summary>
    ''' Application-wide state and helpers. Everything is shared; the project imports this class, so
    ''' its members are reached as cApp.X, Globals.cApp.X or plain X.
    ''' </summary>
    Public Class cApp

        Public Shared ForRelease As Boolean
        Public Shared ForTesting As Boolean
        Public Shared CurrentApp As cAppDet

        ''' <summary>
        ''' IsEqual takes its default tolerance from DoubleDigits in this structure.
        ''' </summary>
        Public Shared Tol As sTolerances
        Public Shared CurrentTextSizeInInch As Double = 0.15
        Public Shared CurrentArrowSizeInInch As Double = 0.1
        Public Shared CurrentLineThicknessInInch As Double = 0.01
        Public Shared CurrDrawScale As Double = 1.0
        ''' <summary>
        ''' Device units per drawing unit and font points per device unit, set by the viewer and
        ''' the printer before each draw; the basic sizes below follow them.
        ''' </summary>
        Public Shared CurrDeviceScale As Double = 1.0
        ''' <summary>
        ''' GetTextEmSize multiplies by this factor to turn device units into font points.
        ''' </summary>
        Public Shared CurrFontPointsPerDevice As Double = 0.75
        Public Shared CurrDimLineProps As New sDimLineProps("")
        Public Shared SizingHandleRegen As Boolean
        Public Shared SizingHandleSize As Double

        Public Shared LocalLanguage As LocalLanguages
        Public Shared UserInterfaceLevel As UserInterfaceLevels
        Public Shared UserInterfaceStyle As UserInterfaceStyle
        Public Shared UserAction As UserResponseTypes
        Public Shared AppIcon As Icon

        ''' <summary>
        ''' The program's folder. Every caller joins file names straight onto it, so it always ends
        ''' with a separator (one is added when the host's base folder lacks it).
        ''' </summary>
        Public Shared Property AppPath As String
            Get
                Return myAppPath
            End Get
            Set(ByVal value As String)
                ' A value that already ends with "/" or "\" is kept as it is; otherwise the
                ' platform separator is appended, so "C:\App" becomes "C:\App\". An empty string
                ' or Nothing is stored unchanged, because Nothing compares equal to "" here.
                If value <> "" AndAlso Not value.EndsWith("/") AndAlso Not value.EndsWith("\") Then value &= IO.Path.DirectorySeparatorChar
                myAppPath = value
            End Set
        End Property
        Private Shared myAppPath As String
        Public Shared TempPath As String
        Public Shared ResurcePath As String
        Public Shared ImagesPath As String
        Public Shared HelpFilePath As String

        Public Shared OutputDevice As OutputDevices
        Public Shared PrintDocDrg As PrintDocument
        Public Shared PrintDocRpt As PrintDocument
        Public Shared PrintDocView As PrintDocument

        Public Shared ErrorMessages As sErrMsgGroups
        Public Shared WorkUnits As cWorkUnitsZENLELIX
        Public Shared CurrentUnitsType As WorkUnitTypes
        Public Shared RebarSet As New cRebarSetZENLELIX
        Public Shared DesignCodeRC As cDsnCodeConcRC
        Public Shared ActivityLog As New cActivityLog
        Public Shared UndoList As New cOperations

        Public Shared ViewOptions As sViewOptions
        Public Shared ViewOptionsDefault As sViewOptions

        ''' <summary>
        ''' Holds a single double-quote character, for building quoted text.
        ''' </summary>
        Public Shared Quotes As String = """"
        ''' <summary>
        ''' Degrees per radian; DegToRadDouble divides by it and RadToDegDouble multiplies by it.
        ''' </summary>
        Public Shared ReadOnly PI180 As Double = 180.0 / Math.PI

        ''' <summary>
        ''' Every handled exception, as "where: message", oldest first.
        ''' </summary>
        Public Shared ReadOnly ErrorLog As New List(Of String)

#Region "Numbers and text"
        ''' <summary>
        ''' Written with a "." decimal point whatever the culture; CorrectForRegionalDecimal turns it
        ''' back on reading.
        ''' </summary>
        Public Shared Function DblToStr(ByVal inVal As Double) As String
            ' The "R" round-trip format with the invariant culture writes enough digits for the
            ' same Double to parse back, always with a "." point.
            Return inVal.ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Puts the current culture's decimal separator in place of either "." or "," in a number;
        ''' other text (e.g. "A,B,C") comes back unchanged.
        ''' </summary>
        Public Shared Function CorrectForRegionalDecimal(ByVal inVal As String) As String
            If inVal Is Nothing Then Return inVal
            Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            ' Whichever of "." and "," is not the current separator is swapped for it. In a ","
            ' culture, "1.5" becomes "1,5".
            Dim mOut As String = If(sep = ",", inVal.Replace(".", ","), inVal.Replace(",", "."))
            Dim d As Double
            ' Only a swap that yields a parseable number is kept. "A,B,C" in a "." culture becomes
            ' "A.B.C", fails to parse, and the original text is returned. NumberStyles.Float
            ' allows no group separators, so "1,234.5" also comes back unchanged.
            If Double.TryParse(mOut, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return mOut
            Return inVal
        End Function

        Public Shared Function StringToNumber(ByVal inVal As String) As Double
            Dim d As Double
            If inVal Is Nothing Then Return 0
            ' The result of TryParse is ignored: on failure d is set to 0, so blank or non-numeric
            ' text reads as 0.
            Double.TryParse(CorrectForRegionalDecimal(inVal.Trim), NumberStyles.Float, CultureInfo.CurrentCulture, d)
            Return d
        End Function

        ''' <summary>
        ''' Default tolerance: 10^-Tol.DoubleDigits (1E-05 while DoubleDigits is unset).
        ''' </summary>
        Public Shared Function IsEqual(ByVal inA As Double, ByVal inB As Double, Optional ByVal inTol As Double = -1) As Boolean
            ' Any negative inTol selects the default, while 0 demands exact equality. With
            ' Tol.DoubleDigits = 4 the tolerance is 1E-4, so 1.00005 and 1.0001 match.
            If inTol < 0 Then inTol = If(Tol.DoubleDigits > 0, 10.0 ^ -Tol.DoubleDigits, 0.00001)
            Return Math.Abs(inA - inB) <= inTol
        End Function

        Public Shared Function IsEven(ByVal inVal As Integer) As Boolean
            Return inVal Mod 2 = 0
        End Function

        Public Shared Function DegToRadDouble(ByVal inDeg As Double) As Double
            Return inDeg / PI180
        End Function

        Public Shared Function RadToDegDouble(ByVal inRad As Double) As Double
            Return inRad * PI180
        End Function

        ''' <summary>
        ''' Prefix and number padded to the digits of the total, e.g. ("CS-", 3, 12) gives "CS-03".
        ''' </summary>
        Public Shared Function FormatSeqNumber(ByVal inPrefix As String, ByVal inNo As Integer, ByVal inTotal As Integer) As String
            ' The width comes from the larger of the total and the number. ("CS-", 3, 12) uses 12,
            ' which has two digits, so the result is "CS-03". A number above the total widens to
            ' its own length.
            Dim digits As Integer = Math.Max(1, Math.Max(inTotal, inNo).ToString.Length)
            Return inPrefix & inNo.ToString.PadLeft(digits, "0"c)
        End Function

        ''' <summary>
        ''' 1 gives "A", 26 "Z", 27 "AA"; 0 or less gives "0".
        ''' </summary>
        Public Shared Function IntegerToAlpabet(ByVal inVal As Integer) As String
            If inVal <= 0 Then Return "0"
            Dim s As String = ""
            Do While inVal > 0
                ' The decrement makes this bijective base 26, which has no zero digit. For 28:
                ' inVal becomes 27, 27 Mod 26 = 1 gives "B", and 27 \ 26 = 1. Then inVal becomes
                ' 0, which gives "A", so the result is "AB".
                inVal -= 1
                s = Chr(65 + inVal Mod 26) & s
                inVal \= 26
            Loop
            Return s
        End Function
#End Region

#Region "Colours"
        ''' <summary>
        ''' Reads what ColorARGBToStr writes (an ARGB integer), "#RRGGBB"/"#AARRGGBB", "R;G;B" or a
        ''' colour name.
        ''' </summary>
        Public Shared Function StringRGBToColor(ByVal inVal As String) As Color
            Dim s As String = If(inVal, "").Trim
            Dim n As Integer
            If s = "" Then Return Color.Black
            ' A plain integer is read as a packed ARGB value, the form ColorARGBToStr writes.
            If Integer.TryParse(s, n) Then Return Color.FromArgb(n)
            If s.StartsWith("#") Then
                n = Convert.ToInt32(s.Substring(1), 16)
                ' "#RRGGBB" (7 characters or fewer) gets a full alpha. "#FF0000" parses to
                ' &HFF0000, and the Or makes it opaque red. An 8-digit form keeps its own alpha
                ' byte.
                If s.Length <= 7 Then n = n Or &HFF000000
                Return Color.FromArgb(n)
            End If
            ' Splitting on ";" or space, with empty entries removed, accepts "255;0;0" as well as
            ' "255 0 0". Four parts are read as A, R, G, B.
            Dim p() As String = s.Split(New Char() {";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            If p.Length = 3 Then Return Color.FromArgb(CInt(p(0)), CInt(p(1)), CInt(p(2)))
            If p.Length = 4 Then Return Color.FromArgb(CInt(p(0)), CInt(p(1)), CInt(p(2)), CInt(p(3)))
            ' Any other text is taken as a known colour name.
            Return Color.FromName(s)
        End Function

        Public Shared Function ColorARGBToStr(ByVal inColor As Color) As String
            Return inColor.ToArgb.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function ColorRGBToStr(ByVal inColor As Color) As String
            ' Forcing the alpha byte to 255 saves the colour as opaque whatever its transparency.
            Return (inColor.ToArgb Or &HFF000000).ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function InvertColor(ByVal inColor As Color) As Color
            ' Only R, G and B are inverted; alpha is kept.
            Return Color.FromArgb(inColor.A, 255 - inColor.R, 255 - inColor.G, 255 - inColor.B)
        End Function
#End Region

#Region "View options and basic sizes"
        Public Shared Function GetBasicArrowSize() As Double
            Return CurrentArrowSizeInInch * CurrDeviceScale
        End Function

        Public Shared Function GetBasicLineThickness() As Double
            Return CurrentLineThicknessInInch * CurrDeviceScale
        End Function

        ''' <summary>
        ''' Font em size (points) for a text size, on the same rule as the text entities: size 10 is
        ''' the basic text size.
        ''' </summary>
        Public Shared Function GetTextEmSize(ByVal inSize As Double) As Double
            ' Size 10 maps to CurrentTextSizeInInch. With the defaults (0.15 inch, device scale 1,
            ' 0.75 points per unit), size 20 gives 0.15 × 2 × 1 × 0.75 = 0.225 points. The viewer
            ' and printer set CurrDeviceScale first, so the same size draws at different em sizes
            ' per device.
            Return CurrentTextSizeInInch * inSize / 10 * CurrDeviceScale * CurrFontPointsPerDevice
        End Function

        ''' <summary>
        ''' An unknown tag, or no options loaded yet, reads visible.
        ''' </summary>
        Public Shared Function GetViewOptionVisible(ByVal inDispTag As String) As Boolean
            Dim i As Integer = FindViewOption(inDispTag)
            If i < 0 Then Return True
            ' The non-short-circuit Or evaluates both flags; the item counts as visible if either
            ' is set.
            Return ViewOptions.Items(i).Visible Or ViewOptions.Items(i).DrawProps.Visible
        End Function

        Public Shared Function GetDrawPropertiesFromViewOpts(ByVal inDispTag As String, ByVal inDevice As OutputDevices) As sDrawProperties
            Dim i As Integer = FindViewOption(inDispTag)
            ' An unknown tag falls back to black at width 1.0, so callers always get usable
            ' properties.
            If i < 0 Then Return New sDrawProperties(Color.Black, 1.0)
            ' Only the printer uses PrintProps; every other device, the screen included, gets
            ' DrawProps.
            If inDevice = OutputDevices.Printer Then Return ViewOptions.Items(i).PrintProps
            Return ViewOptions.Items(i).DrawProps
        End Function

        Public Shared Function GetTextPropertiesFromViewOpts(ByVal inDispTag As String, ByVal inDevice As OutputDevices) As sTextProperties
            Dim i As Integer = FindViewOption(inDispTag)
            ' Fallback text style for tags not in the view options: black Arial 8.
            If i < 0 Then Return New sTextProperties(Color.Black, "Arial", 8)
            If inDevice = OutputDevices.Printer Then Return ViewOptions.Items(i).TextPrint
            Return ViewOptions.Items(i).TextDraw
        End Function

        Public Shared Function GetArrow1PropsFromViewOpts(ByVal inDispTag As String) As sArrowHead
            Dim i As Integer = FindViewOption(inDispTag)
            If i < 0 Then Return New sArrowHead(ArrowHeadTypes.Simple)
            Return ViewOptions.Items(i).Arrow1
        End Function

        Public Shared Function GetArrow2PropsFromViewOpts(ByVal inDispTag As String) As sArrowHead
            Dim i As Integer = FindViewOption(inDispTag)
            If i < 0 Then Return New sArrowHead(ArrowHeadTypes.Simple)
            Return ViewOptions.Items(i).Arrow2
        End Function

        Private Shared Function FindViewOption(ByVal inDispTag As String) As Integer
            ' ViewOptions is a structure, so Items stays Nothing until options are loaded. Every
            ' caller treats -1 as "not found" and falls back to its defaults.
            If ViewOptions.Items Is Nothing Then Return -1
            ' The search runs from index 1 up to the upper bound; the first match by DispTag wins,
            ' compared in any case under Option Compare Text.
            For i As Integer = 1 To ViewOptions.Items.GetUpperBound(0)
                If ViewOptions.Items(i).DispTag = inDispTag Then Return i
            Next
            Return -1
        End Function
#End Region

#Region "Errors"
        ''' <summary>
        ''' When the messages file (ErrorMessages) has a message for inWhere ("Group.Message"), its
        ''' caption, action and level are used instead of the caller's. Logs the error (ErrorLog
        ''' and, when TempPath is set, SelteVo.log there) and shows the message for the Show*
        ''' actions when running as the released program (ForRelease). The caller decides what a
        ''' fatal level ends.
        ''' </summary>
        Public Shared Sub HandleException(ByVal inEx As Exception, ByVal inWhere As String, ByVal inMsg As String,
                                          ByVal inAction As ExceptionActions, Optional ByVal inLevel As ExceptionLevels = ExceptionLevels.Serious)
            If inWhere <> "" Then
                Dim m As sErrorMessage = ErrorMessages.GetMessage(inWhere)
                ' An empty IDName means the messages file has no entry for inWhere, so the
                ' caller's text, action and level stand.
                If m.IDName <> "" Then
                    If m.Caption <> "" Then inMsg = m.Caption
                    inAction = m.Action
                    inLevel = m.Level
                End If
            End If
            ' This check comes after the lookup, so the messages file can silence a message by
            ' giving it Ignore or None.
            If inAction = ExceptionActions.Ignore OrElse inAction = ExceptionActions.None Then Return
            Dim txt As String = inLevel.ToString & " - " & inWhere & ": " & inMsg
            If inEx IsNot Nothing Then txt &= " (" & inEx.Message & ")"
            ' Every action other than Ignore and None reaches the in-memory log, including
            ' ShowMessage.
            ErrorLog.Add(txt)
            If inAction = ExceptionActions.AddToLog OrElse inAction = ExceptionActions.ShowMessageAndLog Then
                Try
                    ' Any failure writing the log file is swallowed, so reporting one error cannot
                    ' raise another. Each line starts with a sortable "s" timestamp.
                    If TempPath <> "" Then IO.File.AppendAllText(IO.Path.Combine(TempPath, "SelteVo.log"), Now.ToString("s") & " " & txt & Environment.NewLine)
                Catch ex As Exception
                End Try
            End If
            ' Outside ForRelease nothing is shown; the error is only logged.
            If ForRelease AndAlso (inAction = ExceptionActions.ShowMessage OrElse inAction = ExceptionActions.ShowMessageAndLog) Then
                Dim icon As MessageBoxIcon = MessageBoxIcon.Error
                ' Information and Warning get their own icons; every other level shows the error
                ' icon.
                If inLevel = ExceptionLevels.Information Then icon = MessageBoxIcon.Information
                If inLevel = ExceptionLevels.Warning Then icon = MessageBoxIcon.Warning
                MessageBox.Show(inMsg, "ZENLELIXDetailer", MessageBoxButtons.OK, icon)
            End If
        End Sub
#End Region

#Region "Objects"
        ''' <summary>
        ''' Field-by-field comparison of two objects of the same type, through nested structures,
        ''' classes and arrays. Doubles compare within IsEqual unless inExact is set.
        ''' </summary>
        Public Shared Function CompareObjectsMatch(ByVal inObj1 As Object, ByVal inObj2 As Object, Optional ByVal inExact As Boolean = False) As Boolean
            ' The identity-based set records the reference objects already visited, so cyclic
            ' graphs end. An object that overrides Equals is still tracked as its own instance.
            Return ObjectsMatch(inObj1, inObj2, inExact, New HashSet(Of Object)(ReferenceEqualityComparer.Instance))
        End Function

        Private Shared Function ObjectsMatch(ByVal a As Object, ByVal b As Object, ByVal inExact As Boolean, ByVal inSeen As HashSet(Of Object)) As Boolean
            ' Two Nothings match; Nothing against an object does not.
            If a Is Nothing OrElse b Is Nothing Then Return a Is Nothing AndAlso b Is Nothing
            Dim t As Type = a.GetType
            ' Values must have the same runtime type, so a derived object never matches its base
            ' type.
            If t IsNot b.GetType Then Return False
            If TypeOf a Is Double Then Return If(inExact, CDbl(a) = CDbl(b), IsEqual(CDbl(a), CDbl(b)))
            If TypeOf a Is Single Then Return If(inExact, CSng(a) = CSng(b), IsEqual(CSng(a), CSng(b)))
            ' Leaf values compare with Equals. Doubles and Singles are handled above, because
            ' IsEqual must apply unless inExact is set.
            If t.IsPrimitive OrElse t.IsEnum OrElse TypeOf a Is String OrElse TypeOf a Is Decimal OrElse TypeOf a Is Date Then Return a.Equals(b)
            If Not t.IsValueType Then
                ' A reference met again counts as matching, which breaks cycles. Its fields were
                ' already compared, or are being compared, higher up the recursion. Value types
                ' are not tracked, because each boxing makes a new object.
                If a Is b OrElse inSeen.Contains(a) Then Return True
                inSeen.Add(a)
            End If
            If t.IsArray Then
                Dim aa As Array = DirectCast(a, Array), ab As Array = DirectCast(b, Array)
                ' Arrays must have the same length, then match element by element in order.
                If aa.Length <> ab.Length Then Return False
                For i As Integer = 0 To aa.Length - 1
                    If Not ObjectsMatch(aa.GetValue(i), ab.GetValue(i), inExact, inSeen) Then Return False
                Next
                Return True
            End If
            ' Fields of every base class take part, private ones included; delegate fields, which
            ' hold event handlers, are left out.
            For Each f As FieldInfo In AllFields(t)
                If Not ObjectsMatch(f.GetValue(a), f.GetValue(b), inExact, inSeen) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Deep copy of inSource into outObj (arrays, nested structures and classes; a shared
        ''' reference stays shared in the copy).
        ''' </summary>
        Public Shared Sub CloneObject(ByVal inSource As Object, ByRef outObj As Object)
            outObj = DeepCopy(inSource, New Dictionary(Of Object, Object)(ReferenceEqualityComparer.Instance))
        End Sub

        Private Shared Function DeepCopy(ByVal inObj As Object, ByVal inDone As Dictionary(Of Object, Object)) As Object
            If inObj Is Nothing Then Return Nothing
            Dim t As Type = inObj.GetType
            ' Immutable leaf values are returned as they are, since sharing them cannot leak
            ' changes.
            If t.IsPrimitive OrElse t.IsEnum OrElse TypeOf inObj Is String OrElse TypeOf inObj Is Decimal OrElse TypeOf inObj Is Date Then Return inObj
            ' Delegates, MarshalByRefObject instances (forms, controls and other components) and
            ' Type objects stay shared with the source instead of being copied.
            If TypeOf inObj Is [Delegate] OrElse TypeOf inObj Is MarshalByRefObject OrElse TypeOf inObj Is Type Then Return inObj
            ' A source already copied returns its existing copy. This keeps a shared reference
            ' shared in the copy and stops recursion on cycles.
            If inDone.ContainsKey(inObj) Then Return inDone(inObj)
            If t.IsArray Then
                Dim src As Array = DirectCast(inObj, Array)
                Dim dst As Array = DirectCast(src.Clone, Array)
                ' The copy is registered before its elements are copied, so a cycle back to this
                ' array finds it.
                inDone(inObj) = dst
                ' Only one-dimensional arrays get deep-copied elements; others keep the elements
                ' of the shallow Clone. Indexes are offset by the lower bound for arrays not based
                ' at 0.
                If src.Rank = 1 Then
                    For i As Integer = 0 To src.Length - 1
                        dst.SetValue(DeepCopy(src.GetValue(i), inDone), i + src.GetLowerBound(0))
                    Next
                End If
                Return dst
            End If
            ' MemberwiseClone is protected, so it is reached through reflection. It copies every
            ' field, including ReadOnly ones, before the loop replaces the rest.
            Dim copy As Object = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(inObj, Nothing)
            ' As with arrays, the copy is registered before any field is copied, so
            ' back-references into this object resolve to the copy.
            inDone(inObj) = copy
            For Each f As FieldInfo In AllFields(t)
                ' ReadOnly (init-only) fields are skipped, so they keep the values MemberwiseClone
                ' gave them and refer to the same objects as the source.
                If Not f.IsInitOnly Then f.SetValue(copy, DeepCopy(f.GetValue(inObj), inDone))
            Next
            Return copy
        End Function

        Private Shared Function AllFields(ByVal t As Type) As List(Of FieldInfo)
            Dim fl As New List(Of FieldInfo)
            Do While t IsNot Nothing AndAlso t IsNot GetType(Object) AndAlso t IsNot GetType(ValueType)
                ' DeclaredOnly on each level of the chain picks up each base class's private
                ' fields once. Walking stops at Object or ValueType, which have no fields to
                ' visit.
                fl.AddRange(t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                t = t.BaseType
            Loop
            ' Removing delegate-typed fields, such as event backing fields, keeps handlers out of
            ' comparisons. In copies they stay as MemberwiseClone left them.
            fl.RemoveAll(Function(f) GetType([Delegate]).IsAssignableFrom(f.FieldType))
            Return fl
        End Function

        Private Class ReferenceEqualityComparer
            Implements IEqualityComparer(Of Object)
            Public Shared ReadOnly Instance As New ReferenceEqualityComparer
            Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
                Return x Is y
            End Function
            Public Overloads Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
                ' This gives the identity hash, which ignores any GetHashCode override, to match
                ' the reference test in Equals.
                Return Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
            End Function
        End Class
#End Region

    End Class

End Namespace
