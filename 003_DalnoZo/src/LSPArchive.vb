''' <summary>
''' The launcher's archive (.lmlm): a directory of folders and files followed by the data of every
''' file. Layout, little-endian: "LSPA", Int32 version, then the root's entries as Int32 count and
''' the entries. An entry is Byte kind (0 folder, 1 file), Int32 FileAttributes, Boolean has-date
''' with the date as Int64 (Date.ToBinary) when set, the name as a length-prefixed UTF-8 string;
''' then a folder's entries (count, entries), or a file's Int64 data offset and Int64 data length.
''' The file data follows the directory in directory order.
''' </summary>
Public Class LSPArchive : Implements IDisposable
#Region "Enums"
    Public Enum NameFormats
        None
    End Enum
#End Region
#Region "Variablen"
    Private Const Magic As Integer = &H4150534C
    Private Version As Integer = 5
    Public ReadOnly Root As DirectoryLSPEntry
#End Region
#Region "Constructor"
    Public Sub New()
        Root = New DirectoryLSPEntry(Me, False, Nothing, "")
    End Sub

    ''' <summary>
    ''' Option1 to Option4 and NameFormat are taken from the callers; the layout does not depend
    ''' on them.
    ''' </summary>
    Public Sub New(ByVal Version As Integer, ByVal Option1 As Boolean, ByVal Option2 As Boolean, ByVal Option3 As Integer, ByVal Option4 As Integer, ByVal NameFormat As NameFormats)
        Me.New()
        Me.Version = Version
    End Sub
#End Region
#Region "Methodes"
    Private Shared Iterator Function GetFiles(ByVal Directory As DirectoryLSPEntry) As IEnumerable(Of FileLSPEntry)
        For Each Entry As LSPEntry In Directory.Entries
            If TypeOf Entry Is DirectoryLSPEntry Then
                For Each File As FileLSPEntry In GetFiles(DirectCast(Entry, DirectoryLSPEntry))
                    Yield File
                Next
            Else
                Yield DirectCast(Entry, FileLSPEntry)
            End If
        Next
    End Function

    Private Function GetDirectorySize() As Long
        Using Counter As New IO.MemoryStream()
            SaveDirectory(Counter)
            Return Counter.Length
        End Using
    End Function

    ''' <summary>
    ''' The number of bytes Save writes; the directory and data have the same size wherever the
    ''' archive starts.
    ''' </summary>
    Public Function GetSize(ByVal StartOffset As Long) As Long
        Return GetDirectorySize() + GetFiles(Root).Sum(Function(File) File.GetDataSize())
    End Function

    ''' <summary>
    ''' Gives each file its data offset, for an archive whose directory starts at StartOffset.
    ''' </summary>
    Public Sub SetDataPositions(ByVal StartOffset As Long)
        Dim Position As Long = StartOffset + GetDirectorySize()
        For Each File As FileLSPEntry In GetFiles(Root)
            File.DataPosition = Position
            File.DataLength = File.GetDataSize()
            Position += File.DataLength
        Next
    End Sub

    ''' <summary>
    ''' Writes the directory with the offsets of the last SetDataPositions.
    ''' </summary>
    Public Sub SaveDirectory(ByVal Stream As IO.Stream)
        Using Writer As New IO.BinaryWriter(Stream, Text.Encoding.UTF8, True)
            Writer.Write(Magic)
            Writer.Write(Version)
            Root.WriteEntries(Writer)
        End Using
    End Sub

    Public Sub SaveData(ByVal Stream As IO.Stream)
        For Each File As FileLSPEntry In GetFiles(Root)
            File.WriteData(Stream)
        Next
    End Sub

    ''' <summary>
    ''' Writes the directory and the data; offsets count from where the writing starts.
    ''' </summary>
    Public Sub Save(ByVal Stream As IO.Stream)
        SetDataPositions(0)
        SaveDirectory(Stream)
        SaveData(Stream)
    End Sub

    ''' <summary>
    ''' Loads an archive that starts at the beginning of Stream.Value.
    ''' </summary>
    Public Sub Load(ByVal Stream As Releasable(Of IO.Stream))
        Load(Stream.Value, Stream)
    End Sub

    ''' <summary>
    ''' Reads the directory from DirectoryStream's position; the files' data is read from Data at
    ''' the stored offsets. Each file takes its own reference to Data.
    ''' </summary>
    Public Sub Load(ByVal DirectoryStream As IO.Stream, ByVal Data As Releasable(Of IO.Stream))
        Using Reader As New IO.BinaryReader(DirectoryStream, Text.Encoding.UTF8, True)
            If Reader.ReadInt32() <> Magic Then Throw New IO.InvalidDataException("The data is not an LSP archive.")
            Version = Reader.ReadInt32()
            Root.ReadEntries(Reader, Data)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Root.Dispose()
    End Sub
