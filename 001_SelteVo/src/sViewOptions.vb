' Keeps display options in a 1-based Items array and serves them as visibility by DispTag, copies,
' coloured layer lists, per-category and caption lists, and XML storage. Count creates an empty
' array when none exists, so members that call it first also work on a structure built without the
' constructor. WriteToXML can store only the edited items, and ReadFromXML then merges those into
' the loaded Items by DispTag instead of replacing the array.
Option Compare Text
Imports vb = Microsoft.VisualBasic
Imports sysmath = System.Math

Public Structure sViewOptions
    Public IDName As String
    Public Caption As String
    Public Items() As sViewOption
    Public Layers As sSelectableList
    Public LayerColors() As String
    Public XMLTag As String
    Public Tag As String

    ''' <summary>
    ''' Slot 0 is unused, so inCount is the number of options.
    ''' </summary>
    Sub New(inCount As Integer)
        ReDim Items(inCount)
    End Sub

    ''' <summary>
    ''' Appends the options of inOpts after the current ones in their own order, with no check for
    ''' duplicates.
    ''' </summary>
    Public Sub Add(inOpts As sViewOptions)
        Dim cnt As Integer = Count()
        Dim newCnt As Integer = inOpts.Count()
        ReDim Preserve Items(cnt + newCnt)

        For i As Integer = 1 To newCnt
            Items(cnt + i) = inOpts.Item(i)
        Next
    End Sub

    ''' <summary>
    ''' Get uses the first item whose DispTag matches and reports visible if either its own flag or
    ''' DrawProps is set; no match gives False. Set writes all five flags on every matching item.
    ''' </summary>
    Default Public Property Visible(inDispTag As String) As Boolean
        Get
            For i As Integer = 1 To Items.GetUpperBound(0)
                If Items(i).DispTag = inDispTag Then
                    Visible = Items(i).Visible Or Items(i).DrawProps.Visible
                    Exit For
                End If
            Next
        End Get
        Set(value As Boolean)
            For i As Integer = 1 To Items.GetUpperBound(0)
                If Items(i).DispTag = inDispTag Then
                    Items(i).Visible = value
                    Items(i).DrawProps.Visible = value
                    Items(i).TextDraw.Visible = value
                    Items(i).TextPrint.Visible = value
                    Items(i).PrintProps.Visible = value
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Copies the items one by one and duplicates Layers and LayerColors. XMLTag and Tag are not
    ''' copied, so the copy writes under ViewOptions unless a tag is set.
    ''' </summary>
    Public Function Duplicate() As sViewOptions
        Duplicate.Caption = Caption
        Duplicate.IDName = IDName
        Dim cnt As Integer = Count()

        ReDim Duplicate.Items(cnt)

        For i As Integer = 1 To cnt
            Duplicate.Items(i) = Items(i)
        Next
        Duplicate.Layers = Layers.Duplicate
        If LayerColors IsNot Nothing Then Duplicate.LayerColors = LayerColors.Clone

    End Function

    Public Function Count() As Integer
        If Items Is Nothing Then ReDim Items(0)
        Count = Items.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' Index 0 is accepted although unused. Get outside the range returns a new empty option. Set
    ''' past the end grows the array to that index, leaving any gap at defaults, and ignores
    ''' negative indexes.
    ''' </summary>
    Public Property Item(ByVal Index As Integer) As sViewOption
        Get
            If Index >= 0 And Index <= Count() Then
                Item = Items(Index)
            Else
                Item = New sViewOption
            End If
        End Get
        Set(ByVal Value As sViewOption)
            If Index >= 0 And Index <= Count() Then
                Items(Index) = Value
            ElseIf Index >= 0 Then
                ReDim Preserve Items(Index)
                Items(Index) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds each item's LayerName to Layers, then colours every layer by its own position as text
    ''' unless its name is in the list below.
    ''' </summary>
    Public Function GenerateLayerList() As sSelectableList
        Dim cnt As Integer = Count()
        Dim layerCnt As Integer = Layers.Count()
        For i As Integer = 1 To cnt
            Layers.Add(Items(i).LayerName, True, "", True)
        Next

        layerCnt = Layers.Count()
        ReDim LayerColors(layerCnt)
        For i As Integer = 1 To layerCnt
            LayerColors(i) = i
        Next

        Dim vstr() As String = New String() {"General", "GridLines", "DimLines", "ConcreteEdges", "ConcreteSection", "CenterLines",
                                             "HiddenLines1", "SubText", "Rebars", "RebarCalls", "Tendons"}
        Dim vclr() As String = New String() {"1", "9", "7", "3", "4", "7", "9", "5", "1", "21", "11"}
        ' The items' layers stay; those named here take their colour from this list.
        For i As Integer = 1 To layerCnt
            ' Array.IndexOf matches exactly and case-sensitively, unaffected by Option Compare
            ' Text. For example, a layer named Rebars at position 5 gets colour 1.
            Dim k As Integer = Array.IndexOf(vstr, Layers(i).Value)
            If k >= 0 Then LayerColors(i) = vclr(k)
        Next

        Return Layers

    End Function

    Public Function GetCategoryList() As String()
        ' Slot 0 stays empty, so the captions sit at 1 to 8.
        Dim out(8) As String
        out(1) = "General"
        out(2) = "Slab/Mat Plans"
        out(3) = "Slab/Mat Sections"
        out(8) = "Tables"
        out(4) = "Beams"
        out(5) = "Columns"
        out(6) = "Walls"
        out(7) = "Footings"

        Return out
    End Function

    Public Function GetOptionsForCategory(inCat As ObjViewCategories, Optional inSort As Boolean = True) As sSelectableList
        Dim cnt As Integer = Count()
        Dim out As New sSelectableList
        For i As Integer = 1 To cnt
            If Items(i).Category = inCat Then
                ' Each entry carries the item's Items index as text, so a sorted entry can still
                ' be mapped back to its option.
                out.Add(New sSelectableItem(Items(i).Caption, True, i.ToString))
            End If
        Next

        If inSort Then
            Dim vals() As String = out.Values(False)
            Dim size As Integer = out.Count()
            ' Sorts the captions and out.Items together, starting at index 1 for size entries,
            ' which leaves slot 0 in place.
            Array.Sort(vals, out.Items, 1, size)
        End If
        Return out

    End Function


    Public Function GetSelectableList() As sTextItemList

        Dim inCnt As Integer = Count()
        Dim out As New sTextItemList(inCnt)
        For i As Integer = 1 To inCnt
            out(i) = New sTextItem(Items(i).Caption, False)
        Next
        Return out
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        ' Options are buffered from slot 1 in an array that starts with room for 110 and grows by
        ' 10 when full; the 111th option raises the capacity to 120.
        Dim curMaxCnt As Integer = 110
        Dim curCnt As Integer
        Dim out(curMaxCnt) As sViewOption
        Dim onlyEdited As Boolean = False

        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "OnlyEdited" : onlyEdited = inFile.ValBool
                Case "ViewOption"
                    curCnt += 1
                    If curCnt > curMaxCnt Then
                        curMaxCnt += 10
                        ReDim Preserve out(curMaxCnt)
                    End If
                    out(curCnt).ReadFromXML(inFile, "/ViewOption")
                ' Matches inEndTag or / followed by XMLTag, ignoring case. If the file ends before
                ' either appears, Items is left unchanged.
                Case inEndTag, "/" & XMLTag
                    ReDim Preserve out(curCnt)
                    ' In edited-only mode, each read option replaces the existing item with the
                    ' same DispTag. Existing items that are not in the file keep their values, and
                    ' read options with no match are dropped. Otherwise the trimmed buffer becomes
                    ' Items.
                    If onlyEdited = True Then
                        For i As Integer = 1 To curCnt
                            For j As Integer = 1 To Count()
                                If out(i).DispTag = Items(j).DispTag Then
                                    Items(j) = out(i)
                                    Exit For
                                End If
                            Next
                        Next
                    Else
                        Items = out
                    End If

                    Exit Do
            End Select
        Loop

    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inOnlyEdited As Boolean) As Boolean

        ' An unset XMLTag falls back to ViewOptions, so the reader must use that same tag to find
        ' the end.
        If XMLTag = "" Then XMLTag = "ViewOptions"
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        If inOnlyEdited Then
            ' This flag makes ReadFromXML merge instead of replace; a full write omits it, so the
            ' reader's default of replacing applies.
            inFile.WriteValueLine("OnlyEdited", "True", inTabs + 1)
            For i As Integer = 1 To Count()
                If Items(i).Edited = True Then
                    Items(i).WriteToXML(inFile, inTabs + 1)
                End If
            Next
        Else
            For i As Integer = 1 To Count()
                Items(i).WriteToXML(inFile, inTabs + 1)
            Next
        End If
        inFile.WriteNodeEnd(XMLTag, inTabs)

    End Function


End Structure
