' Holds the parsed command line: the run mode, the connection, the source and output file names,
' and the option values. The constructor parses the arguments through the base class and forces
' FmtPlus when item 1 is fmt+. CalculateParameters then takes the connection and file names from
' positions that depend on the mode, and fills in a default output format and output encoding.
' Most option properties read and write the shared Formatter instance rather than fields of their
' own. The database flags share one lazily created DbServer that defaults to SQL Server, and the
' last flag set to True wins.
Imports System.Text

Friend Class CommandLineParameters
    Inherits CommandLine

    Private _Mode As Modes = Modes.Unknown
    Private _InputEncoding As Encoding
    Private _OutputEncoding As Encoding
    ''' <summary>
    ''' Shared holder of the formatting, encoding, timeout and transaction options; most properties
    ''' below are pass-throughs to it, so it is created together with this object.
    ''' </summary>
    Friend Formatter As New OutputFormatter

    ''' <summary>
    ''' Every mode except Unknown carries a ParameterCount attribute whose first count never exceeds
    ''' its second; the counts follow the positions CalculateParameters reads, e.g. Insert (4, 5)
    ''' reads items 2 to 4 while Fmt (3, 4) reads items 2 and 3.
    ''' </summary>
    Public Enum Modes
        Unknown

        <ParameterCount(2, 3)>
        Help

        <ParameterCount(2, 2)>
        AppConfig

        <ParameterCount(2, 2)>
        UserConfig

        <ParameterCount(2, 2)>
        LocalConfig

        <ParameterCount(2, 2)>
        Connections

        <ParameterCount(3, 3)>
        CreateSqlCe35

        <ParameterCount(3, 3)>
        CreateSqlCe40

        <ParameterCount(3, 3)>
        FmtPlus

        <ParameterCount(3, 4)>
        Fmt

        <ParameterCount(3, 4)>
        Create

        <ParameterCount(3, 4)>
        Bulk

        <ParameterCount(3, 4)>
        Ini

        <ParameterCount(3, 4)>
        Ace

        <ParameterCount(4, 5)>
        Insert

        <ParameterCount(4, 5)>
        Update

        <ParameterCount(4, 5)>
        Delete

        <ParameterCount(4, 5)>
        Merge

        <ParameterCount(4, 5)>
        Execute

        <ParameterCount(3, 4)>
        ExecuteDefault

        <ParameterCount(4, 5)>
        Parse

        <ParameterCount(4, 5)>
        Prepare

        <ParameterCount(2, 3)>
        Stamp

    End Enum

    Public Sub New(ByVal args() As String)
        ParseCommandLine(args)
        ' fmt+ is compared literally, case-insensitively, against item 1 and overrides whatever
        ' Mode holds after parsing; it must come before CalculateParameters, which branches on
        ' Mode.
        If String.Equals(Me.Item(1), "fmt+",
                StringComparison.OrdinalIgnoreCase) Then
            Mode = Modes.FmtPlus
        End If
        CalculateParameters()
    End Sub

    Private Sub CalculateParameters()
        ' Modes not listed here (Help, the config modes, Connections, CreateSqlCe35/40, Stamp and
        ' an already set ExecuteDefault) leave Connection and the file names untouched.
        Select Case Mode
            Case Modes.FmtPlus, Modes.Fmt, Modes.Create,
                 Modes.Bulk, Modes.Ini, Modes.Ace
                ' File-only modes take no connection: item 2 is the source and item 3 the output.
                Connection = Nothing
                SrcFileName = Me.Item(2)
                OutFileName = Me.Item(3)
            ' Insert, Update, Delete, Merge, Execute, Parse and Prepare all read the connection
            ' from item 2, the source from item 3 and the output from item 4.
            Case Modes.Insert, Modes.Update, Modes.Delete, Modes.Merge
                Connection = Me.Item(2)
                SrcFileName = Me.Item(3)
                OutFileName = Me.Item(4)
            Case Modes.Execute, Modes.Parse, Modes.Prepare
                Connection = Me.Item(2)
                SrcFileName = Me.Item(3)
                OutFileName = Me.Item(4)
            Case Modes.Unknown
                ' With no recognized mode but at least three parameters, the run becomes
                ' ExecuteDefault and every position shifts down by one, so item 1 is the
                ' connection.
                If Me.Parameters.Count >= 3 Then
                    Mode = Modes.ExecuteDefault
                    Connection = Me.Item(1)
                    SrcFileName = Me.Item(2)
                    OutFileName = Me.Item(3)
                End If
        End Select

        ' The format is inferred from the output extension only while it is still Auto, so an
        ' explicit format is kept; "out.HTML" gives HTM, while ".xls" or no extension leaves Auto.
        If Me.Formatter.OutputFormat = OutputFormatter.DataFormat.Auto AndAlso
            Not String.IsNullOrEmpty(OutFileName) AndAlso
            Not String.IsNullOrEmpty(IO.Path.GetExtension(OutFileName)) Then
            Dim ext As String = IO.Path.GetExtension(OutFileName).ToUpperInvariant()
            If ext = ".TXT" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.TXT
            ElseIf ext = ".CSV" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.CSV
            ElseIf ext = ".HTM" OrElse ext = ".HTML" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.HTM
            End If
        End If

        ' Without an explicit output encoding, console output uses the console's encoding and file
        ' output uses Encoding.Default; this default is stored on this object only, whereas the
        ' OutputCodePage setter also copies into Formatter.
        If Me.OutputEncoding Is Nothing Then
            If String.IsNullOrEmpty(OutFileName) Then
                Me.OutputEncoding = Console.OutputEncoding
            Else
                Me.OutputEncoding = Encoding.Default
            End If
        End If

    End Sub

    Public Property Mode() As Modes
        Get
            Return _Mode
        End Get
        Set(ByVal value As Modes)
            _Mode = value
        End Set
    End Property

    Friend Property InputEncoding() As Encoding
        Get
            Return _InputEncoding
        End Get
        Set(ByVal value As Encoding)
            _InputEncoding = value
        End Set
    End Property

    Friend Property OutputEncoding() As Encoding
        Get
            Return _OutputEncoding
        End Get
        Set(ByVal value As Encoding)
            _OutputEncoding = value
        End Set
    End Property

    ''' <summary>
    ''' Reading falls back to the Encoding.Default code page when no input encoding is set; writing
    ''' resolves the number with Encoding.GetEncoding, which throws for an unsupported code page,
    ''' and copies the result into Formatter.
    ''' </summary>
    Public Property InputCodePage() As Integer
        Get
            If Me.InputEncoding IsNot Nothing Then
                Return Me.InputEncoding.CodePage
            Else
                Return System.Text.Encoding.Default.CodePage
            End If
        End Get
        Set(ByVal value As Integer)
            Me.InputEncoding = System.Text.Encoding.GetEncoding(value)
            Me.Formatter.InputEncoding = Me.InputEncoding
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as InputCodePage: the setter keeps this object and Formatter in step.
    ''' </summary>
    Public Property OutputCodePage() As Integer
        Get
            If Me.OutputEncoding IsNot Nothing Then
                Return Me.OutputEncoding.CodePage
            Else
                Return System.Text.Encoding.Default.CodePage
            End If
        End Get
        Set(ByVal value As Integer)
            Me.OutputEncoding = System.Text.Encoding.GetEncoding(value)
            Me.Formatter.OutputEncoding = Me.OutputEncoding
        End Set
    End Property
    ''' <summary>
    ''' Connection, SrcFileName and OutFileName are filled by CalculateParameters from positional
    ''' items.
    ''' </summary>
    Friend Property Connection() As String
    Friend Property SrcFileName() As String
    Friend Property OutFileName() As String
    ''' <summary>
    ''' Alias for Fmt, so both names read and write the same value.
    ''' </summary>
    Friend Property FmtFileName() As String
        Get
            Return Fmt
        End Get
        Set(ByVal value As String)
            Fmt = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing for Auto. The setter accepts txt, text, csv, htm or html in any
    ''' case; anything else leaves the format unchanged, prints a message and sets the process exit
    ''' code to 2.
    ''' </summary>
    Public Property OutputFormat() As String
        Get
            Select Case Me.Formatter.OutputFormat
                Case OutputFormatter.DataFormat.TXT
                    Return "txt"
                Case OutputFormatter.DataFormat.CSV
                    Return "csv"
                Case OutputFormatter.DataFormat.HTM
                    Return "htm"
                Case Else
                    Return Nothing
            End Select
        End Get
        Set(ByVal value As String)
            Dim s As String = value.ToUpperInvariant()
            If s = "TXT" OrElse s = "TEXT" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.TXT
            ElseIf s = "CSV" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.CSV
            ElseIf s = "HTM" OrElse s = "HTML" Then
                Me.Formatter.OutputFormat = OutputFormatter.DataFormat.HTM
            Else
                Environment.ExitCode = 2
                Console.WriteLine("Unknown format: {0}", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting False resets the format to Auto whatever it was: AsTxt = True followed by AsCsv =
    ''' False ends with Auto, not TXT. AsCsv and AsHtm behave the same way.
    ''' </summary>
    Public Property AsTxt() As Boolean
        Get
            Return Me.Formatter.OutputFormat = OutputFormatter.DataFormat.TXT
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.OutputFormat = If(value, OutputFormatter.DataFormat.TXT, OutputFormatter.DataFormat.Auto)
        End Set
    End Property

    Public Property AsCsv() As Boolean
        Get
            Return Me.Formatter.OutputFormat = OutputFormatter.DataFormat.CSV
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.OutputFormat = If(value, OutputFormatter.DataFormat.CSV, OutputFormatter.DataFormat.Auto)
        End Set
    End Property

    Public Property AsHtm() As Boolean
        Get
            Return Me.Formatter.OutputFormat = OutputFormatter.DataFormat.HTM
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.OutputFormat = If(value, OutputFormatter.DataFormat.HTM, OutputFormatter.DataFormat.Auto)
        End Set
    End Property

    Public Property Append() As Boolean
        Get
            Return Me.Formatter.Append
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.Append = value
        End Set
    End Property

    Public Property AddRowNum() As Boolean
        Get
            Return Me.Formatter.AddRowNum
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.AddRowNum = value
        End Set
    End Property

    Public Property DateTimeFormat() As String
        Get
            Return Me.Formatter.DateTimeFormat
        End Get
        Set(ByVal value As String)
            Me.Formatter.DateTimeFormat = value
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            Return Me.Formatter.DateFormat
        End Get
        Set(ByVal value As String)
            Me.Formatter.DateFormat = value
        End Set
    End Property

    Public Property TimeFormat() As String
        Get
            Return Me.Formatter.TimeFormat
        End Get
        Set(ByVal value As String)
            Me.Formatter.TimeFormat = value
        End Set
    End Property

    ''' <summary>
    ''' NoHeaders and SkipHeaders are two names for Formatter.SkipHeaders.
    ''' </summary>
    Public Property NoHeaders() As Boolean
        Get
            Return Me.Formatter.SkipHeaders
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.SkipHeaders = value
        End Set
    End Property

    Public Property SkipHeaders() As Boolean
        Get
            Return Me.Formatter.SkipHeaders
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.SkipHeaders = value
        End Set
    End Property

    Public Property InputSeparator() As String
        Get
            Return Me.Formatter.InputSeparator
        End Get
        Set(ByVal value As String)
            Me.Formatter.InputSeparator = value
        End Set
    End Property

    Public Property Add() As String
        Get
            Return Me.Formatter.Add
        End Get
        Set(ByVal value As String)
            Me.Formatter.Add = value
        End Set
    End Property

    Public Property OutputSeparator() As String
        Get
            Return Me.Formatter.OutputSeparator
        End Get
        Set(ByVal value As String)
            Me.Formatter.OutputSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Alias of OutputSeparator; both write Formatter.OutputSeparator.
    ''' </summary>
    Public Property Separator() As String
        Get
            Return Me.Formatter.OutputSeparator
        End Get
        Set(ByVal value As String)
            Me.Formatter.OutputSeparator = value
        End Set
    End Property

    Public Property QuoteChar() As String
        Get
            Return Me.Formatter.QuoteChar
        End Get
        Set(ByVal value As String)
            Me.Formatter.QuoteChar = value
        End Set
    End Property

    Public Property EscapeChar() As String
        Get
            Return Me.Formatter.EscapeChar
        End Get
        Set(ByVal value As String)
            Me.Formatter.EscapeChar = value
        End Set
    End Property

    Public Property NoTemplate() As Boolean
        Get
            Return Me.Formatter.NoTemplate
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.NoTemplate = value
        End Set
    End Property

    Public Property Template() As String
        Get
            Return Me.Formatter.Template
        End Get
        Set(ByVal value As String)
            Me.Formatter.Template = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return Me.Formatter.Title
        End Get
        Set(ByVal value As String)
            Me.Formatter.Title = value
        End Set
    End Property

    Public Property PlaceHolder() As String
        Get
            Return Me.Formatter.PlaceHolder
        End Get
        Set(ByVal value As String)
            Me.Formatter.PlaceHolder = value
        End Set
    End Property

    ''' <summary>
    ''' InsertNulls, SingleLineSQL and GroupSize are stored on this object only, not in Formatter.
    ''' </summary>
    Public Property InsertNulls() As Boolean
    Public Property SingleLineSQL() As Boolean
    Public Property GroupSize() As Integer

    Public Property Trace() As Boolean
        Get
            Return Me.Formatter.TraceEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.TraceEnabled = value
        End Set
    End Property

    Public Property ConnectionTimeout() As Integer
        Get
            Return Me.Formatter.ConnectionTimeout
        End Get
        Set(ByVal value As Integer)
            Me.Formatter.ConnectionTimeout = value
        End Set
    End Property

    Public Property CommandTimeout() As Integer
        Get
            Return Me.Formatter.CommandTimeout
        End Get
        Set(ByVal value As Integer)
            Me.Formatter.CommandTimeout = value
        End Set
    End Property

    Public Property NoTransaction() As Boolean
        Get
            Return Me.Formatter.NoTransaction
        End Get
        Set(ByVal value As Boolean)
            Me.Formatter.NoTransaction = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets escape the Set keyword; the value is handed to Formatter.SqlParameters as a
    ''' single string.
    ''' </summary>
    Public Property [Set]() As String
        Get
            Return Me.Formatter.SqlParameters
        End Get
        Set(ByVal value As String)
            Me.Formatter.SqlParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Table, Fmt and InsertIdentity are likewise local values, not Formatter pass-throughs.
    ''' </summary>
    Public Property Table() As String
    Public Property Fmt() As String
    Public Property InsertIdentity() As Boolean

    Private _Server As DbServer
    ''' <summary>
    ''' A SQL Server instance is created on first read, so Server never returns Nothing, even after
    ''' a flag below clears the choice.
    ''' </summary>
    Friend Property Server() As DbServer
        Get
            If _Server Is Nothing Then
                _Server = New DbServerSqlServer()
            End If
            Return _Server
        End Get
        Set(ByVal value As DbServer)
            _Server = value
        End Set
    End Property
    Public Property MsSql() As Boolean
        Get
            ' True while no server has been chosen, which matches the lazy SQL Server default of
            ' Server.
            If _Server Is Nothing OrElse Me.Server.ServerType = DbServerType.SqlServer Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' True replaces any previously chosen server with a new instance; False clears the
            ' choice, so Server falls back to SQL Server on its next read.
            _Server = If(value, New DbServerSqlServer(), Nothing)
        End Set
    End Property
    Public Property SqlCe() As Boolean
        Get
            ' Tests _Server first so that reading the flag does not trigger the lazy SQL Server
            ' default.
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.SqlServerCE Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' As with every flag here, False clears _Server whichever server was set: MySql = True
            ' followed by SqlCe = False leaves no choice, and Server reverts to SQL Server.
            _Server = If(value, New DbServerSqlServerCE(), Nothing)
        End Set
    End Property
    Public Property MySql() As Boolean
        Get
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.MySql Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            _Server = If(value, New DbServerMySQL(), Nothing)
        End Set
    End Property
    Public Property Oracle() As Boolean
        Get
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.Oracle Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            _Server = If(value, New DbServerOracle(), Nothing)
        End Set
    End Property
    Public Property DB2() As Boolean
        Get
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.DB2 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            _Server = If(value, New DbServerDB2(), Nothing)
        End Set
    End Property
    Public Property NuoDB() As Boolean
        Get
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.NuoDB Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            _Server = If(value, New DbServerNuoDB(), Nothing)
        End Set
    End Property
    Public Property PgSQL() As Boolean
        Get
            If _Server IsNot Nothing AndAlso Me.Server.ServerType = DbServerType.PostgreSQL Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            _Server = If(value, New DbServerPostgreSQL(), Nothing)
        End Set
    End Property

End Class
