' Runs a modal editor in which the text, dimension lines and callouts of one 2D view can be added,
' edited and arranged before they are written back into that view. Assigning GRView2D starts
' everything: it shifts the view to the origin, then InitializeDisplay fills a private graphic
' model with the view and its live entities, sizes the grid from the view's bounds and scale, and
' swaps in a fresh application undo list. Toolbar and menu handlers change that private model
' through myViewer, record undo entries and call SetMenuBAr to refresh which commands are enabled.
' OK runs UpdateView to push the model back into the view; closing the form in either case undoes
' the shift and restores the saved undo list.
Option Compare Text
Option Explicit On
Imports System.Math
Public Class fCDEditorText
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' The view being edited; GRView2D sets it, and the closing handlers return it to its original
    ''' position and state.
    ''' </summary>
    Private myView As cGrView2D
    ''' <summary>
    ''' Private model holding the view plus every editable entity; SelectedObjects, z-order and snap
    ''' geometry all come from here.
    ''' </summary>
    Private myGRModel As cGraphicModel
    ''' <summary>
    ''' Local clipboard filled by Copy and Cut and read by Paste; it holds clones, so later edits to
    ''' the model do not change what gets pasted.
    ''' </summary>
    Private myClipShapes As cGraphicObjects

    Private myPageSetup As sPageSetup
    ''' <summary>
    ''' Offset from the view's outline corner, removed when the view is assigned and added back when
    ''' the form closes.
    ''' </summary>
    Private myDx As Double
    Private myDy As Double
    ''' <summary>
    ''' Toolbar button of the current drawing tool; DrawEnded chooses its follow-up action by this
    ''' button's Name.
    ''' </summary>
    Private myDrawTool As ToolStripButton
    Private myCurrDrawProps As sDrawProperties
    Private myCurrTextProps As sTextProperties
    ''' <summary>
    ''' Template or newly created object for the active drawing tool, or Nothing for tools that draw
    ''' only a rubber-band line.
    ''' </summary>
    Private myCurrDrawObj As cGraphicEntity
    Private myCurrEntType As String
    Private myCurrEntID As String

    Private myEditNodes As Boolean = False
    ''' <summary>
    ''' Scale of the view, kept at 1 or more; it multiplies measured distances and is set as
    ''' ScaleFactor on each new entity.
    ''' </summary>
    Private myVScale As Double = 1
    Private myMinLength As Double = 0.1
    Private myDefOffset As Double = -2
    Private myMergeTol As Double = 0.01

    ''' <summary>
    ''' Declared WithEvents so DrawEnded, MouseMoveEnded and ObjectsSelected from the viewer reach
    ''' the handlers below.
    ''' </summary>
    Private WithEvents myViewer As cGraphicViewerGDI
    Private myDrawData As sDrawConstraintData

    ''' <summary>
    ''' The application's undo list from before this form opened, held here while the form uses its
    ''' own list and put back on closing.
    ''' </summary>
    Private myTempUndoList As cOperations
    Private myDrawViewFirst As Boolean
    Private myShowDrawForm As Boolean = False
    Private myViewAllowMove As Boolean

    ''' <summary>
    ''' Stays Cancel unless OK is chosen, so closing by any other route reports Cancel.
    ''' </summary>
    Private myUserResponse As UserResponseTypes = UserResponseTypes.Cancel

    ''' <summary>
    ''' Must be set before the form is used, because the setter is what creates myViewer and the
    ''' model; OnPaint checks for a missing viewer until then.
    ''' </summary>
    Public Property GRView2D() As cGrView2D
        Get
            Return myView
        End Get
        Set(ByVal Value As cGrView2D)
            myView = Value
            ' The scale is floored at 1, so a view drawn at 0.5 is treated as 1 for dimension text
            ' and entity scale factors.
            myVScale = myView.View2D.ScaleX
            If myVScale < 1 Then myVScale = 1

            myView.Selectable = False
            myView.Selected = False
            ' Moving by minus the outline's lower corner puts that corner at the origin; for a
            ' corner at (120, 40) the view moves by (-120, -40) and the closing handler moves it
            ' back by (120, 40).
            myDx = myView.Outline.X1
            myDy = myView.Outline.Y1

            myView.Move(-myDx, -myDy)
            ' Ghost is set while editing and cleared on closing, together with Selectable and
            ' Selected.
            myView.Ghost = True
            myDrawViewFirst = myView.DrawViewFirst
            Call InitializeDisplay()
            Try
                Me.Refresh()
            Catch ex As Exception
            End Try

        End Set
    End Property
    ''' <summary>
    ''' Returns OK only after miOK_Click has run; callers read this after the dialog closes to
    ''' decide whether to use GetUpdatedView.
    ''' </summary>
    Public Function UserResponse() As UserResponseTypes
        Return myUserResponse

    End Function
    ''' <summary>
    ''' Builds the model and viewer from myView, so it depends on GRView2D having set myView,
    ''' myDrawViewFirst and the offset first.
    ''' </summary>
    Private Function InitializeDisplay() As FunctionResponse
        Try
            Me.Refresh()
        Catch ex As Exception
        End Try

        cApp.SizingHandleRegen = True

        myViewer = New cGraphicViewerGDI(Me.picMain)
        myGRModel = New cGraphicModel
        myClipShapes = New cGraphicObjects()
        Dim GrEnts As cGraphicEntities
        Dim R As sBounds2D
        Dim W As Double
        Dim H As Double

        ' The view itself joins the z-ordered model with the lowest or highest possible order, so
        ' it sits below or above every entity depending on DrawViewFirst.
        If myDrawViewFirst = True Then
            myView.ZOrder = Integer.MinValue
        Else
            myView.ZOrder = Integer.MaxValue
        End If

        ' The view is the first object added to the fresh model; UpdateView relies on this and
        ' starts its loop past it.
        myGRModel.GrObjects.Add(myView)
        myGRModel.UseZOrder = True

        GrEnts = myView.GetViewEntities()
        Dim I As Integer
        Dim J As Integer
        ' Only entities whose Alive flag is set are added, from both the view's own entities and
        ' its drawn entities; entities already deleted do not appear in the editor.
        For I = 0 To GrEnts.Count - 1
            If GrEnts(I).Alive = True Then
                myGRModel.GrObjects.Add(GrEnts.Item(I))
            End If
        Next

        GrEnts = myView.DrawnEntities
        For J = 0 To GrEnts.Count - 1
            If GrEnts(J).Alive = True Then
                myGRModel.GrObjects.Add(GrEnts.Item(J))
            End If

        Next

        R = myView.ProjectedBounds
        Dim Scl As Double = myView.View2D.ScaleX
        W = R.Width
        H = R.Height
        Dim S As Double = R.AverageSize
        ' Q is the view width at its drawing scale and chooses the grid spacing F and subdivision
        ' count. For W = 50 and Scl = 4, Q = 200, giving F = 3 and GNX = 4; F then becomes 3 / 4 =
        ' 0.75 model units. A Q of exactly 100 or 400 falls into the earlier branch, because the
        ' tests run in order.
        Dim Q As Double = W * Scl
        Dim F As Double
        Dim GNX As Integer
        If Q < 48 Then
            F = 1
            GNX = 12
        ElseIf Q >= 48 And Q <= 100 Then
            F = 2
            GNX = 6
        ElseIf Q >= 100 And Q <= 400 Then
            F = 3
            GNX = 4
        ElseIf Q >= 400 And Q <= 1000 Then
            F = 6
            GNX = 4
        ElseIf Q > 1000 Then
            F = 12
            GNX = 5

        End If

        ' Dividing by the scale keeps the grid a fixed size at drawing scale whatever the view's
        ' scale is.
        F = F / Scl
        myPageSetup = New sPageSetup(W, H, F, F, GNX, GNX)

        ' For an average size of 200 and Scl = 2, the sizing handles are 200 / 200 = 1 unit.
        cApp.SizingHandleSize = R.AverageSize / (Scl * 100)

        ' With myVScale = 4 this gives 0.25, which is one drawing unit at the view's scale.
        myMinLength = 1 / myVScale

        ' The constraint lengths are 20 grid steps; F = 0.75 gives 15.
        myDrawData = New sDrawConstraintData(GrDrawContraintTypes.None, 45, F * 20, F * 20, F * 20)


        Me.txtPic.BorderStyle = BorderStyle.FixedSingle
        Me.txtPic.Visible = False
        With myViewer
            .GraphicModel = myGRModel
            ' The viewer uses this hidden text box for in-place text editing, which AddTextBox
            ' starts.
            .TextBox = txtPic
            .SetPaperGrid(myPageSetup.GridX, myPageSetup.GridY, myPageSetup.GridNX, myPageSetup.GridNY)
            .ResetView()
            .DimensionScale = myVScale
            .ShowGrid = False
            .SnapGrid = False
            .SnapLineMids = False
            .SnapPoints = False
            .SnapLines = False
            .AllowMultiSelect = True
            ' Snapping and the grid start off; each snap menu item then switches its own option.
            .SelectionListForm = New fCDGenGRSelectedList
            .SignificantDigits = 4
            .ShowSelObjectCords = False

        End With

        myCurrDrawProps = New sDrawProperties(Color.Black, 1, Color.LightBlue)
        myCurrTextProps = New sTextProperties(Color.Black, "Arial", 8)
        ' Saved so FormClosing can restore the view's Moveable flag.
        myViewAllowMove = myView.Moveable

        Me.Text = " Edit/Modify View Text:" + myView.Caption
        ' Every undo entry made in this editor goes to a new list, so undoing here cannot reach
        ' operations from the main program; both closing handlers put the saved list back.
        myTempUndoList = cApp.UndoList
        cApp.UndoList = New cOperations
        Call SetMenuBAr()

    End Function

    ''' <summary>
    ''' Reverses the changes made when the view was assigned: the offset move, Ghost and Selectable,
    ''' and the swapped undo list.
    ''' </summary>
    Private Sub fCDEditorText_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        myView.Selectable = True
        myView.Ghost = False
        myView.Move(myDx, myDy)
        myView.Selected = True
        myView.Moveable = myViewAllowMove
        cApp.UndoList = myTempUndoList

    End Sub

    Private Sub fCDEditorText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sizes the form to 90% of the primary working area, e.g. 1728 by 936 on a 1920 by 1040
        ' working area, then centres it.
        Me.Width = Screen.PrimaryScreen.WorkingArea.Width * 0.9
        Me.Height = Screen.PrimaryScreen.WorkingArea.Height * 0.9
        Me.CenterToScreen()
        Me.Icon = cApp.AppIcon
        Me.HelpButton = True
        Try
            Me.Refresh()
            modGeneral.FixToolBarTranspareantColor(tbrMain)
        Catch ex As Exception
        End Try

        Call mDetHelp.SetSafeHelp(Me, hlpMain, AppHelpConstants.TwoPointExtension)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Painting is left entirely to the viewer, which draws into picMain; before a view is assigned
    ''' there is no viewer and nothing is drawn.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        If myViewer IsNot Nothing Then
            myViewer.RefreshDisplay()
        End If


    End Sub

    ''' <summary>
    ''' Runs on the same close as FormClosing and sets the same view flags and undo list again,
    ''' except that Moveable is set to False here.
    ''' </summary>
    Private Sub fCDEditorText_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        myView.Selectable = True
        myView.Ghost = False
        myView.Selected = True
        myView.Moveable = False
        cApp.UndoList = myTempUndoList

    End Sub
    ''' <summary>
    ''' Writes the edited model back into myView. Each object after the view itself is deselected;
    ''' untagged objects go into the view's drawn-entity list if they are still alive, and tagged
    ''' objects go to UpdateViewEntities. Deleted drawn entities are dropped because the list is
    ''' cleared first.
    ''' </summary>
    Private Function UpdateView() As FunctionResponse

        Dim OutList As cGraphicEntities
        Dim DrnList As cGraphicEntities
        OutList = New cGraphicEntities
        DrnList = myView.DrawnEntities
        DrnList.Clear()
        ' The loop starts at 1 to skip the view, which InitializeDisplay adds to the model first.
        For I As Integer = 1 To myGRModel.GrObjects.Count - 1
            myGRModel.GrObjects(I).Selected = False
            If myGRModel.GrObjects(I).Tag Is Nothing Then
                If myGRModel.GrObjects(I).Alive Then
                    DrnList.Add(myGRModel.GrObjects(I))
                End If
            Else
                ' Tagged objects are passed on whether alive or not, so UpdateViewEntities can
                ' apply deletions to the view's own entities.
                OutList.Add(myGRModel.GrObjects(I))
            End If
        Next

        myView.UpdateViewEntities(OutList)


    End Function
    ''' <summary>
    ''' Returns a clone, so later changes to the view held by this form do not reach the caller's
    ''' copy.
    ''' </summary>
    Public Function GetUpdatedView() As cGrView2D
        Return myView.Clone

    End Function

    ''' <summary>
    ''' Each right click starts with every item re-enabled, so items disabled for one object type
    ''' are not still disabled after the next click.
    ''' </summary>
    Private Sub picMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseDown

        Dim GrObj As cGraphicObject
        miTextProps1.Enabled = True
        miDimLineProps1.Enabled = True
        miTxtAlign.Enabled = True
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Right
                If myViewer.DrawMode = GrViewerModes.SelectGen Then
                    ' The context menu depends on the selection count: none shows mnuNoItem; one
                    ' object shows mnuOneTextDim with items made unavailable for its class;
                    ' several objects show the full menu.
                    Select Case myGRModel.SelectedObjects.Count
                        Case 0
                            mnuNoItem.Show(picMain, New Point(e.X, e.Y))
                        Case 1
                            GrObj = myGRModel.SelectedObjects.Item(0)
                            Select Case GrObj.ClassName
                                ' These ClassName values are short names and differ from the full
                                ' type names that the Copy, Cut and Delete filters compare
                                ' against.
                                Case "GrEntDimLine", "GrEntCOTextPointer", "GrEntCOTwoDotCall"
                                    miTextProps1.Enabled = False
                                    miTxtAlign.Enabled = False
                                Case "GrEntTextInRect"
                                    miDimLineProps1.Enabled = False
                            End Select
                            mnuOneTextDim.Show(picMain, New Point(e.X, e.Y))
                        Case Else
                            mnuOneTextDim.Show(picMain, New Point(e.X, e.Y))
                    End Select
                End If

        End Select

        Call SetMenuBAr()
    End Sub

    Private Sub fCDEditorText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Keys are passed to the viewer, which handles typing into the in-place text box and other
        ' key commands.
        myViewer.OnKeyDown(sender, e)
    End Sub

    Private Sub fCDEditorText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        myViewer.OnKeyPress(sender, e)
    End Sub

    Private Sub fCDEditorText_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        myViewer.OnKeyUp(sender, e)
    End Sub
