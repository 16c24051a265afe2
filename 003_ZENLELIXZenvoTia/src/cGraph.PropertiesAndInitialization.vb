' Declares the settings a graph model shows in the property grid and the routines that set them
' up. Most settings are plain fields behind get/set pairs. The child objects and collections
' (title, legend, axes, borders, plot functions, annotations, graph lines, cross hairs) are
' instead stored through AssignProperty from cModelBase. InitializeMeFrom either copies another
' cGraph, building new child objects from the source's, or fills in defaults when no cGraph is
' given. SetContainers then passes every child object back through its property setter, and the
' attributes on each property set its grid visibility, category, display name, converter and
' editor.
Imports System.ComponentModel
Partial Public Class cGraph : Inherits cModelBase

#Region " Properties for this object "

#Region " Properties for grid "
''' <summary>
''' Hidden from the grid; InitializeMeFrom sets it to an empty string for a new graph and copies it
''' from the source graph otherwise.
''' </summary>
<Browsable(False)>
Public Property PropertyGridHeaderCaption() As String
    Get
        Return m_PropertyGridHeaderCaption
    End Get
    Set(ByVal Value As String)
        m_PropertyGridHeaderCaption = Value
    End Set
End Property
#End Region

#Region " Properties for legend and title "
''' <summary>
''' Child objects such as this one are stored through AssignProperty rather than a direct field
''' write, and SetContainers re-runs this setter with the current field, so a change to how the
''' title is stored has to suit both paths.
''' </summary>
<cDescription("Sets title properties"), cCategory("Legend and Title\8"), Browsable(True), cDisplayName("Title")>
Public Property Title As cGraphLabel
    Get
        Return m_Title
    End Get
    Set(ByVal value As cGraphLabel)
        AssignProperty(m_Title, value)
    End Set
End Property

''' <summary>
''' A new graph gets a fresh cGraphLegend whose Visible is then set to False in InitializeMeFrom, so
''' new graphs start with the legend hidden.
''' </summary>
<cDisplayName("Legend"), cCategory("Legend and Title\8"), Browsable(True), cDescription("Sets legend properties.")>
Public Property Legend As cGraphLegend
    Get
        Return m_Legend
    End Get
    Set(ByVal Value As cGraphLegend)
        AssignProperty(m_Legend, Value)
    End Set
End Property

#End Region

#Region " Properties for axes "
''' <summary>
''' For a new graph both axes are created with 16-point bold Arial for the primary and the secondary
''' axis label; a copied graph gets a new cGraphAxis built from the source's axis.
''' </summary>
<cDisplayName("Axis Properties - Horizontal"), cCategory("Plot Axes\10"), Browsable(True), cDescription("Sets horizontal axis properties.")>
Public Property XAxis As cGraphAxis
    Get
        Return m_XAxis
    End Get
    Set(ByVal Value As cGraphAxis)
        AssignProperty(m_XAxis, Value)
    End Set
End Property

''' <summary>
''' Same storage and copy rules as XAxis; each branch of InitializeMeFrom creates two separate
''' cGraphAxis objects, so the two axes are not one shared instance.
''' </summary>
<cDisplayName("Axis Properties - Vertical"), cCategory("Plot Axes\10"), Browsable(True), cDescription("Sets vertical axis properties.")>
Public Property YAxis As cGraphAxis
    Get
        Return m_YAxis
    End Get
    Set(ByVal Value As cGraphAxis)
        AssignProperty(m_YAxis, Value)
    End Set
End Property
#End Region

#Region " Properties for functions "
''' <summary>
''' This collection also bounds SnapFunction, whose setter reads its Count; replacing or emptying it
''' changes the clamp applied to later SnapFunction assignments, but a value already stored is not
''' re-clamped.
''' </summary>
<cDisplayName("Plot Function"), cCategory("Plot Functions\9"), Browsable(True), cDescription("Sets plot function data."),
        cUnit(cDisplayUnit.eType.Text), Editor(GetType(cGraphPlotFunctionEditor), GetType(System.Drawing.Design.UITypeEditor)), TypeConverter(GetType(cGraphPlotFunctionConverter))>
Public Property PlotFunction As cGraphPlotFunctionCollection
    Get
        Return m_PlotFunction
    End Get
    Set(ByVal Value As cGraphPlotFunctionCollection)
        AssignProperty(m_PlotFunction, Value)
    End Set
End Property
#End Region

