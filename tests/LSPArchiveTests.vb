Imports System.Security.Cryptography

Public Class LSPArchiveTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates an empty file; Build overwrites it with two bytes, and Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly MetaPath As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(MetaPath)
    End Sub

    ''' <summary>
    ''' An ICopyable that yields the bytes 7, 8, 9 through both CopyTo and Open; GetSize has to
    ''' agree with those three bytes for the saved length to match.
    ''' </summary>
    Private Class Payload : Implements ICopyable
        Public Sub CopyTo(ByVal Stream As Stream) Implements ICopyable.CopyTo
            Stream.Write({7, 8, 9}, 0, 3)
        End Sub
        Public Function GetSize() As Long Implements ICopyable.GetSize
            Return 3
        End Function
        Public Function Open() As Stream Implements ICopyable.Open
            Return New MemoryStream({7, 8, 9})
        End Function
    End Class

    ''' <summary>
    ''' Disposes the stream it is given and returns the bytes from its current position to the end.
    ''' </summary>
    Friend Shared Function ReadAll(ByVal Stream As Stream) As Byte()
        Using Stream
            Dim Result As New MemoryStream()
            Stream.CopyTo(Result)
            Return Result.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The UTC kind is part of the test: the loaded dates have to keep it, not only the ticks.
    ''' </summary>
    Private Shared ReadOnly Dated As New Date(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc)

    ''' <summary>Folder (hidden, dated) with a.txt (read-only, from a stream), Copy.bin (an ICopyable)
    ''' and Meta.ini (the file MetaPath, written here).</summary>
    Friend Shared Function Build(ByVal MetaPath As String) As LSPArchive
        Dim Archive As New LSPArchive(5, False, False, 0, 512, LSPArchive.NameFormats.None)
        Dim Data As New Releasable(Of Stream)(New MemoryStream({1, 2, 3}))
        ' The True here comes back as the Hidden attribute on the loaded directory.
        Dim Folder As New LSPArchive.DirectoryLSPEntry(Archive, True, Dated, "Folder")
        ' Per the load test, this flag combination comes back as ReadOnly, and the Copy.bin flags
        ' below come back as Hidden and System.
        Folder.Entries.Add(New LSPArchive.FileLSPEntry(Archive, False, True, False, False, Nothing, "a.txt", New StreamStreamable(Data)))
        ' Released right after the entry takes the stream, yet the saved archive still holds
        ' a.txt's bytes 1, 2, 3, so the entry keeps the stream usable on its own.
        Data.Release()
        Archive.Root.Entries.Add(Folder)
        Archive.Root.Entries.Add(New LSPArchive.FileLSPEntry(Archive, True, False, False, True, Nothing, "Copy.bin", New Payload()))
        File.WriteAllBytes(MetaPath, {4, 5})
        ' The file's content is read when the archive is saved, so it has to be written before
        ' Save; Nothing instead of Dated leaves an entry without a date.
        Archive.Root.Entries.Add(New LSPArchive.FileLSPEntry(Archive, False, False, False, False, Dated, "Meta.ini", New StreamableFile(MetaPath)))
        Return Archive
    End Function

    <Fact> Public Sub ArchiveSavesAndLoadsBack()
        Dim Saved As New MemoryStream()
        Using Archive As LSPArchive = Build(MetaPath)
            Archive.Save(Saved)
            ' The size computed before saving equals the exact number of bytes Save wrote.
            Assert.Equal(Archive.GetSize(0), Saved.Length)
        End Using
        Dim Source As New Releasable(Of Stream)(New MemoryStream(Saved.ToArray()))
        Dim Loaded As New LSPArchive()
        Loaded.Load(Source)
        Source.Release()
        ' With these lookup flags the directory named exactly "Folder" is not returned; the next
        ' call, with other flags, finds it even as "FOLDER".
        Assert.Null(LSPUT.FindEntry(Loaded.Root, "Folder", False, True, False))
        Dim Folder = DirectCast(LSPUT.FindEntry(Loaded.Root, "FOLDER", False, False, True), LSPArchive.DirectoryLSPEntry)
        Assert.Equal(FileAttributes.Directory Or FileAttributes.Hidden, Folder.Attributes)
        Assert.Equal(DateTimeKind.Utc, Folder.ModifiedDate.Value.Kind)
        Assert.Equal(Dated, Folder.ModifiedDate.Value)
        Dim A = DirectCast(Folder.Entries.Single(), LSPArchive.FileLSPEntry)
        Assert.Equal(FileAttributes.ReadOnly, A.Attributes)
        Assert.Equal(New Byte() {1, 2, 3}, ReadAll(A.Open()))
        Dim Copy = DirectCast(LSPUT.FindEntry(Loaded.Root, "copy.bin", False, True, True), LSPArchive.FileLSPEntry)
        Assert.Equal(FileAttributes.Hidden Or FileAttributes.System, Copy.Attributes)
        ' Copy.bin was built with Nothing as its date, so none is stored.
        Assert.False(Copy.ModifiedDate.HasValue)
        Assert.Equal(New Byte() {7, 8, 9}, ReadAll(Copy.Open()))
        ' Root entries keep their insertion order (Folder, Copy.bin, Meta.ini), so index 2 is
        ' Meta.ini with the two bytes written in Build.
        Assert.Equal(New Byte() {4, 5}, ReadAll(DirectCast(Loaded.Root.Entries(2), LSPArchive.FileLSPEntry).Open()))
        ' The loaded entries keep the source open after its creator released it, until disposed.
        Loaded.Dispose()
        ' Disposing the archive dropped the last hold on the source, so the MemoryStream is now
        ' disposed.
        Assert.Throws(Of ObjectDisposedException)(Function() Source.Value.Length)
    End Sub

    <Fact> Public Sub SplitSaveMatchesSaveAndLoadsFromTwoStreams()
        Dim Whole As New MemoryStream(), Parts As New MemoryStream(), Output As New MemoryStream()
        Using Archive As LSPArchive = Build(MetaPath)
            Archive.Save(Whole)
            ' With the data placed at position 0, the directory and then the data written
            ' separately reproduce Save byte for byte.
            Archive.SetDataPositions(0)
            Archive.SaveDirectory(Parts)
            Archive.SaveData(Parts)
            ' As the launcher's data 1 layer: inside a larger file, the directory through the cipher
            ' and the data plain after it.
            Output.WriteByte(99)
            Using View As New SubStream(Output)
                Archive.SetDataPositions(View.Position)
                ' The cipher stream is closed before SaveData, so the plain data follows the whole
                ' directory, and View stays usable after the close.
                Using Encrypting As New Encryption.Stream(View, CryptoStreamMode.Write, False)
                    Archive.SaveDirectory(Encrypting)
                End Using
                Archive.SaveData(View)
            End Using
        End Using
        Assert.Equal(Whole.ToArray(), Parts.ToArray())
        ' Output grows by the prefix byte only, so the encrypted directory is as long as the plain
        ' one.
        Assert.Equal(Whole.Length + 1, Output.Length)
        Output.Position = 1
        Dim Data As New Releasable(Of Stream)(New SubStream(Output))
        Using Loaded As New LSPArchive()
            ' The directory is read through the decrypting stream, while file contents come from
            ' Data; UnclosableStream keeps Data's stream open when DirectoryStream is disposed.
            Using DirectoryStream As Stream = New Encryption.Stream(New DalnoZo.BufferedStream(New UnclosableStream(Data.Value), 5), CryptoStreamMode.Read, True)
                Loaded.Load(DirectoryStream, Data)
            End Using
            ' Released after Load; the loaded archive keeps its own hold, so Copy.bin can still be
            ' read.
            Data.Release()
            Dim Copy = DirectCast(LSPUT.FindEntry(Loaded.Root, "Copy.bin", False, True, False), LSPArchive.FileLSPEntry)
            Assert.Equal(New Byte() {7, 8, 9}, ReadAll(Copy.Open()))
        End Using
    End Sub

    <Fact> Public Sub LoadRejectsOtherData()
        ' Sixteen zero bytes are not an archive and must fail with InvalidDataException rather
        ' than any other exception.
        Assert.Throws(Of InvalidDataException)(Sub() Call New LSPArchive().Load(New Releasable(Of Stream)(New MemoryStream(New Byte(15) {}))))
    End Sub
End Class
