Imports System.IO
Imports System.IO.Compression
Imports System

Public Class cZippedStream

    ' Another way to do this is by 
    '       cReader.Reader.ReadString
    '       cWriter.Writer.Writer.Flush()
    '  but can't see a way to know when end of string is read.  This suggest I put in the cBinaryStream
    '  Read/Write String (length, string) byte so that at the end nothing extra is read;

    ''' <summary>
    ''' This derivation of Stream reading allows for generic reading of data 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cReader
        Inherits cBinaryStream.cReader

        ''' <summary>
        ''' The caller supplies a GZipStream opened for decompression.
        ''' </summary>
        Public Sub New(ByVal value As GZipStream)
            MyBase.New(value)
        End Sub

    End Class
    ' of cReader
    ''' <summary>
    ''' This derivation of Stream writing allows for generic Writing of data 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cWriter
        Inherits cBinaryStream.cWriter

        Public Sub New()
            ' The MemoryStream is created here and is reachable only through the GZipStream. The
            ' compressed data is complete only after the GZipStream is closed.
            MyBase.New(New GZipStream(New MemoryStream(), CompressionMode.Compress))

        End Sub
    End Class
    ' of cWriter

End Class