#End Region

#Region "Entries"
    Public MustInherit Class LSPEntry : Implements IDisposable
        Public ReadOnly Archive As LSPArchive
        Public Name As String
        Public Attributes As IO.FileAttributes
        Public ModifiedDate As Date?

        Protected Sub New(ByVal Archive As LSPArchive, ByVal Attributes As IO.FileAttributes, ByVal ModifiedDate As Date?, ByVal Name As String)
            Me.Archive = Archive
            Me.Attributes = Attributes
            Me.ModifiedDate = ModifiedDate
            Me.Name = Name
        End Sub

        Friend Overridable Sub Write(ByVal Writer As IO.BinaryWriter)
            Writer.Write(CByte(If(TypeOf Me Is DirectoryLSPEntry, 0, 1)))
            Writer.Write(CInt(Attributes))
            Writer.Write(ModifiedDate.HasValue)
            If ModifiedDate.HasValue Then Writer.Write(ModifiedDate.Value.ToBinary())
            Writer.Write(Name)
        End Sub

        Public MustOverride Sub Dispose() Implements IDisposable.Dispose
    End Class

    Public Class DirectoryLSPEntry : Inherits LSPEntry
        Public ReadOnly Entries As New List(Of LSPEntry)

        Public Sub New(ByVal Archive As LSPArchive, ByVal Hidden As Boolean, ByVal ModifiedDate As Date?, ByVal Name As String)
            MyBase.New(Archive, IO.FileAttributes.Directory Or If(Hidden, IO.FileAttributes.Hidden, 0), ModifiedDate, Name)
        End Sub

        Friend Overrides Sub Write(ByVal Writer As IO.BinaryWriter)
            MyBase.Write(Writer)
            WriteEntries(Writer)
        End Sub

        Friend Sub WriteEntries(ByVal Writer As IO.BinaryWriter)
            Writer.Write(Entries.Count)
            For Each Entry As LSPEntry In Entries
                Entry.Write(Writer)
            Next
        End Sub

        Friend Sub ReadEntries(ByVal Reader As IO.BinaryReader, ByVal Data As Releasable(Of IO.Stream))
            For I As Integer = 1 To Reader.ReadInt32()
                Dim IsFile As Boolean = Reader.ReadByte() <> 0
                Dim Attributes As IO.FileAttributes = CType(Reader.ReadInt32(), IO.FileAttributes)
                Dim ModifiedDate As Date? = If(Reader.ReadBoolean(), Date.FromBinary(Reader.ReadInt64()), CType(Nothing, Date?))
                Dim Name As String = Reader.ReadString()
                If IsFile Then
                    Dim Offset As Long = Reader.ReadInt64()
                    Dim Streamable As New StreamStreamable(Data, Offset, Reader.ReadInt64())
                    Entries.Add(New FileLSPEntry(Archive, Attributes, ModifiedDate, Name, Streamable))
                Else
                    Dim Directory As New DirectoryLSPEntry(Archive, (Attributes And IO.FileAttributes.Hidden) <> 0, ModifiedDate, Name)
                    Directory.ReadEntries(Reader, Data)
                    Entries.Add(Directory)
                End If
            Next
        End Sub

        Public Overrides Sub Dispose()
            For Each Entry As LSPEntry In Entries
                Entry.Dispose()
            Next
            Entries.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' A file whose data is an IStreamable, or an ICopyable that writes itself.
    ''' </summary>
    Public Class FileLSPEntry : Inherits LSPEntry
        Private ReadOnly Data As Object
        Friend DataPosition, DataLength As Long

        Public Sub New(ByVal Archive As LSPArchive, ByVal Hidden As Boolean, ByVal [ReadOnly] As Boolean, ByVal Compressed As Boolean, ByVal System As Boolean, ByVal ModifiedDate As Date?, ByVal Name As String, ByVal Data As IStreamable)
            Me.New(Archive, GetAttributes(Hidden, [ReadOnly], Compressed, System), ModifiedDate, Name, Data)
        End Sub

        Public Sub New(ByVal Archive As LSPArchive, ByVal Hidden As Boolean, ByVal [ReadOnly] As Boolean, ByVal Compressed As Boolean, ByVal System As Boolean, ByVal ModifiedDate As Date?, ByVal Name As String, ByVal Data As ICopyable)
            Me.New(Archive, GetAttributes(Hidden, [ReadOnly], Compressed, System), ModifiedDate, Name, Data)
        End Sub

        Friend Sub New(ByVal Archive As LSPArchive, ByVal Attributes As IO.FileAttributes, ByVal ModifiedDate As Date?, ByVal Name As String, ByVal Data As Object)
            MyBase.New(Archive, Attributes, ModifiedDate, Name)
            Me.Data = Data
        End Sub

        Private Shared Function GetAttributes(ByVal Hidden As Boolean, ByVal [ReadOnly] As Boolean, ByVal Compressed As Boolean, ByVal System As Boolean) As IO.FileAttributes
            Return If(Hidden, IO.FileAttributes.Hidden, 0) Or If([ReadOnly], IO.FileAttributes.ReadOnly, 0) Or If(Compressed, IO.FileAttributes.Compressed, 0) Or If(System, IO.FileAttributes.System, 0)
        End Function

        Friend Function GetDataSize() As Long
            Return If(TypeOf Data Is ICopyable, DirectCast(Data, ICopyable).GetSize(), DirectCast(Data, IStreamable).GetSize(False))
        End Function

        Public Function Open() As IO.Stream
            Return If(TypeOf Data Is ICopyable, DirectCast(Data, ICopyable).Open(), DirectCast(Data, IStreamable).Open())
        End Function

        Friend Sub WriteData(ByVal Stream As IO.Stream)
            If TypeOf Data Is ICopyable Then
                DirectCast(Data, ICopyable).CopyTo(Stream)
            Else
                Using Input As IO.Stream = Open()
                    Input.CopyTo(Stream)
                End Using
            End If
        End Sub

        Friend Overrides Sub Write(ByVal Writer As IO.BinaryWriter)
            MyBase.Write(Writer)
            Writer.Write(DataPosition)
            Writer.Write(DataLength)
        End Sub

        Public Overrides Sub Dispose()
            If TypeOf Data Is IDisposable Then DirectCast(Data, IDisposable).Dispose()
        End Sub
    End Class
#End Region
End Class

''' <summary>
''' Helpers for LSPArchive trees.
''' </summary>
Public Module LSPUT
    ''' <summary>
    ''' The entry of that name directly under Root, when it is a file and Files is set or a folder and
    ''' Directories is set; else Nothing.
    ''' </summary>
    Public Function FindEntry(ByVal Root As LSPArchive.DirectoryLSPEntry, ByVal Name As String, ByVal CaseSensitive As Boolean, ByVal Files As Boolean, ByVal Directories As Boolean) As LSPArchive.LSPEntry
        For Each Entry As LSPArchive.LSPEntry In Root.Entries
            If String.Compare(Entry.Name, Name, Not CaseSensitive, Globalization.CultureInfo.InvariantCulture) = 0 AndAlso If(TypeOf Entry Is LSPArchive.DirectoryLSPEntry, Directories, Files) Then Return Entry
        Next
        Return Nothing
    End Function
End Module
