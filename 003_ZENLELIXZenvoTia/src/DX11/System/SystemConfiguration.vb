Imports System.IO

Namespace DX11.System
    ''' <summary>
    ''' Window size, depth range and the folders the 3D view loads its files from. The shader, font,
    ''' model and texture files ship with the library under DX11/Shaders and DX11/Data next to the
    ''' assembly (its original place, also when a test runner shadow-copies it). Each folder path
    ''' ends with a separator, since callers append the file name.
    ''' </summary>
    Public Class SystemConfiguration

        Public Property Title As String
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property ScreenNear As Single = 0.1F
        Public Property ScreenDepth As Single = 1000.0F

        Public Shared Property BorderStyle As Global.System.Windows.Forms.FormBorderStyle = Global.System.Windows.Forms.FormBorderStyle.Sizable
        Public Shared Property UseDashedSelectionLines As Boolean = False
        Public Shared Property ShadersFilePath As String = ShippedFolder("Shaders")
        Public Shared Property DataFilePath As String = ShippedFolder("Data")
        Public Shared Property ModelFilePath As String = ShippedFolder("Data")

        Public Sub New()
            Me.New("Engine", 800, 600)
        End Sub

        Public Sub New(ByVal inTitle As String, ByVal inWidth As Integer, ByVal inHeight As Integer)
            Title = inTitle
            Width = inWidth
            Height = inHeight
        End Sub

        Public Sub SetScreenNear(ByVal inValue As Single)
            ScreenNear = inValue
        End Sub

        Public Sub SetScreendepth(ByVal inValue As Single)
            ScreenDepth = inValue
        End Sub

        Private Shared Function ShippedFolder(ByVal name As String) As String
            Dim root As String = Path.GetDirectoryName(New Uri(GetType(SystemConfiguration).Assembly.CodeBase).LocalPath)
            Return Path.Combine(root, "DX11", name) & Path.DirectorySeparatorChar
        End Function
    End Class
End Namespace
