''' <summary>
''' Holds audio clips in several in-memory shapes behind a common cloneable base: a PCM WAV clip
''' with its format fields, a VAG clip with version, sample rate and name, and raw ADPCM and PCM
''' byte blocks. The WAV class parses a canonical RIFF stream into an object and writes one back. It
''' derives block alignment, byte rate, block and sample counts and duration from bits per sample,
''' channel count, sample rate and data length instead of storing them. The raw classes load a
''' requested number of bytes and save them back with no header. Each Clone builds a new object from
''' the same field values, including the same Data array.
''' </summary>
Public MustInherit Class LegacyAudio : Implements ICloneable
#Region "Methodes"
    Public MustOverride Function Clone() As Object Implements System.ICloneable.Clone
#End Region
End Class

Public Class LegacyPCMWAVAudio : Inherits LegacyAudio
#Region "Variablen"
    Public AudioFormat As Short
    Public NumChannels As Short
    Public SampleRate As Integer
    Public BitsPerSample As Short
    ''' <summary>
    ''' Sample bytes from the data chunk; every size property below divides its length.
    ''' </summary>
    Public Data() As Byte = {}
#End Region
#Region "Constructor"
    Public Sub New(ByVal AudioFormat As Short, ByVal NumChannels As Short, ByVal SampleRate As Integer, ByVal BitsPerSample As Short, ByVal Data() As Byte)
        Me.AudioFormat = AudioFormat
        Me.NumChannels = NumChannels
        Me.SampleRate = SampleRate
        Me.BitsPerSample = BitsPerSample
        Me.Data = Data
    End Sub
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Only mono to stereo is handled: each frame is written twice, so both channels carry
    ''' identical samples, and any other pair of counts leaves the object untouched.
    ''' </summary>
    Public Sub SetChannels(ByVal NumChannels As Short)
        If Me.NumChannels = 1 AndAlso NumChannels = 2 Then
            Dim MS1 As New IO.MemoryStream(Data)
            Dim MS2 As New IO.MemoryStream
            ' NumBlocks and BlockAlign are read while NumChannels is still 1, so each read is one
            ' mono frame; that is why NumChannels changes only after the loop.
            For I As Integer = 0 To NumBlocks - 1
                Dim Temp(BlockAlign - 1) As Byte
                MS1.Read(Temp, 0, BlockAlign)
                MS2.Write(Temp, 0, BlockAlign)
                MS2.Write(Temp, 0, BlockAlign)
            Next
            ' Data is replaced by a new array twice as long, so a clone made earlier keeps the old
            ' mono bytes.
            MS1.Close() : MS1.Dispose() : Data = MS2.ToArray() : MS2.Close() : MS2.Dispose()
            Me.NumChannels = NumChannels
        End If
    End Sub

    Public ReadOnly Property BlockAlign As Integer
        Get
            ' Bytes per frame across all channels, e.g. 16-bit stereo gives 16 / 8 * 2 = 4; the /
            ' operator divides as Double and the result is rounded into Integer.
            Return BitsPerSample / 8 * NumChannels
        End Get
    End Property

    Public ReadOnly Property SampleAlign As Integer
        Get
            Return BitsPerSample / 8
        End Get
    End Property

    Public ReadOnly Property ByteRate As Integer
        Get
            ' Bytes per second, e.g. 44100 Hz * 4 = 176400.
            Return SampleRate * BlockAlign
        End Get
    End Property

    Public ReadOnly Property NumBlocks As Integer
        Get
            ' Frame count, e.g. 176400 bytes / 4 = 44100.
            Return Data.Length / BlockAlign
        End Get
    End Property

    Public ReadOnly Property NumSamples As Integer
        Get
            ' Counts each channel's sample separately, so stereo yields twice NumBlocks.
            Return Data.Length / SampleAlign
        End Get
    End Property

    Public ReadOnly Property Duration As Integer
        Get
            ' Milliseconds, e.g. 176400 bytes / 176400 bytes per second * 1000 = 1000.
            Return Data.Length / ByteRate * 1000
        End Get
    End Property

    Public Sub Save(ByVal Stream As IO.Stream)
        Dim W As New IO.BinaryWriter(Stream)

        W.Write(System.Text.Encoding.ASCII.GetBytes("RIFF"))
        ' 36 counts the bytes after this field that come before the samples: 4 for WAVE, 8 + 16
        ' for the fmt chunk and 8 for the data chunk header, so the file totals Data.Length + 44.
        W.Write(Data.Length + 36)
        W.Write(System.Text.Encoding.ASCII.GetBytes("WAVE"))
        W.Write(System.Text.Encoding.ASCII.GetBytes("fmt "))
        ' The fmt body is the six fields below: 2 + 2 + 4 + 4 + 2 + 2 = 16 bytes.
        W.Write(16)
        W.Write(AudioFormat)
        W.Write(NumChannels)
        W.Write(SampleRate)
        W.Write(ByteRate)
        ' Narrowed because the header field is two bytes while the property is Integer.
        W.Write(CShort(BlockAlign))
        W.Write(BitsPerSample)
        W.Write(System.Text.Encoding.ASCII.GetBytes("data"))
        W.Write(Data.Length)
        W.Write(Data)
    End Sub

    ''' <summary>
    ''' Expects fmt directly after WAVE and data directly after fmt; a tag mismatch or a declared
    ''' size larger than the bytes left returns Nothing, while a stream ending mid-header makes
    ''' BinaryReader throw.
    ''' </summary>
    Public Shared Function FromStream(ByVal Stream As IO.Stream) As LegacyPCMWAVAudio
        Dim R As New IO.BinaryReader(Stream)
        Dim Chunk_ID As String = System.Text.Encoding.ASCII.GetString(R.ReadBytes(4))
        If Chunk_ID <> "RIFF" Then Return Nothing
        Dim Chunk_Size As Integer = R.ReadInt32()
        ' Compares against what remains after the size field just read.
        If Stream.Length - Stream.Position < Chunk_Size Then Return Nothing
        Dim Format As String = System.Text.Encoding.ASCII.GetString(R.ReadBytes(4))
        If Format <> "WAVE" Then Return Nothing

        Dim SubChunk1ID As String = System.Text.Encoding.ASCII.GetString(R.ReadBytes(4))
        If SubChunk1ID <> "fmt " Then Return Nothing
        Dim SubChunk1Size As Integer = R.ReadInt32()
        Dim Audio_Format As Short = R.ReadInt16()
        Dim NumChannels As Short = R.ReadInt16()
        Dim SampleRate As Integer = R.ReadInt32()
        ' ByteRate and BlockAlign are read only to move past them; the new object recomputes both
        ' from the other fields.
        Dim ByteRate As Integer = R.ReadInt32()
        Dim BlockAlign As Short = R.ReadInt16()
        Dim BitsPerSample As Short = R.ReadInt16()

        Dim SubChunk2ID As String = System.Text.Encoding.ASCII.GetString(R.ReadBytes(4))
        If SubChunk2ID <> "data" Then Return Nothing
        Dim SubChunk2Size As Integer = R.ReadInt32()
        If Stream.Length - Stream.Position < SubChunk2Size Then Return Nothing
        Dim Data() As Byte = R.ReadBytes(SubChunk2Size)
        Return New LegacyPCMWAVAudio(Audio_Format, NumChannels, SampleRate, BitsPerSample, Data)
    End Function

    Public Overrides Function Clone() As Object
        ' The new object shares this Data array, so in-place byte edits show in both.
        Return New LegacyPCMWAVAudio(AudioFormat, NumChannels, SampleRate, BitsPerSample, Data)
    End Function
#End Region
End Class

Public Class LegacyVAGAudio : Inherits LegacyAudio
#Region "Variablen"
    Public Version As Integer
    Public SampleRate As Integer
    Public Name As String
    Public Data() As Byte = {}
#End Region
#Region "Constructor"
    Public Sub New(ByVal Version As Integer, ByVal SampleRate As Integer, ByVal Name As String, ByVal Data() As Byte)
        Me.Version = Version
        Me.SampleRate = SampleRate
        Me.Name = Name
        Me.Data = Data
    End Sub
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Writes the VAGp tag, then version, a zero, data length and sample rate, three zeros, the
    ''' name with a width of 16, four zeros, and finally the raw data.
    ''' </summary>
    Public Sub Save(ByVal Stream As IO.Stream)
        Dim W As New IO.BinaryWriter(Stream)
        W.Write(System.Text.Encoding.ASCII.GetBytes("VAGp"))
        W.Write(Version, True)
        W.Write(0, True)
        W.Write(Data.Length, True)
        W.Write(SampleRate, True)
        W.Write(0, True)
        W.Write(0, True)
        W.Write(0, True)
        W.Write(Name, 16, System.Text.Encoding.ASCII)
        W.Write(0, True)
        W.Write(0, True)
        W.Write(0, True)
        W.Write(0, True)
        W.Write(Data)
    End Sub

    Public Overrides Function Clone() As Object
        ' Shares the same Data array with the original.
        Return New LegacyVAGAudio(Version, SampleRate, Name, Data)
    End Function
#End Region
End Class

Public Class LegacyADPCMAudio : Inherits LegacyAudio
#Region "Variablen"
    Public Data() As Byte
#End Region
#Region "Constructor"
    Sub New(ByVal Data() As Byte)
        Me.Data = Data
    End Sub
#End Region
#Region "Methodes"
    Public Overrides Function Clone() As Object
        Return New LegacyADPCMAudio(Data)
    End Function

    Public Sub Save(ByVal Stream As IO.Stream)
        Stream.Write(Data, 0, Data.Length)
    End Sub

    ''' <summary>
    ''' Returns Nothing when fewer than Length bytes remain; otherwise reads exactly Length bytes
    ''' from the current position.
    ''' </summary>
    Public Shared Function Load(ByVal Stream As IO.Stream, ByVal Length As Integer) As LegacyADPCMAudio
        If Stream.Length - Stream.Position < Length Then Return Nothing
        Dim B As New IO.BinaryReader(Stream)
        Return New LegacyADPCMAudio(B.ReadBytes(Length))
    End Function
#End Region
End Class

Public Class LegacyPCMAudio : Inherits LegacyAudio
#Region "Variablen"
    Public Data() As Byte
#End Region
#Region "Constructor"
    Sub New(ByVal Data() As Byte)
        Me.Data = Data
    End Sub
#End Region
#Region "Methodes"
    Public Overrides Function Clone() As Object
        Return New LegacyPCMAudio(Data)
    End Function

    Public Sub Save(ByVal Stream As IO.Stream)
        Stream.Write(Data, 0, Data.Length)
    End Sub

    ''' <summary>
    ''' Same bounds check as the ADPCM loader: Nothing if fewer than Length bytes remain.
    ''' </summary>
    Public Shared Function Load(ByVal Stream As IO.Stream, ByVal Length As Integer) As LegacyPCMAudio
        If Stream.Length - Stream.Position < Length Then Return Nothing
        Dim B As New IO.BinaryReader(Stream)
        Return New LegacyPCMAudio(B.ReadBytes(Length))
    End Function
#End Region
End Class
