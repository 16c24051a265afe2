''' <summary>
''' Translation of user-interface text. A text with no entry in the translation table comes back
''' as given, so with no table loaded the program shows its own (English) text.
''' </summary>
Public Class cI18N

    ''' <summary>Translations keyed by context and then by the original text.</summary>
    Private Shared ReadOnly s_Table As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' Gets the translation of text in the given context (usually the form name). A context
    ''' with no entry falls back to the translations that have no context.
    ''' </summary>
    Public Shared Function GT(ByVal text As String, Optional ByVal context As String = "") As String
        If String.IsNullOrEmpty(text) Then Return text
        Dim entries As Dictionary(Of String, String) = Nothing
        Dim translated As String = Nothing
        If context Is Nothing Then context = ""
        If s_Table.TryGetValue(context, entries) AndAlso entries.TryGetValue(text, translated) Then Return translated
        If context <> "" AndAlso s_Table.TryGetValue("", entries) AndAlso entries.TryGetValue(text, translated) Then Return translated
        Return text
    End Function

    ''' <summary>
    ''' Translates the texts of the controls, their children and the items of their tool strips,
    ''' in the context of the form name.
    ''' </summary>
    Public Shared Sub DoTranslationForInnerControls(ByVal controls As Control.ControlCollection, ByVal formName As String)
        If controls Is Nothing Then Return
        For Each c As Control In controls
            If Not TypeOf c Is TextBoxBase AndAlso Not TypeOf c Is ComboBox Then c.Text = GT(c.Text, formName)
            Dim strip As ToolStrip = TryCast(c, ToolStrip)
            If strip IsNot Nothing Then TranslateItems(strip.Items, formName)
            DoTranslationForInnerControls(c.Controls, formName)
        Next
    End Sub

    Private Shared Sub TranslateItems(ByVal items As ToolStripItemCollection, ByVal formName As String)
        For Each item As ToolStripItem In items
            item.Text = GT(item.Text, formName)
            item.ToolTipText = GT(item.ToolTipText, formName)
            Dim dropDown As ToolStripDropDownItem = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing Then TranslateItems(dropDown.DropDownItems, formName)
        Next
    End Sub
End Class
