' Binds a ComboBox to one property of a data source that holds one of a given set of enum items,
' showing each item by its description text. Initialize stores the control, source and member,
' fills the list, and selects the current value. After that, each SelectedIndexChanged maps the
' shown text back to an item, writes it through the property's PropertyDescriptor, and calls the
' optional callback registered with OnComboBoxSelectedIndexChanged. The item and text arrays share
' indexes, and matching in both directions is by description text.
Option Strict On
Option Explicit On

Public Class cComboBoxDataBindingToEnum

  ''' <summary>
  ''' Returns False if any step throws, leaving whatever was already done, such as added items or
  ''' the attached handler, in place.
  ''' </summary>
  Public Function Initialize(ByVal cboBox As ComboBox, _
                             ByVal EnumItem() As Object, _
                             ByVal MyLabel As Label, _
                             ByVal DataSource As Object, _
                             ByVal DataMember As String, _
                             ByVal FormName As String) As Boolean
    Dim i As Integer
    Try
      m_CboBox = cboBox
      m_DataSource = DataSource
      m_DataMember = DataMember
      m_FormName = FormName

      ' An empty array gives -1, so no items are added.
      m_EnumItemsUBound = UBound(EnumItem)
      ReDim m_EnumItem(m_EnumItemsUBound)
      ReDim m_EnumItemText(m_EnumItemsUBound)

      For i = 0 To m_EnumItemsUBound
        m_EnumItem(i) = EnumItem(i)
        m_EnumItemText(i) = cEnumTypeConverter.GetEnumDescription(m_EnumItem(i))
        m_CboBox.Items.Add(m_EnumItemText(i))
      Next i

      ' The handler is attached before the current value is selected. Setting SelectedIndex below
      ' therefore already fires it, writing the same value back and calling any registered
      ' callback.
      AddHandler m_CboBox.SelectedIndexChanged, AddressOf cboBox_SelectedIndexChanged

      Dim MachineName As Object
      Dim pdBoundToMember As ComponentModel.PropertyDescriptor = _
       ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
      MachineName = pdBoundToMember.GetValue(DataSource)
      ' If the current value's description matches no item, nothing is selected and the source is
      ' left unchanged.
      For i = 0 To m_CboBox.Items.Count - 1
        If m_CboBox.Items.Item(i).ToString = cEnumTypeConverter.GetEnumDescription(MachineName) Then
          m_CboBox.SelectedIndex = i
          Exit For
        End If
      Next i

      If MyLabel Is Nothing = False Then
        Dim attributes As ComponentModel.AttributeCollection = _
  ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember).Attributes

        For Each attr As System.Attribute In attributes
          If TypeOf attr Is ComponentModel.DisplayNameAttribute Then
            Dim DisplayNameAttrib As ComponentModel.DisplayNameAttribute = _
                CType(attr, ComponentModel.DisplayNameAttribute)

            DisplayNameAttrib = CType(attr, ComponentModel.DisplayNameAttribute)
            MyLabel.Text = DisplayNameAttrib.DisplayName
            Exit For
          End If
        Next
      End If
      Return True

    Catch ex As Exception
      Return False
    End Try

  End Function

  Public Sub cboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim NewValue As Object = Nothing
    Dim i As Integer

    For i = 0 To m_EnumItemsUBound
      ' The first item whose description equals the box text wins, so items with the same
      ' description always resolve to the earlier one.
      If m_CboBox.Text = m_EnumItemText(i) Then
        NewValue = m_EnumItem(i)
        Exit For
      End If
    Next i
    ' With no match, neither the source nor the callback is touched.
    If NewValue Is Nothing = False Then
      Dim pdBoundToMember As ComponentModel.PropertyDescriptor = _
       ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
      pdBoundToMember.SetValue(m_DataSource, NewValue)
      If Not m_ComboBoxEnumDelegate Is Nothing Then
        m_ComboBoxEnumDelegate()
      End If
    End If
  End Sub

  Public Sub OnComboBoxSelectedIndexChanged(ByVal ClientMethod As ComboBoxEnumDelegateHandler)
    'Client says it wants to call a method with this signature when a selectedindexchanged event happens.
    m_ComboBoxEnumDelegate = ClientMethod
  End Sub

  Private m_ComboBoxEnumDelegate As ComboBoxEnumDelegateHandler
  Public Delegate Sub ComboBoxEnumDelegateHandler()

  Private m_DataSource As Object
  Private m_DataMember As String
  Private m_CboBox As ComboBox

  Private m_EnumItem() As Object
  Private m_EnumItemsUBound As Integer
  Private m_EnumItemText() As String
  Private m_FormName As String
End Class
