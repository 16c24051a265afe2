' Defines the catalog of sheet sizes and drawing scales used for drawing setup. Sizes sit in named
' groups, each tagged with a unit string, and a list of groups is filled with the standard sheets
' when it is constructed. All arrays here are 1-based: slot 0 stays unused, so Count is the
' array's upper bound and AddNew grows the array by one with ReDim Preserve. Width and height
' lookups convert millimetre groups to inches. The unit-factor helpers read the active group from
' the global preferences in cAppDet rather than from this instance.
Option Compare Text

Public Structure sDODrawingSize
    Public Caption As String
    Public Width As Double
    Public Height As Double

    Public Sub New(inCap As String, inW As Double, inH As Double)
        Caption = inCap
        Width = inW
        Height = inH
    End Sub

End Structure

''' <summary>
''' Group of sheet sizes sharing one unit string; Items is 1-based and stays Nothing until the first
''' AddNew.
''' </summary>
Public Structure sDODrawingSizes
    Public Caption As String
    Public Units As String
    Public Items() As sDODrawingSize

    Public Sub New(inCap As String, inUnits As String)
        Caption = inCap
        Units = inUnits

    End Sub

    ''' <summary>
    ''' The upper bound equals the number of entries because slot 0 is never filled; Items(0..5)
    ''' gives 5.
    ''' </summary>
    Public Function Count() As Integer

        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)  'not zero indexed
        Else
            Count = 0
        End If

    End Function

    ''' <summary>
    ''' The numeric arguments reach the constructor swapped: AddNew("Letter", 8.5, 11.0) stores
    ''' Height 8.5 and Width 11.0, so each built-in entry below ends up with the longer side as
    ''' Width.
    ''' </summary>
    Public Sub AddNew(inCap As String, inH As Double, inW As Double)
        Dim index As Integer


        ' The first call sees Count 0 while Items is Nothing, so it creates Items(0..1) and fills
        ' slot 1.
        index = Count() + 1

        ReDim Preserve Items(index)

        Items(index) = New sDODrawingSize(inCap, inW, inH)


    End Sub

    ''' <summary>
    ''' With inZeroBased the result holds exactly Count captions at 0..Count-1; otherwise it is
    ''' sized 0..Count, captions start at index 1 and slot 0 stays Nothing. Example: 5 sizes give 5
    ''' or 6 elements respectively, and with no sizes the zero-based form is an empty array.
    ''' </summary>
    Public Function Captions(inZeroBased As Boolean) As String()
        Dim cap() As String
        Dim count As Integer
        Dim diff As Integer = 0

        count = Me.Count
        If inZeroBased Then diff = 1

        ReDim cap(count - diff)
        For i As Integer = 1 To count
            cap(i - diff) = Items(i).Caption
        Next

        Captions = cap

    End Function

End Structure

