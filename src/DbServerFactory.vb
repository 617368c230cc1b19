' Hands out one DbServer per DbServerType, kept in a shared dictionary so every later request for
' that type returns the same object. On the first request a type-specific subclass is built,
' cached and optionally traced.
Option Explicit On 
Option Strict On

Imports System.Globalization

Friend NotInheritable Class DbServerFactory

    ''' <summary>
    ''' The "DebugDbProvider" switch decides whether server creation is written to Trace.
    ''' </summary>
    Friend Shared Property TraceProvider As New BooleanSwitch("DebugDbProvider", "Trace DbServer and DbProvider creation")

    ''' <summary>
    ''' The private constructor stops instantiation, so only the shared members are used.
    ''' </summary>
    Private Sub New()
    End Sub

    ' to keep one instance of each server
    Private Shared Servers As New Dictionary(Of DbServerType, DbServer)

    Friend Shared Function GetServer(serverType As DbServerType) As DbServer

        Dim server As DbServer = Nothing
        ' A hit returns the cached server and skips creation and tracing.
        If Not Servers.TryGetValue(serverType, server) Then

            Select Case serverType
                Case DbServerType.SqlServer
                    server = New DbServerSqlServer()
                Case DbServerType.SqlServerCE
                    server = New DbServerSqlServerCE()
                Case DbServerType.Oracle
                    server = New DbServerOracle()
                Case DbServerType.DB2
                    server = New DbServerDB2()
                Case DbServerType.MySql
                    server = New DbServerMySQL()
                Case DbServerType.NuoDB
                    server = New DbServerNuoDB()
                Case DbServerType.PostgreSQL
                    server = New DbServerPostgreSQL()
                Case DbServerType.OData
                    server = New DbServerOData()
                Case DbServerType.Text
                    server = New DbServerText()
                ' Types without a dedicated subclass get the base DbServer built with their type.
                Case Else
                    server = New DbServer(serverType)
            End Select
            ' Caching right after construction makes later calls for this type return this
            ' instance.
            Servers.Add(serverType, server)
            If TraceProvider.Enabled Then
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "DbServer created: {0}", server.DebugName()))
            End If
        End If

        Return server

    End Function

End Class
