' Converts a units designation string, such as a spreadsheet cell's text, into a cUnits
' length/force/temperature set for one quantity type. It also sets a special length flag.
' GetExcelUnits first normalises the text: it removes spaces and rewrites "ton" as "tonf", except
' for a bare metric ton in mass or rotational inertia. It then tries every length, force and
' temperature enum combination, comparing the text with the name cDisplayUnit.Name builds for that
' combination. If nothing matches, it falls back to a fixed table of spellings, including three
' area-per-length forms. Text that is still unrecognised returns False and may raise a message box
' unless a suppression flag is set.
Imports ZENLELIX.ZenvoTia.cUnits
Imports ZENLELIX.ZenvoTia.xGlobal
Imports ZENLELIX.ZenvoTia.xUtilities


Partial Public Class cDisplayUnit
    Inherits cModelBase

#Region " Support "

    ''' <summary>
    ''' Returns True when UnitsName is recognised. MyUnits and MyLengthUnitSpecial are reset before
    ''' any matching, so on a False return the caller still receives a fresh cUnits and
    ''' NotApplicable rather than its earlier values. SkipUnitsMessage only affects whether the
    ''' failure message is shown.
    ''' </summary>
    Public Shared Function GetExcelUnits(ByVal UnitsName As String, _
                                         ByVal MyUnitsType As eType, _
                                         ByRef MyUnits As cUnits, _
                                         ByRef MyLengthUnitSpecial As eLengthSpecial, _
                                         Optional ByVal SkipUnitsMessage As Boolean = False) As Boolean
        'NOTES:
        '   The string "UnitsName" must match, ignoring case, one of the Excel units strings

        Dim iLength As cUnits.eLength
        Dim iForce As cUnits.eForce
        Dim iTemperature As cUnits.eTemperature
        ' UnitsText is scratch storage, first for the rewritten input and then for each generated
        ' candidate name.
        Dim UnitsText As String

        GetExcelUnits = False
        ' A new cUnits is created so that any field a matching case leaves unset keeps the
        ' constructor's value. For example, "IN2/FT" sets only Length, and "RADIANS" sets nothing
        ' at all.
        MyUnits = New cUnits
        MyLengthUnitSpecial = eLengthSpecial.NotApplicable

        ' The caller's original spelling is kept for the error message, because UnitsName is
        ' changed below.
        Dim oldUnitsName As String = UnitsName
        ' RemoveSpaces is also applied to each generated name, so both sides of the comparison are
        ' normalised the same way. This lets "lb, in" compare equal to "lb,in".
        UnitsName = RemoveSpaces(UnitsName)

        'Special case...
        'For Mass & UnitsName ="ton", the ton is the metric ton...
        'For Rotational Inertia & UnitsName ="ton-m2", the ton is the metric ton...
        Dim foundSpecial As Boolean = False
        ' The whole string must equal "ton" (ignoring case) for the metric-ton exception.
        ' Something like "ton/m3" under Mass still goes through the tonf rewrite below.
        If MyUnitsType = eType.Mass Then
            If StrComp(UnitsName, "ton", CompareMethod.Text) = 0 Then
                foundSpecial = True
            End If
        ElseIf MyUnitsType = eType.RotInert Then
            ' Only the exact text "ton-m2" is exempt for rotational inertia. Under any other type,
            ' "ton-m2" becomes "tonf-m2".
            If StrComp(UnitsName, "ton-m2", CompareMethod.Text) = 0 Then
                foundSpecial = True
            End If
        End If

        'For all other cases, replace the first occurence of "ton" as found with "tonf"
        If foundSpecial = False Then
            ' InStr is 1-based and returns 0 when "ton" is absent, so ipos > 0 means a match was
            ' found. Only the first occurrence is rewritten.
            Dim ipos As Integer = InStr(1, UnitsName, "ton", CompareMethod.Text)

            If ipos > 0 Then
                ' Mid(ipos + 3, 1) is the character right after "ton". If it is already "f",
                ' nothing changes. If "ton" ends the string, Mid returns an empty string, which is
                ' not "f", so an "f" is appended.
                If StrComp(Mid(UnitsName, ipos + 3, 1), "f", CompareMethod.Text) <> 0 Then
                    ' Worked example: "ton-m" has ipos = 1 and length 5. Left(…, 3) gives "ton",
                    ' "f" is added, and Right(…, 5 - 1 - 2 = 2) gives "-m", producing "tonf-m".
                    UnitsText = Left(UnitsName, ipos + 2) + "f" + Right(UnitsName, Len(UnitsName) - ipos - 2)
                    UnitsName = UnitsText
                End If
            End If
        End If

        'Loop each possible length format
        For Each iLength In [Enum].GetValues(GetType(cUnits.eLength))

            'Loop each possible force format
            For Each iForce In [Enum].GetValues(GetType(cUnits.eForce))

                'Loop each possible temperature format
                For Each iTemperature In [Enum].GetValues(GetType(cUnits.eTemperature))

                    'Get units name
                    UnitsText = cDisplayUnit.Name(MyUnitsType, iLength, iForce, iTemperature, eLengthSpecial.NotApplicable, 0, False)
                    ' Generated names get the same space removal as the input, so a space inside a
                    ' formatted name does not block a match.
                    UnitsText = RemoveSpaces(UnitsText)

                    ' The comparison ignores case. If several combinations produce the same text,
                    ' for example when the name does not involve temperature, the first
                    ' combination in Enum.GetValues order wins.
                    If StrComp(UnitsText, UnitsName, CompareMethod.Text) = 0 Then
                        'match found
                        MyUnits.Length = iLength
                        MyUnits.Force = iForce
                        MyUnits.Temperature = iTemperature
                        ' Returning here skips the fallback table, so MyLengthUnitSpecial stays
                        ' NotApplicable for every name-based match.
                        Return True
                    Else
                        'no match found
                    End If

                Next iTemperature
            Next iForce
        Next iLength

        ' The case labels are upper-case, so UnitsName is passed through UCASEX before lookup.
        ' Because of the earlier rewrite, the table lists TONF spellings only; a bare "ton"
        ' arrives here as "TONF" unless it was the Mass exception.
        Select Case UCASEX(UnitsName)
            ' These cases, and the RAD/SEC forms below, assign nothing. VB does not fall through
            ' between cases, so they reach the final Return True with MyUnits as constructed.
            Case UCASEX(UnitsItemName.Unitless) 'Always None
            Case UCASEX(UnitsItemName.Angle)         'Always Rad
            Case UCASEX(UnitsItemName.Text)       'A text string
            Case UCASEX(UnitsItemName.Frequency)
            Case UCASEX(UnitsItemName.Sec)
            Case "RADIANS"
            Case "RAD/SEC"
            Case "RAD/SEC2"
                'No units specified...assume that means same as current units
            Case "LB,IN", "LB-IN", "LBIN", "LB,IN,F", "IN,LB", "IN-LB", "INLB", "IN,LB,F"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.lb
                MyUnits.Temperature = eTemperature.F
            ' The single double-quote character is the inch mark and maps to lb-inch, like other
            ' lone English tokens such as PSI.
            Case "PSI", "PLI", "INCH", "IN", "LB", "PSI", "PLI", "SI", "LI", """"
                'Special case: one of the individual English units
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.lb
                MyUnits.Temperature = eTemperature.F
            ' An explicit C suffix overrides the usual F default for an inch-based system.
            Case "LB,IN,C", "IN,LB,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.C)
            ' The apostrophe is the foot mark, so it maps to lb-ft along with the other lone
            ' foot-based tokens.
            Case "LB,FT", "LB-FT", "LBFT", "LB,FT,F", "FT,LB", "FT-LB", "FTLB", "FT,LB,F", _
                 "FEET", "FT", "PSF", "PLF", "SF", "LF", "'"
                'Special case: one of the individual English units
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.F)
            Case "LB,FT,C", "FT,LB,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.C)
            ' Pound force with a metric length defaults to C, so "LB,MM" gives mm, lb, C.
            Case "LB,MM", "LB-MM", "LBMM", "LB,MM,C", "MM,LB", "MM-LB", "MMLB", "MM,LB,C"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.lb
                MyUnits.Temperature = eTemperature.C
            Case "LB,MM,F", "MM,LB,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.F)
            Case "LB,CM", "LB-CM", "LBCM", "LB,CM,C", "CM,LB", "CM-LB", "CMLB", "CM,LB,C"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.lb
                MyUnits.Temperature = eTemperature.C
            Case "LB,CM,F", "CM,LB,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.F)
            Case "LB,M", "LB-M", "LBM", "LB,M,C", "M,LB", "M-LB", "MLB", "M,LB,C"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.lb
                MyUnits.Temperature = eTemperature.C
            Case "LB,M,F", "M,LB,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.lb)
                MyUnits.Temperature = (eTemperature.F)
            ' Lone kip tokens, including a bare "K", resolve to kip-inch.
            Case "KIP,IN", "KIP-IN", "KIPIN", "KIP,IN,F", "IN,KIP", "IN-KIP", "INKIP", "IN,KIP,F", _
                 "KSI", "K", "KIP", "KLI", "KIPS"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.kip
                MyUnits.Temperature = eTemperature.F
            Case "KIP,IN,C", "IN,KIP,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.C)
            ' Lone "KSF" and "KLF" resolve to kip-foot.
            Case "KIP,FT", "KIP-FT", "KIPFT", "KIP,FT,F", "FT,KIP", "FT-KIP", "FTKIP", "FT,KIP,F", _
                 "KSF", "KLF"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.F)
            Case "KIP,FT,C", "FT,KIP,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.C)
            Case "KIP,MM", "KIP-MM", "KIPMM", "KIP,MM,C", "MM,KIP", "MM-KIP", "MMKIP", "MM,KIP,C"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.kip
                MyUnits.Temperature = eTemperature.C
            Case "KIP,MM,F", "MM,KIP,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.F)
            Case "KIP,CM", "KIP-CM", "KIPCM", "KIP,CM,C", "CM,KIP", "CM-KIP", "CMKIP", "CM,KIP,C"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.kip
                MyUnits.Temperature = eTemperature.C
            Case "KIP,CM,F", "CM,KIP,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.F)
            Case "KIP,M", "KIP-M", "KIPM", "KIP,M,C", "M,KIP", "M-KIP", "MKIP", "M,KIP,C"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.kip
                MyUnits.Temperature = eTemperature.C
            Case "KIP,M,F", "M,KIP,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.kip)
                MyUnits.Temperature = (eTemperature.F)
            ' A lone "MPA" selects the N-mm system.
            Case "N,MM", "N-MM", "NMM", "N,MM,C", "MM,N", "MM-N", "MMN", "MM,N,C", "MPA"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.N
                MyUnits.Temperature = eTemperature.C
            Case "N,MM,F", "MM,N,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.N)
                MyUnits.Temperature = (eTemperature.F)
            Case "N,CM", "N-CM", "NCM", "N,CM,C", "CM,N", "CM-N", "CMN", "CM,N,C"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.N
                MyUnits.Temperature = eTemperature.C
            Case "N,CM,F", "CM,N,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.N)
                MyUnits.Temperature = (eTemperature.F)
            ' Lone SI tokens, including mass and density spellings such as KG and KG/M3 and
            ' pressure PA, resolve to N-m with C.
            Case "N,M", "N-M", "NM", "N,M,C", "M,N", "M-N", "MN", "M,N,C", "N", "JOULE", "J", "KG", "KG/M", "KG/M2", "KG/M3", "PA"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.N
                MyUnits.Temperature = eTemperature.C
            Case "N,M,F", "M,N,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.N)
                MyUnits.Temperature = (eTemperature.F)
            Case "N,IN", "N-IN", "NIN", "N,IN,F", "IN,N", "IN-N", "INN", "IN,N,F"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.N
                MyUnits.Temperature = eTemperature.F
            Case "N,IN,C", "IN,N,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.N)
                MyUnits.Temperature = (eTemperature.C)
            Case "N,FT", "N-FT", "NFT", "N,FT,F", "FT,N", "FT-N", "FTN", "FT,N,F"
                MyUnits.Length = eLength.ft
                MyUnits.Force = eForce.N
                MyUnits.Temperature = eTemperature.F
            Case "N,FT,C", "FT,N,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.N)
                MyUnits.Temperature = (eTemperature.C)
            ' A bare "MM" or "MILLIMETER" chooses kN as the force. A bare "IN" chooses lb instead.
            Case "KN,MM", "KN-MM", "KNMM", "KN,MM,C", "MM,KN", "MM-KN", "MMKN", "MM,KN,C", "MILLIMETER", "MM"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.kN
                MyUnits.Temperature = eTemperature.C
            Case "KN,MM,F", "MM,KN,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.kN)
                MyUnits.Temperature = (eTemperature.F)
            ' A bare "CM" or "CENTIMETER" likewise resolves to kN-cm.
            Case "KN,CM", "KN-CM", "KNCM", "KN,CM,C", "CM,KN", "CM-KN", "CMKN", "CM,KN,C", "CENTIMETER", "CM"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.kN
                MyUnits.Temperature = eTemperature.C
            Case "KN,CM,F", "CM,KN,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.kN)
                MyUnits.Temperature = (eTemperature.F)
            ' A bare "M" or "METER", and also KJ and KPA, resolve to kN-m.
            Case "KN,M", "KN-M", "KNM", "KN,M,C", "M,KN", "M-KN", "MKN", "M,KN,C", _
                "METER", "M", "KN", "KILOJOULE", "KJ", "KPA"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.kN
                MyUnits.Temperature = eTemperature.C
            Case "KN,M,F", "M,KN,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.kN)
                MyUnits.Temperature = (eTemperature.F)
            Case "KN,IN", "KN-IN", "KNIN", "KN,IN,F", "IN,KN", "IN-KN", "INKN", "IN,KN,F"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.kN
                MyUnits.Temperature = eTemperature.F
            Case "KN,IN,C", "IN,KN,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.kN)
                MyUnits.Temperature = (eTemperature.C)
            Case "KN,FT", "KN-FT", "KNFT", "KN,FT,F", "FT,KN", "FT-KN", "FTKN", "FT,KN,F"
                MyUnits.Length = eLength.ft
                MyUnits.Force = eForce.kN
                MyUnits.Temperature = eTemperature.F
            Case "KN,FT,C", "FT,KN,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.kN)
                MyUnits.Temperature = (eTemperature.C)
            Case "KGF,MM", "KGF-MM", "KGFMM", "KGF,MM,C", "MM,KGF", "MM-KGF", "MMKGF", "MM,KGF,C"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.kgf
                MyUnits.Temperature = eTemperature.C
            Case "KGF,MM,F", "MM,KGF,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.kgf)
                MyUnits.Temperature = (eTemperature.F)
            Case "KGF,CM", "KGF-CM", "KGFCM", "KGF,CM,C", "CM,KGF", "CM-KGF", "CMKGF", "CM,KGF,C"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.kgf
                MyUnits.Temperature = eTemperature.C
            Case "KGF,CM,F", "CM,KGF,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.kgf)
                MyUnits.Temperature = (eTemperature.F)
            ' A lone "KGF" resolves to the metre-based kgf system.
            Case "KGF,M", "KGF-M", "KGFM", "KGF,M,C", "M,KGF", "M-KGF", "MKGF", "M,KGF,C", "KGF"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.kgf
                MyUnits.Temperature = eTemperature.C
            Case "KGF,M,F", "M,KGF,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.kgf)
                MyUnits.Temperature = (eTemperature.F)
            Case "KGF,IN", "KGF-IN", "KGFIN", "KGF,IN,F", "IN,KGF", "IN-KGF", "INKGF", "IN,KGF,F"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.kgf
                MyUnits.Temperature = eTemperature.F
            Case "KGF,IN,C", "IN,KGF,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.kgf)
                MyUnits.Temperature = (eTemperature.C)
            Case "KGF,FT", "KGF-FT", "KGFFT", "KGF,FT,F", "FT,KGF", "FT-KGF", "FTKGF", "FT,KGF,F"
                MyUnits.Length = eLength.ft
                MyUnits.Force = eForce.kgf
                MyUnits.Temperature = eTemperature.F
            Case "KGF,FT,C", "FT,KGF,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.kgf)
                MyUnits.Temperature = (eTemperature.C)
            Case "TONF,MM", "TONF-MM", "TONFMM", "TONF,MM,C", "MM,TONF", "MM-TONF", "MMTONF", "MM,TONF,C"
                MyUnits.Length = eLength.mm
                MyUnits.Force = eForce.tonf
                MyUnits.Temperature = eTemperature.C
            Case "TONF,MM,F", "MM,TONF,F"
                MyUnits.Length = (eLength.mm)
                MyUnits.Force = (eForce.tonf)
                MyUnits.Temperature = (eTemperature.F)
            Case "TONF,CM", "TONF-CM", "TONFCM", "TONF,CM,C", "CM,TONF", "CM-TONF", "CMTONF", "CM,TONF,C"
                MyUnits.Length = eLength.cm
                MyUnits.Force = eForce.tonf
                MyUnits.Temperature = eTemperature.C
            Case "TONF,CM,F", "CM,TONF,F"
                MyUnits.Length = (eLength.cm)
                MyUnits.Force = (eForce.tonf)
                MyUnits.Temperature = (eTemperature.F)
            ' A lone "TONF", including a rewritten "ton", resolves to tonf-m with C.
            Case "TONF,M", "TONF-M", "TONFM", "TONF,M,C", "M,TONF", "M-TONF", "MTONF", "M,TONF,C", "TONF"
                MyUnits.Length = eLength.m
                MyUnits.Force = eForce.tonf
                MyUnits.Temperature = eTemperature.C
            Case "TONF,M,F", "M,TONF,F"
                MyUnits.Length = (eLength.m)
                MyUnits.Force = (eForce.tonf)
                MyUnits.Temperature = (eTemperature.F)
            Case "TONF,IN", "TONF-IN", "TONFIN", "TONF,IN,F", "IN,TONF", "IN-TONF", "INTONF", "IN,TONF,F"
                MyUnits.Length = eLength.inch
                MyUnits.Force = eForce.tonf
                MyUnits.Temperature = eTemperature.F
            Case "TONF,IN,C", "IN,TONF,C"
                MyUnits.Length = (eLength.inch)
                MyUnits.Force = (eForce.tonf)
                MyUnits.Temperature = (eTemperature.C)
            Case "TONF,FT", "TONF-FT", "TONFFT", "TONF,FT,F", "FT,TONF", "FT-TONF", "FTTONF", "FT,TONF,F"
                MyUnits.Length = eLength.ft
                MyUnits.Force = eForce.tonf
                MyUnits.Temperature = eTemperature.F
            Case "TONF,FT,C", "FT,TONF,C"
                MyUnits.Length = (eLength.ft)
                MyUnits.Force = (eForce.tonf)
                MyUnits.Temperature = (eTemperature.C)

            ' The area-per-length forms set only Length plus the special flag. Force and
            ' Temperature keep the values from the new cUnits.
            Case "IN2/FT"
                MyUnits.Length = eLength.inch
                MyLengthUnitSpecial = eLengthSpecial.in2Overft

            Case "MM2/M"
                MyUnits.Length = eLength.mm
                MyLengthUnitSpecial = eLengthSpecial.mm2Overm

            Case "CM2/M"
                MyUnits.Length = eLength.cm
                MyLengthUnitSpecial = eLengthSpecial.cm2Overm

            ' This is the only failure path once both the generated-name search and the table
            ' miss.
            Case Else
                ' The message shows only when no suppression source is set: neither the argument
                ' nor either of the two application settings.
                Dim DoMsg As Boolean = True
                If SkipUnitsMessage = True Then DoMsg = False
                If xApplication.DisplayUnitSettings.DBInteractive = True Then DoMsg = False
                If xApplication.Calculator.Settings.SkipUnitsMessage = True Then DoMsg = False
                If DoMsg = True Then
                    Dim str As String
                    ' The message quotes oldUnitsName, so the user sees their own spelling rather
                    ' than the version with spaces removed and tonf rewritten.
                    str = "The" + Space(1) + oldUnitsName + Space(1) + "units designation is not recognized!"
                    cPgmMsgBox.Display(str, MsgBoxStyle.Exclamation, "", False)
                End If
                ' On failure, MyUnits is still the fresh object created at the start, not the
                ' caller's original value.
                Return False
        End Select

        ' Every table case that did not return False ends here, including those that assigned
        ' nothing.
        Return True

    End Function

#End Region

End Class
