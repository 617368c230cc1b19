' Recognises SQL command shapes by keyword and character searches on whitespace-normalised text,
' not by a grammar, and pulls names, values and fields out of them. GetQueryType sorts a command
' by its first word and, for SELECT, by the keywords around and after FROM.
' GetQueryObjectFromCommandText, GetObjectTypeFromCommandText and ExtractQueryValues each branch
' on that result. ExtractQueryValues passes the text to a SQL Server, Oracle-style or WHERE-clause
' parser that fills the caller's dictionary, and may then rewrite PostgreSQL-style entries.
' ParseSelectFields splits a select list while CalculateBrackets tracks quotes and brackets, and
' ExtractParameters and ExtractParameterValues align a placeholder format, matched by a
' caller-supplied pattern, with command text. All members are shared; results go only into return
' values and the caller's collections.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class DbSqlParser
  ''' <summary>
  ''' The private constructor keeps the class from being created; every member is shared.
  ''' </summary>
  Private Sub New()
  End Sub

#Region "GetQueryObjectFromCommandText"
  ''' <summary>
  ''' Kinds returned by GetQueryType. Empty means null or empty text, and NoSpaces means a single
  ''' token with no space. The SELECT members are told apart by GetQueryType's keyword searches.
  ''' Insert, Update and Delete get no object name, no object type and no values from the methods
  ''' below.
  ''' </summary>
  Friend Enum QueryTypes
    Empty = 0
    Unknown = 1
    NoSpaces = 2
    SelectComplex = 3
    SelectFrom = 4
    SelectFromFunction = 5
    SelectFunction = 6
    SelectFunctionFrom = 7
    SelectValue = 8
    Execute = 9
    BeginEnd = 10
    CallFunction = 11
    CallOdbc = 12
    Insert = 13
    Update = 14
    Delete = 15
  End Enum

  ''' <summary>
  ''' Maps the first space-delimited word, upper-cased, to a kind, and only SELECT is inspected
  ''' further. For SELECT the order of tests matters: complex markers come first, then the no-FROM
  ''' cases, CASE expressions, dual tables, subqueries and IN lists, and last what remains of the
  ''' FROM target after WHERE or ORDER BY is cut off.
  ''' </summary>
  Friend Shared Function GetQueryType(ByVal commandText As String) As QueryTypes
    If String.IsNullOrEmpty(commandText) Then
      Return QueryTypes.Empty
    End If

    Dim s As String
    Dim ind As Integer

    ' Line breaks and tabs become spaces, so the space-framed keyword searches below also match
    ' across lines.
    Dim ss As String = commandText.Replace(ControlChars.Cr, " ") _
                                  .Replace(ControlChars.Lf, " ") _
                                  .Replace(ControlChars.Tab, " ").Trim()

    'Detect DML (data manipulation language) operator
    '----------------------------------------------
    ind = ss.IndexOf(" ", StringComparison.Ordinal)
    ' A single token, such as a bare table name, has no keyword to classify.
    If ind < 0 Then
      Return QueryTypes.NoSpaces
    End If
    s = ss.Substring(0, ind).ToUpperInvariant

    ' "{CALL" includes the brace because the first word runs up to the first space, so an ODBC
    ' escape only matches when no space follows the brace.
    Select Case s
      Case "SELECT"
        ' Upper-casing the whole text lets the ordinal searches below match keywords written in
        ' any case.
        ss = ss.ToUpperInvariant()
        ' Any of these words framed by spaces marks a query whose object cannot be read from the
        ' FROM clause alone.
        If ss.IndexOf(" GROUP BY ", StringComparison.Ordinal) > 0 OrElse
           ss.IndexOf(" JOIN ", StringComparison.Ordinal) > 0 OrElse
           ss.IndexOf(" UNION ", StringComparison.Ordinal) > 0 OrElse
           ss.IndexOf(" DISTINCT ", StringComparison.Ordinal) > 0 OrElse
           ss.IndexOf(" PIVOT ", StringComparison.Ordinal) > 0 Then
          Return QueryTypes.SelectComplex
        End If
        ind = ss.IndexOf(" FROM ", StringComparison.Ordinal)
        ' No FROM: "SELECT (1+2)" and "SELECT 1" are values, while "SELECT f(1)" has a bracket
        ' after the start and counts as a function call.
        If ind < 0 Then
          If ss.StartsWith("SELECT (", StringComparison.Ordinal) Then
            Return QueryTypes.SelectValue
          End If
          If ss.IndexOf("(", StringComparison.Ordinal) > 0 Then
            Return QueryTypes.SelectFunction
          Else
            Return QueryTypes.SelectValue
          End If
        End If
        ' A CASE expression ends classification early as a plain SelectFrom, before the FROM
        ' target is examined.
        If ss.IndexOf(" THEN '<...>' ELSE ", StringComparison.Ordinal) > 0 OrElse
           ss.IndexOf(" CASE ", StringComparison.Ordinal) > 0 Then
          Return QueryTypes.SelectFrom
        End If
        ' Adding 6 skips the matched " FROM " itself, so ss now starts at the first table
        ' reference.
        ss = ss.Substring(ind + 6).TrimStart()
        ' Selecting from a dummy one-row table means the select list holds a function call rather
        ' than a table read.
        If ss.StartsWith("SYS.DUAL", StringComparison.Ordinal) OrElse
           ss.StartsWith("DUAL", StringComparison.Ordinal) OrElse
           ss.StartsWith("SYSIBM.SYSDUMMY1", StringComparison.Ordinal) Then
          Return QueryTypes.SelectFunctionFrom
        End If
        ' A SELECT and a FROM after the first FROM indicate a subquery.
        If ss.IndexOf("SELECT ", StringComparison.Ordinal) > 0 AndAlso
           ss.IndexOf(" FROM ", StringComparison.Ordinal) > 0 Then
          Return QueryTypes.SelectComplex
        End If
        ' One pass of collapsing double spaces, so " IN (" is still found in text written as "IN
        ' (".
        ss = ss.Replace("  ", " ")
        If ss.IndexOf(" IN (", StringComparison.Ordinal) > 0 Then
          Return QueryTypes.SelectComplex
        End If
        ' Only the table part is kept: the text is cut at WHERE, or at ORDER BY when there is no
        ' WHERE.
        If ss.IndexOf(" WHERE ", StringComparison.Ordinal) > 0 Then
          ss = ss.Substring(0, ss.IndexOf(" WHERE ", StringComparison.Ordinal)).TrimEnd()
        ElseIf ss.IndexOf(" ORDER BY ", StringComparison.Ordinal) > 0 Then
          ss = ss.Substring(0, ss.IndexOf(" ORDER BY ", StringComparison.Ordinal)).TrimEnd()
        End If
        ' For example "SELECT * FROM dbo.Orders WHERE id = 5" leaves "DBO.ORDERS", with no bracket
        ' and no comma, so it is SelectFrom. "FROM a, b" lists several tables and is
        ' SelectComplex, while "FROM getItems(1)" is SelectFromFunction.
        If ss.IndexOf("(", StringComparison.Ordinal) < 0 Then
          If (ss.IndexOf(",", StringComparison.Ordinal) > 0) Then Return QueryTypes.SelectComplex
          Return QueryTypes.SelectFrom
        Else
          Return QueryTypes.SelectFromFunction
        End If

      Case "BEGIN"
        Return QueryTypes.BeginEnd

      Case "CALL"
        Return QueryTypes.CallFunction

      Case "{CALL"
        Return QueryTypes.CallOdbc

      Case "EXEC", "EXECUTE"
        Return QueryTypes.Execute

      Case "INSERT"
        Return QueryTypes.Insert

      Case "UPDATE"
        Return QueryTypes.Update

      Case "DELETE"
        Return QueryTypes.Delete

      Case Else
        Return QueryTypes.Unknown
    End Select

  End Function

  ''' <summary>
  ''' Returns the table, view, function or procedure name a command refers to. Each branch that
  ''' falls through to the end then loses its first dotted qualifier when the name holds more than
  ''' one dot, and has its bracket, double-quote and backtick quoting removed.
  ''' </summary>
  Public Shared Function GetQueryObjectFromCommandText(ByVal commandText As String) As String
    If String.IsNullOrEmpty(commandText) Then
      Return Nothing
    End If

    ' Empty, unknown, plain value and complex queries have no single object name, so they return
    ' before any work.
    Select Case GetQueryType(commandText)
      Case QueryTypes.Empty, QueryTypes.Unknown, QueryTypes.SelectValue
        Return Nothing
      Case QueryTypes.SelectComplex
        Return Nothing
    End Select

    'Remove UNIX EOLNs
    '----------------------------------------------
    Dim ss As String = commandText.Replace(ControlChars.Cr, " ")
    ss = ss.Replace(ControlChars.Lf, " ")
    ss = ss.Replace(ControlChars.Tab, " ")
    ss = ss.Trim()

    Dim ind As Integer
    Dim firstQuote, lastSpace As Integer
    Dim spaceIndex, nameEnd As Integer

    ' Re-classifying the normalised copy gives the same kind, because GetQueryType normalises
    ' whitespace the same way. Each branch then cuts ss down to the bare name.
    Select Case GetQueryType(ss)
        '"CALL PROCNAME(1, 2)"
        '"{CALL PROCNAME(?, ?)}"
        '"BEGIN PROCNAME(?, ?); END;"
        '----------------------------------------------
      Case QueryTypes.NoSpaces
        ' A single token containing "/" after its first character returns the part before the
        ' slash directly, skipping the qualifier and quote steps. Without a slash the token falls
        ' through unchanged to those steps.
        If ss.IndexOf("/", StringComparison.Ordinal) > 0 Then
          Return ss.Substring(0, ss.IndexOf("/", StringComparison.Ordinal))
        End If

      Case QueryTypes.SelectFrom
        ' OrdinalIgnoreCase is needed because ss keeps its original case, and + 6 skips " FROM ".
        ss = ss.Substring(ss.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) + 6).TrimStart

        ' Only the first of AS, WHERE and ORDER BY that is found, tested in that order, is used as
        ' the cut point.
        If ss.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase) > 0 Then
          ss = ss.Substring(0, ss.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase)).TrimEnd
        ElseIf ss.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) > 0 Then
          ss = ss.Substring(0, ss.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase)).TrimEnd
        ElseIf ss.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase) > 0 Then
          ss = ss.Substring(0, ss.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase)).TrimEnd
        End If

        ' Drops trailing space-separated words, such as an alias, while the last space lies before
        ' the first "]", backtick or double quote, or while there is no such character. For
        ' "dbo.Orders o" the space at 10 is cut, leaving "dbo.Orders", and the loop stops once no
        ' space remains after position 0.
        lastSpace = ss.LastIndexOf(" "c)
        firstQuote = ss.IndexOfAny(New Char() {"]"c, "`"c, ControlChars.Quote})
        Do While lastSpace > 0 AndAlso (lastSpace < firstQuote OrElse firstQuote < 0)
          ss = ss.Substring(0, lastSpace)
          lastSpace = ss.LastIndexOf(" "c)
        Loop
        ' Handles a backtick-quoted name with an alias. For "`db`.`tbl` t" the loop does not run,
        ' because the first backtick is at 0. The 10 characters before the last space hold four
        ' backticks, and 10 - 4 = 6 remain, so the alias is cut, leaving "`db`.`tbl`".
        If lastSpace > 0 AndAlso ss.Substring(0, lastSpace).Replace("`", "").Length = lastSpace - 4 Then
          ss = ss.Substring(0, lastSpace)
        End If

      Case QueryTypes.SelectFromFunction
        ss = ss.Substring(ss.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase) + 6).TrimStart
        ' For a function target, "getItems(1)" becomes "getItems". A bracket at position 0, or no
        ' bracket, leaves the text as it is.
        ind = ss.IndexOf("("c)
        If ind > 0 Then
          ss = ss.Substring(0, ind).TrimEnd
        End If

      Case QueryTypes.Execute
        '"EXEC PROCNAME 'invalid char/' @Value = 4, @ID = 8"
        '----------------------------------------------
        spaceIndex = ss.IndexOf(" "c)
        nameEnd = ss.IndexOfAny(New Char() {"("c, "@"c}, spaceIndex + 1)
        If nameEnd > 0 Then
          ss = ss.Substring(spaceIndex + 1, nameEnd - spaceIndex - 1).Trim
        Else
          ss = ss.Substring(spaceIndex + 1).TrimStart
        End If
        spaceIndex = ss.IndexOf(" "c)
        ' When a square-bracketed name contains a space, as in "[My Proc] 1", the cut moves to the
        ' first space after "]". With no space after it, spaceIndex becomes -1 and the whole text
        ' is kept.
        If ss.IndexOf("["c) < spaceIndex AndAlso ss.IndexOf("]"c) > spaceIndex Then
          spaceIndex = ss.IndexOf(" "c, ss.IndexOf("]"c))
        End If
        If spaceIndex > 0 Then
          ss = ss.Substring(0, spaceIndex)
        End If

      Case QueryTypes.BeginEnd
        '"BEGIN PROCNAME(?, ?); END;"
        '----------------------------------------------
        spaceIndex = ss.IndexOf(" "c)
        nameEnd = ss.IndexOfAny(New Char() {"("c}, spaceIndex + 1)
        If nameEnd < 0 Then
          nameEnd = ss.IndexOf(" END", StringComparison.OrdinalIgnoreCase)
        End If
        If nameEnd > 0 Then
          ss = ss.Substring(spaceIndex + 1, nameEnd - spaceIndex - 1).Trim
        Else
          ss = ss.Substring(spaceIndex + 1).TrimStart
        End If

      Case QueryTypes.SelectFunction, QueryTypes.CallFunction
        '"CALL PROCNAME(1, 2)"
        '----------------------------------------------
        spaceIndex = ss.IndexOf(" "c)
        nameEnd = ss.IndexOfAny(New Char() {"("c, ";"c}, spaceIndex + 1)
        If nameEnd > 0 Then
          ss = ss.Substring(spaceIndex + 1, nameEnd - spaceIndex - 1).Trim
        Else
          ss = ss.Substring(spaceIndex + 1).TrimStart
        End If

      Case QueryTypes.SelectFunctionFrom
        ' "SELECT pkg.fn(1) FROM DUAL" gives "pkg.fn". "SELECT CURRENT_DATE FROM DUAL" has no
        ' bracket, so the name ends at " FROM " and is "CURRENT_DATE".
        spaceIndex = ss.IndexOf(" "c)
        nameEnd = ss.IndexOfAny(New Char() {"("c}, spaceIndex + 1)
        If nameEnd < 0 Then
          nameEnd = ss.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase)
        End If
        If nameEnd > 0 Then
          ss = ss.Substring(spaceIndex + 1, nameEnd - spaceIndex - 1).Trim
        Else
          ss = ss.Substring(spaceIndex + 1).TrimStart
        End If

      Case QueryTypes.CallOdbc
        '"{CALL PROCNAME(?, ?)}"
        '----------------------------------------------
        spaceIndex = ss.IndexOf(" "c)
        nameEnd = ss.IndexOfAny(New Char() {"("c, "}"c}, spaceIndex + 1)
        If nameEnd > 0 Then
          ss = ss.Substring(spaceIndex + 1, nameEnd - spaceIndex - 1).Trim
        Else
          ss = ss.Substring(spaceIndex + 1).TrimStart
        End If

      ' Insert, Update, Delete and any other kind give no name.
      Case Else
        Return Nothing
    End Select

    'Remove owner prefix
    '----------------------------------------------
    If ss.IndexOf("."c) <> ss.LastIndexOf("."c) Then
      ss = ss.Substring(ss.IndexOf("."c) + 1)
    End If

    'Remove quotes
    '----------------------------------------------
    Return ss.Replace("[", "").
              Replace("]", "").
              Replace(ControlChars.Quote, "").
              Replace("`", "")
  End Function

  ''' <summary>
  ''' Maps the query kind to an object type name. Table reads, complex queries, plain values and
  ''' single tokens count as views. Null, empty and unknown text and data-changing statements return
  ''' Nothing.
  ''' </summary>
  Public Shared Function GetObjectTypeFromCommandText(ByVal commandText As String) As String
    Select Case GetQueryType(commandText)
      Case QueryTypes.NoSpaces, QueryTypes.SelectComplex, QueryTypes.SelectFrom
        Return "VIEW"
      Case QueryTypes.SelectFromFunction, QueryTypes.SelectFunction, QueryTypes.SelectFunctionFrom
        Return "FUNCTION"
      Case QueryTypes.SelectValue
        Return "VIEW"
      Case QueryTypes.Execute, QueryTypes.BeginEnd, QueryTypes.CallFunction, QueryTypes.CallOdbc
        Return "PROCEDURE"
      Case Else
        Return Nothing
    End Select
  End Function
#End Region

#Region "IsSqlCode"
  ''' <summary>
  ''' Returns True only for one of these keyword pairs: INSERT with VALUES or FROM, UPDATE with SET
  ''' and WHERE, DELETE with WHERE, or SELECT with FROM. An UPDATE without WHERE, or a SELECT of a
  ''' value with no FROM, returns False.
  ''' </summary>
  Public Shared Function IsSqlCode(ByVal commandText As String) As Boolean
    If String.IsNullOrEmpty(commandText) Then
      Return False
    End If

    ' A space at each end lets " INSERT " and the other space-framed keywords match at the very
    ' start or end of the text.
    Dim s As String = " " & commandText.Replace(ControlChars.Cr, " ") _
                                       .Replace(ControlChars.Lf, " ") _
                                       .Replace(ControlChars.Tab, " ").ToUpperInvariant() & " "
    If (s.IndexOf(" INSERT ", StringComparison.Ordinal) >= 0) Then
      If (s.IndexOf(" VALUES ", StringComparison.Ordinal) > 0 OrElse
          s.IndexOf(" VALUES(", StringComparison.Ordinal) > 0 OrElse
          s.IndexOf(" FROM ", StringComparison.Ordinal) > 0) Then
        Return True
      End If
    End If
    If (s.IndexOf(" UPDATE ", StringComparison.Ordinal) >= 0) AndAlso
       (s.IndexOf(" SET ", StringComparison.Ordinal) > 0) AndAlso
       (s.IndexOf(" WHERE ", StringComparison.Ordinal) > 0) Then
      Return True
    End If
    If (s.IndexOf(" DELETE ", StringComparison.Ordinal) >= 0) AndAlso
       (s.IndexOf(" WHERE ", StringComparison.Ordinal) > 0) Then
      Return True
    End If
    If (s.IndexOf(" SELECT ", StringComparison.Ordinal) >= 0) AndAlso
       (s.IndexOf(" FROM ", StringComparison.Ordinal) > 0) Then
      Return True
    End If
    Return False
  End Function
