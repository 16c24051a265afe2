' A grid item holding a current and a default Image, plus the file name they come from. Images are
' loaded from a temporary copy of the file rather than the file itself. Because Image.FromFile
' keeps its file open until disposal, the user's file is never held open. Setting FileName imports
' at once, Refresh reloads after releasing the copy, and ExportImage writes either image back to
' disk. Changed is decided by reference identity for Value and by a case-insensitive name compare
' for ValueString.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemImage
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As Image = Nothing
  Private mDefaultValue As Image = Nothing
  Private mFileName As String = ""
  ''' <summary>
  ''' Path of the temp copy the latest loaded image was read from; older copies are deleted once a
  ''' newer load succeeds.
  ''' </summary>
  Private tempFileName As String = ""
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New image item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Image, ByVal fileName As String)
    Me.Text = text
    ' The FileName setter already loads that file as the current image; it is then disposed and
    ' the Value assignment below replaces it with the passed image.
    Me.FileName = fileName
    ' Cloning keeps the default a separate object, so disposing the current image leaves it
    ' intact.
    Me.DefaultValue = If(value Is Nothing, Nothing, CType(value.Clone(), Image))
    If mValue IsNot Nothing Then mValue.Dispose()
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Image, ByVal defaultValue As Image, ByVal fileName As String)
    Me.Text = text
    Me.FileName = fileName
    Me.DefaultValue = defaultValue
    ' As in the other constructor, the image that FileName loaded is released. defaultValue is
    ' stored without cloning, so it may be the very object passed as value.
    If mValue IsNot Nothing Then mValue.Dispose()
    Me.Value = value
  End Sub