#Region "TOOLBAR"

    ''' <summary>
    ''' Undoes only the newest entry. Paste and add entries are reversed by marking their objects
    ''' not alive, delete and cut entries by reviving them, and rotations by rotating back by the
    ''' stored angle. Any other entry goes first to the model and then to the viewer. The entry is
    ''' removed only when this form or the model reports success.
    ''' </summary>
    Private Sub miUndo_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miUndo.Click

        Dim I As Integer = cApp.UndoList.Count - 1
        Dim Resp As FunctionResponse = FunctionResponse.NotOK
        Dim UndoOPer As cOperation
        If I >= 0 Then
            'Undo it

            UndoOPer = cApp.UndoList.Item(I)
            Try
                Select Case UndoOPer.IDName
                    ' Soft deletion means undo only flips Alive; the objects stay in the model the
                    ' whole time, which is why UpdateView checks Alive.
                    Case "Paste", "Add Entity"
                        For J = 0 To UndoOPer.TargetObjets.Count - 1
                            CType(UndoOPer.TargetObjets(J), cGraphicObject).Alive = False
                        Next
                        myViewer.RefreshDisplay()
                        Resp = FunctionResponse.OK

                    Case "Delete", "Cut"
                        For J = 0 To UndoOPer.TargetObjets.Count - 1
                            CType(UndoOPer.TargetObjets(J), cGraphicObject).Alive = True
                        Next
                        Resp = FunctionResponse.OK


                    Case "RotateLocal", "Rotate", "Local Rotation"
                        For J = 0 To UndoOPer.TargetObjets.Count - 1
                            With CType(UndoOPer.TargetObjets(J), cGraphicObject)
                                ' The first stored parameter is the rotation angle, so rotating by
                                ' its negative reverses it, e.g. a 30 degree rotation is undone
                                ' with -30.
                                Dim Angle As Double = UndoOPer.Parameters(0)
                                .RotateZLocal(-Angle)
                            End With
                        Next
                        Resp = FunctionResponse.OK

                End Select
            Catch ex As Exception

            End Try

            If Resp = FunctionResponse.OK Then
                Call RefreshView()
                cApp.UndoList.Remove(I)
            Else
                Resp = myGRModel.UndoEnitityOperation(UndoOPer)
                If Resp = FunctionResponse.OK Then
                    cApp.UndoList.Remove(I)
                Else
                    myViewer.UndoOperation()


                End If
            End If


        End If
        Call SetMenuBAr()
    End Sub

    Private Sub miUndo_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles miUndo.MouseEnter
        Dim I As Integer = cApp.UndoList.Count - 1
        Dim UndoOper As cOperation
        If I >= 0 Then
            UndoOper = cApp.UndoList.Item(I)
            ' The tooltip shows the IDName of the newest entry, such as "Undo Paste".
            Me.miUndo.ToolTipText = "Undo " + UndoOper.IDName
        Else
            Me.miUndo.ToolTipText = "Nothing to Undo"
        End If
    End Sub

    ''' <summary>
    ''' Clones every selected object except the rebar and callout types listed, which are skipped
    ''' without notice. The clipboard is emptied only when something is selected, so clicking Copy
    ''' with nothing selected keeps the earlier contents.
    ''' </summary>
    Private Sub miCopy_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCopy.Click, miCopy2.Click, miCopy3.Click

        Dim ObjGr As cGraphicObject
        Dim I As Integer = myGRModel.SelectedObjects.Count
        If I > 0 Then
            myClipShapes.Clear()

            For J As Integer = 0 To I - 1
                Select Case myGRModel.SelectedObjects.Item(J).GetType.ToString
                    ' Matched against the full runtime type name, so this list must change if
                    ' these classes are renamed or moved to another namespace; Cut, Delete and
                    ' SetMenuBAr use the same list.
                    Case "SelteVo.cGrEntRebarCallExtent", "SelteVo.cGREntRebarExtent", "SelteVo.cGREntRebarExtentSingle", _
                            "SelteVo.cGrEntCOTextPointer", "SelteVo.cGrEntCOTwoDotCall", "SelteVo.cGrEntCOExtentWithDots", _
                            "SelteVo.cGrEntCOExtents"


                    Case Else
                        ObjGr = myGRModel.SelectedObjects.Item(J).Clone()
                        myClipShapes.Add(ObjGr)
                End Select

            Next
            myViewer.RefreshDisplay()
        End If
        Call SetMenuBAr()
    End Sub

    ''' <summary>
    ''' Each paste clones the clipboard again, so one copy can be pasted many times, and each copy
    ''' is offset by (0.2, 0.2) so it does not land on its source. All pasted objects form one
    ''' "Paste" undo entry.
    ''' </summary>
    Private Sub miPaste_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPaste.Click, miPaste1.Click

        Dim I As Integer = myClipShapes.Count
        Dim ObjGr As cGraphicObject
        Dim NewShapes As cGraphicObjects
        NewShapes = New cGraphicObjects
        If I > 0 Then
            For J As Integer = 0 To I - 1
                ObjGr = myClipShapes.Item(J).Clone()

                ObjGr.Move(0.2, 0.2)
                Try
                    With CType(ObjGr, cGraphicEntity)
                        ' A non-empty DisplayTag holds view options from which the line, text and
                        ' arrow styles are rebuilt for GDI+ output; the property dialogs clear the
                        ' tag so that styles set there are kept.
                        Dim ViewOpts As String = ObjGr.DisplayTag
                        If .DisplayTag <> "" Then
                            Dim T1 As sArrowHead = cApp.GetArrow1PropsFromViewOpts(ViewOpts)
                            Dim T2 As sArrowHead = cApp.GetArrow2PropsFromViewOpts(ViewOpts)
                            .DrawProperties = cApp.GetDrawPropertiesFromViewOpts(ViewOpts, OutputDevices.GDIPlus)
                            .TextProperties = cApp.GetTextPropertiesFromViewOpts(ViewOpts, OutputDevices.GDIPlus)
                            .SetArrowEnd(T2)
                            .SetArrowStart(T1)
                        End If
                    End With
                Catch ex As Exception
                End Try
                myGRModel.GrObjects.Add(ObjGr)
                NewShapes.Add(ObjGr)
            Next
            myViewer.RefreshDisplay()
            cApp.UndoList.AddNew("Paste", NewShapes)
        End If
        Call SetMenuBAr()
    End Sub


    ''' <summary>
    ''' Deletes by clearing Alive so undo can revive the same objects; the listed types are left in
    ''' place and are not recorded. No undo entry is made when every selected object was of a listed
    ''' type.
    ''' </summary>
    Private Sub miDelete_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDelete.Click, miDelete2.Click, miDelete3.Click

        Dim I As Integer = myGRModel.SelectedObjects.Count
        Dim NewShapes As cGraphicObjects
        NewShapes = New cGraphicObjects
        If I > 0 Then

            For J As Integer = 0 To I - 1
                Select Case myGRModel.SelectedObjects.Item(J).GetType.ToString
                    Case "SelteVo.cGrEntRebarCallExtent", "SelteVo.cGREntRebarExtent", "SelteVo.cGREntRebarExtentSingle", _
                            "SelteVo.cGrEntCOTextPointer", "SelteVo.cGrEntCOTwoDotCall", "SelteVo.cGrEntCOExtentWithDots", _
                            "SelteVo.cGrEntCOExtents"

                    Case Else
                        myGRModel.SelectedObjects.Item(J).Alive = False
                        NewShapes.Add(myGRModel.SelectedObjects.Item(J))

                End Select

            Next
            If NewShapes.Count > 0 Then
                cApp.UndoList.AddNew("Delete", NewShapes)
            End If
            Call RefreshView()
        End If
        Call SetMenuBAr()
    End Sub
    ''' <summary>
    ''' Combines Copy and Delete: each eligible object is cloned to the clipboard and the original
    ''' is marked not alive, under one "Cut" entry that undo reverses by reviving the originals.
    ''' </summary>
    Private Sub miCut_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCut.Click, miCut2.Click, miCut3.Click

        Dim I As Integer = myGRModel.SelectedObjects.Count
        Dim ObjGr As cGraphicObject
        Dim NewShapes As cGraphicObjects
        NewShapes = New cGraphicObjects
        If I > 0 Then
            myClipShapes.Clear()

            For J As Integer = 0 To I - 1
                Select Case myGRModel.SelectedObjects.Item(J).GetType.ToString
                    Case "SelteVo.cGrEntRebarCallExtent", "SelteVo.cGREntRebarExtent", "SelteVo.cGREntRebarExtentSingle", _
                            "SelteVo.cGrEntCOTextPointer", "SelteVo.cGrEntCOTwoDotCall", "SelteVo.cGrEntCOExtentWithDots", _
                            "SelteVo.cGrEntCOExtents"

                    Case Else
                        ObjGr = myGRModel.SelectedObjects.Item(J).Clone()
                        myClipShapes.Add(ObjGr)
                        myGRModel.SelectedObjects.Item(J).Alive = False
                        NewShapes.Add(myGRModel.SelectedObjects.Item(J))

                End Select

            Next
            If NewShapes.Count > 0 Then
                cApp.UndoList.AddNew("Cut", NewShapes)
            End If
            Call RefreshView()
        End If
        Call SetMenuBAr()
    End Sub

    Private Sub miRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRefresh.Click


    End Sub

    Private Sub miZoomIn_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miZoomIn.Click
        myViewer.ZoomIn()
    End Sub

    Private Sub miZoomOut_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miZoomOut.Click
        myViewer.ZoomOut()

    End Sub

    Private Sub miZoomPrevious_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miZomPrevious.Click
        myViewer.ZoomPrevious()

    End Sub

    Private Sub miZoomWindow_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miZoomWindow.Click
        ' Only switches the mode; the viewer performs the zoom when the user drags a window.
        Me.myViewer.DrawMode = GrViewerModes.ZoomWindow
    End Sub

    Private Sub miZoomAll_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miZoomAll.Click
        myViewer.ResetView()
    End Sub

    Private Sub miPan_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPan.Click
        myViewer.DrawMode = GrViewerModes.MovePan
    End Sub

    Private Sub mtSelectAll_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        myGRModel.SelectAll()
        Call RefreshView()
    End Sub

    Private Sub miZoomSelection_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        myViewer.ZoomSelection()
    End Sub

    Private Sub miHideSelection_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        myGRModel.HideSelected()
        Call RefreshView()
    End Sub

    Private Sub miShowAll_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        myGRModel.ShowAll()
        Call RefreshView()
    End Sub

    Private Sub miInvertSelection_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        myGRModel.InvertSelection()
        Call RefreshView()
    End Sub

#End Region
    ''' <summary>
    ''' Redraws the viewer and returns the default FunctionResponse.
    ''' </summary>
    Private Function RefreshView() As FunctionResponse
        myViewer.RefreshDisplay()
    End Function
    ''' <summary>
    ''' Called when the user finishes a drawing gesture; Path holds the clicked points starting at
    ''' index 1. A drawn callout is added to the model, and any other template object is marked not
    ''' alive. The Select then either places the new object from the points or arms the same tool
    ''' again for the next gesture.
    ''' </summary>
    Private Sub myViewer_DrawEnded(ByVal Sender As cGraphicViewerGDI, ByVal Path As sPath2D) Handles myViewer.DrawEnded
        ' Undo was disabled while drawing by SetDrawMode and is enabled again once a gesture ends.
        miUndo.Enabled = True

        If myViewer.DrawMode = GrViewerModes.DrawObject AndAlso myCurrDrawObj IsNot Nothing Then
            If myDrawTool.Name = "miAddTextPointer" Then
                AddEntitityToModel(myCurrDrawObj, True, True)
            Else
                myCurrDrawObj.Alive = False
            End If
        End If
        myViewer.RefreshDisplay()
        Select Case myDrawTool.Name
            Case "miMeasure"
                Call SetMeasureMode()
            Case "miAddText"
                Call AddTextBox(Path(1))
            Case "miAddTextPointer"
                ' A new callout template is made so the next two clicks draw another callout
                ' instead of changing the one just added.
                Call SetCalloutDraw()
            Case "miAddDim2P"
                Call AddDimLine2Point(Path(1), Path(2))
            Case "miAddDim3Pt"
                Call AddDimLine3Point(Path(1), Path(2), Path(3))
        End Select

        myViewer.RefreshDisplay()

    End Sub

    Private Sub myViewer_MouseMoveEnded(ByVal Sender As cGraphicViewerGDI, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myViewer.MouseMoveEnded
        Call SetMenuBAr()
    End Sub

    Private Sub myViewer_ObjectsSelected(ByVal Sender As cGraphicViewerGDI, ByVal SelList As cGraphicObjects) Handles myViewer.ObjectsSelected
        Call SetMenuBAr()
    End Sub

    Private Sub miAddText_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAddText.Click
        Call SetDrawMode(miAddText)

    End Sub

    Private Sub miAddTextPointer_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAddTextPointer.Click
        Call SetDrawMode(miAddTextPointer)
    End Sub


    Private Sub miSelectByPointer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSelectByPointer.Click
        Call SetSelectByPointer()
    End Sub

    Private Sub miMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miMeasure.Click
        Call SetDrawMode(miMeasure)
    End Sub

    Private Sub miAddDim3Pt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAddDim3Pt.Click
        Call SetDrawMode(miAddDim3Pt)
    End Sub

    ''' <summary>
    ''' The label is the distance between the two points times the view scale, converted to working
    ''' units. Points 2.5 apart at scale 4 give a length of 10 before conversion.
    ''' </summary>
    Private Function AddDimLine2Point(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D) As FunctionResponse
        Dim DimEnt As cGrEntDimLine
        Dim DimTxt As String
        Dim Dst As Double

        Dst = inPt1.DistanceFromPoint(inPt2) * myVScale
        DimTxt = cApp.WorkUnits.ConvertUnitAndFormatNumber(Dst, DataTypes.Length)
        DimEnt = New cGrEntDimLine(inPt1, inPt2, DimTxt)

        DimEnt.ScaleFactor = myVScale
        Call AddEntitityToModel(DimEnt, True, True)

    End Function
    ''' <summary>
    ''' Only the first two points set the measured length; the third point is passed to the
    ''' constructor with them.
    ''' </summary>
    Private Function AddDimLine3Point(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D) As FunctionResponse
        Dim DimEnt As cGrEntDimLine
        Dim DimTxt As String
        Dim Dst As Double

        Dst = inPt1.DistanceFromPoint(inPt2) * myVScale
        DimTxt = cApp.WorkUnits.ConvertUnitAndFormatNumber(Dst, DataTypes.Length)
        DimEnt = New cGrEntDimLine(inPt1, inPt2, inPt3, DimTxt)

        DimEnt.ScaleFactor = myVScale
        Call AddEntitityToModel(DimEnt, True, True)


    End Function

    ''' <summary>
    ''' Creates a 0.1 by 0.1 text rectangle reading "Text" at the clicked point and starts in-place
    ''' editing through the viewer. It then returns to select mode and adds the object with an undo
    ''' entry, so a new text box needs a fresh click on the text tool.
    ''' </summary>
    Private Function AddTextBox(ByVal inPt As sPoint2D) As FunctionResponse

        Dim TextRec As sRectangle2D
        myCurrDrawObj = New cGrEntTextInRect(inPt.X, inPt.Y, 0.1, 0.1, "Text")
        With CType(myCurrDrawObj, cGrEntTextInRect)
            .Selected = True
            myViewer.RefreshDisplay()
            myViewer.ActivateTextBoxEditing(CType(myCurrDrawObj, cGrEntTextInRect))
            Call SetSelectByPointer()
            Call AddEntitityToModel(myCurrDrawObj, True, True)
        End With
    End Function
    ''' <summary>
    ''' Measuring draws only a rubber-band line ended by two clicks; no object is created, and
    ''' DrawEnded arms this mode again.
    ''' </summary>
    Private Sub SetMeasureMode()
        myCurrDrawObj = Nothing
        Me.myViewer.DrawMode = GrViewerModes.DrawLine
        Me.myViewer.ObjectDrawEndMode = GrDrawEndModes.TwoClick

    End Sub
    Private Sub SetDimLineDraw()
        myCurrDrawObj = Nothing
        myViewer.DrawMode = GrViewerModes.DrawLine
        myViewer.ObjectDrawEndMode = GrDrawEndModes.TwoClick

    End Sub
    Private Sub SetDimLine3PtDraw()
        myCurrDrawObj = Nothing
        myViewer.DrawMode = GrViewerModes.DrawDimLine3Pt
        myViewer.ObjectDrawEndMode = GrDrawEndModes.ThreeClick

    End Sub

    ''' <summary>
    ''' Text placement needs one clicked point, which DrawEnded passes to AddTextBox as Path(1).
    ''' </summary>
    Private Sub SetTextDraw()
        myViewer.DrawMode = GrViewerModes.DrawPoint

    End Sub


    ''' <summary>
    ''' Builds a placeholder callout with the current line and text styles; the viewer sets its
    ''' geometry from the two clicks and then raises DrawEnded.
    ''' </summary>
    Private Sub SetCalloutDraw()
        Dim call2D As New sCallOut2D(" Text", 0, 0, 0.1, 0.1) With {.DrawProperties = myCurrDrawProps, .TextProperties = myCurrTextProps}
        Dim ent As New cGrEntCOTextPointer(call2D)
        myCurrDrawObj = ent
        Me.myViewer.SetDrawObjectMode(myCurrDrawObj, GrDrawEndModes.TwoClick)
    End Sub

    Private Sub SetCalloutDotsDraw()
        ' The dot callout gets four points, global coordinates, the application's current
        ' arrowheads and AutoDimension, so its text follows the measured distance at myVScale.
        Dim call2D As New sCallOut2D("Text") With {.Points = New sPoints2D(4), .COType = CallOutTypes.TwoDotCall, _
         .DrawProperties = myCurrDrawProps, .TextProperties = myCurrTextProps, _
         .PointsGlobal = True, .Arrow1 = cApp.CurrDimLineProps.Arrow1, .Arrow2 = cApp.CurrDimLineProps.Arrow2}
        Dim ent As New cGrEntCOTwoDotCall(call2D, True)
        ent.AutoDimension = True
        ent.ScaleFactor = myVScale
        myCurrDrawObj = ent
        Me.myViewer.SetDrawObjectMode(myCurrDrawObj, GrDrawEndModes.TwoClick)

    End Sub

    ''' <summary>
    ''' Adds one object to the model and records an "Add Entity" undo entry, which undo reverses by
    ''' clearing Alive. Node display and scale are set inside a Try because objects that are not
    ''' cGraphicEntity fail the cast.
    ''' </summary>
    Private Function AddEntitityToModel(ByVal inObj As cGraphicObject, ByVal inSelect As Boolean, ByVal inClearSelection As Boolean) As FunctionResponse
        Dim GrObjs As cGraphicObjects
        Try
            inObj.ShowNodes = myEditNodes
            CType(inObj, cGraphicEntity).ScaleFactor = myVScale
        Catch ex As Exception
        End Try
        myGRModel.GrObjects.Add(inObj)

        If inClearSelection = True Then
            ' Both the pending selection and the current one are cleared, so nothing stays
            ' selected after the add.
            myGRModel.NewSelection.Clear()
            myGRModel.ClearSelection()
        End If
        GrObjs = New cGraphicObjects
        GrObjs.Add(inObj)
        cApp.UndoList.AddNew("Add Entity", GrObjs)

        Return FunctionResponse.OK
    End Function
    ''' <summary>
    ''' Adds several entities and redraws, but records no undo entry for them.
    ''' </summary>
    Private Function AddEntitityListToModel(ByVal inList As cGraphicEntities, ByVal inSelect As Boolean, ByVal inClearSelection As Boolean) As FunctionResponse
        For J = 0 To inList.Count - 1
            Try
                inList(J).ScaleFactor = myVScale
                inList(J).ShowNodes = myEditNodes
            Catch ex As Exception
            End Try

            myGRModel.GrObjects.Add(inList(J))
        Next
        Call RefreshView()

    End Function

    ''' <summary>
    ''' Calling SetSelectionMode first unchecks the previous tool and resets the viewer before the
    ''' new tool is stored. Undo is then disabled, so undo cannot run in the middle of a drawing
    ''' gesture.
    ''' </summary>
    Private Sub SetDrawMode(ByVal inTool As ToolStripButton)
        Call SetSelectionMode(myDrawTool)
        Me.picMain.Cursor = Cursors.Cross
        inTool.Checked = True
        miSelectByPointer.Checked = False
        myShowDrawForm = False
        Me.miUndo.Enabled = False

        myDrawTool = inTool
        Select Case inTool.Name
            Case "miAddDim2P"
                Call SetDimLineDraw()
            Case "miAddText"
                Call SetTextDraw()
                myShowDrawForm = False
            Case "miAddTextPointer"
                Call SetCalloutDraw()
            Case "miDrawDotExtent"
                Call SetCalloutDotsDraw()
            Case "miAddDim3Pt"
                Call SetDimLine3PtDraw()

            Case "miMeasure"
                Call SetMeasureMode()
        End Select

    End Sub
    ''' <summary>
    ''' Returns to general selection, unchecks the stored drawing tool and re-enables undo; the
    ''' inTool argument is not read.
    ''' </summary>
    Private Sub SetSelectionMode(ByVal inTool As ToolStripButton)


        Me.miUndo.Enabled = True

        Me.picMain.Cursor = Cursors.Default
        miSelectByPointer.Checked = True
        myViewer.DrawMode = GrViewerModes.SelectGen
        If myDrawTool IsNot Nothing Then myDrawTool.Checked = False

    End Sub

    Private Sub SetSelectByPointer()
        Call SetSelectionMode(myDrawTool)


    End Sub

    ''' <summary>
    ''' Opens the dimension-line dialog using the first selected object's styles and arrowheads. On
    ''' OK, the result goes only to selected dimension lines and callouts, and their DisplayTag is
    ''' cleared so a later paste keeps these styles.
    ''' </summary>
    Private Sub miDimLineProps3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDimLineProps.Click, miDimLineProps1.Click, miDimLineProps3.Click

        Dim frm As fCDPrefDimLineProperties
        Dim I As Integer = myGRModel.SelectedObjects.Count - 1
        Dim Obj As cGraphicEntity
        If I >= 0 Then
            ' Assigning to a cGraphicEntity variable converts implicitly; a selected object of
            ' another kind would fail this conversion.
            Obj = myGRModel.SelectedObjects.Item(0)
            Dim Txtp As sTextProperties = Obj.TextProperties
            Dim DrwP As sDrawProperties = Obj.DrawProperties
            Dim A1 As sArrowHead = Obj.GetArrowStart
            Dim A2 As sArrowHead = Obj.GetArrowEnd

            Dim DimLineProps As sDimLineProps = New sDimLineProps(DrwP, Txtp, A1, A2)
            frm = New fCDPrefDimLineProperties
            frm.DimLineProps = DimLineProps
            frm.ShowDialog()
            If frm.UserResponse = UserResponseTypes.OK Then
                DimLineProps = frm.DimLineProps
                For J = 0 To I
                    Obj = myGRModel.SelectedObjects.Item(J)
                    Select Case Obj.ClassName
                        Case "GrEntDimLine", "GrEntCOTextPointer", "GrEntCOTwoDotCall"
                            Obj.DrawProperties = DimLineProps.DrawProps
                            Obj.TextProperties = DimLineProps.TextProps
                            Obj.SetArrowStart(DimLineProps.Arrow1)
                            Obj.SetArrowEnd(DimLineProps.Arrow2)
                            Obj.DisplayTag = ""
                    End Select
                    Obj = Nothing

                Next
                myViewer.RefreshDisplay()
            End If
            frm.Dispose()


        End If
    End Sub
    ''' <summary>
    ''' Starts from the first selected object's text style and, on OK, gives it to every selected
    ''' object whatever its class. It also clears each DisplayTag so a later paste does not rebuild
    ''' the style from view options.
    ''' </summary>
    Private Sub miTextProps3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTextProps3.Click, miTextProps1.Click, miTextProps.Click
        Dim frm As fCDPrefTextProperties
        Dim I As Integer = myGRModel.SelectedObjects.Count - 1
        Dim TxtPrp As sTextProperties
        Dim ObjGr As cGraphicObject

        If I >= 0 Then
            TxtPrp = myGRModel.SelectedObjects.Item(0).TextProperties
            frm = New fCDPrefTextProperties

            frm.TextProps = TxtPrp
            frm.ShowDialog()
            If frm.UserResponse = UserResponseTypes.OK Then
                TxtPrp = frm.TextProps
                For J = 0 To I
                    ObjGr = myGRModel.SelectedObjects.Item(J)
                    ObjGr.TextProperties = TxtPrp
                    ObjGr.DisplayTag = ""
                Next
                myViewer.RefreshDisplay()
            End If
            frm.Dispose()

        End If

    End Sub
    ''' <summary>
    ''' Each grid and snap item toggles its own check mark and copies that state to the viewer, so
    ''' the menu and the viewer stay in step.
    ''' </summary>
    Private Sub miShowGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miShowGrid.Click
        miShowGrid.Checked = Not miShowGrid.Checked
        myViewer.ShowGrid = miShowGrid.Checked
        myViewer.RefreshDisplay()
    End Sub

    Private Sub miSnapGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSnapGrid.Click
        miSnapGrid.Checked = Not miSnapGrid.Checked
        myViewer.SnapGrid = miSnapGrid.Checked
        myViewer.RefreshDisplay()
    End Sub

    Private Sub miSnapIntersection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSnapIntersection.Click
        miSnapIntersection.Checked = Not miSnapIntersection.Checked
        myViewer.SnapIntersections = miSnapIntersection.Checked
        myViewer.RefreshDisplay()
    End Sub

    Private Sub miSnapLines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSnapLines.Click
        miSnapLines.Checked = Not miSnapLines.Checked
        myViewer.SnapLines = miSnapLines.Checked
        myViewer.RefreshDisplay()

    End Sub

    Private Sub miSnapMidPt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSnapMidPt.Click
        miSnapMidPt.Checked = Not miSnapMidPt.Checked
        myViewer.SnapLineMids = miSnapMidPt.Checked
        myViewer.RefreshDisplay()

    End Sub

    Private Sub miPoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPoints.Click
        miPoints.Checked = Not miPoints.Checked
        myViewer.SnapPoints = miPoints.Checked
        myViewer.RefreshDisplay()

    End Sub
    ''' <summary>
    ''' Moves selected objects up one z-order step; like the other z-order handlers it does nothing
    ''' when nothing is selected.
    ''' </summary>
    Private Sub miBringForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If myGRModel.SelectedObjects.Count > 0 Then
            Call myGRModel.IncreaseZOrder(myGRModel.SelectedObjects)
            myViewer.RefreshDisplay()
        End If

    End Sub
    Private Sub miBringToFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBringToFront.Click
        If myGRModel.SelectedObjects.Count > 0 Then
            Call myGRModel.SetZOrderToTop(myGRModel.SelectedObjects)
            myViewer.RefreshDisplay()
        End If


    End Sub

    Private Sub miSendBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSendBackward.Click
        If myGRModel.SelectedObjects.Count > 0 Then
            Call myGRModel.DecreaseZOrder(myGRModel.SelectedObjects)
            myViewer.RefreshDisplay()
        End If
    End Sub

    Private Sub miSendToBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSendToBack.Click
        If myGRModel.SelectedObjects.Count > 0 Then
            Call myGRModel.SetZOrderToBotttom(myGRModel.SelectedObjects)
            myViewer.RefreshDisplay()
        End If


    End Sub

    ''' <summary>
    ''' Checked puts the view at the lowest z-order and unchecked at the highest, as in
    ''' InitializeDisplay; the choice is also saved on the view through DrawViewFirst.
    ''' </summary>
    Private Sub miViewInFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewInFront.Click
        miViewInFront.Checked = Not miViewInFront.Checked
        myDrawViewFirst = miViewInFront.Checked
        If myDrawViewFirst = False Then
            myView.ZOrder = Integer.MaxValue
        Else
            myView.ZOrder = Integer.MinValue
        End If
        myView.DrawViewFirst = myDrawViewFirst
        myViewer.RefreshDisplay()
    End Sub

    Private Sub miAlignAlong45_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlong45.Click
        Call AlignObjects(AlignObjectTypes.Dir45)
    End Sub
    Private Sub miAlignAlongHLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlongHLine.Click
        Call AlignObjects(AlignObjectTypes.LineX)
    End Sub

    Private Sub miAlignAlongLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlongLine.Click
        Call AlignObjects(AlignObjectTypes.Line)
    End Sub

    Private Sub miAlignAlongPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlongPoint.Click
        Call AlignObjects(AlignObjectTypes.Point)
    End Sub

    Private Sub miAlignAlongX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlongX.Click
        Call AlignObjects(AlignObjectTypes.DirX)

    End Sub
    Private Sub miAlignAlongY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAlignAlongY.Click
        Call AlignObjects(AlignObjectTypes.DirY)

    End Sub
    ''' <summary>
    ''' Alignment targets: Point, Line, LineX and LineY use the model's snap geometry, while DirX,
    ''' DirY and Dir45 are fixed directions.
    ''' </summary>
    Private Enum AlignObjectTypes
        None = 0
        Point = 1
        Line = 2
        LineX = 3
        LineY = 4
        DirX = 5
        DirY = 6
        Dir45 = 7
    End Enum

    ''' <summary>
    ''' Aligns each selected object. Dimension lines keep their first point and length and turn the
    ''' second point toward a fixed direction. Text boxes are rotated to a target angle in degrees
    ''' and may also move onto the nearest suitable snap line. Callouts are left as they are.
    ''' </summary>
    Private Sub AlignObjects(ByVal inType As AlignObjectTypes)
        Dim I As Integer = myGRModel.SelectedObjects.Count - 1
        Dim Dest As Double
        Dim Dx As Double
        Dim Dy As Double
        If I >= 0 Then
            Dim LnArr As sLines2D
            Dim Pts As sPoints2D
            Dim Q As sPoint2D
            Dim QR As sPoint2D
            LnArr = myGRModel.GetSnapLines()
            Pts = myGRModel.GetSnapPoints()
            Dim Txt As cGrEntTextInRect
            For J = 0 To I
                Dim O As cGraphicObject
                O = myGRModel.SelectedObjects.Item(J)
                Select Case O.ClassName
                    Case "GrEntDimLine"
                        Dim Dim1 As cGrEntDimLine
                        Dim1 = O
                        Dim Ln As sLine2D = Dim1.Line
                        Dim L As Double = Ln.Length
                        Select Case inType
                            Case AlignObjectTypes.DirX
                                If Ln.GetDx >= 0 Then
                                    ' The sign of the x extent is kept. A line from (0,0) to (3,4)
                                    ' has length 5 and becomes (0,0) to (5,0); one from (0,0) to
                                    ' (-3,4) becomes (0,0) to (-5,0).
                                    Ln.Pt2.X = Ln.Pt1.X + L
                                Else
                                    Ln.Pt2.X = Ln.Pt1.X - L
                                End If
                                Ln.Pt2.Y = Ln.Pt1.Y


                            Case AlignObjectTypes.DirY
                                If Ln.GetDy >= 0 Then
                                    Ln.Pt2.Y = Ln.Pt1.Y + L
                                Else
                                    Ln.Pt2.Y = Ln.Pt1.Y - L
                                End If

                                Ln.Pt2.X = Ln.Pt1.X


                            Case AlignObjectTypes.Dir45
                                ' The 45 degree result always points up and to the right: the
                                ' length-5 line becomes (0,0) to about (3.5355, 3.5355), whatever
                                ' its first direction. For LineX, Line and Point no case matches
                                ' and the line is stored back unchanged.
                                Ln.Pt2.X = Ln.Pt1.X + L * Cos(PI / 4)
                                Ln.Pt2.Y = Ln.Pt1.Y + L * Sin(PI / 4)
                        End Select
                        Dim1.Line = Ln

                    Case "GrEntCOTextPointer", "GrEntCOTwoDotCall"

                    Case "GrEntTextInRect"
                        Txt = O
                        ' Dx and Dy are reset for each text box, so a box that finds no line is
                        ' not moved by the previous box's offset; a Dest of 1000 means no
                        ' rotation.
                        Dx = 0
                        Dy = 0
                        Dim P As sPoint2D = Txt.TextBox.RefPoint
                        Select Case inType
                            Case AlignObjectTypes.DirX
                                Dest = 0
                            Case AlignObjectTypes.DirY
                                Dest = 90
                            Case AlignObjectTypes.Dir45
                                Dest = 45
                            Case AlignObjectTypes.LineX
                                ' Searches the snap lines, read from 1 to Count, for the
                                ' horizontal line nearest the text's reference point. The angle is
                                ' stored as an Integer, so 0.4 degrees rounds to 0 and counts, and
                                ' the absolute value lets -180 match 180.
                                Dim MinDst As Double = Single.MaxValue
                                Dim LnIndex As Integer = 0
                                For K As Integer = 1 To LnArr.Count
                                    Dim ang As Integer = LnArr.Item(K).AngleDeg()
                                    ang = Abs(ang)
                                    If ang = 0 Or ang = 180 Then
                                        Dim Df As Double = P.DistanceFromLine(LnArr.Item(K))
                                        If Df < MinDst Then
                                            LnIndex = K
                                            MinDst = Df
                                        End If
                                    End If
                                Next
                                If LnIndex > 0 Then
                                    ' The offset to the perpendicular foot on the chosen line
                                    ' moves the reference point onto that line; for P = (2, 3) and
                                    ' a line along y = 1 the move is (0, -2).
                                    Dim Pt As sPoint2D = LnArr.Item(LnIndex).GetNormalProjectionPoint(P)
                                    Dx = Pt.X - P.X
                                    Dy = Pt.Y - P.Y

                                    Dest = 0
                                Else
                                    ' With no horizontal snap line, the box neither rotates nor
                                    ' moves.
                                    Dest = 1000
                                End If

                            Case AlignObjectTypes.LineY
                                ' Same search as LineX, but for lines whose rounded absolute angle
                                ' is 90 or 270 degrees; the target angle is 90.
                                Dim MinDst As Double = Single.MaxValue
                                Dim LnIndex As Integer = 0
                                For K As Integer = 1 To LnArr.Count
                                    Dim ang As Integer = LnArr.Item(K).AngleDeg()
                                    ang = Abs(ang)
                                    If ang = 90 Or ang = 270 Then
                                        Dim Df As Double = P.DistanceFromLine(LnArr.Item(K))
                                        If Df < MinDst Then
                                            LnIndex = K
                                            MinDst = Df
                                        End If
                                    End If
                                Next
                                If LnIndex > 0 Then
                                    Dim Pt As sPoint2D = LnArr.Item(LnIndex).GetNormalProjectionPoint(P)
                                    Dx = Pt.X - P.X
                                    Dy = Pt.Y - P.Y
                                    Dest = 90
                                Else
                                    Dest = 1000
                                End If


                            Case AlignObjectTypes.Line
                                ' Any snap line qualifies, and the nearest one gives both the
                                ' target angle and the move. A line at -30 degrees gives Dest =
                                ' 30, because the absolute value is taken.
                                Dim MinDst As Double = Single.MaxValue
                                Dim LnIndex As Integer = 0
                                For K As Integer = 1 To LnArr.Count
                                    Dim ang As Integer = LnArr.Item(K).AngleDeg()
                                    ang = Abs(ang)
                                    Dim Df As Double = P.DistanceFromLine(LnArr.Item(K))
                                    If Df < MinDst Then
                                        LnIndex = K
                                        MinDst = Df
                                    End If
                                Next
                                If LnIndex > 0 Then
                                    Dest = Abs(CInt(LnArr.Item(LnIndex).AngleDeg()))
                                    Dim Pt As sPoint2D = LnArr.Item(LnIndex).GetNormalProjectionPoint(P)
                                    Dx = Pt.X - P.X
                                    Dy = Pt.Y - P.Y
                                Else
                                    Dest = 1000
                                End If
                            Case AlignObjectTypes.Point
                                ' Point alignment sets no rotation and no offset, so text boxes
                                ' stay where they are.
                                Dest = 1000



                        End Select
                        If Dest < 1000 Then
                            ' DA is the difference from the current angle, and the box is rotated
                            ' by its negative; with Txt.Angle = 30 and Dest = 0, DA = -30 and the
                            ' call is RotateZLocal(30).
                            Dim DA As Double = -Txt.Angle + Dest
                            Txt.RotateZLocal(-DA)

                        End If
                        ' Runs even when no line was found; Dx and Dy are then zero.
                        Txt.Move(Dx, Dy)


                End Select
            Next
            myViewer.RefreshDisplay()

        End If
    End Sub

    ''' <summary>
    ''' UpdateView must run before Close, because the closing handlers move the view back by the
    ''' saved offset and restore the undo list.
    ''' </summary>
    Private Sub miOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOK.Click
        Call UpdateView()
        myUserResponse = UserResponseTypes.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel skips UpdateView, so entities added in this session do not become drawn entities of
    ''' the view. Changes made directly to existing entity objects are not reversed here.
    ''' </summary>
    Private Sub miCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCancel.Click
        myUserResponse = UserResponseTypes.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passes the live view, still shifted to the origin and still ghosted, to the print preview;
    ''' the wait cursor is reset after the try block even if printing fails.
    ''' </summary>
    Private Sub miPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrint.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim PageView As New fCDFilePrintView With {.Cursor = Cursors.WaitCursor}
            PageView.GRView = myView
            PageView.ShowDialog()
            Me.Refresh()
            Me.Cursor = Cursors.Default
            PageView.Dispose()
        Catch ex As Exception
            cApp.HandleException(ex, "MainDetailing.PrintCurrentView", _
            "Unable to Print Current View", ExceptionActions.ShowMessageAndLog)
        End Try
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Called after almost every action to keep commands in step with the state. Undo needs a
    ''' non-empty undo list, and paste needs a non-empty clipboard. Copy, cut, delete and the align
    ''' commands need at least one selected object outside the excluded rebar and callout types, so
    ''' selecting only callouts leaves them disabled.
    ''' </summary>
    Private Sub SetMenuBAr()

        If cApp.UndoList.Count > 0 Then
            Me.miUndo.Enabled = True
        Else
            Me.miUndo.Enabled = False


        End If

        Dim I As Integer
        Dim SelObj As Integer = 0
        I = myGRModel.SelectedObjects.Count
        If I > 0 Then
            For J As Integer = 0 To I - 1
                ' Uses the same type-name list as Copy, Cut and Delete, so a command is enabled
                ' only when it would act on at least one object.
                Select Case myGRModel.SelectedObjects.Item(J).GetType.ToString
                    Case "SelteVo.cGrEntRebarCallExtent", "SelteVo.cGREntRebarExtent", "SelteVo.cGREntRebarExtentSingle", _
                            "SelteVo.cGrEntCOTextPointer", "SelteVo.cGrEntCOTwoDotCall", "SelteVo.cGrEntCOExtentWithDots", _
                            "SelteVo.cGrEntCOExtents"
                    Case Else
                        SelObj += 1

                End Select

            Next
        End If
        If SelObj > 0 Then
            Me.miCopy.Enabled = True
            Me.miCut.Enabled = True
            Me.miDelete.Enabled = True
            miCopy2.Enabled = True
            miCut2.Enabled = True
            miDelete2.Enabled = True
            miCopy3.Enabled = True
            miCut3.Enabled = True
            miDelete3.Enabled = True
            miAlignAlong45.Enabled = True
            miAlignAlongHLine.Enabled = True
            miAlignAlongLine.Enabled = True
            miAlignAlongPoint.Enabled = True
            miAlignAlongX.Enabled = True
            miAlignAlongY.Enabled = True
        Else
            Me.miCopy.Enabled = False
            Me.miCut.Enabled = False
            Me.miDelete.Enabled = False
            miCopy2.Enabled = False
            miCut2.Enabled = False
            miDelete2.Enabled = False
            miCopy3.Enabled = False
            miCut3.Enabled = False
            miDelete3.Enabled = False
            miAlignAlong45.Enabled = False
            miAlignAlongHLine.Enabled = False
            miAlignAlongLine.Enabled = False
            miAlignAlongPoint.Enabled = False
            miAlignAlongX.Enabled = False
            miAlignAlongY.Enabled = False
        End If

        If myClipShapes.Count > 0 Then
            Me.miPaste.Enabled = True
            miPaste1.Enabled = True
            miPaste4.Enabled = True
            miPaste5.Enabled = True
        Else
            Me.miPaste.Enabled = False
            miPaste1.Enabled = False
            miPaste4.Enabled = False
            miPaste5.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Refreshes the enabled commands after a click, since a click in the picture can change the
    ''' selection without going through a menu handler.
    ''' </summary>
    Private Sub picMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMain.MouseUp
        Call SetMenuBAr()

    End Sub

End Class
