''' <summary>
''' Holds one story's index, name, elevation and height. It can be built directly or from an XML
''' attribute list, with defaults Index 1, Name "None", Z 0 and H 0. GetElevationLabel returns "
''' (EL. value)", in the current work units, only when a parenthesis is requested; otherwise it
''' returns an empty string.
''' </summary>
Public Structure sEDStory
  Public Index As Integer
  Public IDName As String
  Public Elevation As Double
  Public Height As Double

  Public Sub New(inIndex As Integer, inIDName As String, inEL As Double, inHt As Double)
    Index = inIndex
    IDName = inIDName
    Elevation = inEL
    Height = inHt
  End Sub

  Public Sub New(inParamAtrrLIst() As String)
    Index = cXMLFile.FindIntAttrFromPairList(inParamAtrrLIst, "Index", 1)
    IDName = cXMLFile.FindStrAttrFromPairList(inParamAtrrLIst, "Name", "None")
    Elevation = cXMLFile.FindDblAttrFromPairList(inParamAtrrLIst, "Z", 0)
    Height = cXMLFile.FindDblAttrFromPairList(inParamAtrrLIst, "H", 0)
  End Sub

  Public Function GetElevationLabel(inAddParenthesis As Boolean) As String
    GetElevationLabel = ""
    If inAddParenthesis = True Then
      GetElevationLabel = cApp.WorkUnits.ConvertUnitAndFormatNumber(Elevation, DataTypes.Length)
      GetElevationLabel = " (EL. " & GetElevationLabel & ")"
    End If
  End Function

End Structure
