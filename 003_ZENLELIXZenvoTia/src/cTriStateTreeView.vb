' Extends the WinForms TreeView with three-state check boxes, storing each node's state in
' StateImageIndex (-1 unchecked, 0 checked, 1 indeterminate) next to the built-in Checked flag.
' Checking a node pushes its state down to every descendant and then up through its ancestors,
' which become indeterminate when their children disagree. OnDrawNode collects indeterminate
' nodes, and WndProc paints a highlight square over their check boxes after each WM_PAINT, using a
' Graphics object that is kept in step with the handle and the size. FillTreeFromDataTable builds
' the hierarchy from table rows. SetSelectedNodeCount then appends checked-of-total leaf counts to
' the root and first-level nodes and raises SelectedNodeCountChanged.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Public Class cTriStateTreeView
    Inherits TreeView

	''' <summary>
	''' Runs the parameterless constructor first, then registers with the container if one is given,
	''' so disposing the container also disposes this control.
	''' </summary>
	Public Sub New(container As IContainer)
		MyClass.New()

		If container IsNot Nothing Then
			container.Add(Me)
		End If
	End Sub

	''' <summary>
	''' Raised at the end of SetSelectedNodeCount with the checked and total leaf counts summed over
	''' all first-level nodes.
	''' </summary>
	Public Event SelectedNodeCountChanged(sender As Object, selectedNumber As Integer, totalNumber As Integer)

	Public Sub New()
        InitializeComponent()
        ' OwnerDrawAll makes the control call OnDrawNode for every node, which is where
        ' indeterminate nodes are collected; StateImageIndex, which carries the tri-state value,
        ' is set against the empty StateImageList assigned below.
        DrawMode = TreeViewDrawMode.OwnerDrawAll
        MyBase.CheckBoxes = True
        MyBase.StateImageList = New ImageList()
    End Sub
    ''' <summary>
    ''' GetState adds 1 to these values to map them onto CheckState: -1 becomes Unchecked (0), 0
    ''' becomes Checked (1), and 1 becomes Indeterminate (2).
    ''' </summary>
    Private Enum eTreeViewCheckState
        UnChecked = -1
        Checked
        Indeterminate
    End Enum
    ''' <summary>
    ''' OnDrawNode fills this during a paint and WndProc empties it after drawing the markers, so it
    ''' only holds nodes drawn in the current paint.
    ''' </summary>
    Private m_IndeterminateNodes As List(Of TreeNode) = New List(Of TreeNode)()
    Private m_Graphics As Graphics
    ''' <summary>
    ''' Re-entrancy guard: AssignState sets Checked, which raises AfterCheck again, and while this
    ''' is true Me_AfterCheck returns at once.
    ''' </summary>
    Private m_SkipCheckEvents As Boolean = False
    ''' <summary>
    ''' While true, SetSelectedNodeCount does nothing; FillTreeFromDataTable sets it so that the
    ''' counts are not rebuilt after every node it checks.
    ''' </summary>
    Protected m_SkipSelectedNodeCount As Boolean = False
    ''' <summary>
    ''' For each level, the index within its parent's Nodes of the node most recently added at that
    ''' level during FillTreeFromDataTable; GetNode follows these indexes to find the current
    ''' parent.
    ''' </summary>
    Protected m_CurrentNodeIndex() As Integer
    Protected m_NodeLevelFormats As New cNodeLevelFormats

    ''' <summary>
    ''' Set only around a call to Me_AfterCheck with no event args, and names the node whose
    ''' ancestors are recomputed.
    ''' </summary>
    Protected tmpNode As TreeNode
    ''' <summary>
    ''' Index of the leaf level, equal to the table's column count minus 3; SetSelectedNodeCount
    ''' counts the nodes at this level.
    ''' </summary>
    Protected m_LastNodeLevel As Integer
    ''' <summary>
    ''' Padding wrapped around every node text during the fill; SetSelectedNodeCount trims trailing
    ''' spaces from the Tag, and NodeCountText appends m_Suffix again.
    ''' </summary>
    Protected m_Prefix As String = Space(2)
    Protected m_Suffix As String = Space(10)

    ''' <summary>
    ''' Formatting for one tree level, stored in NodeLevelFormats at the index of that level (0 =
    ''' root). The font is always derived from the tree view's Font; constructors without a style
    ''' use Regular, and those without a color take the tree view's ForeColor.
    ''' </summary>
    Public Class cNodeLevelFormat
        Public Sub New()
        End Sub
        Public Sub New(ByVal myTriStateTreeView As cTriStateTreeView, Optional ByVal isUpperCase As Boolean = False)
            m_NodeFont = New Font(myTriStateTreeView.Font, FontStyle.Regular)
            m_ForeColor = myTriStateTreeView.ForeColor
            m_IsUpperCase = isUpperCase
        End Sub
        Public Sub New(ByVal myTriStateTreeView As cTriStateTreeView, ByVal myFontStyle As FontStyle, Optional ByVal isUpperCase As Boolean = False)
            m_NodeFont = New Font(myTriStateTreeView.Font, myFontStyle)
            m_ForeColor = myTriStateTreeView.ForeColor
            m_IsUpperCase = isUpperCase
        End Sub
        Public Sub New(ByVal myTriStateTreeView As cTriStateTreeView, ByVal myForeColor As Color, Optional ByVal isUpperCase As Boolean = False)
            m_NodeFont = New Font(myTriStateTreeView.Font, FontStyle.Regular)
            m_ForeColor = myForeColor
            m_IsUpperCase = isUpperCase
        End Sub
        Public Sub New(ByVal myTriStateTreeView As cTriStateTreeView, ByVal myFontStyle As FontStyle, ByVal myForeColor As Color, Optional ByVal isUpperCase As Boolean = False)
            m_NodeFont = New Font(myTriStateTreeView.Font, myFontStyle)
            m_ForeColor = myForeColor
            m_IsUpperCase = isUpperCase
        End Sub

        Private m_NodeFont As Font
        Public Property NodeFont() As Font
            Get
                Return m_NodeFont
            End Get
            Set(ByVal value As Font)
                m_NodeFont = value
            End Set
        End Property

        Private m_ForeColor As Color
        Public Property ForeColor() As Color
            Get
                Return m_ForeColor
            End Get
            Set(ByVal value As Color)
                m_ForeColor = value
            End Set
        End Property

        Private m_IsUpperCase As Boolean
        Public Property IsUpperCase() As Boolean
            Get
                Return m_IsUpperCase
            End Get
            Set(ByVal value As Boolean)
                m_IsUpperCase = value
            End Set
        End Property

    End Class
    Public Class cNodeLevelFormats
        Inherits List(Of cNodeLevelFormat)
        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' The cached Graphics is tied to the handle: it is created here, disposed when the handle goes
    ''' away, and recreated on every size change.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        m_Graphics = CreateGraphics()
    End Sub

    Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
        If m_Graphics IsNot Nothing Then
            m_Graphics.Dispose()
            m_Graphics = Nothing
        End If
        MyBase.OnHandleDestroyed(e)
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        If m_Graphics IsNot Nothing Then
            m_Graphics.Dispose()
            m_Graphics = CreateGraphics()
        End If
    End Sub

    ''' <summary>
    ''' Handles both a user check and a call from FillTreeFromDataTable with e = Nothing. With an
    ''' event, the new state toggles the stored StateImageIndex: checked becomes unchecked, while
    ''' unchecked or indeterminate becomes checked. That state is then copied to all descendants.
    ''' With Nothing, tmpNode is used, no descendants are touched, and the state starts as
    ''' unchecked.
    ''' </summary>
    Protected Sub Me_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles Me.AfterCheck
        Dim skipSubStep As Boolean = False

        If m_SkipCheckEvents Then Exit Sub

        m_SkipCheckEvents = True
        Try
            'no node passed in means node is passed in via tmpNode
            Dim node As TreeNode = Nothing

            If e IsNot Nothing Then
                node = e.Node
            End If

            If node Is Nothing Then
                node = tmpNode
                skipSubStep = True
            End If

            ' Neither the event args nor tmpNode supplied a node.
            If node Is Nothing Then
                Throw New cException(cException.eType.NullPointer)
            End If

            'set state of current node and inherite nodes
            Dim state As eTreeViewCheckState
            If skipSubStep Then
                state = eTreeViewCheckState.UnChecked
            Else
                If node.StateImageIndex = eTreeViewCheckState.Checked Then
                    state = eTreeViewCheckState.UnChecked
                Else
                    state = eTreeViewCheckState.Checked
                End If
                InheritCheckstate(node, state)
            End If

            'set parent state
            node = node.Parent
            ' Walks up from the parent of the starting node. Once any child of a parent differs
            ' from the running state, that parent and all ancestors above it become indeterminate
            ' without their children being checked. Example: checking one of two unchecked
            ' siblings makes the parent and every ancestor indeterminate; checking the second
            ' makes both children match, so the parent becomes checked.
            While Not node Is Nothing
                If state <> eTreeViewCheckState.Indeterminate Then
                    For Each childNode As TreeNode In node.Nodes
                        If childNode.StateImageIndex <> state Then
                            state = eTreeViewCheckState.Indeterminate
                            Exit For
                        End If
                    Next
                End If
                AssignState(node, state)
                node = node.Parent
            End While
        Finally
            ' Runs even when an exception was thrown, so the guard is never left set and the count
            ' texts are refreshed after each change.
            m_SkipCheckEvents = False
            SetSelectedNodeCount()
        End Try
    End Sub
    ''' <summary>
    ''' Updates the stored state first and then Checked. Changing Checked repaints the box itself.
    ''' When only StateImageIndex changed, for example from unchecked to indeterminate where Checked
    ''' stays False, the check-box area is invalidated so the marker is drawn or removed.
    ''' </summary>
    Private Sub AssignState(ByVal myNode As TreeNode, ByVal state As eTreeViewCheckState)
        Dim myIsChecked As Boolean = (state = eTreeViewCheckState.Checked)
        Dim myStateIsChanged As Boolean = (myNode.StateImageIndex <> state)

        If myStateIsChanged Then
            myNode.StateImageIndex = state
        End If

        If myNode.Checked <> myIsChecked Then
            myNode.Checked = myIsChecked
        ElseIf myStateIsChanged Then
            Invalidate(GetCheckRect(myNode))
        End If
    End Sub
    ''' <summary>
    ''' An 11 by 11 square to the left of the node text, offset 12 pixels, or 31 when an ImageList
    ''' is set, with all values scaled by the DPI factors. Example at scale 1 with bounds at (100,
    ''' 40) and no ImageList: (88, 42, 11, 11).
    ''' </summary>
    Private Function GetCheckRect(ByVal myNode As TreeNode) As Rectangle
        Dim displayrect As Rectangle = myNode.Bounds

        If ImageList Is Nothing Then
            Return New Rectangle(CInt(displayrect.X - 12 * fFormBaseZero.dpi_ScaleX), CInt(displayrect.Y + 2 * fFormBaseZero.dpi_ScaleY), CInt(11 * fFormBaseZero.dpi_ScaleX), CInt(11 * fFormBaseZero.dpi_ScaleY))
        Else
            Return New Rectangle(CInt(displayrect.X - 31 * fFormBaseZero.dpi_ScaleX), CInt(displayrect.Y + 2 * fFormBaseZero.dpi_ScaleY), CInt(11 * fFormBaseZero.dpi_ScaleX), CInt(11 * fFormBaseZero.dpi_ScaleY))
        End If
    End Function
    ''' <summary>
    ''' Depth-first: assigns the state to the node itself, then to every descendant.
    ''' </summary>
    Private Sub InheritCheckstate(ByVal myNode As TreeNode, ByVal state As eTreeViewCheckState)
        AssignState(myNode, state)
        For Each childNode As TreeNode In myNode.Nodes
            InheritCheckstate(childNode, state)
        Next
    End Sub
    Public Overloads Function GetState(ByVal myNode As TreeNode) As CheckState
        Return CType(myNode.StateImageIndex + 1, CheckState)
    End Function
    ''' <summary>
    ''' DrawDefault leaves the drawing to the system; this override only records which nodes need
    ''' the indeterminate marker.
    ''' </summary>
    Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
        If e.Node.StateImageIndex = CInt(eTreeViewCheckState.Indeterminate) Then
            m_IndeterminateNodes.Add(e.Node)
        End If

        e.DrawDefault = True
        MyBase.OnDrawNode(e)
    End Sub
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim rect As Rectangle
        Dim back As SolidBrush

        MyBase.WndProc(m)

        ' The marker is painted after the base paint, so it covers the drawn check box; the list
        ' is then cleared for the next paint.
        If m.Msg = &HF Then 'WM_PAINT
            For Each node As TreeNode In m_IndeterminateNodes
                rect = GetCheckRect(node)
                back = New SolidBrush(SystemColors.Highlight)
                m_Graphics.FillRectangle(back, rect)
                back.Dispose()
            Next
            m_IndeterminateNodes.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Expects one column per tree level, then a Tag column for the leaves, then a check flag
    ''' compared case-insensitively with fFormBaseZero.DBYesNo(True). With five columns, the levels
    ''' are 0 to 2, column 3 is the leaf Tag and column 4 is the flag. NodeLevelFormats needs an
    ''' entry for each level.
    ''' </summary>
    Public Overridable Sub FillTreeFromDataTable(ByVal myDataTable As DataTable)
        Dim myLastValues(myDataTable.Columns.Count - 3) As String
        m_SkipSelectedNodeCount = True
        ReDim m_CurrentNodeIndex(myDataTable.Columns.Count - 3)
        Nodes.Clear()
        BeginUpdate()
        If myDataTable.Rows.Count > 0 Then
            For Each myRow As DataRow In myDataTable.Rows
                Dim mySetTags As Boolean = True
                For i As Integer = 0 To myDataTable.Columns.Count - 3
                    Dim myValue As String = m_Prefix & CStr(myRow(i)) & m_Suffix

                    If m_NodeLevelFormats(i).IsUpperCase Then
                        myValue = myValue.ToUpper
                    End If

                    ' The last value is empty only on the first row, where a chain of nodes is
                    ' created, one at every level.
                    If myLastValues(i) = "" Then
                        myLastValues(i) = myValue
                        If i = 0 Then
                            Dim myTreeNode As New TreeNode(myValue)
                            SetNodeFormat(myTreeNode, i)
                            myTreeNode.Tag = myValue
                            m_CurrentNodeIndex(i) = Nodes.Add(myTreeNode)
                        Else
                            Dim myParentTreeNode As TreeNode = GetNode(i)
                            Dim myTreeNode As New TreeNode(myValue)
                            SetNodeFormat(myTreeNode, i)
                            If i = myDataTable.Columns.Count - 3 Then
                                myTreeNode.Tag = myRow(myDataTable.Columns.Count - 2)
                            Else
                                myTreeNode.Tag = myValue
                            End If
                            m_CurrentNodeIndex(i) = myParentTreeNode.Nodes.Add(myTreeNode)
                            If i = myDataTable.Columns.Count - 3 Then
                                ' Checking a leaf raises AfterCheck, so Me_AfterCheck sets the
                                ' leaf's state and updates its ancestors. An unchecked leaf is
                                ' left as created, and Me_AfterCheck is called directly with
                                ' tmpNode set to the leaf's parent.
                                If StrComp(CStr(myRow(myDataTable.Columns.Count - 1)), fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then
                                    myParentTreeNode.Nodes(m_CurrentNodeIndex(i)).Checked = True
                                Else
                                    tmpNode = myParentTreeNode
                                    Me_AfterCheck(Nothing, Nothing)
                                    tmpNode = Nothing
                                End If
                            End If
                        End If
                    Else
                        ' A new node is created at this level when its value differs from the
                        ' previous row's value (case-insensitive), or when a shallower level
                        ' already got a new node in this row. Example: after rows A/s1/t2 and
                        ' A/s2/t2, t2 is created again under s2 because s1 changed to s2.
                        If StrComp(myValue, myLastValues(i), CompareMethod.Text) = 0 And mySetTags = True Then
                            mySetTags = True
                        Else
                            mySetTags = False
                            myLastValues(i) = myValue
                            Dim myParentTreeNode As TreeNode = GetNode(i)
                            Dim myTreeNode As New TreeNode(myValue)
                            SetNodeFormat(myTreeNode, i)
                            If i = myDataTable.Columns.Count - 3 Then
                                myTreeNode.Tag = myRow(myDataTable.Columns.Count - 2)
                            Else
                                myTreeNode.Tag = myValue
                            End If
                            m_CurrentNodeIndex(i) = myParentTreeNode.Nodes.Add(myTreeNode)
                            If i = myDataTable.Columns.Count - 3 Then
                                If StrComp(CStr(myRow(myDataTable.Columns.Count - 1)), fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then
                                    myParentTreeNode.Nodes(m_CurrentNodeIndex(i)).Checked = True
                                Else
                                    tmpNode = myParentTreeNode
                                    Me_AfterCheck(Nothing, Nothing)
                                    tmpNode = Nothing
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If
        EndUpdate()
        ' SetSelectedNodeCount reads this to find the level that holds the countable leaves.
        m_LastNodeLevel = myDataTable.Columns.Count - 3
        m_SkipSelectedNodeCount = False
        SetSelectedNodeCount()
    End Sub
    ''' <summary>
    ''' Returns the parent for a new node at the given level: it starts at the first root node and
    ''' follows m_CurrentNodeIndex for levels 1 to level - 1, so for level 1 the result is Nodes(0)
    ''' itself.
    ''' </summary>
    Protected Function GetNode(ByVal level As Integer) As TreeNode
        Dim myNode As TreeNode = Nodes(0)
        For i As Integer = 1 To level - 1
            myNode = myNode.Nodes(m_CurrentNodeIndex(i))
        Next
        Return myNode
    End Function
    ''' <summary>
    ''' Counts only under the first root node: each child of the root gets its own checked and total
    ''' leaf counts, and the root gets the sums. Texts are rebuilt from Tag, so non-leaf nodes rely
    ''' on the padded text stored there during the fill.
    ''' </summary>
    Protected Overridable Sub SetSelectedNodeCount()
        If m_SkipSelectedNodeCount OrElse Nodes.Count = 0 Then Exit Sub

        Dim lastLevel1Node As Integer = Nodes(0).Nodes.Count - 1
        Dim currentLevel1Node As Integer = -1
        Dim separators() As Char = {" "c}

        Dim myLevel1Node(lastLevel1Node) As TreeNode
        Dim myNodeCountChecked(lastLevel1Node) As Integer
        Dim myNodeCountTotal(lastLevel1Node) As Integer

        SetSelectedNodeCount(Nodes(0), 1, currentLevel1Node, myLevel1Node, myNodeCountChecked, myNodeCountTotal)

        Dim tmpNumberChecked As Integer = 0
        Dim tmpNumberTotal As Integer = 0
        For i As Integer = 0 To lastLevel1Node
            tmpNumberChecked += myNodeCountChecked(i)
            tmpNumberTotal += myNodeCountTotal(i)

            myLevel1Node(i).Text = CStr(myLevel1Node(i).Tag).TrimEnd(separators) & NodeCountText(myNodeCountChecked(i), myNodeCountTotal(i))
        Next
        Nodes(0).Text = CStr(Nodes(0).Tag).TrimEnd(separators) & NodeCountText(tmpNumberChecked, tmpNumberTotal)

        RaiseEvent SelectedNodeCountChanged(Me, tmpNumberChecked, tmpNumberTotal)
    End Sub
    ''' <summary>
    ''' Recursive walk with ByRef counters: each node at level 1 advances currentLevel1Node, and
    ''' every node at m_LastNodeLevel adds to the counts of the level-1 node above it.
    ''' </summary>
    Private Sub SetSelectedNodeCount(ByVal oneNode As TreeNode, ByVal level As Integer, ByRef currentLevel1Node As Integer, ByRef myLevel1Node() As TreeNode, ByRef myNodeCountChecked() As Integer, ByRef myNodeCountTotal() As Integer)
        For Each myNode As TreeNode In oneNode.Nodes
            If level = 1 Then
                currentLevel1Node += 1
                myLevel1Node(currentLevel1Node) = myNode
            End If
            If level = m_LastNodeLevel Then
                myNodeCountTotal(currentLevel1Node) += 1
                If myNode.Checked Then
                    myNodeCountChecked(currentLevel1Node) += 1
                End If
            Else
                SetSelectedNodeCount(myNode, level + 1, currentLevel1Node, myLevel1Node, myNodeCountChecked, myNodeCountTotal)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Example: 3 checked of 10 gives two spaces, then (3 of 10 tables selected), then m_Suffix;
    ''' both phrases pass through cI18N.GT along with the runtime type's full name.
    ''' </summary>
    Protected Overridable Function NodeCountText(ByVal myNumberChecked As Integer, ByVal myNumberTotal As Integer) As String
        Dim tmpSB As New System.Text.StringBuilder
        tmpSB.Append(Space(2))
        tmpSB.Append("(")
        tmpSB.Append(CStr(myNumberChecked))
        tmpSB.Append(Space(1))
        tmpSB.Append(cI18N.GT("of", Me.GetType().FullName))
        tmpSB.Append(Space(1))
        tmpSB.Append(CStr(myNumberTotal))
        tmpSB.Append(Space(1))
        tmpSB.Append(cI18N.GT("tables selected", Me.GetType().FullName))
        tmpSB.Append(")")
        tmpSB.Append(m_Suffix)

        Return tmpSB.ToString
    End Function

    ''' <summary>
    ''' Each node gets its own clone of the level font, and levels without a format entry keep the
    ''' defaults. Any failure here is rethrown as a cException of type UnknownError.
    ''' </summary>
    Private Sub SetNodeFormat(ByVal myNode As TreeNode, ByVal level As Integer)
        Try
            If m_NodeLevelFormats.Count > level Then
                If m_NodeLevelFormats(level).NodeFont IsNot Nothing Then
                    myNode.NodeFont = CType(m_NodeLevelFormats(level).NodeFont.Clone(), Font)
                End If
                myNode.ForeColor = m_NodeLevelFormats(level).ForeColor
            End If
        Catch ex As Exception
            Throw New cException(cException.eType.UnknownError, "Error applying format to tree node")
        End Try
    End Sub

    ''' <summary>
    ''' FillTreeFromDataTable reads entry i for every level i without a bounds check, so this list
    ''' needs an entry for each level before data is loaded.
    ''' </summary>
    Public ReadOnly Property NodeLevelFormats() As cNodeLevelFormats
        Get
            Return m_NodeLevelFormats
        End Get
    End Property

End Class
