''' <summary>
''' Previews a LegacyPCMWAVAudio sound through My.Computer.Audio, with a seek bar (Bar1) and two
''' level meters (Bar2, Bar3) refreshed by Timer1. The play position is not read back from the
''' player; it is kept as StartPosition (milliseconds into the sound) plus the Environment.TickCount
''' time elapsed since StartSound. StopSound either folds that elapsed time into StartPosition or
''' rewinds it to zero. StartSound plays from StartPosition by copying the remaining data into a new
''' in-memory sound. Seeking, loop toggling and assigning Sound all go through StopSound before any
''' restart.
''' </summary>
Public Class SoundPreview

    Private _Sound As LegacyPCMWAVAudio
    Private StartTicks As Integer
    Private _Playing As Boolean = False

    Public Event SoundComplete(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Milliseconds into the sound where playback begins; StopSound advances or resets it, and a
    ''' seek overwrites it.
    ''' </summary>
    Private StartPosition As Integer = 0

    Private SeekingPosition As Integer
    ''' <summary>
    ''' While true, the timer leaves Bar1 alone so the drag position shown is not overwritten.
    ''' </summary>
    Private Seeking As Boolean = False

    ''' <summary>
    ''' Set during Bar1_MouseUp so that unchecking CheckBox2 there skips the stop in
    ''' CheckBox2_CheckedChanged.
    ''' </summary>
    Private Safe As Boolean = False


    
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim Time As Integer = StartPosition

        If _Playing Then 'Update the time.
            Time += Environment.TickCount - StartTicks

            ' In loop mode the time wraps, so the end-of-sound branch below is never reached.
            If CheckBox2.Checked Then Time = Time Mod _Sound.Duration

            If Time > _Sound.Duration Then
                ' Stopped is True because playback has already ended, so Audio.Stop is skipped.
                StopSound(True, True) 'Keep paused, and rewind.
                RaiseEvent SoundComplete(Me, New EventArgs())
                ' With the meters disabled nothing else needs the timer; otherwise it keeps
                ' running so the bars can decay.
                If Bar2.Disabled Then Timer1.Enabled = False
            End If
        End If

        If Not Bar2.Disabled Then
            'Update bar...

            Dim Value As Single() = New Single() {0.0F, 0.0F}

            If _Playing Then 'Check if we can find our value
                ' Frame index for the current time, e.g. 44100 / 1000 * 500 ms = 22050; its byte
                ' offset is that times BlockAlign.
                Dim Sample As Integer = _Sound.SampleRate / 1000 * Time

                ' If the first channel's bytes fall outside the data, both levels stay 0.
                If Sample * _Sound.BlockAlign + _Sound.BitsPerSample / 8 < _Sound.Data.Length Then
                    'We found a valid position!
                    If _Sound.BitsPerSample = 16 Then
                        ' 16-bit values are scaled by Int16.MaxValue into 0..1; the second channel
                        ' starts 2 bytes on.
                        Value(0) = Math.Abs(BitConverter.ToInt16(_Sound.Data, Sample * _Sound.BlockAlign) / Int16.MaxValue)
                        Value(1) = Math.Abs(BitConverter.ToInt16(_Sound.Data, Sample * _Sound.BlockAlign + 2) / Int16.MaxValue)
                    ElseIf _Sound.BitsPerSample = 32 Then
                        Value(0) = Math.Abs(BitConverter.ToSingle(_Sound.Data, Sample * _Sound.BlockAlign))
                        Value(1) = Math.Abs(BitConverter.ToSingle(_Sound.Data, Sample * _Sound.BlockAlign + 4))
                    End If
                End If
            End If

            'Update both bars.
            Bar2.Value -= 0.1F
            Bar3.Value -= 0.1F
            ' Levels fall 0.1 per tick but are lifted to the current sample, so the bars drop
            ' quickly.
            Bar2.Value = Math.Max(Bar2.Value, Value(0))
            Bar3.Value = Math.Max(Bar3.Value, Value(1))

            ' Peaks fall 0.01 per tick, so a full peak of 1 takes 100 ticks to clear.
            Bar2.Peak -= 0.01F
            Bar3.Peak -= 0.01F
            Bar2.Peak = Math.Max(Bar2.Peak, Value(0))
            Bar3.Peak = Math.Max(Bar3.Peak, Value(1))

            ' Max with 0 makes these comparisons exact, so the timer stops once a stopped
            ' preview's bars have fully decayed.
            If Not _Playing AndAlso Bar2.Peak = 0 AndAlso Bar3.Peak = 0 AndAlso _
                Bar2.Value = 0 AndAlso Bar3.Value = 0 Then
                Timer1.Enabled = False
            End If
        End If

        If _Playing Then
            If Not Seeking Then Me.Bar1.Value = Time / _Sound.Duration
        End If
    End Sub
    ''' <summary>
    ''' Stopped means playback already ended, so Audio.Stop is skipped; Rewind chooses between
    ''' resetting to 0 and keeping the paused position.
    ''' </summary>
    Public Sub StopSound(ByVal Stopped As Boolean, ByVal Rewind As Boolean)
        If Rewind Then 'Rewind the song. (Seek to position 0)
            Bar1.Value = 0
            StartPosition = 0
        Else 'Otherwise, update the new start position
            ' Pausing adds the elapsed time, wrapped as a loop may run past the end, so StartSound resumes there.
            If Playing Then StartPosition = (StartPosition + Environment.TickCount - StartTicks) Mod _Sound.Duration
        End If

        If Not Stopped Then My.Computer.Audio.Stop()

        _Playing = False
        Button1.Enabled = Not _Sound Is Nothing
        Button1.Text = "Play"
    End Sub

    Public Sub StartSound()
        If _Sound Is Nothing Then Exit Sub

        ' Counts interleaved samples up to StartPosition, then trims to a whole frame; e.g. 1500
        ' ms at 44100 Hz stereo gives 132300 samples, 264600 bytes at 16 bits.
        Dim Sample As Integer = StartPosition / 1000 * _Sound.SampleRate * _Sound.NumChannels
        If _Sound.NumChannels > 1 Then Sample -= Sample Mod _Sound.NumChannels
        Dim ByteSample As Integer = Sample * (_Sound.BitsPerSample / 8)

        ' A start at or past the end plays nothing and leaves the state unchanged.
        If ByteSample >= _Sound.Data.Length Then Exit Sub

        Dim Data(_Sound.Data.Length - 1 - ByteSample) As Byte
        Array.ConstrainedCopy(_Sound.Data, ByteSample, Data, 0, Data.Length)

        Dim Sound As LegacyPCMWAVAudio
        Sound = New LegacyPCMWAVAudio(_Sound.AudioFormat, _Sound.NumChannels, _Sound.SampleRate, _Sound.BitsPerSample, Data)
        Dim Stream As New IO.MemoryStream()
        Sound.Save(Stream)
        ' The stream is rewound after Save so Play reads the WAV from its start.
        Stream.Seek(0, IO.SeekOrigin.Begin)
        My.Computer.Audio.Play(Stream, If(CheckBox2.Checked, AudioPlayMode.BackgroundLoop, AudioPlayMode.Background))

        StartTicks = Environment.TickCount
        _Playing = True
        Timer1.Enabled = True
        Button1.Enabled = True
        ' In loop mode the button rewinds instead of pausing, because Button1_Click passes
        ' CheckBox2.Checked as Rewind.
        Button1.Text = If(CheckBox2.Checked, "Stop", "Pause")
    End Sub

    Public Property Sound() As LegacyPCMWAVAudio
        Get
            Return _Sound
        End Get
        Set(ByVal Sound As LegacyPCMWAVAudio)
            ' Any assignment, including Nothing, resets the position and stops current playback.
            StartPosition = 0
            Bar1.Value = 0

            If Sound Is Nothing Then
                _Sound = Nothing
                Bar2.Disabled = True
            Else
                _Sound = Sound
                If _Sound Is Nothing Then
                    _Sound = Nothing
                    Bar2.Disabled = True
                ElseIf _Sound.BitsPerSample = 8 Then
                    ' The timer decodes only 16- and 32-bit samples, so 8-bit sounds get no
                    ' meters.
                    Bar2.Disabled = True
                Else : Bar2.Disabled = False
                End If
            End If

            Bar3.Disabled = Bar2.Disabled
            Bar1.Disabled = Bar2.Disabled

            StopSound(False, True) 'Reset... Meh?
            If AutoPlay AndAlso Not Sound Is Nothing Then StartSound() 'Auto-play?
        End Set
    End Property

    Public ReadOnly Property Playing() As Boolean
        Get
            If _Sound Is Nothing Then
                Return False
            Else : Return _Playing
            End If
        End Get
    End Property

    Public ReadOnly Property AutoPlay() As Boolean
        Get
            Return Me.CheckBox1.Checked
        End Get
    End Property

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Playing Then
            StopSound(False, CheckBox2.Checked)
        Else : StartSound()
        End If
    End Sub

    ''' <summary>
    ''' Also handles MouseMove, so a left-button drag keeps updating the target; e.g. x = 50 on a
    ''' 200-pixel bar of an 8000 ms sound gives 2000 ms.
    ''' </summary>
    Private Sub Bar1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bar1.MouseDown, Bar1.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso Not _Sound Is Nothing Then
            Seeking = True
            SeekingPosition = Math.Min(Math.Max(e.X / Bar1.Width * _Sound.Duration, 0), _Sound.Duration)
            Bar1.Value = SeekingPosition / _Sound.Duration
        End If
    End Sub

    Private Sub Bar1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bar1.MouseUp
        Safe = True
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Seeking = False

            ' Seeking leaves loop mode; Safe keeps this change from stopping playback through
            ' CheckBox2_CheckedChanged.
            CheckBox2.Checked = False
            If Playing Then
                ' Pausing first, then overwriting StartPosition, makes StartSound resume at the
                ' chosen point.
                StopSound(False, False)
                StartPosition = SeekingPosition
                StartSound()
            Else : StartPosition = SeekingPosition
            End If
        End If
        Safe = False
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If Safe Then Exit Sub
        ' The play mode is fixed when Play starts, so any toggle stops playback: turning loop on
        ' rewinds, turning it off pauses.
        StopSound(False, CheckBox2.Checked)
    End Sub

    Private Sub Bar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

    End Sub

    Private Sub Bar1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bar1.Click

    End Sub

    Private Sub SoundPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