#End Region
#Region ".:: Public Interface ::."
  Public Property Value() As Image
    Get
      Return mValue
    End Get
    Set(ByVal value As Image)
      Dim currentValue As Image = mValue
      mValue = value
      ' Compares references: a different Image object counts as a change even with identical
      ' pixels, and reassigning the same object resets Changed to False.
      Me.Changed = currentValue IsNot mValue
    End Set
  End Property

  Public Property DefaultValue() As Image
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Image)
      mDefaultValue = value
    End Set
  End Property

  Public Overrides Property ValueString() As String
    Get
      Return mFileName
    End Get
    Set(ByVal value As String)
      Dim currentFileName As String = mFileName
      mFileName = value
      ' Case is ignored, so "C:\A.png" after "c:\a.png" is not a change; unlike FileName, this
      ' setter loads nothing.
      Me.Changed = currentFileName.ToLower <> mFileName.ToLower
    End Set
  End Property

  Public Property FileName() As String
    Get
      Return mFileName
    End Get
    Set(ByVal value As String)
      mFileName = value
      ' The import result is discarded; a missing file leaves the current image untouched.
      ImportImage()
    End Set
  End Property

  Public Function ExportImage() As Boolean
    ' Writes the current image beside FileName with its extension replaced by ".png".
    Return ExportImage(Me.FileName, Imaging.ImageFormat.Png, False)
  End Function

  Public Function ExportImage(ByVal fileName As String, ByVal imgFormat As ImageFormat, ByVal saveDefaultImage As Boolean) As Boolean
    Dim fExtension As String = ""
    Try
      ' Is compares object references, so only the shared ImageFormat instances match; otherwise
      ' fExtension stays empty and fileName is kept as given.
      If imgFormat Is Imaging.ImageFormat.Bmp Then
        fExtension = ".bmp"
      End If
      If imgFormat Is Imaging.ImageFormat.Emf Then
        fExtension = ".emf"
      End If
      If imgFormat Is Imaging.ImageFormat.Gif Then
        fExtension = ".gif"
      End If
      If imgFormat Is Imaging.ImageFormat.Icon Then
        fExtension = ".ico"
      End If
      If imgFormat Is Imaging.ImageFormat.Jpeg Then
        fExtension = ".jpg"
      End If
      If imgFormat Is Imaging.ImageFormat.Png Then
        fExtension = ".png"
      End If
      If imgFormat Is Imaging.ImageFormat.Tiff Then
        fExtension = ".tif"
      End If
      If imgFormat Is Imaging.ImageFormat.Wmf Then
        fExtension = ".wmf"
      End If
      Dim dir As String = System.IO.Path.GetDirectoryName(fileName)
      ' The folder must already exist; a bare name such as "pic.png" yields an empty directory and
      ' the method returns False.
      If (fileName.Length > 0) AndAlso (Directory.Exists(dir)) Then
        If fExtension.Length > 0 Then
          fileName = System.IO.Path.GetFileNameWithoutExtension(fileName)
          ' GetDirectoryName returns no trailing separator, so one is added before rebuilding,
          ' e.g. "C:\out\pic.bmp" saved as Png becomes "C:\out\pic.png".
          If Not dir.EndsWith("\") Then
            dir += "\"
          End If
          fileName = dir & fileName & fExtension
        End If

        If saveDefaultImage Then
          If mDefaultValue IsNot Nothing Then
            mDefaultValue.Save(fileName, imgFormat)
            Return True
          Else
            Return False
          End If
        Else
          If mValue IsNot Nothing Then
            mValue.Save(fileName, imgFormat)
            Return True
          Else
            Return False
          End If
        End If
      Else
        Return False
      End If
    Catch
      ' Any failure, such as a Nothing fileName or a Save error, is reported only as False.
      Return False
    End Try
  End Function

  Public Function ImportImage() As Boolean
    Return ImportImage(FileName, False)
  End Function

  Public Function ImportImage(ByVal fileName As String, ByVal loadDefaultImage As Boolean) As Boolean
    Dim fName As String = ""
    Dim fPath As String = ""
    Dim fExtension As String = ""
    Try
      ' A missing file returns False without touching either image.
      If (fileName.Length > 0) AndAlso (File.Exists(fileName)) Then
        fExtension = System.IO.Path.GetExtension(fileName)
        If Not fExtension.StartsWith(".") Then
          fExtension = "." & fExtension
        End If
        ' A name without an extension gives "" then ".", and length 1 falls back to ".png".
        If fExtension.Length <= 1 Then
          fExtension = ".png"
        End If
        fPath = System.IO.Path.GetTempPath()
        If Not fPath.EndsWith("\") Then
          fPath = fPath & "\"
        End If
        ' GetTempFileName creates an empty ".tmp" file; only its base name is reused with the
        ' source extension, which is why DeleteTempCopy also removes the ".tmp" twin.
        fName = System.IO.Path.GetTempFileName()
        fName = System.IO.Path.GetFileNameWithoutExtension(fName)
        Dim oldTempFileName As String = tempFileName
        tempFileName = fPath & fName & fExtension
        ' Loading from the copy leaves the source file free; an existing copy of the same name is
        ' overwritten.
        File.Copy(fileName, tempFileName, True)

        If loadDefaultImage Then
          If mDefaultValue IsNot Nothing Then
            mDefaultValue.Dispose()
          End If
          mDefaultValue = Image.FromFile(tempFileName)
        Else
          If mValue IsNot Nothing Then
            mValue.Dispose()
          End If
          mValue = Image.FromFile(tempFileName)
        End If
        ' The previous copy is removed only after the new image is loaded, since the image
        ' disposed just above held it open.
        If oldTempFileName <> tempFileName Then DeleteTempCopy(oldTempFileName)
        Return True
      Else
        Return False
      End If
    Catch
      ' On failure the targeted image reference is cleared to Nothing and False is returned.
      If loadDefaultImage Then
        mDefaultValue = Nothing
      Else
        mValue = Nothing
      End If
      Return False
    End Try
  End Function

  Private Sub DeleteTempCopy(ByVal copyName As String)
    Try
      If copyName.Length > 0 Then
        ' Errors such as a copy still being open are ignored.
        If File.Exists(copyName) Then File.Delete(copyName)
        File.Delete(System.IO.Path.ChangeExtension(copyName, ".tmp"))
      End If
    Catch
    End Try
  End Sub

  Public Overrides Sub SetDefaultValue()
    ' A clone gives Value its own object, so Changed becomes True even when the default is
    ' unchanged.
    Me.Value = If(Me.DefaultValue Is Nothing, Nothing, CType(Me.DefaultValue.Clone(), Image))
  End Sub
#End Region
#Region ".:: PropertyGrid Form Code Extension ::."
  ''' <summary>
  ''' Disposing first releases the temp copy so it can be deleted before ImportImage makes a fresh
  ''' copy from FileName.
  ''' </summary>
  Public Sub Refresh()
    If mValue IsNot Nothing Then
      mValue.Dispose()
      mValue = Nothing
    End If
    If (tempFileName.Length > 0) AndAlso (File.Exists(tempFileName)) Then
      File.Delete(tempFileName)
      File.Delete(System.IO.Path.ChangeExtension(tempFileName, ".tmp"))
    End If
    ImportImage()
  End Sub
#End Region
End Class
End Namespace
