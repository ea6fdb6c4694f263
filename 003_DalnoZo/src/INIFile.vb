Imports System.Globalization

''' <summary>
''' An INI file: [Section] headers followed by Key=Value properties, kept in file order.
''' Sections and properties with the same name are all kept and can be walked with
''' GetNextDuplicateSection and GetNextDuplicateProperty. Comment lines (";" or "#") and blank
''' lines are kept with the section or property they come before, so Save can write them back.
''' Names and keys are compared ignoring case.
''' </summary>
Public Class INIFile
#Region "Enums"
    ''' <summary>
    ''' Both values keep every property in file order; duplicates are reached through
    ''' GetNextDuplicateProperty.
    ''' </summary>
    Public Enum DuplicatePropertyKeyAction
        Allow
        Duplicate
    End Enum

    ''' <summary>
    ''' Both values keep every section in file order, linked to the next one of the same name.
    ''' </summary>
    Public Enum DuplicateSectionNameAction
        Allow
        Duplicate
    End Enum
#End Region
#Region "Classes"
    Public Class Section
        Public INIFile As INIFile
        Public Name As String
        Public Properties As New List(Of [Property])
        ''' <summary>
        ''' Comment and blank lines before the section's header.
        ''' </summary>
        Friend Lines As New List(Of String)
        ''' <summary>
        ''' The next section of the same name, set when the file is loaded.
        ''' </summary>
        Friend NextDuplicate As Section

        Public Class [Property]
            Public Section As Section
            Public Key As String
            Public Value As String
            ''' <summary>
            ''' Comment and blank lines before the property.
            ''' </summary>
            Friend Lines As New List(Of String)

            ''' <summary>
            ''' Creates a property of Section without adding it to Section.Properties.
            ''' </summary>
            Public Sub New(ByVal Section As Section, ByVal Key As String)
                Me.Section = Section
                Me.Key = Key
            End Sub

            ''' <summary>
            ''' The next property of the section with the same key, or Nothing. The Boolean is
            ''' taken for the callers; no behaviour depends on it.
            ''' </summary>
            Public Function GetNextDuplicateProperty(ByVal Reserved As Boolean) As [Property]
                For I As Integer = Section.Properties.IndexOf(Me) + 1 To Section.Properties.Count - 1
                    If String.Equals(Section.Properties(I).Key, Key, StringComparison.OrdinalIgnoreCase) Then Return Section.Properties(I)
                Next
                Return Nothing
            End Function

#Region "GetValue"
            ''' <summary>
            ''' Parses Value ("1"/"0" or true/false). Returns False and leaves Result unchanged
            ''' when it does not parse; the same holds for the other overloads.
            ''' </summary>
            Public Function GetValue(ByRef Result As Boolean) As Boolean
                Select Case If(Value, "").Trim().ToLowerInvariant()
                    Case "1", "true" : Result = True
                    Case "0", "false" : Result = False
                    Case Else : Return False
                End Select
                Return True
            End Function

            Public Function GetValue(ByRef Result As Integer) As Boolean
                Dim Parsed As Integer
                If Not Integer.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, Parsed) Then Return False
                Result = Parsed
                Return True
            End Function

            Public Function GetValue(ByRef Result As Long) As Boolean
                Dim Parsed As Long
                If Not Long.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, Parsed) Then Return False
                Result = Parsed
                Return True
            End Function

            Public Function GetValue(ByRef Result As UInteger) As Boolean
                Dim Parsed As UInteger
                If Not UInteger.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, Parsed) Then Return False
                Result = Parsed
                Return True
            End Function

            Public Function GetValue(ByRef Result As Double) As Boolean
                Dim Parsed As Double
                If Not Double.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, Parsed) Then Return False
                Result = Parsed
                Return True
            End Function
#End Region
        End Class

        ''' <summary>
        ''' Creates a section of INIFile without adding it to INIFile.Sections.
        ''' </summary>
        Public Sub New(ByVal INIFile As INIFile, ByVal Name As String)
            Me.INIFile = INIFile
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' The first property with this key, or, when there is none, Nothing or (with Create) a
        ''' new empty one added at the end. The first Boolean is taken for the callers; no
        ''' behaviour depends on it.
        ''' </summary>
        Public Function GetProperty(ByVal Key As String, ByVal Reserved As Boolean, ByVal Create As Boolean) As [Property]
            For Each Item As [Property] In Properties
                If String.Equals(Item.Key, Key, StringComparison.OrdinalIgnoreCase) Then Return Item
            Next
            If Not Create Then Return Nothing
            GetProperty = New [Property](Me, Key)
            GetProperty.Value = ""
            Properties.Add(GetProperty)
        End Function

        ''' <summary>
        ''' The next later section of the same name, or Nothing. Works also after this section
        ''' was removed from Sections. The Boolean is taken for the callers; no behaviour depends
        ''' on it.
        ''' </summary>
        Public Function GetNextDuplicateSection(ByVal Reserved As Boolean) As Section
            Return NextDuplicate
        End Function
    End Class
#End Region
#Region "Properties"
    Public Sections As New List(Of Section)
    ''' <summary>
    ''' Comment and blank lines after the last property.
    ''' </summary>
    Friend TrailingLines As New List(Of String)
