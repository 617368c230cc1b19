' Turns a caught exception into a coarse DbExecuteStatus and a readable message, both stored in
' the shared DbLastExecuteStatus so the previous outcome is overwritten. ProcessException first
' records a reformatted message and a GeneralError default, then branches on the exception type to
' pull out a native error code. Some codes are read by name at run time with CallByName rather
' than through a typed cast. It hands that code, the message and the provider type to
' GetExecuteStatus, which maps per-provider codes or message text to a status. Anything unmapped
' falls back to BadConnectionString while a connection is opening, or SqlError otherwise.
Imports System
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' All members are Shared and the constructor is private, so the class is never instantiated.
''' </summary>
Friend NotInheritable Class DbSqlException
	Private Sub New()
	End Sub

#Region " Properties "
	''' <summary>
	''' Set outside this class and read only by the Oracle branch of GetExecuteStatus. When it
	''' contains "(", two Oracle codes map to BracketsNotSupported instead of ServerNotFound; when
	''' it is Nothing, that never happens.
	''' </summary>
	Public Shared Property ExecutablePath As String
#End Region

	'------------------------------------------------------------------
	Private Shared Function ReformatErrorMessage(ByVal text As String) As String
		If String.IsNullOrEmpty(text) Then Return text

		' Splitting on both CR and LF with RemoveEmptyEntries keeps CRLF pairs from producing
		' blank lines and drops real blank lines. Whitespace-only lines are kept.
		Dim lines As String() = text.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
		Dim prev As String = Nothing
		Dim cnt As Integer = 0
		Dim sbText As New StringBuilder
		For Each line As String In lines
			' Split entries are never empty, so the first line never equals the initial Nothing.
			' The comparison is ordinal and case-sensitive, and only neighbouring lines are
			' merged.
			If String.Equals(line, prev, StringComparison.Ordinal) Then
				cnt += 1
			ElseIf cnt > 1 Then
				sbText.AppendFormat(CultureInfo.InvariantCulture, " ({0})", cnt)
				sbText.AppendLine()

				prev = line
				cnt = 1
				sbText.Append(line)
			Else
				' cnt is zero only before the first line, which keeps the output from starting
				' with a blank line.
				If cnt <> 0 Then
					sbText.AppendLine()
				End If
				prev = line
				cnt = 1
				sbText.Append(line)
			End If
		Next
		' Flushes the last run, which the loop never closes itself.
		If cnt > 1 Then
			sbText.AppendFormat(CultureInfo.InvariantCulture, " ({0})", cnt)
			sbText.AppendLine()
		ElseIf cnt <> 0 Then
			sbText.AppendLine()
		End If
		Return sbText.ToString()
	End Function
	'------------------------------------------------------------------
	Friend Shared Sub ProcessException(ByVal ex As Exception, ByVal provider As DbProvider, ByVal IsConnectionOpening As Boolean)
		' Only the ODBC branch replaces this message later.
		DbLastExecuteStatus.LastMessage = ReformatErrorMessage(ex.Message)
		' This default stays when no branch changes it. Examples are an ArgumentException outside
		' connection opening and any type in the empty "already handled" branch.
		DbLastExecuteStatus.LastStatus = DbExecuteStatus.GeneralError

		If TypeOf ex Is SqlException Then
			Dim sqlex As SqlException = DirectCast(ex, SqlException)
			' GetExecuteStatus throws UnsupportedDbFeaturesException for an unlisted provider
			' type. That exception leaves this method after the message and the GeneralError
			' status are already stored.
			DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, sqlex.Number, sqlex.Message, IsConnectionOpening)
			sqlex = Nothing

		ElseIf TypeOf ex Is System.Data.OleDb.OleDbException Then
			Dim oleex As System.Data.OleDb.OleDbException = DirectCast(ex, System.Data.OleDb.OleDbException)
			' With no error records, the HRESULT in ErrorCode is the only code available.
			If oleex.Errors.Count = 0 Then
				DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, oleex.ErrorCode, oleex.Message, IsConnectionOpening)
			Else
				' The first record's NativeError is preferred, but a zero NativeError falls back
				' to ErrorCode.
				DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, If(oleex.Errors(0).NativeError = 0, oleex.ErrorCode, oleex.Errors(0).NativeError), oleex.Errors(0).Message, IsConnectionOpening)
			End If
			oleex = Nothing

		ElseIf TypeOf ex Is System.Data.Odbc.OdbcException Then
			Dim odbcex As System.Data.Odbc.OdbcException = DirectCast(ex, System.Data.Odbc.OdbcException)
			If odbcex.Errors.Count > 0 Then
				' Both the code and the message come from the last error record. That message
				' replaces the reformatted one as it is, without line collapsing.
				DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, odbcex.Errors(odbcex.Errors.Count - 1).NativeError, odbcex.Message, IsConnectionOpening)
				DbLastExecuteStatus.LastMessage = odbcex.Errors(odbcex.Errors.Count - 1).Message
			Else
				DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, odbcex.ErrorCode, odbcex.Message, IsConnectionOpening)
			End If
			odbcex = Nothing

		ElseIf ex.GetType().ToString().StartsWith("System.Data.SqlServerCe.SqlCeException", StringComparison.OrdinalIgnoreCase) Then
			Dim errorCode As Integer = CInt(CallByName(ex, "NativeError", CallType.Get))
			DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, errorCode, ex.Message, IsConnectionOpening)

		ElseIf TypeOf ex Is System.Data.Common.DbException Then
			' The remaining DbException types are chosen by exact, case-sensitive full type name.
			Select Case ex.GetType().ToString()
				Case "MySql.Data.MySqlClient.MySqlException"
					Dim errorCode As Integer = CInt(CallByName(ex, "Number", CallType.Get))
					DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, errorCode, ex.Message, IsConnectionOpening)

				Case "NuoDb.Data.Client.NuoDbSqlException"
					' The exception's Code property is itself an object whose Code property holds
					' the integer. When it is Nothing the code stays 0, and GetExecuteStatus then
					' decides from the message text.
					Dim status As Object = CallByName(ex, "Code", CallType.Get)
					Dim statusCode As Integer = 0
					If status IsNot Nothing Then
						statusCode = CInt(CallByName(status, "Code", CallType.Get))
					End If
					DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, statusCode, ex.Message, IsConnectionOpening)

				Case "IBM.Data.DB2.DB2Exception"
					Dim dbex As System.Data.Common.DbException = DirectCast(ex, System.Data.Common.DbException)
					DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, dbex.ErrorCode, dbex.Message, IsConnectionOpening)
					dbex = Nothing

				Case "Npgsql.PostgresException"
					' The code is passed unconverted as an object, and GetExecuteStatus compares
					' it as a string.
					Dim code As Object = CallByName(ex, "Code", CallType.Get)
					DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, code, ex.Message, IsConnectionOpening)

				Case Else
					Dim dbex As System.Data.Common.DbException = DirectCast(ex, System.Data.Common.DbException)
					DbLastExecuteStatus.LastStatus = DbSqlException.GetExecuteStatus(provider.ProviderType, dbex.ErrorCode, dbex.Message, IsConnectionOpening)
					dbex = Nothing
			End Select

		ElseIf TypeOf ex Is SocketException Then
			' A socket failure maps directly to ServerNotFound without any code lookup.
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.ServerNotFound

		ElseIf TypeOf ex Is ArgumentException Then
			' An ArgumentException is treated as a connection-string problem only during opening;
			' otherwise GeneralError remains.
			If IsConnectionOpening Then
				DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
			End If

		ElseIf TypeOf ex Is InvalidCastException OrElse TypeOf ex Is InvalidOperationException OrElse _
			TypeOf ex Is UnsupportedDbFeaturesException OrElse TypeOf ex Is SystemException OrElse _
			TypeOf ex Is AccessViolationException OrElse TypeOf ex Is System.IO.FileNotFoundException Then
			' private exception, already handled

		Else
			' Because the branch above includes SystemException, this status is reached only by
			' exceptions that do not derive from SystemException.
			DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException

		End If
	End Sub
	'------------------------------------------------------------------
	Private Shared Function GetExecuteStatus(ByVal providerType As DbProviderType, ByVal errorCode As Object, ByVal message As String, ByVal IsConnectionOpening As Boolean) As DbExecuteStatus
		' errorCode is an Object so integer codes and string codes share one signature. Integer
		' Case values compare it numerically. A code that matches no case leaves its inner Select
		' and reaches the shared fallback at the end, so 208 from SqlServerNet gives SqlError, or
		' BadConnectionString while opening.
		Select Case providerType
			Case DbProviderType.SqlServerNet, DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11, _
				DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
				Select Case errorCode
					Case 53, 2, 17 ' A network-related or instance-specific error occurred while establishing a connection to SQL Server.
						Return DbExecuteStatus.ServerNotFound
					Case 4060 ' Cannot open database requested by the login (failed to open the database)
						Return DbExecuteStatus.DatabaseNotFound
					Case 18456, 184569 ' Login failed for user 'user'.
						Return DbExecuteStatus.LoginNotFound
					Case -2146232009 ' Login failed for user '' - OLE DB
						Return DbExecuteStatus.LoginNotFound
					Case -2146893019
						Return DbExecuteStatus.EncryptionNotSupported
					Case -2146762481 ' Certificate chain issued by an authority is not trusted.
						Return DbExecuteStatus.CertificateNotTrusted
					Case 229 ' SELECT permission denied
						Return DbExecuteStatus.NoPermission
				End Select

			Case DbProviderType.SqlServerCeNet, DbProviderType.SqlServerCeOleDb
				Select Case errorCode
					Case 25046, -2147467259 ' The file '' does not exist. - E_FAIL
						Return DbExecuteStatus.DatabaseNotFound
					Case 25028, -2147217843 ' The password is incorrect. - DBSEC_E_PERMISSION_DENIED
						Return DbExecuteStatus.LoginNotFound
					Case 28609 ' The connection string keyword is not supported. The valid keywords are 'Data Source, Persist Security Info, SSCE:Password-, mode, encryption mode, case sensitive, SSCE:Max Database Size'.
						Return DbExecuteStatus.BadConnectionString
				End Select

			Case DbProviderType.OracleNet, DbProviderType.OracleOleDb, DbProviderType.OracleOleDbMS, DbProviderType.OracleOdbc, DbProviderType.OracleOdbcMS
				' Oracle is decided from the "ORA-" code in the message text, not from errorCode.
				' A message shorter than 10 characters returns SqlError even while opening. The
				' nine-character slice is "ORA-" plus five digits, so "ORA-01017: invalid
				' username/password" yields "ORA-01017", which maps to LoginNotFound. A message
				' without "ORA-" leaves the code empty and reaches the fallback.
				If message.Length < 10 Then Return DbExecuteStatus.SqlError
				Dim ora_code As String = String.Empty
				If message.IndexOf("ORA-", StringComparison.Ordinal) >= 0 Then
					ora_code = message.Substring(message.IndexOf("ORA-", StringComparison.Ordinal), 9)
				End If
				Select Case ora_code
					Case "ORA-12154" 'TNS:could not resolve the connect identifier specified
						' The bracket status applies only to this one provider type and only when
						' ExecutablePath contains "(".
						If providerType = DbProviderType.OracleOleDb AndAlso DbSqlException.ExecutablePath IsNot Nothing AndAlso DbSqlException.ExecutablePath.Contains("(") Then
							Return DbExecuteStatus.BracketsNotSupported
						Else
							Return DbExecuteStatus.ServerNotFound
						End If
					Case "ORA-06413"
						If providerType = DbProviderType.OracleOleDbMS AndAlso DbSqlException.ExecutablePath IsNot Nothing AndAlso DbSqlException.ExecutablePath.Contains("(") Then
							Return DbExecuteStatus.BracketsNotSupported
						Else
							Return DbExecuteStatus.ServerNotFound
						End If
					Case "ORA-12504", "ORA-12514" 'TNS:listener does not currently know of service requested in connect descriptor
						Return DbExecuteStatus.DatabaseNotFound
					Case "ORA-01017" 'invalid username/password; logon denied
						Return DbExecuteStatus.LoginNotFound
					Case "ORA-01005"
						Return DbExecuteStatus.LoginNotFound
					Case "ORA-28009" ' connection as SYS should be as sysdba or sysoper
						Return DbExecuteStatus.SysNotSupported
				End Select

			Case DbProviderType.DB2OleDb
				Select Case errorCode
					Case -1336 'SQL1336N Unable to locate the Cataloged Node.
						Return DbExecuteStatus.ServerNotFound
					Case -30061 'SQL30061N  The database alias "" was not found in the local database directory.
						Return DbExecuteStatus.DatabaseNotFound
					Case -30082 'SQL30082N  Security processing failed with reason "24 (PASSWORD REQUIRED)".
						Return DbExecuteStatus.LoginNotFound
					Case -119
						' SYNTAX ?
						Return DbExecuteStatus.SqlError
				End Select

			' These provider types are matched by ordinal, case-sensitive substring on the message
			' instead of by errorCode.
			Case DbProviderType.DB2Net, DbProviderType.DB2Odbc
				If message.Contains("SQL1336N") Then Return DbExecuteStatus.ServerNotFound
				If message.Contains("SQL30061N") Then Return DbExecuteStatus.DatabaseNotFound
				If message.Contains("SQL30082N") Then
					Return DbExecuteStatus.LoginNotFound
				End If
				If message.Contains("SQL0119N") Then Return DbExecuteStatus.SqlError

			Case DbProviderType.DB2OleDbMS
				Select Case errorCode
					Case 10057 'Could not connect to server.
						Return DbExecuteStatus.ServerNotFound
					Case -360 'The database DATABASE cannot be found.
						Return DbExecuteStatus.DatabaseNotFound
					Case -1000 'SQL1000N  A connection could not be established to the remote database.  SQLCODE = -1000
						Return DbExecuteStatus.LoginNotFound
				End Select

			Case DbProviderType.MySqlNet, DbProviderType.MySqlOleDb, DbProviderType.MySqlOdbc
				Select Case errorCode
					Case 2005, 2017 'Unknown MySQL server host 'host' (11001); No such host is known.
						Return DbExecuteStatus.ServerNotFound
					Case 1049 'Unknown database 'db'
						Return DbExecuteStatus.DatabaseNotFound
					Case 1045 'Access denied for user 'user'@'host' (using password: YES)
						Return DbExecuteStatus.LoginNotFound
				End Select

			Case DbProviderType.NuoDbNet, DbProviderType.NuoDbOdbc
				Select Case errorCode
					Case -13 ' E_UNAUTHORIZED - error in login/password
						' Code -13 means a permission problem only when the message has this exact
						' prefix and suffix; otherwise it is treated as a failed login.
						If message.StartsWith("requested access to", StringComparison.Ordinal) AndAlso message.EndsWith("is denied", StringComparison.Ordinal) Then
							Return DbExecuteStatus.NoPermission
						End If
						Return DbExecuteStatus.LoginNotFound
					Case -1, -2, -4, -41, -49, -50 ' E_PARAMETER, E_NOT_FOUND, E_PROTOCOL_ERROR, E_SYNTAX_ERROR, E_CONVERSION_ERROR, E_BAD_STATE 
						Return DbExecuteStatus.SqlError
					' Zero is also the value ProcessException uses when no Code object was
					' present, so the message prefix decides the status.
					Case 0
						If message.StartsWith("Authentication failed for database", StringComparison.Ordinal) Then
							Return DbExecuteStatus.LoginNotFound
						ElseIf message.StartsWith("No such database:", StringComparison.Ordinal) Then
							Return DbExecuteStatus.DatabaseNotFound
						End If
				End Select

			Case DbProviderType.PostgreSqlNet, DbProviderType.PostgreSqlOdbc
				' CStr turns an integer code into its decimal digits. Such a code therefore
				' matches only if those digits equal a listed SQLSTATE string.
				Select Case CStr(errorCode)
					Case "01007" ' usage of pgAgent (Access control violation: 7 ERROR:  must be superuser to use pgAgent)
						Return DbExecuteStatus.NoPermission
					Case "42P13", "42601" ' syntax in backup file
						Return DbExecuteStatus.SqlError
					Case "28P01" 'invalid password
						Return DbExecuteStatus.LoginNotFound
					Case "3D000" ' database not found
						Return DbExecuteStatus.DatabaseNotFound
				End Select
				' Checked after the code lookup, so a message with this prefix gives
				' ServerNotFound whatever the code was, unless one of the listed codes already
				' matched.
				If message.StartsWith("Failed to establish a connection to", StringComparison.Ordinal) Then
					Return DbExecuteStatus.ServerNotFound
				End If

			Case Else
				' Provider types not listed above are not mapped; the exception propagates to the
				' caller of ProcessException.
				Throw New UnsupportedDbFeaturesException(providerType)

		End Select
		' This fallback is shared by every provider branch that did not return.
		If IsConnectionOpening Then
			Return DbExecuteStatus.BadConnectionString
		End If
		Return DbExecuteStatus.SqlError
	End Function
End Class
