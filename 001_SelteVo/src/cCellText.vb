' Reads table row, column and cell-caption settings from a line-by-line XML reader (cXMLFile) into
' value structures. Each ReadFromXML calls ReadNextLine, branches on TagText, and stops at end of
' file, at its own closing tag, or at the end tag the caller passes in. Row and column readers
' hand a Caption element to sCellText.ReadFromXML. That reader moves the shared file position up
' to "/Caption" before the outer loop resumes. Attributes come from comma-separated pairs, and
' absent keys take the defaults given.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Drawing

Public Structure sTableRow
    Dim RowID As Integer
    Dim Height As Double
    Dim Align As VerAlignTypes
    Dim Caption As sCellText
    Dim FillColor As Drawing.Color
    Dim Transparancy As Integer
    Dim Filled As Boolean
    Dim NoLine As Boolean
    Dim Tag As String

    Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim AttrList() As String
        While Not inFile.EOF
            inFile.ReadNextLine()
            ' With Option Compare Text, these tag matches ignore case, so "attributes" also
            ' selects the first branch.
            Select Case inFile.TagText
                Case "Attributes"
                    AttrList = inFile.AttributesPairString(",")
                    RowID = cXMLFile.FindIntAttrFromPairList(AttrList, "RowID", 1)
                    Height = cXMLFile.FindDblAttrFromPairList(AttrList, "Height", 1.0)
                    ' An Align value that is not a VerAlignTypes member name makes Enum.Parse
                    ' throw, and this reader does not catch it.
                    Align = CType([Enum].Parse(GetType(VerAlignTypes), cXMLFile.FindStrAttrFromPairList(AttrList, "Align", "FullAuto")), VerAlignTypes)
                    Filled = cXMLFile.FindBoolAttrFromPairList(AttrList, "Filled", False)
                    ' The current FillColor is passed as the default, so a missing attribute keeps
                    ' whatever value the structure already held.
                    FillColor = cXMLFile.FindRGBAttrFromPairList(AttrList, "FillColor", FillColor)
                    ' The XML key is spelled "Transparency" even though the field is Transparancy.
                    Transparancy = cXMLFile.FindIntAttrFromPairList(AttrList, "Transparency", 0)
                    NoLine = cXMLFile.FindBoolAttrFromPairList(AttrList, "NoLine", False)

                Case "Caption"
                    Caption.ReadFromXML(inFile, "/Caption")

                ' The loop ends on either the fixed closing tag or the caller's end tag, whichever
                ' comes first.
                Case "/TableRow", inEndTag
                    Exit While
            End Select
        End While
    End Function
End Structure

Public Structure sTableCol
    Dim ColID As Integer
    Dim Width As Double
    Dim Align As HorAlignTypes
    Dim Caption As sCellText
    Dim FillColor As Drawing.Color
    Dim Transparancy As Integer
    Dim Filled As Boolean
    Dim NoLine As Boolean
    Dim Tag As String

    Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim AttrList() As String
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Attributes"
                    AttrList = inFile.AttributesPairString(",")
                    ColID = cXMLFile.FindIntAttrFromPairList(AttrList, "ColID", 1)
                    Width = cXMLFile.FindDblAttrFromPairList(AttrList, "Width", 1.0)
                    ' Parsing works as in sTableRow, but against HorAlignTypes; an unknown name
                    ' throws here as well.
                    Align = CType([Enum].Parse(GetType(HorAlignTypes), cXMLFile.FindStrAttrFromPairList(AttrList, "Align", "FullAuto")), HorAlignTypes)
                    Filled = cXMLFile.FindBoolAttrFromPairList(AttrList, "Filled", False)
                    FillColor = cXMLFile.FindRGBAttrFromPairList(AttrList, "FillColor", FillColor)
                    Transparancy = cXMLFile.FindIntAttrFromPairList(AttrList, "Transparency", 0)
                    NoLine = cXMLFile.FindBoolAttrFromPairList(AttrList, "NoLine", False)

                Case "Caption"
                    Caption.ReadFromXML(inFile, "/Caption")

                Case "/TableColumn", inEndTag
                    Exit While
            End Select
        End While
    End Function
End Structure

Public Structure sCellText
    Dim IDName As String
    Dim Text As String
    Dim Fmt As sTextProperties
    Dim ColID As Integer
    Dim RowID As Integer
    Dim NCols As Integer
    Dim NRows As Integer
    Dim Tag As String

    Sub New(inText As String)
        Text = inText
        ' The default format is black 8-point Arial.
        Fmt = New sTextProperties(Color.Black, "Arial", 8)
    End Sub

    ''' <summary>
    ''' RowID and NRows are not set here, so they stay 0, the structure default.
    ''' </summary>
    Sub New(inText As String, inColID As Integer, inNCols As Integer)
        Text = inText
        Fmt = New sTextProperties(Color.Black, "Arial", 8)

        ColID = inColID
        NCols = inNCols
    End Sub

    Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim StrList() As String
        ' This flag keeps a Text element's value from being overwritten by a later Text attribute.
        Dim FoundText As Boolean = False

        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Text"
                    Text = inFile.ValString
                    FoundText = True
                    ' A Text element resets the position and span to 1. If Attributes came first,
                    ' for example with ColID=3, this line sets ColID back to 1.
                    ColID = 1
                    RowID = 1
                    NCols = 1
                    NRows = 1
                Case "IDName"
                    IDName = inFile.ValString
                Case "Attributes"
                    ' Any exception here is swallowed. Fields assigned before the failure keep
                    ' their new values, and the rest keep their old ones.
                    Try
                        StrList = inFile.AttributesPairString(",")
                        If Not FoundText Then Text = cXMLFile.FindStrAttrFromPairList(StrList, "Text", "")
                        ColID = cXMLFile.FindIntAttrFromPairList(StrList, "ColID", 1)
                        RowID = cXMLFile.FindIntAttrFromPairList(StrList, "RowID", 1)
                        NCols = cXMLFile.FindIntAttrFromPairList(StrList, "NCols", 1)
                        NRows = cXMLFile.FindIntAttrFromPairList(StrList, "NRows", 1)
                    Catch ex As Exception

                    End Try

                Case "Format"
                    Fmt.FromAttrPairList(inFile.AttributesPairString(","))

                ' A Caption read passes "/Caption" as the end tag, so this loop stops there as
                ' well as at "/CellText".
                Case "/CellText", inEndTag
                    Exit While
            End Select
        End While
    End Function
End Structure
