Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Reflection
Imports System.Security
Imports System.Data.SqlClient
Imports System.Data.Odbc

' C07_S05_20090503
' http://social.msdn.microsoft.com/forums/en-US/vsto/thread/c7597a6f-d941-4d82-84fa-4ce2fee2a332/

Public Class DbInfoMessageHandler
    ''' <summary>
    ''' Target that receives every provider message in one shape. When it is Nothing, messages
    ''' are dropped.
    ''' </summary>
    Private _InfoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)

    Public Sub New(ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs))
        Me._InfoMessageHandler = infoMessageHandler
    End Sub

    ''' <summary>
    ''' The (Object, EventArgs) signature lets CreateDelegate bind this method to any event
    ''' whose args derive from EventArgs.
    ''' </summary>
    Public Sub InfoMessageHandler(ByVal sender As Object, ByVal e As EventArgs)
        If _InfoMessageHandler Is Nothing Then Exit Sub
        _InfoMessageHandler(sender, New DbInfoMessageEventArgs(e))
    End Sub

    Public Sub InternalInfoMessageHandler(ByVal message As String)
        If _InfoMessageHandler Is Nothing Then Exit Sub
        ' Messages raised by the tool itself carry this wrapper as sender.
        _InfoMessageHandler(Me, New DbInfoMessageEventArgs(message))
    End Sub

    Friend Shared Function AddInfoMessageHandler(ByVal connection As DbConnection, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As DbInfoMessageHandler
        ' With no handler, nothing is attached and Nothing is returned.
        If infoMessageHandler Is Nothing Then Return Nothing

        ' Create a DbInfoMessageHandler instance
        Dim dbHandler As DbInfoMessageHandler

        dbHandler = New DbInfoMessageHandler(infoMessageHandler)

        ' SqlClient, OLE DB and ODBC events are wired directly. Other providers go through
        ' reflection.
        If TypeOf connection Is SqlConnection Then
            ' Attach a message event handler for SQL connection.
            Dim sqlCnn As SqlConnection

            sqlCnn = DirectCast(connection, SqlConnection)
            RemoveHandler sqlCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            AddHandler sqlCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            sqlCnn = Nothing
        ElseIf TypeOf connection Is OleDbConnection Then
            ' Attach a message event handler for OLE DB connection.
            Dim oleDbCnn As OleDbConnection

            oleDbCnn = DirectCast(connection, OleDbConnection)
            RemoveHandler oleDbCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            AddHandler oleDbCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            oleDbCnn = Nothing
        ElseIf TypeOf connection Is OdbcConnection Then
            ' Attach a message event handler for ODBC connection.
            Dim odbcCnn As OdbcConnection

            odbcCnn = DirectCast(connection, OdbcConnection)
            RemoveHandler odbcCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            AddHandler odbcCnn.InfoMessage, AddressOf dbHandler.InfoMessageHandler
            odbcCnn = Nothing
        Else
            ' Attach a message event handler for a connection other than
            ' SQL, OLE DB or ODBC.

            ' If this call fails, the connection does not support an
            ' InfoMessage event handler. Therefore, try to attach a
            ' Notice event handler. Again, if this call
            ' fails, then the connection does not support either an
            ' InfoMessage event handler or a Notice event
            ' handler; in that case, exit.
            If AttachInfoMessageHandler(connection, dbHandler) Then
            Else
                ' Reached only when no InfoMessage event could be hooked. The result is not
                ' checked.
                AttachPostgreSqlInfoMessageHandler(connection, dbHandler)
            End If
        End If

        ' The wrapper is returned even when no event accepted it.
        Return dbHandler
    End Function

    ''' <summary>
    ''' Hooks a public event named InfoMessage on any connection type by reflection. Returns
    ''' False when the event is missing or cannot bind InfoMessageHandler, so the caller can try
    ''' Notice.
    ''' </summary>
    Friend Shared Function AttachInfoMessageHandler(ByVal connection As DbConnection, ByVal dbHandler As DbInfoMessageHandler) As Boolean
        Dim connectionEvent As EventInfo
        Dim handlerType As Type
        Dim eventDelegate As [Delegate]
        Dim eventHandlerMethodInfo As MethodInfo

        Try
            ' Get EventInfo instance from connection.
            connectionEvent = connection.GetType().GetEvent("InfoMessage")

            If connectionEvent Is Nothing Then Return False ' InfoMessage not supported.

            ' ***********************************************************

            ' Previously, you obtained the InfoMessage event object and
            ' attempted to cast it to a
            ' Microsoft.Samples.SqlClientErrors.CustomInfoMessageEventHandler
            ' delegate. Internally, the .NET Framework creates a delegate
            ' for the InfoMessage event. However, this business logic has
            ' limited reuse. For this reason, use the InfoMessage
            ' event's EventHandlerType property to get the specific event
            ' handler type; then use the Delegate.CreateDelegate method to
            ' attach this event handler type.

            ' Get EventHandlerType and create new delegate type.
            handlerType = connectionEvent.EventHandlerType

            ' Get the event delegate.
            eventHandlerMethodInfo = dbHandler.GetType().GetMethod("InfoMessageHandler")

            ' GetMethod by name raises AmbiguousMatchException if InfoMessageHandler is ever
            ' overloaded; that is caught and returns False.
            If eventHandlerMethodInfo Is Nothing Then Return False ' DbInfoMessageHandler.InfoMessageHandler method not supported.

            ' An event signature incompatible with (Object, EventArgs) raises
            ' ArgumentException here, which is caught and returns False.
            eventDelegate = [Delegate].CreateDelegate(handlerType, dbHandler, eventHandlerMethodInfo)

            ' ***********************************************************

            ' Attach event handler to error event.
            connectionEvent.RemoveEventHandler(connection, eventDelegate)
            ' Removing the same delegate first keeps repeated calls with this wrapper from
            ' subscribing twice.
            connectionEvent.AddEventHandler(connection, eventDelegate)

            Return True
        Catch ex As ArgumentException
        Catch ex As MemberAccessException
        Catch ex As AmbiguousMatchException
        Catch ex As SecurityException
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same as AttachInfoMessageHandler, for providers that raise server notices through an
    ''' event named Notice, such as Npgsql. Those args are read by the Npgsql branch of
    ''' DbInfoMessageEventArgs.
    ''' </summary>
    Friend Shared Function AttachPostgreSqlInfoMessageHandler(ByVal connection As DbConnection, ByVal dbHandler As DbInfoMessageHandler) As Boolean
        Dim connectionEvent As EventInfo
        Dim handlerType As Type
        Dim eventDelegate As [Delegate]
        Dim eventHandlerMethodInfo As MethodInfo

        Try
            ' Get EventInfo instance from connection.
            connectionEvent = connection.GetType().GetEvent("Notice")

            If connectionEvent Is Nothing Then Return False ' Notice not supported.

            ' ***********************************************************

            ' Previously, you obtained the Notice event object and
            ' attempted to cast it to a
            ' Microsoft.Samples.SqlClientErrors.CustomInfoMessageEventHandler
            ' delegate. Internally, the .NET Framework creates a delegate
            ' for the Notice event. However, this business logic has
            ' limited reuse. For this reason, use the Notice
            ' event's EventHandlerType property to get the specific event
            ' handler type; then use the Delegate.CreateDelegate method to
            ' attach this event handler type.

            ' Get EventHandlerType and create new delegate type.
            handlerType = connectionEvent.EventHandlerType

            ' Get the event delegate.
            eventHandlerMethodInfo = dbHandler.GetType().GetMethod("InfoMessageHandler")

            If eventHandlerMethodInfo Is Nothing Then Return False ' DbInfoMessageHandler.InfoMessageHandler method not supported.

            eventDelegate = [Delegate].CreateDelegate(handlerType, dbHandler, eventHandlerMethodInfo)

            ' ***********************************************************

            ' Attach event handler to error event
            connectionEvent.RemoveEventHandler(connection, eventDelegate)
            connectionEvent.AddEventHandler(connection, eventDelegate)

            Return True
        Catch ex As ArgumentException
        Catch ex As MemberAccessException
        Catch ex As AmbiguousMatchException
        Catch ex As SecurityException
        End Try

        Return False
    End Function
End Class