#Region " Properties for annotation "
''' <summary>
''' A new graph gives this collection the form caption "Graph Annotations"; a copied graph gets a
''' new collection object built from the source's collection.
''' </summary>
<cDisplayName("Annotation"), cCategory("Annotations\7"), Browsable(True), cDescription("Sets annotation data."),
        cUnit(cDisplayUnit.eType.Text), Editor(GetType(cGraphAnnotationEditor), GetType(System.Drawing.Design.UITypeEditor)), TypeConverter(GetType(cGraphAnnotationConverter))>
Public Property Annotation As cGraphAnnotationCollection
    Get
        Return m_Annotation
    End Get
    Set(ByVal Value As cGraphAnnotationCollection)
        AssignProperty(m_Annotation, Value)
    End Set
End Property

''' <summary>
''' Browsable(False) hides it from the grid even though it keeps its editor and converter
''' attributes; InitializeMeFrom still creates or rebuilds it, and SetContainers still routes it
''' through AssignProperty.
''' </summary>
<cDisplayName("Graph Lines"), cCategory("Annotations\7"), Browsable(False), cDescription("Sets graph lines."),
        cUnit(cDisplayUnit.eType.Text), Editor(GetType(cGraphLineEditor), GetType(System.Drawing.Design.UITypeEditor)), TypeConverter(GetType(cGraphLineConverter))>
Public Property GraphLine As cGraphLineCollection
    Get
        Return m_GraphLine
    End Get
    Set(ByVal Value As cGraphLineCollection)
        AssignProperty(m_GraphLine, Value)
    End Set
End Property
#End Region

#Region " Properties for borders "
''' <summary>
''' Each of the three border properties holds its own cGraphBorder; a new graph creates three
''' separate default borders, and a copy builds each from the matching source border.
''' </summary>
<cDescription("Sets border properties."), cCategory("Border Lines\4"), Browsable(True), cDisplayName("Border")>
Public Property Border As cGraphBorder
    Get
        Return m_Border
    End Get
    Set(ByVal Value As cGraphBorder)
        AssignProperty(m_Border, Value)
    End Set
End Property

<cDisplayName("Plot Border"), cCategory("Border Lines\4"), Browsable(True), cDescription("Sets plot area border properties.")>
Public Property PlotBorder As cGraphBorder
    Get
        Return m_PlotBorder
    End Get
    Set(ByVal Value As cGraphBorder)
        AssignProperty(m_PlotBorder, Value)
    End Set
End Property

<cDisplayName("Legend Border"), cCategory("Border Lines\4"), Browsable(True), cDescription("Sets legend area border properties.")>
Public Property LegendBorder As cGraphBorder
    Get
        Return m_LegendBorder
    End Get
    Set(ByVal Value As cGraphBorder)
        AssignProperty(m_LegendBorder, Value)
    End Set
End Property
#End Region

#Region " Properties for grid lines "
''' <summary>
''' Shown as Yes/No through cYesNoTypeConverter; a new graph starts with True.
''' </summary>
<Browsable(True), TypeConverterAttribute(GetType(cYesNoTypeConverter)), cUnit(cDisplayUnit.eType.TextYesNo), cDisplayName("Show Secondary Grids With Primary"), cCategory("Grid Lines\5"),
        cDescription("True if secondary axis grid lines are shown with primary.")>
Public Property ShowSecondaryGridLinesWithPrimary As Boolean
    Get
        Return m_ShowSecondaryGridLinesWithPrimary
    End Get
    Set(ByVal Value As Boolean)
        m_ShowSecondaryGridLinesWithPrimary = Value
    End Set
End Property
#End Region

#Region " Properties for edge space "
''' <summary>
''' The cUnit attribute declares a lower bound of 0 for grid entry, but the setter stores any
''' integer unchanged, including a negative one assigned from code. A new graph uses 5.
''' </summary>
<TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)),
        cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 0)>
<Browsable(True), cDisplayName("Edge Pixels With Text"), cCategory("Edge Spaces\3"), cDescription("Number of clear pixels at edges with text.")>
Public Property BorderPixelsWithText As Integer
    Get
        Return m_BorderPixelsWithText
    End Get
    Set(ByVal Value As Integer)
        m_BorderPixelsWithText = Value
    End Set
End Property

''' <summary>
''' A new graph uses 20 (see the note at its default assignment); grid bound and unchecked setter
''' work as for BorderPixelsWithText.
''' </summary>
<TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)),
        cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 0)>
<Browsable(True), cDisplayName("Edge Pixels Without Text"), cCategory("Edge Spaces\3"), cDescription("Number of clear pixels at edges without text.")>
Public Property BorderPixelsWithoutText As Integer
    Get
        Return m_BorderPixelsWithoutText
    End Get
    Set(ByVal Value As Integer)
        m_BorderPixelsWithoutText = Value
    End Set
