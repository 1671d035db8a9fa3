Namespace TIFF
''' <summary>
''' Parses and provides access to the data in an existing valid TIFF
''' </summary>
''' <remarks></remarks>
Public Class TIFFParser
    ''' <summary>
    ''' Shared by all reads and writes. Methods move its position, so callers must not rely on the
    ''' position between calls.
    ''' </summary>
    Public Data As IO.BinaryReader
    Private _Header As TIFFHeader
    Public Const TIFFIdentifier As Int16 = 42

    Public Enum IFDTypes As Int16
        [Byte] = 1
        Ascii = 2
        [Short] = 3
        [Long] = 4
        Rational = 5
        [SByte] = 6
        Undefined = 7
        SShort = 8
        SLong = 9
        SRational = 10
        Float = 11
        [Double] = 12
    End Enum

    ''' <summary>
    ''' Initializes a TIFFParser with an existing TIFF
    ''' </summary>
    ''' <param name="Data">Should contain a valid TIFF</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Data As IO.BinaryReader)
        Me.Data = Data
        ' Only the identifier 42 decides validity, and BinaryReader reads every value
        ' little-endian whatever ByteOrder holds.
        _Header = ReadTIFFHeader()
        If Not _Header.IsValid Then
            Throw New Exception("Specified stream doesn't contain valid TIFF data.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the contents of our TIFF as a byte array, the same as if the TIFF had been read from a file
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataToByte() As Byte()
        Get
            ' Reading moves the stream position to the end.
            Dim result(Data.BaseStream.Length - 1) As Byte
            Data.BaseStream.Position = 0
            Data.BaseStream.Read(result, 0, Data.BaseStream.Length)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Represents the TIFF file header
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Header() As TIFFHeader
        Get
            Return _Header
        End Get
    End Property

    ''' <summary>
    ''' Represents the location and size of a single piece of data within the TIFF file
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DirectoryEntry
        Private _ID As Int16
        Private _Type As IFDTypes
        Private _Value As Byte()
        Private _ValueOffset As Integer
        Private _Offset As Integer
        Private _Count As Integer
        ''' <summary>
        ''' Bytes per entry on disk: 2 for ID, 2 for Type, 4 for Count and 4 for the value or value
        ''' offset.
        ''' </summary>
        Public Const FieldSize As Integer = 12

        'Must be used by us, but is private so user can't create us from outside code
        Private Sub New(ByVal Reader As IO.BinaryReader, ByVal Offset As Integer, ByVal ID As Int16, ByVal Type As IFDTypes, ByVal Count As Int32, ByVal ValueField() As Byte)
            _ID = ID
            _Type = Type
            _Offset = Offset
            _Count = Count

            ' Values of more than 4 bytes lie at the offset the last field holds; otherwise the
            ' 4 raw bytes are the value.
            If Not ValueWithinField Then
                'value is at offset
                Dim ValuePosition As Integer = BitConverter.ToInt32(ValueField, 0)
                ' Rejects offsets outside the stream and values that run past its end, for example
                ' offset 90 with 20 bytes in a 100-byte stream.
                If ValuePosition < 0 OrElse ValuePosition > Reader.BaseStream.Length OrElse ByteSize > Reader.BaseStream.Length - ValuePosition Then
                    Throw New Exception("Directory entry value lies outside the TIFF data.")
                End If
                _ValueOffset = ValuePosition
                ' Leaves the stream after the value, not after the entry.
                Reader.BaseStream.Seek(ValuePosition, IO.SeekOrigin.Begin)
                ReDim _Value(ByteSize - 1)
                Reader.BaseStream.Read(_Value, 0, _Value.Length)
            Else
                'Value
                _ValueOffset = -1
                Value = ValueField
            End If
        End Sub

        ''' <summary>
        ''' Use only for adding a directory entry to a TIFF
        ''' </summary>
        ''' <param name="ID"></param>
        ''' <param name="Type"></param>
        ''' <param name="Value"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ID As Int16, ByVal Type As IFDTypes, ByVal Value() As Byte, ByVal Count As Integer)
            _ID = ID
            _Type = Type
            _Value = Value
            ' Offset -1 marks an entry not yet in the file, so Write places it at the current
            ' position.
            _Offset = -1
            _ValueOffset = -1
            _Count = Count
        End Sub

        ''' <summary>
        ''' Use only for adding a directory entry to a TIFF where the count is equal to the value's length
        ''' </summary>
        ''' <param name="ID"></param>
        ''' <param name="Type"></param>
        ''' <param name="Value"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ID As Int16, ByVal Type As IFDTypes, ByVal Value() As Byte)
            ' Value must not be Nothing, and Count becomes its byte length.
            Me.New(ID, Type, Value, Value.Length)
        End Sub

        ''' <summary>
        ''' Reads a directory entry from a given stream
        ''' </summary>
        ''' <param name="stream"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FromStream(ByVal stream As IO.Stream) As DirectoryEntry
            Dim r As New IO.BinaryReader(stream)
            ' The entry's own offset is recorded so WriteValue can later patch its value field.
            Dim myOffset As Integer = r.BaseStream.Position
            Dim id As Int16 = r.ReadInt16
            Dim type As IFDTypes = r.ReadInt16
            Dim count As Int32 = r.ReadInt32
            Dim valueField() As Byte = r.ReadBytes(4)
            Return New DirectoryEntry(r, myOffset, id, type, count, valueField)
        End Function

        Public ReadOnly Property Offset() As Integer
            Get
                Return _Offset
            End Get
        End Property

        Public Property ID() As Int16
            Get
                Return _ID
            End Get
            Set(ByVal Value As Int16)
                _ID = Value
            End Set
        End Property

        Public Property Type() As IFDTypes
            Get
                Return _Type
            End Get
            Set(ByVal Value As IFDTypes)
                _Type = Value
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _Count
            End Get
        End Property

        Public Property Value() As Byte()
            Get
                Return _Value
            End Get
            Set(ByVal Value() As Byte)
                _Value = Value
            End Set
        End Property

        Public ReadOnly Property ValueOffset() As Integer
            Get
                Return _ValueOffset
            End Get
        End Property

        Public ReadOnly Property ValueWithinField() As Boolean
            Get
                Return ByteSize <= 4
            End Get
        End Property

        ''' <summary>
        ''' Bytes the value takes: Count elements of the Type's size, e.g. three shorts take 6.
        ''' </summary>
        Public ReadOnly Property ByteSize() As Integer
            Get
                Select Case Type
                    Case IFDTypes.Short, IFDTypes.SShort : Return Count * 2
                    Case IFDTypes.Long, IFDTypes.SLong, IFDTypes.Float : Return Count * 4
                    Case IFDTypes.Rational, IFDTypes.SRational, IFDTypes.Double : Return Count * 8
                    Case Else : Return Count
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Writes a directory entry to the specified stream at the given offset.
        ''' </summary>
        ''' <param name="toStream"></param>
        ''' <param name="AtOffset"></param>
        ''' <remarks></remarks>
        Public Sub Write(ByVal toStream As IO.Stream, ByVal AtOffset As Integer)
            Dim w As New IO.BinaryWriter(toStream)
            'Figure out offset to write at
            If AtOffset = -1 Then
                ' For -1 the entry goes at the current position, and this seek changes nothing.
                toStream.Seek(toStream.Position, IO.SeekOrigin.Begin)
                _Offset = toStream.Position
            Else
                toStream.Seek(AtOffset, IO.SeekOrigin.Begin)
                _Offset = AtOffset
            End If
            'Write data to stream
            w.Write(ID)
            ' Type is Int16-based, so it is written as 2 bytes, matching the 12-byte layout.
            w.Write(Type)
            w.Write(Count)
            If ValueWithinField Then
                ' Pads with zeros or truncates to exactly 4 bytes.
                ReDim Preserve Value(3)
                w.Write(Value)
            Else
                If ValueOffset = -1 Then
                    ' Placeholder offset until WriteValue appends the value and patches this
                    ' field.
                    w.Write(0)
                Else
                    w.Write(ValueOffset)
                End If
            End If
            w = Nothing
        End Sub

        ''' <summary>
        ''' Writes a directory entry to the specified stream at the current position.
        ''' </summary>
        ''' <param name="toStream"></param>
        ''' <remarks></remarks>
        Public Sub Write(ByVal toStream As IO.Stream)
            Write(toStream, toStream.Position)
        End Sub

        Public Sub WriteValue(ByVal toStream As IO.Stream)
            ' Write already stored inline values, so nothing happens here for them.
            If Not ValueWithinField Then
                Dim w As New IO.BinaryWriter(toStream)
                'Jumpto to valueoffset
                toStream.Position = Offset + 8 'Sizeof(ID) + Sizeof(Type) + Sizeof(Count)
                ' The value goes at the current end. For a 1000-byte stream the field gets 1000
                ' and the bytes occupy 1000 onward.
                w.Write(Convert.ToInt32(toStream.Length))
                toStream.Seek(toStream.Length, IO.SeekOrigin.Begin)
                _ValueOffset = toStream.Position
                toStream.Write(Value, 0, Value.Length)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Represents the TIFF File Header
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure TIFFHeader
        Public ByteOrder As Int16
        Public Identifier As Int16
        Public IFDOffset As Int32

        Public Sub Write(ByVal toStream As IO.Stream)
            ' Always writes the 8-byte header at the start of the stream.
            toStream.Position = 0
            Dim bw As New IO.BinaryWriter(toStream)
            bw.Write(ByteOrder)
            bw.Write(Identifier)
            bw.Write(IFDOffset)
            bw = Nothing
        End Sub

        Public ReadOnly Property IsValid() As Boolean
            Get
                If Identifier = TIFFIdentifier Then Return True Else Return False
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Represents an IDF Entry, one or more of these implement a TIFF's directory
    ''' </summary>
    ''' <remarks></remarks>
    Public Class IFDEntry
        Private _Offset As Integer
        Private _NextIFDOffset As Integer
        Private _DirectoryEntries() As DirectoryEntry

        Public Sub New(ByVal DirectoryEntries() As DirectoryEntry)
            ' -1 means not yet written, so Write appends the IFD at the end of the stream.
            _Offset = -1
            _DirectoryEntries = DirectoryEntries
        End Sub

        Private Sub New(ByVal DirectoryEntries() As DirectoryEntry, ByVal Offset As Integer, ByVal NextIFDOffset As Integer)
            _DirectoryEntries = DirectoryEntries
            _Offset = Offset
            _NextIFDOffset = NextIFDOffset
        End Sub

        ''' <summary>
        ''' Reads an IFD Entry from a given stream
        ''' </summary>
        ''' <param name="Stream"></param>
        ''' <param name="IFDOffset"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FromStream(ByVal Stream As IO.Stream, ByVal IFDOffset As Integer) As IFDEntry
            Dim r As New IO.BinaryReader(Stream)
            Stream.Seek(IFDOffset, IO.SeekOrigin.Begin)
            Dim fields As Int16 = r.ReadInt16()
            'read directory entries
            Dim de(fields - 1) As DirectoryEntry
            For x As Integer = 0 To de.GetUpperBound(0)
                ' Entries follow the 2-byte count at 12 bytes each, so for an IFD at 8, entry 2
                ' starts at 8 + 2 + 24 = 34. The position is set explicitly because reading an
                ' out-of-line value moves the stream.
                Stream.Position = IFDOffset + 2 + (x * DirectoryEntry.FieldSize)
                de(x) = DirectoryEntry.FromStream(Stream)
            Next

            'Read next IFD
            Stream.Position = IFDOffset + 2 + (fields * DirectoryEntry.FieldSize)
            Dim nextIFD As Integer
            ' An IFD that ends exactly at the end of the stream gets a zero next offset written,
            ' so the chain ends there.
            If Stream.Position = Stream.Length Then
                Dim w As New IO.BinaryWriter(Stream)
                w.Write(0)
                nextIFD = 0
            Else
                nextIFD = r.ReadInt32
            End If
            Return New IFDEntry(de, IFDOffset, nextIFD)
        End Function

        Public Shared Function FromStream(ByVal Stream As IO.Stream, ByVal Header As TIFFHeader) As IFDEntry
            Return FromStream(Stream, Header.IFDOffset)
        End Function

        Public Shared Function FromStream(ByVal Stream As IO.Stream) As IFDEntry
            Return FromStream(Stream, Stream.Position)
        End Function

        Public ReadOnly Property Offset() As Integer
            Get
                Return _Offset
            End Get
        End Property

        Public Property NextIFDOffset() As Integer
            Get
                Return _NextIFDOffset
            End Get
            Set(ByVal Value As Integer)
                _NextIFDOffset = Value
            End Set
        End Property

        Public Property DirectoryEntries() As DirectoryEntry()
            Get
                Return _DirectoryEntries
            End Get
            Set(ByVal Value() As DirectoryEntry)
                _DirectoryEntries = Value
            End Set
        End Property

        Public ReadOnly Property DirectoryEntryCount() As Integer
            Get
                Return DirectoryEntries.Length
            End Get
        End Property

        ''' <summary>
        ''' Returns the Field Size of our IDF
        ''' </summary>
        ''' <value>Field Size</value>
        ''' <returns>Size if Count plus twelve times the Number of directory entries</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FieldSize() As Integer
            Get
                ' Two bytes for the count plus 12 per entry, so 2 entries take 26 bytes.
                Return 2 + (DirectoryEntryCount * DirectoryEntry.FieldSize)
            End Get
        End Property

        ''' <summary>
        ''' Returns the offset of the end of our IFD
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property EndOfFieldOffset() As Integer
            Get
                ' This is where the 4-byte next-IFD offset sits. An IFD at 1000 with 2 entries has
                ' it at 1026.
                Return FieldSize + Offset
            End Get
        End Property

        Public Sub Write(ByVal Stream As IO.Stream)
            Dim w As New IO.BinaryWriter(Stream)
            'Figure out offset to write at
            If Offset = -1 Then
                'Append to eom
                Stream.Seek(Stream.Length, IO.SeekOrigin.Begin)
                _Offset = Stream.Position
            Else
                Stream.Seek(Offset, IO.SeekOrigin.Begin)
            End If
            'Write Count to stream
            w.Write(Convert.ToInt16(Me.DirectoryEntryCount))
            'Write DirectoryEntries to stream
            For de As Int32 = 0 To Me.DirectoryEntries.GetUpperBound(0)
                ' Each entry is written at its own Offset, and a new entry's -1 places it right
                ' after the previous one.
                Me.DirectoryEntries(de).Write(Stream, Me.DirectoryEntries(de).Offset)
            Next
            'Write NextIFDOffset to stream
            w.Write(NextIFDOffset)
        End Sub

        ''' <summary>
        ''' Rewrites only the next-IFD offset and leaves the entries untouched. This links a newly
        ''' appended IFD.
        ''' </summary>
        Public Sub WriteIFDOffset(ByVal Stream As IO.Stream)
            Dim w As New IO.BinaryWriter(Stream)
            Stream.Seek(Me.EndOfFieldOffset, IO.SeekOrigin.Begin)
            w.Write(NextIFDOffset)
        End Sub

    End Class

    Public Function ReadIFDEntries() As IFDEntry()
        Dim result() As IFDEntry
        Dim c As Integer = 0
        Dim visitedOffsets As New System.Collections.Generic.List(Of Integer)
        ' Offsets already followed are recorded so that a chain looping back throws instead of
        ' reading forever.
        visitedOffsets.Add(Header.IFDOffset)
        'Read IFDs until NextIFDOffset is 0
        Do While True
            ' Grows by one element per IFD, and the result always holds at least the first IFD.
            ReDim Preserve result(c)
            If c = 0 Then
                'Read first IFD
                result(c) = IFDEntry.FromStream(Data.BaseStream, Header)
            Else
                result(c) = IFDEntry.FromStream(Data.BaseStream, result(c - 1).NextIFDOffset)
            End If
            'EOF?
            If result(c).NextIFDOffset > 0 Then
                If visitedOffsets.Contains(result(c).NextIFDOffset) Then
                    Throw New Exception("Specified stream doesn't contain valid TIFF data.")
                End If
                visitedOffsets.Add(result(c).NextIFDOffset)
                c += 1
            Else
                Exit Do
            End If
        Loop
        Return result
    End Function

    Private Function ReadTIFFHeader() As TIFFHeader
        Dim r As New TIFFHeader
        ' The header is always the first 8 bytes: byte order, identifier and first IFD offset.
        Data.BaseStream.Position = 0
        r.ByteOrder = Data.ReadInt16
        r.Identifier = Data.ReadInt16
        r.IFDOffset = Data.ReadInt32
        Return r
    End Function

End Class
End Namespace
