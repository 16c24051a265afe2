' Supplies the pieces used to describe and display properties in a PropertyGrid. GridProperty
' holds a property's name, category, description, read-only flag and default value, and it serves
' as the key for the dictionary adapter; a string converts to one implicitly. cListConverter makes
' an IList(Of TItem) value expandable by creating one cListPropertyDescriptor per element, named
' "Item 1", "Item 2" and so on. Each descriptor turns the number at the end of its name back into
' a zero-based index and reads that element. cReadOnlyEditor removes the edit button from a
' property.
Imports System.ComponentModel
Imports System.Collections.Generic, System.Text.RegularExpressions, System.Drawing.Design
Imports System.Globalization

Namespace RightButtonClickHelper

    Public Class GridProperty
        Public Sub New(ByVal inName As String)
            Me.Name = inName
        End Sub

        Public Sub New(ByVal inName As String, ByVal InCategory As String)
            Me.Name = inName
            Me.Category = InCategory
        End Sub

        Public Sub New(ByVal InName As String, ByVal InCategory As String, ByVal inDescription As String)
            Me.Name = InName
            Me.Category = InCategory
            Me.Description = inDescription
        End Sub


        Private m_Name As String
        ''' <summary>
        ''' Name is fixed after construction because its setter is private. GridProperty does not
        ''' override Equals or GetHashCode, so two instances with the same name are different
        ''' dictionary keys.
        ''' </summary>
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Private Set(ByVal Value As String)
                m_Name = Value
            End Set
        End Property

        Private m_Category As String
        Public Property Category() As String
            Get
                Return m_Category
            End Get
            Private Set(ByVal Value As String)
                m_Category = Value
            End Set
        End Property
        ''' <summary>
        ''' The Category setter is private, so this method is the way to change the category after
        ''' construction. Leaving it Nothing lets the adapter use its default category.
        ''' </summary>
        Public Sub SetCategory(ByVal value As String)
            m_Category = value
        End Sub

        Private m_Description As String
        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal Value As String)
                m_Description = Value
            End Set
        End Property
        Private m_IsReadOnly As Boolean
        Public Property IsReadOnly() As Boolean
            Get
                Return m_IsReadOnly
            End Get
            Set(ByVal Value As Boolean)
                m_IsReadOnly = Value
            End Set
        End Property

        Private m_DefaultValue As Object
        Public Property DefaultValue() As Object
            Get
                Return m_DefaultValue
            End Get
            Set(ByVal Value As Object)
                m_DefaultValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Each conversion creates a new instance. Using the same string twice where a key is
        ''' expected therefore yields two distinct keys.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal name As String) As GridProperty
            Return New GridProperty(name)
        End Operator
        ''' <summary>
        ''' Builds the result by prefixing one tab on each pass; for example, n = 3 gives three
        ''' tabs. When n is zero or less, the loop never runs and String.Empty is returned.
        ''' </summary>
        Protected Shared Function PadToOrder(ByVal n As Integer) As String
            Dim padding As String = String.Empty
            Dim N_times As Integer
            For N_times = 1 To n
                padding = vbTab + padding
            Next
            Return padding
        End Function
    End Class


    Public Class cListPropertyDescriptor(Of TItem)
        Inherits PropertyDescriptor

        ''' <summary>
        ''' Zero-based position in the list, derived from the one-based number at the end of the
        ''' name.
        ''' </summary>
        Private _index As Integer = 0

        Public Sub New(ByVal name As String)
            MyBase.New(name, Nothing)
            ' The name must end in digits, because those digits are parsed. For example, "Item 3"
            ' parses to 3, which becomes 2 after the decrement. This matches the names that
            ' cListConverter produces.
            Dim value As String = Regex.Match(name, "\d+$").Value
            _index = CInt(value)
            _index = _index - 1
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String)
            MyBase.New(name, New DescriptionAttribute() {New DescriptionAttribute(description)})
            Dim value As String = Regex.Match(name, "\d+$").Value
            _index = CInt(value)
            _index = _index - 1
        End Sub

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return GetType(IList(Of TItem))
            End Get
        End Property

        ''' <summary>
        ''' The component must be the IList(Of TItem) itself, or the cast throws. An index at or
        ''' past the list's current count throws on lookup.
        ''' </summary>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Dim list_item As IList(Of TItem) = DirectCast(component, IList(Of TItem))
            Return list_item(_index)
        End Function

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Elements are shown but never edited, which is why SetValue and ResetValue do
                ' nothing.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return GetType(TItem)
            End Get
        End Property

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    Public Class cListConverter(Of TItem)
        Inherits ExpandableObjectConverter

        Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            If destinationType Is GetType(IList(Of TItem)) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            ' Gives the collapsed row empty text instead of the list's ToString result.
            If destinationType Is GetType(String) AndAlso TypeOf value Is IList(Of TItem) Then
                Return String.Empty
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Dim list As IList(Of TItem) = DirectCast(value, IList(Of TItem))
            Dim items As Integer = list.Count

            ' An empty list gives a zero-length array, so no child rows appear.
            Dim properties(items - 1) As PropertyDescriptor
            Dim i As Integer
            For i = 0 To items - 1
                ' Names start at 1, and cListPropertyDescriptor turns that back into index 0.
                properties(i) = New cListPropertyDescriptor(Of TItem)("Item " & (i + 1))
            Next i
            Return New PropertyDescriptorCollection(properties)
        End Function
    End Class

    Public Class cReadOnlyEditor
        Inherits UITypeEditor
        Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            ' None means the grid shows no drop-down or dialog button for properties that use this
            ' editor.
            Return UITypeEditorEditStyle.None
        End Function
    End Class

End Namespace