End Property

''' <summary>
''' A new graph uses 5; the setter stores the value without checks, like the two edge-pixel
''' properties.
''' </summary>
<TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)),
        cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 0)>
<Browsable(True), cDisplayName("Space Pixels"), cCategory("Edge Spaces\3"), cDescription("Number of clear pixels at internal spaces.")>
Public Property SpacePixels As Integer
    Get
        Return m_SpacePixels
    End Get
    Set(ByVal Value As Integer)
        m_SpacePixels = Value
    End Set
End Property
#End Region

#Region " Properties for snap "

#Region " Snap mode "
''' <summary>
''' A new graph snaps to points; this and the other snap-mode enums are shown through
''' cEnumTypeConverter.
''' </summary>
<cDisplayName("Snap Type"), cCategory("Snap\1"), cDescription("Sets the snap type."), TypeConverterAttribute(GetType(cEnumTypeConverter)), Browsable(True),
        cUnit(cDisplayUnit.eType.Text), [ReadOnly](False)> _
Public Property SnapType() As eSnapType
    Get
        Return m_SnapType
    End Get
    Set(ByVal Value As eSnapType)
        m_SnapType = Value
    End Set
End Property

''' <summary>
''' A new graph uses Vertical.
''' </summary>
<cDescription("Sets the mouse crosshair direction to which a snap to function line occurs."), cUnit(cDisplayUnit.eType.Text), cCategory("Snap\1"),
TypeConverter(GetType(cEnumTypeConverter)), [ReadOnly](False), Browsable(True), cDisplayName("Function Line Snap Direction")>
Public Property SnapToFunctionLineDirection() As eSnapToFunctionLineDirection
    Get
        Return m_SnapToFunctionLineDirection
    End Get
    Set(ByVal Value As eSnapToFunctionLineDirection)
        m_SnapToFunctionLineDirection = Value
    End Set
End Property

''' <summary>
''' A new graph uses LineOnly.
''' </summary>
<cDescription("Sets whether the snap is to the function line only or to the function line and also the function points."), cUnit(cDisplayUnit.eType.Text),
       cDisplayName("Function Line Snap Type"), TypeConverter(GetType(cEnumTypeConverter)), cCategory("Snap\1"), [ReadOnly](False), Browsable(True)>
Public Property SnapToFunctionLineType() As eSnapToFunctionLineType
    Get
        Return m_SnapToFunctionLineType
    End Get
    Set(ByVal Value As eSnapToFunctionLineType)
        m_SnapToFunctionLineType = Value
    End Set
End Property

''' <summary>
''' A new graph uses ToMouseCrosshair.
''' </summary>
<cDescription("Sets whether the snap to function line points occurs when the mouse crosshair crosses the point or when the mouse cursor nears the point."),
     cUnit(cDisplayUnit.eType.Text), cCategory("Snap\1"), Browsable(True), cDisplayName("Function Line Point Snap Type"), TypeConverter(GetType(cEnumTypeConverter)),
        [ReadOnly](False)>
Public Property SnapToFunctionLinePointType() As eSnapToFunctionLinePointType
    Get
        Return m_SnapToFunctionLinePointType
    End Get
    Set(ByVal Value As eSnapToFunctionLinePointType)
        m_SnapToFunctionLinePointType = Value
    End Set
End Property

'This works because the caption of the plot function is its number (SnapFunctionPropertyName)
'  which is a number + 1 (it starts at 1).
<cDescription("The function snapped to when the snap type is to snap to a function line."), cDisplayName("Snap To This Function"),
        [ReadOnly](False), Browsable(True), cCategory("Snap\1"), Editor(GetType(cComboBoxEditor), GetType(System.Drawing.Design.UITypeEditor)),
        cUnit(cDisplayUnit.eType.Text), TypeConverterAttribute(GetType(cComboBoxConverter))>
Public Property SnapFunction() As Integer
    Get
        Return m_SnapFunction
    End Get
    Set(ByVal Value As Integer)
        'Function snaping to must be a current function.
        If Value > m_PlotFunction.Count - 1 Then
            ' Only the upper end is clamped: with 3 plot functions, 5 becomes 2; with an empty
            ' collection any non-negative value becomes -1, and negative inputs pass through
            ' unchanged. Because Count is read here, m_PlotFunction must not be Nothing when this
            ' setter runs.
            Value = m_PlotFunction.Count - 1
        End If
        m_SnapFunction = Value
    End Set
End Property
#End Region

''' <summary>
''' A new graph uses 8 pixels; as with the edge pixels, the 0 lower bound is declared for the grid
''' only and the setter does not check it.
''' </summary>
<TypeConverter(GetType(cGlobalConverter)), cDisplayName("Snap Tolerance"), cCategory("Snap\1"), cDescription("When the mouse is within this many pixels of a plot function point, it snaps to the point."),
 Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 0), Browsable(True)>
Public Property SnapTolerance() As Integer
    Get
        Return m_SnapTolerance
    End Get
    Set(ByVal Value As Integer)
        m_SnapTolerance = Value
    End Set
End Property

''' <summary>
''' A new graph starts without the dot.
''' </summary>
<cDescription("Toggles the option to show a colored dot at the snap point."), cUnit(cDisplayUnit.eType.TextYesNo), TypeConverter(GetType(cYesNoTypeConverter)),
        cDisplayName("Show Colored Dot at Snap"), cCategory("Snap\1"), Browsable(True)>
