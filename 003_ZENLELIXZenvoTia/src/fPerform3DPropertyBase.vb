''' <summary>
''' Base form that builds one tab per caption in tabDisplayText, each tab holding a docked property
''' grid, and gives derived forms empty overridable hooks for the shared controls' events. A derived
''' form fills tabDisplayText and then calls InitializeForm, which sizes the parallel tabPage and
''' propertyGrid arrays and rebuilds TabControl1. DrawNow repaints PictureBox1, and KillDataPlot
''' resets the show options to the first choice.
''' </summary>
Public Class fPerform3DPropertyBase
    Inherits fFormBase

    ''' <summary>
    ''' Must be filled before InitializeForm runs, because its count sets how many tabs and grids
    ''' are built.
    ''' </summary>
    Protected tabDisplayText As New List(Of String)
    ''' <summary>
    ''' Indexed in step with tabDisplayText and tabPage, so grid i sits on tab i.
    ''' </summary>
    Protected propertyGrid As Windows.Forms.PropertyGrid()
    Protected tabPage As Windows.Forms.TabPage()

    Public Sub New(ByVal model As ZenvoTia.cModel)
        MyBase.New(model)
        InitializeComponent()

        Me.Icon = xApplication.MDIIcon
    End Sub

    ''' <summary>
    ''' Uses the application-wide object model when no model is passed in.
    ''' </summary>
    Public Sub New()
        MyBase.New(ZenvoTia.xApplication.ObjectModel)
        InitializeComponent()

        Me.Icon = ZenvoTia.xApplication.MDIIcon
    End Sub

    Protected Overridable Sub InitializeForm()

        Dim upperBound As Integer
        ' An empty list throws instead of showing a form with no tabs.
        If Me.tabDisplayText.Count = 0 Then
            Throw New cException(cException.eType.ERROR_EXCEPTION, "List tabDisplayText can not be empty!")
        Else
            ' For example, three captions give an upperBound of 2, three-slot arrays, and tabs
            ' named TabPage1 to TabPage3.
            upperBound = Me.tabDisplayText.Count - 1
            ' ReDim without Preserve drops any tabs and grids built by an earlier call.
            ReDim Me.tabPage(upperBound)
            ReDim Me.propertyGrid(upperBound)

            Try
                Me.TabControl1.TabPages.Clear()
            Catch ex As Exception

                'Actually this is interesting.  I don't know why this code is failing the
                'first time, but if I ignore it and do it again, it works.... hmmm..
                Me.TabControl1.TabPages.Clear()
            End Try
            For i = 0 To upperBound
                Me.tabPage(i) = New System.Windows.Forms.TabPage(Me.tabDisplayText(i))
                Me.tabPage(i).Name = "TabPage" & CStr(i + 1)
                Me.propertyGrid(i) = Me.GetNewPropertyGrid(i)
                Me.tabPage(i).Controls.Add(Me.propertyGrid(i))
                Me.TabControl1.TabPages.Add(Me.tabPage(i))
            Next

        End If

    End Sub

    ''' <summary>
    ''' The index argument is not read, so every grid is set up the same way.
    ''' </summary>
    Protected Function GetNewPropertyGrid(ByVal i As Integer) As Windows.Forms.PropertyGrid
        Dim myPropertyGrid = New System.Windows.Forms.PropertyGrid()

        myPropertyGrid.Dock = DockStyle.Fill
        myPropertyGrid.ToolbarVisible = False

        Return myPropertyGrid
    End Function

    Protected Overridable Sub TabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

    End Sub

    Protected Overridable Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged

    End Sub

    Protected Overridable Sub optType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optType2.CheckedChanged, optType1.CheckedChanged

    End Sub

    Protected Overridable Sub optShow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optShow2.CheckedChanged, optShow1.CheckedChanged, optShow3.CheckedChanged

    End Sub

    Protected Overridable Sub cmdCheckData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckData.Click

    End Sub

    Protected Overridable Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

    End Sub

    Protected Sub DrawNow()
        ' Refresh repaints at once and raises PictureBox1_Paint, where derived forms draw.
        PictureBox1.Refresh()
    End Sub

    Protected Sub KillDataPlot()
        ' Checks the first show option and disables the other two so they can't be chosen.
        optShow1.Checked = True
        optShow2.Enabled = False
        optShow3.Enabled = False
    End Sub


End Class
