#Region " Imports "

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Text
Imports System.IO

#End Region

Namespace DalnoZo.Radical.Simpsons.HitAndRun

''' <summary>
''' Holds a script as an ordered list of Lines plus the formatting flags every Line reads at write
''' time. Changing a flag affects all lines on the next Save.
''' </summary>
Public Class Script

#Region " Save Options "
#Region " Comments "

    ''' <summary>
    ''' Gets or sets whether or not comments will be included in the script.
    ''' </summary>
    Public SaveComments As Boolean = True

    ''' <summary>
    ''' Gets or sets whether or not space is saved before comments.
    ''' </summary>
    Public SaveSpaceBeforeComments As Boolean = True

#End Region
#Region " Indentation "

    ''' <summary>
    ''' Gets or sets whether or not to include indentation in the script.
    ''' </summary>
    ''' <value><c>true</c> to include indentation in the script; otherwise, <c>false</c>.</value>
    Public SaveIndentation As Boolean = True

#End Region
#Region " New Lines "

    ''' <summary>
    ''' Gets or sets whether or not to include newlines at the end of each call.
    ''' </summary>
    ''' <value><c>true</c> to include new lines; otherwise, <c>false</c>.</value>
    Public SaveNewLines As Boolean = True

#End Region
#Region " Semicolon "

    ''' <summary>
    ''' Gets or sets whether or not Semicolons should be included in the last call.
    ''' Other calls will always have semicolons at the end.
    ''' </summary>
    ''' <value><c>true</c> to save semicolons in the last call; otherwise, <c>false</c>.</value>
    Public SaveSemicolonOnLastLine As Boolean = True

#End Region
#Region " Arguments "

    ''' <summary>
    ''' Gets or sets whether or not Spaces are included after left Parentheses in Calls
    ''' </summary>
    ''' <value><c>true</c> to save spaces after left Parentheses; otherwise, <c>false</c>.</value>
    Public SaveSpaceAfterLeftParentheses As Boolean = False

    ''' <summary>
    ''' Gets or sets whether or not Spaces are included before right Parentheses in Calls
    ''' </summary>
    ''' <value><c>true</c> to include spaces before right Parentheses; otherwise, <c>false</c>.</value>
    Public SaveSpaceBeforeRightParentheses As Boolean = False

    ''' <summary>
    ''' Gets or sets whether or not Commas are followed by spaces in calls.
    ''' </summary>
    ''' <value><c>true</c> to save Spaces after Commas in calls; otherwise, <c>false</c>.</value>
    Public SaveSpaceAfterCommas As Boolean = True

    ''' <summary>
    ''' Gets or sets whether or not temporary symbols or spaces should be surrounded by double quotes.
    ''' </summary>
    Public SaveUnrequiredDoubleQuotes As Boolean = True

#End Region
#End Region
#Region " Readding Options "

    ''' <summary>
    ''' Initialize a new instance of the <see cref="Script"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region
#Region " Properties "

    ''' <summary>
    ''' Gets or Set the line in the script.
    ''' </summary>
    Public Lines As List(Of Line) = New List(Of Line)

    ''' <summary>
    ''' Gets or sets whether or not to save blank lines
    ''' </summary>
    Public SaveBlankLines As Boolean = True

#End Region
#Region " Enumerations "

    ''' <summary>
    ''' Enumeration for the types of known function calls.
    ''' </summary>
    Public Enum KnownFunctionType
        VehicleSelectInfo ' VehicleSelect Info functions
        Actor             ' Actor functions
        Gag               ' Gags
        Car               ' Car Handeling
        Miscellaneous     ' Miscellaneous functions
        [Character]       ' Character Functions, shared by peds and players
    End Enum

#End Region
#Region " Classes "

    ''' <summary>
    ''' Represents a function that is known.
    ''' </summary>
    Public Class KnownFunction

        ''' <summary>
        ''' Category used only for grouping; the parser and writer ignore it.
        ''' </summary>
        Public KnownFunctionType As KnownFunctionType

        ''' <summary>
        ''' Gets or sets the name of the function call.
        ''' </summary>
        Public Name As String

        ''' <summary>
        ''' The minimum number of arguments the function call can take.
        ''' </summary>
        Public MinArgumentCount As Int32

        ''' <summary>
        ''' The maximum number of arguments the function call can take.
        ''' </summary>
        Public MaxArgumentCount As Int32

        ''' <summary>
        ''' The description of a specific function call.
        ''' </summary>
        Public Description As String

        ''' <summary>
        ''' The constructor is Friend, so entries are built only inside this assembly, here by
        ''' SetKnownFunction.
        ''' </summary>
        Friend Sub New(KnownFunctionType As KnownFunctionType, Name As String, MinArgumentCount As Int32, MaxArgumentCount As Int32, Description As String)
            Me.KnownFunctionType = KnownFunctionType
            Me.Name = Name
            Me.MinArgumentCount = MinArgumentCount
            Me.MaxArgumentCount = MaxArgumentCount
            Me.Description = Description
        End Sub

    End Class

    ''' <summary>
    ''' Represents a Line of code in a script.
    ''' </summary>
    Public Class Line

        ''' <summary>
        ''' The associated Script.
        ''' </summary>
        Protected Script As Script

        ''' <summary>
        ''' Gets or sets the text comment that is associated with this line.
        ''' </summary>
        ''' <remarks>Used for writing or reading Comments as opposed to Reading.</remarks>
        Public Comment As String

        ''' <summary>
        ''' Gets or sets the Indentation to be used by this line.
        ''' </summary>
        Public Indentation As String

        ''' <summary>
        ''' Gets whether or not this line should be written to a file upon save.
        ''' </summary>
        Public Overridable Function ShouldBeWritten() As Boolean
            'If this line is intended to be indented and if "SaveIndentation" tells us to save intended lines
            If Script.SaveIndentation AndAlso Indentation.Length > 0 Then
                ' An indented line is written even if it has no comment or comments are off. In
                ' that case it holds only its indentation.
                Return True
            End If

            'If this line is a comment, and if "SaveComments" tells us to save comments.
            If Comment IsNot Nothing AndAlso Script.SaveComments Then
                ' Comment lines are written even when SaveBlankLines is False.
                Return True
            End If

            'If blank lines are to be saved.
            If Script.SaveNewLines AndAlso Script.SaveBlankLines Then
                ' A blank Line writes only a newline, so with SaveNewLines off it would write
                ' nothing. Returning False keeps such lines from counting as writable. This
                ' matters because the last writable line decides whether the final call gets its
                ' semicolon and newline.
                Return True
            End If

            Return False
        End Function

#Region " Constructor "

        ''' <param name="Script">The Script which owns the current line.</param>
        ''' <param name="Comment">The Comment associated with the current line.</param>
        ''' <param name="Indentation">The Indentation to be used by the current line.</param>
        Public Sub New(Script As Script, Comment As String, Indentation As String)
            ' Set the private fields.
            Me.Script = Script
            ' Nothing means no comment, while an empty string still writes a bare "//".
            Me.Comment = Comment
            ' Indentation must not be Nothing, because ShouldBeWritten reads its Length. Load
            ' always passes a string.
            Me.Indentation = Indentation
        End Sub

