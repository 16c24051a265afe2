' Plays the Windows shell's part for FDBThumbnailViewer: hands a .fdb file's stream to a new
' ThumbnailViewer, asks for a thumbnail of the given size and saves it as PNG.
'   ThumbnailHost.exe <file.fdb> <size> [out.png]
'   ThumbnailHost.exe make <picture> <file.fdb>    (writes a sample .fdb holding the picture)
Imports System.Drawing.Imaging
Imports System.IO.Compression
Imports FDBThumbnailViewer

Public Module Program

    Public Function Main(ByVal args() As String) As Integer
        If args.Length = 3 AndAlso args(0) = "make" Then
            MakeSample(args(1), args(2))
            Console.WriteLine("Wrote " & args(2))
            Return 0
        End If
        If args.Length < 2 Then
            Console.WriteLine("Usage: ThumbnailHost.exe <file.fdb> <size> [out.png] | make <picture> <file.fdb>")
            Return 1
        End If
        Dim outFile As String = If(args.Length > 2, args(2), Path.ChangeExtension(args(0), ".png"))
        Using bmp As Bitmap = Thumbnail(args(0), CUInt(args(1)))
            bmp.Save(outFile, ImageFormat.Png)
            Console.WriteLine("Wrote " & outFile & " (" & bmp.Width & "x" & bmp.Height & ")")
        End Using
        Return 0
    End Function

    ''' <summary>The shell's calls: the item's stream to a new handler, then a thumbnail of the size.</summary>
    Public Function Thumbnail(ByVal fdbFile As String, ByVal size As UInteger) As Bitmap
        Using stream As FileStream = File.OpenRead(fdbFile)
            Dim handler As New ThumbnailViewer()
            handler.Initialize(stream, 0)
            Return handler.GetThumbnail(size)
        End Using
    End Function

    ''' <summary>A .fdb as the handler reads it: gzip of Int32 length N, N picture bytes, the keyword SAFE, model data.</summary>
    Public Sub MakeSample(ByVal picture As String, ByVal fdbFile As String)
        Dim img() As Byte = File.ReadAllBytes(picture)
        Using gz As New GZipStream(File.Create(fdbFile), CompressionMode.Compress)
            Dim w As New BinaryWriter(gz)
            w.Write(img.Length)
            w.Write(img)
            w.Write(Text.Encoding.ASCII.GetBytes("SAFE"))
            w.Flush()
        End Using
    End Sub

End Module
