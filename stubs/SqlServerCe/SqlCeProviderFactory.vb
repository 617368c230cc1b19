' Stand-in for the Windows-only SQL Server Compact engine: the provider factory that the
' machine configuration registers for System.Data.SqlServerCe.3.5 and System.Data.SqlServerCe.4.0.
' Its connections are SQLite connections from Mono.Data.Sqlite on the .sdf file, so SQL runs in
' SQLite's dialect: SQL Server Compact's own (IDENTITY, its INFORMATION_SCHEMA and the like) is
' not emulated.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlCeProviderFactory()

        Private Sub New()
        End Sub

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqliteConnection()
        End Function
    End Class

End Namespace
