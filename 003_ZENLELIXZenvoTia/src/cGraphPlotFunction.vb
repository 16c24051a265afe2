' Holds one graph curve: an ordered point collection plus legend, line, marker, visibility, fill
' and scale settings, shown as attributed properties in a property grid and saved through a
' versioned stream format. Objects are built by the parameterless or Boolean constructor, or by
' the copy constructor, which runs InitializeMeFrom, SetContainers and CommonToUpdate in that
' order; Clone goes through the copy constructor. WriteSelf emits the class version, the base data
' and then each field under a fixed key, and ReadSelf accepts only that exact version and reads
' the keys back in the same order. SetPoints refills the point collection from two arrays, and
' GetPen turns the line settings into a drawing pen.
#Region "Option, Import ..."

Option Strict On
Option Explicit On
Option Infer Off

#End Region

''' <summary>
''' Contains data for a plot function in a graph
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Holds one plotted curve: its points plus legend, line, marker, visibility and scale settings.
''' PropertyNameSorter sets the order in which its browsable properties appear in the property grid.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(cGraphPlotFunction.PropertyNameSorter))>
Public Class cGraphPlotFunction
    Inherits cModelNamed

#Region "cGraphPlotFunction Fields"

    ''' <summary>
    ''' Written first by WriteSelf and checked first by ReadSelf, which throws for any other value,
    ''' higher or lower. Any change to the saved fields therefore needs this number raised together
    ''' with a matching read branch, or older files stop loading.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' The plot function's cached points
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PlotPoints As cGraphPlotPointCollection
    ''' <summary>
    ''' The legend text.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LegendText As String
    ''' <summary>
    ''' true to exclude the plot function from the legend when the legend is shown, false otherwise.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ExcludeFromLegend As Boolean
    ''' <summary>
    ''' The graph's line color
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LineColor As System.Drawing.Color
    ''' <summary>
    ''' The graph's line width
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LineWidth As Integer
    ''' <summary>
    ''' The plot function's dash style
    ''' </summary>
    ''' <remarks></remarks>
    Private m_DashStyle As System.Drawing.Drawing2D.DashStyle
    ''' <summary>
    ''' The plot function's dash cap
    ''' </summary>
    ''' <remarks></remarks>
    Private m_DashCap As System.Drawing.Drawing2D.DashCap
    ''' <summary>
    ''' True to display this plot function, false otherwise
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Visible As Boolean
    ''' <summary>
    ''' True to show the markers for this plot function, false otherwise
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShowMarker As Boolean
    ''' <summary>
    ''' The marker shape for this plot function to be displayed with if markers are turned on
    ''' </summary>
    ''' <remarks></remarks>
    Private m_MarkerShape As cGraph.eMarkerShapeType
    ''' <summary>
    ''' Factor that will scale the x-coordinates of the plot function's data points
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ScaleFactorX As Double
    ''' <summary>
    ''' Factor that will scale the y-coordinates of the plot function's data points
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ScaleFactorY As Double
    ''' <summary>
    ''' True to ignore this plot function when the graph is scaled, false otherwise
    ''' This property is not browsable
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IgnoreWhenScaling As Boolean
    ''' <summary>
    ''' True to fill the plot, false otherwise
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FillPlot As Boolean

#End Region

