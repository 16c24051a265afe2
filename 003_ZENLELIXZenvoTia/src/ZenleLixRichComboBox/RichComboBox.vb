Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace ZenleLixRichComboBox
    ''' <summary>
    ''' Owner-drawn combo box whose items are RichComboBoxItems: each is drawn with its image and
    ''' text, moved right by Indent pixels per level of the item's IndentLevel.
    ''' </summary>
    Public Class RichComboBox
        Inherits ComboBox

        ''' <summary>
        ''' Pixels per IndentLevel. At the default 0 every item is drawn flush left, whatever its
        ''' IndentLevel, and the DefaultValue(0) attribute on Indent matches this starting value.
        ''' </summary>
        Private mIndent As Integer = 0
        ''' <summary>
        ''' Created once in the constructor and never replaced, so Items always returns the same
        ''' wrapper; the wrapper reaches the base list only through the Friend ComboBox* members
        ''' below.
        ''' </summary>
        Private ReadOnly mItems As RichComboBoxItemCollection

        Public Sub New()
            MyBase.New()
            ' Owner drawing is what makes OnDrawItem run. Without it the base control would paint
            ' only each item's ToString (its Text), with no image or indent. Fixed mode gives
            ' every row the same height, which OnDrawItem uses as the image size.
            Me.DrawMode = DrawMode.OwnerDrawFixed
            mItems = New RichComboBoxItemCollection(Me)
        End Sub

        ''' <summary>Pixels an item moves right per indent level.</summary>
        <DefaultValue(0)>
        Public Property Indent() As Integer
            Get
                Return mIndent
            End Get
            Set(ByVal value As Integer)
                mIndent = value
                ' Repaints so that items already shown pick up the new indent at once.
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Content visibility makes the designer serialize the items inside the collection, not the
        ''' property itself. Shadows hides ComboBox.Items only from code typed as RichComboBox;
        ''' through a plain ComboBox reference the base ObjectCollection is still reachable.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Shadows ReadOnly Property Items() As RichComboBoxItemCollection
            Get
                Return mItems
            End Get
        End Property

        Public Shadows Property SelectedItem() As RichComboBoxItem
            Get
                ' Gives Nothing both when no item is selected and when the base selection is not a
                ' RichComboBoxItem.
                Return TryCast(MyBase.SelectedItem, RichComboBoxItem)
            End Get
            Set(ByVal value As RichComboBoxItem)
                MyBase.SelectedItem = value
            End Set
        End Property

        ''' <summary>
        ''' These Friend members give RichComboBoxItemCollection the base item list that the
        ''' shadowing Items property hides from other callers.
        ''' </summary>
        Friend Sub ComboBoxClear()
            MyBase.Items.Clear()
        End Sub

        Friend Function ComboBoxGetElement(ByVal index As Integer) As RichComboBoxItem
            ' DirectCast throws InvalidCastException if the base list holds anything that is not a
            ' RichComboBoxItem.
            Return DirectCast(MyBase.Items(index), RichComboBoxItem)
        End Function

        Friend Sub ComboBoxSetElement(ByVal index As Integer, ByVal item As RichComboBoxItem)
            MyBase.Items(index) = item
        End Sub

        Friend Function ComboBoxGetEnumerator() As IEnumerator
            Return MyBase.Items.GetEnumerator()
        End Function

        Friend Function ComboBoxGetItemCount() As Integer
            Return MyBase.Items.Count
        End Function

        ''' <summary>Returns the index the item went to.</summary>
        Friend Function ComboBoxInsertItem(ByVal index As Integer, ByVal item As RichComboBoxItem) As Integer
            MyBase.Items.Insert(index, item)
            ' The requested index is returned unchanged, because Insert either puts the item
            ' exactly there or throws for an index outside 0 to Count.
            Return index
        End Function

        Friend Sub ComboBoxRemoveItemAt(ByVal index As Integer)
            MyBase.Items.RemoveAt(index)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            ' Index is -1 when the edit area is drawn with nothing selected. The guard skips only
            ' the content, so the background and focus rectangle are still drawn.
            If e.Index >= 0 AndAlso e.Index < MyBase.Items.Count Then
                Dim item As RichComboBoxItem = ComboBoxGetElement(e.Index)
                Dim x As Integer = e.Bounds.Left
                ' The edit part shows the item without its indent.
                If (e.State And DrawItemState.ComboBoxEdit) = 0 Then x += mIndent * item.IndentLevel
                If item.Image IsNot Nothing Then
                    ' The image is scaled to a square as high as the row. With a height of 16 it
                    ' covers 16 by 16 pixels and the text starts 18 pixels further right.
                    e.Graphics.DrawImage(item.Image, x, e.Bounds.Top, e.Bounds.Height, e.Bounds.Height)
                    x += e.Bounds.Height + 2
                End If
                ' The item's own Font is used when set, otherwise the control's. e.ForeColor
                ' already reflects the selected or normal state.
                TextRenderer.DrawText(e.Graphics, item.Text, If(item.Font, e.Font), New Point(x, e.Bounds.Top), e.ForeColor)
            End If
            e.DrawFocusRectangle()
            ' Calling the base raises the DrawItem event, so outside handlers can still draw over
            ' the item.
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    ''' <summary>
    ''' One entry of a RichComboBox: text, optional image and font, and its indent level.
    ''' </summary>
    <TypeConverter(GetType(RichComboItemConverter))>
    Public Class RichComboBoxItem
        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, Optional ByVal indentLevel As Integer = 0, Optional ByVal image As Image = Nothing)
            Me.Text = text
            Me.IndentLevel = indentLevel
            Me.Image = image
        End Sub

        Public Property Text As String = ""
        Public Property IndentLevel As Integer = 0
        Public Property Image As Image
        Public Property Font As Font
        ''' <summary>Whatever the caller keeps with the item.</summary>
        Public Property Tag As Object

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
End Namespace
