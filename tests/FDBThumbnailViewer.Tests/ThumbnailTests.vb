Imports System.Drawing.Imaging
Imports System.IO.Compression
Imports System.Resources
Imports ThumbnailHost

''' <summary>
''' Tests the FDB thumbnail code end to end. Each test works in its own temporary folder, which the
''' constructor creates and Dispose deletes with its contents. Each test builds input files there
''' and asks Program.Thumbnail or the ThumbnailViewer handler for a 64-pixel image. A file made by
''' Program.MakeSample must give its picture at 64x64. Plain text, a gzip payload ending in XAFE,
''' and one starting with SAFE must all give the resource icon scaled to that size. The handler must
''' leave no temporary copy behind.
''' </summary>
Public Class ThumbnailTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own GUID-named folder and
    ''' no files are shared.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "fdbtests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    Private Function Gzip(ByVal name As String, ByVal data() As Byte) As String
        Dim f As String = Path.Combine(Dir, name)
        Using gz As New GZipStream(File.Create(f), CompressionMode.Compress)
            gz.Write(data, 0, data.Length)
        End Using
        Return f
    End Function

    ' A 40x20 PNG picture: red left half, blue right half.
    Private Function Picture() As Byte()
        Using bmp As New Bitmap(40, 20), ms As New MemoryStream()
            Using g As Graphics = Graphics.FromImage(bmp)
                g.FillRectangle(Brushes.Red, 0, 0, 20, 20)
                g.FillRectangle(Brushes.Blue, 20, 0, 20, 20)
            End Using
            bmp.Save(ms, ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ValidFdbGivesItsPictureAtTheRequestedSize()
        Dim pic As String = Path.Combine(Dir, "pic.png")
        File.WriteAllBytes(pic, Picture())
        Dim fdb As String = Path.Combine(Dir, "good.fdb")
        Program.MakeSample(pic, fdb)

        Using thumb As Bitmap = Program.Thumbnail(fdb, 64)
            Assert.Equal(64, thumb.Width)
            Assert.Equal(64, thumb.Height)
            ' x=10 and x=54 lie far from the middle column where red meets blue, so blending at
            ' that edge cannot affect either sample.
            Assert.Equal(Color.Red.ToArgb(), thumb.GetPixel(10, 32).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), thumb.GetPixel(54, 32).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub NotGzipNoKeywordOrKeywordFirstGiveTheFallbackIcon()
        Dim rm As New ResourceManager("FDBThumbnailViewer.Resources", GetType(FDBThumbnailViewer.ThumbnailViewer).Assembly)
        Dim icon As Icon = CType(rm.GetObject("SAFEv12_2DIcon"), Icon)
        Using expected As New Bitmap(icon.ToBitmap(), 64, 64)
            Dim notGzip As String = Path.Combine(Dir, "notgz.fdb")
            File.WriteAllBytes(notGzip, Text.Encoding.ASCII.GetBytes("plain text, not gzip"))
            Dim png() As Byte = Picture()
            ' BitConverter writes the length in the machine's byte order, and the PNG and the four
            ' ASCII bytes XAFE follow it.
            Dim noKeyword As String = Gzip("nokw.fdb", BitConverter.GetBytes(png.Length).Concat(png).Concat(Text.Encoding.ASCII.GetBytes("XAFE")).ToArray())
            Dim keywordFirst As String = Gzip("kw.fdb", Text.Encoding.ASCII.GetBytes("SAFE model data"))

            For Each f As String In {notGzip, noKeyword, keywordFirst}
                Using thumb As Bitmap = Program.Thumbnail(f, 64)
                    Assert.Equal(64, thumb.Width)
                    Assert.Equal(64, thumb.Height)
                    ' Stepping by 7 from 0 to 63 gives 10 positions on each axis, so 100 of the
                    ' 4096 pixels are compared.
                    For y As Integer = 0 To 63 Step 7
                        For x As Integer = 0 To 63 Step 7
                            Assert.Equal(expected.GetPixel(x, y), thumb.GetPixel(x, y))
                        Next
                    Next
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ThumbnailLeavesNoTemporaryCopyOfTheFileBehind()
        Dim pic As String = Path.Combine(Dir, "pic.png")
        File.WriteAllBytes(pic, Picture())
        Dim fdb As String = Path.Combine(Dir, "good.fdb")
        Program.MakeSample(pic, fdb)
        Dim handler As New FDBThumbnailViewer.ThumbnailViewer()
        Using stream As FileStream = File.OpenRead(fdb)
            handler.Initialize(stream, 0)
            handler.GetThumbnail(64).Dispose()
        End Using
        ' FileName is a private instance field read by reflection. If it is renamed, GetField
        ' returns Nothing and GetValue throws a NullReferenceException.
        Dim copy = CStr(GetType(FDBThumbnailViewer.ThumbnailViewer).GetField("FileName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(handler))
        ' The path is passed as the assertion message, so a failure shows which copy was left
        ' behind.
        Assert.False(File.Exists(copy), copy)
    End Sub

End Class
