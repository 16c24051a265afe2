Option Explicit On
Option Strict On
Imports System.Drawing
<System.ComponentModel.DefaultProperty("XAxis")>
<System.ComponentModel.TypeConverter(GetType(cGraph.PropertyNameSorter))>
Partial Public Class cGraph
  Inherits cModelBase

#Region "declarations"
  Private Const s_ClassVersion As Integer = 1

#Region "public properties with underlying private variables"
  Private m_PropertyGridHeaderCaption As String
  Private m_Title As cGraphLabel
  Private m_Legend As cGraphLegend
#End Region

#Region "new declarations"
#Region "public properties with underlying private variables"
  Private m_XAxis As cGraphAxis
  Private m_YAxis As cGraphAxis
  Private m_PlotFunction As cGraphPlotFunctionCollection
  Private m_Border As cGraphBorder
  Private m_PlotBorder As cGraphBorder
  Private m_LegendBorder As cGraphBorder
  Private m_Annotation As cGraphAnnotationCollection
  Private m_GraphLine As cGraphLineCollection
  Private m_BackColor As Color
  Private m_BackColorPlot As Color
  Private m_GridLineColor As Color
  Private m_ShowSecondaryGridLinesWithPrimary As Boolean
  Private m_BorderPixelsWithText As Integer
  Private m_BorderPixelsWithoutText As Integer
  Private m_SpacePixels As Integer
  Private m_SnapType As eSnapType
  Private m_SnapToFunctionLineDirection As eSnapToFunctionLineDirection
  Private m_SnapToFunctionLineType As eSnapToFunctionLineType
  Private m_SnapToFunctionLinePointType As eSnapToFunctionLinePointType
  Private m_SnapFunction As Integer
  Private m_SnapTolerance As Integer
  Private m_SnapColoredDot As Boolean
  Private m_SnapColoredDotColor As Color
  Private m_SnapColoredDotRadiusPixels As Integer
  Private m_UnitsTypeForXLabels As cDisplayUnit.eType
  Private m_UnitsTypeForYLabels As cDisplayUnit.eType
  Private m_CoordinatesLabelTextExtent As eCoordinatesLabelTextExtent
  Private m_MaxMinLabelTextExtent As eCoordinatesLabelTextExtent 'If m_MaxMinAxis = eMaxMinAxis.Primary and m_MaxMinLabelTextExtent > 0, then must use m_CoordinatesLabelTextExtent when displaying max/min labels in this graph
  Private m_MaxMinAxis As eMaxMinAxis
  Private m_GraphCrossHairCollection As cGraphCrossHairCollection
  Private m_PropertyGridOKToShow As Boolean
  Private m_MouseEventsActive As Boolean 'Make the form or picbox that are passed in check Graph.m_MouseEventsActive before doing anything in response to a mouse event.  If False, do nothing.
  Private m_ZoomEventsActive As Boolean 'Set in CommonToUpdate().  Zooming can only occur if zoom events are active.
  Private m_ZoomAndPanAllowed As Boolean 'Make the form or picbox that are passed in check Graph.m_ZoomAndPanAllowed before doing anything in response to a zoom/pan event if m_ZoomEventsActive = True.  If False, do nothing.

  Public Event PlotArea_MouseEnter As PlotArea_MouseEnterEventHandler
  Public Event PlotArea_MouseLeave As PlotArea_MouseLeaveEventHandler
  Public Event PlotArea_MouseMove As PlotArea_MouseMoveEventHandler
  Public Event PlotArea_MouseDown As PlotArea_MouseDownEventHandler
  Public Event PlotArea_MouseUp As PlotArea_MouseUpEventHandler
