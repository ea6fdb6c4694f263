Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport

''' <summary>
''' The language dialog as a host shows it (Initialise, then ShowDialog), over a languages folder made here, and the
''' launcher's built-in resources.
''' </summary>
Public Class SelectLanguageTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets a fresh folder, because xUnit builds one instance per test, and Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "SelectLanguageTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Root)
        ' French.ini maps texts in a [Text] section. Broken.ini has the same line but no [Text]
        ' section, and the tests expect it to be refused.
        File.WriteAllText(Path.Combine(Root, "French.ini"), "[Text]" & vbLf & "Language:=Langue :" & vbLf & "&OK=&Valider")
        File.WriteAllText(Path.Combine(Root, "Broken.ini"), "[Miscellaneous]" & vbLf & "Language:=Langue :")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The selected language is cleared first so one test's choice does not carry into the
        ' next.
        LanguageSelection.SetLanguage(Nothing, Nothing)
        Directory.Delete(Root, True)
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Shows the dialog modally; once shown, Pick gets its list, then OK is clicked. Message boxes that open meanwhile
    ''' are closed and added to Messages.
    ''' </summary>
    Private Shared Function ShowDialog(ByVal Dialog As SelectLanguage, ByVal Pick As Action(Of ComboBox), ByVal Messages As List(Of Form)) As DialogResult
        ' A Windows Forms timer ticks on the UI thread while modal loops run, including those of
        ' message boxes opened inside Pick, so such boxes get closed without blocking the test.
        Using Timer As New Timer With {.Interval = 50}
            AddHandler Timer.Tick, Sub()
                                       ' ToArray takes a snapshot, since closing a form changes
                                       ' Application.OpenForms during the loop.
                                       For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) F IsNot Dialog).ToArray()
                                           Messages.Add(Box)
                                           Box.Close()
                                       Next
                                   End Sub
            Timer.Start()
            ' The dialog has exactly one list and one button, and clicking that button is what
            ' ends ShowDialog with OK.
            AddHandler Dialog.Shown, Sub()
                                         Pick(Dialog.Controls.OfType(Of ComboBox)().Single())
                                         Dialog.Controls.OfType(Of Button)().Single().PerformClick()
                                     End Sub
            Return Dialog.ShowDialog()
        End Using
    End Function
#End Region

    <Fact>
    Public Sub PicksLanguage()
        Using Dialog As New SelectLanguage
            Dialog.Initialise(Root, New Bitmap(64, 64))
            Dim Label As Label = Dialog.Controls.OfType(Of Label)().Single()
            Dim Items As String() = Nothing
            ' Before any pick the label shows the English text, and choosing French relabels it at
            ' once.
            Assert.Equal(DialogResult.OK, ShowDialog(Dialog, Sub(List)
                                                                 Items = List.Items.Cast(Of String)().ToArray()
                                                                 Assert.Equal("Language:", Label.Text)
                                                                 List.SelectedIndex = 2
                                                                 Assert.Equal("Langue :", Label.Text)
                                                             End Sub, New List(Of Form)))
            ' The built-in English comes before the folder's files, Broken included.
            Assert.Equal({"English", "Broken", "French"}, Items)
            Assert.Equal("French", Dialog.Language)
            Assert.Equal(16, Dialog.Icon.Width)
        End Using
        ' French stays in force after the dialog closes: mapped texts are translated and others
        ' pass through unchanged.
        Assert.Equal("&Valider", LanguageLocalisation.ApplyControl("&OK"))
        Assert.Equal("Other", LanguageLocalisation.Apply("Other"))

        ' Shown again, the dialog starts on the language in use; without an image the list takes the picture's place.
        Using Dialog As New SelectLanguage
            Dialog.Initialise(Root, Nothing)
            Dim Picture As PictureBox = Dialog.Controls.OfType(Of PictureBox)().Single()
            Assert.Equal(DialogResult.OK, ShowDialog(Dialog, Sub(List)
                                                                 Assert.Equal(2, List.SelectedIndex)
                                                                 Assert.False(Picture.Visible)
                                                                 Assert.Equal(Picture.Left, List.Left)
                                                                 ' Index 0 picks English, the default, which clears
                                                                 ' the stored language path.
                                                                 List.SelectedIndex = 0
                                                             End Sub, New List(Of Form)))
            Assert.Null(Dialog.Language)
        End Using
        Assert.Null(LanguageSelection.GetLanguagePath())
        Assert.Equal("Language:", LanguageLocalisation.Apply("Language:"))
    End Sub

    <Fact>
    Public Sub RefusesMissingAndBrokenLanguageFiles()
        Dim Messages As New List(Of Form)
        Using Dialog As New SelectLanguage
            Dialog.Initialise(Root, Nothing)
            ' Picking a file that is no language falls back to the default.
            ShowDialog(Dialog, Sub(List)
                                   ' Index 1 is Broken, and the list springs back to English
                                   ' straight away.
                                   List.SelectedIndex = 1
                                   Assert.Equal(0, List.SelectedIndex)
                                   ' A file that does not exist is refused with False.
                                   Assert.False(LanguageSelection.SetLanguage(Path.Combine(Root, "Missing.ini"), Dialog))
                               End Sub, Messages)
            Assert.Null(Dialog.Language)
        End Using
        Assert.Null(LanguageSelection.GetLanguagePath())
        ' Each failure was told to the user.
        Assert.Equal(2, Messages.Count)
    End Sub

    <Fact>
    Public Sub LauncherAuthorHackModGetsBuiltInIcons()
        Using Launcher As New Launcher, FileSystem As New DalnoZo.FileSystem
            ' The root of the virtual file system maps onto the temporary folder, so "Meta.ini"
            ' and "Two.ini" resolve there.
            FileSystem.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Root, False)
            File.WriteAllText(Path.Combine(Root, "Meta.ini"), "[Miscellaneous]" & vbLf & "RequiredLauncher=1.25.2" & vbLf & "Mod=1" & vbLf & "[Author]" & vbLf & "Name=Morgan Tate")
            ' Two.ini is Meta.ini plus a second [Author] section with another name.
            File.WriteAllText(Path.Combine(Root, "Two.ini"), File.ReadAllText(Path.Combine(Root, "Meta.ini")) & vbLf & "[Author]" & vbLf & "Name=Ann")
            ' A hack file with no icons of its own.
            Dim HackPath As String = Path.Combine(Root, "H.lmlh")
            File.WriteAllText(HackPath, "")
            Dim Errors As New List(Of Launcher.ResourceLoadError)
            Launcher.LoadHack("H", HackPath, Errors, Launcher.OldMode.Error, FileSystem, Nothing, "Meta.ini", False, Nothing)
            Launcher.LoadHack("Two", HackPath, Errors, Launcher.OldMode.Error, FileSystem, Nothing, "Two.ini", False, Nothing)
            Assert.Empty(Errors)
            Dim Icons = Launcher.LoadedHacks("H").Mod2.Icons
            ' With Meta.ini the hack gets built-in icons at six sizes, each image as wide as its
            ' key, while with Two.ini it gets none.
            Assert.Equal({16, 24, 32, 48, 64, 256}, Icons.Keys)
            Assert.All(Icons, Sub(Icon) Assert.Equal(Icon.Key, Icon.Value.Image.Width))
            Assert.Empty(Launcher.LoadedHacks("Two").Mod2.Icons)
        End Using
    End Sub
End Class
