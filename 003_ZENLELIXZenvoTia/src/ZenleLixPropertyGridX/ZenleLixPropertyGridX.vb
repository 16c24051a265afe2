' Looks up the grid's internal help pane, its two labels and its toolbar once in the constructor,
' then hands them out unchanged. The title and description labels are read first from
' PropertyGrid's own fields. If those are missing, they are read from fields of the help pane
' object. The toolbar is the first ToolStrip among the grid's child controls. Any part that is not
' found stays Nothing.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms

Namespace ZenleLixPropertyGridX
    ''' <summary>
    ''' PropertyGrid that hands out the framework's own help-pane labels (DocCommentTitle,
    ''' DocCommentDescription) and toolbar (ToolStrip), so a form can style them, and shows
    ''' DocCommentImage behind the help pane. The parts are found through PropertyGrid's private
    ''' fields: "doccomment" (m_labelTitle/m_labelDesc) in the .NET Framework,
    ''' "help_panel"/"help_title_label"/"help_description_label" in Mono.
    ''' </summary>
    Public Class ZenleLixPropertyGridX
        Inherits PropertyGrid

        ''' <summary>
        ''' With these flags GetField finds only private or protected instance fields declared on
        ''' the given type itself. That is why PropertyGrid is passed explicitly rather than the
        ''' runtime type of Me.
        ''' </summary>
        Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Private ReadOnly m_HelpPane As Control
        Private ReadOnly m_Title As Label
        Private ReadOnly m_Description As Label
        Private ReadOnly m_ToolStrip As ToolStrip

        Public Sub New()
            MyBase.New()
            ' The first of the candidate names that exists as a field wins.
            m_HelpPane = TryCast(FieldOf(Me, GetType(PropertyGrid), "doccomment", "help_panel"), Control)
            m_Title = TryCast(FieldOf(Me, GetType(PropertyGrid), "help_title_label"), Label)
            m_Description = TryCast(FieldOf(Me, GetType(PropertyGrid), "help_description_label"), Label)
            ' A missing title label means those fields do not exist on PropertyGrid, so the labels
            ' are read from the help pane's own type instead.
            If m_Title Is Nothing AndAlso m_HelpPane IsNot Nothing Then
                m_Title = TryCast(FieldOf(m_HelpPane, m_HelpPane.GetType(), "m_labelTitle"), Label)
                m_Description = TryCast(FieldOf(m_HelpPane, m_HelpPane.GetType(), "m_labelDesc"), Label)
            End If
            For Each c As Control In Me.Controls
                If TypeOf c Is ToolStrip Then
                    m_ToolStrip = CType(c, ToolStrip)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads the value of the first matching field on owner, or returns Nothing when no name
        ''' matches.
        ''' </summary>
        Private Shared Function FieldOf(ByVal owner As Object, ByVal type As Type, ByVal ParamArray names() As String) As Object
            For Each name As String In names
                Dim field As FieldInfo = type.GetField(name, Flags)
                If field IsNot Nothing Then Return field.GetValue(owner)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Content serialization lets the designer write the label's own property settings into the
        ''' form's code.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property DocCommentTitle() As Label
            Get
                Return m_Title
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property DocCommentDescription() As Label
            Get
                Return m_Description
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property ToolStrip() As ToolStrip
            Get
                Return m_ToolStrip
            End Get
        End Property

        ''' <summary>Picture shown behind the help pane; Nothing for none.</summary>
        Public Property DocCommentImage() As Image
            Get
                ' Requires the help pane to have been found in the constructor.
                Return m_HelpPane.BackgroundImage
            End Get
            Set(ByVal value As Image)
                m_HelpPane.BackgroundImage = value
            End Set
        End Property
    End Class
End Namespace
