' Holds a section's rebar layout as text fields read from XML and compares two layouts by bar
' pattern and counts. ReadFromXML fills only some of the string fields. CompareTo reports a
' partial match when five of them agree, and Option Compare Text makes those string tests
' case-insensitive.
Option Compare Text

Imports System
Imports Microsoft.VisualBasic

Public Structure sEDXSRebarLayout
    Implements IComparable

    Dim RebarSetName As String
    Dim LongBars As String
    Dim TransBarsMid As String
    Dim TransBarsEnd As String
    Dim TiesType As String
    Dim BarPattern As String
    Dim YBarList As String
    Dim XBarList As String
    Dim CornerBars As String

    Dim PointBars As sEDPointRebars
    Dim LineBars() As sEDLineRebar
    Dim TotalBars As String

    ''' <summary>
    ''' Tags map to fields under other names: Pattern to BarPattern, Lateral to TiesType, and
    ''' BarsAlongX and BarsAlongY to XBarList and YBarList. Unlisted tags are skipped, and the
    ''' result is always True.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                Case ""
                    'do nothing
                Case "RebarSetName"
                    RebarSetName = inFile.ValString
                Case "Pattern"
                    BarPattern = inFile.ValString
                Case "Lateral"
                    TiesType = inFile.ValString
                Case "BarsAlongX"
                    XBarList = inFile.ValString
                Case "BarsAlongY"
                    YBarList = inFile.ValString
                Case "BarsAtCornesr"
                    CornerBars = inFile.ValString
                Case "TotalBars"
                    TotalBars = inFile.ValString
                Case inEndTag
                    Exit While
            End Select
        End While

        Return True
    End Function

    ''' <summary>
    ''' An argument that is not this structure fails the cast inside the Try and yields None.
    ''' Otherwise PartailMatch needs equal pattern, total, X, Y and corner bar strings; set name and
    ''' ties are not compared.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim result As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim objDs As sEDXSRebarLayout = DirectCast(obj, sEDXSRebarLayout)
            Dim dTol As Double = cApp.Tol.PointMerge
            If (BarPattern = objDs.BarPattern) And (TotalBars = objDs.TotalBars) And (XBarList = objDs.XBarList) And (YBarList = objDs.YBarList) And (CornerBars = objDs.CornerBars) Then
                result = ObjectCompareResults.PartailMatch
            End If
        Catch ex As Exception
        End Try

        Return CType(result, Integer)
    End Function

End Structure
