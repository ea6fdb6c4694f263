''' <summary>
''' Loads a small choreo text through Radical.Choreo, checks the parsed tree of comments,
''' containers, definitions and their values, then saves it and loads the saved text again to show
''' the round trip is stable.
''' </summary>
Public Class ChoreoTests
    ''' <summary>
    ''' The text mixes a standalone comment, trailing comments, a blank line inside a block, a
    ''' nameless container and "y  2" with two spaces, which is the only thing saving changes.
    ''' </summary>
    Private Const Text As String = "// A comment" & vbCrLf & "root ""main""" & vbCrLf & "{" & vbCrLf & "    size 10 ""a"";// one" & vbCrLf & vbCrLf &
        "    child ""c""" & vbCrLf & "    {" & vbCrLf & "        x 1;" & vbCrLf & "    };" & vbCrLf &
        "    group" & vbCrLf & "    {" & vbCrLf & "        y  2;// last" & vbCrLf & "    };" & vbCrLf & "};"

    Private Shared Function Save(ByVal Choreo As Radical.Choreo) As String
        Dim Writer As New StringWriter()
        Choreo.Save(Writer)
        Return Writer.ToString()
    End Function

    <Fact> Public Sub LoadsTheTreeAndSavesItBack()
        Dim Choreo As New Radical.Choreo()
        Choreo.Load(New StringReader(Text))
        Assert.Equal(" A comment", Choreo.Elements(0).Comment)
        Dim Root = DirectCast(Choreo.Elements(1), Radical.Choreo.Container)
        Assert.Equal({"root", "main"}, {Root.Type, Root.Name})
        Dim Size = DirectCast(Root.Elements(0), Radical.Choreo.Definition)
        Assert.Equal({"10", "a"}, Size.Values.Select(Function(V) V.Value))
        Assert.Equal({False, True}, Size.Values.Select(Function(V) V.IsStringValue))
        Assert.Equal(" one", Size.Comment)
        ' Between the size definition and the child block is the blank line, which takes element 1
        ' and carries no comment.
        Assert.Null(Root.Elements(1).Comment)
        Assert.Equal("x", DirectCast(DirectCast(Root.Elements(2), Radical.Choreo.Container).Elements(0), Radical.Choreo.Definition).Name)
        ' A nameless container, two spaces after a name, a comment on a block's last line.
        Dim Group = DirectCast(Root.Elements(3), Radical.Choreo.Container)
        Assert.Null(Group.Name)
        Assert.Equal({"2"}, DirectCast(Group.Elements.Single(), Radical.Choreo.Definition).Values.Select(Function(V) V.Value))
        Assert.Equal(4, Root.Elements.Count)
        ' The output matches the input except for the doubled space, and a second load and save
        ' gives the same text again.
        Assert.Equal(Text.Replace("y  2", "y 2"), Save(Choreo))
        Dim Again As New Radical.Choreo()
        Again.Load(New StringReader(Save(Choreo)))
        Assert.Equal(Text.Replace("y  2", "y 2"), Save(Again))
    End Sub
End Class
