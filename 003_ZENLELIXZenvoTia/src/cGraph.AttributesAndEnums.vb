' Supplies the PropertyGrid support for cGraph, along with its option enums and plot-area event
' signatures. A sorter fixes the order in which graph properties are listed, and four attribute
' classes bind category, description, display-name and user-table attributes to cGraph.
' SetAttributes shows or hides the whole group of snap settings based on whether any plot function
' is alive, the snap type, the function-line type and the coloured-dot flag. ConvertTo,
' GetDescriptionList and ConvertFrom work as a set: the integer SnapFunction index appears as
' legend text in a combo box and is turned back into an index, with blank legends shown as "Plot
' Function N". UpdateValues redraws the graph after PlotFunction changes.
Imports System.Runtime.InteropServices.Marshal
Partial Public Class cGraph
    Inherits cModelBase
    '========================================
    'Custom per-class code
    '========================================
#Region "Custom"

    '========================================
    'Class PropertyGrid Property Sorter
    '========================================
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase


        ''' <summary>
        ''' The order is built from lambdas through GetPropertyName rather than string literals, so
        ''' a renamed cGraph property still resolves here; the array index is the listing position.
        ''' </summary>
        Public Sub New()
            ' A bound of 28 gives 29 slots, one for each assignment below. A new entry needs both
            ' a larger bound and its own index, or the assignment throws IndexOutOfRangeException.
            Dim SortOrder(28) As String
            SortOrder(0) = GetPropertyName(Function(Obj As cGraph) Obj.XAxis)
            SortOrder(1) = GetPropertyName(Function(Obj As cGraph) Obj.YAxis)
            SortOrder(2) = GetPropertyName(Function(Obj As cGraph) Obj.PlotFunction)
            SortOrder(3) = GetPropertyName(Function(Obj As cGraph) Obj.Legend)
            SortOrder(4) = GetPropertyName(Function(Obj As cGraph) Obj.Title)
            SortOrder(5) = GetPropertyName(Function(Obj As cGraph) Obj.Annotation)
            SortOrder(6) = GetPropertyName(Function(Obj As cGraph) Obj.BackColor)
            SortOrder(7) = GetPropertyName(Function(Obj As cGraph) Obj.BackColorPlot)
            SortOrder(8) = GetPropertyName(Function(Obj As cGraph) Obj.GridLineColor)
            SortOrder(9) = GetPropertyName(Function(Obj As cGraph) Obj.ShowSecondaryGridLinesWithPrimary)
            SortOrder(10) = GetPropertyName(Function(Obj As cGraph) Obj.Border)
            SortOrder(11) = GetPropertyName(Function(Obj As cGraph) Obj.PlotBorder)
            SortOrder(12) = GetPropertyName(Function(Obj As cGraph) Obj.LegendBorder)
            SortOrder(13) = GetPropertyName(Function(Obj As cGraph) Obj.BorderPixelsWithText)
            SortOrder(14) = GetPropertyName(Function(Obj As cGraph) Obj.BorderPixelsWithoutText)
            SortOrder(15) = GetPropertyName(Function(Obj As cGraph) Obj.SpacePixels)
            SortOrder(16) = GetPropertyName(Function(Obj As cGraph) Obj.SnapType)
            SortOrder(17) = GetPropertyName(Function(Obj As cGraph) Obj.SnapToFunctionLineDirection)
            SortOrder(18) = GetPropertyName(Function(Obj As cGraph) Obj.SnapToFunctionLineType)
            SortOrder(19) = GetPropertyName(Function(Obj As cGraph) Obj.SnapToFunctionLinePointType)
            SortOrder(20) = GetPropertyName(Function(Obj As cGraph) Obj.SnapFunction)
            SortOrder(21) = GetPropertyName(Function(Obj As cGraph) Obj.SnapTolerance)
            SortOrder(22) = GetPropertyName(Function(Obj As cGraph) Obj.SnapColoredDot)
            SortOrder(23) = GetPropertyName(Function(Obj As cGraph) Obj.SnapColoredDotColor)
            SortOrder(24) = GetPropertyName(Function(Obj As cGraph) Obj.SnapColoredDotRadiusPixels)
            SortOrder(25) = GetPropertyName(Function(Obj As cGraph) Obj.MaxMinAxis)
            SortOrder(26) = GetPropertyName(Function(Obj As cGraph) Obj.MaxMinLabelTextExtent)
            SortOrder(27) = GetPropertyName(Function(Obj As cGraph) Obj.CoordinatesLabelTextExtent)
            SortOrder(28) = GetPropertyName(Function(Obj As cGraph) Obj.MouseCrossHairs)

            ' The local array has the same name as the inherited member, so Me is what targets the
            ' member.
            Me.SortOrder = SortOrder

        End Sub


    End Class

    '========================================
    'PropertyGrid Category and Description
    '========================================

    Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        ''' Each nested attribute class overrides MyType to return cGraph, so every base attribute
        ''' class receives the cGraph type.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraph)
            End Get
        End Property

    End Class

    Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraph)
            End Get
        End Property

    End Class

    Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraph)
            End Get
        End Property

    End Class

    Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        ''' <summary>
        ''' RepeatFieldAtTableBreaks defaults to False, and all three arguments pass to the base
        ''' unchanged.
        ''' </summary>
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, _
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGraph)
            End Get
        End Property

    End Class

