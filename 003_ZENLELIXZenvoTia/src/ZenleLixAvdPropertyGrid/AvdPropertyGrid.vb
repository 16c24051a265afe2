' Feeds the PropertyGrid base a synthetic object instead of a real one. RefreshItems wraps the
' Categories collection in an ItemsView, which offers one ItemDescriptor per entry, named
' "category text.key" and placed under the category text. Each descriptor reads and writes its
' entry either through ValueString or, by late binding, through the entry's typed Value, depending
' on the runtime type of Value. The grid sees only the ItemsView built by the last RefreshItems
' call, so later changes to the collections stay off screen until it is called again.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' Shows the entries of its categories (each PropertyItemCategory with its ItemList) as a
''' categorized property grid: one row per entry under its category's Text, captioned with the
''' entry's Text. Numbers and text are shown and edited through ValueString (so units stay on
''' screen); the other kinds through their typed Value with the framework's editors. Categories
''' whose Expanded is False start collapsed. Call RefreshItems after changing the collections.
''' </summary>
Public Class AvdPropertyGrid
  Inherits PropertyGrid

  ''' <summary>
  ''' Owned by the grid and read only when RefreshItems builds a new ItemsView.
  ''' </summary>
  Private mCategories As New CategoryCollection

  Public Sub New()
    ' Categorized sorting makes the grid create the category rows that RefreshItems collapses.
    Me.PropertySort = PropertySort.Categorized
    ' Hiding the toolbar removes the sort buttons, so the user cannot leave the categorized view.
    Me.ToolbarVisible = False
  End Sub

  ''' <summary>
  ''' Hidden from the designer and not serialized, so the categories are filled in code.
  ''' </summary>
  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public ReadOnly Property Categories() As CategoryCollection
    Get
      Return mCategories
    End Get
  End Property

  ''' <summary>The entry shown in the selected row, or Nothing.</summary>
  Public ReadOnly Property SelectedItem() As PropertyItemGeneric
    Get
      Dim descriptor As ItemDescriptor = Nothing
      ' A category row has no PropertyDescriptor and an ordinary row has one of another type, so
      ' in both cases TryCast yields Nothing and the property returns Nothing.
      If Me.SelectedGridItem IsNot Nothing Then descriptor = TryCast(Me.SelectedGridItem.PropertyDescriptor, ItemDescriptor)
      If descriptor Is Nothing Then Return Nothing
      Return descriptor.Item
    End Get
  End Property

  Public Sub RefreshItems()
    ' Setting SelectedObject makes the grid rebuild every row from the new descriptors.
    Me.SelectedObject = New ItemsView(mCategories)
    ' Climbs from the selected row to the root, whose GridItems are the category rows in
    ' categorized mode.
    Dim root As GridItem = Me.SelectedGridItem
    While root IsNot Nothing AndAlso root.Parent IsNot Nothing
      root = root.Parent
    End While
    ' With no selected row there is no root to walk, so no category gets collapsed.
    If root Is Nothing Then Return
    For Each categoryRow As GridItem In root.GridItems
      If categoryRow.GridItemType <> GridItemType.Category Then Continue For
      For i As Integer = 0 To mCategories.Count - 1
        ' Rows are matched by label, and this only collapses rows. If two categories share a Text,
        ' the grid shows one row, and either being collapsed collapses it.
        If mCategories(i).Text = categoryRow.Label AndAlso Not mCategories(i).Expanded Then categoryRow.Expanded = False
      Next
    Next
  End Sub

  ''' <summary>The object the grid shows: one property per entry of every category.</summary>
  Private Class ItemsView
    Implements ICustomTypeDescriptor
    ''' <summary>
    ''' Built once in the constructor and handed out unchanged by both GetProperties overloads.
    ''' </summary>
    Private ReadOnly mProperties As PropertyDescriptorCollection

    Public Sub New(ByVal categories As CategoryCollection)
      Dim list As New List(Of PropertyDescriptor)
      For c As Integer = 0 To categories.Count - 1
        Dim category As PropertyItemCategory = categories(c)
        ' A category without an ItemList adds no rows.
        If category.ItemList Is Nothing Then Continue For
        For i As Integer = 0 To category.ItemList.Count - 1
          ' Prefixing the key with the category text keeps the descriptor names distinct when two
          ' categories use the same key.
          list.Add(New ItemDescriptor(category.Text & "." & category.ItemList.GetKey(i), category.Text, category.ItemList(i)))
        Next
      Next
      mProperties = New PropertyDescriptorCollection(list.ToArray())
    End Sub

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
      Return mProperties
    End Function
    ''' <summary>
    ''' The attribute filter is ignored, so the grid's BrowsableAttributes hide nothing.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
      Return mProperties
    End Function
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
      ' The grid passes this object to GetValue and SetValue as the component. The descriptors
      ' ignore it and use their own Item.
      Return Me
    End Function
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
      Return AttributeCollection.Empty
    End Function
    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
      Return Nothing
    End Function
    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
      Return Nothing
    End Function
    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
      Return New TypeConverter
    End Function
    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
      Return Nothing
    End Function
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
      Return Nothing
    End Function
    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
      Return Nothing
    End Function
    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
      Return EventDescriptorCollection.Empty
    End Function
    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
      Return EventDescriptorCollection.Empty
    End Function
  End Class

  ''' <summary>One grid row: reads and writes its entry.</summary>
  Private Class ItemDescriptor
    Inherits PropertyDescriptor
    Public ReadOnly Item As PropertyItemGeneric
    Private ReadOnly mCaption As String
    Private ReadOnly mType As Type
    Private ReadOnly mThroughText As Boolean

    Public Sub New(ByVal name As String, ByVal category As String, ByVal item As PropertyItemGeneric)
      ' The attributes come from a Shared function because instance members cannot be used before
      ' the base constructor runs.
      MyBase.New(name, ItemAttributes(category, item))
      Me.Item = item
      mCaption = item.Text
      ' The public Value property is looked up on the entry's runtime type. A Boolean, Color or
      ' Font Value is edited as that type, while a String, Double or Int32 Value, or no Value at
      ' all, goes through ValueString. For example, a progress bar entry shows "42 %" rather than
      ' 42.
      Dim valueProperty = item.GetType().GetProperty("Value")
      mThroughText = valueProperty Is Nothing OrElse valueProperty.PropertyType Is GetType(String) OrElse
        valueProperty.PropertyType Is GetType(Double) OrElse valueProperty.PropertyType Is GetType(Int32)
      ' A String property type makes the grid offer a plain text box for ValueString.
      mType = If(mThroughText, GetType(String), valueProperty.PropertyType)
    End Sub

    Private Shared Function ItemAttributes(ByVal category As String, ByVal item As PropertyItemGeneric) As Attribute()
      Dim list As New List(Of Attribute) From {New CategoryAttribute(category)}
      If TypeOf item Is PropertyItemFile Then
        ' File entries have a String Value, so the file dialog's result is written through
        ' ValueString.
        list.Add(New EditorAttribute(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(UITypeEditor)))
      ElseIf TypeOf item Is PropertyItemDirectory Then
        list.Add(New EditorAttribute(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(UITypeEditor)))
      ElseIf TypeOf item Is PropertyItemProgressBar OrElse TypeOf item Is PropertyItemCategory Then
        ' These rows are shown but cannot be edited. IsReadOnly reads this attribute, and
        ' CanResetValue depends on it.
        list.Add(New ReadOnlyAttribute(True))
      End If
      Return list.ToArray()
    End Function

    Public Overrides ReadOnly Property DisplayName() As String
      Get
        Return mCaption
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentType() As Type
      Get
        Return GetType(ItemsView)
      End Get
    End Property
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
      Get
        Return Attributes.Contains(ReadOnlyAttribute.Yes)
      End Get
    End Property
    Public Overrides ReadOnly Property PropertyType() As Type
      Get
        Return mType
      End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
      If mThroughText Then Return Item.ValueString
      ' Late-bound call to the Value property of the entry's runtime type.
      Return CObj(Item).Value
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
      If mThroughText Then
        Item.ValueString = CStr(value)
      Else
        ' The value arrives as mType from the grid's editor and is passed to the late-bound Value
        ' setter.
        CObj(Item).Value = value
      End If
      ' Raises the descriptor's value-changed notification to its subscribers.
      OnValueChanged(component, EventArgs.Empty)
    End Sub

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
      Return Not IsReadOnly
    End Function
    Public Overrides Sub ResetValue(ByVal component As Object)
      ' The grid's Reset command restores the entry's DefaultValue.
      Item.SetDefaultValue()
    End Sub
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
      ' False keeps the grid from showing any value in bold as modified.
      Return False
    End Function
  End Class
End Class
End Namespace