#Region "Categories"

    ''' <summary>
    ''' Each category string is passed whole to cCategoryAttribute. The three strings differ in
    ''' their first and last segments, and the properties below pick one of them to form three
    ''' groups in the grid.
    ''' </summary>
    Private Const CategoryGeneral As String = "General\GraphPlotFunction\2"
    Private Const CategoryPlotFunctionData As String = "Plot Function Data\GraphPlotFunction\1"
    Private Const CategoryLineFormatting As String = "Line Formatting\GraphPlotFunction\0"

#End Region

#Region "cGraphPlotFunction Constructors"

    ''' <summary>
    ''' Constructor for cGraphPlotFunction
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Delegates with True, so a plain New always runs Initialize.
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Constructor for cGraphPlotFunction
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' The base is built with False, and initialization happens here only when asked. With
        ' False, every field keeps its type default (m_PlotPoints Nothing, LineWidth 0, both scale
        ' factors 0.0, Visible False) until Initialize or ReadSelf sets it.
        MyBase.New(False)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Copy Constructor for cGraphPlotFunction
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal value As cGraphPlotFunction)
        ' The base gets False here as well, because InitializeMeFrom below sets every field
        ' itself.
        MyBase.New(False)

        ' A Nothing value takes the default branch of InitializeMeFrom, so New
        ' cGraphPlotFunction(Nothing) yields a defaulted object rather than throwing.
        InitializeMeFrom(value)
        ' SetContainers must follow InitializeMeFrom, since it passes the newly copied point
        ' collection back through the PlotPoints setter.
        SetContainers()
        CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Clone this cGraphPlotFunction
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As cModelBase
        ' Cloning copies every field through the copy constructor; the point collection is rebuilt
        ' and not shared with this object.
        Return New cGraphPlotFunction(Me)
    End Function

    ''' <summary>
    ''' Initialize from another cGraphPlotFunction
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' The base part is copied first, so the name and other base data are in place before this
        ' class's fields.
        MyBase.InitializeMeFrom(value)

        ' Stays True when value is Nothing or is a cModelBase of some other type, and in both
        ' cases every field gets its default.
        Dim DoDefault As Boolean = True

        If (value IsNot Nothing) Then

            Dim typedvalue As cGraphPlotFunction = TryCast(value, cGraphPlotFunction)

            If (typedvalue IsNot Nothing) Then
                'do not default if all is well
                DoDefault = False

                ' The reference is taken first only to test it for Nothing. When the source has no
                ' collection, the copy has none either.
                m_PlotPoints = typedvalue.m_PlotPoints
                ' The copy constructor makes a new collection object, so adding or removing points
                ' on the copy leaves the source's collection unchanged.
                If m_PlotPoints IsNot Nothing Then m_PlotPoints = New cGraphPlotPointCollection(m_PlotPoints)
                m_LegendText = typedvalue.m_LegendText
                m_ExcludeFromLegend = typedvalue.m_ExcludeFromLegend
                m_LineColor = typedvalue.m_LineColor
                m_LineWidth = typedvalue.m_LineWidth
                m_DashStyle = typedvalue.m_DashStyle
                m_DashCap = typedvalue.m_DashCap
                m_Visible = typedvalue.m_Visible
                m_ShowMarker = typedvalue.m_ShowMarker
                m_MarkerShape = typedvalue.m_MarkerShape
                m_ScaleFactorX = typedvalue.m_ScaleFactorX
                m_ScaleFactorY = typedvalue.m_ScaleFactorY
                m_IgnoreWhenScaling = typedvalue.m_IgnoreWhenScaling
                m_FillPlot = typedvalue.m_FillPlot
            End If
        End If

        If DoDefault Then
            m_PlotPoints = New cGraphPlotPointCollection
            m_LegendText = ""
            m_ExcludeFromLegend = False
            ' The default line color comes from xGlobal.GetQBColor as an OLE color integer, which
            ' ColorTranslator.FromOle turns into a Color.
            m_LineColor = System.Drawing.ColorTranslator.FromOle(xGlobal.GetQBColor())
            m_LineWidth = 1
            m_DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            m_DashCap = System.Drawing.Drawing2D.DashCap.Flat
            m_Visible = True
            m_ShowMarker = False
            m_MarkerShape = cGraph.eMarkerShapeType.Circle
            ' Both scale factors default to 1.0. An object built with New(False) and never
            ' initialized holds 0.0 here instead.
            m_ScaleFactorX = 1.0
            m_ScaleFactorY = 1.0
            m_IgnoreWhenScaling = False
            m_FillPlot = False
        End If
    End Sub

    ''' <summary>
    ''' Set the container for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()

        ' Passes the field through its own setter so AssignProperty handles the collection. This
        ' is the only property whose setter does not assign the field directly.
        Me.PlotPoints = m_PlotPoints
    End Sub

    ''' <summary>
    ''' Fill the required item collections for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region

#Region "cGraphPlotFunction Properties"

    ''' <summary>
    ''' The Editor attribute opens cGraphPlotPointsEditor from the grid. SetPointsBrowsable can hide
    ''' this property at run time.
    ''' </summary>
    <cGraphPlotFunction.cCategory(CategoryPlotFunctionData)>
    <System.ComponentModel.Browsable(True)>
    <cGraphPlotFunction.cDescription("Sets plot function point data"),
        System.ComponentModel.Editor(GetType(cGraphPlotPointsEditor), GetType(Drawing.Design.UITypeEditor))>
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)>
    <cGraphPlotFunction.cDisplayName("Points")>
    Public Property PlotPoints() As cGraphPlotPointCollection
        Get
            Return m_PlotPoints
        End Get
        Set(ByVal value As cGraphPlotPointCollection)
            ' Unlike the other setters, this one goes through AssignProperty, and SetContainers
            ' relies on it.
            Me.AssignProperty(m_PlotPoints, value)
        End Set
    End Property
    ''' <summary>
    ''' By the designer convention, a False ShouldSerialize method makes the grid show the value as
    ''' not changed from default. Saving to file goes through WriteSelf and does not consult it, and
    ''' the same holds for every ShouldSerialize method below.
    ''' </summary>
    Private Function ShouldSerializePlotPoints() As Boolean
        Return False
    End Function

    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)>
    <cGraphPlotFunction.cDisplayName("Legend Text")>
    <cGraphPlotFunction.cCategory(CategoryGeneral)>
    <cGraphPlotFunction.cDescription("Sets the text shown in the legend associated with the plot function")>
    <System.ComponentModel.Browsable(True)>
    Public Property LegendText() As String
        Get
            Return m_LegendText
        End Get
        Set(ByVal value As String)
            m_LegendText = value
        End Set
    End Property
    Private Function ShouldSerializeLegendText() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' cYesNoTypeConverter gives the Boolean a yes/no form in the grid; Visible and ShowMarker use
    ''' the same converter.
    ''' </summary>
    <cGraphPlotFunction.cDescription("Indicates if this plot function is to be excluded from the legend when the legend is shown.")>
    <cCategory(CategoryGeneral)>
    <System.ComponentModel.Browsable(True),
    System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    <cUnit(cDisplayUnit.eType.TextYesNo)>
    <cGraphPlotFunction.cDisplayName("Exclude from Legend")>
    Public Property ExcludeFromLegend() As Boolean
        Get
            Return m_ExcludeFromLegend
        End Get
        Set(ByVal value As Boolean)
            m_ExcludeFromLegend = value
        End Set
    End Property
    Private Function ShouldSerializeExcludeFromLegend() As Boolean
        Return False
    End Function

    <cGraphPlotFunction.cDisplayName("Line Color")>
    <System.ComponentModel.Browsable(True)>
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)>
    <cCategory(CategoryLineFormatting)>
    <cDescription("Sets the plot function line color")>
    Public Property LineColor() As System.Drawing.Color
        Get
            Return m_LineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_LineColor = value
        End Set
    End Property
    Private Function ShouldSerializeLineColor() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The value goes to GetPen as the pen width after conversion to Single. No range check is
    ''' made, so 0 or a negative number is stored as given.
    ''' </summary>
    <cGraphPlotFunction.cDisplayName("Line Width")>
    <cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0.0)>
    <cCategory(CategoryLineFormatting)>
    <cDescription("Sets the plot function line width in pixels")>
    <System.ComponentModel.Browsable(True)>
    Public Property LineWidth() As Integer
        Get
            Return m_LineWidth
        End Get
        Set(ByVal value As Integer)
            m_LineWidth = value
        End Set
    End Property
    Private Function ShouldSerializeLineWidth() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Hidden from the grid and left out of PropertyNameSorter, yet it is still saved by WriteSelf
    ''' and applied by GetPen. DashCap below is handled the same way.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property DashStyle() As System.Drawing.Drawing2D.DashStyle
        Get
            Return m_DashStyle
        End Get
        Set(ByVal value As System.Drawing.Drawing2D.DashStyle)
            m_DashStyle = value
        End Set
    End Property
    Private Function ShouldSerializeDashStyle() As Boolean
        Return False
    End Function

    <System.ComponentModel.Browsable(False)>
    Public Property DashCap() As System.Drawing.Drawing2D.DashCap
        Get
            Return m_DashCap
        End Get
        Set(ByVal value As System.Drawing.Drawing2D.DashCap)
            m_DashCap = value
        End Set
    End Property
    Private Function ShouldSerializeDashCap() As Boolean
        Return False
    End Function

    <cUnit(cDisplayUnit.eType.TextYesNo)>
    <System.ComponentModel.Browsable(True)>
    <cGraphPlotFunction.cDisplayName("Visible")>
    <cGraphPlotFunction.cDescription("Sets plot function visibility")>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    <cCategory(CategoryGeneral)>
    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property
    Private Function ShouldSerializeVisible() As Boolean
        Return False
    End Function

    <cUnit(cDisplayUnit.eType.TextYesNo)>
    <cCategory(CategoryLineFormatting)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    <cGraphPlotFunction.cDescription("Sets plot function marker visibility")>
    <cGraphPlotFunction.cDisplayName("Show Marker")>
    <System.ComponentModel.Browsable(True)>
    Public Property ShowMarker() As Boolean
        Get
            Return m_ShowMarker
        End Get
        Set(ByVal value As Boolean)
            m_ShowMarker = value
        End Set
    End Property
    Private Function ShouldSerializeShowMarker() As Boolean
        Return False
    End Function

    <cDescription("Sets the plot function marker shape")>
    <System.ComponentModel.Browsable(True)>
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)>
    <cDisplayName("Marker Shape")>
    <cCategory(CategoryLineFormatting)>
    Public Property MarkerShape() As cGraph.eMarkerShapeType
        Get
            Return m_MarkerShape
        End Get
        Set(ByVal value As cGraph.eMarkerShapeType)
            m_MarkerShape = value
        End Set
    End Property
    Private Function ShouldSerializeMarkerShape() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' cCalculatorEditor lets the value be entered from the grid and cGlobalConverter formats it.
    ''' ScaleFactorY below uses the same pair.
    ''' </summary>
    <cGraphPlotFunction.cDisplayName("Horizontal Scale Factor")>
    <cDescription("Sets the horizontal scale factor for the plot function")>
    <System.ComponentModel.TypeConverter(GetType(cGlobalConverter))>
    <System.ComponentModel.Browsable(True),
    System.ComponentModel.Editor(GetType(cCalculatorEditor), GetType(Drawing.Design.UITypeEditor))>
    <cCategory(CategoryPlotFunctionData)>
    <cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0.0)>
    Public Property ScaleFactorX() As Double
        Get
            Return m_ScaleFactorX
        End Get
        Set(ByVal value As Double)
            m_ScaleFactorX = value
        End Set
    End Property
    Private Function ShouldSerializeScaleFactorX() As Boolean
        Return False
    End Function

    <cUnit(cDisplayUnit.eType.UnitlessDouble, cUnitAttribute.eCheckMin.None, 0.0)>
    <cGraphPlotFunction.cDisplayName("Vertical Scale Factor")>
    <cCategory(CategoryPlotFunctionData)>
    <cDescription("Sets the vertical scale factor for the plot function")>
    <System.ComponentModel.Browsable(True),
    System.ComponentModel.Editor(GetType(cCalculatorEditor), GetType(Drawing.Design.UITypeEditor)),
    System.ComponentModel.TypeConverter(GetType(cGlobalConverter))>
    Public Property ScaleFactorY() As Double
        Get
            Return m_ScaleFactorY
        End Get
        Set(ByVal value As Double)
            m_ScaleFactorY = value
        End Set
    End Property
    Private Function ShouldSerializeScaleFactorY() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Hidden from the grid and absent from the sort order, it is still copied, written and read
    ''' like the other fields. FillPlot below is treated the same way.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property IgnoreWhenScaling() As Boolean
        Get
            Return m_IgnoreWhenScaling
        End Get
        Set(ByVal value As Boolean)
            m_IgnoreWhenScaling = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property FillPlot() As Boolean
        Get
            Return m_FillPlot
        End Get
        Set(ByVal value As Boolean)
            m_FillPlot = value
        End Set
    End Property