''' <summary>
''' List of size groups; SizesID picks a group by its 1-based position in Items.
''' </summary>
Public Structure sDODrawingSizesList

    Public Items() As sDODrawingSizes
    Public SizesID As Integer

    ''' <summary>
    ''' inDef is not read. Fills groups 1 to 4 in order; the With blocks work on the array elements
    ''' themselves, so the sizes land inside Items rather than in a copy.
    ''' </summary>
    Public Sub New(inDef As Double)

        AddNew("in", "Standard")
        With Items(1)
            .AddNew("Letter", 8.5, 11.0)
            .AddNew("Folio", 8.5, 13.0)
            .AddNew("Legal", 8.5, 14.0)
            .AddNew("Tabloid", 11.0, 17.0)
            ' Each group ends with a "Custom" entry that starts with the same dimensions as the
            ' size just above it.
            .AddNew("Custom", 11.0, 17.0)
        End With

        AddNew("mm", "Metric (ISO)")
        With Items(2)
            .AddNew("A4", 210.0, 297.0)
            .AddNew("A3", 297.0, 420.0)
            .AddNew("A2", 420.0, 594.0)
            .AddNew("A1", 594.0, 841.0)
            .AddNew("A0", 841.0, 1189.0)
            .AddNew("Custom", 841.0, 1189.0)
        End With

        AddNew("in", "ANSI Engineering")
        With Items(3)
            .AddNew("A", 8.5, 11.0)
            .AddNew("B", 11.0, 17.0)
            .AddNew("C", 17.0, 22.0)
            .AddNew("D", 22.0, 34.0)
            .AddNew("E", 34.0, 44.0)
            .AddNew("Custom", 34.0, 44.0)
        End With

        AddNew("in", "ANSI Architectural")
        With Items(4)
            .AddNew("A", 9.0, 12.0)
            .AddNew("B", 12.0, 18.0)
            .AddNew("C", 18.0, 24.0)
            .AddNew("D", 24.0, 36.0)
            .AddNew("E", 36.0, 48.0)
            .AddNew("E1", 30.0, 42.0)
            .AddNew("Custom", 30.0, 42.0)
        End With

        ' Default selection is group 3, "ANSI Engineering".
        SizesID = 3


    End Sub

    'Public Methods---------------------------------------------------------------------------
    Public Function Count() As Integer

        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)  'not zero indexed
        Else
            Count = 0
        End If

    End Function

    ''' <summary>
    ''' Out-of-range indexes are ignored: Get returns an empty group (Caption, Units and Items all
    ''' Nothing) and Set changes nothing.
    ''' </summary>
    Default Public Property Item(Index As Integer) As sDODrawingSizes
        Get
            If Index > 0 And Index <= Count() Then

                Item = Items(Index)
            End If

        End Get
        Set(value As sDODrawingSizes)
            If Index > 0 And Index <= Count() Then

                Items(Index) = value
            End If
        End Set

    End Property

    Public Sub AddNew(inUnits As String, inCap As String)
        Dim index As Integer


        index = Count() + 1

        ReDim Preserve Items(index)

        Items(index) = New sDODrawingSizes(inCap, inUnits)


    End Sub

    Public Function Captions(inZeroBased As Boolean) As String()
        Dim cap() As String
        Dim count As Integer
        Dim diff As Integer = 0

        count = Me.Count
        If inZeroBased Then diff = 1

        ReDim cap(count - diff)
        For i As Integer = 1 To count
            cap(i - diff) = Items(i).Caption
        Next

        Captions = cap

    End Function


    ''' <summary>
    ''' Neither index is range-checked; both are the same 1-based positions used by Item and
    ''' Captions.
    ''' </summary>
    Public Function GetDrawingSize(inSizesID As Integer, inSizeID As Integer) As sDODrawingSize


        GetDrawingSize = Items(inSizesID).Items(inSizeID)

    End Function


    Public Function GetDrawingWidth(inSizesID As Integer, inSizeID As Integer) As Double

        ' Only a group whose Units is "mm" (case-insensitive under Option Compare Text) is divided
        ' by 25.4 into inches; A4 stores Width 297, giving about 11.69. Other units pass through
        ' unchanged.
        If Items(inSizesID).Units = "mm" Then
            GetDrawingWidth = Items(inSizesID).Items(inSizeID).Width / (25.4)
        Else
            GetDrawingWidth = Items(inSizesID).Items(inSizeID).Width
        End If

    End Function

    Public Function GetDrawingHeight(inSizesID As Integer, inSizeID As Integer) As Double

        If Items(inSizesID).Units = "mm" Then
            GetDrawingHeight = Items(inSizesID).Items(inSizeID).Height / (25.4)
        Else
            GetDrawingHeight = Items(inSizesID).Items(inSizeID).Height
        End If


    End Function

    Public Function GetCurrentWidth() As Double

    End Function

    Public Function GetCurrentHeight() As Double

    End Function

    ''' <summary>
    ''' Multiplier from the active group's units to inches. The active group is
    ''' cAppDet.PrefMain.Drg.Setup.DrgSizesID looked up in cAppDet.DrgSizes, not SizesID or Items of
    ''' this instance. A "mm" group gives 1/25.4, so 100 mm becomes about 3.94. An id outside that
    ''' list yields an empty group whose Units matches no case, giving 1.0.
    ''' </summary>
    Public Function UnitFactor() As Double
        Dim id As Integer = cAppDet.PrefMain.Drg.Setup.DrgSizesID
        Dim unit As String = cAppDet.DrgSizes.Item(id).Units


        Select Case unit
            Case "mm"
                UnitFactor = 1 / 25.4
            Case "m"
                UnitFactor = 39.37
            Case "in"
                UnitFactor = 1.0
            Case "ft"
                UnitFactor = 12.0
            Case "cm"
                UnitFactor = 1 / 2.54
            Case Else
                UnitFactor = 1.0
        End Select

    End Function

    ''' <summary>
    ''' Returns 1 for "mm" and "cm" and 2 for every other unit, using the same global lookup as
    ''' UnitFactor.
    ''' </summary>
    Public Function SigniDigits() As Integer
        Dim id As Integer = cAppDet.PrefMain.Drg.Setup.DrgSizesID
        Dim unit As String = cAppDet.DrgSizes.Item(id).Units

        Select Case unit
            Case "mm"
                SigniDigits = 1
            Case "m"
                SigniDigits = 2
            Case "in"
                SigniDigits = 2
            Case "ft"
                SigniDigits = 2
            Case "cm"
                SigniDigits = 1
            Case Else
                SigniDigits = 2
        End Select

    End Function

    ''' <summary>
    ''' Rounded counterpart of UnitFactor: a "mm" group gives 1/25, so 100 mm becomes 4.0 here
    ''' instead of about 3.94.
    ''' </summary>
    Public Function ApproxUnitFactor() As Double
        Dim id As Integer = cAppDet.PrefMain.Drg.Setup.DrgSizesID
        Dim unit As String = cAppDet.DrgSizes.Item(id).Units


        Select Case unit
            Case "mm"
                ApproxUnitFactor = 1 / 25.0
            Case "m"
                ApproxUnitFactor = 1 / 40.0
            Case "in"
                ApproxUnitFactor = 1.0
            Case "ft"
                ApproxUnitFactor = 12.0
            Case "cm"
                ApproxUnitFactor = 1 / 2.5
            Case Else
                ApproxUnitFactor = 1.0
        End Select

    End Function

    ''' <summary>
    ''' Codes 1 to 4 select group 3 ("ANSI Engineering"); every other code, including 0 and
    ''' negatives, selects group 2 ("Metric (ISO)"). Both positions depend on the group order built
    ''' by the constructor.
    ''' </summary>
    Public Sub InitializeForUnits(inUnitCode As Integer)

        Select Case inUnitCode
            Case 1, 2, 3, 4
                SizesID = 3         'ANSI Engineering
            Case Else
                SizesID = 2          'mm
        End Select

    End Sub