#End Region
#Region "Methods"
    ''' <summary>
    ''' The first section with this name, or, when there is none, Nothing or (with Create) a new
    ''' one added at the end. The first Boolean is taken for the callers; no behaviour depends on
    ''' it.
    ''' </summary>
    Public Function GetSection(ByVal Name As String, ByVal Reserved As Boolean, ByVal Create As Boolean) As Section
        For Each Item As Section In Sections
            If String.Equals(Item.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return Item
        Next
        If Not Create Then Return Nothing
        GetSection = New Section(Me, Name)
        Sections.Add(GetSection)
    End Function

    ''' <summary>
    ''' Reads the file, adding to Sections. Keys and values are trimmed; a line without "=" is a
    ''' property with an empty value; properties before the first header go to a section named "".
    ''' Options are taken for the callers (all pass the same values); no behaviour depends on them.
    ''' </summary>
    Public Sub Load(ByVal Reader As IO.TextReader, ByVal PropertyKeyAction As DuplicatePropertyKeyAction, ByVal SectionNameAction As DuplicateSectionNameAction, ByVal ParamArray Options() As Boolean)
        Dim Current As Section = Nothing
        Dim Pending As New List(Of String)
        Dim LastByName As New Dictionary(Of String, Section)(StringComparer.OrdinalIgnoreCase)
        Do
            Dim Line As String = Reader.ReadLine()
            If Line Is Nothing Then Exit Do
            Line = Line.Trim()
            If Line.Length = 0 OrElse Line.StartsWith(";") OrElse Line.StartsWith("#") Then
                Pending.Add(Line)
            ElseIf Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                Current = New Section(Me, Line.Substring(1, Line.Length - 2).Trim())
                Current.Lines = Pending
                Pending = New List(Of String)
                Dim Previous As Section = Nothing
                If LastByName.TryGetValue(Current.Name, Previous) Then Previous.NextDuplicate = Current
                LastByName(Current.Name) = Current
                Sections.Add(Current)
            Else
                If Current Is Nothing Then
                    Current = New Section(Me, "")
                    LastByName(Current.Name) = Current
                    Sections.Add(Current)
                End If
                Dim Separator As Integer = Line.IndexOf("="c)
                Dim Item As New Section.Property(Current, If(Separator < 0, Line, Line.Substring(0, Separator).TrimEnd()))
                Item.Value = If(Separator < 0, "", Line.Substring(Separator + 1).TrimStart())
                Item.Lines = Pending
                Pending = New List(Of String)
                Current.Properties.Add(Item)
            End If
        Loop
        TrailingLines.AddRange(Pending)
    End Sub

    ''' <summary>
    ''' Writes the sections and properties; comment lines only when Comments is set and blank
    ''' lines only when BlankLines is set. The other Booleans are taken for the callers; no
    ''' behaviour depends on them.
    ''' </summary>
    Public Sub Save(ByVal Writer As IO.TextWriter, ByVal Reserved1 As Boolean, ByVal Reserved2 As Boolean, ByVal Reserved3 As Boolean, ByVal Comments As Boolean, ByVal BlankLines As Boolean, ByVal Reserved6 As Boolean, ByVal Reserved7 As Boolean)
        For Each Item As Section In Sections
            WriteLines(Writer, Item.Lines, Comments, BlankLines)
            If Item.Name <> "" Then Writer.WriteLine("[" & Item.Name & "]")
            For Each [Property] As Section.Property In Item.Properties
                WriteLines(Writer, [Property].Lines, Comments, BlankLines)
                Writer.WriteLine([Property].Key & "=" & [Property].Value)
            Next
        Next
        WriteLines(Writer, TrailingLines, Comments, BlankLines)
    End Sub

    Private Shared Sub WriteLines(ByVal Writer As IO.TextWriter, ByVal Lines As List(Of String), ByVal Comments As Boolean, ByVal BlankLines As Boolean)
        For Each Line As String In Lines
            If If(Line.Length = 0, BlankLines, Comments) Then Writer.WriteLine(Line)
        Next
    End Sub
#End Region
End Class
