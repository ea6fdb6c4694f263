''' <summary>
''' The launcher's settings file: sections of keys. A key may hold a Boolean value or be present as a flag.
''' </summary>
Public Class Settings
    Private ReadOnly File As INIFile

    Public Sub New(ByVal File As INIFile)
        Me.File = File
    End Sub

    Private Function GetProperty(ByVal Section As String, ByVal Name As String) As INIFile.Section.Property
        Dim FoundSection As INIFile.Section = File.GetSection(Section, False, False)
        If FoundSection Is Nothing Then Return Nothing
        Return FoundSection.GetProperty(Name, False, False)
    End Function

    ''' <summary>
    ''' The key's value when it is a Boolean, else Nothing.
    ''' </summary>
    Public Function GetBoolean(ByVal Section As String, ByVal Name As String) As Boolean?
        Dim [Property] As INIFile.Section.Property = GetProperty(Section, Name)
        Dim Value As Boolean
        If [Property] IsNot Nothing AndAlso [Property].GetValue(Value) Then Return Value
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the key is present, whatever its value.
    ''' </summary>
    Public Function GetFlag(ByVal Section As String, ByVal Name As String) As Boolean
        Return GetProperty(Section, Name) IsNot Nothing
    End Function
End Class
