' Keeps a named set of detailing preferences and passes each change on to every preference it
' holds. Each broadcast method walks myPrefs by zero-based index and calls the same method on each
' cDetPreferance. Lookups match a preference by the text of its enum category. The same collection
' drives the settings tree, a text-table view and XML persistence. ReadFromXML loads the
' preference definitions, and ReadValuesFromXML fills in their values group by group.
Option Compare Text

Imports System.Windows.Forms

Public Class cDetailingPrefSet

    Inherits cBaseObject

    ''' <summary>
    ''' Indexed from 0 to Count - 1 throughout this class.
    ''' </summary>
    Private myPrefs As New cDetPreferences
    ''' <summary>
    ''' Replaced by the DetailingCodes node in ReadFromXML; callers can only read it.
    ''' </summary>
    Private myDetStds As String = "General"

    'Initialization---------------------------------------------------------------------------
    Public Sub New()


    End Sub

    'Propeties-------------------------------------------------------------------------
    Public ReadOnly Property DetailingStandards As String
        Get
            DetailingStandards = myDetStds
        End Get
    End Property

    Public Property Preferences As cDetPreferences
        Get
            Preferences = myPrefs
        End Get
        Set(value As cDetPreferences)
            myPrefs = value
        End Set
    End Property

    'Public Methods---------------------------------------------------------------------------


    Public Function UpdateForUnitChangeAToB() As FunctionResponse
        Dim functResponse As FunctionResponse
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            ' Each call overwrites functResponse, so the result reflects only the last preference.
            ' With an empty collection the loop does not run and the default value is returned.
            functResponse = myPrefs.Item(i).UpdateForUnitChangeAToB
        Next

        UpdateForUnitChangeAToB = functResponse
    End Function

    Public Function UpdateForRebarSetChange() As FunctionResponse
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            myPrefs.Item(i).UpdateForRebarSetChange()
        Next
    End Function


    Public Sub UpdateForUnitChangeMetricToUS()
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            myPrefs.Item(i).UpdateForUnitChangeMetricToUS()
        Next

    End Sub

    Public Sub UpdateForUnitChangeUSToMetrric()
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            myPrefs.Item(i).UpdateForUnitChangeUSToMetrric()
        Next

    End Sub

    Public Function UpdateForDrawingScalesChange() As FunctionResponse
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            myPrefs.Item(i).UpdateForDrawingScalesChange()
        Next

    End Function

    Public Function GetMainPreference(inType As DetPrefOptsMain) As cDetPreferance
        Dim pref As cDetPreferance
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            ' Matches the enum value's name against each category, case-insensitively under Option
            ' Compare Text; the first match wins, and Nothing is returned when none matches.
            If myPrefs.Item(i).GetEnumCategory = inType.ToString Then
                pref = myPrefs.Item(i)
                Exit For
            End If
        Next

        GetMainPreference = pref


    End Function

    Public Sub PopulateTreeView(inTree As TreeView)
        Dim node As TreeNode
        Dim count As Integer
        Dim i As Integer

        count = myPrefs.Count - 1
        For i = 0 To count
            ' Only preferences whose CheckProgram is True get a root node. Tag keeps the
            ' preference object so a selected node leads back to it, and the preference adds its
            ' own child nodes.
            If myPrefs.Item(i).CheckProgram Then
                node = inTree.Nodes.Add(myPrefs.Item(i).Caption)
                node.Tag = myPrefs.Item(i)
                myPrefs.Item(i).PopulateTreeViewNode(node)
            End If
        Next

    End Sub

    Public Function GenerateView() As cGrView2D
        Dim gview As New cGrView2D
        Dim myView2D As New sView2D("Preferences:" & Caption)
        Dim table As sTextTable
        Dim Y As Integer = 1
        Dim cIndex As Integer = 1
        Dim rIndex As Integer = 1

        ' The table starts at the origin; the finished view is shifted by 6,6 below.
        table = New sTextTable(0.0, 0.0, 10.0, 20.0, 90, 30, True, False, False, "1111")

        ' Row and column indexes are 1-based; every row and column line is turned off.
        For i As Integer = 1 To table.NRows
            table.Rows(i).NoLine = True
        Next
        For i As Integer = 1 To table.NCols
            table.Cols(i).NoLine = True
        Next

        ' The same Y, cIndex and rIndex variables are handed to each preference in turn, so the
        ' table is filled in collection order.
        For i As Integer = 0 To myPrefs.Count - 1
            myPrefs.Item(i).UpdateTextTable(table, Y, cIndex, rIndex)
        Next

        myView2D.Tables.Add(table)
        myView2D.UpdateEntitiesList()
        myView2D.Move(6.0, 6.0)
        gview.View2D = myView2D

        GenerateView = gview
    End Function

    Public Function GenerateTextTable() As sTextTable
        Dim table As sTextTable


        GenerateTextTable = table
    End Function

    'Serialization----------------------------------------------------------------------
    Public Function WriteValuesToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        Dim group As String
        Dim pref As cDetPreferance
        Dim count As Integer
        Dim i As Integer

        ' Layout: one XMLTag node, inside it a node per category, and inside each the values as
        ' "Pref" entries; ReadValuesFromXML walks the same layout back.
        inFile.WriteNodeStart(XMLTag, inTabs)

        count = myPrefs.Count - 1
        For i = 0 To count
            pref = myPrefs.Item(i)
            group = pref.GetEnumCategory
            ' Preferences with an empty category are not written; their values would have no group
            ' node for ReadValuesFromXML to match.
            If group <> "" Then
                inFile.WriteNodeStart(group, inTabs + 1)
                pref.WriteValueToXML(inFile, "Pref", inTabs + 2)
                inFile.WriteNodeEnd(group, inTabs + 1)
            End If
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function

    ''' <summary>
    ''' Works as a small state machine: a tag naming a category selects groupPref, and each "Pref"
    ''' line after it goes to that group until another category tag or the end tag appears.
    ''' </summary>
    Public Function ReadValuesFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim groupPref As cDetPreferance
        Dim pref As cDetPreferance
        Dim types As String()
        Dim val As String
        Dim type As String

        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Pref"
                    ' If no category tag has been seen yet, groupPref is Nothing and the exception
                    ' is swallowed. A missing attribute or an unknown type is handled the same
                    ' way, so that Pref is skipped and reading continues.
                    Try
                        ' Attribute pairs are split on commas; element 1 is taken as the
                        ' preference's enum name and element 2 as its value.
                        types = inFile.AttributesPairString(",")
                        type = types(1)
                        val = types(2)

                        pref = groupPref.FindPreferncesForEnum(type)
                        ' Numeric types get the regional decimal correction, while stirrup types
                        ' and drawing scales keep the raw text. Case Else catches every other
                        ' type, not only percentages, so a RebarDia value is also corrected before
                        ' the designation lookup below.
                        Select Case pref.DataType
                            Case DataTypes.Distance, DataTypes.DefLength, DataTypes.BarSize, DataTypes.Area,
                             DataTypes.Force, DataTypes.ForcePerLength, DataTypes.Weight
                                val = cApp.CorrectForRegionalDecimal(val)
                            Case DataTypes.StirrupType, DataTypes.DrawingScale
                                'no need for decimal
                            Case Else   'percent
                                val = cApp.CorrectForRegionalDecimal(val)
                        End Select
                        If pref.DataType = DataTypes.RebarDia Then
                            ' Maps the stored text to a matching designation in the current
                            ' cApp.RebarSet.
                            val = cApp.RebarSet.FindMatchingDesig(val)
                        End If

                        groupPref(type) = val

                    Catch ex As Exception

                    End Try

                Case inEndTag, "/" & XMLTag
                    Exit Do
                Case Else
                    ' With no Exit For, the last preference whose category matches the tag is the
                    ' one selected.
                    For i As Integer = 0 To myPrefs.Count - 1
                        pref = myPrefs.Item(i)
                        If pref.GetEnumCategory = inFile.TagText Then
                            groupPref = pref
                        End If
                    Next
            End Select
        Loop

    End Function

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean

    End Function

    ''' <summary>
    ''' Loads preference definitions. Each "Preference" node becomes a new cDetPreferance appended
    ''' to myPrefs with an empty key, after whatever it already holds. Reading stops at inEndTag,
    ''' "/Root" or end of file.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim pref As cDetPreferance

        Do Until inFile.EOF


            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "Alive"
                    ' CBool throws on text that is neither a Boolean nor a number.
                    Alive = CBool(inFile.ValString)
                ' The tag is matched as spelled "Discription"; a file with any other spelling
                ' falls to Case Else and leaves Description unchanged.
                Case "Discription"
                    Description = inFile.ValString
                Case "DetailingCodes"
                    myDetStds = inFile.ValString
                Case "Preference"
                    pref = New cDetPreferance
                    pref.ReadFromXML(inFile, inFile.TagTextEnd)
                    myPrefs.Add(pref, "")

                Case inEndTag, "/Root"
                    Exit Do
                Case Else
                    'take no action
            End Select
        Loop

    End Function

End Class
