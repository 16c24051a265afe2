''' <summary>
''' Binds a WinForms ComboBox to one property of a data object, using two parallel arrays that pair
''' each display string with the value to store. Initialize copies the arrays and fills the combo
''' box. It then selects the entry that matches the property's current value and can caption a label
''' from the property's DisplayNameAttribute. When the user picks an entry,
''' cboBox_SelectedIndexChanged writes the paired value back through the property descriptor and
''' then runs any callback registered with OnComboBoxSelectedIndexChanged. Call Initialize once per
''' combo box: each call appends the items again and attaches the handler again.
''' </summary>
Public Class cComboBoxDataBindingToList
    ''' <summary>
    ''' Holds one caller-supplied callback, run after each successful write-back. Nothing means no
    ''' callback.
    ''' </summary>
    Private m_ComboBoxListDelegate As ComboBoxListDelegateHandler
    Public Delegate Sub ComboBoxListDelegateHandler()

    Private m_DataSource As Object
    Private m_DataMember As String
    Private m_CboBox As System.Windows.Forms.ComboBox
    Private m_cboBoxDisplayItem() As String
    Private m_cboBoxItemPropertyValue() As Object  'This could be an enum

    ''' <summary>
    ''' Upper bound taken from the display array; it also bounds every loop over the value array.
    ''' </summary>
    Private m_cboBoxItemsUBound As Integer
    Private m_FormName As String

    ''' <summary>
    ''' Returns False if any step throws, for example a value array shorter than the display array,
    ''' an unknown DataMember, or a property value of Nothing. Steps that ran before the exception
    ''' keep their effects.
    ''' </summary>
    Public Function Initialize(ByVal cboBox As System.Windows.Forms.ComboBox, _
                                                ByVal cboBoxDisplayItem() As String, _
                                                ByVal cboBoxItemPropertyValue() As Object, _
                                                ByVal MyLabel As System.Windows.Forms.Label, _
                                                ByVal DataSource As Object, _
                                                ByVal DataMember As String, _
                                                ByVal FormName As String) As Boolean
        Try
            m_CboBox = cboBox
            m_DataSource = DataSource
            m_DataMember = DataMember
            m_FormName = FormName

            'Note that cboBoxDisplayItem and cboBoxItemPropertyValue should both be the same size.
            'The first element in the cboBoxDisplayItem is paired with the first element (ie: cboBoxListPropertyValue(0)) in the cboBoxListPropertyValue array, etc.

            m_cboBoxItemsUBound = UBound(cboBoxDisplayItem)
            ' Private copies hold the pairs, so later changes to the caller's arrays do not affect
            ' matching.
            ReDim m_cboBoxDisplayItem(m_cboBoxItemsUBound)
            ReDim m_cboBoxItemPropertyValue(m_cboBoxItemsUBound)

            Dim i As Integer
            For i = 0 To m_cboBoxItemsUBound
                m_cboBoxDisplayItem(i) = cboBoxDisplayItem(i)
                m_cboBoxItemPropertyValue(i) = cboBoxItemPropertyValue(i)

                'Add the string to the combobox
                m_CboBox.Items.Add(m_cboBoxDisplayItem(i))  'this string is not intended to be a property value, it's just a display string
            Next

            ' The handler is attached before the initial selection is made. Setting SelectedIndex
            ' below therefore fires it and writes the same value straight back to the data source.
            AddHandler m_CboBox.SelectedIndexChanged, AddressOf cboBox_SelectedIndexChanged

            'Set the initial SelectedIndex
            Dim propDescriptor = ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
            Dim CurrentPropValue As Object = propDescriptor.GetValue(DataSource)

            Dim strItem As String = ""
            For i = 0 To m_cboBoxItemsUBound
                ' Values are matched by ToString, so an enum value matches its own paired entry.
                ' The first matching pair wins.
                If CurrentPropValue.ToString = m_cboBoxItemPropertyValue(i).ToString Then
                    strItem = m_cboBoxDisplayItem(i)
                    Exit For
                End If
            Next


            ' If no pair matches the current value, strItem stays empty and the combo box keeps
            ' its existing selection.
            If strItem <> "" Then
                For i = 0 To m_CboBox.Items.Count - 1
                    ' The comparison ignores case. If two items differ only in case, the earlier
                    ' one is selected.
                    If StrComp(m_CboBox.Items(i).ToString, strItem, CompareMethod.Text) = 0 Then
                        m_CboBox.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If

            If Not MyLabel Is Nothing Then
                'Set the label's display name based on the attributes of the DataMember property of the DataSource object
                Dim MyAttributes As System.ComponentModel.AttributeCollection = ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember).Attributes
                Dim MyAttribute As System.Attribute
                For Each MyAttribute In MyAttributes
                    ' Only the first DisplayNameAttribute is used. If the property has none, the
                    ' label text is left unchanged.
                    If TypeOf MyAttribute Is System.ComponentModel.DisplayNameAttribute Then 'Display Name Attribute
                        Dim descriptionAttribute As System.ComponentModel.DisplayNameAttribute
                        descriptionAttribute = CType(MyAttribute, System.ComponentModel.DisplayNameAttribute)
                        descriptionAttribute = CType(MyAttribute, System.ComponentModel.DisplayNameAttribute)
                        MyLabel.Text = descriptionAttribute.DisplayName
                        Exit For
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the combo's Text, not its index, among the display strings. Text that matches no
    ''' pair writes nothing and skips the callback.
    ''' </summary>
    Public Sub cboBox_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim newItemObject As Object = Nothing

        Dim i As Integer
        For i = 0 To m_cboBoxItemsUBound
            If m_CboBox.Text = m_cboBoxDisplayItem(i) Then
                newItemObject = m_cboBoxItemPropertyValue(i)
                Exit For
            End If
        Next
        If Not newItemObject Is Nothing Then
            Dim propDescriptor = ComponentModel.TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
            ' The property descriptor performs the write, so any logic in the property's setter
            ' runs here.
            propDescriptor.SetValue(m_DataSource, newItemObject)

            If Not Me.m_ComboBoxListDelegate Is Nothing Then
                Me.m_ComboBoxListDelegate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only one callback is kept. A later call replaces the earlier one, and passing Nothing
    ''' removes it.
    ''' </summary>
    Public Sub OnComboBoxSelectedIndexChanged(ByVal ClientMethod As ComboBoxListDelegateHandler)
        m_ComboBoxListDelegate = ClientMethod
    End Sub


End Class
