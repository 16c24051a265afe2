Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>Answers the next message box the library shows, as a user would click it.</summary>
Public Class MessageBoxAnswer
    Implements IDisposable
    ''' <summary>
    ''' A Windows Forms timer ticks through the UI thread's message loop, so it keeps firing while a
    ''' modal message box pumps messages. That lets it click a box that a blocking call has shown.
    ''' </summary>
    Private ReadOnly m_Timer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Stays Nothing until a matching button has been clicked, so a test can check that a box
    ''' actually appeared.
    ''' </summary>
    Public Property Answered As String

    ''' <summary>
    ''' button is the caption to match, written without the &amp; mnemonic marker.
    ''' </summary>
    Public Sub New(button As String)
        AddHandler m_Timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    ' Any open form whose type name contains MessageBox counts as a candidate.
                    If f.GetType().Name.Contains("MessageBox") Then
                        For Each b In f.Controls.OfType(Of Button)()
                            ' Mnemonic ampersands are stripped, so a caption of "&Yes" matches
                            ' "Yes".
                            If b.Text.Replace("&", "") = button Then
                                Answered = button
                                ' The timer is stopped before the click, so a later tick cannot
                                ' answer a second box. Each instance answers only once.
                                m_Timer.Stop()
                                b.PerformClick()
                                Return
                            End If
                        Next
                    End If
                Next
            End Sub
        ' Ticking starts in the constructor, so the answer must be created before the call that
        ' shows the box.
        m_Timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing stops the ticks. If no box appeared by then, Answered stays Nothing.
        m_Timer.Dispose()
    End Sub
End Class

<Collection("ZenvoTia core")>
Public Class CoreFormsTests
    Private Shared Function RichText(form As Form) As String
        ' Searches nested controls as well. If the control is absent, (0) throws.
        Return DirectCast(form.Controls.Find("RichTextBox1", True)(0), RichTextBox).Text
    End Function

    <Fact>
    Public Sub MessagesFormListsAndFiltersModelMessages()
        Dim model = CoreFixture.NewModel()
        model.Messages.Add(New cMessageError("Beam B1 has no section."))
        model.Messages.Add(New cMessageWarning("Column C2 is slender."))
        model.Messages.Add(New cMessageInfo("3 stories read."))
        ' Backslashes, braces and a Greek letter must come through literally in the rich text.
        model.Messages.Add(New cMessageInfo("Read C:\data\{B1}.txt, σ = 5"))
        Using form As New fMessages(model)
            form.Show()
            ' Lets the shown form handle its pending messages and fill the rich text box before it
            ' is read.
            Application.DoEvents()
            Dim shown = RichText(form)
            ' Each message kind is numbered on its own, so each first message is "1".
            Assert.Contains("Error Message 1", shown)
            Assert.Contains("Beam B1 has no section.", shown)
            Assert.Contains("Warning Message 1", shown)
            Assert.Contains("Informational Message 1", shown)
            Assert.Contains("Read C:\data\{B1}.txt, σ = 5", shown)

            ' Toggles errors out of the list; the warning remains.
            form.mnuErrors.PerformClick()
            shown = RichText(form)
            Assert.DoesNotContain("Beam B1", shown)
            Assert.Contains("Column C2 is slender.", shown)
            ' Infos are toggled out as well.
            form.mnuInfos.PerformClick()
            Assert.DoesNotContain("3 stories read.", RichText(form))
            ' OK empties the model's message list, as the assertion after the Using shows.
            form.cmdOK.PerformClick()
        End Using
        Assert.Equal(0, model.Messages.Count)
    End Sub

    <Fact>
    Public Sub ExceptionsReachTheCallerWithTypeAndMessage()
        Dim model = CoreFixture.NewModel()
        Dim index As Integer
        ' An undo add with no object ends in a cException whose message reports the null.
        Dim ex = Assert.Throws(Of cException)(Sub() model.StartNextUndo("Add").Add(New cUndoAdd(model.AssignSets, Nothing, index)))
        Assert.Contains("Null pointer encountered", ex.Message)

        ' Form is not a model object. The resulting InvalidCastException stays as the inner
        ' exception, and its message is included in the outer one.
        ex = Assert.Throws(Of cException)(Sub() cObjectFactory.NewModelObject(GetType(Form)))
        Assert.IsType(Of InvalidCastException)(ex.InnerException)
        Assert.Contains(ex.InnerException.Message, ex.Message)

        ' A thrown cException's message joins its kind's text with the given text.
        ex = Assert.Throws(Of cException)(Sub()
                                              Throw New cException(cException.eType.InvalidArgument, "Width must be positive.")
                                          End Sub)
        Assert.Contains("Invalid argument", ex.Message)
        Assert.Contains("Width must be positive.", ex.Message)
    End Sub

    <Fact>
    Public Sub AssignSetDialogAddsCopiesAndDeletesWithUndoOnCancel()
        Dim model = CoreFixture.NewModel()
        CoreFixture.AddSet(model, "kept")
        Dim sets = model.AssignSets
        Using form As New fAssignSet(sets)
            form.Show()
            Application.DoEvents()
            Assert.Equal(1, form.DataGridView1.Rows.Count)
            ' The handlers are called directly instead of through button clicks. Add and Add Copy
            ' give three rows, and the copy carries the Notes of the set it was made from.
            form.cmdAdd_Click(Nothing, Nothing)
            form.cmdAddCopy_Click(Nothing, Nothing)
            Assert.Equal(3, form.DataGridView1.Rows.Count)
            Assert.Equal(3, sets.CountAlive)
            Assert.Equal(sets(1).Notes, sets(2).Notes)

            ' Makes the third row, the copy, current so that Delete acts on it.
            form.DataGridView1.CurrentCell = form.DataGridView1.Item(0, 2)
            Using answer As New MessageBoxAnswer("Yes")
                form.cmdDelete_Click(Nothing, Nothing)
                ' Shows that a confirmation box was shown and answered Yes before the deletion.
                Assert.Equal("Yes", answer.Answered)
            End Using
            Assert.Equal(2, form.DataGridView1.Rows.Count)
            Assert.Equal(2, sets.CountAlive)

            form.cmdCancel_Click(Nothing, Nothing)
        End Using
        ' Cancel takes back what the dialog did.
        Assert.Equal(1, sets.CountAlive)
        ' The set that existed before the dialog keeps its position and notes.
        Assert.Equal("kept", sets(0).Notes)
    End Sub

    <Fact>
    Public Sub NamedUnitSetsDialogOpensOnTheModelsSets()
        Dim model = CoreFixture.NewModel()
        Dim unitSet As New cDisplayUnitSet
        unitSet.Name = "Site units"
        model.DisplayUnitSets.Add(unitSet)
        Using form As New fNamedSetUnits(model.DisplayUnitSets)
            form.Show()
            Application.DoEvents()
            Dim list = DirectCast(form.Controls.Find("ListBox1", True)(0), ListBox)
            Assert.Contains("Site units", list.Items.Cast(Of Object).Select(Function(o) o.ToString()))
            ' Closed inside the Using, before the form is disposed.
            form.Close()
        End Using
    End Sub
End Class