Public Property SnapColoredDot() As Boolean
    Get
        Return m_SnapColoredDot
    End Get
    Set(ByVal Value As Boolean)
        m_SnapColoredDot = Value
    End Set
End Property

''' <summary>
''' A new graph uses Color.Red.
''' </summary>
<cDescription("Sets the color of the colored dot used to show a snap."), cCategory("Snap\1"), cDisplayName("Snap Colored Dot Color"), Browsable(True),
        cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0R)>
Public Property SnapColoredDotColor() As Color
    Get
        Return m_SnapColoredDotColor
    End Get
    Set(ByVal Value As Color)
        m_SnapColoredDotColor = Value
    End Set
End Property

''' <summary>
''' A new graph uses a radius of 4 pixels.
''' </summary>
<cCategory("Snap\1"), TypeConverter(GetType(cGlobalConverter)), Editor(GetType(cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor)), Browsable(True),
        cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 1), cDisplayName("Snap Colored Dot Radius in Pixels"),
        cDescription("Radius of the colored snap dot in pixels.")>
Public Property SnapColoredDotRadiusPixels() As Integer
    Get
        Return m_SnapColoredDotRadiusPixels
    End Get
    Set(ByVal Value As Integer)
        m_SnapColoredDotRadiusPixels = Value
    End Set
End Property

#End Region

#Region " Properties for text extent "
''' <summary>
''' This and MaxMinLabelTextExtent share the enum eCoordinatesLabelTextExtent but start differently
''' in a new graph: PrimaryAndSecondaryAndPointInfo here, PrimaryAndPointInfo for max/min. All three
''' text-extent settings are hidden from the grid.
''' </summary>
<Browsable(False), cDescription("Controls the amount of text shown as the mouse moves around the plot."), TypeConverter(GetType(cEnumTypeConverter)),
        cDisplayName("Mouse Coordinates Text Extent"), cCategory("Text Extent\0")>
Public Property CoordinatesLabelTextExtent() As eCoordinatesLabelTextExtent
    Get
        Return m_CoordinatesLabelTextExtent
    End Get
    Set(ByVal Value As eCoordinatesLabelTextExtent)
        m_CoordinatesLabelTextExtent = Value
    End Set
End Property

<Browsable(False), cDisplayName("Max/Min Text Extent"), cCategory("Text Extent\0"), TypeConverter(GetType(cEnumTypeConverter)), cDescription("Controls the amount of text shown in the max/min text.")>
Public Property MaxMinLabelTextExtent() As eCoordinatesLabelTextExtent
    Get
        Return m_MaxMinLabelTextExtent
    End Get
    Set(ByVal Value As eCoordinatesLabelTextExtent)
        m_MaxMinLabelTextExtent = Value
    End Set
End Property

''' <summary>
''' A new graph bases the values on the Y axis.
''' </summary>
<Browsable(False), cDisplayName("Max/Min Text Extent"), cCategory("Text Extent\0"), cDescription("Indicates on which axis the displayed maximum and minimum values are based."), TypeConverter(GetType(cEnumTypeConverter))>
Public Property MaxMinAxis() As eMaxMinAxis
    Get
        Return m_MaxMinAxis
    End Get
    Set(ByVal Value As eMaxMinAxis)
        m_MaxMinAxis = Value
    End Set
End Property
#End Region

#Region " Properties for background colors "
''' <summary>
''' A new graph uses LightGray, and GridLineColor is set from this value in that branch.
''' </summary>
<Browsable(True), cDisplayName("Background Color"), cCategory("Background Colors\6"), cDescription("Sets the overall graph area background color."), cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0R)>
Public Property BackColor As Color
    Get
        Return m_BackColor
    End Get
    Set(ByVal Value As Color)
        m_BackColor = Value
    End Set
End Property

''' <summary>
''' A new graph uses White.
''' </summary>
<cDisplayName("Plot Area Background Color"), cCategory("Background Colors\6"), cDescription("Sets the plot area background color (also applies to legend area)."), Browsable(True),
        cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0R)>
