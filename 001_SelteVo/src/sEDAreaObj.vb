' Reads one area object's IDs, story, thickness and mid-plane from XML, stopping at the given end
' tag. Slab outlines embed it and take their story and model IDs from it.
Option Compare Text

Public Structure sEDAreaObj
    Dim ModelID As Integer
    Dim IDName As String
    Dim Caption As String
    Dim StoryID As Integer
    Dim Thickness As Double
    Dim MidPlane As sGMArea
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                Case "ModelID", "ObjectID"
                    ModelID = inFile.ValInteger
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "StoryID"
                    StoryID = inFile.ValInteger
                Case "Thickness"
                    Thickness = inFile.ValDouble
                ' The mid-plane has its own reader that consumes lines up to its closing tag;
                ' IsOrderClockwiseXY is then called on the loaded area.
                Case "MidPlane"
                    MidPlane = ReadMidPlaneFromXML(inFile, inFile.TagTextEnd)
                    MidPlane.IsOrderClockwiseXY()
                Case inEndTag
                    Exit While
            End Select
        End While

    End Function
End Structure
