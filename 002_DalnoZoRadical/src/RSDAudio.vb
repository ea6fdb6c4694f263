' Models RSD sound assets that carry a fixed 2048-byte header followed by raw sample data, and
' converts them to other audio objects. FromStream reads the header's 8-character tag, picks the
' matching subclass (PCM, RADP or VAG), and gives it the channel count, bit depth, sample rate and
' payload. Save writes the same 2048-byte layout back out, so a parsed object can be saved again.
' The derived sizes and Duration are all computed from the four fields, and each subclass adds its
' own conversion.
Imports DalnoZo.Radical

Namespace DalnoZo.Radical
''' <summary>
''' The subclass constructors fix Id to the matching header tag, so a saved object keeps the tag
''' FromStream used to choose its type.
''' </summary>
Public MustInherit Class RSDAudio : Inherits LegacyAudio
    Public Id As String
    Public NumChannels As Integer
    Public BitsPerSample As Integer
    Public SampleRate As Integer
    Public Data() As Byte

    Public Sub New(ByVal Id As String, ByVal NumChannels As Integer, ByVal BitsPerSample As Integer, ByVal SampleRate As Integer, ByVal Data() As Byte)
        Me.Id = Id
        Me.NumChannels = NumChannels
        Me.BitsPerSample = BitsPerSample
        Me.SampleRate = SampleRate
        Me.Data = Data
    End Sub

    ''' <summary>
    ''' BitsPerSample / 8 is floating division that is rounded to Integer; for example, 16 bits and
    ''' 2 channels give 2 * 2 = 4 bytes per block.
    ''' </summary>
    Public ReadOnly Property BlockAlign As Integer
        Get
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
            Return SampleRate * BlockAlign
        End Get
    End Property

    ''' <summary>
    ''' The result is rounded, so a trailing partial block still counts when it is half a block or
    ''' more.
    ''' </summary>
    Public ReadOnly Property NumBlocks As Integer
        Get
            Return CInt(Data.Length / BlockAlign)
        End Get
    End Property

    Public ReadOnly Property NumSamples As Integer
        Get
            Return CInt(Data.Length / SampleAlign)
        End Get
    End Property

    ''' <summary>
    ''' Gives milliseconds. For example, 176400 bytes at a ByteRate of 44100 * 4 = 176400 gives
    ''' 1000. A SampleRate or BlockAlign of zero makes ByteRate zero, and the division then fails.
    ''' </summary>
    Public Overridable ReadOnly Property Duration As Integer
        Get
            Return CInt(Data.Length / ByteRate * 1000)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing if fewer than Length bytes remain, if Length is below 0x800, or if the tag
    ''' is unknown. The BinaryReader is not disposed, so the caller's stream stays open.
    ''' </summary>
    Shared Function FromStream(ByVal Stream As IO.Stream, ByVal Length As Long) As RSDAudio
        If Stream.Length - Stream.Position < Length Then Return Nothing
        If Length < &H800 Then Return Nothing
        Dim Reader As New IO.BinaryReader(Stream)

        ' The tag is exactly 8 ASCII bytes, so the shorter names are padded with a trailing space.
        Dim Type As String = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(&H8))
        If Type <> "RSD4PCM " And Type <> "RSD4RADP" And Type <> "RSD4VAG " Then Return Nothing
        Dim NumChannels As Integer = Reader.ReadInt32
        Dim BitsPerSample As Integer = Reader.ReadInt32
        Dim SampleRate As Integer = Reader.ReadInt32

        ' The header so far is 8 + 3 * 4 = 20 bytes, and 20 + 0x7EC = 0x800, so reading continues
        ' at the payload.
        Stream.Seek(&H7EC, IO.SeekOrigin.Current)
        Dim Data() As Byte = Reader.ReadBytes(Length - &H800)

        If Type = "RSD4PCM " Then Return New PCMRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
        If Type = "RSD4RADP" Then Return New RADPRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
        If Type = "RSD4VAG " Then Return New VAGRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the FromStream layout: 20 header bytes, then 0x6C + 0x780 = 108 + 1920 fill bytes,
    ''' which makes 2048 bytes before Data.
    ''' </summary>
    Public Sub Save(ByVal Stream As IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Id, &H8, System.Text.Encoding.ASCII)
        Writer.Write(NumChannels)
        Writer.Write(BitsPerSample)
        Writer.Write(SampleRate)
        For I As Integer = 0 To &H6C - 1
            Stream.WriteByte(&H2A)
        Next
        For I As Integer = 0 To &H780 - 1
            Stream.WriteByte(&H2D)
        Next
        Writer.Write(Data)
    End Sub
End Class

