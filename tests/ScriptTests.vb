Imports HitAndRun = DalnoZo.Radical.Simpsons.HitAndRun

Public Class ScriptTests
    ''' <summary>
    ''' The script has five lines: a comment, a call, a tab-indented call with a trailing comment,
    ''' an empty line and a call, with no final line break.
    ''' </summary>
    Private Const Text As String = "// Level script" & vbCrLf & "AddMission(""m1"");" & vbCrLf & vbTab & "SetMissionResetPlayerInCar(""m 1"", 5); // reset" & vbCrLf & vbCrLf & "GagBegin(""gag_x.p3d"");"

    <Fact> Public Sub LoadsCallsCommentsAndIndentationAndSavesThem()
        Dim Script As New HitAndRun.Script()
        Script.Load(New StringReader(Text))
        Assert.Equal(5, Script.Lines.Count)
        ' Comment text keeps the space after the slashes, so saving restores it.
        Assert.Equal(" Level script", Script.Lines(0).Comment)
        Dim Reset = DirectCast(Script.Lines(2), HitAndRun.Script.FunctionCall)
        Assert.Equal("SetMissionResetPlayerInCar", Reset.Name)
        Assert.Equal({"m 1", "5"}, Reset.Arguments)
        Assert.Equal(" reset", Reset.Comment)
        Assert.Equal(vbTab, Reset.Indentation)
        ' The empty line loads as a line that is not a call.
        Assert.IsNotType(Of HitAndRun.Script.FunctionCall)(Script.Lines(3))
        Dim Writer As New StringWriter()
        Script.Save(Writer)
        ' Saving must reproduce the input exactly, indentation, spacing and comments included.
        Assert.Equal(Text, Writer.ToString())
        ' KnownFunctions is looked up here by the lowercase name.
        Assert.Equal(1, HitAndRun.Script.KnownFunctions("gagbegin").MaxArgumentCount)
    End Sub
End Class
