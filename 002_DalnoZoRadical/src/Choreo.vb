' Reads and writes a brace-nested text format. It has containers (a type word, an optional quoted
' name, then a braced body closed by '};') and definitions (a name, values, then ';'), and it
' keeps '//' comments and blank lines as elements so a file can be saved back in the same shape.
' Load feeds each character to a state machine whose phase fields, open-container stack and
' per-line flags live on the instance, building the Elements tree. Save walks that tree and has
' each element write itself, with the public option fields controlling spacing, new lines,
' indentation and whether comments and blank lines come out.
Namespace DalnoZo.Radical
Public Class Choreo
#Region "Constants"
    ''' <summary>
    ''' States of the loader; ExpectingWhiteSpace acts as a gate that skips whitespace, then hands
    ''' the same character on to NextPhase.
    ''' </summary>
    Private Enum LoadPhase
        ExpectingContainerTypeOrDefinitionNameOrClosingBrace
        ExpectingSecondCommentForwardSlash
        InComment
        ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue
        ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon
        InContainerNameOrDefinitionStringValue
        InNonStringValue
        ExpectingWhiteSpace
        ExpectingSemicolon
    End Enum
    ''' <summary>
    ''' A bare Element is a line holding only a comment, or a blank line when Comment is Nothing;
    ''' subclasses reuse Comment for a trailing comment on their own line and call the base Write to
    ''' emit it plus the separator to the next sibling.
    ''' </summary>
    Public Class Element
        Protected Choreo As Choreo
        Public Comment As String
        ''' <summary>
        ''' Comment-only and blank lines are both dropped entirely when SaveComments is off.
        ''' </summary>
        Public Overridable Function ShouldBeWritten() As Boolean
            Return Choreo.SaveComments
        End Function
        ''' <summary>
        ''' Counts as blank for the next-line check unless it will print a comment.
        ''' </summary>
        Public Overridable Function IsBlank() As Boolean
            If Choreo.SaveComments AndAlso Comment IsNot Nothing Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Emits the comment, if any, then the separator to the next sibling: a new line plus
        ''' indentation, left bare when the next sibling is blank and SaveIndentationOnBlankLines is
        ''' off. The last element of a list writes no separator, so its caller decides what follows.
        ''' </summary>
        Public Overridable Sub Write(ByVal Writer As IO.TextWriter, ByRef Indentation As Integer, ByVal LastElement As Boolean, ByVal LastLine As Boolean, ByVal NextLineBlank As Boolean)
            If Choreo.SaveComments AndAlso Comment IsNot Nothing Then
                ' Without new lines, anything written after the comment would end up inside it.
                If Not Choreo.SaveNewLines Then Throw New Exception("Unable to save comment when not saving new lines.")
                Writer.Write("//" & Comment)
                If Not LastElement Then Writer.Write(vbNewLine & If(NextLineBlank AndAlso Not Choreo.SaveIndentationOnBlankLines, "", Choreo.GetIndentation(Indentation)))
            ElseIf Not LastElement AndAlso Choreo.SaveNewLines Then
                Writer.Write(vbNewLine & If(NextLineBlank AndAlso Not Choreo.SaveIndentationOnBlankLines, "", Choreo.GetIndentation(Indentation)))
            End If
        End Sub
        Public Overrides Function ToString() As String
            Dim StringWriter As New IO.StringWriter, Indentation As Integer = 0
            ' Writing as the last element at depth zero gives the text without a trailing
            ' separator.
            Write(StringWriter, Indentation, True, True, True)
            ToString = StringWriter.ToString()
            StringWriter.Close()
            StringWriter.Dispose()
        End Function
        Sub New(ByVal Choreo As Choreo, ByVal Comment As String)
            Me.Choreo = Choreo
            Me.Comment = Comment
        End Sub
    End Class
    Public Class Container : Inherits Element
        Public Type As String
        Public Name As String
        Public Elements As New List(Of Element)
        Public Overrides Function ShouldBeWritten() As Boolean
            Return True
        End Function
        Public Overrides Function IsBlank() As Boolean
            Return False
        End Function
        Public Overrides Sub Write(ByVal Writer As IO.TextWriter, ByRef Indentation As Integer, ByVal LastElement As Boolean, ByVal LastLine As Boolean, ByVal NextLineBlank As Boolean)
            Writer.Write(Type)
            If Name IsNot Nothing Then
                If Choreo.SaveSpaceBeforeDoubleQuote Then Writer.Write(" ")
                Writer.Write("""" & Name & """")
            End If
            ' The brace goes on its own line at the parent's indentation level, otherwise on the
            ' same line after an optional space.
            If Choreo.SaveNewLineBeforeOpenBrace AndAlso Choreo.SaveNewLines Then
                Writer.Write(vbNewLine & Choreo.GetIndentation(Indentation))
            ElseIf Choreo.SaveSpaceBeforeOpenBrace Then
                Writer.Write(" ")
            End If
            Writer.Write("{")
            ' Indentation is ByRef, so children see the raised level and nested containers raise
            ' it further; it is lowered again before the closing brace.
            Indentation += 1
            If Choreo.SaveNewLines Then Writer.Write(vbNewLine & Choreo.GetIndentation(Indentation))
            For Each Element As Element In Elements
                ' Last-ness is judged among this container's children only, so the last writable
                ' child leaves no new line and the closing brace's own new line follows instead.
                If Element.ShouldBeWritten() Then Element.Write(Writer, Indentation, Choreo.IsLastWritableElement(Element, Elements), False, Choreo.IsNextWritableElementBlank(Element, Elements))
            Next
            Indentation -= 1
            If Choreo.SaveNewLines Then Writer.Write(vbNewLine & Choreo.GetIndentation(Indentation))
            Writer.Write("};")
            ' Writes a comment stored on the container, then the separator. A comment that
            ' followed the opening brace on the same line is stored here, so it comes out after
            ' '};'.
            MyBase.Write(Writer, Indentation, LastElement, LastLine, NextLineBlank)
        End Sub
        Sub New(ByVal Choreo As Choreo, ByVal Type As String, ByVal Name As String)
            MyBase.New(Choreo, Nothing)
            Me.Type = Type
            Me.Name = Name
        End Sub
    End Class
    Public Class Definition : Inherits Element
        ''' <summary>
        ''' One value of a definition; IsStringValue decides whether it is written back in double
        ''' quotes.
        ''' </summary>
        Public Structure Value
            Private Choreo As Choreo
            Public Value As String
            Public IsStringValue As Boolean
            Public Sub Write(ByVal Writer As IO.TextWriter)
                ' A bare value always needs a space to part it from the name or previous value,
                ' while a quoted one may sit right against it. Example: name size, values 10 and
                ' "a", with SaveSpaceBeforeDoubleQuote off, give size 10"a";
                If Choreo.SaveSpaceBeforeDoubleQuote OrElse Not IsStringValue Then Writer.Write(" ")
                If IsStringValue Then
                    Writer.Write("""" & Value & """")
                Else
                    Writer.Write(Value)
                End If
            End Sub
            Sub New(ByVal Choreo As Choreo, ByVal Value As String, ByVal IsStringValue As Boolean)
                Me.Choreo = Choreo
                Me.Value = Value
                Me.IsStringValue = IsStringValue
            End Sub
        End Structure
        Public Name As String
        Public Values() As Value
        Public Overrides Function ShouldBeWritten() As Boolean
            Return True
        End Function
        Public Overrides Function IsBlank() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Writes the name, each value, ';', then the base part for a same-line comment and the
        ''' separator.
        ''' </summary>
        Public Overrides Sub Write(ByVal Writer As IO.TextWriter, ByRef Indentation As Integer, ByVal LastElement As Boolean, ByVal LastLine As Boolean, ByVal NextLineBlank As Boolean)
            Writer.Write(Name)
            For Each Value As Value In Values
                Value.Write(Writer)
            Next
            Writer.Write(";")
            MyBase.Write(Writer, Indentation, LastElement, LastLine, NextLineBlank)
        End Sub
        Sub New(ByVal Choreo As Choreo, ByVal Name As String, ByVal Values() As Value)
            MyBase.New(Choreo, Nothing)
            Me.Name = Name
            Me.Values = Values
        End Sub
    End Class
#End Region
#Region "Options"
    ''' <summary>
    ''' Formatting options read only while saving; the defaults put the brace on its own line,
    ''' indent four spaces per level and keep comments and blank lines.
    ''' </summary>
    Public SaveSpaceBeforeDoubleQuote As Boolean = True
    Public SaveNewLineBeforeOpenBrace As Boolean = True
    Public SaveSpaceBeforeOpenBrace As Boolean = True
    Public SaveNewLines As Boolean = True
    Public Indentation As String = "    "
    Public SaveComments As Boolean = True
    Public SaveIndentationOnBlankLines As Boolean = False
#End Region
#Region "Methods"
#Region "Utility"
    ''' <summary>
    ''' Repeats the Indentation string once per nesting level; depth 2 with the default gives eight
    ''' spaces, and zero or a negative count gives an empty string.
    ''' </summary>
    Public Function GetIndentation(ByVal Count As Integer) As String
        Dim I As Integer, Text As String = ""
        For I = 0 To Count - 1
            Text &= Me.Indentation
        Next
        Return Text
    End Function
    ''' <summary>
    ''' An element followed only by elements that ShouldBeWritten rejects counts as last, so it
    ''' writes no trailing separator. IndexOf matches by reference, since Element does not override
    ''' Equals.
    ''' </summary>
    Public Shared Function IsLastWritableElement(ByVal Element As Element, ByVal Elements As List(Of Element)) As Boolean
        For I As Integer = Elements.IndexOf(Element) + 1 To Elements.Count - 1
            If Elements(I).ShouldBeWritten() Then Return False
        Next
        Return True
    End Function
    Public Shared Function IsNextWritableElementBlank(ByVal Element As Element, ByVal Elements As List(Of Element)) As Boolean
        ' Only the element directly after is looked at; one that will not be written is not a
        ' blank line, so it does not take the indentation away. Past the end counts as blank.
        Dim Index As Integer = Elements.IndexOf(Element) + 1
        If Index >= Elements.Count Then Return True
        Return Elements(Index).ShouldBeWritten() AndAlso Elements(Index).IsBlank()
    End Function
#End Region
#Region "Load"
    ''' <summary>
    ''' Top-level elements in file order; a container is appended only once its closing brace is
    ''' read.
    ''' </summary>
    Public Elements As New List(Of Element)
    ''' <summary>
    ''' Loader state kept between characters: IncludeNewLine stays True while the current line has
    ''' produced nothing, LineElement is the container or definition begun on this line and takes a
    ''' trailing comment, and ContainerStack holds containers still open.
    ''' </summary>
    Private Phase As LoadPhase, NextPhase As LoadPhase, ContainerTypeOrDefinitionName As String, ContainerNameOrDefinitionValue As String, DefinitionValues As New List(Of Definition.Value), Comment As String, Line As Integer, ContainerStack As New List(Of Container), IncludeNewLine As Boolean, LineElement As Element
    Private Sub Reset()
        Phase = LoadPhase.ExpectingWhiteSpace
        NextPhase = LoadPhase.ExpectingContainerTypeOrDefinitionNameOrClosingBrace
        ContainerTypeOrDefinitionName = ""
        ContainerNameOrDefinitionValue = Nothing
        DefinitionValues.Clear()
        Comment = Nothing
        Line = 1
        ContainerStack.Clear()
        IncludeNewLine = True
        LineElement = Nothing
    End Sub
    ''' <summary>
    ''' Advances the state machine by one character. When a block switches Phase without returning,
    ''' the same character falls into the later blocks, which is how the character ending a gate or
    ''' token also starts the next token.
    ''' </summary>
    Private Sub InterpreteCharacter(ByVal Character As Char)
        If Phase = LoadPhase.ExpectingWhiteSpace Then
            If Character = "/"c Then
                Phase = LoadPhase.ExpectingSecondCommentForwardSlash
                Return
            ElseIf Char.IsWhiteSpace(Character) Then
                Return
            End If
            Phase = NextPhase
        End If
        If Phase = LoadPhase.ExpectingContainerTypeOrDefinitionNameOrClosingBrace Then
            If Character = "}"c Then
                ' The closed container joins the one below it on the stack, or the top-level list;
                ' with an empty stack Last throws, so a stray '}' fails the load.
                If ContainerStack.Count > 1 Then ContainerStack(ContainerStack.Count - 2).Elements.Add(ContainerStack.Last) Else Elements.Add(ContainerStack.Last)
                IncludeNewLine = False
                ContainerStack.RemoveAt(ContainerStack.Count - 1)
                Phase = LoadPhase.ExpectingSemicolon
                Return
            ElseIf Char.IsWhiteSpace(Character) Then
                ContainerNameOrDefinitionValue = Nothing
                Phase = LoadPhase.ExpectingWhiteSpace : NextPhase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue
                Return
            ElseIf Character = """"c Then
                ContainerNameOrDefinitionValue = Nothing
                Phase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue
            Else
                ' The type or name ends only at whitespace, a quote or '}'.
                ContainerTypeOrDefinitionName &= Character
                IncludeNewLine = False
                Return
            End If
        End If
        If Phase = LoadPhase.ExpectingSecondCommentForwardSlash Then
            If Character = "/"c Then
                Phase = LoadPhase.InComment
                Comment = ""
                Return
            Else
                Throw New Exception("Unexpected '" & Character & "' when expecting second comment forward slash on line " & Line & ".")
            End If
        End If
        If Phase = LoadPhase.InComment Then
            ' The line feed ends the comment: it attaches to the element begun on this line, or
            ' else becomes a comment-only line in the innermost open container or at the top
            ' level. Clearing IncludeNewLine keeps Load from also adding a blank line for it.
            If Character = ControlChars.Lf Then
                If LineElement IsNot Nothing Then
                    LineElement.Comment = Comment
                ElseIf ContainerStack.Count > 0 Then
                    ContainerStack.Last.Elements.Add(New Element(Me, Comment))
                Else
                    Elements.Add(New Element(Me, Comment))
                End If
                IncludeNewLine = False
                Phase = LoadPhase.ExpectingWhiteSpace
                Return
            Else
                ' Text after '//' is kept verbatim, leading spaces included, since Write puts back
                ' only the two slashes.
                Comment &= Character
                Return
            End If
        End If
        If Phase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon OrElse Phase = LoadPhase.ExpectingSemicolon Then
            ' ';' either completes a definition from the collected name and values, or, in
            ' ExpectingSemicolon, just consumes the ';' of '};'.
            If Character = ";"c Then
                If Phase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon Then
                    ' ToArray takes a copy, so clearing DefinitionValues for the next definition
                    ' leaves this one intact. Definitions go into the innermost open container, so
                    ' one at top level makes Last throw.
                    LineElement = New Definition(Me, ContainerTypeOrDefinitionName, DefinitionValues.ToArray())
                    ContainerStack.Last.Elements.Add(LineElement)
                    IncludeNewLine = False
                End If
                Phase = LoadPhase.ExpectingWhiteSpace
                NextPhase = LoadPhase.ExpectingContainerTypeOrDefinitionNameOrClosingBrace
                ContainerTypeOrDefinitionName = ""
                Return
            ElseIf Phase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon AndAlso Character = "{"c Then
                ' '{' after a quoted value: the string just read becomes the container name.
                Dim Container As New Container(Me, ContainerTypeOrDefinitionName, ContainerNameOrDefinitionValue)
                LineElement = Container
                ContainerStack.Add(Container)
                IncludeNewLine = False
                Phase = LoadPhase.ExpectingWhiteSpace
                NextPhase = LoadPhase.ExpectingContainerTypeOrDefinitionNameOrClosingBrace
                ContainerTypeOrDefinitionName = ""
                Return
            End If
        End If
        If Phase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue OrElse Phase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon Then
            ' '{' right after the type gives an unnamed container, written back with no name.
            If Phase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue AndAlso Character = "{"c Then
                Dim Container As New Container(Me, ContainerTypeOrDefinitionName, Nothing)
                LineElement = Container
                ContainerStack.Add(Container)
                IncludeNewLine = False
                Phase = LoadPhase.ExpectingWhiteSpace
                NextPhase = LoadPhase.ExpectingContainerTypeOrDefinitionNameOrClosingBrace
                ContainerTypeOrDefinitionName = ""
                Return
            ElseIf Character = """"c Then
                ' Values are cleared only when a first value starts, which also discards a
                ' container name left in the list.
                If Phase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue Then DefinitionValues.Clear()
                Phase = LoadPhase.InContainerNameOrDefinitionStringValue
                ContainerNameOrDefinitionValue = ""
                Return
            End If
            ' Any other character starts a bare value and falls through so the InNonStringValue
            ' block appends it.
            If Phase = LoadPhase.ExpectingContainerNameOrOpeningBraceOrFirstDefinitionValue Then DefinitionValues.Clear()
            Phase = LoadPhase.InNonStringValue
            ContainerNameOrDefinitionValue = ""
        End If
        If Phase = LoadPhase.InContainerNameOrDefinitionStringValue Then
            If Character = """"c Then
                Phase = LoadPhase.ExpectingWhiteSpace
                NextPhase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon
                ' Quoted text may hold any character but a double quote, whitespace and ';'
                ' included.
                DefinitionValues.Add(New Definition.Value(Me, ContainerNameOrDefinitionValue, True))
                IncludeNewLine = False
            Else
                ContainerNameOrDefinitionValue &= Character
            End If
        ElseIf Phase = LoadPhase.InNonStringValue Then
            If Char.IsWhiteSpace(Character) Then
                Phase = LoadPhase.ExpectingWhiteSpace
                NextPhase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon
                DefinitionValues.Add(New Definition.Value(Me, ContainerNameOrDefinitionValue, False))
                IncludeNewLine = False
            ElseIf Character = ";"c Then
                DefinitionValues.Add(New Definition.Value(Me, ContainerNameOrDefinitionValue, False))
                Phase = LoadPhase.ExpectingOpeningBraceOrSubsequentDefinitionValueOrSemicolon
                InterpreteCharacter(Character)
            Else
                ContainerNameOrDefinitionValue &= Character
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parses the whole reader into Elements, dropping every carriage return so CRLF and LF input
    ''' parse alike.
    ''' </summary>
    Public Sub Load(ByVal Reader As IO.TextReader)
        Reset()
        Do
            Dim Input As Integer = Reader.Read()
            If Input = -1 Then Exit Do
            Dim Character As Char = ChrW(Input)
            If Character = ControlChars.Cr Then Continue Do ' Carriage return (\r)
            If Character = ControlChars.Lf Then Line += 1
            InterpreteCharacter(Character)
            ' After the character is handled, a line that produced nothing becomes a blank
            ' Element, and the per-line state resets so a comment on the next line cannot attach
            ' to this line's element.
            If Character = ControlChars.Lf Then ' Newline (\n)
                If IncludeNewLine Then
                    If ContainerStack.Count > 0 Then
                        ContainerStack.Last.Elements.Add(New Element(Me, Nothing))
                    Else
                        Elements.Add(New Element(Me, Nothing))
                    End If
                End If
                IncludeNewLine = True
                LineElement = Nothing
            End If
        Loop
        ' A comment on a last line with no final line feed is flushed the same way a line feed
        ' would.
        If Phase = LoadPhase.InComment Then
            If LineElement IsNot Nothing Then
                LineElement.Comment = Comment
            ElseIf ContainerStack.Count > 0 Then
                ContainerStack.Last.Elements.Add(New Element(Me, Comment))
            Else
                Elements.Add(New Element(Me, Comment))
            End If
            IncludeNewLine = False
        End If
        ' The final line is blank when the input ends with a line feed or is empty. Example: 'a {'
        ' LF '};' LF gives a container then a blank Element; on saving with comments on, the
        ' container writes a separator because a writable element follows, and the blank one,
        ' being last, writes nothing, so the output ends with a new line.
        If IncludeNewLine Then
            If ContainerStack.Count > 0 Then
                ContainerStack.Last.Elements.Add(New Element(Me, Nothing))
            Else
                Elements.Add(New Element(Me, Nothing))
            End If
        End If
    End Sub
    Public Sub Load(ByVal Path As String)
        ' Reads with Encoding.Default, the same encoding Save(Path) writes with.
        Using Reader As New IO.StreamReader(Path, Text.Encoding.Default)
            Load(Reader)
        End Using
    End Sub
#End Region
#Region "Save"
    ''' <summary>
    ''' Writes the top-level elements at depth zero; the final writable one ends the output without
    ''' a separator.
    ''' </summary>
    Public Sub Save(ByVal Writer As IO.TextWriter)
        Dim Indentation As Integer = 0
        For Each Element As Element In Elements
            If Element.ShouldBeWritten() Then
                Dim LastElement As Boolean = IsLastWritableElement(Element, Elements)
                Element.Write(Writer, Indentation, LastElement, LastElement, IsNextWritableElementBlank(Element, Elements))
            End If
        Next
    End Sub
    Public Sub Save(ByVal Path As String)
        ' False makes the writer overwrite an existing file rather than append to it.
        Using Writer As New IO.StreamWriter(Path, False, Text.Encoding.Default)
            Save(Writer)
        End Using
    End Sub
#End Region
#End Region
End Class
End Namespace
