''' <summary>
''' Reads a Windows portable executable (PE32 or PE32+): the file header, the parts of the
''' optional header that callers use, the section table (as Chunks) and, on request, the Win32
''' resource tree.
''' </summary>
Public Class PortableExecutable
#Region "Classes"
    Public Class Header
        Public Enum ImageCharacteristics As UShort
            ExecutableImage = &H2
            Dll = &H2000
        End Enum

        Public Enum WindowsSubsystems As UShort
            Native = 1
            WindowsGUI = 2
            WindowsCUI = 3
        End Enum

        Public Enum MachineTypes As UShort
            i386 = &H14C
            AMD64 = &H8664
        End Enum

        Public Class OptionalHeader
            Public Structure DataDirectory
                Public VirtualAddress As UInteger
                Public Size As UInteger
            End Structure

            Public ImageBase As ULong
            Public MajorSubsystemVersion As UShort
            Public MinorSubsystemVersion As UShort
            Public Subsystem As WindowsSubsystems
            ''' <summary>
            ''' The data directories by index (2 = resources, 9 = TLS, ...).
            ''' </summary>
            Public _DataDirectories() As DataDirectory
        End Class

        Public Machine As MachineTypes
        Public _Characteristics As ImageCharacteristics
        Public _OptionalHeader As New OptionalHeader
    End Class

    ''' <summary>
    ''' A section of the image.
    ''' </summary>
    Public Class Chunk
        Public Name As String
        Public VirtualAddress As UInteger
        Public SizeOfRawData As UInteger
        Public PointerToRawData As UInteger

        ''' <summary>
        ''' Where the section's raw data starts in the file.
        ''' </summary>
        Public Function GetFileOffset() As UInteger
            Return PointerToRawData
        End Function
    End Class

    ''' <summary>
    ''' An entry of the resource tree. At the top level it is a resource type (such as "DATA")
    ''' whose Entries are its resources; a resource has the Data of its first language (its
    ''' Entries are the languages). Name is Nothing when the entry has a numeric ID.
    ''' </summary>
    Public Class Resource
        Public Name As String
        Public ID As UInteger
        Public Entries As New List(Of Resource)
        Public Data() As Byte

        ''' <summary>
        ''' The Name, or "#" and the numeric ID (as "#10").
        ''' </summary>
        Public Overrides Function ToString() As String
            Return If(Name, "#" & ID)
        End Function
    End Class
#End Region
#Region "Properties"
    Public _Header As Header
    Public Chunks As New List(Of Chunk)
