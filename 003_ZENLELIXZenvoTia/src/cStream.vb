''' <summary>
''' Turns values into a sequence of tagged primitive reads and writes, so that object graphs can be
''' saved and loaded through a binary stream. cStream holds the tag names and marker values that
''' both sides share. The nested cReader and cWriter build arrays, lists, dictionaries, nullables,
''' model objects, structures, fonts and colors on top of a small set of primitive Read and Write
''' members that derived classes supply. Each compound value is framed as start, then an empty or
''' full marker, then any counts and elements, then end, and the reader must make its calls in
''' exactly the order the writer used. ArrayBase decides whether slot 0 of an array is an unsaved
''' padding slot. An object is stored as a class name, or as the NothingObject marker, and then
''' reads or writes its own fields through the same stream.
''' </summary>
Public MustInherit Class cStream
    Implements IStreamBase

    ''' <summary>
    ''' Scratch index buffers, one per array rank. The collection loops put the current element's
    ''' index here just before each per-element Read or Write call. Because they are instance fields
    ''' and not locals, a nested collection call on the same stream overwrites whatever its caller
    ''' stored.
    ''' </summary>
    Protected indices1() As Integer = {0}
    Protected indices2() As Integer = {0, 0}
    Protected indices3() As Integer = {0, 0, 0}
    Protected indices4() As Integer = {0, 0, 0, 0}

    ''' <summary>
    ''' Backing store for cReader.Model. It is held on the base class so that every object the
    ''' reader creates can be handed the same container.
    ''' </summary>
    Private m_Model As cModel = Nothing

    Protected Overridable ReadOnly Property NothingString As String
        Get
            Return "~NothingString~"
        End Get
    End Property
    ''' <summary>
    ''' Written in place of a class name to mark a missing object reference. The reader compares the
    ''' string it reads against this value, so a derived class that overrides it must return the
    ''' same text on both sides.
    ''' </summary>
    Protected Overridable ReadOnly Property NothingObject As String Implements IStreamBase.NothingObject
        Get
            Return "~NothingObject~"
        End Get
    End Property

    ''' <summary>
    ''' Tag under which WriteStr stores a structure's identifier and ReadStr reads it back.
    ''' </summary>
    Public ReadOnly Property ClassID As String Implements IStreamBase.ClassID
        Get
            Return "ClassID"
        End Get
    End Property

    ''' <summary>
    ''' Builds an element tag from optional indices. Passing {2, 5} appends "_2" and then "_5" to
    ''' give "Item_2_5", and an empty array gives plain "Item". The loops in this class call it with
    ''' no argument, which always yields "Item".
    ''' </summary>
    Public ReadOnly Property ItemText(Optional ByVal indices() As Integer = Nothing) As String Implements IStreamBase.Item
        Get
            If indices Is Nothing Then
                Return "Item"
            End If
            Dim tagBuilder As New Text.StringBuilder("Item")
            For Each index As Integer In indices
                tagBuilder.Append("_" & index)
            Next
            Return tagBuilder.ToString
        End Get
    End Property

    Public ReadOnly Property KeyText As String Implements IStreamBase.KeyText
        Get
            Return "Key"
        End Get
    End Property

    Public ReadOnly Property ValueText As String Implements IStreamBase.ValueText
        Get
            Return "Value"
        End Get
    End Property

    ''' <summary>
    ''' Flag written under a nullable's own tag when it holds no value. The nullable readers treat
    ''' only this exact value as absent.
    ''' </summary>
    Public ReadOnly Property NothingInt As Integer Implements IStreamBase.NothingInt
        Get
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Flag written before a nullable's payload. The readers do not check for this exact value,
    ''' because any flag other than NothingInt counts as present.
    ''' </summary>
    Public ReadOnly Property SomethingInt As Integer Implements IStreamBase.SomethingInt
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property CountText As String Implements IStreamBase.CountText
        Get
            Return "Count"
        End Get
    End Property

    ''' <summary>
    ''' 0 or 1. With One, index 0 of each array dimension is a padding slot that is never written
    ''' and is filled with a default on read, so the count stored on disk excludes it.
    ''' </summary>
    Protected MustOverride ReadOnly Property ArrayBase As eArrayBase
    Public MustOverride ReadOnly Property Position As Long Implements IStreamBase.Position
    Public MustOverride ReadOnly Property BaseStream() As IO.Stream Implements IStreamBase.BaseStream
    Public MustOverride Sub Close() Implements IStreamBase.Close

    Protected Enum eArrayBase
        Zero = 0
        One = 1
    End Enum

    ''' <summary>
    ''' Rebuilds values from a stream by making the same calls the writer made, in the same order,
    ''' with the same element types. The tag arguments are passed through to the primitive reads,
    ''' and the compound readers here ignore their own itemTag.
    ''' </summary>
    Public MustInherit Class cReader : Inherits cStream : Implements IStreamRead
        ''' <summary>
        ''' Used by CheckCount to find out how many bytes remain. When it is Nothing, counts are
        ''' only checked for sign.
        ''' </summary>
        Public MustOverride Property Reader As IO.BinaryReader
        ''' <summary>
        ''' Each compound reader calls ReadStart, then ReadIsEmptyElement to learn whether the
        ''' writer stored nothing or a full element, and finishes with ReadEnd even on the empty
        ''' path, to mirror WriteStart, WriteEmptyElement or WriteFullElement, and WriteEnd.
        ''' </summary>
        Public MustOverride Sub ReadStart() Implements IStreamRead.ReadStart
        Public MustOverride Sub ReadEnd() Implements IStreamRead.ReadEnd
        Public MustOverride Function ReadIsEmptyElement() As Boolean Implements IStreamRead.ReadIsEmptyElement
        ''' <summary>
        ''' Primitive reads that derived classes implement. Every compound reader below ends up in
        ''' these overloads, picked by the ByRef argument's type.
        ''' </summary>
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Boolean) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Double) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Single) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Short) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Integer) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As String) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Char) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Byte) Implements IStreamRead.Read
        Public MustOverride Overloads Sub Read(ByVal itemTag As String, ByRef value As Long) Implements IStreamRead.Read

        ''' <summary>
        ''' Container given as ContainerTemp to each model object read by the overloads that take no
        ''' explicit container. It must be set before those reads if the objects need it.
        ''' </summary>
        Public Property Model As cModel Implements IStreamRead.Model
            Get
                Return m_Model
            End Get
            Set(ByVal value As cModel)
                m_Model = value
            End Set
        End Property

        ''' <summary>
        ''' Layout: count, then one Key and one Value per entry, as written by the matching Write.
        ''' An empty element gives Nothing, not an empty dictionary.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Dictionary(Of Integer, Double)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                ' Validated before the dictionary is allocated with that capacity, so a corrupt or
                ' negative count fails here and not inside the constructor.
                CheckCount(count)
                value = New Dictionary(Of Integer, Double)(count)
                For index = 0 To count - 1
                    Dim subvalue As Integer
                    Read(KeyText, subvalue)
                    Dim subvalue2 As Double
                    Read(ValueText, subvalue2)
                    ' Dictionary.Add throws ArgumentException if the stream holds the same key
                    ' twice.
                    value.Add(subvalue, subvalue2)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Same layout as the integer-keyed dictionary, with Double keys read through the Double
        ''' overload.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Dictionary(Of Double, Double)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New Dictionary(Of Double, Double)(count)
                For index = 0 To count - 1
                    Dim subvalue As Double
                    Read(KeyText, subvalue)
                    Dim subvalue2 As Double
                    Read(ValueText, subvalue2)
                    value.Add(subvalue, subvalue2)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Empty element: with base Zero the result is Nothing. With base One the result is a
        ''' one-slot array holding only the False padding slot, so a saved Nothing reads back as a
        ''' length-1 array.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Boolean) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = False
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ' Upper bound is count + ArrayBase - 1. For example, count 4 with base One gives
                ' value(0 To 4): slot 0 is padding and 1..4 hold the data.
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = False
                Next
                ' Elements are read in index order starting at ArrayBase, which matches the
                ' writer's loop.
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Lists keep no padding slot, whatever ArrayBase is: count elements are read and appended
        ''' in order, and an empty element gives Nothing.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As List(Of Boolean)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New List(Of Boolean)(count)
                For index = 0 To count - 1
                    indices1(0) = index
                    Dim subValue As Boolean
                    Read(ItemText, subValue)
                    value.Add(subValue)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Reads an Integer flag under the caller's tag and then, only if present, the Boolean
        ''' under "Item". This is the reverse of the nullable writer, which stores the same two
        ''' fields.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Boolean)) Implements IStreamRead.Read
            Dim hasvalue As Integer
            Read(itemTag, hasvalue)
            ' Only NothingInt (-1) means absent, so a flag of 0 or any other value leads to
            ' reading the payload.
            If hasvalue = NothingInt Then
                value = Nothing
            Else
                Dim subvalue As Boolean
                Read(ItemText, subvalue)
                value = subvalue
            End If
        End Sub

        ''' <summary>
        ''' Same framing and padding rules as the Boolean array reader, with 0.0 as the default.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Double) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = 0
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = 0.0
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Two-dimensional arrays are framed like one-dimensional ones, but two counts are stored,
        ''' first dimension first, before any element.
        ''' </summary>
        Public Overridable Sub ReadDouble2(ByVal itemTag As String, ByRef value(,) As Double)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2) = 0.0
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                ' Both counts are checked together, so their product is compared with the
                ' remaining data before allocation.
                CheckCount(count1, count2)
                ' With base One, counts 2 and 3 give value(0 To 2, 0 To 3). Row 0 and column 0 are
                ' padding.
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1)
                ' Fills only the corner block (0..ArrayBase-1 in both dimensions). The rest of the
                ' padding row and column keep the zero that ReDim gave them.
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        value(index1, index2) = 0.0
                    Next
                Next
                ' Elements are read row by row with the last index changing fastest, which is the
                ' order WriteDouble2 uses.
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Read(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Three counts are read in dimension order and then checked as one product. Elements
        ''' follow with the third index changing fastest.
        ''' </summary>
        Public Overridable Sub ReadDouble3(ByVal itemTag As String, ByRef value(,,) As Double)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            For index3 = 0 To UBound(value, 3)
                                value(index1, index2, index3) = 0.0
                            Next
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                Dim count3 As Integer
                Read(CountText, count3)
                CheckCount(count1, count2, count3)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1, count3 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        For index3 = 0 To ArrayBase - 1
                            value(index1, index2, index3) = 0.0
                        Next
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices3(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices3(1) = index2
                        For index3 = ArrayBase To UBound(value, 3)
                            indices3(2) = index3
                            Read(ItemText, value(index1, index2, index3))
                        Next
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Four counts are read and checked together. Elements are read with the fourth index
        ''' changing fastest, matching WriteDouble4.
        ''' </summary>
        Public Overridable Sub ReadDouble4(ByVal itemTag As String, ByRef value(,,,) As Double)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1, ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            For index3 = 0 To UBound(value, 3)
                                For index4 = 0 To UBound(value, 4)
                                    value(index1, index2, index3, index4) = 0.0
                                Next
                            Next
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                Dim count3 As Integer
                Read(CountText, count3)
                Dim count4 As Integer
                Read(CountText, count4)
                CheckCount(count1, count2, count3, count4)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1, count3 + ArrayBase - 1, count4 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        For index3 = 0 To ArrayBase - 1
                            For index4 = 0 To ArrayBase - 1
                                value(index1, index2, index3, index4) = 0.0
                            Next
                        Next
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices4(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices4(1) = index2
                        For index3 = ArrayBase To UBound(value, 3)
                            indices4(2) = index3
                            For index4 = ArrayBase To UBound(value, 4)
                                indices4(3) = index4
                                Read(ItemText, value(index1, index2, index3, index4))
                            Next
                        Next
                    Next
                Next
            End If
            ReadEnd()
        End Sub
        ''' <summary>
        ''' The 0I literals are Integer zeros that are narrowed into Short slots. Framing is the
        ''' same as ReadInt2.
        ''' </summary>
        Public Overridable Sub ReadShort2(ByVal itemTag As String, ByRef value(,) As Short)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2) = 0I
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                CheckCount(count1, count2)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        value(index1, index2) = 0I
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Read(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub
        ''' <summary>
        ''' Same two-count framing as the other two-dimensional readers, with Byte elements.
        ''' </summary>
        Public Overridable Sub ReadByte2(ByVal itemTag As String, ByRef value(,) As Byte)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2) = 0I
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                CheckCount(count1, count2)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        value(index1, index2) = 0I
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Read(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Integer presence flag first, then the Double under "Item" only when the flag is not
        ''' NothingInt.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Double)) Implements IStreamRead.Read
            Dim hasvalue As Integer
            Read(itemTag, hasvalue)
            If hasvalue = NothingInt Then
                value = Nothing
            Else
                Dim subvalue As Double
                Read(ItemText, subvalue)
                value = subvalue
            End If
        End Sub

        ''' <summary>
        ''' Count followed by that many Doubles. There is no padding slot, and an empty element
        ''' gives Nothing.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As List(Of Double)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New List(Of Double)(count)
                For index = 0 To count - 1
                    indices1(0) = index
                    Dim subvalue As Double
                    Read(ItemText, subvalue)
                    value.Add(subvalue)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Same framing and padding rules as the other one-dimensional array readers, with 0 as the
        ''' default.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Integer) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = 0I
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = 0I
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Two counts, then elements row by row with the second index changing fastest, mirroring
        ''' WriteInt2.
        ''' </summary>
        Public Overridable Sub ReadInt2(ByVal itemTag As String, ByRef value(,) As Integer)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2) = 0I
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                CheckCount(count1, count2)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        value(index1, index2) = 0I
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Read(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Integer presence flag, then the Integer payload under "Item" when present.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Integer)) Implements IStreamRead.Read
            Dim hasvalue As Integer
            Read(itemTag, hasvalue)
            If hasvalue = NothingInt Then
                value = Nothing
            Else
                Dim subvalue As Integer
                Read(ItemText, subvalue)
                value = subvalue
            End If
        End Sub

        ''' <summary>
        ''' ReDim leaves String slots as Nothing, so the padding slots are set explicitly to
        ''' String.Empty. Data slots take whatever the primitive String read returns.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As String) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = String.Empty
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = String.Empty
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Count, then each String appended in order. An empty element gives Nothing.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As List(Of String)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New List(Of String)(count)
                For index = 0 To count - 1
                    indices1(0) = index
                    Dim subvalue As String
                    Read(ItemText, subvalue)
                    value.Add(subvalue)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Count, then each Integer appended in order. An empty element gives Nothing.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As List(Of Integer)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New List(Of Integer)(count)
                For index = 0 To count - 1
                    indices1(0) = index
                    Dim subvalue As Integer
                    Read(ItemText, subvalue)
                    value.Add(subvalue)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Reads a class name first. The NothingObject marker yields Nothing, and any other name
        ''' names the object whose fields follow.
        ''' </summary>
        Public Overloads Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T) Implements IStreamRead.Read
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                ' An existing instance passed in is reused and its fields are overwritten. A new
                ' one is created from the class name only when value is Nothing.
                If value Is Nothing Then cObjectFactory.NewModelObject(className, value)
                ' The object's fields are then read by the object itself through this reader, so
                ' its own Read must make calls in the order its Write used.
                value.ContainerTemp = Model
                value.Read(Me)
            End If
        End Sub

        ''' <summary>
        ''' Each element is stored as a class name plus its fields, so the elements of one list may
        ''' be of different concrete types.
        ''' </summary>
        Public Overloads Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As List(Of T)) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                value = Nothing
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                value = New List(Of T)(count)
                For index = 0 To count - 1
                    indices1(0) = index
                    ' The explicit = Nothing matters. A VB local declared inside a loop without an
                    ' initializer keeps its value from the previous pass, and the element reader
                    ' would then reuse the earlier object, filling the list with one shared
                    ' instance.
                    Dim subvalue As T = Nothing
                    Read(ItemText, subvalue)
                    value.Add(subvalue)
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Structures are initialized first, so an empty element (written when CanSkip was true)
        ''' leaves the value in its initialized state.
        ''' </summary>
        Public Overloads Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value As T) Implements IStreamRead.ReadStr
            ReadStart()
            If ReadIsEmptyElement() Then
                value.Initialize()
            Else
                value.Initialize()
                Dim myClassID As String
                ' The stored identifier is read only to move past it. ReadSelf then reads the
                ' structure's own fields.
                Read(ClassID, myClassID)
                value.ReadSelf(Me)
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Convenience form for callers that do not need the element count.
        ''' </summary>
        Public Overloads Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value() As T) Implements IStreamRead.ReadStr
            Dim count As Integer
            ReadStr(itemTag, value, count)
        End Sub

        ''' <summary>
        ''' count returns the stored element count. On an empty element it returns -1 with base
        ''' Zero, where value is Nothing, or 0 with base One, where value holds one initialized
        ''' padding slot.
        ''' </summary>
        Public Overloads Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value() As T, ByRef count As Integer) Implements IStreamRead.ReadStr
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    count = -1
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    count = 0
                    For index = 0 To UBound(value)
                        value(index).Initialize()
                    Next
                End If
            Else
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                ' Every slot, padding included, is initialized before any data is read.
                For index = 0 To count + ArrayBase - 1
                    value(index).Initialize()
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    ReadStr(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Convenience form that drops both counts.
        ''' </summary>
        Public Overloads Sub ReadStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value(,) As T) Implements IStreamRead.ReadStr2
            Dim count1 As Integer
            Dim count2 As Integer
            ReadStr2(itemTag, value, count1, count2)
        End Sub

        ''' <summary>
        ''' Framing matches WriteStr2: two counts, then each structure row by row. On an empty
        ''' element counti and countj are left as the caller passed them.
        ''' </summary>
        Public Overloads Sub ReadStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value(,) As T, ByRef counti As Integer, ByRef countj As Integer) Implements IStreamRead.ReadStr2
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2).Initialize()
                        Next
                    Next
                End If
            Else
                Read(CountText, counti)
                Read(CountText, countj)
                CheckCount(counti, countj)
                ReDim value(counti + ArrayBase - 1, countj + ArrayBase - 1)
                For index1 = 0 To counti + ArrayBase - 1
                    For index2 = 0 To countj + ArrayBase - 1
                        value(index1, index2).Initialize()
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        ReadStr(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Always creates a new object from the stored class name, even if value already holds one.
        ''' It then injects service before the object reads its fields.
        ''' </summary>
        Public Overloads Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T, ByVal service As Object) Implements IStreamRead.Read
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                cObjectFactory.NewModelObject(className, value)
                SetService(value, service)
                value.ContainerTemp = Model
                value.Read(Me)
            End If
        End Sub

        ''' <summary>
        ''' Like the basic model read, but the object gets the given container as ContainerTemp
        ''' instead of Model, and a new instance is always created.
        ''' </summary>
        Public Overloads Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T, ByVal tempContainer As cModelBase) Implements IStreamRead.Read
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                cObjectFactory.NewModelObject(className, value)
                value.ContainerTemp = tempContainer
                value.Read(Me)
            End If
        End Sub

        ''' <summary>
        ''' Utility objects are framed like model objects (class name or NothingObject marker, then
        ''' fields) but get no container.
        ''' </summary>
        Public Overloads Sub ReadUtilityObject(Of T As cUtilityBase)(ByVal itemTag As String, ByRef value As T) Implements IStreamRead.ReadUtilityObject
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                cObjectFactory.NewUtilityObject(className, value)
                value.Read(Me)
            End If
        End Sub

        ''' <summary>
        ''' The type is stored as a name. The NothingObject marker gives Nothing, and any other name
        ''' is resolved through cObjectFactory.GetClassType.
        ''' </summary>
        Public Overloads Sub Read(ByVal itemTag As String, ByRef value As Type) Implements IStreamRead.Read
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                value = cObjectFactory.GetClassType(className)
            End If
        End Sub

        ''' <summary>
        ''' The class name is only checked against the NothingObject marker. The six fields after it
        ''' must be read in the order the font writer stores them.
        ''' </summary>
        Public Overloads Sub Read(ByVal itemTag As String, ByRef value As Font) Implements IStreamRead.Read
            Dim className As String = ""
            Read(itemTag, className)
            If className = NothingObject Then
                value = Nothing
            Else
                Dim familyName As String = ""
                Read("FontFamily", familyName)

                Dim fontSize As Single
                Read("Size", fontSize)

                Dim fontBold As Boolean
                Read("Bold", fontBold)

                Dim fontItalic As Boolean
                Read("Italic", fontItalic)

                Dim fontUnderline As Boolean
                Read("Underline", fontUnderline)

                Dim fontStrikeout As Boolean
                Read("Strikeout", fontStrikeout)

                ' Each saved flag adds its FontStyle bit. For example, Bold and Underline true
                ' give Bold Or Underline.
                Dim style As System.Drawing.FontStyle = FontStyle.Regular
                If fontBold Then style = style Or FontStyle.Bold
                If fontItalic Then style = style Or FontStyle.Italic
                If fontUnderline Then style = style Or FontStyle.Underline
                If fontStrikeout Then style = style Or FontStyle.Strikeout

                ' This Font constructor measures size in points.
                value = New Font(familyName, fontSize, style)
            End If
        End Sub

        ''' <summary>
        ''' Colors are stored as an OLE color Integer. An OLE color has no alpha channel, so the
        ''' value read back is opaque.
        ''' </summary>
        Public Overloads Sub Read(ByVal itemTag As String, ByRef value As Color) Implements IStreamRead.Read
            Dim myColor As Integer
            Read(itemTag, myColor)
            value = ColorTranslator.FromOle(myColor)
        End Sub

        ''' <summary>
        ''' Same framing and padding rules as the other one-dimensional array readers, with Byte
        ''' elements.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Byte) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = 0
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = 0
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Integer presence flag, then the Byte under "Item" when present.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Byte)) Implements IStreamRead.Read
            Dim hasvalue As Integer
            Read(itemTag, hasvalue)
            If hasvalue = NothingInt Then
                value = Nothing
            Else
                Dim subvalue As Byte
                Read(ItemText, subvalue)
                value = subvalue
            End If
        End Sub

        ''' <summary>
        ''' Sets a public property named Service through reflection when the object's type has one,
        ''' and does nothing otherwise. The value must be assignable to that property's type, or
        ''' SetValue throws.
        ''' </summary>
        Private Sub SetService(ByVal myObject As cModelBase, ByVal service As Object)
            Dim pi As Reflection.PropertyInfo
            pi = myObject.GetType.GetProperty("Service")
            If pi Is Nothing Then
            Else
                pi.SetValue(myObject, service, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Guards allocation against bad counts. Any negative count throws InvalidDataException.
        ''' The product of all counts is then compared with the bytes left in a seekable stream.
        ''' </summary>
        Private Sub CheckCount(ByVal ParamArray counts() As Integer)
            ' The product is kept as a Double so that large dimensions cannot overflow. For
            ' example, 70000 × 70000 is 4.9e9, beyond Integer range, but it still compares
            ' correctly.
            Dim total As Double = 1
            For Each count As Integer In counts
                If count < 0 Then Throw New IO.InvalidDataException("Invalid element count.")
                total *= count
            Next
            Dim source As IO.BinaryReader = Reader
            ' With no reader, or a stream that cannot seek, only the sign check applies.
            If source Is Nothing Then Return
            Dim stream As IO.Stream = source.BaseStream
            ' For example, counts 3000 and 3000 give 9,000,000. If 1,000 bytes remain, this throws
            ' before a nine-million-element array is allocated. A count of 0 always passes.
            If stream IsNot Nothing AndAlso stream.CanSeek AndAlso total > stream.Length - stream.Position Then
                Throw New IO.EndOfStreamException("Element count exceeds the remaining data.")
            End If
        End Sub

        ''' <summary>
        ''' Same framing and padding rules as the other one-dimensional array readers, with 0.0F as
        ''' the default.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Single) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = 0.0F
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = 0.0F
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Two counts, then Single elements row by row, mirroring WriteSingle2.
        ''' </summary>
        Public Overridable Overloads Sub ReadSingle2(ByVal itemTag As String, ByRef value(,) As Single)
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1, ArrayBase - 1)
                    For index1 = 0 To UBound(value, 1)
                        For index2 = 0 To UBound(value, 2)
                            value(index1, index2) = 0.0!
                        Next
                    Next
                End If
            Else
                Dim count1 As Integer
                Read(CountText, count1)
                Dim count2 As Integer
                Read(CountText, count2)
                CheckCount(count1, count2)
                ReDim value(count1 + ArrayBase - 1, count2 + ArrayBase - 1)
                For index1 = 0 To ArrayBase - 1
                    For index2 = 0 To ArrayBase - 1
                        value(index1, index2) = 0.0!
                    Next
                Next
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Read(ItemText, value(index1, index2))
                    Next
                Next
            End If
            ReadEnd()
        End Sub

        ''' <summary>
        ''' Same framing and padding rules as the other one-dimensional array readers, with Short
        ''' elements.
        ''' </summary>
        Public Overridable Overloads Sub Read(ByVal itemTag As String, ByRef value() As Short) Implements IStreamRead.Read
            ReadStart()
            If ReadIsEmptyElement() Then
                If ArrayBase = cStream.eArrayBase.Zero Then
                    value = Nothing
                Else
                    ReDim value(ArrayBase - 1)
                    For index = 0 To UBound(value)
                        value(index) = 0
                    Next
                End If
            Else
                Dim count As Integer
                Read(CountText, count)
                CheckCount(count)
                ReDim value(count + ArrayBase - 1)
                For index = 0 To ArrayBase - 1
                    value(index) = 0
                Next
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Read(ItemText, value(index))
                Next
            End If
            ReadEnd()
        End Sub

    End Class

    ''' <summary>
    ''' Produces the stream layout that cReader consumes. The compound writers break each value down
    ''' into primitive Write calls framed by WriteStart, the empty or full marker, and WriteEnd.
    ''' </summary>
    Public MustInherit Class cWriter : Inherits cStream : Implements IStreamWrite
        Public MustOverride Property Writer As IO.BinaryWriter
        ''' <summary>
        ''' WriteStart gets the caller's tag, and WriteEnd is called on both the empty and the full
        ''' path, so every start has a matching end.
        ''' </summary>
        Public MustOverride Sub WriteStart(ByVal value As String) Implements IStreamWrite.WriteStart
        Public MustOverride Sub WriteEnd() Implements IStreamWrite.WriteEnd
        Public MustOverride Sub WriteEmptyElement() Implements IStreamWrite.WriteEmptyElement
        Public MustOverride Sub WriteFullElement() Implements IStreamWrite.WriteFullElement
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Boolean) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Double) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Single) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Short) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Integer) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As String) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Char) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Byte) Implements IStreamWrite.Write
        Public MustOverride Overloads Sub Write(ByVal itemTag As String, ByVal value As Long) Implements IStreamWrite.Write

        ''' <summary>
        ''' Nothing gives an empty element. Otherwise the count is written, then each entry as Key
        ''' and Value, and an empty dictionary is written as a full element with count 0.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Dictionary(Of Integer, Double)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                ' Entries are written in dictionary enumeration order. The reader rebuilds the
                ' entries with Add, so the order on disk has no effect on lookups.
                For Each keyval As KeyValuePair(Of Integer, Double) In value
                    Write(KeyText, keyval.Key)
                    Write(ValueText, keyval.Value)
                Next
            End If
            WriteEnd()
        End Sub

        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Dictionary(Of Double, Double)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                For Each keyval As KeyValuePair(Of Double, Double) In value
                    Write(KeyText, keyval.Key)
                    Write(ValueText, keyval.Value)
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Empty marker when value is Nothing or holds no more than the padding slots. With base
        ''' Zero a zero-length array counts as empty, and with base One an array holding only slot 0
        ''' does.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Integer) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                ' For example, value(0 To 4) with base One stores count 4, and the elements at
                ' indices 1 to 4 follow.
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' The empty test uses Length, the total element count across both dimensions. A 1×5 array
        ''' with base One therefore has Length 5 and is written in full with counts 0 and 4.
        ''' </summary>
        Public Overridable Overloads Sub WriteInt2(ByVal itemTag As String, ByVal value(,) As Integer)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub
        ''' <summary>
        ''' Writes the presence flag under the caller's tag, then the payload under "Item" only when
        ''' a value exists, so a null takes a single Integer.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Integer)) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingInt)
            Else
                Write(itemTag, SomethingInt)
                Write(ItemText, CInt(value))
            End If
        End Sub

        ''' <summary>
        ''' Same layout as the Integer array writer, with Double elements.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Double) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Two counts (first dimension first), then every element row by row with the second index
        ''' changing fastest.
        ''' </summary>
        Public Overridable Sub WriteDouble2(ByVal itemTag As String, ByVal value(,) As Double)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Three counts in dimension order, then elements with the third index changing fastest.
        ''' The empty test uses the total Length.
        ''' </summary>
        Public Overridable Sub WriteDouble3(ByVal itemTag As String, ByVal value(,,) As Double)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Dim count3 As Integer = UBound(value, 3) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                Write(CountText, count3)
                For index1 = ArrayBase To UBound(value, 1)
                    indices3(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices3(1) = index2
                        For index3 = ArrayBase To UBound(value, 3)
                            indices3(2) = index3
                            Write(ItemText, value(index1, index2, index3))
                        Next
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Four counts in dimension order, then elements with the fourth index changing fastest,
        ''' which is the order ReadDouble4 expects.
        ''' </summary>
        Public Overridable Sub WriteDouble4(ByVal itemTag As String, ByVal value(,,,) As Double)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Dim count3 As Integer = UBound(value, 3) + 1 - ArrayBase
                Dim count4 As Integer = UBound(value, 4) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                Write(CountText, count3)
                Write(CountText, count4)
                For index1 = ArrayBase To UBound(value, 1)
                    indices4(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices4(1) = index2
                        For index3 = ArrayBase To UBound(value, 3)
                            indices4(2) = index3
                            For index4 = ArrayBase To UBound(value, 4)
                                indices4(3) = index4
                                Write(ItemText, value(index1, index2, index3, index4))
                            Next
                        Next
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Presence flag, then the Double under "Item" when present.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Double)) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingInt)
            Else
                Write(itemTag, SomethingInt)
                Write(ItemText, CDbl(value))
            End If
        End Sub

        ''' <summary>
        ''' The index starts at -1 and is incremented before each element, so the first element is
        ''' stored with index 0. Lists have no padding slot.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As List(Of Double)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                indices1(0) = -1
                For Each mySubvalue In value
                    indices1(0) += 1
                    Write(ItemText, mySubvalue)
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Same layout as the Integer array writer, with Boolean elements.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Boolean) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Count, then each Boolean in list order. Nothing gives an empty element, while an empty
        ''' list is a full element with count 0.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As List(Of Boolean)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                indices1(0) = -1
                For Each mySubvalue In value
                    indices1(0) += 1
                    Write(ItemText, mySubvalue)
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Presence flag, then the Boolean under "Item" when present.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Boolean)) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingInt)
            Else
                Write(itemTag, SomethingInt)
                Write(ItemText, CBool(value))
            End If
        End Sub

        ''' <summary>
        ''' Same layout as the other array writers. Each String element goes through the primitive
        ''' String write as it is.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As String) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Two counts, then Single elements row by row.
        ''' </summary>
        Public Overridable Sub WriteSingle2(ByVal itemTag As String, ByVal value(,) As Single)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Two counts, then Short elements row by row, matching ReadShort2.
        ''' </summary>
        Public Overridable Sub WriteShort2(ByVal itemTag As String, ByVal value(,) As Short)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Two counts, then Byte elements row by row, matching ReadByte2.
        ''' </summary>
        Public Overridable Sub WriteByte2(ByVal itemTag As String, ByVal value(,) As Byte)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Same two-count layout as the other two-dimensional writers, with String elements. It is
        ''' not Overridable.
        ''' </summary>
        Public Sub WriteString2(ByVal itemTag As String, ByVal value(,) As String)
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count1 As Integer = UBound(value, 1) + 1 - ArrayBase
                Dim count2 As Integer = UBound(value, 2) + 1 - ArrayBase
                Write(CountText, count1)
                Write(CountText, count2)
                For index1 = ArrayBase To UBound(value, 1)
                    indices2(0) = index1
                    For index2 = ArrayBase To UBound(value, 2)
                        indices2(1) = index2
                        Write(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Count, then each String in list order.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As List(Of String)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                indices1(0) = -1
                For Each mySubvalue In value
                    indices1(0) += 1
                    Write(ItemText, mySubvalue)
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Count, then each Integer in list order.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As List(Of Integer)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                indices1(0) = -1
                For Each mySubvalue In value
                    indices1(0) += 1
                    Write(ItemText, mySubvalue)
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Stores the class identifier and then lets the object write its own fields through this
        ''' writer. A null reference stores only the NothingObject marker.
        ''' </summary>
        Public Overloads Sub Write(ByVal itemTag As String, ByVal value As cModelBase) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingObject)
            Else
                Write(itemTag, GetClassType(value.GetType))
                value.Write(Me)
            End If
        End Sub

        ''' <summary>
        ''' Each element is written as a class name followed by its fields, so the reader can
        ''' rebuild mixed concrete types.
        ''' </summary>
        Public Overloads Sub Write(Of T As cModelBase)(ByVal itemTag As String, ByVal value As List(Of T)) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = value.Count
                Write(CountText, count)
                indices1(0) = -1
                For Each mySubvalue In value
                    indices1(0) += 1
                    ' The cast picks the cModelBase overload, which writes the class name that the
                    ' generic list reader expects for each element.
                    Write(ItemText, CType(mySubvalue, cModelBase))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' A null structure reference throws instead of being stored. When CanSkip is true only an
        ''' empty element is written, and ReadStr then just initializes the value.
        ''' </summary>
        Public Overloads Sub WriteStr(ByVal itemTag As String, ByVal value As IFileIO) Implements IStreamWrite.WriteStr
            If value Is Nothing Then Throw New cException(cException.eType.NullPointer)
            WriteStart(itemTag)
            ' A skipped structure writes no ClassID and no fields.
            If value.CanSkip Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Write(ClassID, value.ClassID)
                value.WriteSelf(Me)
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' A null array is passed on with count -1 so that the next overload writes an empty
        ''' element. Otherwise the count leaves out the padding slots.
        ''' </summary>
        Public Overloads Sub WriteStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value() As T) Implements IStreamWrite.WriteStr
            Dim count As Integer
            count = If(value Is Nothing, -1, UBound(value) + 1 - ArrayBase)
            WriteStr(itemTag, value, count)
        End Sub

        ''' <summary>
        ''' Writes exactly count elements starting at ArrayBase, so the caller can pass fewer than
        ''' the array holds. A count of 0 or less gives an empty element.
        ''' </summary>
        Public Overloads Sub WriteStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value() As T, ByVal count As Integer) Implements IStreamWrite.WriteStr
            WriteStart(itemTag)
            If value Is Nothing OrElse count <= 0 Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Write(CountText, count)
                ' With base One and count 3, elements 1, 2 and 3 are written. A count larger than
                ' the array throws IndexOutOfRangeException.
                For index = ArrayBase To count - 1 + ArrayBase
                    indices1(0) = index
                    WriteStr(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Counts are derived from the upper bounds minus ArrayBase, or -1 for both when the array
        ''' is Nothing.
        ''' </summary>
        Public Overloads Sub WriteStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value(,) As T) Implements IStreamWrite.WriteStr2
            Dim count1 As Integer
            Dim count2 As Integer
            count1 = If(value Is Nothing, -1, UBound(value, 1) + 1 - ArrayBase)
            count2 = If(value Is Nothing, -1, UBound(value, 2) + 1 - ArrayBase)
            WriteStr2(itemTag, value, count1, count2)
        End Sub

        ''' <summary>
        ''' Writes counti × countj structures row by row, each framed by WriteStr, starting at
        ''' ArrayBase in both dimensions.
        ''' </summary>
        Public Overloads Sub WriteStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value(,) As T, ByVal counti As Integer, ByVal countj As Integer) Implements IStreamWrite.WriteStr2
            WriteStart(itemTag)
            ' Uses the non-short-circuit And, so the empty marker is written only when both counts
            ' are 0 or less (or value is Nothing).
            If value Is Nothing OrElse (counti <= 0 And countj <= 0) Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Write(CountText, counti)
                Write(CountText, countj)
                For index1 = ArrayBase To counti - 1 + ArrayBase
                    indices2(0) = index1
                    For index2 = ArrayBase To countj - 1 + ArrayBase
                        indices2(1) = index2
                        WriteStr(ItemText, value(index1, index2))
                    Next
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Same class name, or NothingObject marker, framing as model objects, so ReadUtilityObject
        ''' can create the instance from the stored name.
        ''' </summary>
        Public Overloads Sub WriteUtilityObject(ByVal itemTag As String, ByVal value As cUtilityBase) Implements IStreamWrite.WriteUtilityObject
            If value Is Nothing Then
                Write(itemTag, NothingObject)
            Else
                Write(itemTag, GetClassType(value.GetType))
                value.Write(Me)
            End If
        End Sub

        ''' <summary>
        ''' Stores Type.ToString, the full type name, and not the GetClassType identifier used for
        ''' objects.
        ''' </summary>
        Public Overloads Sub Write(ByVal itemTag As String, ByVal value As Type) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingObject)
            Else
                Write(itemTag, value.ToString)
            End If
        End Sub

        ''' <summary>
        ''' The class name written first serves only as a non-null marker. The six fields follow in
        ''' the order the font reader consumes them.
        ''' </summary>
        Public Overloads Sub Write(ByVal itemTag As String, ByVal value As Font) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingObject)
            Else
                Write(itemTag, GetClassType(value.GetType))
                Write("FontFamily", value.FontFamily.Name)
                ' Font.Size is a Single, so this goes through the Single overload that the
                ' reader's Single read matches.
                Write("Size", value.Size)
                Write("Bold", value.Bold)
                Write("Italic", value.Italic)
                Write("Underline", value.Underline)
                Write("Strikeout", value.Strikeout)
            End If
        End Sub

        ''' <summary>
        ''' Converted to an OLE color Integer and written with the Integer overload, which discards
        ''' alpha.
        ''' </summary>
        Public Overloads Sub Write(ByVal itemTag As String, ByVal value As Color) Implements IStreamWrite.Write
            Dim myColor As Integer
            myColor = ColorTranslator.ToOle(value)
            Write(itemTag, myColor)
        End Sub

        ''' <summary>
        ''' Same layout as the other one-dimensional array writers, with Byte elements.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Byte) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Presence flag, then the Byte under "Item" when present.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Byte)) Implements IStreamWrite.Write
            If value Is Nothing Then
                Write(itemTag, NothingInt)
            Else
                Write(itemTag, SomethingInt)
                Write(ItemText, CByte(value))
            End If
        End Sub

        ''' <summary>
        ''' Same layout as the other one-dimensional array writers, with Single elements.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Single) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Same layout as the other one-dimensional array writers, with Short elements.
        ''' </summary>
        Public Overridable Overloads Sub Write(ByVal itemTag As String, ByVal value() As Short) Implements IStreamWrite.Write
            WriteStart(itemTag)
            If value Is Nothing OrElse value.Length <= ArrayBase Then
                WriteEmptyElement()
            Else
                WriteFullElement()
                Dim count As Integer = UBound(value) + 1 - ArrayBase
                Write(CountText, count)
                For index = ArrayBase To UBound(value)
                    indices1(0) = index
                    Write(ItemText, value(index))
                Next
            End If
            WriteEnd()
        End Sub

        ''' <summary>
        ''' Prefers the identifier that cReflectionHelper.ClassID gives for the type. When that is
        ''' Nothing it falls back to the type's full name, and the reader's factory must resolve
        ''' whichever form was stored.
        ''' </summary>
        Protected Function GetClassType(ByVal myType As System.Type) As String
            Dim myClassID As String = cReflectionHelper.ClassID(myType)
            If myClassID Is Nothing Then
                Return myType.ToString
            Else
                Return myClassID
            End If
        End Function

    End Class

End Class
