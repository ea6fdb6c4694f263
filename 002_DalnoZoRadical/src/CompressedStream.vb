Namespace DalnoZo.Radical
Public Class CompressedStream
    Inherits FixedStream
    ''' <summary>
    ''' Source of the compressed blocks. It is read sequentially from its current position, so it
    ''' must start at the first block header, and nothing else may move it between reads.
    ''' </summary>
    Public Stream As IO.Stream
    ''' <summary>
    ''' Total size of the decoded data. Every block size check is bounded by it, and Length reports
    ''' it.
    ''' </summary>
    Public UncompressedSize As UInt32
    ''' <summary>
    ''' Chooses whether each block header stores its two sizes as 16-bit or 32-bit little-endian
    ''' integers.
    ''' </summary>
    Public _16Bit As Boolean
    ''' <summary>
    ''' When set, a block whose compressed size is zero holds its bytes raw, without any encoding.
    ''' </summary>
    Public SupportUncompressedBlocks As Boolean
    ''' <summary>
    ''' Holds every block decoded so far, in order. Read serves bytes from here, so earlier data is
    ''' never decoded again.
    ''' </summary>
    Public DecompressedStream As IO.MemoryStream
    ''' <summary>
    ''' Count of bytes appended to DecompressedStream. It only grows and is kept at or below
    ''' UncompressedSize.
    ''' </summary>
    Public DecompressedSize As UInt32
    Public Reader As IO.BinaryReader
    Sub New(ByVal Stream As IO.Stream, _
            ByVal UncompressedSize As UInt32, _
            ByVal _16Bit As Boolean, _
            ByVal SupportUncompressedBlocks As Boolean)
        Me.Stream = Stream
        Me.UncompressedSize = UncompressedSize
        Me._16Bit = _16Bit
        Me.SupportUncompressedBlocks = SupportUncompressedBlocks
        ' The capacity is preallocated to the full decoded size, so appending blocks does not make
        ' the buffer regrow.
        DecompressedStream = New IO.MemoryStream(UncompressedSize)
        DecompressedSize = 0
        Reader = New IO.BinaryReader(Stream)
    End Sub
    ''' <summary>
    ''' The decoded buffer is disposed after the base class has closed.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()
        DecompressedStream.Dispose()
    End Sub
    ''' <summary>
    ''' Decodes one block of LZ77-style tokens from InBuffer into OutBuffer until
    ''' DecompressedBlockSize bytes have been produced. Each token starts with a header byte: 1 to
    ''' 15 means that many literal bytes follow, 0 means a long literal run, and 16 or more means a
    ''' copy from earlier output. A length too long for four bits is extended by a run of zero
    ''' bytes, each adding 255, ended by a nonzero byte that is added as is.
    ''' </summary>
    Public Shared Sub DecompressBlock(ByVal InBuffer() As Byte, _
                                      ByVal InBufferOffset As Integer, _
                                      ByVal OutBuffer() As Byte, _
                                      ByVal OutBufferOffset As Integer, _
                                      ByVal DecompressedBlockSize As Integer)

        ' Counts output bytes written in this block. The loop stops on this count, not on the
        ' input length.
        Dim Pos As Integer = 0
        While Pos < DecompressedBlockSize
            Dim HeaderByte As UInt32 = InBuffer(InBufferOffset)
            InBufferOffset += 1
            If HeaderByte <= 15 Then
                If HeaderByte = 0 Then
                    ' Read a string of uncompressed data.
                    If InBuffer(InBufferOffset) = 0 Then
                        ' Each zero byte adds 255 to the run length and is skipped. The first
                        ' nonzero byte ends the length field.
                        Do
                            HeaderByte += 255
                            InBufferOffset += 1
                        Loop While InBuffer(InBufferOffset) = 0
                    End If
                    ' The run length is 255 per zero byte plus this byte, and the 15 bytes copied
                    ' below come on top. So header 0, then 0, then 3 gives 15 + 255 + 3 = 273
                    ' literals.
                    HeaderByte += InBuffer(InBufferOffset)
                    ' Unrolled copy of the first 15 literals, taken from the bytes just after the
                    ' length byte.
                    OutBuffer(OutBufferOffset) = InBuffer(InBufferOffset + 1)
                    Dim InBufferPos As Integer = InBufferOffset + 1
                    OutBuffer(OutBufferOffset + 1) = InBuffer(InBufferPos + 1)
                    Dim OutBufferPos As Integer = OutBufferOffset + 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos + 1) = InBuffer(InBufferPos + 1)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos + 1) = InBuffer(InBufferPos + 1)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos + 1) = InBuffer(InBufferPos + 1)
                    InBufferPos += 1
                    OutBufferPos += 2
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos + 1)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos + 1)
                    InBufferPos += 1
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    InBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos)
                    OutBufferPos += 1
                    OutBuffer(OutBufferPos) = InBuffer(InBufferPos + 1)
                    ' Both offsets now point just past the 15 copied bytes: the output has
                    ' advanced by 15 and the input by 16, counting the length byte.
                    OutBufferOffset = OutBufferPos + 1
                    InBufferOffset = InBufferPos + 2
                    Pos += 15
                End If
                ' Copies the remaining literal bytes. For a short run, the header value 1 to 15 is
                ' the whole count, and the bytes follow the header directly.
                Do
                    OutBufferOffset += 1
                    OutBuffer(OutBufferOffset - 1) = InBuffer(InBufferOffset)
                    InBufferOffset += 1
                    Pos += 1
                    HeaderByte -= 1
                Loop While HeaderByte <> 0
            Else
                ' The low nibble is the copy length. The high nibble is the low four bits of the
                ' back-reference distance.
                Dim NumBytes As UInt32 = HeaderByte Mod 16
                If HeaderByte Mod 16 = 0 Then
                    ' A low nibble of 0 means the length continues in the following bytes,
                    ' starting from a base of 15.
                    Dim ExtraBytes As UInt32 = &HF
                    If InBuffer(InBufferOffset) = 0 Then
                        Do
                            ExtraBytes += 255
                            InBufferOffset += 1
                        Loop While InBuffer(InBufferOffset) = 0
                    End If
                    ' For example, a low nibble of 0 followed by byte 2 gives 15 + 2 = 17 bytes,
                    ' and a zero byte before the 2 would add 255 more.
                    NumBytes += InBuffer(InBufferOffset) + ExtraBytes
                    InBufferOffset += 1
                End If
                Dim NumGroupsOfFour As UInt32 = NumBytes \ 4
                ' The distance is the high nibble combined with the next byte shifted left four
                ' bits, up to 12 bits in all. Header &H35 followed by &H02 gives length 5 and
                ' distance 3 Or 32 = 35, so the copy starts 35 bytes back in the output.
                Dim SourceOffset As Integer = OutBufferOffset - (((HeaderByte \ 16) Or (16 * InBuffer(InBufferOffset))))
                InBufferOffset += 1
                ' Remainder after the whole groups of four, i.e. NumBytes Mod 4. For length 5 it
                ' is 1.
                Dim NumBytesLeft As UInt32 = NumBytes - (4 * (NumBytes \ 4))
                ' Copies four bytes at a time in forward order, and each byte is read after the
                ' previous one is written. A distance shorter than the length therefore repeats
                ' the recent bytes, so distance 1 fills the run with the last byte.
                Do
                    OutBuffer(OutBufferOffset) = OutBuffer(SourceOffset)
                    Dim OutBufferPos As Integer = OutBufferOffset + 1
                    Dim SourcePos As Integer = SourceOffset + 1
                    OutBuffer(OutBufferPos) = OutBuffer(SourcePos)
                    OutBufferPos += 1
                    SourcePos += 1
                    OutBuffer(OutBufferPos) = OutBuffer(SourcePos)
                    OutBufferPos += 1
                    OutBuffer(OutBufferPos) = OutBuffer(SourcePos + 1)
                    OutBufferOffset = OutBufferPos + 1
                    SourceOffset = SourcePos + 2
                    Pos += 4
                    NumGroupsOfFour -= 1
                Loop While NumGroupsOfFour <> 0
                ' Added before the loop, because the loop counts NumBytesLeft down to zero.
                Pos += NumBytesLeft
                While NumBytesLeft <> 0
                    OutBuffer(OutBufferOffset) = OutBuffer(SourceOffset)
                    OutBufferOffset += 1
                    SourceOffset += 1
                    NumBytesLeft -= 1
                End While
            End If
        End While
    End Sub
    Public Overrides ReadOnly Property CanRead() As Boolean
        Get
            Return Stream.CanRead
        End Get
    End Property
    Public Overrides ReadOnly Property CanSeek() As Boolean
        Get
            Return Stream.CanSeek
        End Get
    End Property
    Public Overrides ReadOnly Property CanWrite() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Sub Flush()

    End Sub
    Public Overrides ReadOnly Property Length() As Long
        Get
            Return UncompressedSize
        End Get
    End Property
    Dim _Position As Long
    Public Overrides Property Position() As Long
        Get
            Return _Position
        End Get
        Set(ByVal value As Long)
            _Position = value
        End Set
    End Property
    ''' <summary>
    ''' Decodes further blocks from Stream until at least Length bytes sit in DecompressedStream or
    ''' all of UncompressedSize is decoded. Each block header gives a compressed size, then a
    ''' decoded size. Blocks are appended in order, so decoding always continues from where it
    ''' stopped.
    ''' </summary>
    Public Sub EnsureDecompressed(ByVal Length As Long)
        ' Clamping lets a read past the end stop at the decoded size instead of looking for more
        ' blocks.
        If Length > UncompressedSize Then Length = UncompressedSize
        While DecompressedSize < Length
            Dim CompressedSize As Integer
            Dim DecompressedBlockSize As Integer
            If _16Bit Then
                CompressedSize = Reader.ReadUInt16()
                DecompressedBlockSize = Reader.ReadUInt16()
            Else
                CompressedSize = Reader.ReadUInt32()
                DecompressedBlockSize = Reader.ReadUInt32()
            End If
            ' A block must be nonempty and must fit in the room left, which keeps DecompressedSize
            ' from passing UncompressedSize. A zero size would also keep this loop from advancing.
            If DecompressedBlockSize <= 0 OrElse DecompressedBlockSize > UncompressedSize - DecompressedSize Then
                Throw New IO.InvalidDataException("Invalid decompressed block size.")
            End If
            Dim DecompressedBlock(0 To DecompressedBlockSize - 1) As Byte
            ' A raw block carries its DecompressedBlockSize bytes directly after the header.
            If SupportUncompressedBlocks AndAlso CompressedSize = 0 Then
                DecompressedBlock = Reader.ReadBytes(DecompressedBlockSize)
            Else
                ' On a seekable source, a compressed size larger than the bytes left is rejected
                ' before anything is read.
                If Stream.CanSeek AndAlso CompressedSize > Stream.Length - Stream.Position Then
                    Throw New IO.InvalidDataException("Invalid compressed block size.")
                End If
                Dim CompressedBlock() As Byte = Reader.ReadBytes(CompressedSize)
                DecompressBlock(CompressedBlock, 0, DecompressedBlock, 0, DecompressedBlockSize)
            End If
            ' Appends at the end, because Read moves the memory stream's position.
            DecompressedStream.Seek(0, IO.SeekOrigin.End)
            DecompressedStream.Write(DecompressedBlock, 0, DecompressedBlock.Length)
            DecompressedSize += DecompressedBlock.Length
        End While
    End Sub
    ''' <summary>
    ''' Decodes enough blocks to cover the requested range, then copies from the decoded buffer at
    ''' Position. Near the end, MemoryStream.Read returns fewer than count bytes, and at or past the
    ''' end it returns 0.
    ''' </summary>
    Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        EnsureDecompressed(Position + count)
        DecompressedStream.Seek(Position, IO.SeekOrigin.Begin)
        Dim ReadBytes As Long = DecompressedStream.Read(buffer, offset, count)
        Position += ReadBytes
        Return ReadBytes
    End Function
    ''' <summary>
    ''' Only moves Position and decodes nothing; the next Read decodes up to the new position.
    ''' SeekOrigin.End is measured from UncompressedSize.
    ''' </summary>
    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As System.IO.SeekOrigin) As Long
        Select Case origin
            Case IO.SeekOrigin.Begin
                Me.Position = offset
            Case IO.SeekOrigin.End
                Me.Position = Me.Length + offset
            Case IO.SeekOrigin.Current
                Me.Position += offset
        End Select
        Return Me.Position
    End Function
    Public Overrides Sub SetLength(ByVal value As Long)

    End Sub

    Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)

    End Sub
End Class
End Namespace
