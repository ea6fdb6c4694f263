''' <summary>
''' Language picker dialog. Initialise lays the form out and fills the combo box with the default
''' entry followed by each language file found. It also preselects the saved language. Load then
''' sizes and translates the controls and releases UpdateLock. Before that point, selection changes
''' only record Language. After it, each change is applied through LanguageSelection.SetLanguage,
''' and a failed change falls back to the first entry.
''' </summary>
Public Class SelectLanguage
    Private LanguagesPath As String
    ''' <summary>
    ''' Parallel to ComboBox1.Items: index i holds the name used for item i, with Nothing for the
    ''' default entry at index 0.
    ''' </summary>
    Private ReadOnly Languages As New List(Of String)

    Public Language As String

    Private OldButton1Size As Size
    Private ReadOnly UpdateLock As New DalnoZo.UpdateLock(1)

    Private Sub AddLanguage(Title As String, Name As String)
        Languages.Add(Name)
        ComboBox1.Items.Add(Title)
    End Sub

    Public Sub Initialise(LanguagesPath As String, Image As Bitmap)
        Me.LanguagesPath = LanguagesPath

        If Image IsNot Nothing Then
            PictureBox1.Image = Image
        Else
            'Move the language selector to the left
            PictureBox1.Visible = False
            ' For example, with the picture's left edge at 12 and the combo's at 100, the combo
            ' and label move left by 88 and the combo widens by 88, so its right edge stays put.
            Dim Width As Integer = ComboBox1.Left - PictureBox1.Left
            ComboBox1.Left -= Width
            ComboBox1.Width += Width
            Label1.Left -= Width

            'Make the form shorter
            Dim Deleted As Integer = PictureBox1.Bottom - ComboBox1.Bottom
            Height -= Deleted
        End If

        Dim Path As String = LanguageSelection.GetLanguagePath()
        ' The saved language is identified by its file name without extension and is matched
        ' case-insensitively against each listed name.
        Dim Selected As String = If(Path Is Nothing, Nothing, System.IO.Path.GetFileNameWithoutExtension(Path))
        AddLanguage(LanguageSelection.GetDefaultLanguageName(LanguagesPath), Nothing)
        ' No saved path means the default language is in use, so the entry just added is selected.
        If Path Is Nothing Then ComboBox1.SelectedIndex = ComboBox1.Items.Count - 1
        For Each Language As String In LanguageSelection.GetLanguages(LanguagesPath)
            Dim Name As String = System.IO.Path.GetFileNameWithoutExtension(Language)
            AddLanguage(Name, Name)
            If String.Equals(Selected, Name, StringComparison.OrdinalIgnoreCase) Then ComboBox1.SelectedIndex = ComboBox1.Items.Count - 1
        Next
        ' If the saved language file is no longer listed, fall back to the default entry.
        If ComboBox1.SelectedIndex = -1 Then ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub UpdateLanguage()
        Text = LanguageLocalisation.Apply("Meldara' Simpsons Hit & Run Mod Launcher")
        ' The right edge is kept fixed. For example, if the right edge was 300 and the new text
        ' pushes it to 320, Width is -20 and the button moves 20 left.
        Dim Right As Integer = Button1.Right
        Button1.Text = LanguageLocalisation.ApplyControl("&OK")
        ' Resetting to the designer size before taking PreferredSize stops a previous
        ' translation's size from carrying over.
        Button1.Size = OldButton1Size
        Button1.Size = Button1.PreferredSize
        Dim Width As Integer = Right - Button1.Right
        Button1.Left += Width
        Label1.Text = LanguageLocalisation.ApplyControl("Language:")
    End Sub

    Private Sub SelectLanguage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DPISupport.UpdateFont(Me)

        CenterToScreen()

        ' Captured before the first UpdateLanguage call, so every resize starts from the designer
        ' size.
        OldButton1Size = Button1.Size

        UpdateLanguage()

        Icon = My.Resources.Launcher
        UpdateLock.Unlock()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Language = Languages(ComboBox1.SelectedIndex)
        ' Until the lock is released in Load, the choice is only recorded, which keeps
        ' Initialise's preselection from applying a language.
        If UpdateLock.IsLocked() Then Exit Sub

        If Not LanguageSelection.SetLanguage(LanguageSelection.GetLanguagePath(LanguagesPath, Language), Me) Then
            ' This reassignment raises this handler again with index 0, which applies the default
            ' entry.
            ComboBox1.SelectedIndex = 0
        Else
            UpdateLanguage()
        End If
    End Sub
End Class
