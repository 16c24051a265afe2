' Provides a base form that shows a plot in a picture box beside one or more property grids for
' plot parameters, with a toolbar for saving, printing, capturing, tables, reports and zoom reset.
' A derived form fills tabDisplayText, then calls InitializeForm to build one property grid per
' tab and create the graph through the overridable SetNewGraph. It also calls AddToolStripItems,
' whose WithEvents buttons wire the Handles-based menu handlers. Save, Table, CreateReport,
' refresh, drag and drop are overridable hooks that default to doing nothing or to a "not
' implemented" message. The graph's zoom event toggles the reset-zoom button and is re-raised to
' listeners of this form.
Imports System.ComponentModel
Imports ZenleLixHtmlHelpViewer
Public Class fDisplayGraphBase
    Inherits fFormBase

    ''' <summary>
    ''' Tab captions, set before InitializeForm runs; the count decides between a single untabbed
    ''' grid and one tab page per caption.
    ''' </summary>
    Protected tabDisplayText As New List(Of String)
    Protected propertyGrid() As PropertyGrid
    Protected tabPage() As TabPage
    ''' <summary>
    ''' Highest index of propertyGrid and tabPage, so both arrays hold uBoundPropertyGrid + 1
    ''' elements.
    ''' </summary>
    Protected uBoundPropertyGrid As Integer

    ''' <summary>
    ''' WithEvents so that assigning a graph in SetNewGraph attaches
    ''' graph_PlotArea_ZoomStatusChanged automatically.
    ''' </summary>
    Public WithEvents graph As cGraph

    Private m_ShowLblMaxMin As Boolean
    Private m_ShowLblCoordinates As Boolean

    ''' <summary>
    ''' Declared WithEvents so that the instances created in AddToolStripItems become the sources
    ''' for the Handles clauses further down; until then those handlers receive nothing.
    ''' </summary>
    Protected WithEvents saveButton As ToolStripButton
    Protected WithEvents printButton As ToolStripButton
    Protected WithEvents captureButton As ToolStripDropDownButton
    Protected WithEvents tableButton As ToolStripDropDownButton
    Protected WithEvents reportButton As ToolStripDropDownButton
    Protected WithEvents parametersButton As ToolStripButton
    Protected WithEvents refreshButton As ToolStripButton
    Protected WithEvents dragButton As ToolStripButton
    Protected WithEvents clearZoomPanButton As ToolStripButton

    ''' <summary>
    ''' Holds table data for derived forms; this class never fills or reads it.
    ''' </summary>
    Protected tableData As DataTable
    Protected analysisDateTimeStampForCurrentPlot As Integer = -99
    Public forcePlot As Boolean = False
    Private formattedText As String
    Private unformattedText As String
    Private Enum eCaptureBitmapType As Integer
        EntireForm = 1
        PlotOnly
    End Enum
    Private Const BMPEntire As String = "BMPEntire"
    Private Const BMPPlotOnly As String = "BMPPlotOnly"
    Private Const EMFPlotOnly As String = "EMFPlotOnly"
    Private Const ReportSummary As String = "ReportSummary"
    Private Const ReportDetailed As String = "ReportDetailed"
    Private Const ParametersShow As String = "ParametersShow"
    Private Const ParametersHide As String = "ParametersHide"
    Public IsAnimating As Boolean = False
    Public AnimationStep As Integer = 0


    Public Event PlotArea_ZoomStatusChanged(ByVal IsZoomed As Boolean)

    Public Sub New()
        ' The parameterless form takes its model from the application object model, cast to
        ' cModel.
        MyBase.New(CType(xApplication.ObjectModel, cModel))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = xApplication.MDIIcon
        Call StandardForm(Me)

    End Sub
    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = xApplication.MDIIcon
        Call StandardForm(Me)

    End Sub

    Public Property ShowLblMaxMin() As Boolean
        Get
            Return m_ShowLblMaxMin
        End Get
        Set(value As Boolean)
            m_ShowLblMaxMin = value
        End Set
    End Property

    Public Property ShowLblCoordinates() As Boolean
        Get
            Return m_ShowLblCoordinates
        End Get
        Set(value As Boolean)
            m_ShowLblCoordinates = value
        End Set
    End Property


    ''' <summary>
    ''' Must run after tabDisplayText is filled; calling it again replaces the grids and graph,
    ''' because the arrays are re-dimensioned and the tab pages cleared.
    ''' </summary>
    Protected Overridable Sub InitializeForm()

        'there are as many property grids as tabs
        If tabDisplayText.Count = 0 Then  'there is no tab control
            uBoundPropertyGrid = 0
            ReDim propertyGrid(uBoundPropertyGrid)
            TabControl1.Visible = False
            propertyGrid(uBoundPropertyGrid) = New PropertyGrid
            With propertyGrid(uBoundPropertyGrid)
                .Dock = DockStyle.Fill
                .ToolbarVisible = False
                .LineColor = Color.LightGray
                SplitContainer1.Panel1.Controls.Add(propertyGrid(uBoundPropertyGrid))
            End With
        Else
            ' For example, three captions give uBoundPropertyGrid = 2 and pages named TabPage1 to
            ' TabPage3, each filled by its own grid.
            uBoundPropertyGrid = tabDisplayText.Count - 1
            ReDim tabPage(uBoundPropertyGrid)
            ReDim propertyGrid(uBoundPropertyGrid)
            TabControl1.Dock = DockStyle.Fill
            ' Clearing first drops any designer or earlier pages, so the tab count matches the
            ' caption list.
            TabControl1.TabPages.Clear()
            For i As Integer = 0 To uBoundPropertyGrid
                tabPage(i) = New TabPage(tabDisplayText(i))
                tabPage(i).Name = "TabPage" & CStr(i + 1)
                propertyGrid(i) = New PropertyGrid
                With propertyGrid(i)
                    .Dock = DockStyle.Fill
                    .ToolbarVisible = False
                    .LineColor = Color.LightGray
                    tabPage(i).Controls.Add(propertyGrid(i))
                End With
                TabControl1.TabPages.Add(tabPage(i))
            Next
        End If

        ' The graph is created through the overridable SetNewGraph, so a derived form can supply a
        ' different graph before the labels and zoom events are attached to it.
        SetNewGraph()
        With graph
            .Container = xApplication.ObjectModel
            Call .SetMaxMinLabel(lblMaxMin)
            Call .SetCoordinatesLabel(lblCoordinates)
            .ZoomEventsActive = True
        End With

        'Initialize the plot with two dummy lines

        Dim line As cGraphLine

        ' A red horizontal line drawn at the graph's Y1 coordinate and a red vertical line at its
        ' X1 coordinate are added in that order.
        line = New cGraphLine
        With line
            .LineType = cGraph.eLineType.HorizontalAtY1Coord
            .LineColor = Color.Red
            .LineWidth = 1
        End With
        graph.GraphLine.Add(line)

        line = New cGraphLine
        With line
            .LineType = cGraph.eLineType.VerticalAtX1Coord
            .LineColor = Color.Red
            .LineWidth = 1
        End With
        graph.GraphLine.Add(line)


    End Sub

    Protected Overridable Sub SetNewGraph()
        ' Binds the graph to this form and PictureBox1; overriding forms must still assign the
        ' graph field so that the WithEvents zoom handler stays attached.
        graph = New cGraph(Me, PictureBox1, "")
    End Sub

    ''' <summary>
    ''' Builds the toolbar; the tooltip texts here are fixed English strings, while the table menu
    ''' texts are localized.
    ''' </summary>
    Protected Overridable Sub AddToolStripItems()

        ToolStrip1.ImageScalingSize = New Size(20, 20)
        ToolStrip1.ShowItemToolTips = True


        saveButton = New ToolStripButton(My.Resources.msFileSave20)
        ' White pixels in each toolbar image are drawn transparent.
        saveButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        saveButton.ToolTipText = "Save plot to tree"
        ToolStrip1.Items.Add(saveButton)
        ' Save, Print and Table are attached with AddHandler, so overriding them in a derived form
        ' changes what these buttons do.
        AddHandler saveButton.Click, AddressOf Save

        printButton = New ToolStripButton(My.Resources.msFilePrintGraphics20)
        printButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        printButton.ToolTipText = "Print plot"
        ToolStrip1.Items.Add(printButton)
        AddHandler printButton.Click, AddressOf Print

        captureButton = New ToolStripDropDownButton(My.Resources.msFileCapturePicture20)
        captureButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        captureButton.ToolTipText = "Capture picture"
        DirectCast(captureButton.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        ToolStrip1.Items.Add(captureButton)

        With captureButton.DropDownItems.Add("Bitmap of Entire Form...")
            ' Menu items are told apart by Name in the DropDownItemClicked handlers, so these
            ' constants must match the Select Case branches.
            .Name = BMPEntire
        End With

        With captureButton.DropDownItems.Add("Bitmap of Plot Only...")
            .Name = BMPPlotOnly
        End With

        With captureButton.DropDownItems.Add("Enhanced Metafile of Plot Only...")
            .Name = EMFPlotOnly
        End With

        ' These localized texts serve both as menu captions and as the values IsFormattedTable
        ' compares against, so they must be set before any table click is handled.
        formattedText = cI18N.GT("Formatted", "fDisplayGraphBase")
        unformattedText = cI18N.GT("Unformatted", "fDisplayGraphBase")

        tableButton = New ToolStripDropDownButton(My.Resources.tsTable)
        tableButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        tableButton.ToolTipText = "Show Table"

        tableButton.DropDownItems.Add(formattedText)
        tableButton.DropDownItems.Add(unformattedText)

        ToolStrip1.Items.Add(tableButton)
        AddHandler tableButton.DropDownItemClicked, AddressOf Table

        reportButton = New ToolStripDropDownButton(My.Resources.msFileCreateReport20)
        reportButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        reportButton.ToolTipText = "Show report"
        DirectCast(reportButton.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        ToolStrip1.Items.Add(reportButton)

        With reportButton.DropDownItems.Add("Summary Report")
            .Name = ReportSummary
        End With

        With reportButton.DropDownItems.Add("Detailed Report")
            .Name = ReportDetailed
        End With


        dragButton = New ToolStripButton(My.Resources.msMovePointsLinesAreas16)
        dragButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        dragButton.ToolTipText = "Mouse down here to drag plot to a model window or to the Model tab on the tree"
        Dim itemIndex As Integer
        itemIndex = ToolStrip1.Items.Add(dragButton)
        ToolStrip1.Items.Item(itemIndex).Alignment = ToolStripItemAlignment.Right

        parametersButton = New ToolStripButton(My.Resources.msOptionsShowModelExplorer20)
        parametersButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        parametersButton.ToolTipText = "Show/hide plot parameters"
        ' Starts checked to match the parameter panel being visible; CheckOnClick flips Checked
        ' before Click is raised, so parametersButton_Click sees the new state.
        parametersButton.Checked = True
        parametersButton.CheckOnClick = True
        itemIndex = ToolStrip1.Items.Add(parametersButton)
        ToolStrip1.Items.Item(itemIndex).Alignment = ToolStripItemAlignment.Right

        refreshButton = New ToolStripButton(My.Resources.miRefreshWindow)
        refreshButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        refreshButton.ToolTipText = "Refresh the display with the latest parameters"
        itemIndex = ToolStrip1.Items.Add(refreshButton)
        ToolStrip1.Items.Item(itemIndex).Alignment = ToolStripItemAlignment.Right

        clearZoomPanButton = New ToolStripButton(My.Resources.msViewPreviousZoom20)
        clearZoomPanButton.ImageTransparentColor = Color.FromArgb(255, 255, 255)
        clearZoomPanButton.ToolTipText = "Reset zoom and pan to default"
        itemIndex = ToolStrip1.Items.Add(clearZoomPanButton)
        ToolStrip1.Items.Item(itemIndex).Alignment = ToolStripItemAlignment.Right
        ' Hidden until the graph reports a zoomed state through graph_PlotArea_ZoomStatusChanged.
        ToolStrip1.Items.Item(itemIndex).Visible = False

    End Sub

    Protected Overridable Sub Save(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Print(ByVal sender As Object, ByVal e As System.EventArgs)
        graph.Print()
    End Sub
    Protected Overridable Sub Table(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        cPgmMsgBox.Display("Tables are not implemented for this display.", MsgBoxStyle.Exclamation)
    End Sub

    Protected Overridable Sub CreateReport(ByVal isSummary As Boolean)
        cPgmMsgBox.Display("Reports are not implemented for this display.", MsgBoxStyle.Exclamation)
    End Sub
    ''' <summary>
    ''' True only when the clicked item's text equals the localized "Formatted" caption; any other
    ''' item, including "Unformatted", gives False.
    ''' </summary>
    Protected Function IsFormattedTable(e As System.Windows.Forms.ToolStripItemClickedEventArgs) As Boolean
        Return (e.ClickedItem.Text = formattedText)
    End Function
    Private Sub reportButton_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles reportButton.DropDownItemClicked
        ' Closing the drop-down first keeps the menu from staying over the form while a report is
        ' built.
        reportButton.HideDropDown()
        Select Case e.ClickedItem.Name
            Case ReportSummary
                CreateReport(True)
            Case ReportDetailed
                CreateReport(False)
        End Select
    End Sub
    Private Sub captureButton_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles captureButton.DropDownItemClicked
        ' Closing the menu first keeps it out of any screen capture that follows.
        captureButton.HideDropDown()
        Select Case e.ClickedItem.Name
            Case BMPEntire
                CaptureBitmap(eCaptureBitmapType.EntireForm)
            Case BMPPlotOnly
                CaptureBitmap(eCaptureBitmapType.PlotOnly)
            Case EMFPlotOnly
                Dim file As New SaveFileDialog
                With file
                    .DefaultExt = "emf"
                    .Title = "Save bitmap"
                    .FileName = ""
                    .Filter = "Enhanced Metafile Files (*.emf)|*.emf"
                    .Filter = .Filter & "|All Files (*.*)|*.*"
                    .FilterIndex = 1

                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' Lets the closed dialog's area repaint before the graph is saved.
                        Application.DoEvents()

                        graph.SaveEMF(.FileName)

                    End If

                End With
        End Select

    End Sub
    ''' <summary>
    ''' Copies pixels straight from the screen, so whatever is drawn on top of the form or plot at
    ''' that moment ends up in the image too.
    ''' </summary>
    Private Sub CaptureBitmap(ByVal captureBitmapType As eCaptureBitmapType)
        Dim file As New SaveFileDialog
        Dim ext As String
        With file
            .DefaultExt = "jpg"
            .Title = "Save bitmap"
            .FileName = ""
            .Filter = "Bitmap Files (*.bmp)|*.bmp"
            .Filter = .Filter & "|JPEG (*.jpg,*.jpeg,*.jpe,*.jfif)|*.jpg;*.jpeg;*.jpe;*.jfif"
            .Filter = .Filter & "|GIF (*.gif)|*.gif"
            .Filter = .Filter & "|TIFF (*.tif,*.tiff)|*.tif;*.tiff"
            .Filter = .Filter & "|PNG (*.png)|*.png"
            .Filter = .Filter & "|All Picture Files|*.bmp;*.jpg;*.jpeg;*.jpe;*.jfif;*.gif;*.tif;*.tiff;*.png"
            .Filter = .Filter & "|All Files (*.*)|*.*"
            ' FilterIndex 2 preselects the JPEG entry, matching DefaultExt.
            .FilterIndex = 2

            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Application.DoEvents()

                Dim imageFormat As Imaging.ImageFormat = Imaging.ImageFormat.Jpeg
                ' The format follows the chosen extension, lower-cased without its dot; an
                ' extension not listed, such as ".xyz" from All Files, keeps the JPEG default.
                ext = LCase(System.IO.Path.GetExtension(.FileName)).TrimStart("."c)
                Select Case ext
                    Case "bmp", "dib"
                        imageFormat = Imaging.ImageFormat.Bmp
                    Case "jpg", "jpeg", "jpe", "jfif"
                        imageFormat = Imaging.ImageFormat.Jpeg
                    Case "gif"
                        imageFormat = Imaging.ImageFormat.Gif
                    Case "tif", "tiff"
                        imageFormat = Imaging.ImageFormat.Tiff
                    Case "png"
                        imageFormat = Imaging.ImageFormat.Png
                End Select

                Dim rect As Rectangle = Nothing
                Dim relativeToScreenRect As Rectangle = Nothing
                Select Case captureBitmapType
                    Case eCaptureBitmapType.EntireForm
                        ' Bounds are relative to the parent, so they are converted to screen
                        ' coordinates through the parent; a form without a parent already has
                        ' screen-relative bounds.
                        rect = Me.Bounds
                        If CType(Me, Control).Parent Is Nothing Then
                            relativeToScreenRect = rect
                        Else
                            relativeToScreenRect = CType(Me, Control).Parent.RectangleToScreen(rect)
                        End If
                    Case eCaptureBitmapType.PlotOnly
                        ' The picture box's bounds are converted through its own parent, which
                        ' yields its screen position.
                        rect = PictureBox1.Bounds
                        relativeToScreenRect = PictureBox1.Parent.RectangleToScreen(rect)
                End Select
                Dim bm As Image = Nothing
                ' The bitmap matches the captured area; a zero width or height makes the Bitmap
                ' constructor throw.
                Dim b As New Bitmap(rect.Width, rect.Height, Imaging.PixelFormat.Format32bppArgb)
                Dim g As Graphics = Graphics.FromImage(b)

                Dim xOffset, yOffset As Integer
                ' The offset is the screen position of the chosen area's outer top-left corner,
                ' e.g. Bounds at (10,20) inside a parent whose client origin is at screen
                ' (100,150) gives an offset of (110,170).
                xOffset = relativeToScreenRect.X
                yOffset = relativeToScreenRect.Y

                ' Copies rect.Size pixels from the screen offset into the bitmap's top-left
                ' corner.
                g.CopyFromScreen(xOffset, yOffset, 0, 0, rect.Size, CopyPixelOperation.SourceCopy)
                bm = b

                bm.Save(.FileName, imageFormat)
                g.Dispose()
                b.Dispose()
            End If
        End With

    End Sub
    Private Sub parametersButton_Click(sender As Object, e As EventArgs) Handles parametersButton.Click
        If parametersButton.Checked Then
            ' Collapsing Panel1 hides the property grids and gives the plot panel the full width.
            SplitContainer1.Panel1Collapsed = False
        Else
            SplitContainer1.Panel1Collapsed = True
        End If
    End Sub
    Protected Overridable Sub HScrollBar2_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar2.Scroll

    End Sub
    Private Sub CloseForm(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fits the plot into the space left below the two labels and above the scroll bar; for example
    ''' a client height of 400 with 20-pixel labels and a visible 17-pixel scroll bar gives 400 - 20
    ''' - 20 - 17 = 343.
    ''' </summary>
    Private Sub SplitContainer1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer1.Resize

        Dim HScrollBarHeight As Integer = HScrollBar2.Height

        If HScrollBar2.Visible = False Then
            HScrollBarHeight = 0
        End If

        PictureBox1.Height = SplitContainer1.Panel2.ClientRectangle.Height - lblMaxMin.Height - lblCoordinates.Height - HScrollBarHeight

        ' Resize can fire while the designer layout runs, before InitializeForm has created the
        ' graph.
        If graph IsNot Nothing Then
            graph.DrawNow(False)
        End If

    End Sub

    ''' <summary>
    ''' Shows the reset button only while zoomed and passes the state on to listeners of this form.
    ''' </summary>
    Private Sub graph_PlotArea_ZoomStatusChanged(IsZoomed As Boolean) Handles graph.PlotArea_ZoomStatusChanged
        clearZoomPanButton.Visible = IsZoomed
        RaiseEvent PlotArea_ZoomStatusChanged(IsZoomed)
    End Sub
    Private Sub clearZoomPanButton_Click(sender As Object, e As EventArgs) Handles clearZoomPanButton.Click
        graph.ClearZoom()
    End Sub
    Protected Overridable Sub refreshButton_Click(sender As Object, e As EventArgs) Handles refreshButton.Click

    End Sub
    ''' <summary>
    ''' Keeps this display open when the model is locked.
    ''' </summary>
    Public Overrides Function CloseFormWhenModelIsLocked() As Boolean
        Return False
    End Function
    Protected Overridable Sub PictureBox1_DragDrop(sender As Object, e As DragEventArgs) Handles PictureBox1.DragDrop

    End Sub

    Protected Overridable Sub PictureBox1_DragEnter(sender As Object, e As DragEventArgs) Handles PictureBox1.DragEnter
        ' Refuses every drop by default, so PictureBox1_DragDrop is only reached when a derived
        ' form sets an effect here.
        e.Effect = DragDropEffects.None
    End Sub
    Protected Overridable Sub dragButton_MouseDown(sender As Object, e As MouseEventArgs) Handles dragButton.MouseDown
    End Sub

End Class
