' Provides the editing form for a collection of named items, built on a base form that supplies
' the grid, the selection and the undo group. MoveRows checks a move against immutable items and
' orders the selection. It then calls FlipIndices to swap grid rows and record undo steps, and
' finally updates the selection. CheckSelf runs the current item's own check and shows any
' resulting messages in a modal dialog.
Option Explicit On

Public Class fDefineNamed

#Region "New"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Hands the collection to the base form, and the Collection property later casts it back to
    ''' INamedCollection.
    ''' </summary>
    Public Sub New(ByVal namedCollection As INamedCollection)

        MyBase.New(namedCollection)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region 'New

#Region "Properties"

    Protected ReadOnly Property Collection As INamedCollection
        Get
            Return CType(MyBase.Collection, INamedCollection)
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Protected Overrides Sub FlipIndices(ByVal increment As Integer)

        'Flip Indices in Data Array
        Dim savedSelectedIndices As Integer() = cObjectFactory.Clone(Of Integer())(Me.m_SelectedIndices)
        For Each indexFrom As Integer In savedSelectedIndices
            Dim tagFrom As Integer
            Dim tagTo As Integer

            Dim indexTo As Integer = indexFrom + increment

            tagFrom = CInt(Me.DataGridView1.Rows(indexFrom).Tag)
            tagTo = CInt(Me.DataGridView1.Rows(indexTo).Tag)

            UndoGroup.Add(New cUndoFlip(Me.m_BaseCollection, tagFrom, tagTo))

            Dim temp As Object
            For kol As Integer = 0 To Me.DataGridView1.Columns.Count - 1
                temp = Me.DataGridView1.Item(kol, indexFrom).Value
                Me.DataGridView1.Item(kol, indexFrom).Value = Me.DataGridView1.Item(kol, indexTo).Value
                Me.DataGridView1.Item(kol, indexTo).Value = temp
            Next kol
        Next indexFrom

    End Sub

    Protected Overrides Sub MoveRows(ByVal moveUp As Boolean)

        ' With no rows selected there is nothing to move.
        If Me.FillSelectedIndices = False Then Exit Sub

        Dim increment As Integer = CInt(IIf(moveUp, -1, 1))

        'Check if item below can be moved: equal names, modeling or design type
        Dim item As Integer
        Dim index As Integer

        Dim caption As String

        '1) Check if Immutables can be moved
        '   and if they are in the correct positions
        For Each index In Me.m_SelectedIndices
            item = CInt(Me.DataGridView1.Rows(index).Tag)

            caption = cI18N.GT("Can not move", "fDefineNamed")

            If Collection.IsImmutable(item) = True Then
                cPgmMsgBox.Display(caption & Microsoft.VisualBasic.Space(1) & Collection(item).Name,
                                   MsgBoxStyle.Exclamation, "", False)
                Exit Sub
            End If
            If Collection.IsImmutable(item + increment) = True Then
                cPgmMsgBox.Display(caption & Microsoft.VisualBasic.Space(1) & Collection(item + increment).Name,
                                   MsgBoxStyle.Exclamation, "", False)
                Exit Sub
            End If
        Next index

        ' When moving down, rows are swapped from the far end so a block of adjacent rows shifts
        ' intact. For example, with rows 2 and 3 selected, swapping 3 with 4 and then 2 with 3
        ' leaves the block at rows 3 and 4.
        If moveUp = False Then
            System.Array.Reverse(Me.m_SelectedIndices)
        End If

        FlipIndices(increment)

        UpdateSelectionAfterMove(increment)

        Return

    End Sub

    Protected Overrides Function CheckSelf() As Boolean

        If Me.m_SkipCheckSelf = True Then Return True

        ' Only a valid current row is checked, and old messages are cleared first so the dialog
        ' shows only this item's results.
        If Me.m_CurrentIndex >= 0 Then
            If Not Me.Model Is Nothing Then
                Me.Model.Messages.Clear()
            End If
            Me.Collection.Item(Me.m_CurrentIndex).CheckSelf()

            ' Without a model the dialog is always shown; with a model, it is shown only when the
            ' check produced messages.
            Dim displaymessage As Boolean = False
            If Not Me.Model Is Nothing Then
                If Me.Model.Messages.Count > 0 Then
                    displaymessage = True
                Else
                    displaymessage = False
                End If
            Else
                displaymessage = True
            End If

            If displaymessage Then
                Dim f As New fMessages(Me.Model)
                f.Text = cI18N.GT("Messages for item", "fDefineNamed") & Microsoft.VisualBasic.Space(1) & Collection(Me.m_CurrentIndex).Name
                f.ShowDialog()
                f.Dispose()
                ' A shown dialog means the item failed its check.
                Return False
            End If

        End If

        Return True

    End Function

#End Region 'Methods

End Class
