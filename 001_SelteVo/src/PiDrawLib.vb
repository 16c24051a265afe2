' Keeps a growable list of string items, each with a selected flag and a tag, plus a set of model,
' projection and device bounds. Items are stored from index 1 upward and slot 0 is unused, so
' Count is the array's upper bound and the loops run from 1 to Count. Add and the Item setter grow
' the array with ReDim Preserve. The query methods copy the values or tags of selected items into
' new one-based arrays. Option Compare Text makes string comparisons here case-insensitive,
' including the duplicate check.
Option Compare Text
Option Strict Off
Option Explicit On
Imports CalvoNex
Imports VELVIVAN_AE_Detailer
Imports Microsoft.VisualBasic.Compatibility

Public Structure sSelectableList
    Public Items() As sSelectableItem
    ''' <summary>
    ''' Allocates slots 0 to inCount, so Count returns inCount at once, and those items hold default
    ''' values until they are set.
    ''' </summary>
    Public Sub New(inCount As Integer)
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' Copies items 1 to Count into an array with the same upper bound; slot 0 is not copied.
    ''' </summary>
    Public Function Duplicate() As sSelectableList
        Duplicate = New sSelectableList
        ReDim Duplicate.Items(Count())
        For i As Integer = 1 To Count()
            Duplicate.Items(i) = Items(i)
        Next
    End Function
    'selectable items will fill with the values in the list
    'and tags will be empty and ALL will be selected
    'Note this will kill all tags
    Public Sub New(inList As String())
        ' Entry 0 of inList is skipped to match the one-based layout, so an input whose upper
        ' bound is 3 gives three items.
        Dim nx As Integer = inList.GetUpperBound(0)
        ReDim Items(nx)
        For i As Integer = 1 To nx
            Items(i) = New sSelectableItem(inList(i), True)
        Next
    End Sub
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Public Sub Add(inItem As sSelectableItem)
        Dim nx As Integer = Count()
        ReDim Preserve Items(nx + 1)
        Items(nx + 1) = inItem
    End Sub
    Public Sub Add(inVal As String, inSelected As Boolean, inTag As String)
        Add(New sSelectableItem(inVal, inSelected, inTag))
    End Sub
    Public Sub Add(inVal As String, inSelected As Boolean, inTag As String, inCheckDuplicate As Boolean)
        If inCheckDuplicate Then
            Dim isDupe As Boolean = False
            ' Also scans slot 0, and the Try skips any slot that throws. Under Option Compare
            ' Text, "Beam" and "BEAM" count as duplicates, so the second one is not added.
            For i As Integer = 0 To Count()
                Try
                    If Not Items Is Nothing Then 'just in case (2015.2150)
                        If Items(i).Value = inVal Then
                            isDupe = True
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            If Not isDupe Then
                Add(New sSelectableItem(inVal, inSelected, inTag))
            End If
        Else
            Add(New sSelectableItem(inVal, inSelected, inTag))
        End If
    End Sub

    Public Sub Add(inVal As String)
        Add(New sSelectableItem(inVal, True, ""))
    End Sub
    ''' <summary>
    ''' Reads out of range, including index 0, return an empty item instead of throwing.
    ''' </summary>
    Default Public Property Item(Index As Integer) As sSelectableItem
        Get
            If Index > 0 And Index <= Count() Then
                Item = Items(Index)
            Else
                Item = Nothing
            End If
        End Get
        Set(value As sSelectableItem)
            If Index > 0 And Index <= Count() Then
                Items(Index) = value
            Else
                ' Index 0 writes the spare slot. A larger index grows the array to that bound and
                ' leaves empty items in any gap. Negative indexes are ignored.
                If Index >= 0 Then
                    If Items Is Nothing OrElse Index > Count() Then ReDim Preserve Items(Index)
                    Items(Index) = value
                End If
            End If
        End Set
    End Property
    Public Function Values(isZeroBased As Boolean) As String()
        'typically items in this list are one's based
        '2024.03.14: add the option of doing one's based vs zero's based items
        Dim nx As Integer = Count()
        ' For zero-based output the array is one slot shorter and the counter starts at -1, so the
        ' first value lands at index 0; otherwise it lands at index 1. Empty values are skipped,
        ' and the final ReDim trims the array, so two non-empty values give bounds 0..1 or 0..2.
        Dim vStart As Integer = If(isZeroBased, 1, 0)
        Dim vCount As Integer = If(isZeroBased, -1, 0)
        Dim vals() As String
        ReDim vals(nx - vStart)
        For i As Integer = 1 To nx
            If Not Items(i).Value = "" Then
                vCount += 1
                vals(vCount) = Items(i).Value
            End If
        Next
        ReDim Preserve vals(vCount)
        Return vals
    End Function
    ''' <summary>
    ''' Returns a one-based array: slot 0 stays empty and the upper bound is the number of selected
    ''' items, so with nothing selected the result has one empty slot.
    ''' </summary>
    Public Function SelectedValues() As String()
        Dim nx As Integer = Count()
        Dim vals() As String
        ReDim vals(nx)
        Dim cnt As Integer
        For i As Integer = 1 To nx
            If Items(i).Selected Then
                cnt += 1
                vals(cnt) = Items(i).Value
            End If
        Next
        ReDim Preserve vals(cnt)
        Return vals
    End Function
    ''' <summary>
    ''' Uses the same layout and order as SelectedValues, so the two arrays line up index by index.
    ''' </summary>
    Public Function SelectedTags() As String()
        Dim nx As Integer = Count()
        Dim tags() As String
        ReDim tags(nx)
        Dim cnt As Integer
        For i As Integer = 1 To nx
            If Items(i).Selected Then
                cnt += 1
                tags(cnt) = Items(i).Tag
            End If
        Next
        ReDim Preserve tags(cnt)
        Return tags
    End Function
    Public Property SelectAll As Boolean
        'True only returned when all are selected
        'False when none are selected
        Get
            ' bAll is set when an unselected item is found, so the getter returns False if any
            ' item is unselected and True for an empty list.
            Dim bAll As Boolean = False
            For i As Integer = 1 To Count()
                If Not Items(i).Selected Then
                    bAll = True
                    Exit For
                End If
            Next
            SelectAll = Not bAll
        End Get
        Set(value As Boolean)
            For i As Integer = 1 To Count()
                Items(i).Selected = value
            Next
        End Set
    End Property
End Structure
Public Structure sGMBounds
    Public Model As sBounds3D
    Public Proj As sBounds2D
    Public Device As sBounds2D

    ''' <summary>
    ''' The argument is ignored; it only provides a constructor that resets all three bounds.
    ''' </summary>
    Public Sub New(inDummy As Double)
        Model = New sBounds3D(0)
        Proj = New sBounds2D(0)
        Device = New sBounds2D(0)
    End Sub
    ''' <summary>
    ''' Recomputes only Model's widths; Proj and Device are left unchanged.
    ''' </summary>
    Public Sub ComputeSize()
        Model.ComputeSize()
    End Sub
End Structure
