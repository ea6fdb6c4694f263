''' <summary>
''' Checks that INIFile parses, links and saves duplicates, and that a property's GetValue converts
''' its text. Load reads the shared Text with duplicate keys and sections kept. Save writes an
''' INIFile back to a string. Each fact builds its own INIFile or property, so no fact depends on
''' another running first.
''' </summary>
Public Class INIFileTests
    ''' <summary>
    ''' Holds a repeated RequiredHack key, sections named Compile and compile that differ only in
    ''' case, comment lines and a blank line.
    ''' </summary>
    Private Const Text As String = "; head" & vbLf & "[Miscellaneous]" & vbLf & "Title = Mod" & vbLf & "RequiredHack=A" & vbLf & vbLf &
        "; second" & vbLf & "RequiredHack=B" & vbLf & "[Compile]" & vbLf & "X=1" & vbLf & "[compile]" & vbLf & "Y=2" & vbLf

    Private Shared Function Load() As INIFile
        Dim INI As New INIFile()
        INI.Load(New StringReader(Text), INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
        Return INI
    End Function

    Private Shared Function Save(ByVal INI As INIFile, ByVal Decompilable As Boolean) As String
        Dim Writer As New StringWriter()
        INI.Save(Writer, False, False, True, Decompilable, Decompilable, True, True)
        ' Strips carriage returns so the expected text can use bare line feeds whatever line
        ' ending the writer emits.
        Return Writer.ToString().Replace(vbCr, "")
    End Function

    <Fact> Public Sub DuplicatesAreKeptLinkedAndSaved()
        Dim INI As INIFile = Load()
        Dim Miscellaneous As INIFile.Section = INI.GetSection("miscellaneous", False, False)
        Assert.Equal("Mod", Miscellaneous.GetProperty("TITLE", False, False).Value)
        Dim Hack As INIFile.Section.Property = Miscellaneous.GetProperty("RequiredHack", False, False)
        Assert.Equal("B", Hack.GetNextDuplicateProperty(False).Value)
        Assert.Null(Hack.GetNextDuplicateProperty(False).GetNextDuplicateProperty(False))
        Assert.Null(INI.GetSection("Missing", False, False))
        ' Comments and the blank line survive the round trip, and only the spaces around the
        ' equals sign are dropped.
        Assert.Equal(Text.Replace("Title = Mod", "Title=Mod"), Save(INI, True))
        ' A removed section still leads to the next one of its name.
        Dim Compile As INIFile.Section = INI.GetSection("Compile", False, False)
        INI.Sections.Remove(Compile)
        Assert.Equal("Y", Compile.GetNextDuplicateSection(False).Properties(0).Key)
        Assert.Null(Compile.GetNextDuplicateSection(False).GetNextDuplicateSection(False))
        Assert.Equal("[Miscellaneous]|Title=Mod|RequiredHack=A|RequiredHack=B|[compile]|Y=2|", Save(INI, False).Replace(vbLf, "|"))
    End Sub

    <Fact> Public Sub GetValueParsesInvariantAndKeepsTheVariableOnFailure()
        Dim Item As New INIFile.Section.Property(Nothing, "Key")
        Dim Flag As Boolean = True, Number As Integer = 7, Big As Long, Real As Double
        Item.Value = "0" : Assert.True(Item.GetValue(Flag)) : Assert.False(Flag)
        Item.Value = "1.5" : Assert.True(Item.GetValue(Real)) : Assert.Equal(1.5, Real)
        ' The text 1.5 does not parse as an Integer, so Number keeps 7.
        Assert.False(Item.GetValue(Number)) : Assert.Equal(7, Number)
        Assert.False(Item.GetValue(Flag)) : Assert.False(Flag)
        Item.Value = "-12" : Assert.True(Item.GetValue(Big)) : Assert.Equal(-12L, Big)
    End Sub
End Class
