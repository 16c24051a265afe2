Namespace ZenleLixAvdPropertyGrid
Friend Class FrmAboutMe
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = String.Format("About {0} User Control", AssemblyTitle)
    End Sub

#Region "Assembly Attribute Accessors"
    Public ReadOnly Property AssemblyTitle() As String
        Get
            ' GetExecutingAssembly is the library holding this form, not the host application, and
            ' only the first matching attribute is used.
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            If attributes.Length > 0 Then
                Dim titleAttribute As System.Reflection.AssemblyTitleAttribute = CType(attributes(0), System.Reflection.AssemblyTitleAttribute)
                If titleAttribute.Title <> "" Then
                    Return titleAttribute.Title
                End If
            End If
            Return System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
        End Get
    End Property
    Public ReadOnly Property AssemblyVersion() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
        End Get
    End Property
    Public ReadOnly Property AssemblyDescription() As String
        Get
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            ' A CR LF separates description and message, so an empty description still returns a
            ' leading line break; with no attribute at all the message is omitted.
            Return CType(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description & vbCrLf & mInfoMessage
        End Get
    End Property
    Public ReadOnly Property AssemblyProduct() As String
        Get
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            Return CType(attributes(0), System.Reflection.AssemblyProductAttribute).Product
        End Get
    End Property
    Public ReadOnly Property AssemblyCopyright() As String
        Get
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            Return CType(attributes(0), System.Reflection.AssemblyCopyrightAttribute).Copyright
        End Get
    End Property
    Public ReadOnly Property AssemblyCompany() As String
        Get
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            Return CType(attributes(0), System.Reflection.AssemblyCompanyAttribute).Company
        End Get
    End Property
#End Region

    Private mInfoMessage As String = "A commercial version of this control, with several additional functions, will be available soon at http://www.vendor.example"
    ''' <summary>
    ''' Read by AssemblyDescription on every call, so a new value shows on the next read.
    ''' </summary>
    Public Property InfoMessage() As String
        Get
            Return mInfoMessage
        End Get
        Set(ByVal value As String)
            mInfoMessage = value
        End Set
    End Property

    Private Sub okButton_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
End Class
End Namespace