#End Region

  Private m_MouseInPlotArea As Boolean 'Ensures that MouseEnter events only get sent on the first mouse entry in the plot area and similarly for MouseLeave events.
  Public Event PlotArea_ZoomStatusChanged As PlotArea_ZoomStatusChangedEventHandler
  Private m_GraphsWithDelegateCrossHairs As cGraphsWithDelegateCrossHairsCollection

  'Saved variables below are for pan functionality.  They are only used during panning (variables don't get set otherwise).
  Private m_SavedFullRectangle As Rectangle
  Private m_SavedPlotRectangle As Rectangle
  Private m_SavedLegendRectangle As Rectangle
  Private m_SavedTitleRect As Rectangle
  Private m_SavedXAxisLabelRect As Rectangle
  Private m_SavedXAxisDataRect As Rectangle
  Private m_SavedYAxisLabelRect As Rectangle
  Private m_SavedYAxisDataRect As Rectangle
  Private m_SavedXAxisSecondaryLabelRect As Rectangle
  Private m_SavedXAxisSecondaryDataRect As Rectangle
  Private m_SavedYAxisSecondaryLabelRect As Rectangle
  Private m_SavedYAxisSecondaryDataRect As Rectangle
  Private m_SavedXAxisExponentRect As Rectangle
  Private m_SavedYAxisExponentRect As Rectangle
  Private m_SavedStartX As Double
  Private m_SavedEndX As Double
  Private m_SavedStartY As Double
  Private m_SavedEndY As Double
  Private m_BackgroundImageSet As Boolean
  Private m_XAxisSavedZoomMin As Double
  Private m_XAxisSavedZoomMax As Double
  Private m_YAxisSavedZoomMin As Double
  Private m_YAxisSavedZoomMax As Double

  ''Saved variables replacing form and picbox so that mouse wheel events can be handled even if the user moves the mouse out of the graph region
  Private m_SavedForm As System.Windows.Forms.Form  'Only used in mouse wheel zoom event handler
  Private m_SavedPicBox As PictureBox  'Only used in mouse wheel zoom event handler
  Private m_SavedLblCoordinates As Label  'Only used in mouse wheel zoom event handler
  Private m_SavedLblMaxMin As Label  'Only used in mouse wheel zoom event handler

  Private m_ExpandedFormShowing As Boolean

  Private m_DoingZoom As Boolean
  Private m_IsZoomed As Boolean
  Private Const m_MouseWheelZoomChange As Double = 0.02

  'variables for pan functionality
  Private m_DoingPan As Boolean
  Private m_PanX1 As Double
  Private m_PanY1 As Double
  Private m_PanX2 As Double
  Private m_PanY2 As Double
  Private m_PanCursor As System.Windows.Forms.Cursor

  ''Annotation drag variables
  Private m_DoingAnnotationDrag As Boolean
  Private m_AnnotationIndex As Integer
  Private m_AnnotationItemType As cGraph.eAnnotationDragItemType
  Private m_SavedAnnotation As cGraphAnnotation
  Private m_AnnotationDragX1 As Double
  Private m_AnnotationDragY1 As Double
  Private m_AnnotationDragX2 As Double
  Private m_AnnotationDragY2 As Double
  Private m_SavedAnnotationHorizontalCoordinate As Double 'Only used if m_DoingAnnotationDrag = True and m_AnnotationItemType = ePoint
  Private m_SavedAnnotationVerticalCoordinate As Double 'Only used if m_DoingAnnotationDrag = True and m_AnnotationItemType = ePoint

  Private m_SavingBitmapForAnnotationDrag As Boolean
  Private m_SettingBackgroundImage As Boolean

  Private m_SnapCoordinatesLabelType As eCoordinatesLabelType
  Private m_SnapColoredDotType As eCoordinatesLabelType

  Private m_AnnotationWasDeleted As Boolean

  Private m_TemporaryForm As fFormBase 'Main form used internally when creating a new form with a graph in it for zooming, printing, etc.
  Private m_BackgroundBitmap As Bitmap
  Private m_ForegroundBitmap As Bitmap
  Private m_PrintBitmap As Bitmap
  Private m_RequiredLegendWidthToFitTextInPixels As Integer
  Private m_BottomOfLegendText As Integer
  Private m_IsDrawingToUserGraphics As Boolean
  Private m_UserGraphics As Graphics
  Private m_UserGraphicsPicBoxX As Integer
  Private m_UserGraphicsPicBoxY As Integer
  Private m_UserGraphicsPicBoxWidth As Integer
  Private m_UserGraphicsPicBoxHeight As Integer
  Private m_CurrentMetaFileGraphics As Graphics
  Private m_IsPrinting As Boolean
  Private m_PrintPreviewDialog As PrintPreviewDialog
  Private m_PageSetupDialog As PageSetupDialog

  ''' <summary>
  ''' Reassigning any WithEvents field moves its Handles-clause handlers from the old object to
  ''' the new one. Setting it to Nothing detaches them.
  ''' </summary>
  Private WithEvents m_PrintDocument As Printing.PrintDocument
  Private WithEvents m_PicBox As System.Windows.Forms.PictureBox
  Private WithEvents m_Form As System.Windows.Forms.Form

  Private m_LblCoordinates As Label
  Private m_LblMaxMin As Label
  Private m_LblMaxMinDoNotFill As Boolean

  Private m_FormIcon As Icon

  Private m_HidePopupMenuAndPropertyGrids As Boolean

  ''' <summary>
  ''' The menu items below are WithEvents so their click handlers attach when the constructor
  ''' creates them.
  ''' </summary>
  Private WithEvents m_PopupMenu As ContextMenuStrip
  Private WithEvents m_MenuPropertyGrid As ToolStripItem 'm_MenuSeparator is just text = "-"
  Private m_MenuSeparator1 As ToolStripItem
  Private WithEvents m_MenuResizableGraph As ToolStripItem
  Private m_MenuSeparator2 As ToolStripItem
  Private WithEvents m_MenuAnnotate As ToolStripItem
  Private m_MenuSeparator3 As ToolStripItem
  Private WithEvents m_MenuPrintSetup As ToolStripItem
  Private WithEvents m_MenuPrint As ToolStripItem
  Private m_MenuSeparator4 As ToolStripItem
  Private WithEvents m_MenuCaptureBitmap As ToolStripItem
  Private m_MenuSeparator5 As ToolStripItem
  Private WithEvents m_MenuClearZoom As ToolStripItem
  Private WithEvents m_MenuClearMaxMin As ToolStripItem
  Private m_MenuSeparator6 As ToolStripItem
  Private WithEvents m_MenuRefresh As ToolStripItem
  Private WithEvents m_PropertyGridForm As fGraphPropGrid
  Private WithEvents m_PropertyGrid As PropertyGrid

  ''' <summary>
  ''' Shared, so the count is kept across every cGraph instance in the process rather than per
  ''' graph.
  ''' </summary>
  Private Shared s_MarkerShapeCounter As Integer

  ''' <summary>
  ''' The text after the backslash is part of each category string that is passed to
  ''' PropertyNameSorter. The suffixes run from 10 down to 0 in declaration order.
  ''' </summary>
  Private Const CategoryPlotAxes As String = "Plot Axes\10"
  Private Const CategoryPlotFunctions As String = "Plot Functions\9"
  Private Const CategoryLegendAndTitle As String = "Legend and Title\8"
  Private Const CategoryAnnotations As String = "Annotations\7"
  Private Const CategoryBackgroundColors As String = "Background Colors\6"
  Private Const CategoryGridLines As String = "Grid Lines\5"
  Private Const CategoryBorderLines As String = "Border Lines\4"
  Private Const CategoryEdgeSpaces As String = "Edge Spaces\3"
  Private Const CategoryCrossHairs As String = "Cross Hairs\2"
  Private Const CategorySnap As String = "Snap\1"
  Private Const CategoryTextExtent As String = "Text Extent\0"
