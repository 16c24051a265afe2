Option Compare Text
Imports System.Globalization

''' <summary>
''' One preference group read from a .CSFD file (or one item of such a group). A group holds a
''' category (the DetPrefOptsMain name it stands for) and items reached by name through the default
''' Item. File layout, one element per line:
''' &lt;IDName&gt;, &lt;Caption&gt;, &lt;Description&gt;, &lt;Category&gt;, optionally
''' &lt;Programs&gt;SAFE,ETABS&lt;/Programs&gt; and &lt;Lengths&gt;name,name&lt;/Lengths&gt; (items holding lengths),
''' then one &lt;ItemName&gt;value&lt;/ItemName&gt; line per item.
''' An item's DataType follows its value: True/False, a number, a bar designation, a drawing scale,
''' or text; items named in Lengths are Distance.
''' </summary>
Public Class cDetPreferance

    Public IDName As String = ""
    Public Caption As String = ""
    Public Description As String = ""
    Public DataType As DataTypes = DataTypes.GenString
    Public Value As Object

    Private myCategory As String = ""
    Private myPrograms As String = ""
    Private myItems As New List(Of cDetPreferance)
    Private myControls As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)

#Region "Items"
    ''' <summary>
    ''' Value of an item; an unknown name reads Nothing, and setting one adds it.
    ''' </summary>
    Default Public Property Item(ByVal inName As String) As Object
        Get
            Dim p As cDetPreferance = FindPreferncesForEnum(inName)
            If p Is Nothing Then Return Nothing
            Return p.Value
        End Get
        Set(ByVal value As Object)
            Dim p As cDetPreferance = FindPreferncesForEnum(inName)
            If p Is Nothing Then
                p = New cDetPreferance With {.IDName = inName, .Caption = inName}
                myItems.Add(p)
                p.Value = value
                p.DataType = TypeOfValue(If(value, "").ToString)
            Else
                p.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The item's value, or inDefault when the item is missing or empty.
    ''' </summary>
    Public Function GetPrefValue(ByVal inName As String, ByVal inDefault As Object) As Object
        Dim v As Object = Item(inName)
        If v Is Nothing OrElse v.ToString = "" Then Return inDefault
        Return v
    End Function

    Public Function FindPreferncesForEnum(ByVal inName As String) As cDetPreferance
        For Each p As cDetPreferance In myItems
            If p.IDName = inName Then Return p
        Next
        Return Nothing
    End Function

    Public Function Count() As Integer
        Return myItems.Count
    End Function

    ''' <summary>
    ''' Name of the DetPrefOptsMain member this group stands for.
    ''' </summary>
    Public Function GetEnumCategory() As String
        Return myCategory
    End Function

    ''' <summary>
    ''' The control that edits item inName (set by the preference form).
    ''' </summary>
    Public Property CurrentControl(ByVal inName As String) As Control
        Get
            Dim c As Control = Nothing
            myControls.TryGetValue(inName, c)
            Return c
        End Get
        Set(ByVal value As Control)
            myControls(inName) = value
        End Set
    End Property

    ''' <summary>
    ''' True when the group names no programs or names the current one.
    ''' </summary>
    Public Function CheckProgram() As Boolean
        If myPrograms = "" Then Return True
        For Each s As String In myPrograms.Split(","c)
            If s.Trim = cAppDet.DetActivation.ProgName Then Return True
        Next
        Return False
    End Function

    Private Shared Function TypeOfValue(ByVal inVal As String) As DataTypes
        Dim d As Double
        If inVal = "True" OrElse inVal = "False" Then Return DataTypes.TrueFalse
        If Double.TryParse(inVal, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return DataTypes.GenNumber
        If inVal Like "[#]#*" OrElse inVal Like "T#*" OrElse inVal Like "#*M" Then Return DataTypes.RebarDia
        If inVal Like "1:#*" OrElse inVal Like "*''=*" Then Return DataTypes.DrawingScale
        Return DataTypes.GenString
    End Function
#End Region

#Region "Updates"
    ''' <summary>
    ''' Lengths of the group, converted by the detailing units' A-to-B factor.
    ''' </summary>
    Public Function UpdateForUnitChangeAToB() As FunctionResponse
        ScaleLengths(If(cAppDet.PrefMain.Units.UnitConvertors.FromAToB.Length = 0, 1.0, cAppDet.PrefMain.Units.UnitConvertors.FromAToB.Length))
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Lengths from mm to inches.
    ''' </summary>
    Public Sub UpdateForUnitChangeMetricToUS()
        ScaleLengths(1 / 25.4)
    End Sub

    Public Sub UpdateForUnitChangeUSToMetrric()
        ScaleLengths(25.4)
    End Sub

    Private Sub ScaleLengths(ByVal inFact As Double)
        For Each p As cDetPreferance In myItems
            If p.DataType = DataTypes.Distance Then
                p.Value = (cApp.StringToNumber(If(p.Value, "").ToString) * inFact).ToString(CultureInfo.CurrentCulture)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Bar sizes become the nearest sizes of the current rebar set.
    ''' </summary>
    Public Function UpdateForRebarSetChange() As FunctionResponse
        For Each p As cDetPreferance In myItems
            If p.DataType = DataTypes.RebarDia Then p.Value = cApp.RebarSet.FindMatchingDesig(If(p.Value, "").ToString)
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Drawing scales become the matching captions of the current scale list.
    ''' </summary>
    Public Function UpdateForDrawingScalesChange() As FunctionResponse
        For Each p As cDetPreferance In myItems
            If p.DataType = DataTypes.DrawingScale Then p.Value = cAppDet.DrgScales.FindMatchingScaleCaption(If(p.Value, "").ToString)
        Next
        Return FunctionResponse.OK
    End Function
#End Region

#Region "Display"
    Public Sub PopulateTreeViewNode(ByVal inNode As TreeNode)
        For Each p As cDetPreferance In myItems
            inNode.Nodes.Add(p.Caption & ": " & If(p.Value, "").ToString).Tag = p
        Next
    End Sub

    ''' <summary>
    ''' Writes the caption, then one row per item (caption, value) from row inRow down, in columns
    ''' inCol and inCol + 1; inRow ends on the next free row. inY counts the rows written.
    ''' </summary>
    Public Sub UpdateTextTable(ByRef inTable As sTextTable, ByRef inY As Integer, ByRef inCol As Integer, ByRef inRow As Integer)
        If inRow > inTable.NRows Then Return
        inTable.CellText(inRow, inCol) = Caption
        inRow += 1 : inY += 1
        For Each p As cDetPreferance In myItems
            If inRow > inTable.NRows Then Exit For
            inTable.CellText(inRow, inCol) = p.Caption
            If inCol + 1 <= inTable.NCols Then inTable.CellText(inRow, inCol + 1) = If(p.Value, "").ToString
            inRow += 1 : inY += 1
        Next
    End Sub
#End Region

#Region "XML"
    ''' <summary>
    ''' One line per item, &lt;inTag Name="value" /&gt;, as cDetailingPrefSet.ReadValuesFromXML reads it.
    ''' </summary>
    Public Function WriteValueToXML(ByRef inFile As cXMLFile, ByVal inTag As String, ByVal inTabs As Integer) As Boolean
        For Each p As cDetPreferance In myItems
            inFile.WriteAttributeLine(inTag, inTabs, p.IDName, If(p.Value, "").ToString)
        Next
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim lengths As String = ""
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Dim t As String = inFile.TagText
            Select Case t
                Case "", "Preference", "Prefernce"
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "Description", "Discription" : Description = inFile.ValString
                Case "Category" : myCategory = inFile.ValString
                Case "Programs" : myPrograms = inFile.ValString
                Case "Lengths" : lengths = "," & inFile.ValString.Replace(" ", "") & ","
                Case inEndTag, "/Preference", "/Prefernce"
                    Exit Do
                Case Else
                    If Not t.StartsWith("/") Then
                        Me.Item(t) = inFile.ValString
                        If lengths.Contains("," & t & ",") Then FindPreferncesForEnum(t).DataType = DataTypes.Distance
                    End If
            End Select
        Loop
        Return True
    End Function
#End Region

End Class
