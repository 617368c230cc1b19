' Turns one worksheet row into a single call of a stored procedure, using an execute format
' supplied by the caller. The constructor binds each procedure parameter to a table column, a
' pre-converted common value or NULL, and fixes how its name and value are written. Query then
' walks those bindings in order, converts cell values, and fills the execute format with the
' object name and the argument list. The shown code never changes the bindings after construction,
' so the same object serves every row.
Imports System.Globalization

Public Class DbQueryBuilderTableProcedure
    Implements gsqlcmd.IDbQueryBuilderTableProcedure

    Private Class ParameterBinding
        Public Property SqlName As String
        Friend DataTypeProperties As DbDataTypeProperties
        Friend IsOutputParameter As Boolean
        Friend TableColumn As Integer
        Friend Property CommonSQLValue As String
        Friend ValueFormat As String
    End Class


    Public Property InverseArray As Boolean Implements gsqlcmd.IDbQueryBuilderTableProcedure.InverseArray
    Private Server As DbServer
    Private ObjectName As String
    Private Parameters As New List(Of ParameterBinding)
    Private ExecuteFormat As String
    Private IsOdbcFormat As Boolean


    Public Sub New(ByVal server As DbServer, ByVal executeFormat As String,
    ByVal procedureName As String, ByVal procedureType As String, ByVal parameters As IEnumerable(Of IDbQueryBuilderField),
    ByVal fieldColumns As IDictionary(Of String, Integer), ByVal values As IDictionary(Of String, Object))
        If server Is Nothing Then Throw New ArgumentNullException("server")
        If executeFormat Is Nothing Then Throw New ArgumentNullException("executeFormat")
        If fieldColumns Is Nothing Then Throw New ArgumentNullException("fieldColumns")
        Me.Server = server
        Me.ObjectName = server.GetCanonicObject(procedureName)
        Me.ExecuteFormat = executeFormat
        Dim sqlParameterFormat As String = server.ParameterNameFormat
        ' An execute format containing "{CALL" (in any case) is treated as ODBC call syntax. The
        ' parameter name format is then cleared, so SqlName is empty and each argument is written
        ' as the value alone, matched by position.
        Me.IsOdbcFormat = executeFormat.IndexOf("{CALL", StringComparison.OrdinalIgnoreCase) >= 0
        If Me.IsOdbcFormat Then
            sqlParameterFormat = ""
        End If

        ' With no parameter list, the object keeps no bindings and Query fills the format with an
        ' empty argument list.
        If parameters Is Nothing Then Return

        Dim tableColumn As Integer = 0
        Dim value As Object = Nothing

        For Each [field] As IDbQueryBuilderField In parameters
            Me.Parameters.Add(New ParameterBinding)
            With Me.Parameters(Me.Parameters.Count - 1)
                .SqlName = String.Format(CultureInfo.InvariantCulture, sqlParameterFormat, [field].Name)
                .DataTypeProperties = [field].DataTypeProperties
                .IsOutputParameter = [field].IsOutputParameter
                .TableColumn = -1
                ' On PostgreSQL each value is followed by a cast to the parameter's declared type.
                ' For example, a value converting to 5 for an integer parameter is written as
                ' 5::integer.
                If server.ServerType = DbServerType.PostgreSQL Then
                    .ValueFormat = "{0}::" & [field].DataType
                End If
                ' Values are converted as nullable for every parameter. A parameter with neither a
                ' column nor a common value receives NULL rather than being left out.
                If fieldColumns.TryGetValue([field].Name, tableColumn) Then
                    'This parameter has to be bound to the table column
                    .TableColumn = tableColumn
                ElseIf values Is Nothing Then
                    'All values are skipped - send NULL to the stored procedure
                    .CommonSQLValue = "NULL"
                ElseIf values.TryGetValue([field].Name, value) Then
                    'This parameter will receive the common value
                    .CommonSQLValue = server.DataTypes.ExcelValueToSqlValue(value, .DataTypeProperties, True)
                Else
                    'The value of this parameter is not specified - send NULL
                    .CommonSQLValue = "NULL"
                End If
            End With
        Next
    End Sub


    Public Function Query(ByVal data As Object(,), ByVal row As Integer) As String Implements gsqlcmd.IDbQueryBuilderTableProcedure.Query
        If data Is Nothing Then Throw New ArgumentNullException("data")

        Dim parametersCode As New System.Text.StringBuilder
        Dim sqlValue As String
        For Each binding As ParameterBinding In Me.Parameters
            With binding
                ' Output parameters get no argument at all. The separator is added only for
                ' parameters that are written, so the list has no stray commas.
                If .IsOutputParameter Then Continue For
                If parametersCode.Length > 0 Then
                    parametersCode.Append(", ")
                End If
                If .TableColumn < 0 Then
                    'It is a constant value
                    sqlValue = .CommonSQLValue
                ElseIf Me.InverseArray Then
                    sqlValue = Me.Server.DataTypes.ExcelValueToSqlValue(data(.TableColumn, row), .DataTypeProperties, True)
                Else
                    sqlValue = Me.Server.DataTypes.ExcelValueToSqlValue(data(row, .TableColumn), .DataTypeProperties, True)
                End If
                parametersCode.Append(.SqlName)
                If .ValueFormat Is Nothing Then
                    parametersCode.Append(sqlValue)
                Else
                    parametersCode.AppendFormat(CultureInfo.InvariantCulture, .ValueFormat, sqlValue)
                End If
            End With
        Next

        ' {0} receives the canonical procedure name and {1} the comma-separated arguments.
        Return String.Format(CultureInfo.InvariantCulture, Me.ExecuteFormat, Me.ObjectName, parametersCode.ToString())
    End Function

End Class
