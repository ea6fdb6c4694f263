''' <summary>
''' Mounts a temporary folder and then an LSP archive at the same root, and checks case-insensitive
''' lookup, which layer wins, file and folder lookups, a missing file, a virtual mount of a
''' subfolder and a null mount over it.
''' </summary>
Public Class FileSystemTests
    <Fact> Public Sub MountsOverlayReplaceAndIgnoreCase()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Folder, "Sub"))
        File.WriteAllBytes(Path.Combine(Folder, "Sub", "Disk.txt"), {1})
        File.WriteAllBytes(Path.Combine(Folder, "Meta.ini"), {2})
        Using FS As New DalnoZo.FileSystem()
            FS.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Folder, False)
            ' The archive's entries join the folder's: the root lists Copy.bin, Folder and
            ' Meta.ini beside the disk's Sub.
            FS.MountLSPArchive("", False, FileAttributes.Directory, False, LSPArchiveTests.Build(Path.Combine(Folder, "Sub", "Archived.ini")).Root, True, True, False)
            Assert.True(FS.Exists("sub/DISK.TXT", True, False, False, False))
            ' With these flags only files match, so the folder Sub is not found; the next line's
            ' flags find a folder.
            Assert.False(FS.Exists("sub", True, False, False, False))
            Assert.True(FS.Exists("FOLDER", False, True, False, False))
            Assert.Equal({"Copy.bin", "Folder", "Meta.ini", "Sub"}, FS.GetEntries("", False, False))
            ' The archive, mounted later, lies over the folder.
            Assert.Equal(New Byte() {4, 5}, LSPArchiveTests.ReadAll(FS.Open("meta.INI", True, False, False, False)))
            Assert.Equal(New Byte() {1, 2, 3}, LSPArchiveTests.ReadAll(FS.Open("Folder/A.txt", True, False, False, False)))
            Assert.Throws(Of FileNotFoundException)(Function() FS.Open("Sub/Missing.txt", True, False, False, False))
            Using Part As New DalnoZo.FileSystem()
                ' Part mounts FS's SUB folder at its own root, so disk.txt is reached without the
                ' folder prefix.
                Part.MountVirtualDirectory("", True, FileAttributes.Directory, False, FS, "SUB", False)
                Assert.Equal(New Byte() {1}, LSPArchiveTests.ReadAll(Part.Open("disk.txt", True, False, False, False)))
                ' The null mount, added later, lies over the virtual one: the root still exists as
                ' a folder, but Disk.txt is hidden and nothing is listed.
                Part.MountNull("", True, FileAttributes.Directory, False, False)
                Assert.True(Part.Exists("", False, True, False, False))
                Assert.False(Part.Exists("Disk.txt", True, True, False, False))
                Assert.Empty(Part.GetEntries("", False, False))
            End Using
        End Using
        Directory.Delete(Folder, True)
    End Sub
End Class