#End Region

#Region "Type and Enum Declarations"
    ' Note:  Any change in the naming of these enums, or any deletion, rename or insertion of the member
    ' settings may have a global effect in the entire application. Changing the values assigned to
    ' the members will have no effect on the Enum itself. Changes in the values can be made at the
    ' "Constant Declarations" area of this file.
    ' When making any changes on the names on either the Enums or their members make sure all the references
    ' of these Enums validate the changes.  Also, make sure the conditional values in the case/select and
    ' if/ifelse statements are also changed accordingly to validate the changes.


    Public Enum eMarkerShapeType
        ''' <summary>
        ''' Like most enums here, this one starts at 1, so a field of this type left at its default
        ''' of 0 holds no named member.
        ''' </summary>
        <cDescriptionAttribute("Circle")> Circle = 1
        <cDescriptionAttribute("Square")> Square = 2
        <cDescriptionAttribute("Diamond")> Diamond = 3
        <cDescriptionAttribute("Triangle")> Triangle = 4
        <cDescriptionAttribute("X")> X = 5
        <cDescriptionAttribute("Cross")> Cross = 6
    End Enum


    Public Enum eLineType
        <cDescriptionAttribute("Horizontal At Y1 Coordinate")> HorizontalAtY1Coord = 1
        <cDescriptionAttribute("Vertical At X1 Coordinate")> VerticalAtX1Coord = 2
        <cDescriptionAttribute("User")> User = 3
    End Enum

    Public Enum eLineLayer
        <cDescriptionAttribute("Static Layer")> StaticLayer = 1
        <cDescriptionAttribute("Dynamic Layer")> DynamicLayer = 2
    End Enum

    Public Enum eCoordinatesLabelType
        <cDescriptionAttribute("Not Snapped")> NotSnapped = 1
        <cDescriptionAttribute("Snapped")> Snapped = 2
        <cDescriptionAttribute("Max")> Max = 3
        <cDescriptionAttribute("Min")> Min = 4
    End Enum

    Public Enum eCoordinatesLabelTextExtent
        <cDescriptionAttribute("Primary Only")> PrimaryOnly = 1
        <cDescriptionAttribute("Primary and Point Info")> PrimaryAndPointInfo = 2
        <cDescriptionAttribute("Primary and Secondary")> PrimaryAndSecondary = 3
        <cDescriptionAttribute("Primary, Secondary and Point Info")> PrimaryAndSecondaryAndPointInfo = 4
    End Enum

    ''' <summary>
    ''' None = 0 makes the language default of a field of this type equal to None, which is not true
    ''' of the enums that start at 1.
    ''' </summary>
    Public Enum eMouseCrossHairType
        <cDescriptionAttribute("None")> None = 0
        <cDescriptionAttribute("Horizontal")> Horizontal = 1
        <cDescriptionAttribute("Vertical")> Vertical = 2
        <cDescriptionAttribute("Both")> Both = 3
    End Enum

    ''' <summary>
    ''' SetAttributes reads this value: None hides tolerance and dot settings, ToPoints hides the
    ''' function-line settings, and ToPlotFunctionLine shows them.
    ''' </summary>
    Public Enum eSnapType
        <cDescriptionAttribute("None")> None = 0
        <cDescriptionAttribute("To Points")> ToPoints = 1
        <cDescriptionAttribute("To Plot Function Line")> ToPlotFunctionLine = 2
    End Enum
    Public Enum eMaxMinAxis
        <cDescriptionAttribute("X Axis")> X = 1
        <cDescriptionAttribute("Y Axis")> Y = 2
    End Enum
    Public Enum eSnapToFunctionLineDirection
        <cDescriptionAttribute("Horizontal")> Horizontal = 1
        <cDescriptionAttribute("Vertical")> Vertical = 2
    End Enum
    Public Enum eSnapToFunctionLineType
        <cDescriptionAttribute("Function Line Only")> LineOnly = 1
        <cDescriptionAttribute("Line and Points")> LineAndPoints = 2
    End Enum
    Public Enum eSnapToFunctionLinePointType
        <cDescriptionAttribute("To Mouse Crosshair")> ToMouseCrosshair = 1
        <cDescriptionAttribute("To Mouse Cursor")> ToMouseCursor = 2
    End Enum
    Public Enum eAnnotationDragItemType
        <cDescriptionAttribute("None")> None = 0
        <cDescriptionAttribute("Free End")> FreeEnd = 1
        <cDescriptionAttribute("Text")> Text = 2
    End Enum