#End Region
#Region " Writing "

        ''' <summary>
        ''' Writes the indentation to the file
        ''' </summary>
        ''' <param name="Writer">The File to be written to.</param>
        Public Sub WriteIndentation(Writer As TextWriter)
            ' Indentation is written exactly as read, with tabs and spaces unchanged.
            If Script.SaveIndentation Then
                Writer.Write(Indentation)
            End If
        End Sub

        ''' <summary>
        ''' Writes the Comment to the file
        ''' </summary>
        ''' <param name="Writer">The File to be written to.</param>
        ''' <param name="AnythingOnLine">A value indicating whether anything has already been written on the current line.</param>
        Public Sub WriteComment(Writer As TextWriter, AnythingOnLine As Boolean)
            If Comment IsNot Nothing AndAlso Script.SaveComments Then
                ' Line.Write passes False, so a standalone comment follows its indentation with no
                ' extra space.
                If Script.SaveSpaceBeforeComments AndAlso AnythingOnLine Then
                    Writer.Write(" ")
                End If

                ' Comment text is stored without "//" and written back as is, keeping any leading
                ' space.
                Writer.Write("//" + Comment)
            End If
        End Sub

        ''' <summary>
        ''' Writes the semicolon (maybe) to the file
        ''' </summary>
        ''' <param name="Writer">The File to be written to.</param>
        ''' <param name="LastLine">A value indicating whether the line is the last in the file.</param>
        Public Sub WriteSemicolon(Writer As TextWriter, LastLine As Boolean)
            ' Every call except the last writable one gets a semicolon whatever the flag says,
            ' since on load ';' is what ends a call.
            If Script.SaveSemicolonOnLastLine OrElse Not LastLine Then
                Writer.Write(";")
            End If
        End Sub

        ''' <summary>
        ''' Writes a new line to the file (maybe)
        ''' </summary>
        ''' <param name="Writer">The File to be written to.</param>
        ''' <param name="LastLine">A value indicating whether the line is the last in the file.</param>
        Public Sub WriteNewLine(Writer As TextWriter, LastLine As Boolean)
            ' The last writable line never ends with a newline. vbNewLine is CR LF, and Load drops
            ' the CR.
            If Not LastLine AndAlso Script.SaveNewLines Then
                Writer.Write(vbNewLine)
            End If
        End Sub

        ''' <summary>
        ''' Writes the current line to a file.
        ''' </summary>
        ''' <param name="Writer">The File to be written to.</param>
        ''' <param name="LastLine">A value indicating whether the line is the last in the file.</param>
        ''' <remarks>Overriden by <see cref="FunctionCall"/> and other derived classes.</remarks>
        Public Overridable Sub Write(Writer As TextWriter, LastLine As Boolean)
            ' A standalone Line never gets a semicolon. Its comment, if any, is the only content
            ' after the indentation.
            WriteIndentation(Writer)
            WriteComment(Writer, False)
            WriteNewLine(Writer, LastLine)
        End Sub

        ''' <summary>
        ''' Returns a <see cref="System.String"/> that represents the current <see cref="Line"/>.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim Writer As New StringWriter
            Dim Index As Int32 = 0

            ' Passing True drops the trailing newline. Whether a semicolon appears follows
            ' SaveSemicolonOnLastLine.
            Write(Writer, True)

            ToString = Writer.ToString()
            Writer.Close()
            Writer.Dispose()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Represents a Function Call.
    ''' </summary>
    Public Class FunctionCall : Inherits Line

        ''' <summary>
        ''' Gets or sets the name of the function call.
        ''' </summary>
        Public Name As String

        ''' <summary>
        ''' Gets or sets the arguments passed to this function call.
        ''' </summary>
        Public Arguments As String()

        ''' <summary>
        ''' Gets whether or not this function call should be saved in the target file.
        ''' </summary>
        Public Overrides Function ShouldBeWritten() As Boolean
            ' Calls are written whatever the format flags say.
            Return True
        End Function

        ''' <param name="Script">The <see cref="Script"/> which owns the current <see cref="FunctionCall"/>.</param>
        ''' <param name="Comment">The text Comment associated with this <see cref="FunctionCall"/>.</param>
        ''' <param name="Name">The name of the funcation represented by this <see cref="FunctionCall"/></param>
        ''' <param name="Arguments">The arguments being passed to this call.</param>
        ''' <param name="Indentation">The <see cref="String"/> which represents the Indentation of the previous line that is not a whitespace or empty.</param>
        Public Sub New(Script As Script, Comment As String, Name As String, Arguments As String(), Indentation As String)
            MyBase.New(Script, Comment, Indentation)

            Me.Name = Name
            ' The array itself is kept, not copied, so later changes to its items show up on save.
            Me.Arguments = Arguments
        End Sub

        ''' <summary>
        ''' Decides whether an argument must be wrapped in quotes on save. Argument must not be
        ''' Nothing, since its Length is read first.
        ''' </summary>
        Public Shared Function ArgumentNeedsEscaping(Script As Script, Argument As String) As Boolean
            'If the argument is empty
            If Argument.Length = 0 Then
                ' An empty argument must be quoted. Written bare, Foo() reloads with no arguments,
                ' while Foo("") reloads with one empty argument.
                Return True
            End If

            'If the argument contains a plus sign
            If Argument.Contains("+") Then
                Return True
            End If

            'If the argument contains a comma
            If Argument.Contains(",") Then
                ' Commas, semicolons and slashes have meaning on load (argument separator, call
                ' end, comment start), so they survive only inside quotes.
                Return True
            End If

            'If the argument contains a dollar sign
            If Argument.Contains("$") Then
                Return True
            End If

            'If the argument contains a semicolon
            If Argument.Contains(";") Then
                Return True
            End If

            'If the argument contains a forward slash
            If Argument.Contains("/") Then
                Return True
            End If

            'If the argument isn't numeric
            If Script.SaveUnrequiredDoubleQuotes AndAlso Not IsNumeric(Argument) Then
                ' With SaveUnrequiredDoubleQuotes on, every value that IsNumeric rejects is
                ' quoted. With it off, a plain word such as Foo is written bare unless another
                ' rule quotes it.
                Return True
            End If

            'If the argument contains a character that should be ignored, then it needs escaping.
            If ContainsIgnored(Argument) Then
                ' Load drops whitespace outside quotes, so a value with spaces or tabs keeps them
                ' only when quoted.
                Return True
            End If

            'No more reasons to escape the argument.
            Return False
        End Function

        Public Shared Function ArgumentEscape(Script As Script, Argument As String) As String
            'If we need to escape the argument
            If ArgumentNeedsEscaping(Script, Argument) Then
                Return """" + Argument + """"
            End If

            'No need to escape the argument.
            Return Argument
        End Function

        Public Overrides Sub Write(Writer As TextWriter, LastLine As Boolean)
            WriteIndentation(Writer)
            Writer.Write(Name)
            Writer.Write("(")

            ' Arguments must not be Nothing, because Count here is the LINQ extension over the
            ' array.
            If Arguments.Count > 0 Then
                If Script.SaveSpaceAfterLeftParentheses Then
                    Writer.Write(" ")
                End If

                For I As Int32 = 0 To Arguments.Count - 1
                    'Get the temp argument
                    Dim TempArgument As String = Arguments(I)

                    'Get the escaped argument.
                    Dim EscapedArgument As String = ArgumentEscape(Script, TempArgument)

                    'Write the argument.
                    Writer.Write(EscapedArgument)

                    'If it's not the last argument
                    If I < Arguments.Count - 1 Then
                        Writer.Write(",")

                        If Script.SaveSpaceAfterCommas Then
                            Writer.Write(" ")
                        End If
                    End If
                Next

                If Script.SaveSpaceBeforeRightParentheses Then
                    Writer.Write(" ")
                End If
            Else
                ' An empty list gets at most one space, giving "Foo( )" when either spacing flag
                ' is set.
                If Script.SaveSpaceAfterLeftParentheses OrElse Script.SaveSpaceBeforeRightParentheses Then Writer.Write(" ")
            End If

            Writer.Write(")")

            ' The semicolon must come before the comment. Written after "//", it would become
            ' comment text on reload and the call would not end.
            WriteSemicolon(Writer, LastLine)
            ' True lets a space separate the comment from the call when SaveSpaceBeforeComments is
            ' set.
            WriteComment(Writer, True)
            WriteNewLine(Writer, LastLine)
        End Sub

    End Class

