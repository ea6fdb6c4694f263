Public Class FileSystemTests
    <Fact> Public Sub MountsOverlayReplaceAndIgnoreCase()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Folder, "Sub"))
        File.WriteAllBytes(Path.Combine(Folder, "Sub", "Disk.txt"), {1})
        File.WriteAllBytes(Path.Combine(Folder, "Meta.ini"), {2})
        Using FS As New DalnoZo.FileSystem()
            FS.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Folder, False)
            FS.MountLSPArchive("", False, FileAttributes.Directory, False, LSPArchiveTests.Build().Root, True, True, False)
            Assert.True(FS.Exists("sub/DISK.TXT", True, False, False, False))
            Assert.False(FS.Exists("sub", True, False, False, False))
            Assert.True(FS.Exists("FOLDER", False, True, False, False))
            Assert.Equal({"Copy.bin", "Folder", "Meta.ini", "Sub"}, FS.GetEntries("", False, False))
            ' The archive, mounted later, lies over the folder.
            Assert.Equal(New Byte() {4, 5}, LSPArchiveTests.ReadAll(FS.Open("meta.INI", True, False, False, False)))
            Assert.Equal(New Byte() {1, 2, 3}, LSPArchiveTests.ReadAll(FS.Open("Folder/A.txt", True, False, False, False)))
            Assert.Throws(Of FileNotFoundException)(Function() FS.Open("Sub/Missing.txt", True, False, False, False))
            Using Part As New DalnoZo.FileSystem()
                Part.MountVirtualDirectory("", True, FileAttributes.Directory, False, FS, "SUB", False)
                Assert.Equal(New Byte() {1}, LSPArchiveTests.ReadAll(Part.Open("disk.txt", True, False, False, False)))
                Part.MountNull("", True, FileAttributes.Directory, False, False)
                Assert.True(Part.Exists("", False, True, False, False))
                Assert.False(Part.Exists("Disk.txt", True, True, False, False))
                Assert.Empty(Part.GetEntries("", False, False))
            End Using
        End Using
        Directory.Delete(Folder, True)
    End Sub
    <Fact> Public Sub WindowsLibraryResourcesMountAsFolders()
        Dim Builder As New PEBuilder()
        Builder.Resources = New Dictionary(Of String, Dictionary(Of String, Byte())) From {
            {"DATA", New Dictionary(Of String, Byte()) From {{"META.INI", {1, 2}}, {"#10", {3}}}}}
        Dim Library As String = Path.GetTempFileName()
        File.WriteAllBytes(Library, Builder.Build())
        ' As the launcher loads a hack: the library, and its DATA folder as the root of another.
        Using FS As New DalnoZo.FileSystem()
            FS.MountWindowsLibrary("", True, FileAttributes.Directory, False, Library, False)
            Assert.Equal({"DATA"}, FS.GetEntries("", False, False))
            Using Hack As New DalnoZo.FileSystem()
                Hack.MountVirtualDirectory("", True, FileAttributes.Directory, False, FS, "DATA", False)
                Assert.Equal({"#10", "META.INI"}, Hack.GetEntries("", False, False))
                Assert.Equal(New Byte() {1, 2}, LSPArchiveTests.ReadAll(Hack.Open("Meta.ini", True, False, False, False)))
            End Using
        End Using
        File.Delete(Library)
    End Sub
End Class
