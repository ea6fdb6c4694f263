' Holds the data shared by every launcher resource and the build-time helpers of a mod. Resource
' keeps names, descriptions, authors, categories and hack requirements, with case-insensitive
' lookups over those lists. Mod adds flags and settings, plus helpers that a mod build uses in
' sequence: IsNameExcluded decides which files and folders go in, ShouldEncryptFile picks which of
' them to encrypt, and MinifyChunk, RemoveXMLComments and the two Create...Streamable functions
' shrink or serialise content into in-memory streams. Framework references are resolved through
' the owning Launcher, so ResolveRequiredFrameworks only succeeds after that launcher has loaded
' the named frameworks.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports DalnoZo
Imports DalnoZo.Radical
Imports DalnoZo.LSPArchive

Partial Public Class Launcher
    Implements IDisposable

#Region "Classes"
    Partial Public MustInherit Class Resource
        ''' <summary>
        ''' Back-reference to the owning launcher; the Mod code below uses it for framework lookup,
        ''' SupportedExtensions, IsModFileIncluded and ForceEncryption.
        ''' </summary>
        Protected Launcher As Launcher
        Public Name As String
        Public InternalNames As New List(Of String)
        Public LegacyResourceInternalNames As New List(Of String)
        Public Descriptions As New List(Of Description)
        Public AuthorGroups As New List(Of String)
        Public Authors As New List(Of Author)
        Public NonCreditsAuthors As New List(Of Author)
        Public CreditsAuthors As New List(Of Author)
        Public Categories As New List(Of String)
        Public Title2 As String
        Public Path As String
        Public RequiredHackNames As New List(Of String)
        Public OptionalHackNames As New List(Of String)
        Public RequiredHacks As New List(Of Hack)
        Public Tag As Object = Nothing
        Public LegacyResources As New List(Of LegacyResource)
        ''' <summary>
        ''' Author that remembers the resource it came from; Name is passed to the base constructor
        ''' twice, so both name slots there get the same value.
        ''' </summary>
        Public Class Author
            Inherits Launcher.Author
            Public Resource As Resource
            Public Sub New(ByVal Resource As Resource, ByVal Groups As List(Of String), ByVal Name As String, ByVal Website As String, ByVal Notes As String, ByVal Credits As Boolean)
                MyBase.New(Groups, Name, Name, Website, Notes, Credits)
                Me.Resource = Resource
            End Sub
        End Class
        Public Class LegacyResource
            Public InternalName As String
            Public Title As String
            Public Description As String
            Public Sub New(ByVal InternalName As String, ByVal Title As String, ByVal Description As String)
                Me.InternalName = InternalName
                Me.Title = Title
                Me.Description = Description
            End Sub
        End Class
        Public Class Description
            Public Title As String
            Public Text As String
            Public Sub New(ByVal Title As String, ByVal Text As String)
                Me.Title = Title
                Me.Text = Text
            End Sub
            ''' <summary>
            ''' A description with no title: Title is left Nothing.
            ''' </summary>
            Public Sub New(ByVal Text As String)
                Me.New(Nothing, Text)
            End Sub
        End Class
        Public Combined As Boolean
        ''' <summary>
        ''' Title2 starts as Nothing; the name lists start empty and are filled by other code after
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal Launcher As Launcher, ByVal Name As String, ByVal Path As String, ByVal Combined As Boolean)
            Me.Launcher = Launcher
            Me.Name = Name
            Me.Title2 = Nothing
            Me.Path = Path
            Me.Combined = Combined
        End Sub
        ''' <summary>
        ''' Looks in the required list before the optional list, so a name present in both is
        ''' reported as required (Optional = False); both lookups ignore case. When it returns
        ''' False, Optional is left untouched.
        ''' </summary>
        Public Function RequiresHack(ByVal InternalName As String, ByRef [Optional] As Boolean) As Boolean
            If RequiredHackNames.Contains(InternalName, StringComparer.OrdinalIgnoreCase) Then
                [Optional] = False
                Return True
            ElseIf OptionalHackNames.Contains(InternalName, StringComparer.OrdinalIgnoreCase) Then
                [Optional] = True
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Nothing is passed to the ByRef parameter, so VB uses a temporary and the
        ''' optional/required flag is discarded.
        ''' </summary>
        Public Function RequiresHack(ByVal InternalName As String) As Boolean
            Return RequiresHack(InternalName, Nothing)
        End Function
        ''' <summary>
        ''' Overridable hook for derived resources; the base version checks only the hack lists.
        ''' </summary>
        Public Overridable Function RequiresHackOrMod(ByVal InternalName As String, ByRef [Optional] As Boolean) As Boolean
            Return RequiresHack(InternalName, [Optional])
        End Function
        Public Function HasInternalName(ByVal InternalName As String) As Boolean
            Return InternalNames.Contains(InternalName, StringComparer.OrdinalIgnoreCase)
        End Function
    End Class
    Partial Class [Mod]
        Inherits Launcher.Resource
        Implements IDisposable
        Public RequiredLauncher As Version
        Public Main As Boolean
        Public Hack As Hack
        Public Compiled As Boolean
        Public SettingsWidth As Integer?
        Public SettingsHeight As Integer?
        Public Framework As Boolean
        Public ForceOverride As Boolean
        Public IgnoreConflicts As Boolean
        Public DefaultLanguage As String
        Public DefaultLanguageFrench As String
        Public DefaultLanguageGerman As String
        Public DefaultLanguageSpanish As String
        Public Version As String
        Public Hidden As Boolean
        Public Enabled As Boolean
        Public DisableWarning As String
        Public EnableWarning As String
        Public NewestFilePath As String
        Public Exclusive As Boolean
        Public HideFromPlayHistory As Boolean
        Public Edition As String
        Public Setting2 As Boolean
        Public Developer As Boolean
        Public General As Boolean
        Public AppKey As String
        Private disposedValue As Boolean
        Private Shared ReadOnly EncryptionRequiredLauncher As Version = New Version(1, 22, 2)
        <Runtime.InteropServices.DllImport("shell32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto)>
        Public Shared Function ExtractIconEx(ByVal szFileName As String, ByVal nIconIndex As Integer, ByVal phiconLarge() As IntPtr, ByVal phiconSmall() As IntPtr, ByVal nIcons As UInteger) As UInteger
        End Function
        <Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
        End Function
        ''' <summary>
        ''' Joins each step's ToString output in order and always ends with the terminator "End|",
        ''' so an empty sequence yields just "End|".
        ''' </summary>
        Public Shared Function MountStepsToString(ByVal MountSteps As IEnumerable(Of MountStep)) As String
            Dim Result As String = ""
            For Each MountStep In MountSteps
                Result &= MountStep.ToString
            Next
            Result &= "End|"
            Return Result
        End Function
        ''' <summary>
        ''' ForceOverride implies ignoring conflicts even when IgnoreConflicts is False.
        ''' </summary>
        Public Function ShouldIgnoreConflicts() As Boolean
            If ForceOverride Then
                Return True
            ElseIf IgnoreConflicts Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' The first compile section is treated as the main one, so CompileSections must hold at
        ''' least one entry.
        ''' </summary>
        Public ReadOnly Property MainCompileSection As CompileSection
            Get
                Return CompileSections(0)
            End Get
        End Property
        Public ReadOnly Property OnlyCompileSection As CompileSection
            Get
                ' More than one section is unexpected here; the break only stops an attached
                ' debugger, and the first section is still returned.
                If CompileSections.Count > 1 Then System.Diagnostics.Debugger.Break()
                Return CompileSections(0)
            End Get
        End Property
        ''' <summary>
        ''' A Nothing name is keyed as "", so the unnamed page and a page named "" share one slot; a
        ''' page created for Nothing keeps Name = Nothing while being stored under "".
        ''' </summary>
        Public Function GetSettingPage(ByVal Name As String, ByVal Create As Boolean) As SettingPage
            Dim Result As SettingPage = Nothing
            If SettingPages.TryGetValue(If(Name, ""), Result) Then
                Return Result
            ElseIf Create Then
                Result = New SettingPage(Name)
                SettingPages.Add(If(Name, ""), Result)
                Return Result
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Returns the first page in the collection's order, or creates the unnamed page under key
        ''' "" when there are none and Create is set.
        ''' </summary>
        Public Function GetFirstSettingPage(ByVal Create As Boolean) As SettingPage
            If SettingPages.Count > 0 Then
                Return SettingPages.Values(0)
            ElseIf Create Then
                Dim Result As New SettingPage(Nothing)
                SettingPages.Add("", Result)
                Return Result
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' True as soon as one page is visible; pages that exist but are all hidden give False.
        ''' </summary>
        Public Function HasSettings() As Boolean
            For Each Page In SettingPages
                If Page.Value.IsVisible Then Return True
            Next
            Return False
        End Function
        Public Function HasSettingsPages() As Boolean
            ' A single unnamed page, like the one GetFirstSettingPage creates, counts as no
            ' separate pages; a second page or a name on the only page makes this True.
            Return SettingPages.Count > 1 OrElse SettingPages.Values(0).Name IsNot Nothing
        End Function
        ''' <summary>
        ''' Required names that the launcher cannot find abort with an exception, while missing
        ''' optional ones are skipped silently. Both kinds end up in the same RequiredFrameworks
        ''' list.
        ''' </summary>
        Public Sub ResolveRequiredFrameworks()
            For Each FrameworkName In RequiredFrameworkNames
                Dim Framework = Launcher.GetFrameworkFromInternalName(FrameworkName, Nothing)
                If Framework IsNot Nothing Then
                    Me.RequiredFrameworks.Add(Framework)
                Else
                    Throw New Exception(LanguageLocalisation.ApplyFormat("The required framework '{0}' is not loaded.", FrameworkName))
                End If
            Next
            For Each FrameworkName In OptionalFrameworkNames
                Dim Framework = Launcher.GetFrameworkFromInternalName(FrameworkName, Nothing)
                If Framework IsNot Nothing Then
                    Me.RequiredFrameworks.Add(Framework)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Case-insensitive, and it makes no difference whether the framework is required or
        ''' optional.
        ''' </summary>
        Public Function RequiresFramework(ByVal Name As String) As Boolean
            Return RequiredFrameworkNames.Contains(Name, StringComparer.OrdinalIgnoreCase) OrElse OptionalFrameworkNames.Contains(Name, StringComparer.OrdinalIgnoreCase)
        End Function
        ''' <summary>
        ''' Compares with invariant culture, ignoring case, and searches only Authors, not
        ''' NonCreditsAuthors or CreditsAuthors.
        ''' </summary>
        Public Function HasAuthor(ByVal Name As String) As Boolean
            For Each Author In Authors
                If String.Compare(Author.Name, Name, True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return True
            Next
            Return False
        End Function
        Public Function IsNameExcluded(ByVal Name As String, ByVal File As Boolean, ByVal Directory As Directory, ByVal HasCustomTextFolder As Boolean, ByVal CompileSection As CompileSection) As Boolean
            Return IsNameExcluded(Name, File, Directory, HasCustomTextFolder, CompileSection.FileNameRules, CompileSection.FolderNameRules, CompileSection.Decompilable)
        End Function
        ''' <summary>
        ''' Returns True when the entry must be left out of the build. Rules are checked from last
        ''' to first, so later rules override earlier ones. Example: with rules "*.txt" (exclude)
        ''' then "readme.txt" (include), "ReadMe.txt" matches the second rule first after
        ''' lowercasing and is kept. Unmatched names fall through to the per-directory defaults
        ''' below.
        ''' </summary>
        Public Function IsNameExcluded(ByVal Name As String, ByVal File As Boolean, ByVal Directory As Directory, ByVal HasCustomTextFolder As Boolean, ByVal FileNameRules As List(Of NameRule), ByVal FolderNameRules As List(Of NameRule), ByVal Decompilable As Boolean) As Boolean
            Dim NameRules = If(File, FileNameRules, FolderNameRules)
            Select Case Directory
                Case Directory.CustomFiles, Directory.AdditionalFiles, Directory.Resources
                    'These custom files must can be excluded without decompiling the file or setting "Decompilable".
                    For i = NameRules.Count To 1 Step -1
                        If Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like NameRules(i - 1).Name.ToLower(Globalization.CultureInfo.InvariantCulture) Then
                            Return NameRules(i - 1).Exclude
                        End If
                    Next
                    If Not Decompilable AndAlso File Then
                        If Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.lua" OrElse Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.rms" OrElse
                           Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.rsd" OrElse Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.rmv" OrElse
                           Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.spt" OrElse Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.typ" OrElse
                           Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.con" OrElse Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.mfk" OrElse
                           Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.cho" OrElse Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.p3d" OrElse
                           Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*.rcf" Then Return False
                        ' Each supported extension is lowercased and matched as a suffix pattern
                        ' against the lowercased name.
                        For Each Extension In Launcher.SupportedExtensions
                            If Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like "*" & Extension.ToLowerInvariant Then Return False
                        Next
                        Return True
                    End If
                Case Directory.Root
                    ' Launcher-recognised files and folders are always kept here, before any rule
                    ' is consulted. CustomText.ini is kept this way only when no CustomText folder
                    ' exists.
                    If File Then
                        If String.Compare(Name, "Meta.ini", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                        If Launcher.IsModFileIncluded(Name, True) Then Return False
                        If String.Compare(Name, "CustomHeadlights.ini", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                        If String.Compare(Name, "3DPhoneBoothPreviewSupport.ini", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                        If String.Compare(Name, "DiscordRichPresence.ini", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                        If Not HasCustomTextFolder AndAlso String.Compare(Name, "CustomText.ini", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                        If String.Compare(Name, "Multiplayer.xml", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                    Else
                        If Launcher.IsModFileIncluded(Name, False) Then Return False
                        If String.Compare(Name, "Resources", True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return False
                    End If
                    If Decompilable Then
                        For i = NameRules.Count To 1 Step -1
                            If Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like NameRules(i - 1).Name.ToLower(Globalization.CultureInfo.InvariantCulture) Then
                                Return NameRules(i - 1).Exclude
                            End If
                        Next
                    Else
                        Return True 'Decompiling the file is required for these rules to work.
                    End If
                Case Directory.Icons
                    If Decompilable Then Return False
                    ' The suffix test is case-sensitive and the stem must be numeric, so "12.png"
                    ' is kept while "12.PNG", "icon.png" and any folder are excluded.
                    If File AndAlso Name.EndsWith(".png", StringComparison.InvariantCulture) AndAlso IsNumeric(Name.Substring(0, Name.Length - 4)) Then Return False
                    Return True 'Only icons that are already in a compiled state will be placed in the launcher.
                Case Directory.CustomText
                    If Decompilable Then
                        'Since the value "Unspecified" is used, it's not apparent that the setting is excluded if this rule wouldn't be specified. So this has to be false.
                    Else
                        If File AndAlso Name.EndsWith(".ini", StringComparison.InvariantCulture) Then Return False 'Otherwise we check the rules and if they aren't there than don't include "Unspecified" files. This will be translated to the default value "Decompilable = True".
                        Return True 'Only allow ini files otherwise this will decompile.
                    End If
            End Select
            ' Directories not listed above, and cases with no decision, are kept.
            Return False
        End Function
        ''' <summary>
        ''' Takes the final path component as the entry name and delegates to the overload that
        ''' accepts an explicit name.
        ''' </summary>
        Private Function AddEntry(ByVal Parent As DirectoryLSPEntry, ByVal EncryptedParent As DirectoryLSPEntry, ByVal Path As String, ByVal Directory As Directory, ByVal CustomFilesPath As String, ByVal HasCustomTextFolder As Boolean, ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean)) As Boolean
            Dim Name As String = IO.Path.GetFileName(Path)
            Return AddEntry(Parent, EncryptedParent, Path, Name, Directory, CustomFilesPath, HasCustomTextFolder, CompileSection, BeforeLoadCallback)
        End Function
        ''' <summary>
        ''' Recursively removes History chunks at any depth and reports whether anything was
        ''' removed. The index advances only when a child is kept, because RemoveAt shifts the next
        ''' child into the same slot. Children of a removed History chunk are not visited.
        ''' </summary>
        Private Function MinifyChunk(ByVal Chunk As P3D.Chunk) As Boolean
            Dim Result As Boolean = False
            Dim i As Integer = 0
            Do While i < Chunk.Children.Count
                If Chunk.Children(i)._Identifier = P3D.Chunk.Identifier.History Then
                    Chunk.Children.RemoveAt(i)
                    Result = True
                Else
                    If MinifyChunk(Chunk.Children(i)) Then Result = True
                    i += 1
                End If
            Loop
            Return Result
        End Function
        Private Function CreateINIFileStreamable(ByVal INI As INIFile, ByVal CompileSection As CompileSection) As StreamStreamable
            Dim Result As StreamStreamable
            Using Writer As New StringWriter
                If CompileSection.Decompilable Then
                    INI.Save(Writer, False, False, True, True, True, True, True)
                Else
                    INI.Save(Writer, False, False, True, False, False, True, True)
                End If
                Dim IsUnicode As Boolean = False
                Dim Contents As String = Writer.ToString
                For Each Character In Contents
                    If AscW(Character) > 127 Then
                        IsUnicode = True
                        Exit For
                    End If
                Next
                Dim Data As New MemoryStream
                ' The BinaryWriter is not disposed, because disposing it would also close Data,
                ' which the streamable still needs.
                Dim DataWriter As New BinaryWriter(Data)
                If IsUnicode Then
                    DataWriter.Write(CByte(255))
                    DataWriter.Write(CByte(254))
                    DataWriter.Write(Encoding.Unicode.GetBytes(Contents))
                Else
                    DataWriter.Write(Encoding.ASCII.GetBytes(Contents))
                End If
                ' Data is handed to the streamable through a Releasable wrapper, and Release is
                ' called right after the StreamStreamable is built.
                Dim DataReleasable As New Releasable(Of Stream)(Data)
                Result = New StreamStreamable(DataReleasable)
                DataReleasable.Release()
            End Using
            Return Result
        End Function
        Private Function CreateXMLDocumentStreamable(ByVal Document As XmlDocument) As StreamStreamable
            Dim Result As StreamStreamable
            Dim Data As New MemoryStream
            ' No newlines and no XML declaration, so the document is written as compactly as the
            ' writer allows.
            Dim WriterSettings As New XmlWriterSettings
            WriterSettings.NewLineChars = ""
            WriterSettings.NewLineHandling = NewLineHandling.None
            WriterSettings.OmitXmlDeclaration = True
            ' Disposing the XmlWriter flushes it, so Data is complete before it is wrapped. By
            ' default the writer does not close Data.
            Using Writer = XmlWriter.Create(Data, WriterSettings)
                Document.Save(Writer)
            End Using
            Dim DataReleasable As New Releasable(Of Stream)(Data)
            Result = New StreamStreamable(DataReleasable)
            DataReleasable.Release()
            Return Result
        End Function
        ''' <summary>
        ''' Encryption is off unless the launcher forces it or the section enables it. A configured
        ''' maximum size then encrypts every file at or below that size, whatever its name. Example:
        ''' with a maximum of 1000, an 800-byte file is encrypted. Larger files go through the name
        ''' rules, last to first, with the Exclude flag inverted; a name no rule matches is not
        ''' encrypted.
        ''' </summary>
        Private Function ShouldEncryptFile(ByVal CompileSection As CompileSection, ByVal Name As String, ByVal Directory As Directory, ByVal Size As Long) As Boolean
            If Not Launcher.ForceEncryption AndAlso Not CompileSection.Encryption Then
                Return False
            ElseIf CompileSection.EncryptionMaximumSize.HasValue AndAlso Size <= CompileSection.EncryptionMaximumSize.Value Then
                Return True
            Else
                For i = CompileSection.EncryptionNameRules.Count To 1 Step -1
                    If Name.ToLower(Globalization.CultureInfo.InvariantCulture) Like CompileSection.EncryptionNameRules(i - 1).Name.ToLower(Globalization.CultureInfo.InvariantCulture) Then
                        Return Not CompileSection.EncryptionNameRules(i - 1).Exclude
                    End If
                Next
                Return False
            End If
        End Function
        ''' <summary>
        ''' The break only fires when this is called on a comment node itself. Comment children are
        ''' removed at every depth, and the index advances only for kept nodes because RemoveChild
        ''' shifts the following sibling down.
        ''' </summary>
        Private Shared Sub RemoveXMLComments(ByVal Node As XmlNode)
            If Node.NodeType = XmlNodeType.Comment Then System.Diagnostics.Debugger.Break()
            Dim i As Integer = 0
            Do While i < Node.ChildNodes.Count
                Dim Child As XmlNode = Node.ChildNodes(i)
                If Child.NodeType = XmlNodeType.Comment Then
                    Node.RemoveChild(Child)
                Else
                    RemoveXMLComments(Child)
                    i += 1
                End If
            Loop
        End Sub
    End Class
#End Region
End Class
