' Shows an image as the form's background, with a size and layout caption painted over it. Paint
' events redraw the caption, and the caption logic also shows or hides the layout button depending
' on whether an image is set. Clicking that button cycles the background layout through Zoom,
' Center and Stretch. Double-clicking the form hands the image to explorer.exe: the ImageFileName
' path is used when it exists, otherwise a PNG copy is written to the temp folder first.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Namespace ZenleLixAvdPropertyGrid
Public Class FrmImagePreview

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Enum ButtonStatus
        Normal = 0
        MouseOver
        Pressed
    End Enum

    ''' <summary>
    ''' Starts fname with the given working directory, window style and arguments, and waits at most
    ''' 2000 ms for the new process to become idle. It returns True on success and False when any
    ''' exception is caught.
    ''' </summary>
    Private Function StartApp(ByVal app As Process, ByVal fname As String, ByVal workDir As String, ByVal windowStyle As ProcessWindowStyle, ByVal processName As String, ByVal arguments As String) As Boolean
        Dim msg As String = ""

        Try
            Dim startInfo As New ProcessStartInfo(fname)
            startInfo.WorkingDirectory = workDir
            startInfo.WindowStyle = windowStyle
            startInfo.Arguments = arguments
            If app Is Nothing Then app = New Process()
            app.StartInfo = startInfo
            app.Start()
            app.WaitForInputIdle(2000)
            Return True

        Catch ex As Exception
            msg = ex.Message
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Drawing the background brush one pixel right, below and diagonally before the foreground
    ''' text leaves a dark edge on the bottom-right, which keeps the text readable over any image.
    ''' </summary>
    Private Sub Draw3DString(g As Graphics, s As String, font As Font, foregroundBrush As Brush, backgroundBrush As Brush, x As Single, y As Single)
        g.DrawString(s, font, backgroundBrush, x + 1, y)
        g.DrawString(s, font, backgroundBrush, x + 1, y + 1)
        g.DrawString(s, font, backgroundBrush, x, y + 1)
        g.DrawString(s, font, foregroundBrush, x, y)
    End Sub

    Private Sub DrawPictureInfo()
        ' The drawing goes straight onto the form's surface, so the Paint handler calls this again
        ' on each repaint to restore the text.
        Dim g As Graphics = Me.CreateGraphics()

        Dim myFont As New Font("Arial", 8, FontStyle.Regular)
        Dim foregroundBrush As New SolidBrush(Color.White)
        Dim backgroundBrush As New SolidBrush(Color.Black)

        If (Me.BackgroundImage Is Nothing) Then
            btnViewPic.Visible = False
            Draw3DString(g, "(no image loaded)", myFont, foregroundBrush, backgroundBrush, 4, 8)
        Else
            btnViewPic.Visible = True
            ' A 640x480 image in Zoom layout gives "[640 , 480] Zoom", drawn further right than
            ' the no-image text.
            Draw3DString(g, "[" & Me.BackgroundImage.Width.ToString("0") & " , " & Me.BackgroundImage.Height.ToString("0") & "] " & Me.BackgroundImageLayout.ToString(), myFont, foregroundBrush, backgroundBrush, 32, 8)
        End If

        g.Dispose()
        myFont.Dispose()
        foregroundBrush.Dispose()
        backgroundBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Index into the layout cycle; it changes only through ChangeViewMode.
    ''' </summary>
    Dim imgLayout As Integer = 0
    Private Sub ChangeViewMode()
        If (Me.BackgroundImage Is Nothing) Then
            Return
        End If
        ' The index wraps from 3 back to 0, so starting at 0, clicks give Center, Stretch, Zoom,
        ' Center and so on.
        imgLayout += 1
        If imgLayout = 3 Then imgLayout = 0
        Select Case imgLayout
            Case 0 : Me.BackgroundImageLayout = ImageLayout.Zoom
            Case 1 : Me.BackgroundImageLayout = ImageLayout.Center
            Case 2 : Me.BackgroundImageLayout = ImageLayout.Stretch
        End Select
        DrawPictureInfo()
    End Sub

    Private Sub OpenImageUsingExternalApplication()
        Dim app As New Process()
        Dim workdir As String = ""
        Dim fname As String = ""

        If (Me.BackgroundImage Is Nothing) Then
            Return
        End If

        Try

            If File.Exists(ImageFileName) Then
                ' Quoting keeps paths with spaces as a single argument, and explorer.exe opens the
                ' file with its associated application.
                StartApp(app, "explorer.exe", "", ProcessWindowStyle.Maximized, "explorer.exe", """" & ImageFileName & """")
            Else
                workdir = System.IO.Path.GetTempPath()
                If Not workdir.EndsWith("\") Then
                    workdir = workdir & "\"
                End If
                ' Only the base name of the generated temp file is kept, with ".png" added, which
                ' gives a fresh name in the temp folder.
                fname = System.IO.Path.GetTempFileName()
                fname = System.IO.Path.GetFileNameWithoutExtension(fname)
                workdir = workdir & fname & ".png"

                Me.BackgroundImage.Save(workdir, Imaging.ImageFormat.Png)

                StartApp(app, "explorer.exe", "", ProcessWindowStyle.Maximized, "explorer.exe", """" & workdir & """")
            End If

        Catch

        Finally
            ' Exceptions from saving or starting are swallowed, and the Process object is disposed
            ' in every case; disposing it does not end the started application.
            app.Dispose()
        End Try
    End Sub

    Private mImageFileName As String = ""
    Public Property ImageFileName() As String
        Get
            Return mImageFileName
        End Get
        Set(value As String)
            mImageFileName = value
        End Set
    End Property
    Private Sub btnViewPic_Click(sender As Object, e As EventArgs) Handles btnViewPic.Click
        ChangeViewMode()
    End Sub


    Private Sub FrmImagePreview_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        DrawPictureInfo()
    End Sub


    Private Sub FrmImagePreview_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick
        OpenImageUsingExternalApplication()
    End Sub

End Class
End Namespace
