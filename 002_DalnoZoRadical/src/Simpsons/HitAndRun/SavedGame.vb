Imports System
Imports System.IO
Imports System.Text

Namespace DalnoZo.Radical.Simpsons.HitAndRun
''' <summary>
''' Holds a whole save as public fields. Load and Save walk them strictly in declaration order,
''' descending into 7 level chunks (each holding 7 card and 13 mission chunks) and 60 car chunks, so
''' any field that is added or moved must be mirrored in Load, Save and Reset.
''' </summary>
Public Class SavedGame
    Public Class LevelChunk
        ''' <summary>
        ''' VB array bounds are upper indices: (6) gives 7 card chunks and (12) below gives 13
        ''' mission chunks, and the byte arrays follow the same rule.
        ''' </summary>
        Public CardChunks(6) As CardChunk
        Public Unknown As Byte
        Public MissionChunks(12) As MissionChunk
        Public Unknown2 As Integer
        Public PurchasedCarsCount As Integer
        Public PurchasedClothesCount As Integer
        Public DestroyedWaspsCount As Integer
        Public Outfit As String
        Public CompletedGagsCount As Integer
        Public CompletedGags(3) As Byte
        Public Unknown3(31) As Byte
        Public PurchasedCars(2) As Byte
        Public PurchasedClothes(3) As Byte
        Public Unknown4(4) As Byte
        ''' <summary>
        ''' Only allocates the nested chunk objects. Outfit and the chunk names stay Nothing until
        ''' Load or Reset fills them.
        ''' </summary>
        Public Sub New()
            Dim I As Integer = 0
            While I < CardChunks.Length
                CardChunks(I) = New CardChunk()
                I += 1
            End While

            I = 0
            While I < MissionChunks.Length
                MissionChunks(I) = New MissionChunk()
                I += 1
            End While
        End Sub

        ''' <summary>
        ''' The reader is never disposed, because disposing a BinaryReader closes the stream the
        ''' caller still needs. Nested chunks receive the stream itself and read on from its current
        ''' position.
        ''' </summary>
        Public Sub Load(ByVal Stream As Stream)
            Dim Reader As New BinaryReader(Stream)
            Dim I As Integer = 0
            While I < CardChunks.Length
                CardChunks(I).Load(Stream)
                I += 1
            End While
            Unknown = Reader.ReadByte()

            I = 0
            While I < MissionChunks.Length
                MissionChunks(I).Load(Stream)
                I += 1
            End While

            Unknown2 = Reader.ReadInt32()
            PurchasedCarsCount = Reader.ReadInt32()
            PurchasedClothesCount = Reader.ReadInt32()
            DestroyedWaspsCount = Reader.ReadInt32()
            Outfit = Reader.ReadString(16, Encoding.ASCII)
            CompletedGagsCount = Reader.ReadInt32()
            ' ReadBytes returns a new array that replaces the preallocated one. At end of stream
            ' it can be shorter than asked, and then the matching fixed-count Stream.Write in Save
            ' throws.
            CompletedGags = Reader.ReadBytes(4)
            Unknown3 = Reader.ReadBytes(32)
            PurchasedCars = Reader.ReadBytes(3)
            PurchasedClothes = Reader.ReadBytes(4)
            Unknown4 = Reader.ReadBytes(5)
        End Sub

        ''' <summary>
        ''' Writes exactly the fields Load reads, in the same order. The writer is left undisposed
        ''' so the stream stays open for the chunks that follow.
        ''' </summary>
        Public Sub Save(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Dim I As Integer = 0
            While I < CardChunks.Length
                CardChunks(I).Save(Stream)
                I += 1
            End While

            Writer.Write(Unknown)

            I = 0
            While I < MissionChunks.Length
                MissionChunks(I).Save(Stream)
                I += 1
            End While

            Writer.Write(Unknown2)
            Writer.Write(PurchasedCarsCount)
            Writer.Write(PurchasedClothesCount)
            Writer.Write(DestroyedWaspsCount)
            Writer.Write(Outfit, 16, Encoding.ASCII)
            Writer.Write(CompletedGagsCount)
            ' Raw arrays go straight to the stream with fixed counts, so each array must hold at
            ' least that many bytes. The declarations (3, 31, 2, 3, 4 as upper bounds, giving 4,
            ' 32, 3, 4, 5 bytes) and Reset both provide that.
            Stream.Write(CompletedGags, 0, 4)
            Stream.Write(Unknown3, 0, 32)
            Stream.Write(PurchasedCars, 0, 3)
            Stream.Write(PurchasedClothes, 0, 4)
            Stream.Write(Unknown4, 0, 5)
        End Sub

        ''' <summary>
        ''' Returns the level to a fresh state: names become "NULL", counters become zero, and the
        ''' byte arrays are replaced by zeroed arrays of the exact lengths Save writes.
        ''' </summary>
        Public Sub Reset()
            Dim I As Integer = 0
            While I < CardChunks.Length
                CardChunks(I).Reset()
                I += 1
            End While
            Unknown = 0

            I = 0
            While I < MissionChunks.Length
                MissionChunks(I).Reset()
                I += 1
            End While
            Unknown2 = 0
            PurchasedCarsCount = 0
            PurchasedClothesCount = 0
            DestroyedWaspsCount = 0
            Outfit = "NULL"
            CompletedGagsCount = 0
            CompletedGags = New Byte() {0, 0, 0, 0}
            Unknown3 = New Byte() {0, 0, 0, 0, 0, 0, 0, 0, _
                0, 0, 0, 0, 0, 0, 0, 0, _
                0, 0, 0, 0, 0, 0, 0, 0, _
                0, 0, 0, 0, 0, 0, 0, 0}
            PurchasedCars = New Byte() {0, 0, 0}
            PurchasedClothes = New Byte() {0, 0, 0, 0}
            Unknown4 = New Byte() {0, 0, 0, 0, 0}
        End Sub
    End Class

    Public Class MissionChunk
        Public Name As String
        Public Completed As Integer
        Public Attempts As Integer
        Public Unknown As Integer
        Public Unknown2 As Integer
        Public Sub New()
        End Sub

        Public Sub Load(ByVal Stream As Stream)
            Dim Reader As New BinaryReader(Stream)
            Name = Reader.ReadString(16, Encoding.ASCII)
            Completed = Reader.ReadInt32()
            Attempts = Reader.ReadInt32()
            Unknown = Reader.ReadInt32()
            Unknown2 = Reader.ReadInt32()
        End Sub

        Public Sub Save(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Name, 16, Encoding.ASCII)
            Writer.Write(Completed)
            Writer.Write(Attempts)
            Writer.Write(Unknown)
            Writer.Write(Unknown2)
        End Sub

        Public Sub Reset()
            Name = "NULL"
            Completed = 0
            Attempts = 0
            Unknown = 0
            ' The hex literal is typed Integer, so this stores -1 with all bits set, unlike the
            ' zeros used for the other fields.
            Unknown2 = &HFFFFFFFF
        End Sub
    End Class

    Public Class CardChunk
        Public Name As String
        Public Collected As Byte
        Public Sub New()
        End Sub

        Public Sub Load(ByVal Stream As Stream)
            Dim Reader As New BinaryReader(Stream)
            Name = Reader.ReadString(16, Encoding.ASCII)
            Collected = Reader.ReadByte()
        End Sub

        Public Sub Save(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Name, 16, Encoding.ASCII)
            Writer.Write(Collected)
        End Sub

        Public Sub Reset()
            Name = "NULL"
            Collected = 0
        End Sub
    End Class
    Public Class CarChunk
        Public Name As String
        Public Health As Single
        Public Unknown As Single
        Public Sub New()
        End Sub

        Public Sub Load(ByVal Stream As Stream)
            Dim Reader As New BinaryReader(Stream)
            Name = Reader.ReadString(16, Encoding.ASCII)
            Health = Reader.ReadSingle()
            Unknown = Reader.ReadSingle()
        End Sub

        Public Sub Save(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Name, 16, Encoding.ASCII)
            Writer.Write(Health)
            Writer.Write(Unknown)
        End Sub

        ''' <summary>
        ''' Car defaults differ from the other chunks: the name is "n/a", Health is 1 and Unknown is
        ''' -1.
        ''' </summary>
        Public Sub Reset()
            Name = "n/a"
            Health = 1
            Unknown = -1
        End Sub
    End Class
    ''' <summary>
    ''' Two bytes written raw at the very start of the file; Reset fills them with a fixed pair.
    ''' </summary>
    Public Unknown(1) As Byte
    ''' <summary>
    ''' Save timestamp, set from the local clock by Reset and formatted by ToString.
    ''' </summary>
    Public Year As UInt16
    Public Month As Byte
    Public Day As Byte
    Public Hour As Byte
    Public Minute As Byte
    Public Second As Byte
    Public Unknown2 As Byte
    ''' <summary>
    ''' DisplayLevel and DisplayMission only drive the ToString label. They are stored separately
    ''' from Level and Mission further down.
    ''' </summary>
    Public DisplayLevel As Byte
    Public DisplayMission As Byte
    Public Unknown3(4) As Byte
    Public PlayerName As String
    Public LevelChunks(6) As LevelChunk
    Public Level As UInt32
    Public Mission As UInt32
    Public CompletedLevel As UInt32
    Public CompletedMission As UInt32
    Public Unknown4 As Integer
    Public Coins As Integer
    Public CarChunks(59) As CarChunk
    Public Unknown5 As Integer
    ''' <summary>
    ''' 1312 bytes, read and written as one block; Reset sets every one to &amp;HFF.
    ''' </summary>
    Public CollectableExistance(1311) As Byte
    Public Unknown6(7) As Byte
    Public Unknown7 As Single
    Public Unknown8 As Single
    Public Unknown9 As Single
    Public Unknown10(13) As Byte
    Public CardsCollected(6) As Byte

    ''' <summary>
    ''' Builds a list label. DisplayLevel 1 with DisplayMission 0 shows as "(TUT)"; otherwise, for
    ''' example, level 3 mission 5 gives "(L3 M5)". The label continues with month/day/year and
    ''' hour:minute:second, each part padded to at least two digits, so hour 9 becomes "09".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim LevelText As String = "("

        If (DisplayLevel = 1) And (DisplayMission = 0) Then
            LevelText &= "TUT"
        Else
            LevelText &= "L" & DisplayLevel & " M" & DisplayMission
        End If

        LevelText &= ") " & Month.ToString.PadLeft(2, "0"c) & "/" & _
            Day.ToString.PadLeft(2, "0"c) & "/" & _
            Year.ToString.PadLeft(2, "0"c) & " " & _
            Hour.ToString.PadLeft(2, "0"c) & ":" & _
            Minute.ToString.PadLeft(2, "0"c) & ":" & _
            Second.ToString.PadLeft(2, "0"c)
        Return LevelText
    End Function

    ''' <summary>
    ''' Allocates the 7 level chunks and 60 car chunks but sets no values. Call Reset or Load before
    ''' Save, since the string fields are still Nothing until then.
    ''' </summary>
    Public Sub New()
        Dim I As Integer = 0
        While I < LevelChunks.Length
            LevelChunks(I) = New LevelChunk()
            I += 1
        End While

        I = 0
        While I < CarChunks.Length
            CarChunks(I) = New CarChunk()
            I += 1
        End While
    End Sub

    ''' <summary>
    ''' Opens read-only with shared read access and closes the file in Finally, even if parsing
    ''' throws partway through.
    ''' </summary>
    Public Sub Load(ByVal FilePath As String)
        Dim Stream As New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            Load(Stream)
        Finally
            Stream.Close()
            Stream.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Parses the full layout from the stream's current position. The reader is kept undisposed so
    ''' that the nested chunk loads can keep using the same stream.
    ''' </summary>
    Public Sub Load(ByVal Stream As Stream)
        Dim Reader As New BinaryReader(Stream)
        Unknown = Reader.ReadBytes(2)
        Year = Reader.ReadUInt16()
        Month = Reader.ReadByte()
        Day = Reader.ReadByte()
        Hour = Reader.ReadByte()
        Minute = Reader.ReadByte()
        Second = Reader.ReadByte()
        Unknown2 = Reader.ReadByte()
        DisplayLevel = Reader.ReadByte()
        DisplayMission = Reader.ReadByte()
        Unknown3 = Reader.ReadBytes(5)
        PlayerName = Reader.ReadString(16, Encoding.ASCII)
        Dim I As Integer = 0
        ' Each LevelChunk consumes its cards, its missions and its trailing fields before the next
        ' one starts, so the loop order is the file order.
        While I < LevelChunks.Length
            LevelChunks(I).Load(Stream)
            I += 1
        End While
        Level = Reader.ReadUInt32()
        Mission = Reader.ReadUInt32()
        CompletedLevel = Reader.ReadUInt32()
        CompletedMission = Reader.ReadUInt32()
        Unknown4 = Reader.ReadInt32()
        Coins = Reader.ReadInt32()

        I = 0
        While I < CarChunks.Length
            CarChunks(I).Load(Stream)
            I += 1
        End While

        Unknown5 = Reader.ReadInt32()
        CollectableExistance = Reader.ReadBytes(1312)
        Unknown6 = Reader.ReadBytes(8)
        Unknown7 = Reader.ReadSingle()
        Unknown8 = Reader.ReadSingle()
        Unknown9 = Reader.ReadSingle()
        Unknown10 = Reader.ReadBytes(14)
        CardsCollected = Reader.ReadBytes(7)

        If Stream.Length = 7226 Then
            Stream.Close()
            Stream.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates an existing file, and FileShare.None blocks other openers while
    ''' the save is being written.
    ''' </summary>
    Public Sub Save(ByVal FilePath As String)
        Dim Stream As New FileStream(FilePath, FileMode.Create, FileAccess.Write, FileShare.None)
        Try
            Save(Stream)
        Finally
            Stream.Close()
            Stream.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Load(Stream): every field and chunk is written in the identical order, so a saved
    ''' file loads back into the same values.
    ''' </summary>
    Public Sub Save(ByVal Stream As Stream)
        Dim Writer As New BinaryWriter(Stream)
        ' Fixed-count raw writes need Unknown to hold at least 2 bytes. The same precondition
        ' holds for each array written this way below.
        Stream.Write(Unknown, 0, 2)
        Writer.Write(Year)
        Writer.Write(Month)
        Writer.Write(Day)
        Writer.Write(Hour)
        Writer.Write(Minute)
        Writer.Write(Second)
        Writer.Write(Unknown2)
        Writer.Write(DisplayLevel)
        Writer.Write(DisplayMission)
        Stream.Write(Unknown3, 0, 5)
        Writer.Write(PlayerName, 16, Encoding.ASCII)
        Dim I As Integer = 0
        While I < LevelChunks.Length
            LevelChunks(I).Save(Stream)
            I += 1
        End While
        Writer.Write(Level)
        Writer.Write(Mission)
        Writer.Write(CompletedLevel)
        Writer.Write(CompletedMission)
        Writer.Write(Unknown4)
        Writer.Write(Coins)

        I = 0
        While I < CarChunks.Length
            CarChunks(I).Save(Stream)
            I += 1
        End While

        Writer.Write(Unknown5)
        Stream.Write(CollectableExistance, 0, 1312)
        Stream.Write(Unknown6, 0, 8)
        Writer.Write(Unknown7)
        Writer.Write(Unknown8)
        Writer.Write(Unknown9)
        Stream.Write(Unknown10, 0, 14)
        Stream.Write(CardsCollected, 0, 7)
    End Sub

    ''' <summary>
    ''' Builds a new-game state: a timestamp from the current local time, tutorial display values
    ''' (level 1, mission 0) and a default player name. It also resets every level and car chunk,
    ''' sets all collectables to &amp;HFF and marks no cards as collected.
    ''' </summary>
    Public Sub Reset()
        Unknown = New Byte() {&HBA, &H7}
        ' Now.Year goes into a UInt16 and the other date and time parts into Byte. Each value
        ' fits, since months, days and clock parts are all below 256.
        Year = Now.Year
        Month = Now.Month
        Day = Now.Day
        Hour = Now.Hour
        Minute = Now.Minute
        Second = Now.Second
        Unknown2 = 0
        DisplayLevel = 1
        DisplayMission = 0
        Unknown3 = New Byte() {&H1A, &H1C, &H0, &H0, &HFF}
        PlayerName = "Player1"
        Dim I As Integer = 0
        While I < LevelChunks.Length
            LevelChunks(I).Reset()
            I += 1
        End While
        Level = 0
        Mission = 0
        CompletedLevel = 0
        CompletedMission = 0
        Unknown4 = 1
        Coins = 0

        I = 0
        While I < CarChunks.Length
            CarChunks(I).Reset()
            I += 1
        End While

        Unknown5 = 1

        ' Fills in place, so the array keeps its current length: 1312 from the declaration, or
        ' whatever count Load last read.
        I = 0
        While I < CollectableExistance.Length
            CollectableExistance(I) = &HFF
            I += 1
        End While

        Unknown6 = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Unknown7 = 0.88
        Unknown8 = 0.88
        Unknown9 = 1.0
        Unknown10 = New Byte() {&H1, &H1B, &H0, &H0, &HD, &HD, &HD, &HD, &HFF, &H4, &H0, &H0, &H0, &H1}

        ' Cleared in place rather than replaced, so CardsCollected keeps its current length: 7
        ' from the declaration, or the count last returned by ReadBytes in Load.
        I = 0
        While I < CardsCollected.Length
            CardsCollected(I) = 0
            I += 1
        End While
    End Sub
End Class
End Namespace