#End Region
#Region " Methods "

    ''' <summary>
    ''' Gets whether or not the specified <see cref="Line"/> in <paramref name="Lines"/>
    ''' is the last writable <see cref="Line"/>.
    ''' </summary>
    Public Shared Function IsLastWritableLine(Line As Line, Lines As List(Of Line)) As Boolean
        'Loop through the remaining Lines in the Collection
        For I As Int32 = Lines.IndexOf(Line) + 1 To Lines.Count - 1

            'If the current line should be saved
            If Lines(I).ShouldBeWritten Then
                'A later line will be written.
                Return False
            End If

        Next

        'If the above loop didn't find a line that should be written.
        Return True
    End Function

    ''' <summary>
    ''' Gets whether or not a specific character should be ignored.
    ''' </summary>
    ''' <param name="Character">The character to be analyzed.</param>
    Public Shared Function IsIgnored(Character As Char) As Boolean
        'Return whether or not the character should be ignored.
        Return Char.IsWhiteSpace(Character)
    End Function

    ''' <summary>
    ''' Gets whether or not the text contains a character which should be ignored.
    ''' </summary>
    ''' <param name="Text">The text to be analyzed.</param>
    Public Shared Function ContainsIgnored(Text As String) As Boolean
        'Loop through the characters in the current text.
        For I As Int32 = 0 To Text.Length - 1
            'If the current character should be ignored
            If IsIgnored(Text.Chars(I)) Then
                'Return True
                Return True
            End If
        Next

        'No characters were found to be ignored.
        Return False
    End Function

    ''' <summary>
    ''' Saves the loaded lines of code to the specified file (<paramref name="Path"/>).
    ''' </summary>
    ''' <param name="Path">The target path.</param>
    Public Sub Save(Path As String)
        ' Encoding.Default is the system ANSI code page on .NET Framework, matching Load. Passing
        ' False overwrites any existing file.
        Dim Writer As New StreamWriter(Path, False, Encoding.Default)
        Save(Writer)
        Writer.Close()
    End Sub

    ''' <summary>
    ''' Saves the loaded lines of code to the specified <see cref="TextWriter"/> (<paramref name="Writer"/>).
    ''' </summary>
    ''' <param name="Writer">The target <see cref="TextWriter"/>.</param>
    Public Sub Save(Writer As TextWriter)
        'Loop through the lines that need to be written.
        For I As Int32 = 0 To Lines.Count - 1
            ' IsLastWritableLine scans every later line for each written line, so saving is
            ' quadratic in the line count. Its IndexOf takes the first match, so a Line held twice
            ' in Lines is judged from its first position.
            If Lines(I).ShouldBeWritten Then
                'Write the current line
                Lines(I).Write(Writer, IsLastWritableLine(Lines(I), Lines))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the loaded script.
    ''' </summary>
    Public Sub Reset()
        ' Clears Lines only. Format flags and the shared KnownFunctions catalogue are kept.
        Lines.Clear()
    End Sub

    ''' <summary>
    '''  Loads the code from the text file at <paramref name="Path"/>.
    ''' </summary>
    ''' <param name="Path">The path to the file to be read.</param>
    Public Sub Load(Path As String)
        'Create a reader for the file in question.
        Dim Reader As New StreamReader(Path, Encoding.Default)
        ' Load appends to Lines, so call Reset first to replace the current content.
        Load(Reader)
        Reader.Close()
    End Sub

    ''' <summary>
    ''' Loads the lines of code from the <see cref="TextReader"/> <paramref name="Reader"/>.
    ''' </summary>
    ''' <param name="Reader">The <see cref="TextReader"/> to load from.</param>
    Public Sub Load(Reader As TextReader)
        Dim InArgument As Boolean = False      ' Is the current queue an argument?
        Dim InCall As Boolean = True           ' Do we need to know the name first?
        Dim SlashCount As Int32 = 0            ' The number of adjacent slash characters; used to detect a comment.
        ' Brace is 0 outside an argument list, 1 right after '(' or ',' before any argument text,
        ' and above 1 once the current argument has text or a closing quote. Only "above 1"
        ' matters: a ')' keeps the pending argument only then, so Foo() loads with no arguments
        ' while Foo(a) and Foo("") load with one each. A ',' always keeps the pending argument, so
        ' Foo(,a) loads as an empty argument followed by "a".
        Dim Brace As Int32 = 0                 ' Have we reached a Left paranthesis?
        Dim CallName As String = ""            ' The name of the Call.
        Dim Arguments As New List(Of String)   ' The arguments of the call
        Dim CurrentArgument As String = ""     ' The text of the argument being read.
        Dim Indentation As String = ""         ' The Indentation that this call made is written on.
        ' CurrentComment is the Line that a following "//" on the same physical line attaches to.
        ' It is either the call just closed by ';' or the comment Line being filled. It is Nothing
        ' once a line feed has been handled.
        Dim CurrentComment As Line = Nothing   ' The current line the comment Is written on.

        'Read a character until all of them have been read.
        Do
            'Read the next character.
            Dim TemporaryCharacter As Int32 = Reader.Read
            ' Read returns -1 at the end of input.
            If TemporaryCharacter = -1 Then Exit Do

            'Convert the character code into a character.
            Dim CurrentCharacter As Char = ChrW(TemporaryCharacter)

            Dim FoundSlash As Boolean = False

            If CurrentCharacter = ControlChars.Lf Then
                ' The line feed clears Indentation before any branch runs, so the blank-line
                ' branch below always sees an empty Indentation.
                Indentation = ""
            End If

#Region " Comment Handling "

            ' Once two slashes are seen, everything up to the line feed is comment text, including
            ' quotes, slashes and semicolons. This branch comes first so that nothing inside a
            ' comment is parsed as code. Brace, InCall and Arguments are left untouched, so a call
            ' interrupted by "//" resumes on the next line.
            If SlashCount >= 2 Then
                'If we have found a new line
                If CurrentCharacter = ControlChars.Lf Then
                    CurrentComment = Nothing
                    SlashCount = 0
                ElseIf CurrentCharacter <> ControlChars.Cr Then
                    ' Carriage returns are skipped so CR LF files do not leave a CR at the end of
                    ' comment text. The "//" itself is not stored, because WriteComment adds it
                    ' back. Example: "Foo(); // hi" stores " hi" on the Foo call.
                    CurrentComment.Comment += CurrentCharacter
                End If

            Else

#End Region
#Region " Handling Arguments"

                ' The quoted-argument branch sits before the slash branch, so slashes inside
                ' quotes stay argument text and never open a comment.
                If InArgument Then
                    'If we have reached the end quotes for the current argument.
                    If CurrentCharacter = """" Then
                        ' The closing quote raises Brace above 1 so that an empty quoted argument
                        ' still counts as present when ')' arrives.
                        InArgument = False

                        'Update the brace count.
                        Brace += 1
                    Else
                        'Handle the newly discovered character.
                        CurrentArgument += CurrentCharacter
                    End If

#End Region
#Region " Handling Text Inside Quotes "

                ElseIf CurrentCharacter = """" AndAlso Brace > 0 Then
                    ' A quote opens an argument only inside parentheses, and any text read before
                    ' it in the same argument is discarded. Outside parentheses a quote falls
                    ' through to the last branch and becomes part of the name text.
                    InArgument = True

                    'Reset the current argument.
                    CurrentArgument = ""

#End Region
#Region " Handling Slash Splitters "

                ElseIf CurrentCharacter = "/" Then
                    ' A lone slash outside quotes is consumed here and never reaches argument or
                    ' name text. Only a second adjacent slash starts a comment.
                    SlashCount += 1
                    FoundSlash = True

                    'Have we found the start of a comment?
                    If SlashCount >= 2 AndAlso CurrentComment IsNot Nothing Then
                        ' A "//" after a call on the same line attaches to that call instead of
                        ' making a new Line. Setting "" rather than leaving Nothing makes the
                        ' comment count as present even when its text is empty.
                        CurrentComment.Comment = ""
                    ElseIf SlashCount >= 2 Then
                        ' A comment with no open line gets its own Line, carrying the spaces or
                        ' tabs read before the slashes.
                        CurrentComment = New Line(Me, "", Indentation)

                        Lines.Add(CurrentComment)
                    End If

                ElseIf CurrentCharacter = ";" Then
                    'Clear the current argument and finish the call.
                    CurrentArgument = ""
                    ' From here the next non-whitespace text is read as a new call name.
                    InCall = True

                    ' Keeping the new call in CurrentComment lets a trailing comment attach to it.
                    ' It also stops the line feed that ends this line from adding a blank Line.
                    CurrentComment = New FunctionCall(Me, Nothing, CallName, Arguments.ToArray, Indentation)

                    Lines.Add(CurrentComment)

                    'Clear the arguments since there aren't any more.
                    Arguments = New List(Of String)
                    ' Indentation restarts so a second call on the same physical line gets none of
                    ' the first call's whitespace.
                    Indentation = ""

#End Region
#Region " Handling Callnames "

                ElseIf (CurrentCharacter = "(") AndAlso (Brace < 1) Then
                    'Set the Callname in case we need it.
                    CallName = CurrentArgument

                    'Clear the current atgument because we recorded it and are done with it.
                    CurrentArgument = ""

                    'Set several preferences for the new call.
                    InCall = False
                    Brace = 1

#End Region
#Region " Handling Commas "

                ElseIf CurrentCharacter = "," AndAlso Brace > 0 Then
                    ' Save the argument ASAP
                    If Brace > 0 Then Arguments.Add(CurrentArgument)

                    'Set the Brace count back to 1 so that quotes can be found.
                    Brace = 1

                    'Reset the current argument
                    CurrentArgument = ""

#End Region
#Region " Handling Right Parens "

                ElseIf CurrentCharacter = ")" AndAlso Brace > 0 Then
                    'If the brace is higher than 1, then we have reached the last argument.
                    If Brace > 1 Then Arguments.Add(CurrentArgument)
                    'In either case, do the following...
                    'Lower the brance level.
                    Brace = 0

                    'Reset the current argument.
                    CurrentArgument = ""

#End Region
#Region " Handling New Lines "

                ElseIf InCall AndAlso CurrentArgument.Length <= 0 AndAlso CurrentCharacter = ControlChars.Lf Then
                    ' A blank Line is added only when nothing else was recorded for this physical
                    ' line. After a call or a comment, the line feed just closes that line.
                    ' Example: "Foo();\n\nBar();" loads as Foo, one blank Line, then Bar.
                    If CurrentComment Is Nothing Then
                        ' Whitespace-only lines therefore lose their whitespace on load.
                        CurrentComment = New Line(Me, Nothing, Indentation)

                        Lines.Add(CurrentComment)
                    End If
                    CurrentComment = Nothing

#End Region
#Region " Handling Indentation "

                ElseIf InCall AndAlso (CurrentArgument.Length <= 0) AndAlso
                    ((CurrentCharacter = " ") OrElse (CurrentCharacter = vbTab)) Then
                    ' Indentation is only gathered before the call name starts. Whitespace after
                    ' the name or inside parentheses falls to the IsIgnored branch and is dropped,
                    ' so Foo(a b) reads as one argument "ab".
                    Indentation += CurrentCharacter
#End Region
#Region " Handle Invalid Character "

                ElseIf IsIgnored(CurrentCharacter) Then

#End Region
#Region " Add Character to current argument "

                Else
                    'If we are expecting a letter or already are reading letters
                    If InCall Or (Brace >= 1) Then
                        'Increment the argument depth
                        If Brace >= 1 Then Brace += 1

                        ' Each unquoted character raises Brace once more, but only whether it
                        ' exceeds 1 is used. With Brace 0 and InCall True these characters build
                        ' the call name. With both off, as between ')' and ';', they are dropped.
                        CurrentArgument += CurrentCharacter
                    End If

#End Region
                End If
            End If

            'Slashes are handled seperately.
            If FoundSlash = False AndAlso SlashCount < 2 Then
                ' Any character other than a slash resets the count, so "/x/" never opens a
                ' comment. Inside a comment the count stays at 2 or more until the line feed
                ' clears it.
                SlashCount = 0
            End If
        Loop

#Region " Handling EOF with open debugging brace and/or quotes "

        ' A '(' with no closing ';' by end of input still yields a call holding the arguments
        ' closed so far by ',' or ')'. An argument still open at that point is not kept.
        If InCall = False Then
            CurrentComment = New FunctionCall(Me, Nothing, CallName, Arguments.ToArray(), Indentation)
            Lines.Add(CurrentComment)
        ElseIf CurrentComment Is Nothing Then
            CurrentComment = New Line(Me, Nothing, Indentation)
            Lines.Add(CurrentComment)
        End If

#End Region
    End Sub

#End Region
#Region " Fields "

    ''' <summary>
    ''' Contains known functions.
    ''' </summary>
    Public Shared KnownFunctions As New Dictionary(Of String, KnownFunction)(StringComparer.OrdinalIgnoreCase)

