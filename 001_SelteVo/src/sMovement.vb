' Stores how a part moves, by kind, range and current value along a reference line, and reads and
' writes it as XML; CurrValAbsolute turns the stored relative value into a value inside the range.
Option Compare Text
Public Structure sMovement
    Dim MoveType As String  'Could be swing/slide/...
    Dim MinVal As Double
    Dim MaxVal As Double
    ''' <summary>
    ''' Fraction of the range where 0 gives MinVal and 1 gives MaxVal; it is saved under the CurrVal
    ''' tag.
    ''' </summary>
    Dim RelCurrVal As Double
    Dim RefLine As sGMLine
    ''' <summary>
    ''' Fields may come in any order; reading ends at /Movement, at inEndTag or at end of file.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim TagText As String
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            TagText = inFile.TagText
            Select Case TagText
                Case "MoveType"
                    MoveType = inFile.ValString
                Case "Pt1"
                    RefLine.Pt1 = New sGMPoint(inFile.AttributesDouble)
                Case "Pt2"
                    RefLine.Pt2 = New sGMPoint(inFile.AttributesDouble)
                Case "MinVal"
                    MinVal = inFile.ValDouble
                Case "MaxVal"
                    MaxVal = inFile.ValDouble
                Case "CurrVal"
                    RelCurrVal = inFile.ValDouble
                Case "/Movement", inEndTag
                    Exit Do
            End Select
        Loop
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("Movement", inTabs)
            .WriteValueLine("MoveType", MoveType, inTabs + 1)
            .WriteValueLine("MinVal", MinVal, inTabs + 1)
            .WriteValueLine("MaxVal", MaxVal, inTabs + 1)
            .WriteValueLine("CurrVal", RelCurrVal, inTabs + 1)
            With RefLine
                inFile.WriteAttributeLine("Pt1", inTabs + 1, New String() {"X", .Pt1.Model.X, "Y", .Pt1.Model.Y, "Z", .Pt1.Model.Z})
                inFile.WriteAttributeLine("Pt2", inTabs + 1, New String() {"X", .Pt2.Model.X, "Y", .Pt2.Model.Y, "Z", .Pt2.Model.Z})
            End With
            .WriteNodeEnd("Movement", inTabs)
        End With
    End Function
    ''' <summary>
    ''' Linear interpolation without clamping: MinVal -30, MaxVal 60 and RelCurrVal 0.5 give -30 +
    ''' 0.5 * 90 = 15, and RelCurrVal 1.5 gives 105.
    ''' </summary>
    Public Function CurrValAbsolute() As Double
        CurrValAbsolute = MinVal + RelCurrVal * (MaxVal - MinVal)
    End Function
End Structure
