Option Compare Text

''' <summary>
''' One design point of a beam: its station (X, Dist) and the required top, bottom and shear steel.
''' </summary>
Public Structure sSDBeamDesignPoint
    Public X As Double
    Public Y As Double
    Public Dist As Double
    Public AstTop As Double
    Public AstBot As Double
    Public AstShear As Double

    ''' <summary>
    ''' Dist becomes the point's distance from (inX0, inY0), the beam's start.
    ''' </summary>
    Public Sub ComputeDistance(ByVal inX0 As Double, ByVal inY0 As Double)
        Dist = Math.Sqrt((X - inX0) ^ 2 + (Y - inY0) ^ 2)
    End Sub

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "X" : X = inFile.ValDouble : Dist = X
                Case "Y" : Y = inFile.ValDouble
                Case "AstTop" : AstTop = inFile.ValDouble
                Case "AstBot" : AstBot = inFile.ValDouble
                Case "AstShear" : AstShear = inFile.ValDouble
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("X", cApp.DblToStr(X), inTabs + 1)
        inFile.WriteValueLine("Y", cApp.DblToStr(Y), inTabs + 1)
        inFile.WriteValueLine("AstTop", cApp.DblToStr(AstTop), inTabs + 1)
        inFile.WriteValueLine("AstBot", cApp.DblToStr(AstBot), inTabs + 1)
        inFile.WriteValueLine("AstShear", cApp.DblToStr(AstShear), inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