Public Property BackColorPlot As Color
    Get
        Return m_BackColorPlot
    End Get
    Set(ByVal Value As Color)
        m_BackColorPlot = Value
    End Set
End Property
#End Region

#Region " Properties for grid lines "
''' <summary>
''' For a new graph this is set equal to BackColor, so grid lines start out in the same LightGray as
''' the background until changed.
''' </summary>
<cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0R), cDescription("Sets the plot grid line color."), Browsable(True), cDisplayName("Grid Line Color"), cCategory("Grid Lines\5")>
Public Property GridLineColor As Color
    Get
        Return m_GridLineColor
    End Get
    Set(ByVal Value As Color)
        m_GridLineColor = Value
    End Set
End Property
#End Region

#Region " Properties for mouse cross hairs "
''' <summary>
''' Reads and writes slot 0 of m_GraphCrossHairCollection, so that collection must exist and hold at
''' least one item. A new graph adds one, while a copied graph has one only when the source
''' collection was non-empty. Setting replaces that item and does not add a second one.
''' </summary>
<Browsable(True), cDisplayName("Mouse Cross hairs"), cDescription("Sets mouse cross hair properties.  The cross hairs are visisble when the mouse is in the graph plot area."), cCategory("Cross Hairs\2")>
Public Property MouseCrossHairs() As cGraphCrossHairs
    Get
        Return m_GraphCrossHairCollection(0)
    End Get
    Set(ByVal Value As cGraphCrossHairs)
        m_GraphCrossHairCollection.Item(0) = Value
    End Set
End Property
#End Region

#Region " Properties not shown in property grid "
''' <summary>
''' Private, and used here only by SetContainers, so that m_SavedAnnotation passes through
''' AssignProperty like the public child objects.
''' </summary>
<Browsable(False)>
Private Property SavedAnnotation() As cGraphAnnotation
    Get
        Return m_SavedAnnotation
    End Get
    Set(ByVal Value As cGraphAnnotation)
        AssignProperty(m_SavedAnnotation, Value)
    End Set
End Property

''' <summary>
''' Private for the same reason; SetContainers re-assigns the whole collection here, while
''' MouseCrossHairs reaches only its first item.
''' </summary>
<Browsable(False)>
Private Property GraphCrossHairCollection() As cGraphCrossHairCollection
    Get
        Return m_GraphCrossHairCollection
    End Get
    Set(ByVal Value As cGraphCrossHairCollection)
        AssignProperty(m_GraphCrossHairCollection, Value)
    End Set
End Property

''' <summary>
''' A new graph starts with True.
''' </summary>
<Browsable(False)>
Public Property PropertyGridOKToShow() As Boolean
    Get
        Return m_PropertyGridOKToShow
    End Get
    Set(ByVal Value As Boolean)
        m_PropertyGridOKToShow = Value
    End Set
End Property

''' <summary>
''' Mouse and zoom events both start inactive in a new graph, while ZoomAndPanAllowed starts True;
''' all are copied from a source graph.
''' </summary>
<Browsable(False)>
Public Property MouseEventsActive() As Boolean
    Get
        Return m_MouseEventsActive
    End Get
    Set(ByVal Value As Boolean)
        m_MouseEventsActive = Value
    End Set
End Property

<Browsable(False)>
Public Property ZoomEventsActive() As Boolean
    Get
        Return m_ZoomEventsActive
    End Get
    Set(ByVal Value As Boolean)
        m_ZoomEventsActive = Value
    End Set
End Property

<Browsable(False)>
Public Property ZoomAndPanAllowed() As Boolean
    Get
        Return m_ZoomAndPanAllowed
    End Get
    Set(ByVal Value As Boolean)
        m_ZoomAndPanAllowed = Value
    End Set
End Property

''' <summary>
''' No setter; in this file only InitializeMeFrom writes m_SavedPlotRectangle, copying it from the
''' source graph.
''' </summary>
<Browsable(False)>
Public ReadOnly Property SavedPlotRectangle() As Rectangle
    Get
        Return m_SavedPlotRectangle
    End Get
End Property

''' <summary>
''' The four saved axis extents follow the same rule: read-only, and in this file only copied from a
''' source graph.
''' </summary>
<Browsable(False)>
Public ReadOnly Property SavedStartX() As Double
    Get
        Return m_SavedStartX
    End Get
End Property

