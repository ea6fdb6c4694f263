''' <summary>
''' The test builds an i386 image with one code section and two resource types through PEBuilder,
''' then loads it with PortableExecutable. It checks that types and entries come back in insertion
''' order, named ones as their text and numeric ones as "#n" with the ID parsed. It also checks that
''' each entry's data matches the bytes put in.
''' </summary>
Public Class PortableExecutableTests
    <Fact> Public Sub ReadsResourceTypesNamesAndData()
        Dim Builder As New PEBuilder()
        Builder.AddSection(".text", &H1000, {1, 2, 3, 4})
        Builder.Resources = New Dictionary(Of String, Dictionary(Of String, Byte())) From {
            {"DATA", New Dictionary(Of String, Byte()) From {{"META.INI", {65, 66}}, {"#7", {9}}}},
            {"#10", New Dictionary(Of String, Byte()) From {{"X", {}}}}}
        Dim Stream As New MemoryStream(Builder.Build())
        Dim PE As New PortableExecutable()
        PE.LoadFile(Stream)
        Dim Types As List(Of PortableExecutable.Resource) = PE.ReadResources(Stream)
        Assert.Equal({"DATA", "#10"}, Types.Select(Function(T) T.ToString()))
        Assert.Equal(10UI, Types(1).ID)
        Assert.Equal({"META.INI", "#7"}, Types(0).Entries.Select(Function(N) N.ToString()))
        Assert.Equal(New Byte() {65, 66}, Types(0).Entries(0).Data)
        Assert.Equal(New Byte() {9}, Types(0).Entries(1).Data)
    End Sub
End Class
