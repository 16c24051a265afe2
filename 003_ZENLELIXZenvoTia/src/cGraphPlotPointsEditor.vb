Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Edits plot points as a two-column X/Y table. On write-back the collection is rebuilt from
''' the table rows.
''' </summary>
Public Class cGraphPlotPointsEditor
    Inherits cTableListEditor(Of cGraphPlotPointCollection)

    Dim m_Graph As cGraph = Nothing
    Protected Overrides Function FillList(ByVal Collection As cGraphPlotPointCollection) As fTableList.cItemList

        ' Here we create and fill the item list.  We can also store
        ' here any info that will be needed to fill the collection from the
        ' item list after the user has edited the item list.
        Dim bShowRowCaptions As Boolean
        Dim bReadOnly As Boolean
        Dim bShowColumnCaptions As Boolean
        Dim Item As cGraphPlotPoint
        Dim itmList As fTableList.cItemList

        bShowRowCaptions = False
        ' The table is read-only while the collection's model is locked.
        bReadOnly = Collection.Model.IsLocked
        bShowColumnCaptions = False

        itmList = New fTableList.cItemList(bShowRowCaptions, bReadOnly, bShowColumnCaptions)

        ' Add any column captions - the columns are the plot point coordinates
        itmList.AddColumnInfo(cI18N.GT("X"), cDisplayUnit.eType.UnitlessDouble, 0, GetType(Double))

        itmList.AddColumnInfo(cI18N.GT("Y"), cDisplayUnit.eType.UnitlessDouble, 0, GetType(Double))

        For Each Item In Collection

            ' Items that are not Alive never reach the table. FillCollection clears the
            ' collection first, so such items are gone after write-back.
            If Item.Alive Then

                itmList.AddRow(Item.X, Item.Y)

            End If

        Next Item

        ' Kept so UpdatePlot can refresh the graph after OK or cancel. It stays Nothing until
        ' FillList has run, and UpdatePlot then does nothing.
        m_Graph = Collection.Graph

        Return itmList

    End Function

    Protected Overrides Sub FillCollection(ByVal Collection As cGraphPlotPointCollection, ByVal itemList As fTableList.cItemList)

        ' Here we refill the collection after editing is completed
        Dim i As Integer
        Dim Item As cGraphPlotPoint


        ' Rebuilt from scratch, so the table row order becomes the item order.
        Collection.Clear()

        ' For each row
        For i = 0 To itemList.RowCount - 1

            Item = cObjectFactory.NewModelObjectDefault(Of cGraphPlotPoint)()
            Collection.Add(Item)

            ' Column 0 is X and column 1 is Y, matching the order of the AddColumnInfo calls
            ' in FillList.
            Item.X = CDbl(itemList.CellValues(0, i))
            Item.Y = CDbl(itemList.CellValues(1, i))

        Next i

    End Sub

    Protected Overrides Function NewEditorForm(ByVal obj As cModelBase) As fTableList

        ' Here we create the editor form for just the one collection item.
        ' By using different forms and item lists, we enable the
        ' base editor to do all of the common work
        Return New fGraphPlotPoints(obj.Model)

    End Function

    Protected Overrides Sub DoEditorFormCancelled()

        MyBase.DoEditorFormCancelled()

        UpdatePlot()

    End Sub

    Protected Overrides Sub DoEditorFormOK()

        MyBase.DoEditorFormOK()

        UpdatePlot()

    End Sub

    Private Sub UpdatePlot()
        If Me.m_Graph IsNot Nothing Then
            ' Runs after both OK and cancel, so the plot reflects whichever point values
            ' remain.
            m_Graph.TemporaryPropertyValueChanged(Nothing, Nothing)
        End If
    End Sub
End Class