#End Region

#Region "cGraphPlotFunction Read\Write"

    ''' <summary>
    ''' Reads the data for a cModelBase from a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        ' A Nothing stream is rejected before anything is read.
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If

        ' Assigning Nothing gives 0. If the stream leaves the value unset, the version check then
        ' throws UnknownVersion.
        Dim thisVersion As Integer = Nothing
        Dim tempEnumInteger As Integer = Nothing

        With stream
            .ReadStart()
            .Read("s_ClassVersion", thisVersion)
            ' A file written with a higher class version is refused before any field is read.
            If thisVersion > s_ClassVersion Then
                'this version of cis is trying to read a file from a more future rev
                Throw New cException(cException.eType.UnknownVersion)
            End If

            ' Only an exact version match reads anything. The base data comes next because
            ' WriteSelf writes it straight after the version.
            If thisVersion = s_ClassVersion Then
                MyBase.ReadSelf(stream)

                ' The collection is read as a nested object, the counterpart of the cModelBase
                ' write in WriteSelf.
                .Read(Of cGraphPlotPointCollection)("m_PlotPoints", m_PlotPoints)
                .Read("m_LegendText", m_LegendText)
                .Read("m_ExcludeFromLegend", m_ExcludeFromLegend)
                .Read("m_LineColor", m_LineColor)
                .Read("m_LineWidth", m_LineWidth)
                ' Enums are stored as integers. Each one is read into tempEnumInteger and cast
                ' back, with no check that the number is a defined member of the enum.
                .Read("m_DashStyle", tempEnumInteger)
                m_DashStyle = DirectCast(tempEnumInteger, System.Drawing.Drawing2D.DashStyle)
                .Read("m_DashCap", tempEnumInteger)
                m_DashCap = DirectCast(tempEnumInteger, System.Drawing.Drawing2D.DashCap)
                .Read("m_Visible", m_Visible)
                .Read("m_ShowMarker", m_ShowMarker)
                .Read("m_MarkerShape", tempEnumInteger)
                m_MarkerShape = DirectCast(tempEnumInteger, cGraph.eMarkerShapeType)
                .Read("m_ScaleFactorX", m_ScaleFactorX)
                .Read("m_ScaleFactorY", m_ScaleFactorY)
                .Read("m_IgnoreWhenScaling", m_IgnoreWhenScaling)
                .Read("m_FillPlot", m_FillPlot)

            ElseIf thisVersion < s_ClassVersion Then

                ' Older versions are refused as well, so only version 1 data can be loaded right
                ' now.
                Throw New cException(cException.eType.UnknownVersion)

            End If
            ' ReadEnd is reached only on the matching-version path, since both mismatch branches
            ' throw before it.
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the data for a cModelBase to a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        ' As in ReadSelf, a Nothing stream throws before anything is written.
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        Else

            With stream
                ' The full runtime type name is written at the start. A subclass instance is
                ' therefore recorded under its own type name.
                .WriteStart(Me.GetType.ToString)
                .Write("s_ClassVersion", s_ClassVersion)
                Call MyBase.WriteSelf(stream)

                ' The cast makes the call bind to the Write overload that takes a cModelBase, so
                ' the collection writes itself as a nested object.
                .Write("m_PlotPoints", CType(m_PlotPoints, cModelBase))
                .Write("m_LegendText", m_LegendText)
                .Write("m_ExcludeFromLegend", m_ExcludeFromLegend)
                .Write("m_LineColor", m_LineColor)
                .Write("m_LineWidth", m_LineWidth)
                ' CInt stores the enum as its underlying integer. This matches the integer read
                ' and DirectCast in ReadSelf, which depends on enum values keeping their numbers.
                .Write("m_DashStyle", CInt(m_DashStyle))
                .Write("m_DashCap", CInt(m_DashCap))
                .Write("m_Visible", m_Visible)
                .Write("m_ShowMarker", m_ShowMarker)
                .Write("m_MarkerShape", CInt(m_MarkerShape))
                .Write("m_ScaleFactorX", m_ScaleFactorX)
                .Write("m_ScaleFactorY", m_ScaleFactorY)
                .Write("m_IgnoreWhenScaling", m_IgnoreWhenScaling)
                .Write("m_FillPlot", m_FillPlot)

                ' WriteEnd closes the block opened by WriteStart, after the last field.
                .WriteEnd()

            End With
        End If
    End Sub