#End Region
#Region "Methods"
    ''' <summary>
    ''' Reads the headers and the section table of the image starting at offset 0 of Stream.
    ''' Throws InvalidDataException when it is not a PE file.
    ''' </summary>
    Public Sub LoadFile(ByVal Stream As IO.Stream)
        Dim Reader As New IO.BinaryReader(Stream)
        Stream.Position = 0
        If Reader.ReadUInt16() <> &H5A4D Then Throw New IO.InvalidDataException("The file is not a portable executable.")
        Stream.Position = &H3C
        Stream.Position = Reader.ReadUInt32()
        If Reader.ReadUInt32() <> &H4550 Then Throw New IO.InvalidDataException("The file is not a portable executable.")
        _Header = New Header()
        _Header.Machine = Reader.ReadUInt16()
        Dim SectionCount As Integer = Reader.ReadUInt16()
        Stream.Position += 12
        Dim OptionalHeaderSize As Integer = Reader.ReadUInt16()
        _Header._Characteristics = Reader.ReadUInt16()
        Dim OptionalStart As Long = Stream.Position
        With _Header._OptionalHeader
            Dim PE32Plus As Boolean = Reader.ReadUInt16() = &H20B
            Stream.Position = OptionalStart + If(PE32Plus, 24, 28)
            .ImageBase = If(PE32Plus, Reader.ReadUInt64(), Reader.ReadUInt32())
            Stream.Position = OptionalStart + 48
            .MajorSubsystemVersion = Reader.ReadUInt16()
            .MinorSubsystemVersion = Reader.ReadUInt16()
            Stream.Position = OptionalStart + 68
            .Subsystem = Reader.ReadUInt16()
            Stream.Position = OptionalStart + If(PE32Plus, 108, 92)
            ReDim ._DataDirectories(CInt(Reader.ReadUInt32()) - 1)
            For I As Integer = 0 To ._DataDirectories.Length - 1
                ._DataDirectories(I).VirtualAddress = Reader.ReadUInt32()
                ._DataDirectories(I).Size = Reader.ReadUInt32()
            Next
        End With
        Stream.Position = OptionalStart + OptionalHeaderSize
        Chunks.Clear()
        For I As Integer = 1 To SectionCount
            Dim Chunk As New Chunk()
            Chunk.Name = Text.Encoding.ASCII.GetString(Reader.ReadBytes(8)).TrimEnd(ChrW(0))
            Reader.ReadUInt32() ' VirtualSize
            Chunk.VirtualAddress = Reader.ReadUInt32()
            Chunk.SizeOfRawData = Reader.ReadUInt32()
            Chunk.PointerToRawData = Reader.ReadUInt32()
            Stream.Position += 16
            Chunks.Add(Chunk)
        Next
    End Sub

    ''' <summary>
    ''' The offset of Address inside the raw data of the section that holds it; Chunk is set to
    ''' that section, or to Nothing (and 0 returned) when no section's raw data holds it.
    ''' Address is relative to the image base when Relative is True, else a full virtual address.
    ''' </summary>
    Public Function FindRawDataOffset(ByVal Address As UInteger, ByVal Relative As Boolean, ByRef Chunk As Chunk) As UInteger
        If Not Relative Then Address = CUInt(Address - _Header._OptionalHeader.ImageBase)
        For Each Item As Chunk In Chunks
            If Address >= Item.VirtualAddress AndAlso Address - Item.VirtualAddress < Item.SizeOfRawData Then
                Chunk = Item
                Return Address - Item.VirtualAddress
            End If
        Next
        Chunk = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Reads the Win32 resource tree from Stream (the same file given to LoadFile): the resource
    ''' types, each with its resources (named or numbered) and their data. Empty when the image
    ''' has no resource directory.
    ''' </summary>
    Public Function ReadResources(ByVal Stream As IO.Stream) As List(Of Resource)
        Dim Directories() As Header.OptionalHeader.DataDirectory = _Header._OptionalHeader._DataDirectories
        If Directories.Length <= 2 OrElse Directories(2).Size = 0 Then Return New List(Of Resource)
        Dim Chunk As Chunk = Nothing
        Dim Base As Long = FindRawDataOffset(Directories(2).VirtualAddress, True, Chunk)
        If Chunk Is Nothing Then Throw New IO.InvalidDataException("The resource directory lies outside the sections.")
        Return ReadResourceDirectory(New IO.BinaryReader(Stream), Base + Chunk.GetFileOffset(), 0)
    End Function

    Private Function ReadResourceDirectory(ByVal Reader As IO.BinaryReader, ByVal Base As Long, ByVal Offset As Long) As List(Of Resource)
        Reader.BaseStream.Position = Base + Offset + 12
        Dim Count As Integer = CInt(Reader.ReadUInt16()) + Reader.ReadUInt16()
        Dim Names(Count - 1), Offsets(Count - 1) As UInteger
        For I As Integer = 0 To Count - 1
            Names(I) = Reader.ReadUInt32()
            Offsets(I) = Reader.ReadUInt32()
        Next
        Dim Result As New List(Of Resource)
        For I As Integer = 0 To Count - 1
            Dim Entry As New Resource()
            If (Names(I) And &H80000000UI) <> 0 Then
                Reader.BaseStream.Position = Base + (Names(I) And &H7FFFFFFFUI)
                Entry.Name = Text.Encoding.Unicode.GetString(Reader.ReadBytes(Reader.ReadUInt16() * 2))
            Else
                Entry.ID = Names(I)
            End If
            If (Offsets(I) And &H80000000UI) <> 0 Then
                Entry.Entries = ReadResourceDirectory(Reader, Base, Offsets(I) And &H7FFFFFFFUI)
                ' A resource's entries are its languages: it takes the first one's data.
                If Entry.Entries.Count > 0 AndAlso Entry.Entries(0).Entries.Count = 0 Then Entry.Data = Entry.Entries(0).Data
            Else
                Reader.BaseStream.Position = Base + Offsets(I)
                Dim DataAddress As UInteger = Reader.ReadUInt32()
                Dim Size As Integer = CInt(Reader.ReadUInt32())
                Dim DataChunk As Chunk = Nothing
                Reader.BaseStream.Position = FindRawDataOffset(DataAddress, True, DataChunk)
                If DataChunk Is Nothing Then Throw New IO.InvalidDataException("A resource lies outside the sections.")
                Reader.BaseStream.Position += DataChunk.GetFileOffset()
                Entry.Data = Reader.ReadBytes(Size)
            End If
            Result.Add(Entry)
        Next
        Return Result
    End Function
#End Region
End Class
