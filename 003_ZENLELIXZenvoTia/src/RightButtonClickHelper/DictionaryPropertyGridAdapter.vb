' Presents a dictionary of GridProperty keys and values to a PropertyGrid as a set of editable
' properties. GetProperties builds one GridPropertyDescriptor for each dictionary entry. Each
' descriptor reads and writes its value straight through the parent adapter's dictionary, so an
' edit in the grid changes the dictionary itself. A property without a category falls back to the
' adapter's default category, and the optional attribute array is handed to every descriptor.
Imports System.ComponentModel
Imports System.Collections.Generic, System.Text.RegularExpressions, System.Drawing.Design


Namespace RightButtonClickHelper


    Public Class DictionaryPropertyGridAdapter
        Inherits CustomTypeDescriptor
        ''' <summary>
        ''' Shared with the nested descriptors, which look up and store values here by their
        ''' GridProperty key.
        ''' </summary>
        Friend _dictionary As IDictionary(Of GridProperty, Object)

        Friend _defaultCategory As String

        Private _attrs As Attribute()

        Public Sub New(ByVal dict As Dictionary(Of GridProperty, Object), ByVal defaultCategory As String)
            _dictionary = dict
            _defaultCategory = defaultCategory
        End Sub

        Public Sub New(ByVal dict As Dictionary(Of GridProperty, Object), ByVal defaultCategory As String, ByVal attrs As Attribute())
            _dictionary = dict
            _defaultCategory = defaultCategory
            _attrs = attrs
        End Sub

        ''' <summary>
        ''' Returning the adapter makes the grid pass it as the component to GetValue and SetValue.
        ''' The descriptors ignore that argument and go to the dictionary directly.
        ''' </summary>
        Public Overrides Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object
            Return Me
        End Function

        Public ReadOnly Property Data() As IDictionary(Of GridProperty, Object)
            Get
                Return _dictionary
            End Get
        End Property

        Public Overrides Function GetProperties(ByVal attributes As Attribute()) As PropertyDescriptorCollection
            ' The array is sized to the entry count before the loop and filled one slot per entry.
            ' An empty dictionary gives a zero-length array, so the grid shows no properties.
            Dim props(_dictionary.Count - 1) As PropertyDescriptor
            Dim i As Integer = 0
            Dim item As Object
            For Each item In _dictionary

                ' Every descriptor receives the same attribute array. It is Nothing when the
                ' adapter was built with the two-argument constructor.
                props(i) = New GridPropertyDescriptor(item.Key, Me, _attrs)
                i += 1
            Next
            Return New PropertyDescriptorCollection(props)
        End Function

        Private Class GridPropertyDescriptor
            Inherits PropertyDescriptor
            Private m_prop As GridProperty
            Private m_parent As DictionaryPropertyGridAdapter

            ' Stash the name of the property and the instance of the parent class
            ' so we can easily retrieve the value.
            Friend Sub New(ByVal prop As GridProperty, ByVal parent As DictionaryPropertyGridAdapter)
                MyBase.New(prop.Name, Nothing)
                m_prop = prop
                m_parent = parent
            End Sub

            Friend Sub New(ByVal prop As GridProperty, ByVal parent As DictionaryPropertyGridAdapter, ByVal attrs As Attribute())
                MyBase.New(prop.Name, attrs)
                m_prop = prop
                m_parent = parent
            End Sub

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return m_prop.Description
                End Get
            End Property

            Public Overrides ReadOnly Property Category() As String
                Get
                    Dim gpCategory As String = m_prop.Category
                    If gpCategory Is Nothing Then
                        Return m_parent._defaultCategory
                    Else
                        Return gpCategory
                    End If
                End Get
            End Property

            ''' <summary>
            ''' The type comes from the current value, so it can change as values are set. When the
            ''' value is Nothing, the type comes from DefaultValue instead. If there is no default
            ''' either, the type is String; for example, a key mapped to Nothing with no default
            ''' appears as a String property.
            ''' </summary>
            Public Overrides ReadOnly Property PropertyType() As Type
                Get
                    Dim value As Object = m_parent._dictionary.Item(m_prop)
                    Return (If(value Is Nothing, If(m_prop.DefaultValue, ""), value)).[GetType]()
                End Get
            End Property

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                m_parent._dictionary(m_prop) = value
            End Sub

            Public Overrides Function GetValue(ByVal component As Object) As Object
                Return m_parent._dictionary(m_prop)
            End Function

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return m_prop.IsReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property ComponentType() As Type
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
                ' Reset is offered only when a default exists, and ResetValue writes that default
                ' back into the dictionary through SetValue.
                Return m_prop.DefaultValue IsNot Nothing
            End Function

            Public Overrides Sub ResetValue(ByVal component As Object)
                Me.SetValue(component, m_prop.DefaultValue)
            End Sub

            Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
                ' Returning False means the grid never marks a value as changed from its default.
                Return False
            End Function
        End Class
    End Class

End Namespace