#End Region

#Region "cGraphPlotFunction Functions"

    ''' <summary>
    ''' Set the points for this plot function
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetPoints(ByRef x() As Double, ByRef y() As Double) As Boolean
        ' Both arrays must be present; otherwise it returns False and leaves the existing points
        ' unchanged. Or evaluates both tests, which is harmless here.
        If (x Is Nothing) Or (y Is Nothing) Then
            Return False
        End If

        Dim tempPoint As cGraphPlotPoint

        ' Example: x with 5 values (UBound 4) and y with 3 (UBound 2) gives LastIndex 2 and three
        ' points. The extra values in the longer array are ignored.
        Dim LastIndex As Integer = UBound(x)
        ' Pairs are taken only up to the shorter array's upper bound, so every point has both an X
        ' and a Y.
        If UBound(y) < LastIndex Then
            LastIndex = UBound(y)
        End If

        ' The collection is initialized before refilling, and this depends on m_PlotPoints being
        ' set, as the default path of InitializeMeFrom ensures. Two empty arrays give LastIndex
        ' -1, capacity 0, no loop passes and an empty collection, and the call still returns True.
        m_PlotPoints.Initialize()
        ' Capacity is set to the exact number of points about to be added, for example 3 when
        ' LastIndex is 2.
        m_PlotPoints.Capacity = LastIndex + 1
        ' Each pair becomes a fresh cGraphPlotPoint marked Alive, and points are added in array
        ' order.
        For I As Integer = 0 To LastIndex
            tempPoint = New cGraphPlotPoint
            tempPoint.Alive = True
            tempPoint.X = x(I)
            tempPoint.Y = y(I)
            Call m_PlotPoints.Add(tempPoint)
        Next I

        ' True only reports that both arrays were present; it says nothing about how many points
        ' were added.
        Return True
    End Function

    ''' <summary>
    ''' Get the pen corresponding to the current plot function properties
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPen() As System.Drawing.Pen
        ' A new Pen is made on each call from the current color and width, with LineWidth
        ' converted to Single. Pen is IDisposable, so the caller owns the returned pen and should
        ' dispose of it.
        Dim ThePen As New System.Drawing.Pen(m_LineColor, CType(m_LineWidth, Single))
        ThePen.DashStyle = m_DashStyle
        ThePen.DashCap = m_DashCap
        Return ThePen
    End Function

    ''' <summary>
    ''' Returns a description of this cGraphPlotFunction
    ''' </summary>
    ''' <returns>String containing a description of this cGraphPlotFunction</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' In Visual Basic a Nothing string compares equal to "", so both an empty and a Nothing
        ' LegendText give "Plot Function".
        If m_LegendText <> "" Then
            Return m_LegendText
        Else
            Return "Plot Function"
        End If
    End Function

    ''' <summary>
    ''' The lambda names PlotPoints through the compiler rather than by a string literal, so
    ''' renaming the property keeps this call in step. The flag is passed on to
    ''' ModifyAttributeBrowsable unchanged.
    ''' </summary>
    Public Sub SetPointsBrowsable(ByVal Browsable As Boolean)
        With Me
            .ModifyAttributeBrowsable(Function(obj As cGraphPlotFunction) obj.PlotPoints, Browsable)
        End With
    End Sub

#End Region

#Region "PropertyNameSorter"

    ''' <summary>
    ''' Used to sort the order in which properties appear in a property grid.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

        ''' <summary>
        ''' Ten entries (indices 0 to 9) list the properties in grid order, with legend settings
        ''' first and scale factors last. A new browsable property needs the array enlarged and an
        ''' entry added here.
        ''' </summary>
        Public Sub New()

            With Me
                ' SortOrder(9) declares ten slots, and every slot is filled below. DashStyle,
                ' DashCap, IgnoreWhenScaling and FillPlot are not listed.
                Dim SortOrder(9) As String
                SortOrder(0) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.LegendText)
                SortOrder(1) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.ExcludeFromLegend)
                SortOrder(2) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.PlotPoints)
                SortOrder(3) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.Visible)
                SortOrder(4) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.ShowMarker)
                SortOrder(5) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.MarkerShape)
                SortOrder(6) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.LineColor)
                SortOrder(7) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.LineWidth)
                SortOrder(8) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.ScaleFactorX)
                SortOrder(9) = .GetPropertyName(Function(obj As cGraphPlotFunction) obj.ScaleFactorY)
                ' The local array is handed to the base's SortOrder property only after it is
                ' fully filled.
                Me.SortOrder = SortOrder
            End With

        End Sub
    End Class

#End Region

#Region "Custom Property Attribute Types"

    ''' <summary>
    ''' Lets the properties above use a description attribute through cDescriptionAttribute. The
    ''' text goes to the base class unchanged.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        ''' Reports cGraphPlotFunction to the base attribute class. The three attribute classes
        ''' below return the same type.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotFunction)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Receives category strings such as the constants above and passes them unchanged to
    ''' cCategoryAttributeBase.
    ''' </summary>
    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotFunction)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Carries the grid label, such as "Points" or "Legend Text", to cDisplayNameAttributeBase.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotFunction)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Passes a default field name, a show flag and an optional repeat flag, False unless given, to
    ''' cUserTableAttributeBase.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String,
                       ByVal ShowField As Boolean,
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        ''' <summary>
        ''' As with the other nested attributes, this ties the attribute to cGraphPlotFunction.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(cGraphPlotFunction)
            End Get
        End Property

    End Class

#End Region

End Class