#End Region


#Region "Classes"

    '========================================
    'Classes
    '========================================

#End Region

#Region "Event Declarations"

    ''' <summary>
    ''' Plot coordinates arrive as Double values, while the secondary-axis values arrive as
    ''' preformatted strings.
    ''' </summary>
    Public Delegate Sub PlotArea_MouseDownEventHandler(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String)
    Public Delegate Sub PlotArea_MouseEnterEventHandler(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String)
    Public Delegate Sub PlotArea_MouseLeaveEventHandler(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String)
    Public Delegate Sub PlotArea_MouseMoveEventHandler(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String)
    Public Delegate Sub PlotArea_MouseUpEventHandler(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String)
    ''' <summary>
    ''' Unlike the mouse delegates, this one has no sender parameter.
    ''' </summary>
    Public Delegate Sub PlotArea_ZoomStatusChangedEventHandler(ByVal IsZoomed As Boolean)
#End Region


#Region "Graph Member Variable Declarations"
    '========================================
    'Member variables
    '========================================

#End Region


#Region "Graph Property Declaration"

#Region "Non-Editor browsable properties"

#End Region

#Region "Editor Browsable Properties"


#End Region

#End Region

#Region "Graph Property Procedures"


#Region "Editor Browsable Autos"
    '========================================
    'Editor Browsable Autos
    '========================================

#End Region

#End Region
#Region "Graph Method Procedures"

#Region "Graph Attributes and Properties Methods"

    ''' <summary>
    ''' After the base call, this decides which snap properties the grid shows. An empty
    ''' PropertyName means a full refresh. A change to SnapType, SnapToFunctionLineType,
    ''' SnapColoredDot or PlotFunction also re-runs the block, since each of these can change which
    ''' other snap properties apply.
    ''' </summary>
    Public Overrides Sub SetAttributes(Optional PropertyName As String = "", Optional setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)

        Dim EnableSnap As Boolean = False
        ' Or does not short-circuit, so ContainsProperty is called even when PropertyName is
        ' empty.
        If PropertyName = "" Or ContainsProperty(PropertyName, Function(Obj As cGraph) Obj.SnapType) Then
            EnableSnap = True
        End If
        If ContainsProperty(PropertyName, Function(Obj As cGraph) Obj.SnapToFunctionLineType) Then
            EnableSnap = True
        End If
        If ContainsProperty(PropertyName, Function(Obj As cGraph) Obj.SnapColoredDot) Then
            EnableSnap = True
        End If

        ' PlotFunction is listed here because whether any function is alive decides whether the
        ' snap group is shown at all.
        If EnableSnap Or PropertyName = "" Or ContainsProperty(PropertyName, Function(Obj As cGraph) Obj.PlotFunction) Then
            If m_PlotFunction.HasAnyAlive Then
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapType, True)
                ' A SnapType value outside the enum matches neither branch, which leaves the four
                ' function-line properties as they were.
                Select Case m_SnapType
                    Case eSnapType.None, eSnapType.ToPoints
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineDirection, False)
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineType, False)
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLinePointType, False)
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapFunction, False)
                    Case eSnapType.ToPlotFunctionLine
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineDirection, True)
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineType, True)
                        ' The point type only matters when points are snapped too, so it appears
                        ' only for LineAndPoints.
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLinePointType, (m_SnapToFunctionLineType = eSnapToFunctionLineType.LineAndPoints))
                        ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapFunction, True)
                End Select
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapTolerance, Not (m_SnapType = eSnapType.None))
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDot, Not (m_SnapType = eSnapType.None))
                ' Example: SnapType = ToPoints and SnapColoredDot = False shows tolerance and the
                ' dot checkbox, but hides colour and radius, because And on Booleans is a logical
                ' and.
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDotColor, Not (m_SnapType = eSnapType.None) And m_SnapColoredDot)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDotRadiusPixels, Not (m_SnapType = eSnapType.None) And m_SnapColoredDot)
            Else
                ' With no alive plot function there is nothing to snap to, so all nine snap
                ' properties are hidden whatever their stored values.
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapType, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineDirection, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLineType, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapToFunctionLinePointType, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapFunction, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapTolerance, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDot, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDotColor, False)
                ModifyAttributeBrowsable(Function(Obj As cGraph) Obj.SnapColoredDotRadiusPixels, False)
            End If
        End If


    End Sub


    ''' <summary>
    ''' Only PropertyName is passed to the base, and a change to PlotFunction triggers an immediate
    ''' DrawNow with both flags True.
    ''' </summary>
    Public Overrides Sub UpdateValues(Optional PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName)


        If ContainsProperty(PropertyName, Function(Obj As cGraph) Obj.PlotFunction) Then
            DrawNow(True, True)
        End If

    End Sub


    ''' <summary>
    ''' For SnapFunction the stored integer index becomes display text, and the base result is
    ''' computed but ignored. Example: ID 2 with a whitespace-only legend gives "Plot Function 2",
    ''' the same name GetDescriptionList produces.
    ''' </summary>
    Public Overrides Function ConvertTo(PropertyName As String, PropertyValue As Object, ConvertUnits As Boolean, ShowFormatted As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        Dim Value As Object

        Value = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)

        If ContainsProperty(PropertyName, Function(obj As ZENLELIX.ZenvoTia.cGraph) obj.SnapFunction) Then

            Dim TempValue As String
            ' PropertyValue must convert to an Integer that is a valid index into PlotFunction.
            Dim ID As Integer = CInt(PropertyValue)
            TempValue = Me.PlotFunction(ID).LegendText
            If Trim(TempValue) = "" Then
                TempValue = "Plot Function" & Space(1) & ID
            End If
            Return TempValue

        Else
            Return Value
        End If

    End Function

    ''' <summary>
    ''' Reverses ConvertTo for SnapFunction, turning combo text back into a collection index. Other
    ''' properties return the base result.
    ''' </summary>
    Public Overrides Function ConvertFrom(PropertyName As String, Value As Object, ConvertUnits As Boolean, Optional MyUnitsType As cDisplayUnit.eType = Nothing, Optional MyEnumType As System.Type = Nothing) As Object
        Dim Returnvalue As Object
        Dim Num As Integer
        Dim LegendText As String

        Returnvalue = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

        Num = -1
        ' Value is assigned to a String through implicit conversion, so this runs before the
        ' SnapFunction check for every property.
        LegendText = Value
        If ContainsProperty(PropertyName, Function(obj As ZENLELIX.ZenvoTia.cGraph) obj.SnapFunction) Then
            ' The first case-insensitive legend match in collection order wins, so two functions
            ' with the same legend resolve to the lower index.
            For Count = 0 To PlotFunction.Count - 1
                If StrComp(LegendText, PlotFunction(Count).LegendText, CompareMethod.Text) = 0 Then
                    Num = Count
                    Exit For
                End If
            Next
            If Num = -1 Then
                ' Fallback for generated names. For "Plot Function 3", characters 0 to 12 match,
                ' character 13 is the space, and Substring(14) gives "3", so Num = 3. This path
                ' expects text of at least 14 characters.
                If StrComp(LegendText.Substring(0, 13), "Plot Function", CompareMethod.Text) = 0 Then
                    Num = CInt(LegendText.Substring(14, LegendText.Length - 14))
                End If
            End If

            ' Gives -1 when the text matches neither a legend nor the generated pattern.
            Return Num
        End If

        Return Returnvalue

    End Function

    ''' <summary>
    ''' Fills the SnapFunction combo with the legend text of each alive plot function. Dead
    ''' functions are left out, and selections map back to indices through ConvertFrom by text, not
    ''' by list position.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)

        If ContainsProperty(PropertyName, Function(obj As ZENLELIX.ZenvoTia.cGraph) obj.SnapFunction) Then
            ' No sorting, so entries stay in collection order.
            SortType = cComboBoxEditor.eSortType.None
            If PlotFunction.Count = 0 Then
                ' An empty collection gives Nothing rather than a zero-length array.
                DescriptionList = Nothing
                Exit Sub
            End If
            ' j counts only the alive functions, so the list holds them in collection order with
            ' no gaps. A blank legend is named from its index in the collection, as ConvertTo and
            ' ConvertFrom expect.
            Dim j As Integer = -1
            ' Sized for every function first and trimmed once the alive count is known.
            ReDim DescriptionList(PlotFunction.Count - 1)
            For Count = 0 To PlotFunction.Count - 1
                If PlotFunction(Count).Alive Then
                    j += 1
                    Dim LegendText As String
                    LegendText = PlotFunction(Count).LegendText
                    Dim TempText As String = Trim(LegendText)
                    If TempText = "" Then
                        LegendText = "Plot Function" & Space(1) & Count
                    End If
                    DescriptionList(j) = LegendText
                End If
            Next
            ' Example: four functions with index 1 dead leaves j = 2, so the array shrinks to
            ' three entries. If none are alive, j = -1 and ReDim Preserve to -1 gives a
            ' zero-length array.
            If Not (j = PlotFunction.Count - 1) Then
                ReDim Preserve DescriptionList(j)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Keeps m_SnapFunction pointing at an alive function. The current index is kept if it is in
    ''' range and alive; otherwise it moves to the first alive function; otherwise it is 0. Example:
    ''' three functions, m_SnapFunction = 5, function 0 dead and 1 alive gives 1.
    ''' </summary>
    Private Sub CheckSnapFunction()
        Dim FirstOK As Boolean = False
        ' AndAlso checks the range before indexing, so an out-of-range value never reaches
        ' m_PlotFunction(m_SnapFunction).
        If (m_SnapFunction >= 0 And m_SnapFunction < m_PlotFunction.Count) AndAlso m_PlotFunction(m_SnapFunction).Alive Then
            FirstOK = True
        End If

        If Not FirstOK Then
            If m_PlotFunction.HasAnyAlive Then
                For Count = 0 To m_PlotFunction.Count - 1
                    If m_PlotFunction(Count).Alive Then
                        m_SnapFunction = Count
                        Exit For
                    End If
                Next
            Else
                ' With no alive function, 0 is stored even if function 0 is dead or the collection
                ' is empty.
                m_SnapFunction = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces m_PicBox with a new PictureBox of width w and height h. It is not added to any
    ''' control here.
    ''' </summary>
    Public Sub CreatePictureBox(w As Integer, h As Integer)
        m_PicBox = New System.Windows.Forms.PictureBox
        m_PicBox.Height = h
        m_PicBox.Width = w

    End Sub

#End Region


#End Region


End Class