#End Region

#End Region

#Region "methods"
  ''' <summary>
  ''' Creates an empty instance. Initializes nested classes.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    ' Passes True so the parameterless form always runs Initialize.
    Me.New(True)   'Make sure all event handlers are put in.
  End Sub

  ''' <param name="DoInitialize">Set to false to skip initialization in the base class, so EventHandlers aren't put in.</param>
  Public Sub New(ByVal DoInitialize As Boolean)

    'sets readonly variables, initializes empty collections
    MyBase.New(False)
    ' The base constructor is called with False, so initialization happens only here and only
    ' when DoInitialize is True. Passing False leaves the instance without the setup that
    ' Initialize does.
    If DoInitialize Then Initialize()
  End Sub

  ''' <summary>
  ''' Creates a graph with specified title.  The specified form and picbox are the form and picbox on which the graph is shown.
  ''' </summary>
  ''' <param name="MyForm">Form that the graph will be shown in.</param>
  ''' <param name="picBox">PictureBox that the graph will be shown in.</param>
  ''' <remarks></remarks>
  Public Sub New(ByRef MyForm As Form, ByRef picBox As PictureBox, Optional ByVal PropertyGridHeaderCaption As String = "", Optional ByVal LegendVisible As Boolean = False, Optional ByVal TitleLabel As String = "", Optional ByVal HorizontalLabel As String = "", Optional ByVal VerticalLabel As String = "", Optional ByVal HorizontalAxisType As cGraphAxis.eAxisType = cGraphAxis.eAxisType.Linear, Optional ByVal VerticalAxisType As cGraphAxis.eAxisType = cGraphAxis.eAxisType.Linear)
    ' Runs before the assignments below, because they read Legend, Title, m_XAxis and m_YAxis.
    Initialize()
    ' m_Form and m_PicBox are declared WithEvents, so assigning them hooks this class's
    ' Handles-clause handlers to the passed form and picture box. The ByRef parameters are never
    ' reassigned here, so the caller's variables are left unchanged.
    m_Form = MyForm
    m_PicBox = picBox
    m_PropertyGridHeaderCaption = PropertyGridHeaderCaption
    Legend.Visible = LegendVisible
    Title.Text = TitleLabel
    ' An empty caption hides the title. A non-empty caption leaves Visible as it was before this
    ' constructor set the text.
    If Title.Text = "" Then Title.Visible = False
    m_XAxis.Label.Text = HorizontalLabel
    ' Same rule as the title: an empty axis caption hides that axis label.
    If m_XAxis.Label.Text = "" Then m_XAxis.Label.Visible = False
    m_XAxis.AxisType = HorizontalAxisType
    m_YAxis.Label.Text = VerticalLabel
    If m_YAxis.Label.Text = "" Then m_YAxis.Label.Visible = False
    m_YAxis.AxisType = VerticalAxisType
    ' This is the only constructor shown that creates the print document, the dialogs and the
    ' context menu.
    m_PrintDocument = New Printing.PrintDocument
    m_PrintPreviewDialog = New PrintPreviewDialog
    m_PageSetupDialog = New PageSetupDialog
    m_PageSetupDialog.AllowPrinter = True
    ' Linking the dialog to m_PrintDocument makes page setup changes apply to that document's
    ' default page settings, which the print menu item then uses.
    m_PageSetupDialog.Document = m_PrintDocument
    m_PopupMenu = New ContextMenuStrip
    ' Items appear in the menu in the order they are added here. The "&" marks the access key
    ' letter, so keep those letters distinct within the menu.
    m_MenuPropertyGrid = m_PopupMenu.Items.Add("Show Property &Grid...")
    ' The separator items are kept in fields but are not WithEvents, because they never need
    ' click handlers.
    m_MenuSeparator1 = m_PopupMenu.Items.Add("-")
    m_MenuResizableGraph = m_PopupMenu.Items.Add("&Display As Resizable Graph...")
    m_MenuSeparator2 = m_PopupMenu.Items.Add("-")
    m_MenuAnnotate = m_PopupMenu.Items.Add("Add &Annotation")
    m_MenuSeparator3 = m_PopupMenu.Items.Add("-")
    m_MenuPrintSetup = m_PopupMenu.Items.Add("Print &Setup...")
    m_MenuPrint = m_PopupMenu.Items.Add("&Print...")
    m_MenuSeparator4 = m_PopupMenu.Items.Add("-")
    m_MenuCaptureBitmap = m_PopupMenu.Items.Add("Capture &Bitmap...")
    m_MenuSeparator5 = m_PopupMenu.Items.Add("-")
    m_MenuClearZoom = m_PopupMenu.Items.Add("&Reset Zoom and Pan to Default")
    m_MenuClearMaxMin = m_PopupMenu.Items.Add("Clear &Max and Min Values")
    m_MenuSeparator6 = m_PopupMenu.Items.Add("-")
    m_MenuRefresh = m_PopupMenu.Items.Add("Re&fresh")
  End Sub

  ''' <summary>
  ''' Does not call Initialize. All state comes from value through InitializeMeFrom.
  ''' </summary>
  Public Sub New(ByVal value As cGraph)
    'Copy By Value Constructor
    MyBase.New(False)
    Me.InitializeMeFrom(value)
    'COPY collections etc.
    Me.SetContainers()

    ' Runs last because it depends on the copied state, and it sets m_ZoomEventsActive for the
    ' new instance.
    Me.CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    ' Clone goes through the copy constructor, so a clone gets the same InitializeMeFrom,
    ' SetContainers and CommonToUpdate steps.
    Return New cGraph(Me)
  End Function

#End Region

End Class
