' Adds an optional five-space indent, chosen at construction, in front of the unit-bearing display
' name from cDisplayNameAttributeBase.
Option Strict On
Option Explicit On

Public MustInherit Class cDisplayNameIndentAttribute
    Inherits cDisplayNameAttributeBase

    Public Sub New(ByVal DisplayText As String, ByVal prefix As Boolean)
        MyBase.new(DisplayText)
        m_Indent = prefix
    End Sub

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim dispName As String = MyBase.DisplayName
            If m_Indent Then
                ' The indent goes before the whole translated name, including any unit text.
                dispName = Space(5) & dispName
            End If
            Return dispName
        End Get
    End Property

    Private m_Indent As Boolean = False

End Class
