''' <summary>
''' Shows SoundPreview playing the WAV file given on the command line.
''' </summary>
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 1 Then
            Console.WriteLine("Usage: SoundPreviewExample.exe File.wav")
            Return 1
        End If
        Dim Form As New Form() With {.Text = Args(0), .Width = 420, .Height = 140}
        Dim Preview As New SoundPreview() With {.Dock = DockStyle.Fill}
        Form.Controls.Add(Preview)
        ' The stream is closed as soon as FromStream returns.
        Using Stream As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read)
            Preview.Sound = LegacyPCMWAVAudio.FromStream(Stream)
        End Using
        ' Relies on FromStream giving Nothing for input it does not take as PCM WAV.
        If Preview.Sound Is Nothing Then
            Console.WriteLine(Args(0) & " is no PCM WAV file.")
            Return 1
        End If
        ' Playback waits for Shown, so it starts only once the form is on screen.
        AddHandler Form.Shown, Sub() Preview.StartSound()
        Application.Run(Form)
        Return 0
    End Function
End Module
