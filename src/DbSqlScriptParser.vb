Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Splits a script into the commands that are sent to the server one by one.
''' </summary>
''' <remarks>
''' Text inside string literals, quoted names and comments never ends a command. A command is
''' sent without its terminator. A print line (ScriptPrintCommand at the start of a line) becomes
''' an internal command that holds only the message text.
''' </remarks>
Friend NotInheritable Class DbSqlScriptParser

    ''' <summary>
    ''' Every member the outer class exposes is Shared, so the constructor is private and no
    ''' instance is ever made.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' SQL Server ("GO" on a line of its own), MySQL, DB2, NuoDB and SQL Server Compact (";").
    ''' </summary>
    Friend Shared Function ParseStandardScriptToCommands(ByVal script As String, ByVal batchTerminator As String, ByVal printCommand As String) As IList(Of DbExecuteCommand)
        ' A new splitter is made on each call because it keeps the state of the command being
        ' built, so two calls never share a buffer or a depth count.
        Dim splitter As New ScriptSplitter(batchTerminator, printCommand)
        ' Bracketed and backtick-quoted names are read whole, so a terminator inside one, as in
        ' [a;b], does not end the command.
        splitter.BracketQuotes = True
        splitter.BacktickQuotes = True
        ' IsWordTerminator reads the trimmed terminator that was just passed in. With a letter
        ' terminator such as GO the MySQL rules stay off, so a # or a backslash in such a script
        ' is plain text.
        If Not splitter.IsWordTerminator Then
            ' MySQL reads a backslash in a string as an escape and # as a line comment. Routine
            ' bodies (BEGIN ... END, IF ... END IF) hold ";" that do not end the statement.
            splitter.BackslashEscapes = True
            splitter.HashComments = True
            splitter.RoutineBlocks = True
        End If
        Return splitter.Split(script)
    End Function

    ''' <summary>
    ''' PostgreSQL: dollar-quoted bodies ($$ ... $$, $tag$ ... $tag$), E'...' strings with
    ''' backslash escapes and nested block comments.
    ''' </summary>
    Friend Shared Function ParsePostgreSqlScriptToCommands(ByVal script As String, ByVal batchTerminator As String, ByVal printCommand As String) As IList(Of DbExecuteCommand)
        Dim splitter As New ScriptSplitter(batchTerminator, printCommand)
        ' Brackets and backticks stay off here, so [ and ` are ordinary characters in PostgreSQL
        ' scripts.
        splitter.DollarQuotes = True
        splitter.EscapeStrings = True
        splitter.NestedComments = True
        splitter.RoutineBlocks = True
        Return splitter.Split(script)
    End Function

    ''' <summary>
    ''' Oracle: a plain statement ends at ";", a PL/SQL block (BEGIN, DECLARE, CREATE PROCEDURE,
    ''' FUNCTION, PACKAGE, TRIGGER, TYPE) at a line holding only "/". "prompt" lines are print
    ''' commands.
    ''' </summary>
    Friend Shared Function ParseOracleScriptToCommands(ByVal script As String) As IList(Of DbExecuteCommand)
        ' Oracle scripts always use ";" and "prompt", so no terminator or print command is taken
        ' from the caller.
        Dim splitter As New ScriptSplitter(";", "prompt")
        ' OracleBlocks turns on three things: lines holding only "/", q'...' literals, and block
        ' detection by a command's first word.
        splitter.OracleBlocks = True
        Return splitter.Split(script)
    End Function

    ''' <summary>
    ''' A single forward scanner over the script. It appends each piece to _Buffer and tracks a few
    ''' facts about the current command, and Flush turns those facts into a DbExecuteCommand and
    ''' resets them.
    ''' </summary>
    Private NotInheritable Class ScriptSplitter

        ''' <summary>
        ''' \G anchors the match at the index passed to IsMatch or Match, so only a tag that starts
        ''' exactly at the "$" counts. "$$" and "$body$" match, but "$1" does not, since a tag must
        ''' start with a letter or underscore.
        ''' </summary>
        Private Shared ReadOnly DollarQuotePattern As New Regex("\G\$(?:[A-Za-z_][A-Za-z0-9_]*)?\$")
        ''' <summary>
        ''' IsRoutine walks the words after CREATE and the first hit in either list decides. For
        ''' "CREATE OR REPLACE FUNCTION", OR and REPLACE match neither list and FUNCTION returns
        ''' True.
        ''' </summary>
        Private Shared ReadOnly RoutineKinds As String() = {"PROCEDURE", "FUNCTION", "TRIGGER", "EVENT", "PACKAGE", "TYPE", "LIBRARY"}
        Private Shared ReadOnly OtherKinds As String() = {"TABLE", "VIEW", "INDEX", "SEQUENCE", "SCHEMA", "DATABASE", "USER", "ROLE", "UNIQUE", "MATERIALIZED", "TEMPORARY", "TEMP"}
        ''' <summary>
        ''' These words open a compound statement that needs its own END. Right after END they are
        ''' the closing word instead.
        ''' </summary>
        Private Shared ReadOnly BlockStatements As String() = {"IF", "LOOP", "WHILE", "REPEAT", "FOR"}
        ''' <summary>
        ''' A block word raises the depth only after one of these tokens. "SET x = IF(a, 1, 2)"
        ''' follows "=" and so stays an expression, while "THEN IF" or "lbl: LOOP" opens a block.
        ''' </summary>
        Private Shared ReadOnly StatementStarts As String() = {";", ":", "BEGIN", "THEN", "ELSE", "DO", "ROW", "LOOP", "REPEAT"}
        ''' <summary>
        ''' Flush marks a command as a non-query only when its first word is in this list and no
        ''' RowWords entry appeared anywhere in it.
        ''' </summary>
        Private Shared ReadOnly NonQueryStarts As String() = {"INSERT", "UPDATE", "DELETE", "MERGE", "REPLACE", "CREATE", "ALTER", "DROP", "TRUNCATE", "GRANT", "REVOKE", "DENY", "SET", "USE", "COMMENT", "RENAME"}
        ''' <summary>
        ''' These words set _ReturnsRows at any position, not just within the first eight words.
        ''' </summary>
        Private Shared ReadOnly RowWords As String() = {"SELECT", "EXEC", "EXECUTE", "CALL", "RETURNING", "OUTPUT", "SHOW", "FETCH", "WITH", "DESCRIBE", "EXPLAIN"}

        ''' <summary>
        ''' All options start False, and the Shared parsers set the ones their dialect needs before
        ''' calling Split.
        ''' </summary>
        Public Property BracketQuotes As Boolean
        Public Property BacktickQuotes As Boolean
        Public Property BackslashEscapes As Boolean
        Public Property HashComments As Boolean
        Public Property RoutineBlocks As Boolean
        Public Property DollarQuotes As Boolean
        Public Property EscapeStrings As Boolean
        Public Property NestedComments As Boolean
        Public Property OracleBlocks As Boolean

        ''' <summary>
        ''' This is trimmed and is never empty, because the constructor falls back to ";".
        ''' </summary>
        Private ReadOnly _Terminator As String
        Private ReadOnly _PrintCommand As String
        Private _Commands As List(Of DbExecuteCommand)
        ''' <summary>
        ''' Holds the raw text of the current command, comments included, but not its terminator.
        ''' </summary>
        Private ReadOnly _Buffer As New StringBuilder()
        ''' <summary>
        ''' Holds the first eight words of the current command in upper case, which IsRoutine,
        ''' IsInsideBlock and Flush read.
        ''' </summary>
        Private ReadOnly _Words As New List(Of String)
        ''' <summary>
        ''' Holds print comments met after SQL has started. Flush adds them after the command they
        ''' appeared in.
        ''' </summary>
        Private ReadOnly _QueuedMessages As New List(Of String)
        ''' <summary>
        ''' Set by any word, number, literal or punctuation, but not by comments or whitespace. A
        ''' print line read while this is False is emitted at once.
        ''' </summary>
        Private _HasSql As Boolean
        Private _ReturnsRows As Boolean
        ''' <summary>
        ''' Counts the open BEGIN, CASE and block statements of a routine; while it is above zero a
        ''' terminator stays inside the command.
        ''' </summary>
        Private _Depth As Integer
        ''' <summary>
        ''' Holds the last word (upper case) or the last punctuation character. Flush sets it to ";"
        ''' so that the start of the next command counts as a statement start.
        ''' </summary>
        Private _PreviousToken As String = ""
        ''' <summary>
        ''' True right after END, so that a following IF, LOOP or CASE closes a block rather than
        ''' opening one.
        ''' </summary>
        Private _AfterEnd As Boolean

        Public Sub New(ByVal terminator As String, ByVal printCommand As String)
            ' A null terminator becomes ";", and " GO " becomes "GO".
            _Terminator = If(terminator, "").Trim()
            If _Terminator.Length = 0 Then _Terminator = ";"
            ' A null or blank print command leaves this empty, which turns off print lines in
            ' TakeLine.
            _PrintCommand = If(printCommand, "").Trim()
        End Sub

        ''' <summary>
        ''' True for a terminator made of letters, such as GO, which ends a batch only on a line
        ''' of its own.
        ''' </summary>
        Public ReadOnly Property IsWordTerminator As Boolean
            Get
                ' Only the first character is checked: "GO" gives True and ";" gives False.
                Return Char.IsLetter(_Terminator(0))
            End Get
        End Property

        Public Function Split(ByVal script As String) As IList(Of DbExecuteCommand)
            ' A fresh list is made on each call, so a list that was already returned is never
            ' changed.
            _Commands = New List(Of DbExecuteCommand)
            ' A null or empty script returns the empty list without touching any state.
            If String.IsNullOrEmpty(script) Then Return _Commands

            Dim n As Integer = script.Length
            Dim i As Integer = 0
            While i < n
                Dim c As Char = script(i)

                ' Each line is offered to TakeLine only when the scan reaches its first character.
                ' Lines inside a multi-line literal or comment are skipped over by the Append
                ' helpers, so a "GO" within them never ends a batch.
                If i = 0 OrElse script(i - 1) = ControlChars.Lf OrElse script(i - 1) = ControlChars.Cr Then
                    Dim lineEnd As Integer = FindLineEnd(script, i)
                    If TakeLine(script.Substring(i, lineEnd - i).Trim()) Then
                        ' lineEnd + 1 skips the line feed, so a taken line never enters the
                        ' buffer. On the last line, i becomes n + 1 and the loop ends.
                        i = lineEnd + 1
                        Continue While
                    End If
                End If

                ' AndAlso binds tighter than OrElse, so this tests two things: a "--" comment, or,
                ' with HashComments, a # at the start of the script or after whitespace or ";".
                ' The comment text is kept but MarkSql is not called, and the line feed is left
                ' for the next pass, which then sees a line start.
                If c = "-"c AndAlso i + 1 < n AndAlso script(i + 1) = "-"c OrElse
                   HashComments AndAlso c = "#"c AndAlso (i = 0 OrElse Char.IsWhiteSpace(script(i - 1)) OrElse script(i - 1) = ";"c) Then
                    Dim lineEnd As Integer = FindLineEnd(script, i)
                    _Buffer.Append(script, i, lineEnd - i)
                    i = lineEnd
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso script(i + 1) = "*"c Then
                    i = AppendBlockComment(script, i)
                ElseIf c = "'"c Then
                    ' Double-quoted text follows the same backslash rule as single-quoted text, as
                    ' MySQL strings do.
                    i = AppendQuoted(script, i, "'"c, BackslashEscapes)
                ElseIf c = """"c Then
                    i = AppendQuoted(script, i, """"c, BackslashEscapes)
                ElseIf c = "`"c AndAlso BacktickQuotes Then
                    i = AppendQuoted(script, i, "`"c, False)
                ElseIf c = "["c AndAlso BracketQuotes Then
                    ' The closing character is "]", and "]]" stays inside, so [a]]b] is read as
                    ' one name.
                    i = AppendQuoted(script, i, "]"c, False)
                ElseIf c = "$"c AndAlso DollarQuotes AndAlso DollarQuotePattern.IsMatch(script, i) Then
                    Dim tag As String = DollarQuotePattern.Match(script, i).Value
                    ' The same tag is searched for ordinally after the opening one. "$fn$ ... ;
                    ' ... $fn$" stays whole, and an unclosed body runs to the end of the script.
                    Dim closing As Integer = script.IndexOf(tag, i + tag.Length, StringComparison.Ordinal)
                    Dim endIndex As Integer = If(closing < 0, n, closing + tag.Length)
                    _Buffer.Append(script, i, endIndex - i)
                    MarkSql("$")
                    i = endIndex
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c Then
                    Dim wordEnd As Integer = i
                    ' After the first character, "$" and "#" also belong to a word, so names like
                    ' a$b or t#1 stay one word.
                    While wordEnd < n AndAlso (Char.IsLetterOrDigit(script(wordEnd)) OrElse script(wordEnd) = "_"c OrElse script(wordEnd) = "$"c OrElse script(wordEnd) = "#"c)
                        wordEnd += 1
                    End While
                    Dim word As String = script.Substring(i, wordEnd - i)
                    Dim nextIsQuote As Boolean = wordEnd < n AndAlso script(wordEnd) = "'"c
                    ' In an E'...' string the E is appended on its own and is not counted in
                    ' _Words, and the literal that follows is read with backslash escapes.
                    If nextIsQuote AndAlso EscapeStrings AndAlso String.Equals(word, "E", StringComparison.OrdinalIgnoreCase) Then
                        _Buffer.Append(word)
                        i = AppendQuoted(script, wordEnd, "'"c, True)
                    ElseIf nextIsQuote AndAlso OracleBlocks AndAlso (String.Equals(word, "Q", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(word, "NQ", StringComparison.OrdinalIgnoreCase)) AndAlso wordEnd + 1 < n Then
                        i = AppendOracleQuoted(script, i, wordEnd)
                    Else
                        _Buffer.Append(word)
                        ' A token that starts with a digit is a number, so it never enters _Words
                        ' or matches a keyword.
                        If Char.IsDigit(c) Then
                            MarkSql(word)
                        Else
                            ProcessWord(word.ToUpperInvariant())
                        End If
                        i = wordEnd
                    End If
                ElseIf Not IsWordTerminator AndAlso String.CompareOrdinal(script, i, _Terminator, 0, _Terminator.Length) = 0 Then
                    If IsInsideBlock() Then
                        _Buffer.Append(_Terminator)
                        ' MarkSql(";") makes the kept terminator a statement start, so an IF right
                        ' after it can still open a block.
                        MarkSql(";")
                    Else
                        Flush()
                    End If
                    i += _Terminator.Length
                Else
                    _Buffer.Append(c)
                    ' Whitespace leaves _PreviousToken alone, so in ";  IF" the IF still follows
                    ' ";".
                    If Not Char.IsWhiteSpace(c) Then MarkSql(c.ToString())
                    i += 1
                End If
            End While

            ' This final Flush sends text that has no terminator after it, adds any queued
            ' messages, and leaves the splitter reset.
            Flush()
            Return _Commands
        End Function

        Private Shared Function FindLineEnd(ByVal script As String, ByVal start As Integer) As Integer
            ' Only a line feed ends a line. A carriage return before it stays in the substring
            ' until TakeLine's Trim removes it.
            Dim index As Integer = script.IndexOf(ControlChars.Lf, start)
            Return If(index < 0, script.Length, index)
        End Function

        ''' <summary>
        ''' Handles a whole line that is a batch terminator, an Oracle "/" or a print command.
        ''' Returns False for any other line.
        ''' </summary>
        Private Function TakeLine(ByVal line As String) As Boolean
            ' The line is trimmed and compared ignoring case, so an indented "go" ends the batch.
            ' "GO 5" does not match and is scanned as words.
            If IsWordTerminator AndAlso String.Equals(line, _Terminator, StringComparison.OrdinalIgnoreCase) Then
                Flush()
                Return True
            End If
            ' A "/" line flushes whether or not a block is open.
            If OracleBlocks AndAlso line = "/" Then
                Flush()
                Return True
            End If
            If _PrintCommand.Length = 0 OrElse Not line.StartsWith(_PrintCommand, StringComparison.OrdinalIgnoreCase) Then Return False
            ' The print word must be followed by whitespace or end the line, so "PRINTX" is not a
            ' print line.
            If line.Length > _PrintCommand.Length AndAlso Not Char.IsWhiteSpace(line(_PrintCommand.Length)) Then Return False

            ' For "print Done;" with ";" as the terminator the message is "Done". TrimEnd removes
            ' any run of terminator characters, so "Done;;" also gives "Done".
            Dim message As String = line.Substring(_PrintCommand.Length).Trim()
            If Not IsWordTerminator Then message = message.TrimEnd(_Terminator.ToCharArray()).TrimEnd()
            If Not _HasSql Then
                ' Before any SQL the message is added at once, ahead of the command now being
                ' built.
                _Commands.Add(New DbExecuteCommand(message, True, False))
            ElseIf _PrintCommand.StartsWith("--", StringComparison.Ordinal) Then
                ' A print comment inside a batch is shown after the batch has run.
                _QueuedMessages.Add(message)
            Else
                ' "prompt" or "echo" inside a statement is a part of it.
                Return False
            End If
            Return True
        End Function

        Private Function AppendBlockComment(ByVal script As String, ByVal start As Integer) As Integer
            Dim level As Integer = 0
            Dim i As Integer = start
            While i < script.Length
                If script(i) = "/"c AndAlso i + 1 < script.Length AndAlso script(i + 1) = "*"c AndAlso (level = 0 OrElse NestedComments) Then
                    level += 1
                    i += 2
                ElseIf script(i) = "*"c AndAlso i + 1 < script.Length AndAlso script(i + 1) = "/"c Then
                    level -= 1
                    i += 2
                    If level = 0 Then Exit While
                Else
                    i += 1
                End If
            End While
            ' The comment is kept in the buffer, but MarkSql is not called, so it changes neither
            ' _HasSql nor _PreviousToken.
            _Buffer.Append(script, start, i - start)
            Return i
        End Function

        ''' <summary>
        ''' Appends a literal or a quoted name from its opening character up to the closing one.
        ''' A doubled closing character stays inside.
        ''' </summary>
        Private Function AppendQuoted(ByVal script As String, ByVal start As Integer, ByVal closing As Char, ByVal backslashEscapes As Boolean) As Integer
            Dim i As Integer = start + 1
            While i < script.Length
                If backslashEscapes AndAlso script(i) = "\"c Then
                    ' A backslash skips the next character, whatever it is, so \' does not close
                    ' the literal.
                    i += 2
                ElseIf script(i) = closing Then
                    If i + 1 < script.Length AndAlso script(i + 1) = closing Then
                        i += 2
                    Else
                        i += 1
                        Exit While
                    End If
                Else
                    i += 1
                End If
            End While
            ' A backslash as the last character moves i one past the end, and this clamps it back
            ' before the append.
            If i > script.Length Then i = script.Length
            _Buffer.Append(script, start, i - start)
            ' The opening character becomes _PreviousToken, so a literal is never a statement
            ' start.
            MarkSql(script(start).ToString())
            Return i
        End Function

        ''' <summary>
        ''' Oracle q'[...]' literals: the character after the quote opens the text, and its pair
        ''' followed by a quote closes it.
        ''' </summary>
        Private Function AppendOracleQuoted(ByVal script As String, ByVal start As Integer, ByVal quoteIndex As Integer) As Integer
            Dim opening As Char = script(quoteIndex + 1)
            Dim closing As Char = opening
            ' The four bracket characters close with their pair, and any other character closes
            ' with itself, as in q'!...!'.
            Select Case opening
                Case "["c : closing = "]"c
                Case "{"c : closing = "}"c
                Case "("c : closing = ")"c
                Case "<"c : closing = ">"c
            End Select
            ' The search starts after the opening character. For q'[it's]' it finds "]'" and ends
            ' just past it; with no match the literal runs to the end of the script.
            Dim index As Integer = script.IndexOf(closing & "'", quoteIndex + 2, StringComparison.Ordinal)
            Dim endIndex As Integer = If(index < 0, script.Length, index + 2)
            ' The text is appended from the start of the word, so the q or nq prefix is kept.
            _Buffer.Append(script, start, endIndex - start)
            MarkSql("'")
            Return endIndex
        End Function

        Private Sub MarkSql(ByVal token As String)
            _HasSql = True
            _PreviousToken = token
            ' Any token other than a word clears _AfterEnd, so in "END; IF" the IF is not taken as
            ' a closing word.
            _AfterEnd = False
        End Sub

        Private Sub ProcessWord(ByVal word As String)
            ' Only these first words feed IsRoutine and IsInsideBlock, so a routine kind that
            ' appears later does not count.
            If _Words.Count < 8 Then _Words.Add(word)
            If Array.IndexOf(RowWords, word) >= 0 Then _ReturnsRows = True

            If RoutineBlocks Then
                ' END already lowered the depth, so END IF, END LOOP or END CASE leaves it
                ' unchanged.
                If _AfterEnd AndAlso (Array.IndexOf(BlockStatements, word) >= 0 OrElse word = "CASE") Then
                    ' END IF, END LOOP, END CASE...
                ElseIf _Words.Count = 2 AndAlso _Words(0) = "BEGIN" AndAlso (word = "NOT" OrElse word = "ATOMIC") Then
                    ' BEGIN NOT ATOMIC (MariaDB) or BEGIN ATOMIC (DB2) outside a routine.
                    _Depth = 1
                ElseIf IsRoutine() Then
                    ' CASE counts even inside an expression, because an expression CASE also
                    ' closes with END.
                    If word = "BEGIN" OrElse word = "CASE" Then
                        _Depth += 1
                    ElseIf word = "END" Then
                        If _Depth > 0 Then _Depth -= 1
                    ElseIf Array.IndexOf(BlockStatements, word) >= 0 AndAlso Array.IndexOf(StatementStarts, _PreviousToken) >= 0 Then
                        ' For "CREATE PROCEDURE p() BEGIN IF x THEN SELECT 1; END IF; END;", the
                        ' depth goes 1 at BEGIN and 2 at IF, stays 2 at the first ";", drops to 1
                        ' at END, stays there at END IF and its ";", and reaches 0 at the last
                        ' END, so the final ";" flushes.
                        _Depth += 1
                    End If
                End If
            End If

            _HasSql = True
            ' ProcessWord sets this state itself instead of calling MarkSql, because _AfterEnd
            ' depends on the word.
            _AfterEnd = (word = "END")
            _PreviousToken = word
        End Sub

        ''' <summary>
        ''' CREATE [OR REPLACE] ... PROCEDURE, FUNCTION, TRIGGER, EVENT, PACKAGE or TYPE.
        ''' </summary>
        Private Function IsRoutine() As Boolean
            ' Only a command whose first word is CREATE can be a routine.
            If _Words.Count = 0 OrElse _Words(0) <> "CREATE" Then Return False
            For i As Integer = 1 To _Words.Count - 1
                If Array.IndexOf(RoutineKinds, _Words(i)) >= 0 Then Return True
                If Array.IndexOf(OtherKinds, _Words(i)) >= 0 Then Return False
            Next
            Return False
        End Function

        Private Function IsInsideBlock() As Boolean
            ' In Oracle a command that starts with BEGIN, DECLARE or a CREATE routine keeps every
            ' ";" inside it, and only a "/" line or the end of the script ends it. _Depth is not
            ' used in this mode.
            If OracleBlocks Then
                If _Words.Count = 0 Then Return False
                Return _Words(0) = "BEGIN" OrElse _Words(0) = "DECLARE" OrElse IsRoutine()
            End If
            Return RoutineBlocks AndAlso _Depth > 0
        End Function

        Private Sub Flush()
            Dim text As String = _Buffer.ToString().Trim()
            ' Text that is empty after trimming adds no command, but the state is still reset and
            ' queued messages are still added.
            If text.Length > 0 Then
                ' "UPDATE t SET a = 1" gives True. "INSERT INTO t OUTPUT inserted.id VALUES (1)"
                ' gives False because of OUTPUT, and a command starting with SELECT gives False.
                Dim isNonQuery As Boolean = _Words.Count > 0 AndAlso Array.IndexOf(NonQueryStarts, _Words(0)) >= 0 AndAlso Not _ReturnsRows
                _Commands.Add(New DbExecuteCommand(text, False, isNonQuery))
            End If
            _Buffer.Clear()
            _Words.Clear()
            _HasSql = False
            _ReturnsRows = False
            _Depth = 0
            _PreviousToken = ";"
            _AfterEnd = False
            ' Queued print comments follow the command they appeared in, in the order they were
            ' read.
            For Each message As String In _QueuedMessages
                _Commands.Add(New DbExecuteCommand(message, True, False))
            Next
            _QueuedMessages.Clear()
        End Sub
    End Class
End Class
