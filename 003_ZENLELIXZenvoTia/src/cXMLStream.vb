' Writes values as nested XML elements and reads them back in the same order, through an XmlWriter
' or XmlReader over either a file or a MemoryStream. The writer opens a parent element with
' WriteStart, emits one child element per Write(tag, value) and closes the parent with WriteEnd.
' The reader mirrors this: ReadStart consumes the parent's start tag, each Read takes the text of
' the next element, and ReadEnd consumes the end tag. Reads ignore itemTag, so they must follow
' the exact order and types of the writes. Position, BaseStream and the binary Reader/Writer
' return 0 or Nothing, since no binary stream is involved.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

''' <summary>
''' This outer class is here solely for organization.  It has no real purpose but title page 
''' </summary>
''' <remarks></remarks>
Public Class cXMLStream

    ''' <summary>
    ''' This derivation of Stream reading allows for generic reading of data 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cReader
        Inherits cStream.cReader

        Protected Overrides ReadOnly Property ArrayBase() As cStream.eArrayBase
            Get
                Return cStream.eArrayBase.Zero
            End Get
        End Property


#Region "Property Members"
        ''' <summary>
        ''' Created by a constructor and used by every read; Close releases it, and with it the file
        ''' when one was opened.
        ''' </summary>
        Private m_Reader As XmlReader = Nothing
        ''' <summary>
        ''' Set by ReadStart and read by ReadEnd, because a self-closing element such as &lt;a/&gt;
        ''' has no end tag to consume; ReadEnd clears it afterwards.
        ''' </summary>
        Private m_IsEmptyElement As Boolean = False

        Public Overrides ReadOnly Property Position() As Long
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property BaseStream() As System.IO.Stream
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Property Reader() As System.IO.BinaryReader
            Get
                Return Nothing
            End Get
            Set(ByVal Value As System.IO.BinaryReader)

            End Set
        End Property
#End Region 'Property Members

#Region "Constructors"
        Public Sub New(ByVal value As MemoryStream)
            m_Reader = XmlReader.Create(value)
        End Sub

        Public Sub New(ByVal filename As String)
            m_Reader = New XmlTextReader(filename)
        End Sub

#End Region 'Constructors
        Public Overrides Sub Close()
            m_Reader.Close()
        End Sub

        Public Overrides Sub ReadStart()
            ' This must be captured before ReadStartElement, since that call moves the reader off
            ' the start tag this flag describes.
            m_IsEmptyElement = m_Reader.IsEmptyElement
            m_Reader.ReadStartElement()
            ' Skips whitespace and comments, so the next Read starts on an element.
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub ReadEnd()
            If m_IsEmptyElement = False Then

                ' Consumes the parent's end tag. For <s><a>1</a></s>, after reading a the reader
                ' sits on </s>, and this Read moves past it.
                m_Reader.Read()
                m_Reader.MoveToContent()

            End If
            m_IsEmptyElement = False
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Boolean)
            ' ReadElementContentAsString returns the text and moves past the element's end tag,
            ' whatever its name is.
            value = XmlConvert.ToBoolean(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Double)
            ' XmlConvert parses culture-invariantly, matching the writer's XmlConvert.ToString, so
            ' "1.5" reads back as 1.5 under any regional setting.
            value = XmlConvert.ToDouble(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Single)
            value = XmlConvert.ToSingle(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Short)
            value = XmlConvert.ToInt16(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Integer)
            value = XmlConvert.ToInt32(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As String)
            value = m_Reader.ReadElementContentAsString
            m_Reader.MoveToContent()
            ' A string equal to NothingString (written for a Nothing string) is read back as Nothing.
            If value.CompareTo(NothingString) = 0 Then
                value = Nothing
            End If
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Char)
            ' The element's string is converted implicitly to Char, which keeps its first
            ' character.
            value = m_Reader.ReadElementContentAsString
            m_Reader.MoveToContent()
        End Sub

        ''' <summary>
        ''' Reports the flag captured by the last ReadStart, so a caller can tell that the parent
        ''' element has no children to read.
        ''' </summary>
        Public Overrides Function ReadIsEmptyElement() As Boolean
            Return m_IsEmptyElement
        End Function

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Byte)
            ' The text is converted to Byte by Visual Basic's implicit string conversion, not by
            ' XmlConvert.
            value = m_Reader.ReadElementContentAsString
            m_Reader.MoveToContent()
        End Sub

        Public Overrides Sub Read(ByVal itemTag As String, ByRef value As Long)
            value = XmlConvert.ToInt64(m_Reader.ReadElementContentAsString)
            m_Reader.MoveToContent()
        End Sub

    End Class ' of cReader

    ''' <summary>
    ''' This derivation of Stream writing allows for generic Writing of data 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cWriter
        Inherits cStream.cWriter

        Protected Overrides ReadOnly Property ArrayBase() As cStream.eArrayBase
            Get
                Return cStream.eArrayBase.Zero
            End Get
        End Property


