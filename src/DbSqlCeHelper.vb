Imports System.Data.Common
Imports System.Reflection

''' <summary>
''' Runs the SQL Server Compact engine operations of the provider the code names.
''' </summary>
Friend NotInheritable Class DbSqlCeHelper

    Private Sub New()
    End Sub

    Friend Shared Function CreateDatabase(ByVal providerName As String, ByVal connectionString As String, ByRef errorMessage As String) As Boolean
        Return ExecuteEngineCommand(providerName, connectionString, "CreateDatabase", errorMessage)
    End Function

    ''' <summary>
    ''' The engine is reached through the provider: its SqlCeEngine type is taken from the
    ''' assembly of the provider's factory, so each provider name runs its own engine version.
    ''' </summary>
    Friend Shared Function ExecuteEngineCommand(ByVal providerName As String, ByVal connectionString As String, ByVal command As String, ByRef errorMessage As String) As Boolean
        Try
            Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(providerName)
            Dim engineType As Type = factory.GetType().Assembly.GetType("System.Data.SqlServerCe.SqlCeEngine", True)
            Dim engine As Object = Activator.CreateInstance(engineType, connectionString)
            ' Compact and Repair take a destination connection string, Nothing working in place,
            ' and Repair an option of the engine's own RepairOption enum.
            Dim args As Object() = Nothing
            If command = "Compact" Then
                args = New Object() {Nothing}
            ElseIf command = "Repair" Then
                args = New Object() {Nothing, [Enum].Parse(engineType.Assembly.GetType("System.Data.SqlServerCe.RepairOption", True), "RecoverCorruptedRows")}
            End If
            Try
                engineType.InvokeMember(command, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase, Nothing, engine, args)
            Finally
                Dim disposable As IDisposable = TryCast(engine, IDisposable)
                If disposable IsNot Nothing Then disposable.Dispose()
            End Try
            Return True
        Catch ex As Exception
            ' Reflection wraps the engine's exception, so the innermost message is the engine's.
            Dim inner As Exception = ex
            While inner.InnerException IsNot Nothing
                inner = inner.InnerException
            End While
            errorMessage = inner.Message
            Return False
        End Try
    End Function
End Class
