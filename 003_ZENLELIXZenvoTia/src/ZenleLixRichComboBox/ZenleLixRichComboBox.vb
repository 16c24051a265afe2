' Gives a RichComboBox an item collection that stores nothing itself. Every read, write, insert,
' removal, count, clear and enumeration is forwarded to one of the owner's ComboBox methods, so
' the owner holds the only copy of the items. The non-generic IList members are implemented
' privately and cast their argument to RichComboBoxItem before forwarding it. Lookups by value
' (Contains, IndexOf and Remove) throw NotSupportedException, so callers must work by index.
' RichComboItemConverter lets the designer serialize an item as a call to the item's parameterless
' constructor.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Collections
Imports System.Collections.Generic
Imports System.Reflection.Emit
Imports System.Globalization
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports System.CodeDom

#End Region

Namespace ZenleLixRichComboBox
#Region "RichComboBoxItemCollection"
	Public NotInheritable Class RichComboBoxItemCollection
		Implements System.Collections.IList
		Implements System.Collections.ICollection
		Implements System.Collections.IEnumerable

		''' <summary>
		''' Set once by the constructor and used by nearly every member, so the collection works
		''' only with a non-null owner.
		''' </summary>
		Private owner As RichComboBox = Nothing

		Public Sub New(ByVal owner As RichComboBox)
			Me.owner = owner
		End Sub


		''' <summary>
		''' Walks the owner's enumerator and writes each item into consecutive slots, starting at
		''' index. Array.SetValue throws if the array runs out of room before the items do.
		''' </summary>
		Private Sub System_Collections_ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
			Dim enumerator As IEnumerator = GetEnumerator()
			While enumerator.MoveNext()
				array.SetValue(enumerator.Current, index)
				index += 1
			End While
		End Sub

		Private ReadOnly Property System_Collections_ICollection_IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
			Get
				Return False
			End Get
		End Property

		Private ReadOnly Property System_Collections_ICollection_SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
			Get
				Return Me
			End Get
		End Property

		Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				Return Item(index)
			End Get
			Set
				' The DirectCast throws for any value that is not a RichComboBoxItem, so the
				' non-generic setter accepts only items.
				Item(index) = DirectCast(Value, RichComboBoxItem)
			End Set
		End Property

        Private Function System_Collections_IList_Contains(ByVal item As Object) As Boolean Implements System.Collections.IList.Contains
            Throw New NotSupportedException()
        End Function

		Private Function System_Collections_IList_Add(ByVal item As Object) As Integer Implements System.Collections.IList.Add
			Dim i As RichComboBoxItem = DirectCast(item, RichComboBoxItem)
			Return Add(i)
		End Function

		Private ReadOnly Property System_Collections_IList_IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				Return False
			End Get
		End Property

		Private Function System_Collections_IList_IndexOf(ByVal item As Object) As Integer Implements System.Collections.IList.IndexOf
            Throw New NotSupportedException()
		End Function

		Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal item As Object) Implements System.Collections.IList.Insert
			Dim i As RichComboBoxItem = DirectCast(item, RichComboBoxItem)
			Insert(index, i)
		End Sub

		Private Sub System_Collections_IList_Remove(ByVal item As Object) Implements System.Collections.IList.Remove
            Throw New NotSupportedException()
		End Sub

		Private Sub System_Collections_IList_RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
			RemoveAt(index)
		End Sub

		<Browsable(False)> _
		Default Public Property Item(ByVal index As Integer) As RichComboBoxItem
			Get
				Return owner.ComboBoxGetElement(index)
			End Get
			Set
				owner.ComboBoxSetElement(index, value)
			End Set
		End Property

		Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
			Get
				Return owner.ComboBoxGetItemCount()
			End Get
		End Property

		Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
			Get
				Return False
			End Get
		End Property

		Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return owner.ComboBoxGetEnumerator()
		End Function

		Public Function Contains(ByVal item As Object) As Boolean
            Throw New NotSupportedException()
		End Function

		Public Function IndexOf(ByVal item As Object) As Integer
            Throw New NotSupportedException()
		End Function

		Public Sub Remove(ByVal item As RichComboBoxItem)
            Throw New NotSupportedException()
		End Sub

		Public Sub Insert(ByVal index As Integer, ByVal item As RichComboBoxItem)
			owner.ComboBoxInsertItem(index, item)
		End Sub

		Public Function Add(ByVal item As RichComboBoxItem) As Integer
			' Appends by inserting at the current Count. The returned index is whatever
			' ComboBoxInsertItem reports.
			Return owner.ComboBoxInsertItem(Count, item)
		End Function

		Public Sub AddRange(ByVal items() As RichComboBoxItem)
			Dim e As IEnumerator = items.GetEnumerator()
			While e.MoveNext()
				' Count is read again on each pass, so each item goes after the one added before
				' it and the array's order is kept.
				owner.ComboBoxInsertItem(Count, DirectCast(e.Current, RichComboBoxItem))
			End While
		End Sub

		Public Sub Clear() Implements System.Collections.IList.Clear
			owner.ComboBoxClear()
		End Sub

		Public Sub RemoveAt(ByVal index As Integer)
			owner.ComboBoxRemoveItemAt(index)
		End Sub
	End Class
#End Region

    Public NotInheritable Class RichComboItemConverter
        Inherits ExpandableObjectConverter
        Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            ' Accepting InstanceDescriptor lets the designer's code serializer ask this converter
            ' how to recreate an item in generated code.
            If destinationType Is GetType(InstanceDescriptor) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(InstanceDescriptor) Then
                Dim valueType As Type = value.GetType()
                Dim ctor As ConstructorInfo = valueType.GetConstructor(Type.EmptyTypes)
                Dim RE As RichComboBoxItem = DirectCast(value, RichComboBoxItem)
                ' The descriptor names the parameterless constructor with no arguments. False
                ' marks it incomplete, so the serializer goes on to emit the item's properties as
                ' separate assignments.
                Return New InstanceDescriptor(ctor, Nothing, False)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Namespace
