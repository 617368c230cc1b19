' Buffers rows of values for one parameterised statement and replays them against a database
' command or as literal SQL. Parameters are declared first with AddParameter, each naming a column
' of a two-dimensional table, and AddData then copies one table row into a parameter-by-row array.
' Setting SqlCommandFormat derives a command text with positional @P names. PrepareCommand puts
' that text on a DbCommand with one input parameter per declared parameter, after which SetValues
' loads any buffered row. GetSqlCommand instead formats a row into SqlCommandFormat as literal
' values.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions


Public Class DbBatchCommand

    '----------------------------------------------------------------------
    ' Fields and properties
    '----------------------------------------------------------------------
#Region " Fields and properties "

    Private _Server As DbServer
    Public ReadOnly Property Server() As DbServer
        Get
            Return Me._Server
        End Get
    End Property

    Private _CommandTextFormat As String
    Public ReadOnly Property CommandTextFormat() As String
        Get
            Return Me._CommandTextFormat
        End Get
    End Property

    Private _SqlCommandFormat As String
    Public Property SqlCommandFormat() As String
        Get
            Return Me._SqlCommandFormat
        End Get
        Set(ByVal value As String)
            Me._SqlCommandFormat = value
            ' Each {n} placeholder becomes @Pn, matching the names PrepareCommand creates, so
            ' "VALUES ({0}, {1})" becomes "VALUES (@P0, @P1)".
            Me._CommandTextFormat = GetCommandTextFromSqlCommand(value)
        End Set
    End Property

    Private ReadOnly _Parameters As New List(Of BatchCommandParameter)
    Friend ReadOnly Property Parameters() As IList(Of BatchCommandParameter)
        Get
            Return Me._Parameters
        End Get
    End Property

    ''' <summary>
    ''' The array is indexed by parameter, then row, because ReDim Preserve can resize only the last
    ''' dimension. Its first dimension is fixed at the first AddData, so all parameters must be
    ''' added before then.
    ''' </summary>
    Private _Data(,) As Object
    Private _Capacity As Integer = 0
    Private _RowCount As Integer = 0
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Me._RowCount
        End Get
    End Property


    Public Sub New(ByVal server As DbServer, ByVal capacity As Integer)
        Me._Server = server
        Me._Capacity = capacity
    End Sub

#End Region ' Fields and properties


    '----------------------------------------------------------------------
    ' Methods
    '----------------------------------------------------------------------
#Region " Methods "

    Public Sub AddParameter(ByVal parameterName As String, ByVal dataTypeProperties As DbDataTypeProperties, ByVal tableColumn As Integer)
        Dim parameter As New BatchCommandParameter
        parameter.ParameterName = parameterName
        parameter.DataTypeProperties = dataTypeProperties
        parameter.TableColumn = tableColumn
        Me._Parameters.Add(parameter)
    End Sub


    Public Sub AddData(ByVal tableData(,) As Object, ByVal tableRow As Integer)
        If tableData Is Nothing Then
            Return
        End If
        If Me._RowCount = 0 Then
            ReDim Me._Data(Me._Parameters.Count - 1, Me._Capacity - 1)
        End If
        ' Grows when the row would be written past the end, which a capacity of 0 or 1 reaches
        ' at once.
        If Me._RowCount >= Me._Capacity Then
            ' Capacity grows in steps of 100 rows, so a capacity of 2 becomes 102 when the third
            ' row is added.
            Me._Capacity = Me._Capacity + 100
            ReDim Preserve Me._Data(Me._Parameters.Count - 1, Me._Capacity - 1)
        End If
        For p As Integer = 0 To Me._Parameters.Count - 1
            ' tableData is indexed by row, then column, and each parameter reads its own
            ' TableColumn.
            Me._Data(p, Me._RowCount) = tableData(tableRow, Me._Parameters(p).TableColumn)
        Next
        Me._RowCount += 1
    End Sub


    Public Sub PrepareCommand(ByVal command As Common.DbCommand)
        If command Is Nothing Then
            Return
        End If
        ' Clearing first lets the same command be prepared again. Parameter p is named @Pp, so
        ' SetValues can fill the parameters by position.
        command.Parameters.Clear()
        command.CommandText = Me.CommandTextFormat
        For p As Integer = 0 To Me.Parameters.Count - 1
            Dim param As Common.DbParameter = command.CreateParameter()
            param.ParameterName = String.Format(CultureInfo.InvariantCulture, "@P{0}", p)
            param.DbType = Me.Parameters(p).DataTypeProperties.DbType
            param.Direction = Data.ParameterDirection.Input
            command.Parameters.Add(param)
        Next
    End Sub


    Public Sub SetValues(ByVal command As Common.DbCommand, ByVal row As Integer)
        If command Is Nothing Then
            Return
        End If
        ' Negative rows and rows not yet buffered leave the command's values unchanged.
        If row >= 0 Then
            If row > Me._RowCount - 1 Then
                Return
            End If
            For p As Integer = 0 To Me._Parameters.Count - 1
                command.Parameters(p).Value = Me._Data(p, row)
            Next
        End If
    End Sub


    Public Function GetSqlCommand(ByVal row As Integer) As String
        ' The bound is the allocated capacity rather than RowCount, so a slot not yet filled is
        ' passed on as Nothing.
        If row < 0 OrElse row > Me._Capacity - 1 Then
            Return Nothing
        End If
        Dim colValues As New List(Of String)
        For p As Integer = 0 To Me._Parameters.Count - 1
            Dim value As Object = Me._Data(p, row)
            colValues.Add(Me._Server.DataTypes.ExcelValueToSqlValue(value, Me._Parameters(p).DataTypeProperties, True))
        Next
        ' The converted values fill {0}, {1} and so on in parameter order.
        Return String.Format(CultureInfo.InvariantCulture, Me._SqlCommandFormat, colValues.ToArray())
    End Function


    Friend Shared Function GetCommandTextFromSqlCommand(ByVal sqlCommand As String) As String
        If String.IsNullOrEmpty(sqlCommand) Then
            Return sqlCommand
        End If
        Return Regex.Replace(sqlCommand, "{(\d+)}", "@P$1", RegexOptions.Singleline)
    End Function


    Friend Shared Function GetSqlCommandFromCommandText(ByVal command As String) As String
        If String.IsNullOrEmpty(command) Then
            Return command
        End If
        ' Each ? becomes the next numbered placeholder, so "a=? AND b=?" gives "a={0} AND b={1}".
        ' Text without ? comes back unchanged.
        Dim commandParts() As String = command.Split("?"c)
        Dim sqlCommand As New StringBuilder()
        sqlCommand.Append(commandParts(0))
        For n As Integer = 1 To commandParts.Length - 1
            sqlCommand.AppendFormat("{{{0}}}", n - 1)
            sqlCommand.Append(commandParts(n))
        Next
        Return sqlCommand.ToString()
    End Function

#End Region ' Methods


    '======================================================================
    ' Inner classes
    '======================================================================
#Region " Inner classes "

    Friend Class BatchCommandParameter
        Public Property ParameterName() As String
        Public Property DataTypeProperties() As DbDataTypeProperties
        ''' <summary>
        ''' This is the column of the source table that AddData copies into this parameter.
        ''' </summary>
        Public Property TableColumn() As Integer
    End Class

#End Region ' Inner classes

End Class
