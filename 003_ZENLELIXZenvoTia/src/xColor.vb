''' <summary>
''' Class to handle colors
''' </summary>
Public Class xColor
    ''' <summary>
    ''' RGB Helper
    ''' </summary>
    ''' <remarks></remarks>
    Structure ColorRGB

        ''' <summary>
        ''' Holds the three channels without alpha. Converting to Color yields alpha 255, and
        ''' converting from Color drops its alpha.
        ''' </summary>
        Public R As Byte
        Public G As Byte
        Public B As Byte

        Public Sub New(ByVal value As Color)
            R = value.R
            G = value.G
            B = value.B
        End Sub

        Public Shared Widening Operator CType(ByVal rgb As ColorRGB) As Color
            Return Color.FromArgb(rgb.R, rgb.G, rgb.B)
        End Operator

        Public Shared Narrowing Operator CType(ByVal c As Color) As ColorRGB
            Return New ColorRGB(c)
        End Operator

    End Structure

    ''' <summary>
    ''' All inputs are fractions from 0 to 1, with h a share of a full hue circle. v is the largest
    ''' channel and m the smallest. The sextant picks which channel is largest or smallest, and
    ''' fract moves the middle one between them. For h 0, s 1 and l 0.5: v = 1, m = 0, sextant 0 and
    ''' fract 0 give (255, 0, 0). At h = 1.0 the sextant is 6, which no case matches, so the gray
    ''' default stays.
    ''' </summary>
    Public Shared Function HSL2RGB(ByVal h As Double, ByVal sl As Double, ByVal l As Double) As ColorRGB

        Dim v As Double
        Dim r As Double
        Dim g As Double
        Dim b As Double

        r = l   '// default to gray
        g = l
        b = l
        v = If((l <= 0.5), (l * (1.0 + sl)), (l + sl - l * sl))
        ' v is 0 only when l is 0, and then the black default is kept.
        If v > 0 Then
            Dim m As Double
            Dim sextant As Integer
            Dim fract As Double
            Dim vsf As Double
            Dim mid1 As Double
            Dim mid2 As Double

            Dim sv As Double

            m = l + l - v
            sv = (v - m) / v
            h *= 6.0
            sextant = Math.Truncate(h)
            fract = h - sextant
            vsf = v * sv * fract
            mid1 = m + vsf
            mid2 = v - vsf

            Select Case sextant
                Case 0
                    r = v
                    g = mid1
                    b = m
                Case 1
                    r = mid2
                    g = v
                    b = m
                Case 2
                    r = m
                    g = v
                    b = mid1
                Case 3
                    r = m
                    g = mid2
                    b = v
                Case 4
                    r = mid1
                    g = m
                    b = v
                Case 5
                    r = v
                    g = m
                    b = mid2
            End Select
        End If


        ' Convert.ToByte rounds the value and throws OverflowException outside 0 to 255, so inputs
        ' outside 0 to 1 fail here.
        HSL2RGB.R = Convert.ToByte(r * 255.0)
        HSL2RGB.G = Convert.ToByte(g * 255.0)
        HSL2RGB.B = Convert.ToByte(b * 255.0)
    End Function

    ''' <summary>
    ''' Reverses HSL2RGB, writing h, s and l as fractions from 0 to 1. For (255, 0, 0): l = 0.5, s =
    ''' 1 / (1 + 0) = 1, r is max and g is min, so h = 5 + deltaB = 6, then 6 / 6 = 1, and that
    ''' wraps to 0.
    ''' </summary>
    Public Shared Sub RGB2HSL(ByVal rgb As ColorRGB, ByRef h As Double, ByRef s As Double, ByRef l As Double)
        Dim r As Double
        Dim g As Double
        Dim b As Double
        Dim min As Double
        Dim max As Double
        Dim delMax As Double
        Dim deltaR As Double
        Dim deltaG As Double
        Dim deltaB As Double

        r = CDbl(rgb.R) / 255
        g = CDbl(rgb.G) / 255
        b = CDbl(rgb.B) / 255

        h = 0
        s = 0
        l = 0
        max = Math.Max(r, g)
        max = Math.Max(max, b)
        min = Math.Min(r, g)
        min = Math.Min(min, b)
        l = (min + max) / 2
        ' Black returns all zeros. Grays have delMax 0, so s and h stay 0 and no division by
        ' delMax happens.
        If l > 0.0 Then
            delMax = max - min
            s = delMax
            If s > 0.0 Then
                s = s / (If(l <= 0.5, (max + min), (2 - max - min)))
                deltaR = (max - r) / delMax
                deltaG = (max - g) / delMax
                deltaB = (max - b) / delMax
                If r = max Then
                    h = If(g = min, 5.0 + deltaB, 1 - deltaG)
                ElseIf g = max Then
                    h = If(b = min, 1.0 + deltaR, 3 - deltaB)
                Else
                    h = If(r = min, 3.0 + deltaG, 5 - deltaR)
                End If
                h = h / 6
                If h >= 1.0 Then h -= 1.0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each argument is on a 0 to 255 scale. Hue is divided by 255 and multiplied by 360, then
    ''' divided by 360, which turns it into a fraction of the circle. Brightness 0 gives black, and
    ''' saturation 0 gives a gray equal to Brightness.
    ''' </summary>
    Public Shared Function FromHSB(ByVal Hue As Single, ByVal Saturation As Single, ByVal Brightness As Single) As Color
        Dim r As Double
        Dim g As Double
        Dim b As Double

        Hue = Hue / 255 * 360
        Saturation = Saturation / 255
        Brightness = Brightness / 255

        Hue = Hue / 360
        r = 0
        g = 0
        b = 0

        If Brightness = 0 Then
            r = 0
            g = 0
            b = 0
        ElseIf Saturation = 0 Then
            r = Brightness
            g = Brightness
            b = Brightness
        Else
            Dim temp_1 As Double
            Dim temp_2 As Double

            If Brightness <= 0.5 Then
                temp_2 = Brightness * (1 + Saturation)
            Else
                temp_2 = (Brightness + Saturation) - (Brightness * Saturation)
            End If

            temp_1 = 2 * Brightness - temp_2

            ' Red, green and blue sample the hue one third ahead, at the hue, and one third
            ' behind. The loop wraps each sample back into 0 to 1.
            Dim Color() As Double = {Hue + (1 / 3), Hue, Hue - (1 / 3)}

            Dim temp_Color(0 To 2) As Double
            temp_Color(0) = 0
            temp_Color(1) = 0
            temp_Color(2) = 0

            For i As Byte = 0 To 2

                If Color(i) < 0 Then
                    Color(i) = Color(i) + 1
                End If
                If Color(i) > 1 Then
                    Color(i) = Color(i) - 1
                End If

                ' The channel rises from temp_1 to temp_2 below 1/6, stays at temp_2 up to 1/2,
                ' falls back until 2/3, and is temp_1 after that.
                If (6 * Color(i)) < 1 Then
                    temp_Color(i) = temp_1 + (temp_2 - temp_1) * Color(i) * 6
                ElseIf (2 * Color(i) < 1) Then
                    temp_Color(i) = temp_2
                ElseIf (3 * Color(i) < 2) Then
                    temp_Color(i) = temp_1 + (temp_2 - temp_1) * ((2 / 3) - Color(i)) * 6
                Else
                    temp_Color(i) = temp_1
                End If
            Next

            r = temp_Color(0)
            g = temp_Color(1)
            b = temp_Color(2)
        End If

        If r > 1 Then r = 1
        If b > 1 Then b = 1
        If g > 1 Then g = 1
        Return Color.FromArgb(255 * r, 255 * g, 255 * b)
    End Function

    ''' <summary>
    ''' Splits an integer laid out as b * 65536 + g * 256 + r. For example, 660510 gives b = 10, g =
    ''' 20 and r = 30 through the ByRef arguments.
    ''' </summary>
    Public Shared Function GetRGBFromIntegerColor(ByVal MyColor As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer) As Color
        b = Int(CDbl(MyColor) / 65536#)
        Dim tmpColor As Color
        Dim tmpColorI As Integer = MyColor - b * 65536#
        g = Int(CDbl(tmpColorI) / 256#)
        tmpColorI = tmpColorI - g * 256
        r = tmpColorI
        Return tmpColor
    End Function
    ''' <summary>
    ''' Same split with base 255: value = b * 65025 + g * 255 + r. For example, 65538 gives b = 1,
    ''' then 513 is left, giving g = 2 and r = 3.
    ''' </summary>
    Public Shared Function GetRGBFromIntegerColor255(ByVal MyColor As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer) As Color
        b = Int(CDbl(MyColor) / 65025#) 'first convert to base 255
        Dim tmpColor As Color
        Dim tmpColorI As Integer = MyColor - b * 65025#
        g = Int(CDbl(tmpColorI) / 255#) 'first convert to base 255
        tmpColorI = tmpColorI - g * 255
        r = tmpColorI
        Return tmpColor
    End Function

    ''' <summary>
    ''' Takes RRGGBB with an optional leading #, so #FF8000 gives (255, 128, 0) with alpha 255. Any
    ''' other length throws, and a character that is not a hex digit makes Int32.Parse throw.
    ''' </summary>
    Public Shared Function FromHex(ByVal hex As String) As Color
        If hex.StartsWith("#") Then
            hex = hex.Substring(1)
        End If

        If hex.Length <> 6 Then
            Throw New System.Exception("Color not valid")
        End If

        Return System.Drawing.Color.FromArgb(Int32.Parse(hex.Substring(0, 2), System.Globalization.NumberStyles.HexNumber), Int32.Parse(hex.Substring(2, 2), System.Globalization.NumberStyles.HexNumber), Int32.Parse(hex.Substring(4, 2), System.Globalization.NumberStyles.HexNumber))
    End Function
End Class