#End Region
#Region " Constructor "

    ''' <summary>
    ''' Static constructor for the <see cref="Script"/> class. Sets the default known function calls.
    ''' </summary>
    Shared Sub New()
        ' Set the default known fucntions
        SetDefaultKnownFunctions()
    End Sub

#End Region
#Region " Functions "

    ''' <summary>
    ''' Sets a known function.
    ''' </summary>
    ''' <param name="KnownFunctionType"> The type of known Function.</param>
    ''' <param name="Name">              The name of the known function.</param>
    ''' <param name="MinArgumentCount">  The minimum argument count.</param>
    ''' <param name="MaxArgumentCount">  The maximum argument count.</param>
    ''' <param name="Description">       The description.</param>
    Private Shared Sub SetKnownFunction(KnownFunctionType As KnownFunctionType,
                                        Name As String,
                                        MinArgumentCount As Int32,
                                        MaxArgumentCount As Int32,
                                        Description As String)
        ' Dictionary.Add throws on a repeated key, and keys compare ignoring case. Each name may
        ' therefore be registered only once in any casing, or the shared constructor fails.
        KnownFunctions.Add(Name, New KnownFunction(KnownFunctionType, Name, MinArgumentCount, MaxArgumentCount, Description))
    End Sub

    ''' <summary>
    ''' Sets the default known function calls.
    ''' </summary>
    Private Shared Sub SetDefaultKnownFunctions()
        ' Min and max are inclusive, so 3, 3 means exactly three arguments. Neither Load nor Save
        ' reads this catalogue, so counts are not enforced when reading or writing.
        SetKnownFunction(Script.KnownFunctionType.VehicleSelectInfo, "AddVehicleSelectInfo", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.VehicleSelectInfo, "ClearVehicleSelectInfo", 0, 0, "")


        SetKnownFunction(Script.KnownFunctionType.Actor, "AddFlyingActor", 5, 5, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "AddFlyingActorByLocator", 3, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "AddBehaviour", 2, 7, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "SetCollisionAttributes", 4, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "AddSpawnPoint", 8, 8, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "AddSpawnPointByLocatorScript", 6, 6, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "SetProjectileStats", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "PreallocateActors", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "SetActorRotationSpeed", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Actor, "AddShield", 2, 2, "")

        SetKnownFunction(Script.KnownFunctionType.Gag, "ClearGagBindings", 0, 0, "ClearGagBindings();")
        SetKnownFunction(Script.KnownFunctionType.Gag, "AddGagBinding", 5, 5, "AddGagBinding(InteriorName, GagFileName, CycleMode, Weight, SoundResourceName);")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagBegin", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetInterior", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetCycle", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetWeight", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetSound", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetTrigger", 3, 5, ",") 'Added in a Trigger.
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagPlayFMV", 1, 1, "Play FMV specified by file name")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetPosition", 1, 3, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetRandom", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetIntro", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetOutro", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetCameraShake", 2, 3, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetCoins", 1, 2, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetSparkle", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetAnimCollision", 1, 1, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagEnd", 0, 0, ",")

        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetLoadDistances", 2, 2, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetSoundLoadDistances", 2, 2, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagSetPersist", 1, 1, ",")

        SetKnownFunction(Script.KnownFunctionType.Gag, "GagCheckCollCards", 5, 5, ",")
        SetKnownFunction(Script.KnownFunctionType.Gag, "GagCheckMovie", 4, 4, ",")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetMass", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetGasScale", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetHighSpeedGasScale", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetGasScaleSpeedThreshold", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSlipGasScale", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetBrakeScale", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetTopSpeedKmh", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetMaxWheelTurnAngle", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetHighSpeedSteeringDrop", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetTireGrip", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetNormalSteering", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSlipSteering", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetEBrakeEffect", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetCMOffsetX", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetCMOffsetY", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetCMOffsetZ", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSuspensionLimit", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSpringK", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetDamperC", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSuspensionYOffset", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetHitPoints", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetBurnoutRange", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetMaxSpeedBurstTime", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetDonutTorque", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSlipSteeringNoEBrake", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetSlipEffectNoEBrake", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetWeebleOffset", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetWheelieRange", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetWheelieOffsetY", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetWheelieOffsetZ", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetShadowAdjustments", 8, 8, "Move the shadow points around")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetShininess", 1, 1, "Set the environmental reflection 0 to 1")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetDriver", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetGamblingOdds", 1, 1, "Set Gambling Odds")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetHasDoors", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetCharactersVisible", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetIrisTransition", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetAllowSeatSlide", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetHighRoof", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SetCharacterScale", 1, 1, "help your goddamn self")
        SetKnownFunction(Script.KnownFunctionType.Car, "SuppressDriver", 1, 1, "help your goddamn self")


        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "InitLevelPlayerVehicle", 3, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "PlacePlayerCar", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddPurchaseCarReward", 5, 6, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetPostLevelFMV", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CreatePedGroup", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddPed", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ClosePedGroup", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "UsePedGroup", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "BindReward", 5, 7, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CreateTrafficGroup", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddTrafficModel", 2, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CloseTrafficGroup", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCarAttributes", 5, 5, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetTotalGags", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetTotalWasps", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddGlobalProp", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CreateChaseManager", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "DisableHitAndRun", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "EnableHitAndRun", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetHitAndRunMeter", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetNumChaseCars", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetChaseSpawnRate", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "KillAllChaseAI", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ResetHitAndRun", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetHitAndRunDecay", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetHitAndRunDecayInterior", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddMission", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddBonusMission", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMissionNameIndex", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SelectMission", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMissionResetPlayerInCar", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMissionResetPlayerOutCar", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDynaLoadData", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddBonusObjective", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetForcedCar", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CloseMission", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDemoLoopTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "StreetRacePropsLoad", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "StreetRacePropsUnload", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "UseElapsedTime", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AttachStatePropCollectible", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ShowHUD", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetNumValidFailureHints", 1, 1, "")
        ' AddStage accepts anywhere from zero to seven arguments.
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStage", 0, 7, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageMessageIndex", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStageTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStageVehicle", 3, 5, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "MoveStageVehicle", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ActivateVehicle", 3, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStageWaypoint", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStageCharacter", 3, 5, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddStageMusicChange", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageMusicAlwaysOn", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCompletionDialog", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "StageStartMusicEvent", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMusicState", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageCamera", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "RESET_TO_HERE", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMaxTraffic", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddSafeZone", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetBonusMissionStart", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ShowStageComplete", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetHUDIcon", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetIrisWipe", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetFadeOut", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CloseStage", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetVehicleAIParams", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "PlacePlayerAtLocatorName", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "msPlacePlayerCarAtLocatorName", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SwapInDefaultCar", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetSwapPlayerLocator", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetSwapDefaultCarLocator", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetSwapForcedCarLocator", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "NoTrafficForStage", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ClearTrafficForStage", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageAIRaceCatchupParams", 5, 5, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageAIEvadeCatchupParams", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStageAITargetCatchupParams", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCharacterToHide", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetLevelOver", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetGameOver", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "StayInBlack", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AllowMissionAbort", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetParTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetRaceEnteryFee", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "PutMFPlayerInCar", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetStatepropShadow", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddObjective", 1, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CloseObjective", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDestination", 1, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddNPC", 2, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "RemoveNPC", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddDriver", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "RemoveDriver", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetTalkToTarget", 1, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDialogueInfo", 4, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDialoguePositions", 2, 4, "")

        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetRaceLaps", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "TurnGotoDialogOff", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "MustActionTrigger", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCoinFee", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetDurationTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddCollectible", 1, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCollectibleEffect", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "BindCollectibleTo", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AllowUserDump", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetVehicleToLoad", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetObjTargetVehicle", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetObjDistance", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetObjTargetBoss", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddCollectibleStateProp", 3, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetPickupTarget", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AllowRockOut", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddCondition", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CloseCondition", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetFollowDistances", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCondTargetVehicle", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConditionPosition", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCondTime", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetHitNRun", 0, 0, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "EnableTutorialMode", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConversationCamName", 1, 1, "x")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConversationCamPcName", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConversationCamNpcName", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConversationCam", 2, 3, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetConversationCamDistance", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AmbientAnimationRandomize", 2, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ClearAmbientAnimations", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddAmbientPcAnimation", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddAmbientNpcAnimation", 1, 2, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CharacterIsChild", 1, 1, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetPresentationBitmap", 1, 1, "")
        '/// <summary> void SetAnimCamMulticontName( char * p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetAnimCamMulticontName", 1, 1, "")
        '/// <summary> void SetAnimatedCameraName( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetAnimatedCameraName", 1, 1, "")
        '/// <summary> void SetMissionStartMulticontName( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMissionStartMulticontName", 1, 1, "")
        '/// <summary> void SetMissionStartCameraName( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetMissionStartCameraName", 1, 1, "")
        '/// <summary> void SetCamBestSide( char *p, int NumFrames = 25 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCamBestSide", 1, 2, "")
        '/// <summary> void SetFMVInfo( char * p, int Index = 0 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetFMVInfo", 1, 2, "")
        '/// <summary> void StartCountdown( char *p, int Priority = 0 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "StartCountdown", 1, 2, "")
        '/// <summary> void AddToCountdownSequence( char *p, int Counter = 1 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddToCountdownSequence", 1, 2, "")
        '/// <summary> void SetCarStartCamera( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCarStartCamera", 1, 1, "")
        '/// <summary> void GoToPsScreenWhenDone( void ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "GoToPsScreenWhenDone", 0, 0, "")
        '/// <summary> void SetPlayerCarName( char* p, int Index ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetPlayerCarName", 2, 2, "")
        '/// <summary> void SetCondMinHealth( float Health ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCondMinHealth", 1, 1, "")
        '/// <summary> void LoadP3DFile( char* Name, int Strip = 0, int Load = 1 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "LoadP3DFile", 1, 3, "")
        '/// <summary> void LoadDisposableCar( char *p, char* dirtypart, char *promod = NULL); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "LoadDisposableCar", 3, 3, "")
        '/// <summary> void SetRespawnRate( float MinRate, float MaxRate );  </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetRespawnRate", 2, 2, "")
        '/// <summary> void AddCharacter( char* p, int Index ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddCharacter", 2, 2, "")
        '/// <summary> void AddNPCCharacterBonusMission( char* NPC, char* vehicle, char* Waypoint, char* Objectivenpc, char* Objectivewaypoint, char* Conversationcam, char * L1locator=NULL); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddNPCCharacterBonusMission", 7, 8, "")
        '/// <summary> void SetBonusMissionDialoguePos( char * Conversationcam, char * Dialogueanimation, int index, int angle = 0 ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetBonusMissionDialoguePos", 3, 4, "")
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddAmbientCharacter", 2, 3, "")
        '/// <summary> void AddBonusMissionNPCWaypoint( char* vehicle, char* locator ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddBonusMissionNPCWaypoint", 2, 2, "")
        '/// <summary> void AddObjectiveNPCWaypoint( char* vehicle, char* locator ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddObjectiveNPCWaypoint", 2, 2, "")
        '/// <summary> void AddAmbientNPCWaypoint( char* vehicle, char* locator ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddAmbientNPCWaypoint", 2, 2, "")
        '/// <summary> void AddPurchaseCarNPCWaypoint( char* vehicle, char* locator ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "AddPurchaseCarNPCWaypoint", 2, 2, "")
        '/// <summary> void ActivateTrigger( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "ActivateTrigger", 1, 1, "")
        '/// <summary> void DeactivateTrigger( char *p ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "DeactivateTrigger", 1, 1, "")
        '/// <summary> void CreateAnimPhysObject( char *Name, char *AnimName ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CreateAnimPhysObject", 2, 2, "")
        '/// <summary> void CreateActionEventTrigger( char *TriggerDataName, char *Name, char *String, char *EventLocator, char *GroupName ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "CreateActionEventTrigger", 5, 5, "")
        '/// <summary> void LinkActionToObjectJoint( char * ActionName, char *ObjectName, RalJointIDs JointId, char *EventLocator, char *BoundingBox ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "LinkActionToObjectJoint", 5, 5, "")
        '/// <summary> void LinkActionToObject( char * ActionName, char *ObjectName, char * Bone, char *EventLocator, char *BoundingBox ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "LinkActionToObject", 5, 5, "")
        '/// <summary> void SetCoinDrawable( char *CoinName ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetCoinDrawable", 1, 1, "")
        '/// <summary> void SetParticleTexture( char *ParticleName, char *TextureName ); </summary>
        SetKnownFunction(Script.KnownFunctionType.Miscellaneous, "SetParticleTexture", 2, 2, "")

        SetKnownFunction(Script.KnownFunctionType.Character, "SetCharacterPosition", 3, 3, "Sets the character position")
        SetKnownFunction(Script.KnownFunctionType.Character, "ResetCharacter", 2, 2, "Sets the character to the named locator")
        SetKnownFunction(Script.KnownFunctionType.Character, "AddTeleportDest", 3, 5, "Set a valid location for a teleport")
        SetKnownFunction(Script.KnownFunctionType.Character, "SetInitialWalk", 1, 1, "Set locator to walk to on startup")

    End Sub

#End Region



End Class

End Namespace
