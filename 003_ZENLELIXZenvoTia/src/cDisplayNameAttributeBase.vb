' A display-name attribute that adds the unit currently chosen for the decorated property, with
' the text translated through cI18N. It also builds a data grid header and a unit tooltip. Each
' text finds its unit type by locating, among MyType's properties, the one that carries this very
' attribute instance and reading its cUnitAttribute. The current display unit set then names that
' unit. Derived classes only supply MyType, which ties one attribute instance to one type.
Option Strict On
Option Explicit On

Public MustInherit Class cDisplayNameAttributeBase
    Inherits System.ComponentModel.DisplayNameAttribute

    Public Sub New(ByVal DisplayText As String)
        ' The same text serves as both the display name and the grid header.
        Me.New(DisplayText, DisplayText)
    End Sub
    Public Sub New(ByVal DisplayText As String, ByVal DataGridHeaderText As String)
        MyBase.new(DisplayText)
        m_DataGridHeaderText = DataGridHeaderText
    End Sub

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            'use the flag to prevent infinite recursion back into the get
            'when getting the units type below
            If m_GettingUnits = True Then Return MyBase.DisplayName

            m_GettingUnits = True ' prevent infinite recursion in the units code

            Dim sCurrentUnit As String
            Dim unitsType As cDisplayUnit.eType = GetUnitsType()
            With xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType)
                sCurrentUnit = cDisplayUnit.Name(unitsType, _
                                                 .Length, _
                                                 .Force, _
                                                 .Temperature, _
                                                 .LengthUnitSpecial, _
                                                 .SpecialUnitName, True)
            End With
            m_GettingUnits = False

            ' Example: base text Depth with unit m gives the translated Depth, a space, then (m)
            ' with superscripts applied. An empty unit name gives only the translated text.
            If sCurrentUnit = "" Then
                Return cI18N.GT(MyBase.DisplayName, MyType.FullName)
            Else
                sCurrentUnit = cDisplayUnit.SetUnitNameSuperscripts(sCurrentUnit)
                Return String.Concat(cI18N.GT(MyBase.DisplayName, MyType.FullName), Space(1), "(", sCurrentUnit, ")")
            End If

        End Get
    End Property
    Private m_GettingUnits As Boolean

    ''' <summary>
    ''' Works like DisplayName but can skip translation or the unit. It never sets the recursion
    ''' flag and does not apply superscripts to the unit name.
    ''' </summary>
    Public Function DisplayNameSpecial(Optional ByVal Translate As Boolean = True, Optional ByVal IncludeUnitsText As Boolean = True) As String
        Dim sCurrentUnit As String
        If IncludeUnitsText Then
            Dim unitsType As cDisplayUnit.eType = GetUnitsType()
            With xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType)
                sCurrentUnit = cDisplayUnit.Name(unitsType, _
                                                 .Length, _
                                                 .Force, _
                                                 .Temperature, _
                                                 .LengthUnitSpecial, _
                                                 .SpecialUnitName, True)
            End With
            m_GettingUnits = False

            If sCurrentUnit = "" Then
                If Translate Then
                    Return cI18N.GT(MyBase.DisplayName, MyType.FullName)
                Else
                    Return MyBase.DisplayName
                End If
            Else
                sCurrentUnit = String.Concat(Space(1), "(", sCurrentUnit, ")")
                If Translate Then
                    Return String.Concat(cI18N.GT(MyBase.DisplayName, MyType.FullName), sCurrentUnit)
                Else
                    Return String.Concat(MyBase.DisplayName, sCurrentUnit)
                End If
            End If
        Else
            If Translate Then
                Return cI18N.GT(MyBase.DisplayName, MyType.FullName)
            Else
                Return MyBase.DisplayName
            End If
        End If
    End Function

    ''' <summary>
    ''' Example: a unit name kN gives kN, two spaces, then the unit type's enum description in
    ''' square brackets. With no unit name, an empty string comes back.
    ''' </summary>
    Public Function UnitsToolTip() As String
        Dim sCurrentUnit As String
        Dim unitsType As cDisplayUnit.eType = GetUnitsType()

        With xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType)
            sCurrentUnit = cDisplayUnit.Name(unitsType, _
                                             .Length, _
                                             .Force, _
                                             .Temperature, _
                                             .LengthUnitSpecial, _
                                             .SpecialUnitName, True)
        End With

        If sCurrentUnit = "" Then
            Return sCurrentUnit
        Else
            Return String.Concat(sCurrentUnit, Space(2), "[", cEnumTypeConverter.GetEnumDescription(unitsType), "]")
        End If
    End Function

    ''' <summary>
    ''' Falls back to the Text unit type when no property of MyType carries this instance, or when
    ''' the matching property has no cUnitAttribute.
    ''' </summary>
    Private Function GetUnitsType() As cDisplayUnit.eType
        Dim unitsType As cDisplayUnit.eType = cDisplayUnit.eType.Text 'default to text

        For Each pInfo As System.Reflection.PropertyInfo In MyType.GetProperties
            Dim propDesc As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(Me.MyType)(pInfo.Name)
            If propDesc Is Nothing = False Then
                Dim savedDisplayNameAttribute As cDisplayNameAttributeBase = _
                 TryCast(propDesc.Attributes(GetType(cDisplayNameAttributeBase)), cDisplayNameAttributeBase)
                If savedDisplayNameAttribute Is Nothing = False Then
                    ' Identity, not equality, is tested, so properties with equal display text
                    ' still resolve to their own unit attributes. The loop stops at the first
                    ' identical one.
                    If Object.ReferenceEquals(Me, savedDisplayNameAttribute) Then
                        Dim unitAttributes As cUnitAttribute = TryCast(propDesc.Attributes(GetType(cUnitAttribute)), cUnitAttribute)
                        If unitAttributes Is Nothing = False Then
                            unitsType = unitAttributes.CurrentUnitsType
                        End If
                        Exit For
                    End If
                End If
            End If
        Next pInfo
        Return unitsType
    End Function

    Protected MustOverride ReadOnly Property MyType() As Type 'forces this attribute to be only on one type

    ''' <summary>
    ''' Both shorter overloads include the unit text.
    ''' </summary>
    Public Function DataGridHeaderText() As String
        Return DataGridHeaderText(True)
    End Function

    Public Function DataGridHeaderText(ByRef unitsTextWasIncluded As Boolean) As String
        Return DataGridHeaderText(True, unitsTextWasIncluded)
    End Function

    ''' <summary>
    ''' The result is always the translated grid text plus a line feed. The unit follows in
    ''' parentheses only when includeUnitsText is set and the unit name is not blank; for example,
    ''' Load with kN gives Load, a line feed, then (kN). unitsTextWasIncluded is only ever set to
    ''' True, so callers should clear it first.
    ''' </summary>
    Public Function DataGridHeaderText(ByVal includeUnitsText As Boolean, ByRef unitsTextWasIncluded As Boolean) As String
        Dim unitsType As cDisplayUnit.eType = GetUnitsType()

        Dim retString As String = cI18N.GT(m_DataGridHeaderText) & vbLf

        If includeUnitsText Then
            Dim sCurrentUnit As String
            With xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType)
                sCurrentUnit = cDisplayUnit.Name(unitsType, _
                                                 .Length, _
                                                 .Force, _
                                                 .Temperature, _
                                                 .LengthUnitSpecial, _
                                                 .SpecialUnitName, True)
            End With
            If Trim(sCurrentUnit) <> "" Then
                unitsTextWasIncluded = True
                retString &= "(" & sCurrentUnit & ")"
            End If
        End If
        Return retString

    End Function

    ''' <summary>
    ''' Stored untranslated and translated on each header request.
    ''' </summary>
    Private m_DataGridHeaderText As String

End Class
