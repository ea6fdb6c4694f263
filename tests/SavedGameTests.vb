Imports HitAndRun = DalnoZo.Radical.Simpsons.HitAndRun

Public Class SavedGameTests
    <Fact> Public Sub ResetSavesAndLoadsBack()
        Dim Game As New HitAndRun.SavedGame()
        ' Reset fills default entries, and untouched ones come back after the round trip as "n/a",
        ' "NULL" and -1.
        Game.Reset()
        Game.PlayerName = "Homer" : Game.Coins = 250
        Game.LevelChunks(1).MissionChunks(2).Name = "m2" : Game.CarChunks(3).Health = 0.5
        Game.Year = 2004 : Game.Month = 9 : Game.Day = 16 : Game.Hour = 8 : Game.Minute = 5 : Game.Second = 3
        ' ToString gives a tag for the displayed level and mission, then the saved date and time.
        Assert.Equal("(TUT) 09/16/2004 08:05:03", Game.ToString())
        Dim Saved As New MemoryStream()
        Game.Save(Saved)
        Dim Loaded As New HitAndRun.SavedGame()
        Loaded.Load(New MemoryStream(Saved.ToArray()))
        Assert.Equal({"Homer", "m2", "n/a", "NULL"}, {Loaded.PlayerName, Loaded.LevelChunks(1).MissionChunks(2).Name, Loaded.CarChunks(0).Name, Loaded.LevelChunks(6).CardChunks(6).Name})
        Assert.Equal(250, Loaded.Coins)
        Assert.Equal(0.5F, Loaded.CarChunks(3).Health)
        Assert.Equal(-1, Loaded.LevelChunks(0).MissionChunks(0).Unknown2)
        Loaded.DisplayLevel = 2 : Loaded.DisplayMission = 3
        ' Display level 2 and mission 3 turn the tag into "(L2 M3)".
        Assert.Equal("(L2 M3) 09/16/2004 08:05:03", Loaded.ToString())
        Dim Again As New MemoryStream()
        ' Restoring display level 1 and mission 0 must reproduce the first save byte for byte.
        Loaded.DisplayLevel = 1 : Loaded.DisplayMission = 0
        Loaded.Save(Again)
        Assert.Equal(Saved.ToArray(), Again.ToArray())
    End Sub
End Class
