Imports System.IO
Imports System.Text

''' <summary>
''' Translates the launcher's English texts through the language LanguageSelection loaded. Without one, or for a text
''' the language lacks, the English text is kept.
''' </summary>
Public Module LanguageLocalisation
    Private Translations As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Loads a language file: an INI file whose "Text" section has one English text = translation per line; a file
    ''' without that section is no language file. Nothing goes back to English.
    ''' </summary>
    Friend Sub Load(ByVal Path As String)
        If Path Is Nothing Then
            Translations = Nothing
            Return
        End If
        Dim Language As New INIFile
        Using Reader As New StreamReader(Path, Encoding.Default)
            Language.Load(Reader, INIFile.DuplicatePropertyKeyAction.Allow, INIFile.DuplicateSectionNameAction.Allow, False, False, True, False, True, True, True, True)
        End Using
        Dim Result As New Dictionary(Of String, String)
        Dim TextSection As INIFile.Section = Language.GetSection("Text", False, False)
        If TextSection Is Nothing Then Throw New Exception(ApplyFormat("Could not find '{0}' section in '{1}'.", "Text", IO.Path.GetFileName(Path)))
        For Each [Property] As INIFile.Section.Property In TextSection.Properties
            Result([Property].Key) = [Property].Value
        Next
        Translations = Result
    End Sub

    Public Function Apply(ByVal Text As String) As String
        Dim Result As String = Nothing
        If Translations IsNot Nothing AndAlso Text IsNot Nothing AndAlso Translations.TryGetValue(Text, Result) Then Return Result
        Return Text
    End Function

    Public Function ApplyFormat(ByVal Format As String, ByVal ParamArray Args() As Object) As String
        Return String.Format(Apply(Format), Args)
    End Function

    ''' <summary>
    ''' Translates the text of a control, which may hold an "&amp;" before its access key.
    ''' </summary>
    Public Function ApplyControl(ByVal Text As String) As String
        Return Apply(Text)
    End Function
End Module

''' <summary>
''' The language files in a languages folder (Name.ini) and the one in use.
''' </summary>
Public Module LanguageSelection
    Private LanguagePath As String = Nothing

    ''' <summary>
    ''' The file of the language in use, or Nothing for English.
    ''' </summary>
    Public Function GetLanguagePath() As String
        Return LanguagePath
    End Function

    Public Function GetLanguagePath(ByVal LanguagesPath As String, ByVal Language As String) As String
        If Language Is Nothing Then Return Nothing
        Return Path.Combine(LanguagesPath, Language & ".ini")
    End Function

    ''' <summary>
    ''' The name of the language that needs no file.
    ''' </summary>
    Public Function GetDefaultLanguageName(ByVal LanguagesPath As String) As String
        Return "English"
    End Function

    Public Function GetLanguages(ByVal LanguagesPath As String) As IEnumerable(Of String)
        If Not Directory.Exists(LanguagesPath) Then Return New String() {}
        Dim Result As String() = Directory.GetFiles(LanguagesPath, "*.ini")
        Array.Sort(Result, StringComparer.OrdinalIgnoreCase)
        Return Result
    End Function

    ''' <summary>
    ''' Uses the language in the file at Path, or English for Nothing. A file that cannot be read is reported to the
    ''' user and leaves the language as it was.
    ''' </summary>
    Public Function SetLanguage(ByVal Path As String, ByVal Owner As IWin32Window) As Boolean
        Try
            LanguageLocalisation.Load(Path)
        Catch ex As Exception
            MessageBox.Show(Owner, LanguageLocalisation.ApplyFormat("Could not load the language '{0}'. {1}", Path, ex.Message))
            Return False
        End Try
        LanguagePath = Path
        Return True
    End Function
End Module
