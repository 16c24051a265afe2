Option Compare Text

Partial Public Structure sSDAstPointsTB

    ''' <summary>
    ''' The top required / provided areas at the points' stations as a profile.
    ''' </summary>
    Public Function GetTopAstProfile() As sSDAstProfile
        Dim R As New sSDAstProfile
        ReDim R.Points(Count)
        For I As Integer = 1 To Count()
            R.Points(I) = New sSDAstPoint(Items(I).Dist, Items(I).TopReq, Items(I).TopProv)
        Next
        Return R
    End Function

    ''' <summary>
    ''' The bottom required / provided areas at the points' stations as a profile.
    ''' </summary>
    Public Function GetBotAstProfile() As sSDAstProfile
        Dim R As New sSDAstProfile
        ReDim R.Points(Count)
        For I As Integer = 1 To Count()
            R.Points(I) = New sSDAstPoint(Items(I).Dist, Items(I).BotReq, Items(I).BotProv)
        Next
        Return R
    End Function

End Structure
