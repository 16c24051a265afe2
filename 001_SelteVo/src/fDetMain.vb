Option Compare Text

''' <summary>
''' The detailer's main window: the model tree the detailed objects fill, the list of drawings and
''' the current drawing in a drawing viewer, with the commands to edit a view's text, print a view,
''' save and open a detailing project and close the session.
''' </summary>
Public Class fDetMain
    Inherits System.Windows.Forms.Form

    Private WithEvents myTree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private WithEvents myList As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private WithEvents myPic As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private WithEvents myViewer As cGrViewerDrawing
    Private myHost As New cDetailerMain
    Private myView As cGrView2D

    ''' <summary>
    ''' Runs the main window until it closes.
    ''' </summary>
    Public Shared Function ShowMainWindow() As FunctionResponse
        Application.Run(New fDetMain)
        Return FunctionResponse.OK
    End Function

    Public Sub New()
        MyBase.New()
        Me.Text = cAppDet.DetActivation.FormCaption
        Me.Size = New Size(1200, 860)
        Me.StartPosition = FormStartPosition.CenterScreen

        Dim zMenu As New MenuStrip
        Dim zFile As New ToolStripMenuItem("&File")
        zFile.DropDownItems.Add("&Open Detailing...", Nothing, AddressOf miOpen_Click)
        zFile.DropDownItems.Add("&Save Detailing...", Nothing, AddressOf miSave_Click)
        zFile.DropDownItems.Add(New ToolStripSeparator)
        zFile.DropDownItems.Add("&Print View...", Nothing, AddressOf miPrint_Click)
        zFile.DropDownItems.Add(New ToolStripSeparator)
        zFile.DropDownItems.Add("&Close", Nothing, AddressOf miClose_Click)
        Dim zEdit As New ToolStripMenuItem("&Edit")
        zEdit.DropDownItems.Add("Edit View &Text...", Nothing, AddressOf miEditText_Click)
        zMenu.Items.AddRange(New ToolStripItem() {zFile, zEdit})

        Dim zMain As New SplitContainer With {.Dock = DockStyle.Fill}
        Dim zLeft As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        zLeft.Panel1.Controls.Add(myTree)
        zLeft.Panel2.Controls.Add(myList)
        zMain.Panel1.Controls.Add(zLeft)
        zMain.Panel2.Controls.Add(myPic)
        Me.Controls.Add(zMain)
        Me.Controls.Add(zMenu)
        Me.MainMenuStrip = zMenu
        zMain.SplitterDistance = 300
        zLeft.SplitterDistance = 430

        myViewer = New cGrViewerDrawing(myPic)
        myViewer.DrawMode = GrViewerModes.SelectGen
        UpdateFromSession()
    End Sub

    ''' <summary>
    ''' Fills the tree from the active sub models and the list from the session's drawings, and
    ''' shows the first drawing.
    ''' </summary>
    Public Sub UpdateFromSession()
        myTree.Nodes.Clear()
        Dim zModel As cDetailedModel = cAppDet.DetModel
        If zModel IsNot Nothing Then
            For I As Integer = 0 To zModel.SubModelCount - 1
                If zModel.IsSubModelActive(I) Then
                    Dim zNode As TreeNode = myTree.Nodes.Add(zModel.SubModelCaption(I))
                    zNode.Name = "SM" & I
                    zModel.SubModel(I).UpdateTreeNode(zNode)
                End If
            Next
        End If
        myList.Items.Clear()
        For I As Integer = 0 To cAppDet.Drawings.Count - 1
            myList.Items.Add(cAppDet.Drawings(I).Caption)
        Next
        If myList.Items.Count > 0 Then myList.SelectedIndex = 0 Else ShowDrawing(-1)
    End Sub

    Public ReadOnly Property CurrentDrawing As cDrawing
        Get
            If myList.SelectedIndex < 0 Then Return Nothing
            Return cAppDet.Drawings(myList.SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' The view picked on the current drawing, else its first view.
    ''' </summary>
    Public ReadOnly Property CurrentView As cGrView2D
        Get
            If myView IsNot Nothing Then Return myView
            Dim zDrg As cDrawing = CurrentDrawing
            If zDrg Is Nothing OrElse zDrg.GrViews.Count = 0 Then Return Nothing
            Return zDrg.GrViews(0)
        End Get
    End Property

    Public Sub ShowDrawing(ByVal inIndex As Integer)
        myView = Nothing
        If inIndex < 0 Or inIndex >= cAppDet.Drawings.Count Then
            myViewer.GraphicModel = New cGraphicModel
        Else
            myViewer.GraphicModel = cAppDet.Drawings(inIndex)
        End If
        myViewer.ResetView()
    End Sub

    Private Sub myList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles myList.SelectedIndexChanged
        ShowDrawing(myList.SelectedIndex)
    End Sub

    ''' <summary>
    ''' A view node (its Tag is the base view) shows the drawing that holds the view's copy, zoomed
    ''' to it, and makes that copy the current view.
    ''' </summary>
    Private Sub myTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles myTree.AfterSelect
        Dim zBV As cDetBaseView = TryCast(e.Node.Tag, cDetBaseView)
        If zBV Is Nothing Then Return
        For I As Integer = 0 To cAppDet.Drawings.Count - 1
            For Each zView As cGrView2D In cAppDet.Drawings(I).GrViews
                If zView.BaseViewID = zBV.IDName Then
                    myList.SelectedIndex = I
                    myView = zView
                    myViewer.ZoomToBounds(zView.GetBounds)
                    myViewer.RefreshDisplay()
                    Return
                End If
            Next
        Next
        ' A view on no drawing is shown by itself (made first when it never was).
        If zBV.DetailedObject Is Nothing Then Return
        myList.SelectedIndex = -1
        myView = zBV.DetailedObject.GetNewViewCopy(zBV.IDName, zBV.Caption)
        If myView Is Nothing Then Return
        myViewer.GraphicModel = New cGraphicModel
        myViewer.GraphicModel.GrObjects.Add(myView, "")
        myViewer.ResetView()
    End Sub

    Private Sub myPic_Resize(sender As Object, e As EventArgs) Handles myPic.Resize
        If myViewer IsNot Nothing AndAlso myPic.Width > 0 AndAlso myPic.Height > 0 Then myViewer.ResetView()
    End Sub

    Private Sub myViewer_ObjectsSelected(sender As cGraphicViewerGDI, SelList As cGraphicObjects) Handles myViewer.ObjectsSelected
        myView = Nothing
        If SelList IsNot Nothing AndAlso SelList.Count > 0 AndAlso TypeOf SelList(0) Is cGrView2D Then myView = SelList(0)
    End Sub

    ''' <summary>
    ''' Edits the current view's text and dimension lines; OK writes them back to the view.
    ''' </summary>
    Public Function EditViewText() As UserResponseTypes
        Dim zView As cGrView2D = CurrentView
        If zView Is Nothing Then Return UserResponseTypes.None
        Dim zEd As New fCDEditorText
        zEd.GRView2D = zView
        zEd.ShowDialog(Me)
        myViewer.RefreshDisplay()
        Return zEd.UserResponse
    End Function

    Public Function PrintView() As UserResponseTypes
        Dim zView As cGrView2D = CurrentView
        If zView Is Nothing Then Return UserResponseTypes.None
        Dim zDlg As New fCDFilePrintView
        zDlg.GrView = zView
        zDlg.ShowDialog(Me)
        Return zDlg.UserResponse
    End Function

    Public Function SaveDetailing(ByVal inFile As String) As FunctionResponse
        Return myHost.SaveDetailing(inFile, True, True, True)
    End Function

    Public Function OpenDetailing(ByVal inFile As String) As FunctionResponse
        Dim zModel As cDetailedModel = myHost.OpenDetailing(inFile)
        UpdateFromSession()
        If zModel Is Nothing Then Return FunctionResponse.NotOK
        Return FunctionResponse.OK
    End Function

    Private Sub miEditText_Click(sender As Object, e As EventArgs)
        EditViewText()
    End Sub

    Private Sub miPrint_Click(sender As Object, e As EventArgs)
        PrintView()
    End Sub

    Private Sub miSave_Click(sender As Object, e As EventArgs)
        Using zDlg As New SaveFileDialog With {.Filter = "Detailing Project (*.xml)|*.xml|All Files (*.*)|*.*",
                                               .InitialDirectory = cAppDet.DetActivation.GetFilePath,
                                               .FileName = cAppDet.DetActivation.GetFileNameWOPathAndExt & ".xml"}
            If zDlg.ShowDialog(Me) = DialogResult.OK Then SaveDetailing(zDlg.FileName)
        End Using
    End Sub

    Private Sub miOpen_Click(sender As Object, e As EventArgs)
        Using zDlg As New OpenFileDialog With {.Filter = "Detailing Project (*.xml)|*.xml|All Files (*.*)|*.*",
                                               .InitialDirectory = cAppDet.DetActivation.GetFilePath}
            If zDlg.ShowDialog(Me) = DialogResult.OK Then OpenDetailing(zDlg.FileName)
        End Using
    End Sub

    Private Sub miClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' A session started by SAFE or ETABS hands its drawings and the return message back to the
    ''' host; a stand-alone session has no host files.
    ''' </summary>
    Private Sub fDetMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Select Case cAppDet.DetActivation.ProgName
            Case "SAFE", "ETABS"
                myHost.CloseApplication(Me)
        End Select
    End Sub
End Class
