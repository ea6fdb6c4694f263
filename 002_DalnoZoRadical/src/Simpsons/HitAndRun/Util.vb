' Helpers for one game's executable and settings. The game's executable can be found from a
' registry install path or a file dialog, then checked as an i386 PE image and told apart by
' edition: four bytes are read at fixed positions and compared with known markers. The second
' DetectVersion overload wraps the first and maps its sub-version into a newer enum.
' LoadSimpsonsINI and SaveSimpsonsINI read and write the same '#'-headed key=value layout, so a
' saved file loads back. Fixed name tables for cars, characters and command-line tokens sit at the
' end.
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices

Namespace DalnoZo.Radical.Simpsons.HitAndRun

    Public Module Util

        ''' <summary>
        ''' Editions that DetectVersion can report; the first overload returns only Beta, English,
        ''' International or Unknown, never Demo or BestSellerSeries.
        ''' </summary>
        Public Enum GameVersion
            English
            International
            Demo
            BestSellerSeries
            Beta
            Unknown
        End Enum

        ''' <summary>
        ''' Filled by the second probe of the first DetectVersion; English here is a sub-version
        ''' inside the International result, not the English edition.
        ''' </summary>
        Public Enum GameSubVersionFrenchOrGerman
            French
            German
            English
            Unknown
        End Enum

        ''' <summary>
        ''' Target of the newer overload's mapping, which yields Final, German or Unknown, so
        ''' Spanish never comes from it.
        ''' </summary>
        Public Enum GameSubVersionInternational
            Final
            German
            Spanish
            Unknown
        End Enum

        Public Function GetInstallDirectory() As String
            ' Reads a per-machine default-user registry value; with the key or value absent
            ' GetValue yields the Nothing default, and CStr passes Nothing through, which
            ' BrowseForGame tests for.
            Return CStr(Global.My.Computer.Registry.GetValue("HKEY_USERS\.DEFAULT\Software\Simpsons", "SIMPSONSPATH", Nothing))
        End Function

        ''' <summary>
        ''' Throws for a DLL, a native-subsystem image or a non-i386 machine type.
        ''' GameSubVersionFrenchOrGerman is assigned only when the result is International
        ''' and is left untouched otherwise.
        ''' </summary>
        Public Function DetectVersion(ByVal GameEXEPath As String, ByRef GameSubVersionFrenchOrGerman As GameSubVersionFrenchOrGerman) As GameVersion
            ' The header checks below run before any probing, so a rejected image throws rather
            ' than returning Unknown.
            Dim Exe As New PortableExecutable

            Using FS As New FileStream(GameEXEPath, FileMode.Open, FileAccess.Read)
                Exe.LoadFile(FS)

                If (Exe._Header._Characteristics And PortableExecutable.Header.ImageCharacteristics.Dll) <> 0 Then Throw New Exception("The file is a DLL.")
                If Exe._Header._OptionalHeader.Subsystem = PortableExecutable.Header.WindowsSubsystems.Native Then Throw New Exception("The file is a native Windows process.")
                If Exe._Header.Machine <> PortableExecutable.Header.MachineTypes.i386 Then Throw New Exception("The file is not an i386 executable.")

                Dim Chunk As PortableExecutable.Chunk = Nothing
                ' Looks up a fixed location in the image; the result is relative to the chunk that
                ' holds it, and a Nothing chunk means the location lies in no chunk, so the
                ' edition is Unknown.
                Dim Offset As UInteger = Exe.FindRawDataOffset(&H195BFF, True, Chunk)
                If Chunk Is Nothing Then Return GameVersion.Unknown
                ' Adding the chunk's own file offset turns the chunk-relative value into an
                ' absolute stream position for Seek.
                Offset += Chunk.GetFileOffset()
                FS.Seek(Offset, SeekOrigin.Begin)

                ' BinaryReader reads from the stream's current position, so each Seek above
                ' decides which four bytes are compared; ReadUInt32 is little-endian.
                With New BinaryReader(FS)
                    ' Only these three marker values are recognised; any other four bytes give
                    ' Unknown.
                    Select Case .ReadUInt32()
                        Case &HFADDD83DUI : Return GameVersion.Beta
                        Case &H4B89F00CUI : Return GameVersion.English
                        Case &HC980F363UI
                            ' Reached only for the International marker; a second fixed location
                            ' is probed and the same Chunk variable is overwritten with its chunk.
                            Dim Offset2 As UInteger = Exe.FindRawDataOffset(&H9520, True, Chunk)
                            Offset2 += Chunk.GetFileOffset()
                            FS.Seek(Offset2, SeekOrigin.Begin)
                            Select Case .ReadUInt32()
                                Case &HF982CC98UI : GameSubVersionFrenchOrGerman = GameSubVersionFrenchOrGerman.French
                                Case &HF7E4C528UI : GameSubVersionFrenchOrGerman = GameSubVersionFrenchOrGerman.German
                                Case &HF7E4A528UI : GameSubVersionFrenchOrGerman = GameSubVersionFrenchOrGerman.English
                                Case Else : GameSubVersionFrenchOrGerman = GameSubVersionFrenchOrGerman.Unknown
                            End Select
                            Return GameVersion.International
                        Case Else
                            Return GameVersion.Unknown
                    End Select
                End With
            End Using
        End Function

        ''' <summary>
        ''' The newer edition model: for the International release SubVersion is Final (the French
        ''' probe), German or Unknown, and is left untouched otherwise. With Throw False a file the
        ''' probe rejects gives Unknown instead of an exception.
        ''' </summary>
        Public Function DetectVersion(ByVal GameEXEPath As String, ByRef SubVersion As GameSubVersionInternational, ByVal [Throw] As Boolean) As GameVersion
            ' Starts as Unknown so the mapping below has a defined input.
            Dim OldSubVersion As GameSubVersionFrenchOrGerman = GameSubVersionFrenchOrGerman.Unknown
            Dim Result As GameVersion
            ' The exception filter is checked before unwinding: with Throw True it is false, so
            ' the inner overload's exception reaches the caller unchanged.
            Try
                Result = DetectVersion(GameEXEPath, OldSubVersion)
            Catch ex As Exception When Not [Throw]
                Return GameVersion.Unknown
            End Try
            ' SubVersion is written only for International, matching the inner overload, which
            ' also sets its sub-version only then.
            If Result = GameVersion.International Then
                Select Case OldSubVersion
                    Case GameSubVersionFrenchOrGerman.French : SubVersion = GameSubVersionInternational.Final
                    Case GameSubVersionFrenchOrGerman.German : SubVersion = GameSubVersionInternational.German
                    ' The older English sub-version has no counterpart here, so a file whose
                    ' second probe reads &HF7E4A528 ends as Unknown.
                    Case Else : SubVersion = GameSubVersionInternational.Unknown
                End Select
            End If
            Return Result
        End Function

        ''' <summary>
        ''' The edition's name for messages such as "The {0} is not supported.": "English version".
        ''' </summary>
        Public Function GetVersionName(ByVal Version As GameVersion) As String
            Select Case Version
                Case GameVersion.BestSellerSeries : Return "Best Seller Series version"
                ' Other editions use the enum name as is, so Demo gives "Demo version" and Unknown
                ' gives "Unknown version".
                Case Else : Return Version.ToString() & " version"
            End Select
        End Function

        Public Function IsValidGamePath(ByVal Path As String) As Boolean
            ' Variables like %ProgramFiles% are expanded, then a relative path is resolved against
            ' the current directory; a directory returns False because File.Exists only accepts
            ' files.
            Return File.Exists(IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(Path)))
        End Function

        ''' <summary>
        ''' Returns False on cancel and leaves both ByRef paths unchanged; on success GameEXEPath is
        ''' the chosen file and GamePath its folder.
        ''' </summary>
        Public Function BrowseForGame(ByRef GamePath As String, ByRef GameEXEPath As String, ByVal ApplicationContext As Windows.Forms.ApplicationContext, ByVal Info As AssemblyInfo) As Boolean
            Dim OFD As New Windows.Forms.OpenFileDialog()
            ' Three filter entries; the first matches only the exact file name Simpsons.exe, not a
            ' wildcard.
            OFD.Filter = "The Simpsons Hit & Run Executables|Simpsons.exe|Windows Executables (*.exe)|*.exe|All Files (*.*)|*.*"
            If GameEXEPath IsNot Nothing Then
                ' A previous path seeds the dialog's folder and file name after the same expansion
                ' and resolution as IsValidGamePath.
                OFD.InitialDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(GameEXEPath)))
                OFD.FileName = IO.Path.GetFileName(IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(GameEXEPath)))
            Else
                Dim ShRDir As String
                ShRDir = GetInstallDirectory()
                If ShRDir IsNot Nothing Then
                    OFD.InitialDirectory = ShRDir
                Else
                    ' Fallback when the registry has no install path; this folder is set without
                    ' checking that it exists.
                    OFD.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\Vivendi Universal Games\The Simpsons Hit & Run"
                End If
                OFD.FileName = "Simpsons.exe"
            End If
Jazz:
            ' The label and GoTo form a loop: an invalid choice shows a message and reopens the
            ' dialog until the user cancels or picks an existing file.
            If OFD.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                OFD.Dispose()
                Return False
            ElseIf Not IsValidGamePath(OFD.FileName) Then
                TaskMessage.Show(ApplicationContext, Info, TaskMessage.TaskMessageIcon.Asterisk, TaskMessage.TaskMessageButtons.OK, "Invalid game path.", Nothing, False, False)
                GoTo Jazz
            End If
            GameEXEPath = OFD.FileName
            ' The dialog returns a full path, so GetDirectoryName gives the game's folder.
            GamePath = IO.Path.GetDirectoryName(GameEXEPath)
            OFD.Dispose()
            Return True
        End Function

        ''' <summary>
        ''' Level is zero-based: 0 gives "Level 1" and 6 gives "Level 7", while 7 and above are
        ''' bonus levels counted from zero, so 7 gives "Bonus Game Level 0" and 9 gives "Bonus Game
        ''' Level 2".
        ''' </summary>
        Public Function FormatLevel(ByVal Level As Integer, ByVal ProperCase As Boolean) As String
            If Level >= 7 Then
                Return If(ProperCase, "Bonus Game Level ", "bonus game level ") + (Level - 7).ToString
            Else
                Return If(ProperCase, "Level ", "level ") + (Level + 1).ToString
            End If
        End Function

        ''' <summary>
        ''' Reads lines until ReadLine returns Nothing; blank lines and lines with neither a leading
        ''' '#' nor '=' are ignored.
        ''' </summary>
        Public Sub LoadSimpsonsINI(ByVal INIFile As INIFile, ByVal Reader As StreamReader)
            Dim CurrentSection As INIFile.Section = Nothing
            Do
                Dim Line As String = Reader.ReadLine()
                If Line Is Nothing Then Exit Do
                ' The text after '#' names the section, and later properties go to it until the
                ' next header.
                If Line.StartsWith("#") Then CurrentSection = INIFile.GetSection(Line.Substring(1), True, True)
                ' Splits at the first '=' only, with no trimming, so "a=b=c" gives key "a" and
                ' value "b=c", and " a = b" keeps its spaces.
                Dim Seperator As Integer = Line.IndexOf("="c)
                If Seperator <> -1 Then
                    Dim PropertyKey As String = Line.Substring(0, Seperator)
                    Dim PropertyValue As String = Line.Substring(Seperator + 1)

                    ' A new Property is made for every matching line rather than looked up by key.
                    Dim CurrentProperty As New INIFile.Section.Property(CurrentSection, PropertyKey)
                    CurrentSection.Properties.Add(CurrentProperty)
                    CurrentProperty.Value = PropertyValue
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Writes each section as a '#' header followed by key=value lines in stored order, the
        ''' inverse of LoadSimpsonsINI.
        ''' </summary>
        Public Sub SaveSimpsonsINI(ByVal INIFile As INIFile, ByVal Writer As StreamWriter)
            For Each Section In INIFile.Sections
                Writer.WriteLine("#" + Section.Name)
                For Each [Property] In Section.Properties
                    Writer.WriteLine([Property].Key + "=" + [Property].Value)
                Next
                ' A blank line separates sections but none follows the last; the loader skips
                ' these lines, so they do not change a round trip, and with no sections nothing is
                ' written.
                If Section IsNot INIFile.Sections.Last Then
                    Writer.WriteLine()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Public constant with no reference to it in this module; it is larger than any value in
        ''' CarIndices.
        ''' </summary>
        Public Const UnknownCarIndex As Integer = 96

        ''' <summary>
        ''' Car model names in a fixed order; callers index into it, so reordering changes which
        ''' name an index gives.
        ''' </summary>
        Public ReadOnly CarModels() As String = {"ambul", "apu_v", "atv_v", "bart_v", "bbman_v", "bookb_v", "burnsarm", "burns_v", "carhom_v", "cArmor", "cBlbart", "cBone", "cCellA", "cCellB", "cCellC", "cCellD", "cCola", "cCube", "cCurator", "cDonut", "cDuff", "cFire_v", "cHears", "cKlimo", "cletu_v", "cLimo", "cMilk", "cNerd", "cNonup", "coffin", "comic_v", "compactA", "cPolice", "cSedan", "cVan", "dune_v", "elect_v", "famil_v", "fishtruc", "fone_v", "frink_v", "garbage", "glastruc", "gramp_v", "gramR_v", "hallo", "hbike_v", "homer_v", "honor_v", "huskA", "hype_v", "icecream", "IStruck", "knigh_v", "krust_v", "lisa_v", "marge_v", "minivanA", "moe_v", "mono_v", "mrplo_v", "nuctruck", "oblit_v", "otto_v", "pickupA", "pizza", "plowk_v", "redbrick", "rocke_v", "schoolbu", "scorp_v", "sedanA", "sedanB", "ship", "skinn_v", "smith_v", "snake_v", "sportsA", "sportsB", "SUVA", "taxiA", "tt", "votetruc", "wagonA", "wiggu_v", "willi_v", "witchcar", "zombi_v"}

        ''' <summary>
        ''' Character model names in a fixed order, indexed the same way as CarModels.
        ''' </summary>
        Public ReadOnly CharacterModels() As String = {"apu", "askinner", "a_american", "a_army", "a_besharp", "barney", "bart", "beeman", "brn_unf", "burns", "b_football", "b_hugo", "b_man", "b_military", "b_ninja", "b_tall", "captain", "carl", "cbg", "cletus", "dolph", "eddie", "frink", "gil", "grandpa", "hibbert", "homer", "h_donut", "h_evil", "h_fat", "h_scuzzy", "h_stcrobe", "h_undrwr", "jasper", "jimbo", "kearney", "krusty", "lenny", "lisa", "lou", "louie", "l_cool", "l_florida", "l_jersey", "marge", "milhouse", "moe", "moleman", "m_pink", "m_police", "m_prison", "ned", "nelson", "nriviera", "otto", "patty", "ralph", "selma", "skinner", "smithers", "snake", "teen", "wiggum", "willie", "boy1", "boy2", "boy3", "boy4", "bum", "busm1", "busm2", "busw1", "const1", "const2", "farmr1", "fem1", "fem2", "fem3", "fem4", "girl1", "girl2", "girl3", "girl4", "hooker", "joger1", "joger2", "male1", "male2", "male3", "male4", "male5", "male6", "mobstr", "nuclear", "olady1", "olady2", "olady3", "rednk1", "rednk2", "sail1", "sail2", "sail3", "sail4", "zfem1", "zfem5", "zmale1", "zmale3", "zmale4", "frankenstein", "witch"}

        ''' <summary>
        ''' Ascending values that skip 8, 10, 11, 13 to 15, 17 and 18, and reach no higher than 94.
        ''' </summary>
        Public ReadOnly CarIndices() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 9, 12, 16, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83, 84, 85, 86, 87, 88, 89, 90, 91, 92, 93, 94}

        ''' <summary>
        ''' Upper-case tokens kept as plain strings; this module does no parsing or matching against
        ''' them.
        ''' </summary>
        Public ReadOnly CommandLines() As String = {"RADTUNER", "NOFRUITLESS", "RELEASEPRINT", "AUDIOSPEW", "NOLOADINGSPEW", "FILENOTFOUND", "TOOL", "MEMCARDCHEAT", "LARGEHEAPS", "PROGSCAN", "COINS", "NOTUTORIAL", "WINDOW", "MANUALRESETDAMAGE", "NOPEDS", "SHOWDYNALOAD", "PRINTFRAMERATE", "PRINTLOADTIME", "SHORTDEMO", "NOAVRIL", "PCTEST", "SEQUENTIALDEMO", "RANDOMBUTTONS", "NOHAPTIC", "SKIPMEMCHECK", "LANGUAGE", "NOSPLASH", "DEMOTEST", "PRINTMEMORY", "NOHEAPS", "DETECTLEAKS", "DESIGNER", "FPS", "FEGAGS", "SKIPFE", "SKIPSUNDAY", "NOTRAFFIC", "DEBUGBV", "NOHUD", "SPEEDOMETER", "FEUNJOINED", "PROPSTATS", "ARTSTATS", "SNPROFILER", "FIREWIRE", "HOSTFILES", "CDFILES", "HEAPSTATS", "MEMMONITOR", "SKIPMOVIE", "MUTE", "NODIALOG", "NOEFFECTS", "NOMUSIC"}

    End Module

End Namespace
