' Stand-in for the Windows-only SQL Server Compact engine: a plain SqlCeEngine that keeps the
' database as one file named by the connection string's Data Source. It has only the members
' that gsqlcmd's DbSqlCeHelper calls.
Imports System.Data.Common
Imports System.IO

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeEngine
        Implements IDisposable

        ' The first line of every database file this stand-in makes.
        Private Const Header As String = "SQL Server Compact stand-in database, version "

        Private ReadOnly fileName As String

        Public Sub New(ByVal connectionString As String)
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            Dim value As Object = Nothing
            If builder.TryGetValue("Data Source", value) Then fileName = CStr(value)
        End Sub

        Public Sub CreateDatabase()
            If String.IsNullOrEmpty(fileName) Then Throw New InvalidOperationException("The connection string has no Data Source.")
            If File.Exists(fileName) Then
                Throw New IOException(String.Format("File already exists. Try using a different database name. [ File name = {0} ]", fileName))
            End If
            WriteDatabase(fileName, "")
        End Sub

        Public Sub Compact()
            Rewrite(False)
        End Sub

        Public Sub Shrink()
            Rewrite(False)
        End Sub

        Public Sub Repair()
            Rewrite(False)
        End Sub

        Public Sub Upgrade()
            Rewrite(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' Reads an existing database, then writes it back through a new file, as the engine
        ' writes a compacted copy and replaces the old one. Upgrade stamps this engine's version.
        Private Sub Rewrite(ByVal upgrade As Boolean)
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                Throw New FileNotFoundException(String.Format("The database file cannot be found. Check the path to the database. [ Data Source = {0} ]", fileName))
            End If
            Dim text As String = File.ReadAllText(fileName)
            Dim lineEnd As Integer = text.IndexOf(vbLf)
            If Not text.StartsWith(Header) OrElse lineEnd < 0 Then
                Throw New InvalidDataException(String.Format("The database file is not a SQL Server Compact database file. [ Data Source = {0} ]", fileName))
            End If
            Dim fileVersion As String = text.Substring(Header.Length, lineEnd - Header.Length)
            If Not upgrade AndAlso fileVersion <> EngineVersion() Then
                Throw New InvalidOperationException(String.Format("The database file has been created by another version of SQL Server Compact. Use SqlCeEngine.Upgrade() to change it. [ Db version = {0}, Requested version = {1}, File name = {2} ]", fileVersion, EngineVersion(), fileName))
            End If
            Dim newFile As String = fileName & ".tmp"
            WriteDatabase(newFile, text.Substring(lineEnd + 1))
            File.Copy(newFile, fileName, True)
            File.Delete(newFile)
        End Sub

        Private Shared Sub WriteDatabase(ByVal path As String, ByVal content As String)
            File.WriteAllText(path, Header & EngineVersion() & vbLf & content)
        End Sub

        Private Shared Function EngineVersion() As String
            Return GetType(SqlCeEngine).Assembly.GetName().Version.ToString(2)
        End Function
    End Class

End Namespace
