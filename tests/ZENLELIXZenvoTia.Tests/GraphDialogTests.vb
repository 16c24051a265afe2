Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

Public Class GraphDialogTests

    ''' <summary>A right-click on the legend opens its data dialog; OK keeps the edit, Cancel restores the legend.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub LegendDialogFromARightClickOnTheLegend(cancel As Boolean)
        Using host As New GraphHost()
            ' Kept so the Cancel case can check that the legend is back to it, and the OK case
            ' that it is the opposite.
            Dim original = host.Graph.Legend.HeaderVisible
            Dim shown As fGraphLegendData = Nothing
            GraphHost.WhenShown(Of fGraphLegendData)(
                Sub(f)
                    ' Set only when the dialog's handler runs, so the NotNull check below proves
                    ' that the right-click opened the dialog.
                    shown = f
                    ' The edit the grid would make on the legend it shows.
                    host.Graph.Legend.HeaderVisible = Not host.Graph.Legend.HeaderVisible
                    ' Each button's click handler is called directly with no sender or event
                    ' arguments, and the theory runs both of them.
                    If cancel Then f.cmdCancel_Click(Nothing, Nothing) Else f.cmdApply_Click(Nothing, Nothing)
                End Sub)
            Dim r = host.Graph.SavedLegendRectangle
            ' Five pixels in from the legend rectangle's top left corner is a point inside it, so
            ' the right-click lands on the legend.
            Assert.True(host.Graph.CheckRightClickInRectangles(r.Left + 5, r.Top + 5))
            Assert.NotNull(shown)
            ' Cancel must undo the toggle made inside the dialog, and OK keeps it.
            Assert.Equal(If(cancel, original, Not original), host.Graph.Legend.HeaderVisible)
        End Using
    End Sub

    <Fact>
    Public Sub PlotFunctionDialogCancelRestoresTheFunction()
        Using host As New GraphHost()
            GraphHost.WhenShown(Of fGraphPlotFunctionData)(
                Sub(f)
                    ' Changed inside the dialog and then cancelled, so the check below sees
                    ' whether Cancel puts back the width the function had.
                    host.Graph.PlotFunction(0).LineWidth = 9
                    f.cmdCancel_Click(Nothing, Nothing)
                End Sub)
            ' What a double-click on the function runs.
            host.Graph.GetType().GetMethod("EditPlotFunctionAppearance", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(host.Graph, {0})
            Assert.Equal(3, host.Graph.PlotFunction(0).LineWidth)
            ' Cancel must also leave the function's other settings, such as its legend text, as
            ' they were.
            Assert.Equal("Blue", host.Graph.PlotFunction(0).LegendText)
        End Using
    End Sub

    <Fact>
    Public Sub PopupPropertyGridShowsTheGraphInItsWindow()
        Using host As New GraphHost()
            ' The menu item is a non-public property of cGraph and is read by reflection.
            Dim item = host.Graph.GetType().GetProperty("m_MenuPropertyGrid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(host.Graph)
            CType(item, ToolStripItem).PerformClick()
            Application.DoEvents()
            Dim window = Application.OpenForms.OfType(Of fGraphPropGrid)().Single()
            Assert.Same(host.Form, window.Owner)
            Dim grid = window.Controls.OfType(Of PropertyGrid)().Single()
            Assert.Same(host.Graph, grid.SelectedObject)
            ' The same menu item closes it.
            CType(item, ToolStripItem).PerformClick()
            ' Pumps messages so that the second click's close takes effect before the check.
            Application.DoEvents()
            Assert.Empty(Application.OpenForms.OfType(Of fGraphPropGrid)())
        End Using
    End Sub

    <Fact>
    Public Sub PopupPropertyGridTakesBackTheYesItShowsAndAnEmptiedRow()
        Using host As New GraphHost()
            Dim item = CType(host.Graph.GetType().GetProperty("m_MenuPropertyGrid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(host.Graph), ToolStripItem)
            item.PerformClick()
            Application.DoEvents()
            Dim grid = Application.OpenForms.OfType(Of fGraphPropGrid)().Single().Controls.OfType(Of PropertyGrid)().Single()
            ' The Yes a row shows makes it visible again.
            host.Graph.Border.Visible = True
            For Each label In {"Legend", "Border"}
                Dim row = PropGridUi.Row(grid, label)
                ' The row's own converter, given the row as context, turns its current value into
                ' the text the grid shows, which is what a user would type back.
                Dim yes = row.PropertyDescriptor.Converter.ConvertToString(DirectCast(row, ITypeDescriptorContext), row.Value)
                PropGridUi.Commit(row, "No")
                ' The row is found again by its label before the Yes is committed.
                PropGridUi.Commit(PropGridUi.Row(grid, label), yes)
            Next
            Assert.True(host.Graph.Legend.Visible)
            Assert.True(host.Graph.Border.Visible)
            ' An emptied row hides it, or turns the cross hairs off.
            host.Graph.MouseCrossHairs.CrossHairType = cGraph.eMouseCrossHairType.Both
            For Each label In {"Legend", "Border", "Mouse Cross hairs"}
                ' Committing an empty string is what a user does by clearing the row's text.
                PropGridUi.Commit(PropGridUi.Row(grid, label), "")
            Next
            Assert.False(host.Graph.Legend.Visible)
            Assert.False(host.Graph.Border.Visible)
            Assert.Equal(cGraph.eMouseCrossHairType.None, host.Graph.MouseCrossHairs.CrossHairType)
            ' Clicks the menu item again to close the property grid window before the host is
            ' disposed.
            item.PerformClick()
        End Using
    End Sub
End Class
