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
            If File.Exists(fileName) Then Throw New IOException(String.Format("The database file {0} already exists.", fileName))
            File.WriteAllText(fileName, Header & GetType(SqlCeEngine).Assembly.GetName().Version.ToString(2) & vbLf)
        End Sub

        Public Sub Compact()
            Rewrite()
        End Sub

        Public Sub Shrink()
            Rewrite()
        End Sub

        Public Sub Repair()
            Rewrite()
        End Sub

        Public Sub Upgrade()
            Rewrite()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' Writes an existing database back through a new file, as the engine writes a compacted
        ' copy and replaces the old one.
        Private Sub Rewrite()
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                Throw New FileNotFoundException(String.Format("The database file {0} does not exist.", fileName))
            End If
            Dim text As String = File.ReadAllText(fileName)
            If Not text.StartsWith(Header) Then Throw New InvalidDataException(String.Format("The file {0} is not a database file.", fileName))
            Dim newFile As String = fileName & ".tmp"
            File.WriteAllText(newFile, text)
            File.Copy(newFile, fileName, True)
            File.Delete(newFile)
        End Sub
    End Class

End Namespace