#Region "Property Members"

        Private m_Writer As XmlWriter = Nothing

        ''' <summary>
        ''' Assigned only by the parameterless constructor; for a file-based writer it stays
        ''' Nothing.
        ''' </summary>
        Private m_Stream As MemoryStream
        Public ReadOnly Property Data() As MemoryStream
            Get
                ' Rewinds the stream so a caller, such as a cReader built on it, reads from the
                ' start. Output still buffered in the XmlWriter reaches the stream only once Close
                ' flushes it.
                m_Stream.Seek(0, SeekOrigin.Begin)
                Return m_Stream
            End Get
        End Property

        Public Overrides ReadOnly Property Position() As Long
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property BaseStream() As System.IO.Stream
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Property Writer() As System.IO.BinaryWriter
            Get
                Return Nothing
            End Get
            Set(ByVal Value As System.IO.BinaryWriter)

            End Set
        End Property

#End Region 'Property Members

#Region "Constructors"
        Public Sub New()
            m_Stream = New MemoryStream
            m_Writer = XmlWriter.Create(m_Stream)
        End Sub

        Public Sub New(ByVal filename As String)
            ' A Nothing encoding makes XmlTextWriter write UTF-8. Indented formatting puts each
            ' element on its own line.
            Dim textWriter As New XmlTextWriter(filename, Nothing)
            textWriter.Formatting = Formatting.Indented
            m_Writer = textWriter
        End Sub
#End Region 'Constructors

        Public Overrides Sub Close()
            m_Writer.Close()
        End Sub

        Public Overrides Sub WriteStart(ByVal value As String)
            m_Writer.WriteStartElement(value)
        End Sub

        Public Overrides Sub WriteEnd()
            m_Writer.WriteEndElement()
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Boolean)
            ' Lowercased because XmlConvert.ToBoolean on the read side accepts "true" and "false"
            ' but rejects "True".
            m_Writer.WriteElementString(itemTag, value.ToString.ToLower)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Double)
            m_Writer.WriteElementString(itemTag, XmlConvert.ToString(value))
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Single)
            m_Writer.WriteElementString(itemTag, XmlConvert.ToString(value))
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Short)
            m_Writer.WriteElementString(itemTag, value.ToString)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Integer)
            m_Writer.WriteElementString(itemTag, value.ToString)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As String)
            ' Nothing cannot be written as element text, so NothingString is written in its place
            ' and the reader turns it back into Nothing. A real string equal to NothingString is
            ' also read back as Nothing.
            m_Writer.WriteElementString(itemTag, If(value, NothingString))
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Char)
            m_Writer.WriteElementString(itemTag, value)
        End Sub

        ''' <summary>
        ''' Does nothing here; whether an element is written in full or self-closing form is left to
        ''' the XmlWriter.
        ''' </summary>
        Public Overrides Sub WriteEmptyElement()
        End Sub

        Public Overrides Sub WriteFullElement()

        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Byte)
            ' The Byte is converted implicitly to the String that WriteElementString expects.
            m_Writer.WriteElementString(itemTag, value)
        End Sub

        Public Overrides Sub Write(ByVal itemTag As String, ByVal value As Long)
            m_Writer.WriteElementString(itemTag, value)
        End Sub

    End Class

End Class
