Imports SharpShell.Attributes
Imports SharpShell.SharpThumbnailHandler
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Bitmap
Imports System.IO.Compression
<COMServerAssociation(AssociationType.FileType, _
 ".fdb")> _
<ComVisible(True)> Public Class ThumbnailViewer
    Inherits SharpThumbnailHandler

    Private FileName As String

    ''' <summary>
    ''' Gets the thumbnail image.
    ''' </summary>
    ''' <param name="width">The width requested.</param>
    Protected Overrides Function GetThumbnailImage(ByVal width As UInt32) As System.Drawing.Bitmap
        ' Any exception from copying, decoding or deleting is swallowed, so Explorer always gets a
        ' bitmap, falling back to the embedded icon below.
        Try
            If WriteFileIntoTempFolder() Then
                Try
                    ' The thumbnail is square, so a requested width of 256 gives a 256×256 bitmap.
                    ' The Finally removes the temporary copy even when decoding returns early.
                    Return Me.GetImage(width, width)
                Finally
                    FileIO.FileSystem.DeleteFile(FileName)
                End Try
            Else
                FileIO.FileSystem.DeleteFile(FileName)
            End If
        Catch exp As Exception
        End Try

        Return Global.FDBThumbnailViewer.My.Resources.Resources.SAFEv12_2DIcon.ToBitmap
    End Function

    Private Function WriteFileIntoTempFolder() As Boolean

        ' GetTempFileName creates an empty file to reserve a unique name. It is deleted and then
        ' recreated, and the item stream handed over by the shell is copied into it, so the later
        ' code can reopen it by path.
        FileName = Path.GetTempFileName()
        FileIO.FileSystem.DeleteFile(FileName)
        Using Stream As New FileStream(FileName, FileMode.OpenOrCreate)
            SelectedItemStream.CopyTo(Stream)
            Stream.Close()
        End Using

        Return True
    End Function

    Default Public ReadOnly Property GetImage(ByVal w As UInteger, ByVal h As UInteger) As Bitmap
        Get
            ' The fixed value 2 selects the decompression path below. FoundBMP stays a blank w×h
            ' bitmap unless a case replaces it.
            Dim imageSource As Integer = 2
            Dim FoundBMP As Bitmap = New Bitmap(CInt(w), CInt(h))
            Select Case imageSource
                Case 1  'Get from Preview Image (ICO)
                    Dim ICOfilename As String = Strings.Left(Trim(FileName), Len(Trim(FileName)) - 3) & "ico"
                    If FileLen(ICOfilename) > 0 Then
                        Dim tmpICOBMP As Bitmap = New Bitmap(ICOfilename)
                        Dim ScaledICOBMP As Bitmap = New Bitmap(tmpICOBMP, w, h)
                        FoundBMP.Dispose()
                        FoundBMP = ScaledICOBMP
                        tmpICOBMP.Dispose()
                        tmpICOBMP = Nothing
                    Else
                    End If
                Case 2  'Use Real Data

                    Dim Bit_Map As Bitmap = Nothing
                    Try
                        Bit_Map = UnZIPModelFile(FileName)
                        ' The Bitmap(image, w, h) constructor stretches the preview to the exact
                        ' size, without keeping its aspect ratio. Both intermediate bitmaps are
                        ' disposed once the scaled copy exists.
                        Dim ScaledBMP As Bitmap = New Bitmap(Bit_Map, w, h)
                        FoundBMP.Dispose()
                        FoundBMP = ScaledBMP
                        Bit_Map.Dispose()
                        Bit_Map = Nothing
                    Catch ex As Exception
                        Try
                            Bit_Map.Dispose()
                            Bit_Map = Nothing
                        Catch ex2 As Exception

                        End Try
                    End Try

            End Select
            Return FoundBMP
        End Get
    End Property

    ''' <summary>
    ''' The decompressed file is read as a 4-byte length N in the machine's byte order, then N bytes
    ''' of encoded image, then the ASCII marker "SAFE". For N = 1000 it reads 1004 bytes, checks
    ''' bytes 1000 to 1003 for the marker, and decodes bytes 0 to 999. Any other layout returns the
    ''' embedded icon.
    ''' </summary>
    Private Function UnZIPModelFile(ByRef InFileName As String) As Bitmap
        Dim Bit_Map As System.Drawing.Bitmap = Global.FDBThumbnailViewer.My.Resources.Resources.SAFEv12_2DIcon.ToBitmap
        Dim Stream As FileStream
        Dim zipStream As GZipStream

        Try
            Stream = New FileStream(InFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' leaveOpen is True, so closing the GZipStream does not close the file, which is why
            ' both are closed explicitly.
            zipStream = New GZipStream(Stream, CompressionMode.Decompress, True)

            Dim tmpByteARR() As Byte = ReadBytesFromStream(zipStream, 4)
            Dim BitMapHeaderLength As Integer = 0
            ' A file that starts directly with "SAFE" carries no preview, so N stays 0 and the
            ' icon is returned.
            If tmpByteARR.Length = 4 AndAlso Not BytesRepresentKeywordSAFE(tmpByteARR(0), tmpByteARR(1), tmpByteARR(2), tmpByteARR(3)) Then
                BitMapHeaderLength = BitConverter.ToInt32(tmpByteARR, 0)
                If BitMapHeaderLength > 0 Then
                    tmpByteARR = ReadBytesFromStream(zipStream, CLng(BitMapHeaderLength) + 4)
                End If
            End If

            Stream.Close()
            zipStream.Close()

            ' The length check guarantees that the marker indexes N to N+3 are inside the array
            ' before they are read.
            If BitMapHeaderLength > 0 AndAlso tmpByteARR.LongLength = CLng(BitMapHeaderLength) + 4 Then
                Dim IsSAFEKeyword As Boolean
                IsSAFEKeyword = BytesRepresentKeywordSAFE(tmpByteARR(BitMapHeaderLength), tmpByteARR(BitMapHeaderLength + 1), tmpByteARR(BitMapHeaderLength + 2), tmpByteARR(BitMapHeaderLength + 3))

                If IsSAFEKeyword Then

                    ' The MemoryStream is left open because GDI+ may read from the source stream
                    ' for the life of a bitmap created from it.
                    Dim tmpStrm As New MemoryStream(tmpByteARR, 0, BitMapHeaderLength)
                    Dim PreviewBMP As System.Drawing.Bitmap = System.Drawing.Bitmap.FromStream(tmpStrm)
                    Bit_Map.Dispose()
                    Bit_Map = PreviewBMP

                    Return Bit_Map

                Else
                End If
            End If

            Return Bit_Map

        Catch ex As Exception
            Try
                Stream.Close()
            Catch ex2 As Exception

            End Try
            Try
                zipStream.Close()
            Catch ex2 As Exception

            End Try
            Return Bit_Map
        End Try
    End Function

    ''' <summary>
    ''' Each byte is converted with Chr and compared to one letter. All four must match in order, so
    ''' "SAFE" is true and "SAFX" is false.
    ''' </summary>
    Private Function BytesRepresentKeywordSAFE(ByVal byte1 As Byte, ByVal byte2 As Byte, ByVal byte3 As Byte, ByVal byte4 As Byte) As Boolean
        If Chr(byte1) = "S" Then
            If Chr(byte2) = "A" Then
                If Chr(byte3) = "F" Then
                    If Chr(byte4) = "E" Then Return True
                End If
            End If
        End If

        Return False

    End Function

    Private Function ReadAllBytesFromStream(stream As Stream, ByRef buffer() As Byte) As Integer

        ' Use this method is used to read all bytes from a stream.
        Dim offset As Int32 = 0
        Dim totalCount As Int32 = 0
        ReDim buffer(1000000)
        Do
            ' The buffer grows by 1,000,000 bytes per pass so that each Read at the current offset
            ' always has room for a full chunk. The returned count, not the buffer length, tells
            ' how much is valid.
            ReDim Preserve buffer(totalCount + 1000000)
            Dim bytesRead As Int32 = stream.Read(buffer, offset, 1000000)
            If bytesRead = 0 Then Exit Do
            offset += bytesRead
            totalCount += bytesRead
        Loop
        Return totalCount
    End Function

    Private Function ReadBytesFromStream(stream As Stream, ByVal count As Long) As Byte()
        ' Reads up to count bytes from a stream, fewer if the stream ends first.
        Using result As New MemoryStream()
            Dim chunk(999999) As Byte
            Dim remaining As Long = count
            Do While remaining > 0
                ' Each request asks for at most one chunk. A Read may return fewer bytes than
                ' asked, so the loop continues until count is reached or a Read returns 0. Callers
                ' compare the array length with what they asked for.
                Dim bytesRead As Integer = stream.Read(chunk, 0, CInt(Math.Min(remaining, CLng(chunk.Length))))
                If bytesRead = 0 Then Exit Do
                result.Write(chunk, 0, bytesRead)
                remaining -= bytesRead
            Loop
            Return result.ToArray()
        End Using
    End Function

End Class
