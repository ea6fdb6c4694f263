Public Class CompressedStreamTests
    ' A compressed block (short literal, back-reference of 6, long literal of 15 + 1, long
    ' back-reference of 15 + 5 at distance 1) and an uncompressed block, with 16-bit sizes.
    Private Shared Function Compressed() As Byte()
        Dim Block As New List(Of Byte) From {4, 65, 66, 67, 68, &H46, 0, 0, 1}
        Block.AddRange(Enumerable.Range(0, 16).Select(Function(I) CByte(I)))
        Block.AddRange({&H10, 5, 0})
        Dim Data As New List(Of Byte)(BitConverter.GetBytes(CUShort(Block.Count)).Concat(BitConverter.GetBytes(46US)).Concat(Block))
        Data.AddRange({0, 0, 3, 0, 7, 8, 9})
        Return Data.ToArray()
    End Function

    <Fact> Public Sub DecompressesBlocksAndSeeks()
        Dim Expected As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("ABCDABCDAB"))
        Expected.AddRange(Enumerable.Range(0, 16).Select(Function(I) CByte(I)))
        Expected.AddRange(Enumerable.Repeat(CByte(15), 20).Concat({7, 8, 9}))
        Dim Stream As New Radical.CompressedStream(New MemoryStream(Compressed()), 49, True, True)
        Dim Buffer(9) As Byte
        Stream.Seek(-5, SeekOrigin.End)
        Assert.Equal(5, Stream.Read(Buffer, 0, 10))
        Assert.Equal(New Byte() {15, 15, 7, 8, 9}, Buffer.Take(5))
        Stream.Position = 0
        Dim All(48) As Byte
        Assert.Equal(49, Stream.Read(All, 0, 49))
        Assert.Equal(Expected.ToArray(), All)
        ' A block larger than what is left of the stated size is refused.
        Dim Truncated As New Radical.CompressedStream(New MemoryStream(Compressed()), 40, True, True)
        Assert.Throws(Of InvalidDataException)(Function() Truncated.Read(All, 0, 1))
        ' An uncompressed block cut short is not made up with zeros.
        Dim Cut As New Radical.CompressedStream(New MemoryStream(Compressed().Take(Compressed().Length - 1).ToArray()), 49, True, True)
        Assert.Throws(Of EndOfStreamException)(Function() Cut.Read(All, 0, 49))
    End Sub
End Class
