' Expands command-line parameter values that are written as pseudo-function calls into runtime
' values. GetExpandedParameterValue matches the whole value against clock functions such as NOW()
' or UTCDATE(). It hands anything that starts with File and ends with a closing parenthesis to
' GetFileParameterValue. That method takes the argument from the GetFunctionFileName pair, falling
' back to the caller's input file, and derives a name, page number, timestamp or file contents
' from it. GetNyseDateTime converts a local time to Eastern time and rolls weekend and
' early-morning moments back; both the clock functions and the file timestamp functions use it.
Imports System.IO
Imports System.Text

Friend NotInheritable Class CommandLineFunctions

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns Object because the result is a DateTime, TimeSpan, Integer, String or Nothing,
    ''' depending on the function; a value that matches no pattern comes back unchanged, so plain
    ''' text parameters pass through.
    ''' </summary>
    Friend Shared Function GetExpandedParameterValue(
                                ByVal value As String,
                                ByVal inputFileName As String,
                                ByVal inputEncoding As Encoding) As Object
        ' Null or empty input is returned before ToUpperInvariant could be called on it.
        If String.IsNullOrEmpty(value) Then
            Return value
        End If
        ' Clock functions must match the entire value case-insensitively, so "now()" matches but
        ' "NOW() " with a trailing space or "NOW(x)" does not.
        Dim upperValue As String = value.ToUpperInvariant()
        If upperValue = "UTCNOW()" OrElse upperValue = "UTCDATETIME()" Then
            Return DateTime.UtcNow
        End If
        If upperValue = "UTCDATE()" Then
            Return DateTime.UtcNow.Date
        End If
        If upperValue = "UTCTIME()" Then
            Return DateTime.UtcNow.TimeOfDay
        End If
        If upperValue = "NOW()" OrElse upperValue = "DATETIME()" Then
            Return DateTime.Now
        End If
        If upperValue = "DATE()" Then
            Return DateTime.Now.Date
        End If
        If upperValue = "TIME()" Then
            Return DateTime.Now.TimeOfDay
        End If
        If upperValue = "NYSEDATETIME()" Then
            Return GetNyseDateTime(DateTime.Now)
        End If
        If upperValue = "NYSEDATE()" Then
            Return GetNyseDateTime(DateTime.Now).Date
        End If
        If upperValue = "NYSETIME()" Then
            Return GetNyseDateTime(DateTime.Now).TimeOfDay
        End If
        If value.StartsWith("File", StringComparison.OrdinalIgnoreCase) AndAlso value.EndsWith(")", StringComparison.Ordinal) Then
            Return GetFileParameterValue(value, inputFileName, inputEncoding)
        End If
        Return value
    End Function

    ''' <summary>
    ''' The name-only functions (FileName, FileNameWithoutExtension or FileNameOnly,
    ''' FileNameWithoutPage, FilePage) work even when the file does not exist; the timestamp and
    ''' FileText functions run only after the existence check.
    ''' </summary>
    Private Shared Function GetFileParameterValue(
                                ByVal value As String,
                                ByVal inputFileName As String,
                                ByVal inputEncoding As Encoding) As Object
        ' Expect value to be in one of the following forms:
        '   [function_name] ( [file_name] )
        '   [function_name] ( )
        If Not value.EndsWith(")", StringComparison.Ordinal) Then
            Return value
        End If
        If Not value.StartsWith("File", StringComparison.OrdinalIgnoreCase) Then
            Return value
        End If
        ' An empty or absent argument, as in "FileName()" or "FileName('')", falls back to
        ' inputFileName, so the functions default to the current input file.
        Dim fileName As String = GetFunctionFileName(value, inputFileName)
        ' With neither an argument nor an input file, FilePage still reports page 1 and every
        ' other function yields Nothing.
        If String.IsNullOrEmpty(fileName) Then
            If value.StartsWith("FilePage(", StringComparison.OrdinalIgnoreCase) Then
                Return 1
            End If
            Return Nothing
        End If
        If value.StartsWith("FileName(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.Path.GetFileName(fileName)
        End If
        If value.StartsWith("FileNameWithoutExtension(", StringComparison.OrdinalIgnoreCase) OrElse
           value.StartsWith("FileNameOnly(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.Path.GetFileNameWithoutExtension(fileName)
        End If
        If value.StartsWith("FileNameWithoutPage(", StringComparison.OrdinalIgnoreCase) Then
            ' Return the file name, eg, "report.2012" from "report.2012-1.txt"
            Dim page As Integer
            Dim s As String = IO.Path.GetFileNameWithoutExtension(fileName)
            If String.IsNullOrEmpty(s) Then Return s
            ' The page suffix is what follows the last hyphen: "report.2012-1" gives i = 11 and
            ' "1" parses, so "report.2012" is returned; "report-", "-3" and "report-a" fail the
            ' bounds or the parse and are returned whole.
            Dim i As Integer = s.LastIndexOf("-"c)
            If i > 0 AndAlso i < s.Length - 1 AndAlso Integer.TryParse(s.Substring(i + 1), page) Then
                Return s.Substring(0, i)
            End If
            Return s
        End If
        If value.StartsWith("FilePage(", StringComparison.OrdinalIgnoreCase) Then
            ' Return 1 from "report.2012-1.txt"
            Dim page As Integer
            Dim s As String = IO.Path.GetFileNameWithoutExtension(fileName)
            If String.IsNullOrEmpty(s) Then Return 1
            Dim i As Integer = s.LastIndexOf("-"c)
            ' Same suffix rule as FileNameWithoutPage: "report.2012-7.txt" yields 7, and a name
            ' without a numeric suffix counts as page 1.
            If i > 0 AndAlso i < s.Length - 1 AndAlso Integer.TryParse(s.Substring(i + 1), page) Then
                Return page
            End If
            Return 1
        End If

        ' Everything below reads file metadata or contents, so a missing file yields Nothing.
        If Not IO.File.Exists(fileName) Then
            Return Nothing
        End If
        ' Each prefix includes the opening parenthesis, so "FileDate(" cannot catch
        ' "FileDateTime(" and the order of these tests does not matter.
        If value.StartsWith("FileDateTime(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTime(fileName)
        End If
        If value.StartsWith("FileDate(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTime(fileName).Date
        End If
        If value.StartsWith("FileTime(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTime(fileName).TimeOfDay
        End If
        If value.StartsWith("FileDateTimeUtc(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTimeUtc(fileName)
        End If
        If value.StartsWith("FileDateUtc(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTimeUtc(fileName).Date
        End If
        If value.StartsWith("FileTimeUtc(", StringComparison.OrdinalIgnoreCase) Then
            Return IO.File.GetLastWriteTimeUtc(fileName).TimeOfDay
        End If
        If value.StartsWith("FileDateTimeNyse(", StringComparison.OrdinalIgnoreCase) Then
            Return GetNyseDateTime(IO.File.GetLastWriteTime(fileName))
        End If
        If value.StartsWith("FileDateNyse(", StringComparison.OrdinalIgnoreCase) Then
            Return GetNyseDateTime(IO.File.GetLastWriteTime(fileName)).Date
        End If
        If value.StartsWith("FileTimeNyse(", StringComparison.OrdinalIgnoreCase) Then
            Return GetNyseDateTime(IO.File.GetLastWriteTime(fileName)).TimeOfDay
        End If
        If value.StartsWith("FileText(", StringComparison.OrdinalIgnoreCase) Then
            ' Without an input encoding, ReadAllText uses its own default decoding; otherwise the
            ' configured encoding is used.
            If inputEncoding Is Nothing Then
                Return IO.File.ReadAllText(fileName)
            End If
            Return IO.File.ReadAllText(fileName, inputEncoding)
        End If
        Return value
    End Function

    Private Shared Function GetFunctionFileName(ByVal s As String, ByVal fileName As String) As String
        s = GetFunctionFileName(s)
        If String.IsNullOrEmpty(s) Then
            Return fileName
        End If
        Return s
    End Function

    Private Shared Function GetFunctionFileName(ByVal s As String) As String
        ' Given a string, "FindFile(report.txt)", return "report.txt"
        If String.IsNullOrEmpty(s) Then Return Nothing
        Dim i As Integer = s.IndexOf("("c)
        ' For "FileName()" i = 8 equals Length - 2, so Nothing is returned; for "FileName(x)" i =
        ' 8 is below 9 and "x" is kept.
        If i < 0 OrElse i >= s.Length - 2 OrElse Not s.EndsWith(")", StringComparison.Ordinal) Then
            Return Nothing
        End If
        ' Takes everything between the first "(" and the final ")", so "FileText(a(1).txt)" gives
        ' "a(1).txt".
        s = s.Substring(i + 1, s.Length - i - 2)
        ' '' is an explicit empty argument; quotes around a non-empty argument are stripped, so
        ' "'my file.txt'" becomes my file.txt.
        If s = "''" Then Return Nothing
        If s.StartsWith("'", StringComparison.Ordinal) AndAlso s.EndsWith("'", StringComparison.Ordinal) Then
            s = s.Substring(1, s.Length - 2)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Saturday, Sunday and Monday before 09:30 map to Friday 23:59:59; Tuesday to Friday before
    ''' 09:30 map to 23:59:59 of the previous day, e.g. Wednesday 08:00 becomes Tuesday 23:59:59;
    ''' other times pass through converted.
    ''' </summary>
    Friend Shared Function GetNyseDateTime(ByVal value As DateTime) As DateTime
        Dim dt As DateTime = value
        ' If the zone conversion throws, for example when the Eastern zone ID is not present on
        ' the system, the unconverted value is returned with no weekend or morning adjustment.
        Try
            dt = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(value, TimeZoneInfo.Local.Id, "Eastern Standard Time")
        Catch ex As Exception
            Return dt
        End Try
        Select Case dt.DayOfWeek
            Case DayOfWeek.Saturday
                Return dt.Date.AddSeconds(-1)
            Case DayOfWeek.Sunday
                ' Sunday's date minus one day is Saturday midnight, and one second less gives the
                ' same Friday 23:59:59 as the Saturday branch.
                Return dt.Date.AddDays(-1).AddSeconds(-1)
            Case DayOfWeek.Monday
                ' Monday at or after 09:30 falls through to the general check below, which leaves
                ' it unchanged.
                If dt.TimeOfDay < New TimeSpan(9, 30, 0) Then
                    Return dt.Date.AddDays(-2).AddSeconds(-1)
                End If
        End Select
        If dt.TimeOfDay < New TimeSpan(9, 30, 0) Then
            Return dt.Date.AddSeconds(-1)
        End If
        Return dt
    End Function

End Class