#End Region

#Region "ReplaceSqlIsNull"
  ''' <summary>
  ''' Replaces each parameter name in the text with its value, in one pass and only as a whole
  ''' name, so ":id" leaves ":id2" and the text of a value already put in as they are.
  ''' </summary>
  Friend Shared Function ReplaceParameterNames(ByVal text As String, ByVal values As IDictionary(Of String, String)) As String
    ' With no keys the alternation would be empty and would match the empty string at every
    ' position, so the text is returned as it is.
    If values.Count = 0 Then Return text
    ' The lookahead refuses a match whose last character is a word character followed by another
    ' one. A later, longer alternative can still match there, so with keys ":id" and ":id2" the
    ' text ":id2" gets the value of ":id2". Matching is case-sensitive, and the matched text is
    ' the lookup key.
    Return Regex.Replace(text, "(?:" & String.Join("|", values.Keys.Select(Function(p) Regex.Escape(p))) & ")(?!(?<=\w)\w)", Function(m) values(m.Value))
  End Function

  ''' <summary>
  ''' Rewrites each "= NULL" comparison as "IS NULL", copying the text between matches unchanged
  ''' into a builder. Text without "= NULL" is returned as the same instance.
  ''' </summary>
  Friend Shared Function ReplaceSqlIsNull(ByVal command As String) As String
    If String.IsNullOrEmpty(command) Then
      Return command
    End If

    Dim sql As String = String.Copy(command)
    Dim patt As String = "= NULL"
    ' The search is ordinal and exact, so "=NULL" or "= null" is never rewritten.
    Dim ind As Integer = sql.IndexOf(patt, StringComparison.Ordinal)
    If ind < 0 Then
      Return command
    End If

    Const IsNullPhrase As String = "IS NULL"

    Dim setIndex As Integer
    Dim keyword As String
    Dim isAssignment As Boolean
    Dim curInd As Integer = 0
    Dim sb As New StringBuilder()

    Do While ind >= 0
      ' Copies the text since the previous match. curInd starts at 0 and then points just past the
      ' last "= NULL".
      sb.Append(sql.Substring(curInd, ind - curInd))
      Dim before As String = sql.Substring(0, ind)
      ' Apostrophes are counted across everything before the match, so doubled apostrophes inside
      ' a literal cancel out and keep the parity right.
      Dim quotesCount As Integer = ind - before.Replace("'", "").Length
      ' An odd number of apostrophes before the match means it lies inside a string literal. A match
      ' inside a longer token, such as "!= NULL", ":= NULL" or "= NULLIF(", is no equality with NULL.
      ' Either is copied unchanged.
      If quotesCount Mod 2 = 1 OrElse
         (ind > 0 AndAlso ":!<>".IndexOf(sql(ind - 1)) >= 0) OrElse
         (ind + patt.Length < sql.Length AndAlso (Char.IsLetterOrDigit(sql(ind + patt.Length)) OrElse sql(ind + patt.Length) = "_"c)) Then
        '"= NULL" is in quotas or in a longer token
        sb.Append(patt)
      Else
        ' "= NULL" is kept as an assignment when a SET comes before it with no WHERE, FROM or
        ' SELECT in between. Otherwise it becomes "IS NULL". For example, "UPDATE t SET a = NULL
        ' WHERE b = NULL" becomes "UPDATE t SET a = NULL WHERE b IS NULL". Keywords count only as
        ' whole words, so a column such as "offset" is no SET.
        Dim m As Match = Regex.Match(before, "\bSET\b", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        ' RightToLeft finds the SET nearest before the match, and each keyword search below also
        ' finds the nearest one. So only a keyword after that SET turns the match back into a
        ' comparison.
        setIndex = If(m.Success, m.Index, -1)
        isAssignment = setIndex >= 0
        If isAssignment Then
          For Each keyword In New String() {"WHERE", "FROM", "SELECT"}
            m = Regex.Match(before, "\b" & keyword & "\b", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            If m.Success AndAlso m.Index > setIndex Then
              isAssignment = False
              Exit For
            End If
          Next
        End If

        If isAssignment Then
          sb.Append(patt)
        Else
          sb.Append(IsNullPhrase)
        End If
      End If
      ' The search resumes after the replaced text, so a match cannot overlap the one before it.
      curInd = ind + patt.Length
      ind = sql.IndexOf(patt, curInd, StringComparison.Ordinal)
    Loop
    If curInd < sql.Length Then
      sb.Append(sql.Substring(curInd))
    End If

    Return sb.ToString()
  End Function
#End Region

  ''' <summary>
  ''' States shared by the parameter scanners. Name applies until a name is complete, Value while a
  ''' value is being read, Comma after a separator in a positional list, and EndValue from a closing
  ''' apostrophe until the next comma.
  ''' </summary>
  Private Enum ParseState
    Name = 1
    Value = 2
    Comma = 3
    EndValue = 4
  End Enum

#Region "ParsePositionParameters"
  ''' <summary>
  ''' Fills values with keys "1", "2" and so on, in order. Quoted values keep their apostrophes,
  ''' unquoted ones are trimmed, and commas inside quotes do not split. For "5, 'a,b', x" the result
  ''' is "1" = "5", "2" = "'a,b'" and "3" = "x".
  ''' </summary>
  Private Shared Sub ParsePositionParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
    Dim paramIndex As Integer = 1
    Dim valueIndex As Integer = 0
    Dim state As ParseState = ParseState.Comma
    Dim inQuote As Boolean = False

    'Add comma to the end of parameters list
    s = s & ","

    ' The appended comma flushes the last value. Because a closing apostrophe is then never the
    ' final character, it also keeps s(i + 1) within the string.
    For i = 0 To s.Length - 1
      Select Case s(i)
        ' An opening apostrophe switches to Value, so commas inside the literal match neither
        ' comma branch below.
        Case "'"c
          If Not inQuote Then
            inQuote = True
            state = ParseState.Value
          Else
            ' A doubled apostrophe is an escaped one inside the literal. Both characters are
            ' skipped and the literal stays open.
            If s(i + 1) = "'"c Then
              'skip duplicated apostrophes inside a value
              i += 1
              Continue For
            End If

            ' The value spans from valueIndex to the closing apostrophe inclusive, so its quotes
            ' are kept.
            Dim value As String = s.Substring(valueIndex, i - valueIndex + 1).TrimStart
            values.Add(paramIndex.ToString("G", CultureInfo.InvariantCulture), value)
            paramIndex += 1
            state = ParseState.EndValue
            inQuote = False
          End If

        Case ","c
          If state = ParseState.EndValue Then
            ' After a quoted value, the comma only marks where the next value starts.
            valueIndex = i + 1
            state = ParseState.Comma
          ElseIf state = ParseState.Comma Then
            Dim value As String = s.Substring(valueIndex, i - valueIndex).Trim()
            values.Add(paramIndex.ToString("G", CultureInfo.InvariantCulture), value)
            paramIndex += 1
            valueIndex = i + 1
            state = ParseState.Comma
            inQuote = False
          End If
      End Select
    Next
  End Sub
#End Region

#Region "ParseSqlServerCommandText"
  Private Shared Sub ParseSqlServerNamedParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
    Dim paramName As String = Nothing
    Dim valueIndex As Integer = 0
    Dim state As ParseState = ParseState.Name
    Dim inQuote As Boolean = False

    'Add comma to the end of parameters list
    s = s & ","

    ' The loop starts at 1 because the caller has already found "@" at position 0. The appended
    ' comma keeps s(i + 1) in range.
    For i = 1 To s.Length - 1
      Select Case s(i)
        Case "'"c
          If Not inQuote Then
            inQuote = True
          Else
            If s(i + 1) = "'"c Then
              'skip duplicated apostrophes inside a value
              i += 1
              Continue For
            End If

            Dim value As String = s.Substring(valueIndex, i - valueIndex + 1).TrimStart
            values.Add(paramName, value)
            state = ParseState.EndValue
            inQuote = False
          End If

        Case ","c
          If state = ParseState.EndValue Then
            state = ParseState.Name
            valueIndex = i + 1

          ElseIf Not inQuote AndAlso state = ParseState.Value Then
            Dim value As String = s.Substring(valueIndex, i - valueIndex).Trim
            values.Add(paramName, value)
            state = ParseState.Name
            valueIndex = i + 1
            inQuote = False
          End If

        Case "="c
          If state = ParseState.Name Then
            paramName = s.Substring(valueIndex, i - valueIndex).Trim().Replace("@", "")
            state = ParseState.Value
            inQuote = False
            valueIndex = i + 1
          End If
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Strips a trailing ";", the EXEC keyword and the procedure name. It then reads the rest as
  ''' named parameters when it starts with "@", and as positional ones otherwise. Text with no
  ''' parameters after the name adds nothing.
  ''' </summary>
  Private Shared Sub ParseSqlServerCommandText(ByVal s As String, ByVal values As IDictionary(Of String, String))
    If s.EndsWith(";", StringComparison.Ordinal) Then
      s = s.Substring(0, s.Length - 1).TrimEnd
    End If

    'EXEC franchise_data.get_scheduled_invoice_per_person 'dsf', @student_id = 5, @fee_pkey = 4
    'EXECUTE [franchise_data].[get_scheduled_invoice_per_person] @student_id = 5, @fee_pkey = 4
    Dim ind As Integer = s.IndexOf(" "c)
    If ind < 0 Then
      Return
    End If

    'EXEC[UTE] franchise_data.get_scheduled_invoice_per_person 'dsf', @student_id = 5, @fee_pkey = 4
    s = s.Substring(ind + 1).TrimStart
    ind = s.IndexOf(" "c)
    If ind < 0 Then
      Return
    End If

    'EXEC[UTE] franchise_data.get_scheduled_invoice_per_person @student_id = 5, @fee_pkey = 4
    If s.IndexOf("["c) < ind AndAlso s.IndexOf("]"c) > ind Then
      ind = s.IndexOf(" "c, s.IndexOf("]"c))
      ' A bracketed name with a space and no parameters after it.
      If ind < 0 Then Return
    End If
    s = s.Substring(ind + 1).TrimStart
    If s.Length = 0 Then
      Return
    End If

    If s(0) = "@"c Then
      ParseSqlServerNamedParameters(s, values)
    Else
      ParsePositionParameters(s, values)
    End If
  End Sub
#End Region

#Region "ParseOracleCommandText"
  ''' <summary>
  ''' Works like ParseSqlServerNamedParameters, but for "name =&gt; value" pairs, and keeps the name
  ''' trimmed and as written. For "p_id =&gt; 5, p_name =&gt; 'x'" the result is "p_id" = "5" and
  ''' "p_name" = "'x'".
  ''' </summary>
  Private Shared Sub ParseOracleNamedParameters(ByVal s As String, ByVal values As IDictionary(Of String, String))
    Dim paramName As String = Nothing
    Dim valueIndex As Integer = 0
    Dim state As ParseState = ParseState.Name
    Dim inQuote As Boolean = False

    'Add comma to the end of parameters list
    s = s & ","

    For i = 1 To s.Length - 1
      Select Case s(i)
        Case "'"c
          If Not inQuote Then
            inQuote = True
          Else
            If s(i + 1) = "'"c Then
              'skip duplicated apostrophes inside a value
              i += 1
              Continue For
            End If

            Dim value As String = s.Substring(valueIndex, i - valueIndex + 1).TrimStart
            values.Add(paramName, value)
            state = ParseState.EndValue
            inQuote = False
          End If

        Case ","c
          If state = ParseState.EndValue Then
            state = ParseState.Name
            valueIndex = i + 1

          ElseIf Not inQuote AndAlso state = ParseState.Value Then
            Dim value As String = s.Substring(valueIndex, i - valueIndex).Trim
            values.Add(paramName, value)
            state = ParseState.Name
            valueIndex = i + 1
            inQuote = False
          End If

        Case "="c
          ' Only an "=" directly followed by ">" starts a value. i is moved past ">" so the value
          ' begins after the arrow.
          If state = ParseState.Name AndAlso
             s(i + 1) = ">"c Then
            paramName = s.Substring(valueIndex, i - valueIndex).Trim
            state = ParseState.Value
            inQuote = False
            i += 1
            valueIndex = i + 1
          End If
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Reads the text between the first "(" and the last ")". Text with no "(", or with a "(" but no
  ''' ")", adds nothing.
  ''' </summary>
  Private Shared Sub ParseOracleCommandText(ByVal s As String, ByVal values As IDictionary(Of String, String))
    Dim i As Integer = s.IndexOf("("c)
    Dim j As Integer = s.LastIndexOf(")"c)
    If i >= 0 Then
      If j < 0 Then
        Return
      End If

      s = s.Substring(i + 1, j - i - 1).Trim

      Dim arrowIndex As Integer = s.IndexOf("=>", StringComparison.Ordinal)
      Dim quoteIndex As Integer = s.IndexOf("'"c)

      ' Named notation is chosen only when "=>" appears after position 0 and before any
      ' apostrophe, so an arrow inside a string value does not switch the mode.
      If arrowIndex > 0 AndAlso
          (quoteIndex < 0 OrElse arrowIndex < quoteIndex) Then
        ParseOracleNamedParameters(s, values)
      Else
        ParsePositionParameters(s, values)
      End If
    End If
  End Sub
#End Region

#Region "ParseSelectCommandText"
  ''' <summary>
  ''' Reads simple conditions from the WHERE clause into values, keyed by column name. Text without
  ''' " WHERE " adds nothing, and a BETWEEN anywhere after it makes the method return without adding
  ''' anything.
  ''' </summary>
  Private Shared Sub ParseSelectCommandText(ByVal s As String,
                                            ByVal values As IDictionary(Of String, String))
    '-----------------------------------------------------------------------------
    Dim ind As Integer = s.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase)
    If ind < 0 Then
      Return
    End If

    '-----------------------------------------------------------------------------

    s = s.Substring(ind + 7).TrimStart

    If s.IndexOf(" BETWEEN ", StringComparison.OrdinalIgnoreCase) > 0 Then
      Return
    End If

    ' GROUP BY and ORDER BY tails are dropped so they do not end up in the last condition's value.
    If (s.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase) > 0) Then
      s = s.Substring(0, s.IndexOf(" GROUP BY ", StringComparison.OrdinalIgnoreCase))
    ElseIf (s.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase) > 0) Then
      s = s.Substring(0, s.IndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase))
    End If

    'Parse search string
    '-----------------------------------------------------------------------------
    Const Quote As Char = "'"c
    Dim varName As String
    ' Split is ordinal, so only upper-case AND and OR separate conditions.
    Dim phraseList() As String = s.Split(New String() {" AND ", " OR "}, StringSplitOptions.None)
    For Each phrase In phraseList
      ' Operators are only looked for before the first apostrophe, so a "=" or "<" inside a quoted
      ' value is not taken as the operator.
      Dim i As Integer = phrase.IndexOf(Quote)
      If i < 0 Then
        i = phrase.Length - 1
      End If
      Dim opIndex As Integer = -1
      Dim opLength As Integer = 1
      Dim curOp As String = Nothing
      Dim opCharIndex As Integer = phrase.IndexOfAny(New Char() {">"c, "<"c, "="c})
      ' The operator must come before the first apostrophe, which makes phrase(opCharIndex + 1)
      ' always a valid index.
      If opCharIndex > 0 AndAlso opCharIndex < i Then
        opIndex = opCharIndex
        opLength = 1
        If phrase(opCharIndex) <> "="c Then
          If phrase(opCharIndex) = ">"c AndAlso phrase(opCharIndex + 1) = "="c Then
            curOp = ">="
            opLength = 2
          ElseIf phrase(opCharIndex) = "<"c AndAlso phrase(opCharIndex + 1) = "="c Then
            curOp = "<="
            opLength = 2
          ElseIf phrase(opCharIndex) = ">"c Then
            curOp = ">"
          ElseIf phrase(opCharIndex) = "<"c Then
            curOp = "<"
          End If
        End If
      End If

      ' Without a comparison operator, " IS " serves as the operator, so "x IS NULL" stores "NULL"
      ' under "x".
      If opIndex < 0 Then
        opIndex = phrase.IndexOf(" IS ", StringComparison.OrdinalIgnoreCase)
        opLength = 4
      End If

      If opIndex > 0 Then
        varName = phrase.Substring(0, opIndex).Trim()
        ' A name starting with "[", a double quote or a backtick loses its first and last
        ' characters, so "[Order Id]" becomes "Order Id".
        If varName.StartsWith("[", StringComparison.Ordinal) OrElse
           varName.StartsWith(ControlChars.Quote, StringComparison.Ordinal) OrElse
           varName.StartsWith("`", StringComparison.Ordinal) Then

          varName = varName.Substring(1, varName.Length - 2)
        End If

        ' "=" adds no prefix. Other operators are kept, so "id >= 5" gives ">=5". "a <> 5" gives
        ' "<> 5", because only "<" is consumed as the operator.
        ' A column tested twice, such as a lower and an upper bound, keeps the last value.
        values(varName) = curOp & phrase.Substring(opIndex + opLength).Trim()
      End If
      phrase = Nothing
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Rewrites entries written in PostgreSQL style: a "::type" cast is cut off the value, and a
  ''' "name := value" entry is moved under its own name. For "1" = "p_id := 5::int", the cast at 9
  ''' leaves "p_id := 5" and the ":=" at 5 splits it. Entry "1" is removed and "p_id" = "5" is
  ''' added.
  ''' </summary>
  Private Shared Sub ParsePostgreSqlValues(ByVal values As IDictionary(Of String, String))
    Dim assignIndex As Integer
    Dim castIndex As Integer
    ' Iterating over a copy lets entries be removed and added during the loop.
    For Each entry In values.ToArray()
      If entry.Value Is Nothing Then
        Continue For
      End If
      assignIndex = entry.Value.IndexOf(":=", StringComparison.Ordinal)
      castIndex = entry.Value.IndexOf("::", StringComparison.Ordinal)
      If assignIndex < 0 AndAlso
          castIndex < 0 Then
        Continue For
      End If
      ' When the cast comes before the ":=", the entry is left unchanged.
      If castIndex > 0 AndAlso
          assignIndex > castIndex + 1 Then
        Continue For
      End If

      ' A cast at position 0, or no cast, leaves the value whole, while "5::int" under "1" becomes
      ' "5".
      Dim s As String = If(castIndex <= 0, entry.Value, entry.Value.Substring(0, castIndex))
      If assignIndex > 0 Then
        values.Remove(entry.Key)
        values(entry.Value.Substring(0, assignIndex).TrimEnd()) = s.Substring(assignIndex + 2).TrimStart()
      Else
        values(entry.Key) = s
      End If
    Next
  End Sub

#Region "ExtractQueryValues"
  ''' <summary>
  ''' Normalises whitespace, classifies the command and lets the matching parser add entries to
  ''' values. Kinds with no case below, such as INSERT or complex SELECTs, add nothing. A null
  ''' dictionary throws before the text is checked, and null text returns quietly.
  ''' </summary>
  Public Shared Sub ExtractQueryValues(ByVal commandText As String,
                                       ByVal values As IDictionary(Of String, String))
    If values Is Nothing Then
      Throw New ArgumentNullException("values")
    End If

    If commandText Is Nothing Then
      Return
    End If

    Dim s As String = commandText.Replace(ControlChars.Cr, " ") _
                                 .Replace(ControlChars.Lf, " ") _
                                 .Replace(ControlChars.Tab, " ").Trim()

    Select Case GetQueryType(s)

      Case QueryTypes.SelectFrom
        ParseSelectCommandText(s, values)

      Case QueryTypes.SelectFromFunction
        'Oracle:
        'SELECT * FROM TABLE(strtok.GetFilteredList(?,?,?,?,?,?,?,?))
        Dim ind As Integer = s.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase)
        If ind < 0 Then
          Return
        End If

        ' ind + 5 keeps the space before the FROM target. ParseOracleCommandText only looks for
        ' the first "(" and the last ")", so the space does not matter.
        s = s.Substring(ind + 5)
        ParseOracleCommandText(s, values)
        ' Function arguments may use PostgreSQL ":=" naming or "::" casts, so the extracted
        ' entries are rewritten.
        ParsePostgreSqlValues(values)

      Case QueryTypes.SelectFunction
        ParseOracleCommandText(s, values)
        ParsePostgreSqlValues(values)

      Case QueryTypes.SelectFunctionFrom
        ParseOracleCommandText(s, values)

      Case QueryTypes.Execute
        ParseSqlServerCommandText(s, values)

      Case QueryTypes.BeginEnd
        ParseOracleCommandText(s, values)

      Case QueryTypes.CallFunction
        ParseOracleCommandText(s, values)

      Case QueryTypes.CallOdbc
        ParseOracleCommandText(s, values)

      Case QueryTypes.SelectValue
        Return
    End Select
  End Sub
#End Region

#Region "ParseSelectFields"
  ''' <summary>
  ''' Character codes of the quote and bracket characters tracked by CalculateBrackets.
  ''' </summary>
  Private Enum BracketCharacters
    Dq = Asc(""""c)
    Sq = Asc("'"c)
    Bt = Asc("`"c)
    Ob = Asc("("c)
    Cb = Asc(")"c)
    Os = Asc("["c)
    Cs = Asc("]"c)
  End Enum

  ''' <summary>
  ''' The same seven characters as an array for IndexOfAny, built once for the class.
  ''' </summary>
  Private Shared BracketChars() As Char = New Char() {ChrW(BracketCharacters.Dq),
                                                      ChrW(BracketCharacters.Sq),
                                                      ChrW(BracketCharacters.Bt),
                                                      ChrW(BracketCharacters.Ob),
                                                      ChrW(BracketCharacters.Cb),
                                                      ChrW(BracketCharacters.Os),
                                                      ChrW(BracketCharacters.Cs)}

  ''' <summary>
  ''' Adds each expression of the select list, between the leading SELECT and the first " FROM ", to
  ''' fields, keeping commas that sit inside quotes or brackets. Text that does not start with
  ''' "SELECT ", has no " FROM " or selects "*" adds nothing.
  ''' </summary>
  Public Shared Sub ParseSelectFields(ByVal commandText As String, ByVal fields As ICollection(Of String))
    If String.IsNullOrEmpty(commandText) Then
      Return
    End If

    ' The empty check comes first, so empty text with a null collection returns without throwing.
    If fields Is Nothing Then
      Throw New ArgumentNullException("fields")
    End If

    ' Replacing CR LF pairs first turns each pair into one space rather than two.
    Dim s As String = commandText.Trim.
                          Replace(vbCrLf, " ").
                          Replace(ControlChars.Cr, " ").
                          Replace(ControlChars.Lf, " ").
                          Replace(ControlChars.Tab, " ")

    Dim SearchStart As [String] = "SELECT "
    If Not s.StartsWith(SearchStart, StringComparison.OrdinalIgnoreCase) Then
      Return
    End If

    Dim SearchEnd As String = " FROM "
    Dim ind As Integer = s.IndexOf(SearchEnd, StringComparison.OrdinalIgnoreCase)
    If ind < 0 Then
      Return
    End If

    s = s.Substring(0, ind).TrimEnd

    s = s.Substring(SearchStart.Length).TrimStart
    ' One leading DISTINCT is removed so it does not become part of the first field.
    If s.StartsWith("DISTINCT ", StringComparison.OrdinalIgnoreCase) Then
      s = s.Substring("DISTINCT ".Length)
    End If
    If s = "*" Then
      Return
    End If

    ' Splitting on every comma cuts through function arguments and literals, and the loop below
    ' joins the pieces again until the brackets balance. For "a, ISNULL(b, 0) AS c, 'x,y'" the
    ' fields are "a", "ISNULL(b, 0) AS c" and "'x,y'".
    Dim sql() As String = s.Split(","c)

    ' Only opening characters need keys, because CalculateBrackets counts ")" and "]" against the
    ' "(" and "[" entries. The counts carry over from piece to piece.
    Dim brackets As New Dictionary(Of Char, Integer)
    brackets.Add(ChrW(BracketCharacters.Dq), 0)
    brackets.Add(ChrW(BracketCharacters.Sq), 0)
    brackets.Add(ChrW(BracketCharacters.Bt), 0)
    brackets.Add(ChrW(BracketCharacters.Ob), 0)
    brackets.Add(ChrW(BracketCharacters.Os), 0)

    Dim bracketCount As Integer = 0
    Dim curField As String = String.Empty

    For Each ss In sql
      If Not String.IsNullOrEmpty(curField) Then
        curField &= "," & ss
      Else
        curField = ss
      End If
      CalculateBrackets(ss, brackets, bracketCount)

      ' A piece that leaves nothing open completes the field, which is trimmed before it is added.
      If bracketCount <= 0 Then
        fields.Add(curField.Trim)
        curField = String.Empty
      End If
    Next

    ' Text still open at the end is added as it is, untrimmed.
    If Not String.IsNullOrEmpty(curField) Then
      fields.Add(curField)
    End If
  End Sub

  ''' <summary>
  ''' Adjusts bracketCount for the quote and bracket characters in one piece; bracketCount counts
  ''' how many kinds are open, not the nesting depth. Inside a single- or double-quoted literal only
  ''' the matching quote is acted on, so brackets there are ignored. Quotes toggle, so a doubled
  ''' apostrophe closes and reopens the literal and leaves the balance unchanged.
  ''' </summary>
  Private Shared Sub CalculateBrackets(ByVal s As String, ByVal brackets As IDictionary(Of Char, Integer), ByRef bracketCount As Integer)
    Dim i As Integer = s.IndexOfAny(BracketChars)
    Do While i >= 0
      Dim ch As Char = CChar(s.Substring(i, 1))
      ' The next position is found before the character is handled, so Continue Do moves on
      ' instead of repeating the same character.
      i = s.IndexOfAny(BracketChars, i + 1)

      If brackets(ChrW(BracketCharacters.Sq)) > 0 AndAlso ch <> "'" Then
        Continue Do
      End If

      If brackets(ChrW(BracketCharacters.Dq)) > 0 AndAlso ch <> ControlChars.Quote Then
        Continue Do
      End If

      Select Case ch
        Case ChrW(BracketCharacters.Dq)
          If brackets(ChrW(BracketCharacters.Dq)) > 0 Then
            brackets(ChrW(BracketCharacters.Dq)) -= 1
            bracketCount -= 1
          Else
            brackets(ChrW(BracketCharacters.Dq)) += 1
            bracketCount += 1
          End If
        Case ChrW(BracketCharacters.Sq)
          If brackets(ChrW(BracketCharacters.Sq)) > 0 Then
            brackets(ChrW(BracketCharacters.Sq)) -= 1
            bracketCount -= 1
          Else
            brackets(ChrW(BracketCharacters.Sq)) += 1
            bracketCount += 1
          End If
        Case ChrW(BracketCharacters.Bt)
          If brackets(ChrW(BracketCharacters.Bt)) > 0 Then
            brackets(ChrW(BracketCharacters.Bt)) -= 1
            bracketCount -= 1
          Else
            brackets(ChrW(BracketCharacters.Bt)) += 1
            bracketCount += 1
          End If
        ' A nested "(" only raises the depth. bracketCount changes when the first one opens and
        ' when the depth returns to 0. An unmatched ")" is ignored.
        Case ChrW(BracketCharacters.Ob)
          If brackets(ChrW(BracketCharacters.Ob)) > 0 Then
            brackets(ChrW(BracketCharacters.Ob)) += 1
          Else
            brackets(ChrW(BracketCharacters.Ob)) = 1
            bracketCount += 1
          End If
        Case ChrW(BracketCharacters.Cb)
          If brackets(ChrW(BracketCharacters.Ob)) > 0 Then
            brackets(ChrW(BracketCharacters.Ob)) -= 1
            If brackets(ChrW(BracketCharacters.Ob)) = 0 Then
              bracketCount -= 1
            End If
          End If
        Case ChrW(BracketCharacters.Os)
          If brackets(ChrW(BracketCharacters.Os)) > 0 Then
            brackets(ChrW(BracketCharacters.Os)) += 1
          Else
            brackets(ChrW(BracketCharacters.Os)) = 1
            bracketCount += 1
          End If
        Case ChrW(BracketCharacters.Cs)
          If brackets(ChrW(BracketCharacters.Os)) > 0 Then
            brackets(ChrW(BracketCharacters.Os)) -= 1
            If brackets(ChrW(BracketCharacters.Os)) = 0 Then
              bracketCount -= 1
            End If
          End If
        Case Else
          Continue Do
      End Select
    Loop
  End Sub
#End Region

#Region "ExtractParameters"
  ''' <summary>
  ''' Same as ExtractParameters, without collecting default values.
  ''' </summary>
  Public Shared Sub ExtractParameterNames(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal parameterNames As IList(Of String))
    ExtractParameters(commandFormat, parameterPattern, parameterNames, Nothing)
  End Sub

  ''' <summary>
  ''' Collects each distinct parameter name that parameterPattern finds in commandFormat, in order
  ''' of first appearance and compared case-insensitively. Group 1 of the pattern holds the name,
  ''' and "@", ":", "{" and "}" are stripped from it.
  ''' </summary>
  Public Shared Sub ExtractParameters(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal parameterNames As IList(Of String), ByVal defaultValues As IDictionary(Of String, String))
    If commandFormat Is Nothing Then
      Throw New ArgumentNullException("commandFormat")
    End If
    If parameterPattern Is Nothing Then
      Throw New ArgumentNullException("parameterPattern")
    End If
    If parameterNames Is Nothing Then
      Throw New ArgumentNullException("parameterNames")
    End If

    Dim removeList As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim paramName As String
    Dim varName As String
    Dim addedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim reg As New Regex(parameterPattern)
    Dim m As Match
    ' A space is appended so that a name at the very end of the format is followed by a character
    ' like any other.
    For Each m In reg.Matches(commandFormat & " ")
      varName = m.Groups(1).Value.Replace("@", "").Replace(":", "").Replace("{", "").Replace("}", "")
      If removeList.Contains(varName) Then
        Continue For
      End If

      ' Index > 7 leaves room for "DECLARE" before the match. When the text before the match,
      ' minus the character right before it, ends with DECLARE, this and every later match of the
      ' name are skipped. An earlier occurrence that was already added stays in parameterNames.
      If m.Groups(1).Index > 7 AndAlso
          commandFormat.Substring(0, m.Groups(1).Index - 1).TrimEnd.EndsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then
        removeList.Add(varName)

      ElseIf Not addedNames.Contains(varName) Then
        addedNames.Add(varName)

        ' "id" gives "id", and "id=" gives "id" with no default. "id=5" gives "id" and, when
        ' defaultValues is given, the default "5".
        If varName.IndexOf("="c) < 0 Then
          paramName = varName
        ElseIf varName.IndexOf("="c) = varName.Length - 1 Then
          paramName = varName.Substring(0, varName.Length - 1)
        Else
          paramName = varName.Substring(0, varName.IndexOf("="c))
          If defaultValues IsNot Nothing Then
            defaultValues(paramName) = varName.Substring(varName.IndexOf("="c) + 1)
          End If
        End If

        parameterNames.Add(paramName)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Recovers each placeholder's value by splitting commandFormat into literal segments around its
  ''' placeholders. The text between consecutive segments in commandText becomes the value, keyed by
  ''' placeholder name. If commandText does not start with the first segment, nothing is added. If a
  ''' later segment is missing, the values found up to that point are kept.
  ''' </summary>
  Public Shared Sub ExtractParameterValues(ByVal commandFormat As String, ByVal parameterPattern As String, ByVal commandText As String, ByVal values As IDictionary(Of String, String))
    If values Is Nothing Then
      Throw New ArgumentNullException("values")
    End If
    If commandFormat Is Nothing Then
      Throw New ArgumentNullException("commandFormat")
    End If

    Dim varNames As New List(Of String)()

    ' The appended " //" gives the format a final literal segment, so the last placeholder's value
    ' ends where that marker begins.
    commandFormat = commandFormat.Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ").Replace(ControlChars.Tab, " ") & " //"
    ' commandText is a local copy from here on, consumed piece by piece by
    ' UncodeCommandTextFragment, so the caller's string is not affected.
    commandText = commandText.Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ").Replace(ControlChars.Tab, " ") & " //"

    Dim s As String = commandFormat
    Dim cmd As String = commandText
    Dim i As Integer

    ' Two passes shrink runs of spaces the same way in both texts, so the segments compare equal
    ' despite spacing differences.
    s = s.Replace("  ", " ").Replace("  ", " ")
    cmd = cmd.Replace("  ", " ").Replace("  ", " ")

    Dim reg As New Regex(parameterPattern)
    Dim shift As Integer = 0
    Dim match As Match
    ' shift becomes 1 when the whole match is wider than group 1. The first and last characters of
    ' each match are then kept with the neighbouring segments, and the name is read from between
    ' them.
    For Each match In reg.Matches(s)
      If Not String.Equals(match.Groups(0).Value, match.Groups(1).Value) Then
        shift = 1
      End If
      varNames.Add(match.Groups(0).Value)
    Next
    If varNames.Count = 0 Then
      Return
    End If

    Dim varName As String
    Dim sqlList As New List(Of String)()
    ' Each placeholder is found in what is left of the format, so repeated placeholders split at
    ' successive occurrences. For "WHERE id = @id AND n = @n" the segments are "WHERE id = ", "
    ' AND n = " and " //".
    For Each varName In varNames
      i = s.IndexOf(varName, StringComparison.Ordinal)
      sqlList.Add(s.Substring(0, i + shift))
      s = s.Substring(i + varName.Length - shift)
    Next
    sqlList.Add(s)

    If Not cmd.StartsWith(sqlList(0), StringComparison.Ordinal) Then
      Return
    End If

    Dim fragment As String = Nothing
    cmd = cmd.Substring(sqlList(0).Length)
    ' The first segment is also consumed from commandText, so that text and cmd both start at the
    ' first value. The fragment this call returns is overwritten before use.
    UncodeCommandTextFragment(commandText, sqlList(0), fragment)

    ' With commandText "WHERE id = 5 AND n = 'x'", " AND n = " is found in "5 AND n = 'x' //" at
    ' 1, so "id" gets "5". " //" then gives "n" the value "'x'".
    For i = 1 To sqlList.Count - 1
      Dim ind As Integer = cmd.IndexOf(sqlList(i), StringComparison.Ordinal)
      If ind < 0 Then
        Exit For
      End If

      ' The name is read from the whole match, trimmed by shift at each end, stripped of "@", ":",
      ' "{" and "}", and cut before any "=" default.
      Dim paramName As String = varNames(i - 1).Substring(shift, varNames(i - 1).Length - 2 * shift).Replace("@", "").Replace(":", "").Replace("{", "").Replace("}", "")
      If paramName.IndexOf("="c) > 0 Then
        paramName = paramName.Substring(0, paramName.IndexOf("="c))
      End If

      ' The value is taken from commandText rather than cmd, so its spaces keep their original
      ' spacing. The following segment is then consumed as well.
      UncodeCommandTextFragment(commandText, cmd.Substring(0, ind), fragment)
      values(paramName) = fragment
      cmd = cmd.Substring(ind + sqlList(i).Length)
      UncodeCommandTextFragment(commandText, sqlList(i), fragment)
    Next
  End Sub

  ''' <summary>
  ''' Removes from commandText the stretch that matches fragmentN, its space-collapsed form, and
  ''' returns that stretch in fragment. Each character of fragmentN advances one position, except a
  ''' space, which consumes the whole run of spaces at the current position. So "a b" matches "a  b"
  ''' in commandText.
  ''' </summary>
  Private Shared Sub UncodeCommandTextFragment(ByRef commandText As String, ByVal fragmentN As String, ByRef fragment As String)
    Dim ind As Integer = 0
    For Each ch In fragmentN.ToCharArray()
      If ch = " "c Then
        Do While ind < commandText.Length AndAlso commandText.Substring(ind, 1) = " "
          ind += 1
        Loop
      Else
        ind += 1
      End If
    Next
    fragment = commandText.Substring(0, ind)
    commandText = commandText.Substring(ind)
  End Sub
#End Region
End Class
