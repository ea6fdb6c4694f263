''' <summary>
''' Shows SoundPreview playing the WAV file given on the command line.
''' </summary>
Module Program
    Sub Main(ByVal Args As String())
        Dim Form As New Form() With {.Text = Args(0), .Width = 420, .Height = 140}
        Dim Preview As New SoundPreview() With {.Dock = DockStyle.Fill}
        Form.Controls.Add(Preview)
        Using Stream As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read)
            Preview.Sound = LegacyPCMWAVAudio.FromStream(Stream)
        End Using
        AddHandler Form.Shown, Sub() Preview.StartSound()
        Application.Run(Form)
    End Sub
End Module
