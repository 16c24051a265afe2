Imports System.IO

''' <summary>
''' Binary form of cStream, the base of cZippedStream. Values are written in order with a
''' BinaryWriter; item tags are not stored, so reads must follow the writes. WriteEmptyElement and
''' WriteFullElement store one flag that ReadIsEmptyElement reads back after ReadStart.
''' </summary>
Public Class cBinaryStream

    ''' <summary>
    ''' Reads values in exactly the order cWriter wrote them; the itemTag arguments are never used.
    ''' </summary>
    Public Class cReader
        Inherits cStream.cReader

        Private m_Reader As BinaryReader
        Private m_FlagRead As Boolean
        Private m_IsEmptyElement As Boolean

        ''' <summary>
        ''' Tells the cStream base that arrays in this form start at index zero.
        ''' </summary>
        Protected Overrides ReadOnly Property ArrayBase() As cStream.eArrayBase
            Get
                Return cStream.eArrayBase.Zero
            End Get
        End Property

        Public Sub New(ByVal value As Stream)
            ' BinaryReader uses UTF-8 by default for strings and chars, the same as the default
            ' BinaryWriter in cWriter.
            m_Reader = New BinaryReader(value)
        End Sub

        Public Overrides ReadOnly Property Position() As Long
            Get
                ' A GZipStream cannot seek, so under cZippedStream this returns 0 throughout.
                Return If(m_Reader.BaseStream.CanSeek, m_Reader.BaseStream.Position, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property BaseStream() As Stream
            Get
                Return m_Reader.BaseStream
            End Get
        End Property

        ''' <summary>
        ''' Setting a new reader does not close the old one; its stream stays open.
        ''' </summary>
        Public Overrides Property Reader() As BinaryReader
            Get
                Return m_Reader
            End Get
            Set(ByVal value As BinaryReader)
                m_Reader = value
            End Set
        End Property

        Public Overrides Sub Close()
            ' Closing the BinaryReader also closes the stream it wraps.
            m_Reader.Close()
        End Sub

        Public Overrides Sub ReadStart()
            ' Clearing the flag makes the next ReadIsEmptyElement read this element's own boolean.
            ' Without it, the previous element's cached answer would be returned and the byte left
            ' unread would shift every later value.
            m_FlagRead = False
        End Sub

        Public Overrides Sub ReadEnd()
            m_FlagRead = False
        End Sub

        ''' <summary>The flag is read once after ReadStart; later calls return the same answer.</summary>
        Public Overrides Function ReadIsEmptyElement() As Boolean
            If Not m_FlagRead Then
                ' Consumes the one byte that WriteEmptyElement or WriteFullElement wrote.
                m_IsEmptyElement = m_Reader.ReadBoolean
                m_FlagRead = True
            End If
            Return m_IsEmptyElement
        End Function

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Boolean)
            value = m_Reader.ReadBoolean
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Double)
            value = m_Reader.ReadDouble
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Single)
            value = m_Reader.ReadSingle
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Short)
            value = m_Reader.ReadInt16
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Integer)
            value = m_Reader.ReadInt32
        End Sub

        ''' <summary>NothingString (written for a Nothing string) reads back as Nothing.</summary>
        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As String)
            ' ReadString reads the length-prefixed form that BinaryWriter.Write(String) produces.
            value = m_Reader.ReadString
            ' Stored text that happens to equal NothingString also comes back as Nothing.
            If value = NothingString Then value = Nothing
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Char)
            ' ReadChar decodes one character with the reader's encoding, so its byte count can
            ' vary.
            value = m_Reader.ReadChar
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Byte)
            value = m_Reader.ReadByte
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Long)
            value = m_Reader.ReadInt64
        End Sub
    End Class

    ''' <summary>
    ''' Writes each value with its BinaryWriter overload in call order, with no tags or names.
    ''' </summary>
    Public Class cWriter
        Inherits cStream.cWriter

        Private m_Writer As BinaryWriter

        Protected Overrides ReadOnly Property ArrayBase() As cStream.eArrayBase
            Get
                Return cStream.eArrayBase.Zero
            End Get
        End Property

        Public Sub New(ByVal value As Stream)
            m_Writer = New BinaryWriter(value)
        End Sub

        Public Overrides ReadOnly Property Position() As Long
            Get
                ' As on the reader, 0 when the target cannot seek.
                Return If(m_Writer.BaseStream.CanSeek, m_Writer.BaseStream.Position, 0)
            End Get
        End Property

        ''' <summary>The stream written to (for cZippedStream the GZipStream).</summary>
        Public Overrides ReadOnly Property BaseStream() As Stream
            Get
                Return m_Writer.BaseStream
            End Get
        End Property

        Public Overrides Property Writer() As BinaryWriter
            Get
                Return m_Writer
            End Get
            Set(ByVal value As BinaryWriter)
                ' Replacing the writer leaves the previous one unflushed and open.
                m_Writer = value
            End Set
        End Property

        Public Overrides Sub Close()
            ' Closing flushes the BinaryWriter and closes the stream it wraps. For a GZipStream,
            ' that is what completes the compressed output.
            m_Writer.Close()
        End Sub

        ''' <summary>
        ''' value is dropped and nothing is written, so element boundaries exist only as the order
        ''' of calls.
        ''' </summary>
        Public Overrides Sub WriteStart(ByVal value As String)
        End Sub

        Public Overrides Sub WriteEnd()
        End Sub

        Public Overrides Sub WriteEmptyElement()
            ' True means empty; ReadIsEmptyElement returns this same value.
            m_Writer.Write(True)
        End Sub

        Public Overrides Sub WriteFullElement()
            m_Writer.Write(False)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Boolean)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Double)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Single)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Short)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Integer)
            ' BinaryWriter stores Int32 as four little-endian bytes, matching ReadInt32 on the
            ' reading side.
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As String)
            ' BinaryWriter.Write(String) throws on Nothing, so a Nothing string is written as the
            ' NothingString marker.
            m_Writer.Write(If(value, NothingString))
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Char)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Byte)
            m_Writer.Write(value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Long)
            m_Writer.Write(value)
        End Sub
    End Class
End Class