Public Class VAGRSDAudio : Inherits RSDAudio
    Public Sub New(ByVal NumChannels As Integer, ByVal BitsPerSample As Integer, ByVal SampleRate As Integer, ByVal Data() As Byte)
        MyBase.New("RSD4VAG ", NumChannels, BitsPerSample, SampleRate, Data)
    End Sub

    ''' <summary>
    ''' Removes the first 0x20 bytes of the payload, so Data must hold at least 32 bytes.
    ''' </summary>
    Public Function ConvertToADPCMAudio() As LegacyADPCMAudio
        Dim NewData(Data.Length - 32 - 1) As Byte
        Array.Copy(Data, &H20, NewData, 0, NewData.Length)
        Return New LegacyADPCMAudio(NewData)
    End Function

    ''' <summary>
    ''' The clone shares the same Data array, so changes to its bytes show up in both objects.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New VAGRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
    End Function
End Class

Public Class PCMRSDAudio : Inherits RSDAudio
    Public Sub New(ByVal NumChannels As Integer, ByVal BitsPerSample As Integer, ByVal SampleRate As Integer, ByVal Data() As Byte)
        MyBase.New("RSD4PCM ", NumChannels, BitsPerSample, SampleRate, Data)
    End Sub

    Public Function ConvertToPCMWAVAudio() As LegacyPCMWAVAudio
        Return New LegacyPCMWAVAudio(1, NumChannels, SampleRate, BitsPerSample, Data)
    End Function

    Public Overrides Function Clone() As Object
        Return New PCMRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
    End Function
End Class

Public Class RADPRSDAudio : Inherits RSDAudio
    ''' <summary>
    ''' Step-index adjustments for each 4-bit code. Codes that differ only in the sign bit share an
    ''' entry.
    ''' </summary>
    Private Shared IndexTable() As Integer = { _
        -1, -1, -1, -1, 2, 4, 6, 8, _
         -1, -1, -1, -1, 2, 4, 6, 8}

    Private Shared StepTable() As Integer = {7, 8, 9, 10, 11, 12, 13, 14, _
            16, 17, 19, 21, 23, 25, 28, 31, 34, 37, 41, 45, _
            50, 55, 60, 66, 73, 80, 88, 97, 107, 118, 130, _
            143, 157, 173, 190, 209, 230, 253, 279, 307, 337, _
            371, 408, 449, 494, 544, 598, 658, 724, 796, 876, _
            963, 1060, 1166, 1282, 1411, 1552, 1707, 1878, 2066, _
            2272, 2499, 2749, 3024, 3327, 3660, 4026, 4428, 4871, _
            5358, 5894, 6484, 7132, 7845, 8630, 9493, 10442, _
            11487, 12635, 13899, 15289, 16818, 18500, 20350, _
            22385, 24623, 27086, 29794, 32767}

    Public Sub New(ByVal NumChannels As Integer, ByVal BitsPerSample As Integer, ByVal SampleRate As Integer, ByVal Data() As Byte)
        MyBase.New("RSD4RADP", NumChannels, BitsPerSample, SampleRate, Data)
    End Sub

    ''' <summary>
    ''' Multiplies the base millisecond formula by a fixed factor. This factor is why Duration is
    ''' overridable.
    ''' </summary>
    Public Overrides ReadOnly Property Duration As Integer
        Get
            Return CInt(Data.Length / ByteRate * 1000 * 3.198953564421192)
        End Get
    End Property

    ''' <summary>
    ''' Decodes 20-byte blocks. Each block holds a step index byte, a flags byte, a starting 16-bit
    ''' predictor and 16 bytes of codes. That gives 32 samples per block, each written as a 16-bit
    ''' little-endian value.
    ''' </summary>
    Public Function ConvertToPCMWAVAudio() As LegacyPCMWAVAudio
        Dim OutputStream As New IO.MemoryStream
        Dim Reader As New IO.MemoryStream(Data)
        Dim R As New IO.BinaryReader(Reader)
        Dim Writer As New IO.BinaryWriter(OutputStream)
        For N As Integer = 0 To CInt(Data.Length / 20) - 1
            Dim Index As Integer = R.ReadByte
            ' An index beyond the 89-entry step table ends decoding and returns Nothing, with no
            ' partial output.
            If Index >= StepTable.Length Then
                Reader.Close() : Reader.Dispose()
                OutputStream.Close() : OutputStream.Dispose()
                Return Nothing
            End If
            Dim [Step] As Integer = StepTable(Index)
            Dim Flags As Integer = R.ReadByte
            Dim PredictedSample As Integer = R.ReadInt16
            Dim Channels() As Byte = R.ReadBytes(&H10)

            For I As Integer = 0 To Channels.Count - 1
                ' The low nibble is decoded before the high nibble.
                For K As Integer = 0 To 2 - 1
                    Dim Value As Integer, VP As Integer
                    If K = 0 Then
                        Value = Channels(I) And &HF
                    Else
                        Value = (Channels(I) And &HF0) >> 4
                    End If

                    ' Bit 3 holds the sign and bits 0 to 2 hold the magnitude. For example, with a
                    ' step of 7 and code 5, VP = (7 >> 3) + 7 + (7 >> 2) = 0 + 7 + 1 = 8, so the
                    ' predictor rises by 8 and the index grows by 4.
                    Dim CSign As Integer = Value And &H8
                    Dim CValue As Integer = Value And &H7
                    VP = ([Step] >> 3)
                    If (CValue And 4) <> 0 Then VP += [Step]
                    If (CValue And 2) <> 0 Then VP += [Step] >> 1
                    If (CValue And 1) <> 0 Then VP += [Step] >> 2
                    If CSign <> 0 Then
                        PredictedSample -= VP
                    Else
                        PredictedSample += VP
                    End If
                    ' As in standard IMA ADPCM, Index is clamped to 0..88 after each code.
                    Index = Util.Clamp(Index + IndexTable(Value), 0, 88)
                    [Step] = StepTable(Util.Clamp(Index, 0, 88))
                    ' The running predictor is clamped to the 16-bit range, as in standard IMA ADPCM.
                    PredictedSample = Util.Clamp(PredictedSample, -32768, 32767)
                    Writer.Write(CShort(Util.Clamp(PredictedSample, -32768, 32767)))
                Next
            Next
        Next
        Reader.Close() : Reader.Dispose()
        Dim NewData() As Byte = OutputStream.ToArray
        OutputStream.Close() : OutputStream.Dispose()
        Return New LegacyPCMWAVAudio(1, NumChannels, SampleRate, 16, NewData)
    End Function

    ''' <summary>
    ''' Like the other clones, this shares the Data array instead of copying it.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New RADPRSDAudio(NumChannels, BitsPerSample, SampleRate, Data)
    End Function
End Class
End Namespace