End Structure

Public Structure sDODrawingScale

    Public Caption As String
    Public Factor As Double


    Public Sub New(inCap As String, inFact As Double)
        Caption = inCap
        Factor = inFact
    End Sub

End Structure

''' <summary>
''' Named set of scales. IDName and ScaleType both take inScaleType, ScaleID stays 0 until assigned,
''' and Items uses the same 1-based layout as the size groups.
''' </summary>
Public Structure sDODrawingScales

    Public IDName As String
    Public ScaleType As String
    Public Units As String
    Public ScaleID As Integer
    Public Items() As sDODrawingScale

    Public Sub New(inScaleType As String, inUnits As String)

        IDName = inScaleType
        ScaleType = inScaleType
        Units = inUnits

    End Sub

    'Public Methods---------------------------------------------------------------------------
    Public Function Count() As Integer

        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)  'not zero indexed
        Else
            Count = 0
        End If

    End Function


    Public Sub AddNew(inCap As String, inFact As Double)
        Dim index As Integer

        index = Count() + 1

        ReDim Preserve Items(index)

        Items(index) = New sDODrawingScale(inCap, inFact)


    End Sub

    ''' <summary>
    ''' Same layout as sDODrawingSizes.Captions, but it defaults to the 1-based form with an empty
    ''' slot 0.
    ''' </summary>
    Public Function Captions(Optional isZeroBased As Boolean = False) As String()
        Dim cap() As String
        Dim count As Integer
        Dim diff As Integer = 0

        count = Me.Count
        If isZeroBased Then diff = 1

        ReDim cap(count - diff)
        For i As Integer = 1 To count
            cap(i - diff) = Items(i).Caption
        Next

        Captions = cap

    End Function

End Structure
