''' <summary>
''' Test helper: builds a small PE32 image (i386 GUI executable by default) with the given
''' sections and, optionally, a Win32 resource directory in an extra ".rsrc" section.
''' Resources: type → (resource name → data); a name starting with "#" is a numeric ID ("#10").
''' </summary>
Public Class PEBuilder
    ''' <summary>
    ''' Defaults to &amp;H102, the PE flags for an executable image on a 32-bit machine, written
    ''' as-is into the file header.
    ''' </summary>
    Public Characteristics As UShort = &H102
    Public SubsystemVersion As New Version(4, 0)
    Public Sections As New List(Of Tuple(Of String, UInteger, Byte())) ' name, RVA, raw data
    ''' <summary>
    ''' Left Nothing, Build writes no .rsrc section and no resource data directory.
    ''' </summary>
    Public Resources As Dictionary(Of String, Dictionary(Of String, Byte()))

    Public Sub AddSection(ByVal Name As String, ByVal RVA As UInteger, ByVal Data As Byte())
        Sections.Add(Tuple.Create(Name, RVA, Data))
    End Sub

    Public Function Build() As Byte()
        ' Build works on a copy so it can run more than once without adding .rsrc to Sections.
        Dim All As New List(Of Tuple(Of String, UInteger, Byte()))(Sections)
        ' The resource section starts at the first 4 KB boundary past every section's end: .text
        ' at &H1000 with 4 bytes ends at &H1004 and rounds up to &H2000. With no sections, the
        ' default &H1000 stays &H1000.
        Dim ResourceRVA As UInteger = (All.Select(Function(S) S.Item2 + CUInt(S.Item3.Length)).DefaultIfEmpty(&H1000UI).Max() + &HFFFUI) And Not &HFFFUI
        If Resources IsNot Nothing Then All.Add(Tuple.Create(".rsrc", ResourceRVA, BuildResources(Resources, ResourceRVA)))
        Dim MS As New MemoryStream(), W As New BinaryWriter(MS)
        ' The DOS part is only the MZ signature and e_lfanew at &H3C, pointing to &H40, where the
        ' PE signature follows at once.
        W.Write(&H5A4DUS) : MS.Position = &H3C : W.Write(&H40)
        ' The COFF header holds the i386 machine, the section count, zeroed time stamp and symbol
        ' fields, and a 224-byte optional header, the PE32 size with 16 data directories.
        W.Write(&H4550) : W.Write(&H14CUS) : W.Write(CUShort(All.Count)) : W.Write(New Byte(11) {}) : W.Write(CUShort(224)) : W.Write(Characteristics)
        Dim OptionalStart As Long = MS.Position
        W.Write(&H10BUS) : MS.Position = OptionalStart + 28 : W.Write(&H400000) : W.Write(&H1000) : W.Write(&H200)
        MS.Position = OptionalStart + 48 : W.Write(CUShort(SubsystemVersion.Major)) : W.Write(CUShort(SubsystemVersion.Minor))
        ' Subsystem 2 is the Windows GUI subsystem, and offset 92 holds the data directory count.
        MS.Position = OptionalStart + 68 : W.Write(2US)
        MS.Position = OptionalStart + 92 : W.Write(16)
        ' Data directory 2, the resource table, gets the RVA and size of .rsrc, which is last in
        ' All because it was appended last.
        If Resources IsNot Nothing Then MS.Position = OptionalStart + 96 + 16 : W.Write(ResourceRVA) : W.Write(All.Last().Item3.Length)
        ' Raw data is packed right after the section table with no file alignment. The optional
        ' header starts at &H58, so with two sections the first byte lands at 88 + 224 + 80 = 392.
        Dim DataPos As Integer = CInt(OptionalStart) + 224 + 40 * All.Count
        For I As Integer = 0 To All.Count - 1
            MS.Position = OptionalStart + 224 + 40 * I
            W.Write(Text.Encoding.ASCII.GetBytes(All(I).Item1.PadRight(8, ChrW(0))))
            W.Write(All(I).Item3.Length) : W.Write(All(I).Item2) : W.Write(All(I).Item3.Length) : W.Write(DataPos)
            MS.Position = DataPos : W.Write(All(I).Item3) : DataPos += All(I).Item3.Length
        Next
        Return MS.ToArray()
    End Function

    ''' <summary>
    ''' The resource tree has fixed regions: root, type directories, one-entry language directories,
    ''' data entries, 4-byte-aligned data, then name strings. For two types and three names of 2, 1
    ''' and 0 bytes, these regions start at 0, 32, 88, 160, 208 and 216.
    ''' </summary>
    Private Shared Function BuildResources(ByVal Resources As Dictionary(Of String, Dictionary(Of String, Byte())), ByVal RVA As UInteger) As Byte()
        Dim NameCount As Integer = Resources.Sum(Function(R) R.Value.Count)
        Dim TypeDir As Integer = 16 + 8 * Resources.Count
        Dim LangDir As Integer = TypeDir + 16 * Resources.Count + 8 * NameCount
        Dim DataEntry As Integer = LangDir + 24 * NameCount
        Dim DataPos As Integer = DataEntry + 16 * NameCount
        Dim StringPos As Integer = DataPos + Resources.Sum(Function(R) R.Value.Sum(Function(D) (D.Value.Length + 3) And Not 3))
        Dim MS As New MemoryStream(), W As New BinaryWriter(MS)
        ' Only the named and ID counts are written, at bytes 12 to 15, which leaves the stream
        ' where the first entry goes.
        Dim WriteDirectory = Sub(ByVal Offset As Integer, ByVal Names As IEnumerable(Of String))
            MS.Position = Offset + 12
            Dim Named As Integer = Names.Count(Function(S) Not S.StartsWith("#"))
            W.Write(CUShort(Named)) : W.Write(CUShort(Names.Count() - Named))
        End Sub
        ' A "#" name becomes its number. Any other name is written as a length-prefixed UTF-16
        ' string with the high bit set on its offset, and the position is restored so the caller's
        ' entry write lands correctly.
        Dim EntryName = Function(ByVal Name As String) As UInteger
            If Name.StartsWith("#") Then Return UInteger.Parse(Name.Substring(1))
            Dim Here As Long = MS.Position
            MS.Position = StringPos : W.Write(CUShort(Name.Length)) : W.Write(Text.Encoding.Unicode.GetBytes(Name))
            Dim Result As UInteger = &H80000000UI Or CUInt(StringPos)
            StringPos = CInt(MS.Position) : MS.Position = Here
            Return Result
        End Function
        WriteDirectory(0, Resources.Keys)
        Dim T As Integer = 0, N As Integer = 0, TypeOffset As Integer = TypeDir
        For Each Type In Resources
            MS.Position = 16 + 8 * T : W.Write(EntryName(Type.Key)) : W.Write(&H80000000UI Or CUInt(TypeOffset))
            WriteDirectory(TypeOffset, Type.Value.Keys)
            Dim I As Integer = 0
            For Each Name In Type.Value
                MS.Position = TypeOffset + 16 + 8 * I : W.Write(EntryName(Name.Key)) : W.Write(&H80000000UI Or CUInt(LangDir + 24 * N))
                ' Each name gets one language entry, 1033, whose offset has no high bit and so
                ' points at a data entry.
                WriteDirectory(LangDir + 24 * N, {"#1033"}) : W.Write(1033) : W.Write(DataEntry + 16 * N)
                ' A data entry holds an RVA, so the section RVA is added to the in-section offset.
                MS.Position = DataEntry + 16 * N : W.Write(RVA + CUInt(DataPos)) : W.Write(Name.Value.Length) : W.Write(0L)
                MS.Position = DataPos : W.Write(Name.Value) : DataPos += (Name.Value.Length + 3) And Not 3
                I += 1 : N += 1
            Next
            TypeOffset += 16 + 8 * Type.Value.Count : T += 1
        Next
        ' This covers the padding after the last blob when no name strings follow it.
        MS.SetLength(Math.Max(MS.Length, StringPos))
        Return MS.ToArray()
    End Function
End Class
