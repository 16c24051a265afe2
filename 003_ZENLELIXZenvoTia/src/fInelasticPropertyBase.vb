''' <summary>
''' Base form for editing inelastic properties as a set of tabs, each holding a property grid. A
''' subclass fills tabDisplayText and then calls InitializeForm, which builds one tab and one grid
''' per caption. The empty overridable event handlers let subclasses react to tab changes, option
''' changes, the check-data button and painting of PictureBox1. DrawNow and KillDataPlot drive that
''' painting and those options.
''' </summary>
Public Class fInelasticPropertyBase

    Sub New(ByVal model As cModel)
        MyBase.New(model)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Icon = xApplication.MDIIcon    ' this sets the small size one and not x-large Windows code & image

    End Sub

    Sub New()
        MyBase.New(CType(xApplication.ObjectModel, cModel))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Icon = xApplication.MDIIcon    ' this sets the small size one and not x-large Windows code & image

    End Sub

    Protected tabDisplayText As New List(Of String)
    Protected propertyGrid() As PropertyGrid
    Protected tabPage() As TabPage

    ''' <summary>
    ''' Subclasses must fill tabDisplayText first, or a cException is thrown. Existing tabs are
    ''' cleared, so a second call rebuilds them. The three arrays share index i: three captions give
    ''' tabs named TabPage1 to TabPage3.
    ''' </summary>
    Protected Overridable Sub InitializeForm()
        If tabDisplayText.Count = 0 Then
            Throw New cException(cException.eType.InvalidInput, "List tabDisplayText can not be empty!")
        End If

        Dim iMax As Integer = tabDisplayText.Count - 1
        ReDim tabPage(iMax)
        ReDim propertyGrid(iMax)
        Try
            TabControl1.TabPages.Clear()
        Catch Except As Exception
            TabControl1.TabPages.Clear()
        End Try

        For i As Integer = 0 To iMax
            tabPage(i) = New TabPage(tabDisplayText(i))

            tabPage(i).Name = "TabPage" & CStr(i + 1)
            propertyGrid(i) = GetNewPropertyGrid(i)
            tabPage(i).Controls.Add(propertyGrid(i))
            TabControl1.TabPages.Add(tabPage(i))
        Next

    End Sub

    ''' <summary>
    ''' The index argument is not used by this version, so every grid is built the same way.
    ''' </summary>
    Protected Function GetNewPropertyGrid(i As Integer) As PropertyGrid
        Dim pg As New PropertyGrid
        pg.Dock = DockStyle.Fill
        pg.ToolbarVisible = False
        Return pg
    End Function

    ''' <summary>
    ''' Empty here, as are the handlers below, so subclasses supply the behavior.
    ''' </summary>
    Protected Overridable Sub TabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

    End Sub

    Protected Overridable Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

    End Sub

    Protected Overridable Sub optShow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optShow1.CheckedChanged, optShow2.CheckedChanged

    End Sub

    Protected Overridable Sub cmdCheckData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckData.Click

    End Sub

    ''' <summary>
    ''' Refresh repaints PictureBox1 at once, which raises PictureBox1_Paint.
    ''' </summary>
    Protected Sub DrawNow()
        Me.PictureBox1.Refresh()
    End Sub

    ''' <summary>
    ''' optShow1 is checked before optShow2 is disabled, so the disabled option is left unchecked;
    ''' this can raise optShow_CheckedChanged.
    ''' </summary>
    Protected Sub KillDataPlot()
        optShow1.Checked = True
        optShow2.Enabled = False
    End Sub

End Class
