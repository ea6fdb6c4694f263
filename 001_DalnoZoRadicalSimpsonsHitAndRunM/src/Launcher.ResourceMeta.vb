Imports System.Text.RegularExpressions

Partial Public Class Launcher
    Implements IDisposable

#Region "Classes"
    Partial Public MustInherit Class Resource
        ''' <summary>
        ''' The Meta.ini "Mod" flag: whether the resource is shown as a mod.
        ''' </summary>
        Public IsMod As Boolean
        ''' <summary>
        ''' The Meta.ini "Unreleased" flag.
        ''' </summary>
        Public Unreleased As Boolean
        Public SupportsEnglish As Boolean
        Public SupportsDemo As Boolean
        Public SupportsInternational As Boolean
        Public SupportsBestSellerSeries As Boolean
        Public DateModified As Date?

        ''' <summary>
        ''' The first internal name, or the name when there is none.
        ''' </summary>
        Public ReadOnly Property InternalName As String
            Get
                If InternalNames.Count > 0 Then Return InternalNames(0)
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' The title from Meta.ini, or the name when there is none.
        ''' </summary>
        Public ReadOnly Property Title As String
            Get
                Return If(Title2, Name)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Title
        End Function

        ''' <summary>
        ''' Loads what mods and hacks share from the Miscellaneous section and the Author and LegacyResource sections.
        ''' Returns False for a disabled resource unless IgnoreDisabled is set.
        ''' </summary>
        Public Overridable Function LoadMeta(ByVal MetaFile As INIFile, ByVal MiscellaneousSection As INIFile.Section, ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean) As Boolean
            Dim Disabled As Boolean
            Dim DisabledProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Disabled", False, False)
            If Not IgnoreDisabled AndAlso DisabledProperty IsNot Nothing AndAlso DisabledProperty.GetValue(Disabled) AndAlso Disabled Then Return False

            LoadTitle(MiscellaneousSection)
            For Each Value As String In GetValues(MiscellaneousSection, "InternalName")
                InternalNames.Add(Value)
            Next

            OnBeforeLoadDescriptions(MiscellaneousSection)
            Dim DescriptionProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Description", False, False)
            Do Until DescriptionProperty Is Nothing
                Descriptions.Add(New Description(GetDescriptionPropertyValue(DescriptionProperty)))
                DescriptionProperty = DescriptionProperty.GetNextDuplicateProperty(False)
            Loop

            ' Authors named in Miscellaneous have only a name. Author sections add a website, notes, groups and
            ' whether they are credited rather than listed.
            AuthorGroups.AddRange(GetValues(MiscellaneousSection, "AuthorGroup"))
            For Each Value As String In GetValues(MiscellaneousSection, "Author")
                AddAuthor(New Author(Me, Nothing, Value, Nothing, Nothing, False))
            Next
            Dim AuthorSection As INIFile.Section = MetaFile.GetSection("Author", False, False)
            Do Until AuthorSection Is Nothing
                Dim NameProperty As INIFile.Section.Property = AuthorSection.GetProperty("Name", False, False)
                If NameProperty Is Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section missing '{1}' property.", "Author", "Name"))
                Dim Credits As Boolean
                Dim CreditsProperty As INIFile.Section.Property = AuthorSection.GetProperty("Credits", False, False)
                If CreditsProperty Is Nothing OrElse Not CreditsProperty.GetValue(Credits) Then Credits = False
                AddAuthor(New Author(Me, GetValues(AuthorSection, "Group"), NameProperty.Value, GetValue(AuthorSection, "Website"), GetValue(AuthorSection, "Notes"), Credits))
                AuthorSection = AuthorSection.GetNextDuplicateSection(False)
            Loop

            Categories.AddRange(GetValues(MiscellaneousSection, "Category"))
            LoadHackNames(MiscellaneousSection)

            Dim UnreleasedProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Unreleased", False, False)
            If UnreleasedProperty Is Nothing OrElse Not UnreleasedProperty.GetValue(Unreleased) Then Unreleased = False

            ' LegacyResource sections describe the resources this one replaces.
            Dim LegacySection As INIFile.Section = MetaFile.GetSection("LegacyResource", False, False)
            Do Until LegacySection Is Nothing
                Dim InternalNameProperty As INIFile.Section.Property = LegacySection.GetProperty("InternalName", False, False)
                If InternalNameProperty Is Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section missing '{1}' property.", "LegacyResource", "InternalName"))
                LegacyResources.Add(New LegacyResource(InternalNameProperty.Value, GetValue(LegacySection, "Title"), GetValue(LegacySection, "Description")))
                LegacyResourceInternalNames.Add(InternalNameProperty.Value)
                LegacySection = LegacySection.GetNextDuplicateSection(False)
            Loop

            Return True
        End Function

        Private Sub AddAuthor(ByVal Author As Author)
            Authors.Add(Author)
            If Author.Credits Then CreditsAuthors.Add(Author) Else NonCreditsAuthors.Add(Author)
        End Sub

        Private Shared Function GetValue(ByVal Section As INIFile.Section, ByVal Key As String) As String
            Dim [Property] As INIFile.Section.Property = Section.GetProperty(Key, False, False)
            Return If([Property] Is Nothing, Nothing, [Property].Value)
        End Function

        ''' <summary>
        ''' The values of a key and its duplicates, in file order.
        ''' </summary>
        Private Shared Function GetValues(ByVal Section As INIFile.Section, ByVal Key As String) As List(Of String)
            Dim Result As New List(Of String)
            Dim [Property] As INIFile.Section.Property = Section.GetProperty(Key, False, False)
            Do Until [Property] Is Nothing
                Result.Add([Property].Value)
                [Property] = [Property].GetNextDuplicateProperty(False)
            Loop
            Return Result
        End Function

        ''' <summary>
        ''' Runs before the descriptions are read.
        ''' </summary>
        Protected Overridable Sub OnBeforeLoadDescriptions(ByVal MiscellaneousSection As INIFile.Section)
        End Sub

        ''' <summary>
        ''' A description is one INI line, so "\n" in it is a line break and "\\" a backslash.
        ''' </summary>
        Protected Overridable Function GetDescriptionPropertyValue(ByVal [Property] As INIFile.Section.Property) As String
            Return Regex.Replace([Property].Value, "\\(.)", Function(Match As Match) If(Match.Groups(1).Value = "n", vbCrLf, Match.Groups(1).Value))
        End Function

        ''' <summary>
        ''' Whether a required hack that names a legacy resource is dropped instead of resolved to the hack replacing it.
        ''' </summary>
        Protected MustOverride Function ShouldIgnoreLegacyModRequire() As Boolean

        Public Sub LoadTitle(ByVal MiscellaneousSection As INIFile.Section)
            Title2 = GetValue(MiscellaneousSection, "Title")
        End Sub

        Public Sub LoadHackNames(ByVal MiscellaneousSection As INIFile.Section)
            RequiredHackNames.Clear()
            OptionalHackNames.Clear()
            RequiredHackNames.AddRange(GetValues(MiscellaneousSection, "RequiredHack"))
            OptionalHackNames.AddRange(GetValues(MiscellaneousSection, "OptionalHack"))
        End Sub

        ''' <summary>
        ''' Fills RequiredHacks from the loaded hacks. A required hack that is missing, or that may not be required by this
        ''' resource, throws; a missing optional one is skipped. A name that only a loaded hack's legacy resources have
        ''' resolves to that hack, unless ShouldIgnoreLegacyModRequire drops it.
        ''' </summary>
        Public Sub ResolveRequiredHacks()
            RequiredHacks.Clear()
            For Each [Optional] As Boolean In {False, True}
                For Each HackName As String In If([Optional], OptionalHackNames, RequiredHackNames)
                    Dim Hack As Hack = Launcher.GetHackFromInternalName(HackName)
                    If Hack Is Nothing Then
                        For Each kvp In Launcher.LoadedHacks
                            If kvp.Value.LegacyResourceInternalNames.Contains(HackName, StringComparer.OrdinalIgnoreCase) Then Hack = kvp.Value
                        Next
                        If Hack IsNot Nothing AndAlso ShouldIgnoreLegacyModRequire() Then Continue For
                    End If
                    If Hack Is Nothing Then
                        If [Optional] Then Continue For
                        Throw New Exception(LanguageLocalisation.ApplyFormat("The required hack '{0}' is not loaded.", HackName))
                    End If
                    If Not Hack.CanBeRequired(Me) Then Throw New Exception(LanguageLocalisation.ApplyFormat("The hack '{0}' cannot be required.", Hack.Title))
                    If Not RequiredHacks.Contains(Hack) Then RequiredHacks.Add(Hack)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Whether the resource itself (CheckSelf) or any hack it requires (CheckRequiredHacks) is unreleased.
        ''' </summary>
        Public Function IsUnreleased(ByVal CheckRequiredHacks As Boolean, ByVal CheckSelf As Boolean) As Boolean
            If CheckSelf AndAlso Unreleased Then Return True
            If CheckRequiredHacks Then
                For Each Hack In RequiredHacks
                    If Hack IsNot Me AndAlso Hack.IsUnreleased(True, True) Then Return True
                Next
            End If
            Return False
        End Function
    End Class

    Partial Public Class [Mod]
        ''' <summary>
        ''' The size in bytes of the mod's files, or of its file when it is compiled or a hack.
        ''' </summary>
        Public Size As Long
        ''' <summary>
        ''' A mod that is enabled whatever the host's IsModEnabledCallback says.
        ''' </summary>
        Public AlwaysEnabled As Boolean
    End Class
#End Region

End Class