<Browsable(False)>
Public ReadOnly Property SavedEndX() As Double
    Get
        Return m_SavedEndX
    End Get
End Property

<Browsable(False)>
Public ReadOnly Property SavedStartY() As Double
    Get
        Return m_SavedStartY
    End Get
End Property

<Browsable(False)>
Public ReadOnly Property SavedEndY() As Double
    Get
        Return m_SavedEndY
    End Get
End Property

'Legend rectangle for saved rectangle.
<Browsable(False)>
Public ReadOnly Property SavedLegendRectangle() As Rectangle
    Get
        Return m_SavedLegendRectangle
    End Get
End Property

'This is the required width in pixels for legend to fit text vertically without scroll bar.
<Browsable(False)>
Public ReadOnly Property RequiredLegendWidthToFitTextInPixels() As Integer
    Get
        ' A new graph starts at 0; a copy takes the source's value.
        Return m_RequiredLegendWidthToFitTextInPixels
    End Get
End Property

#End Region

#End Region

#Region " Methods for this object "
''' <summary>
''' Runs the base initialization first, then takes one of two branches: if value is a cGraph its
''' settings are copied, otherwise every graph default is set. In both cases the saved form, picture
''' box and label references are cleared and the expanded-form flag reset afterwards, so an
''' initialized graph never carries those references over from a source.
''' </summary>
Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    ' isNew stays True both for Nothing and for a value that TryCast cannot turn into a cGraph,
    ' such as another cModelBase type, so such input gets full defaults rather than a partial
    ' copy.
    Dim isNew As Boolean = True
    If value IsNot Nothing Then
        Dim v As cGraph = TryCast(value, cGraph)
        If (v IsNot Nothing) Then
            isNew = False
            'Generals
            m_PropertyGridHeaderCaption = v.m_PropertyGridHeaderCaption
            ' Each reference member is first taken from the source and then, if not Nothing,
            ' replaced by a new object from that type's copy constructor. A Nothing in the source
            ' stays Nothing here, and the source's own instance is not kept.
            m_Title = v.m_Title
            If m_Title IsNot Nothing Then
                m_Title = New cGraphLabel(m_Title)
            End If
            m_Legend = v.m_Legend
            If m_Legend IsNot Nothing Then
                m_Legend = New cGraphLegend(m_Legend)
            End If
            m_XAxis = v.m_XAxis
            If m_XAxis IsNot Nothing Then
                m_XAxis = New cGraphAxis(m_XAxis)
            End If
            m_YAxis = v.m_YAxis
            If m_YAxis IsNot Nothing Then
                m_YAxis = New cGraphAxis(m_YAxis)
            End If
            m_PlotFunction = v.m_PlotFunction
            If m_PlotFunction IsNot Nothing Then
                m_PlotFunction = New cGraphPlotFunctionCollection(m_PlotFunction)
            End If
            m_Border = v.m_Border
            If m_Border IsNot Nothing Then
                m_Border = New cGraphBorder(m_Border)
            End If
            m_PlotBorder = v.m_PlotBorder
            If m_PlotBorder IsNot Nothing Then
                m_PlotBorder = New cGraphBorder(m_PlotBorder)
            End If
            m_LegendBorder = v.m_LegendBorder
            If m_LegendBorder IsNot Nothing Then
                m_LegendBorder = New cGraphBorder(m_LegendBorder)
            End If
            m_Annotation = v.m_Annotation
            If m_Annotation IsNot Nothing Then
                m_Annotation = New cGraphAnnotationCollection(m_Annotation)
            End If
            m_GraphLine = v.m_GraphLine
            If m_GraphLine IsNot Nothing Then
                m_GraphLine = New cGraphLineCollection(m_GraphLine)
            End If
            ' Colors, sizes, enums and flags are value types, so plain assignment gives this graph
            ' its own values.
            m_BackColor = v.m_BackColor
            m_BackColorPlot = v.m_BackColorPlot
            m_GridLineColor = v.m_GridLineColor
            m_ShowSecondaryGridLinesWithPrimary = v.m_ShowSecondaryGridLinesWithPrimary
            m_BorderPixelsWithText = v.m_BorderPixelsWithText
            m_BorderPixelsWithoutText = v.m_BorderPixelsWithoutText
            m_SpacePixels = v.m_SpacePixels
            m_SnapType = v.m_SnapType
            m_SnapToFunctionLineDirection = v.m_SnapToFunctionLineDirection
            m_SnapToFunctionLineType = v.m_SnapToFunctionLineType
            m_SnapToFunctionLinePointType = v.m_SnapToFunctionLinePointType
            m_SnapFunction = v.m_SnapFunction
            m_SnapTolerance = v.m_SnapTolerance
            m_SnapColoredDot = v.m_SnapColoredDot
            m_SnapColoredDotColor = v.m_SnapColoredDotColor
            m_SnapColoredDotRadiusPixels = v.m_SnapColoredDotRadiusPixels
            ' The label unit types have no property in this file but are still copied; a new graph
            ' sets both to UnitlessDouble.
            m_UnitsTypeForXLabels = v.m_UnitsTypeForXLabels
            m_UnitsTypeForYLabels = v.m_UnitsTypeForYLabels
            m_CoordinatesLabelTextExtent = v.m_CoordinatesLabelTextExtent
            m_MaxMinLabelTextExtent = v.m_MaxMinLabelTextExtent
            m_MaxMinAxis = v.m_MaxMinAxis
            'Cross hair collection is really a single item, so just
            '  create it and then add the item in the value collection.
            m_GraphCrossHairCollection = New cGraphCrossHairCollection
            ' Only item 0 of the source's collection is rebuilt. If the source collection is
            ' Nothing or empty, this graph ends with an empty collection, and MouseCrossHairs then
            ' has no item 0 to read.
            If v.m_GraphCrossHairCollection IsNot Nothing AndAlso v.m_GraphCrossHairCollection.Count > 0 Then
                m_GraphCrossHairCollection.Add(New cGraphCrossHairs(v.m_GraphCrossHairCollection(0)))
            End If
            m_PropertyGridOKToShow = v.m_PropertyGridOKToShow
            m_MouseEventsActive = v.m_MouseEventsActive
            m_ZoomEventsActive = v.m_ZoomEventsActive
            m_ZoomAndPanAllowed = v.m_ZoomAndPanAllowed
            'Saved Zoom
            m_SavedFullRectangle = v.m_SavedFullRectangle
            ' Saved rectangles, axis extents and zoom flags are copied unchanged, so a copy starts
            ' in the same zoom state as its source.
            m_SavedPlotRectangle = v.m_SavedPlotRectangle
            m_SavedLegendRectangle = v.m_SavedLegendRectangle
            m_SavedStartX = v.m_SavedStartX
            m_SavedEndX = v.m_SavedEndX
            m_SavedStartY = v.m_SavedStartY
            m_SavedEndY = v.m_SavedEndY
            m_BackgroundImageSet = v.m_BackgroundImageSet
            m_XAxisSavedZoomMin = v.m_XAxisSavedZoomMin
            m_XAxisSavedZoomMax = v.m_XAxisSavedZoomMax
            m_YAxisSavedZoomMin = v.m_YAxisSavedZoomMin
            m_YAxisSavedZoomMax = v.m_YAxisSavedZoomMax
            m_RequiredLegendWidthToFitTextInPixels = v.m_RequiredLegendWidthToFitTextInPixels
            ' Assigned directly, not passed through a copy constructor as the child objects are.
            m_FormIcon = v.m_FormIcon
            m_DoingZoom = v.m_DoingZoom
            m_IsZoomed = v.m_IsZoomed
        End If
    End If

    ' Reached for Nothing, for a non-cGraph value, and only then; the copy branch sets none of
    ' these defaults.
    If isNew Then
        'Generals
        m_BackColor = Color.LightGray
        m_BackColorPlot = Color.White
        ' m_GridLineColor is set from m_BackColor again after SetZoomStatus below; that later
        ' assignment is the one that remains.
        m_GridLineColor = m_BackColor
        m_ShowSecondaryGridLinesWithPrimary = True
        m_BorderPixelsWithText = 5
        m_BorderPixelsWithoutText = 20 'Provides a good split for a graph with 'Y=' but no 'X=', except when turned vertically (as with iHistogram).
        m_SpacePixels = 5
        m_SnapType = cGraph.eSnapType.ToPoints
        m_SnapToFunctionLineDirection = cGraph.eSnapToFunctionLineDirection.Vertical
        m_SnapToFunctionLineType = cGraph.eSnapToFunctionLineType.LineOnly
        m_SnapToFunctionLinePointType = cGraph.eSnapToFunctionLinePointType.ToMouseCrosshair
        m_SnapFunction = 0
        m_SnapTolerance = 8
        m_SnapColoredDot = False
        m_SnapColoredDotColor = Color.Red
        m_SnapColoredDotRadiusPixels = 4
        m_PropertyGridOKToShow = True
        m_MouseEventsActive = False
        m_ZoomEventsActive = False
        m_ZoomAndPanAllowed = True
        m_UnitsTypeForXLabels = cDisplayUnit.eType.UnitlessDouble
        m_UnitsTypeForYLabels = cDisplayUnit.eType.UnitlessDouble
        m_CoordinatesLabelTextExtent = cGraph.eCoordinatesLabelTextExtent.PrimaryAndSecondaryAndPointInfo
        m_MaxMinLabelTextExtent = cGraph.eCoordinatesLabelTextExtent.PrimaryAndPointInfo
        m_MaxMinAxis = cGraph.eMaxMinAxis.Y
        ' The annotation index and drag item type are set only in this branch; the copy branch
        ' leaves them as they were.
        m_AnnotationIndex = -1 'The annotation when clicked on, m_AnnotationIndex indicates the box 
        'that is being used (used principally when moving the text or getting extents of the text).
        m_AnnotationItemType = cGraph.eAnnotationDragItemType.None

        'Generals
        m_PropertyGridHeaderCaption = ""
        ' The title is centred with a 24-point bold italic Times New Roman font.
        m_Title = New cGraphLabel
        m_Title.Alignment = StringAlignment.Center
        m_Title.Font = New System.Drawing.Font("Times New Roman", 24, FontStyle.Italic Or FontStyle.Bold)

        m_Legend = New cGraphLegend

        'XAxis
        m_XAxis = New cGraphAxis
        With m_XAxis
            .Label.Font = New Font("Arial", 16, FontStyle.Bold)
            .SecondaryAxis.Label.Font = New Font("Arial", 16, FontStyle.Bold)
        End With

        'YAxis
        m_YAxis = New cGraphAxis
        With m_YAxis
            .Label.Font = New Font("Arial", 16, FontStyle.Bold)
            .SecondaryAxis.Label.Font = New Font("Arial", 16, FontStyle.Bold)
        End With

        ' Hides the legend in a new graph, although its border and the required legend width are
        ' still initialized below.
        m_Legend.Visible = False

        'Zoom 
        'Set the saved data (for expanded forms) as well since
        '  create this graph class for each new form.
        SetZoomStatus(False)

        'Backcolor
        m_GridLineColor = m_BackColor

        'PlotFunction
        m_PlotFunction = New cGraphPlotFunctionCollection
        ' Sets the form caption for the plot function collection; annotations get their own
        ' caption the same way.
        m_PlotFunction.FormCaption = "Plot Functions"

        'Annotation
        m_Annotation = New cGraphAnnotationCollection
        m_Annotation.FormCaption = "Graph Annotations"

        'Border
        m_Border = New cGraphBorder
        m_PlotBorder = New cGraphBorder
        m_LegendBorder = New cGraphBorder

        'Graph line
        m_GraphLine = New cGraphLineCollection

        'MouseCrossHairs
        m_GraphCrossHairCollection = New cGraphCrossHairCollection
        ' A new graph holds exactly one cross hair item, at index 0, which is the slot
        ' MouseCrossHairs reads and writes.
        Dim m_Mouse As New cGraphCrossHairs
        m_GraphCrossHairCollection.Add(m_Mouse)

        'It is the number of pixels the legend's width needs to be to 
        '  show text fully (without scroll bar).
        m_RequiredLegendWidthToFitTextInPixels = 0

        m_FormIcon = Nothing

        'Counts of markers used to rotate marker shapes
        s_MarkerShapeCounter = 0

    End If

    ' Runs after both branches, so neither a copied nor a default graph keeps a saved form,
    ' picture box or label.
    m_SavedForm = Nothing
    m_SavedPicBox = Nothing
    m_SavedLblCoordinates = Nothing
    m_SavedLblMaxMin = Nothing

    m_ExpandedFormShowing = False

End Sub

''' <summary>
''' Calls the base first, then re-runs each child-object setter with its own current field, so every
''' child, including the private SavedAnnotation and the cross hair collection, passes through
''' AssignProperty. A new child-object field needs a line here as well as handling in
''' InitializeMeFrom.
''' </summary>
Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
    Me.Title = m_Title
    Me.Legend = m_Legend
    Me.XAxis = m_XAxis
    Me.YAxis = m_YAxis
    Me.PlotFunction = m_PlotFunction
    Me.Border = m_Border
    Me.PlotBorder = m_PlotBorder
    Me.LegendBorder = m_LegendBorder
    Me.Annotation = m_Annotation
    Me.GraphLine = m_GraphLine
    Me.SavedAnnotation = m_SavedAnnotation
    Me.GraphCrossHairCollection = m_GraphCrossHairCollection
End Sub

''' <summary>
''' Only defers to the base; cGraph adds no required items of its own.
''' </summary>
Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
End Sub

#End Region

End Class
