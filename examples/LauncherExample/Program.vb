''' <summary>
''' Loads a hacks folder and a mods folder (mod folders and .lmlm files) into a Launcher and prints the load
''' errors, each mod's information and conflicts, and the settings string of the enabled mods. With
''' "-compile Name" it first compiles the mod folder Name to its OutputPath.
''' Usage: LauncherExample.exe HacksFolder ModsFolder [-compile Name]
''' </summary>
Module Program
    ''' <summary>
    ''' Exits with 1 before any loading when the hacks folder or the mods folder is missing from the
    ''' arguments; a third argument without a fourth is accepted and simply ignored.
    ''' </summary>
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 2 Then
            Console.WriteLine("Usage: LauncherExample.exe HacksFolder ModsFolder [-compile Name]")
            Return 1
        End If

        ' The callbacks are set before anything is loaded: every mod is reported as enabled, and
        ' every setting query of each kind is answered with Nothing.
        Using Launcher As New Launcher()
            Launcher.IsModEnabledCallback = Function(M) True
            Launcher.GetModMultipleChoiceSettingCallback = Function(S) Nothing
            Launcher.GetModTickBoxSettingCallback = Function(S) Nothing
            Launcher.GetModNumberSettingCallback = Function(S) Nothing
            Launcher.GetModIntegerSettingCallback = Function(S) Nothing
            Launcher.GetModTextSettingCallback = Function(S) Nothing
            Launcher.GetModColourSettingCallback = Function(S) Nothing

            ' Example: "Hacks Mods -compile Foo" has four arguments and gives "Foo"; "Hacks Mods
            ' -compile" has only three, so CompileName stays Nothing and nothing is compiled.
            Dim CompileName As String = If(Args.Length > 3 AndAlso Args(2) = "-compile", Args(3), Nothing)
            Dim Result As Integer = 0
            Dim Errors As New List(Of Launcher.ResourceLoadError)
            Launcher.LoadHacks(Args(0), Errors, Function(Name) True, Nothing, Launcher.OldMode.Error, Nothing)

            ' Folders come before .lmlm files, and File.Exists is True only for a file, so
            ' Compiled is False for a mod folder and True for an .lmlm file.
            For Each ModPath As String In Directory.GetDirectories(Args(1)).Concat(Directory.GetFiles(Args(1), "*.lmlm"))
                Dim Name As String = Path.GetFileNameWithoutExtension(ModPath)
                Dim Compiled As Boolean = File.Exists(ModPath)
                Try
                    Dim NewMod As New Launcher.Mod(Launcher, Name, ModPath, Nothing, Compiled)
                    ' The name is matched without regard to case and CompileName is cleared on the
                    ' first match, so at most one folder is compiled and the check after the loop
                    ' can tell whether any folder matched.
                    If Not Compiled AndAlso String.Equals(CompileName, Name, StringComparison.OrdinalIgnoreCase) Then
                        CompileName = Nothing
                        NewMod.Load(False, False, Launcher.ScanFilesMode.All)
                        Dim HasOutputPath As Boolean
                        Dim Compilable As Boolean = Util.IsModCompilable(NewMod, HasOutputPath)
                        If Compilable AndAlso HasOutputPath Then
                            Dim Section = NewMod.OnlyCompileSection
                            ' When Compile returns False nothing is printed and Result stays 0.
                            If NewMod.Compile(Section, Function(File, Title) True, Function() True) Then Console.WriteLine("Compiled {0} to {1}", Name, Path.GetFullPath(Path.Combine(ModPath, Section.OutputPath)))
                        Else
                            Console.WriteLine("{0} cannot be compiled: {1}.", Name, If(Compilable, "it has no OutputPath", "it belongs to a hack"))
                            Result = 1
                        End If
                        ' The mod that was loaded for compiling is replaced by a new uncompiled
                        ' one, so the load below runs on an object Load has not yet been called
                        ' on.
                        NewMod = New Launcher.Mod(Launcher, Name, ModPath, Nothing, False)
                    End If
                    ' A mod is kept only when Load returns True; a later mod whose Name is already
                    ' a key is dropped without any error.
                    If NewMod.Load(False, False, Launcher.ScanFilesMode.All) AndAlso Not Launcher.LoadedMods.ContainsKey(NewMod.Name) Then Launcher.LoadedMods.Add(NewMod.Name, NewMod)
                Catch ex As Exception
                    ' Any exception from building, compiling or loading one mod becomes a load
                    ' error and the loop goes on with the next path; this does not change Result.
                    Errors.Add(New Launcher.ResourceLoadError(ex.Message, ModPath))
                End Try
            Next

            ' Still set here only when no mod folder matched the name, which makes the exit code
            ' 1.
            If CompileName IsNot Nothing Then
                Console.WriteLine("No mod folder named {0}.", CompileName)
                Result = 1
            End If
            For Each LoadError In Errors
                Console.WriteLine("Error: {0} ({1})", LoadError.Error, LoadError.Path)
            Next

            Dim Enabled As New List(Of Launcher.Mod)
            For Each Loaded In Launcher.LoadedMods.Values
                Enabled.Add(Loaded)
                Console.WriteLine("== {0} ==", Loaded.Title)
                Console.WriteLine(Util.GetInformation({Loaded}, Launcher, False, False, False, False))
                Dim Conflicts As String = Util.FormatConflicts(Launcher.GetConflictingMods(Loaded))
                If Conflicts <> "" Then Console.WriteLine("Conflicts:" & vbCrLf & Conflicts)
                For Each Unsupported In Launcher.GetUnsupportedMods(Loaded)
                    Console.WriteLine("Does not work with: " & Unsupported.Mod.Title)
                Next
                Console.WriteLine()
            Next

            Console.WriteLine("Settings: " & Launcher.GetModSettings(Enabled, Nothing))
            ' 1 only when compiling was refused or no folder matched; load errors alone still give
            ' 0.
            Return Result
        End Using
    End Function
End Module
