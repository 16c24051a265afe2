''' ----------------------------------------------------------------------------
''' Merging
''' ----------------------------------------------------------------------------
Public Class xMerging
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sub <c>CalculateAreaForChecking</c> Calculate Area for Checking purpose
    ''' </summary>
    ''' <returns>
    '''	This sub is used for Checking Function
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Public Overloads Shared Function CalculateAreaForChecking(ByRef CordX As Double(), ByRef CordY As Double()) As Double

        ' Each edge adds DX times the mean of its two shifted y values, which is the trapezoid
        ' between the edge and the line through point 0. The closing edge from the last point back
        ' to point 0 is always included.
        Dim XRec As Double
        Dim YRec As Double
        Dim RecArea As Double
        Dim TriArea As Double
        Dim DX As Double

        Dim Dy1 As Double
        Dim DY2 As Double
        Dim sign As Double
        Dim iMax As Integer
        Dim Ix As Double
        Dim Iy As Double
        Dim I_x_AreaAll As Double
        Dim Area As Double

        ' CordY must hold at least as many entries as CordX. An empty CordX gives iMax = 0 and a
        ' result of 0.
        iMax = UBound(CordX) + 1
        sign = 1 'this draws it in the direction of the contour
        '1 is CCW
        Area = 0

        For i As Integer = 0 To iMax - 1
            If i < iMax - 1 Then
                Ix = CordX(i)
                Iy = CordY(i)
                XRec = CordX(i + 1)
                YRec = CordY(i + 1)
            Else
                Ix = CordX(i)
                Iy = CordY(i)
                XRec = CordX(0)
                YRec = CordY(0)
            End If

            'Transfer the x values to triangle plane
            Ix = Ix - CordX(0)
            ' Shifting by point 0 leaves the sum unchanged, because the DX terms cancel round a
            ' closed loop, but it keeps the products smaller.
            Iy = Iy - CordY(0)
            XRec = XRec - CordX(0)
            YRec = YRec - CordY(0)

            'Find the rectangular areas:
            DX = XRec - Ix
            Dy1 = Iy
            DY2 = YRec - Iy


            ' Example: the unit square listed counter-clockwise, (0,0),(1,0),(1,1),(0,1), returns
            ' -1.
            RecArea = 0.5 * DX * DY2 ' Triangle
            TriArea = DX * Dy1 ' Remaining rectangle
            I_x_AreaAll = (RecArea + TriArea) * sign
            Area = Area + I_x_AreaAll
        Next

        CalculateAreaForChecking = Area
    End Function
End Class
