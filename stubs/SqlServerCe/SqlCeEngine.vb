' Stand-in for the Windows-only SQL Server Compact engine: a plain SqlCeEngine that keeps the
' database as one SQLite file, named by the connection string's Data Source, and works on it
' through Mono.Data.Sqlite. It has only the members that gsqlcmd's DbSqlCeHelper calls, with the
' real engine's signatures; the destinations of Compact and Repair are taken only as Nothing,
' which works in place.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Enum RepairOption
        RecoverCorruptedRows
    End Enum

    Public NotInheritable Class SqlCeEngine
        Implements IDisposable

        Private ReadOnly fileName As String

        Public Sub New(ByVal connectionString As String)
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            Dim value As Object = Nothing
            If builder.TryGetValue("Data Source", value) Then fileName = CStr(value)
        End Sub

        ''' <summary>Makes an empty database file; an existing file is refused.</summary>
        Public Sub CreateDatabase()
            If String.IsNullOrEmpty(fileName) Then Throw New InvalidOperationException("The connection string has no Data Source.")
            If File.Exists(fileName) Then Throw New IOException(String.Format("The database file {0} already exists.", fileName))
            SqliteConnection.CreateFile(fileName)
        End Sub

        ''' <summary>Rewrites the database without its free space.</summary>
        Public Sub Compact(ByVal destConnectionString As String)
            If destConnectionString IsNot Nothing Then Throw New NotSupportedException("Only compacting in place is supported.")
            Execute("VACUUM")
        End Sub

        Public Sub Shrink()
            Execute("VACUUM")
        End Sub

        ''' <summary>Checks the database; a damaged one fails with SQLite's findings.</summary>
        Public Sub Repair(ByVal connectionString As String, ByVal options As RepairOption)
            If connectionString IsNot Nothing Then Throw New NotSupportedException("Only repairing in place is supported.")
            Dim result As String = CStr(Execute("PRAGMA integrity_check"))
            If result <> "ok" Then Throw New InvalidDataException(String.Format("The database file {0} is damaged: {1}", fileName, result))
        End Sub

        ''' <summary>A SQLite file has one format, so its data stays as it is; it is only read.</summary>
        Public Sub Upgrade()
            Execute("PRAGMA schema_version")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Runs one statement on the existing database file and returns its first value.</summary>
        Private Function Execute(ByVal sql As String) As Object
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                Throw New FileNotFoundException(String.Format("The database file {0} does not exist.", fileName))
            End If
            Dim builder As New SqliteConnectionStringBuilder()
            builder.DataSource = fileName
            Using connection As New SqliteConnection(builder.ConnectionString)
                connection.Open()
                Using command As SqliteCommand = connection.CreateCommand()
                    command.CommandText = sql
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Function
    End Class

End Namespace
