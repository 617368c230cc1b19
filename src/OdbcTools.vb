' Looks up the connection settings of an ODBC data source (server, database, user, password,
' integrated security, driver name and driver file) in the Windows registry, with a db2cli.ini
' file in the user profile as a fallback for some of them. Most lookups strip an optional "DSN="
' prefix. They then try a list of candidate property names under the current user's ODBC.INI key,
' then the local machine's, and only after that read the INI file through the Win32
' GetPrivateProfileString call. The class keeps no state, and every function is Shared and can be
' called in any order.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO

Friend NotInheritable Class OdbcTools
    Private Sub New()
        'Do not create instances of this class
    End Sub

    Private NotInheritable Class NativeMethods
        Private Sub New()
            'Do not create instances of this class
        End Sub
        ''' <summary>
        ''' The Unicode declaration binds the wide-character API. It returns the number of
        ''' characters copied into lpReturnedString, not counting the terminator, and nSize is the
        ''' buffer capacity in characters.
        ''' </summary>
        Friend Declare Unicode Function GetPrivateProfileString _
        Lib "kernel32.dll" Alias "GetPrivateProfileString" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As StringBuilder, _
        ByVal nSize As Int32, _
        ByVal lpFileName As String) As Int32
    End Class

    ''' <summary>
    ''' Buffer capacity, in characters, for one INI value; GetPrivateProfileString truncates any
    ''' longer value to fit.
    ''' </summary>
    Private Const MAX_ENTRY As Int32 = 32768

    ''' <summary>
    ''' Returns the first non-empty of the listed properties. Failing that, it takes the text after
    ''' the first "@" in Dbname, so "sales@host1" gives "host1". "DBAlias" is also a database
    ''' candidate, so a DSN holding only DBAlias gives the same value for both the server and the
    ''' database.
    ''' </summary>
    Friend Shared Function DsnServer(ByVal dsnName As String) As String
        Dim returnValue As String
        'Try to get SERVER or DBQ property from registry for the specified driver
        returnValue = DsnProperty(dsnName, New String() {"Server", "DBAlias", "DBQ", "ServerName", "Hostname"})
        If String.IsNullOrEmpty(returnValue) Then
            'Try to get DBNAME property and parse server name, which is delimited by @
            returnValue = DsnProperty(dsnName, New String() {"Dbname"})
            ' IndexOf > 0 requires at least one character before the "@". A Dbname with no "@", or
            ' one starting with "@", ends in Nothing.
            If (returnValue IsNot Nothing AndAlso returnValue.IndexOf("@"c) > 0) Then
                Return returnValue.Substring(returnValue.IndexOf("@"c) + 1)
            End If
        Else
            Return returnValue
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors DsnServer but keeps the text before the first "@", so "sales@host1" gives "sales".
    ''' </summary>
    Friend Shared Function DsnDatabase(ByVal dsnName As String) As String
        Dim returnValue As String
        'Try to get DATABASE or SID or DBALIAS from registry for the specified DSN.
        returnValue = DsnProperty(dsnName, New String() {"Database", "DBAlias", "Initial Catalog"})
        If String.IsNullOrEmpty(returnValue) Then
            'Try to get DBNAME property and parse Database name, which is delimited by @
            returnValue = DsnProperty(dsnName, New String() {"Dbname"})
            If (returnValue IsNot Nothing AndAlso returnValue.IndexOf("@"c) > 0) Then
                Return returnValue.Substring(0, returnValue.IndexOf("@"c))
            End If
        End If
        ' Unlike DsnServer, a Dbname without "@" is returned whole here, and a missing one comes
        ' back as Nothing.
        Return returnValue
    End Function

    ''' <summary>
    ''' Reads the registry only. The first of the two names that has a value decides the result:
    ''' "Yes", "True" or "T" in any case gives True. Any other value, such as "No", returns False
    ''' without checking "Integrated Security".
    ''' </summary>
    Friend Shared Function DsnIntegratedSecurity(ByVal dsnName As String) As Boolean
        Dim returnValue As String
        For Each connectionPropertyName As String In New String() {"Trusted_Connection", "Integrated Security"}
            'First we try to read from current user only. If that fails then we read from local machine.
            returnValue = DsnRegistryProperty(dsnName, connectionPropertyName)
            If (String.IsNullOrEmpty(returnValue) = False) Then
                If (String.Equals(returnValue, "YES", StringComparison.OrdinalIgnoreCase) = True) _
                   Or (String.Equals(returnValue, "True", StringComparison.OrdinalIgnoreCase) = True) _
                   Or (String.Equals(returnValue, "T", StringComparison.OrdinalIgnoreCase) = True) _
                   Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False
    End Function

    Friend Shared Function DsnUserName(ByVal dsnName As String) As String
        Return DsnProperty(dsnName, New String() {"UID", "User ID", "UserID", "UserName", "LastUser", "User"})
    End Function

    ''' <summary>
    ''' The INI fallback always uses the key "PWD". If that key is missing, IniReadString yields
    ''' String.Empty rather than Nothing.
    ''' </summary>
    Friend Shared Function DsnPassword(ByVal dsnName As String) As String
        Dim returnValue As String
        For Each connectionPropertyName As String In New String() {"PWD", "Password"}
            'First we try to read from current user only. If that fails then we read from local machine.
            returnValue = DsnRegistryProperty(dsnName, connectionPropertyName)
            If (String.IsNullOrEmpty(returnValue) = False) Then
                Return returnValue
            End If
        Next
        'Finally, for DB2 driver, we search DB2CLI.INI file under user profile.
        Return DsnDB2Property(dsnName, "PWD")
    End Function

    ''' <summary>
    ''' Each name is tried in both registry hives before any INI lookup happens. So a registry value
    ''' for a later name beats an INI value for an earlier one. A Nothing dsnName throws at
    ''' StartsWith.
    ''' </summary>
    Friend Shared Function DsnProperty(ByVal dsnName As String, ByVal propertyNames As String()) As String
        Dim returnValue As String
        Dim iniFileName As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        'First try to read current user's preference
        For Each connectionPropertyName As String In propertyNames
            'First we try to read from current user only. If that fails then we read from local machine.
            returnValue = DsnRegistryProperty(dsnName, connectionPropertyName)
            If (String.IsNullOrEmpty(returnValue) = False) Then
                Return returnValue
            End If
        Next

        'Finally, for DB2 driver, we search DB2CLI.INI file under user profile.
        iniFileName = DB2IniFile()
        ' No db2cli.ini in the profile means the registry result is final.
        If (String.IsNullOrEmpty(iniFileName)) Then Return Nothing

        For Each connectionPropertyName As String In propertyNames
            ' The DSN name is the INI section and the property name is the key.
            returnValue = IniReadString(iniFileName, dsnName, connectionPropertyName, Nothing)
            If (String.IsNullOrEmpty(returnValue) = False) Then
                Return returnValue
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Registry.GetValue gives Nothing when the key is absent, and CStr passes that through, so an
    ''' empty result in HKEY_CURRENT_USER falls through to HKEY_LOCAL_MACHINE. Numeric registry
    ''' values come back converted to text by CStr.
    ''' </summary>
    Friend Shared Function DsnRegistryProperty(ByVal dsnName As String, ByVal propertyName As String) As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If
        DsnRegistryProperty = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\" & dsnName, propertyName, Nothing))
        If String.IsNullOrEmpty(DsnRegistryProperty) Then
            DsnRegistryProperty = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" & dsnName, propertyName, Nothing))
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the INI file is absent, and String.Empty when the file exists but has
    ''' no such entry.
    ''' </summary>
    Friend Shared Function DsnDB2Property(ByVal dsnName As String, ByVal propertyName As String) As String
        Dim fileName As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If
        fileName = DB2IniFile()
        If String.IsNullOrEmpty(fileName) Then
            Return Nothing
        End If
        Return IniReadString(fileName, dsnName, propertyName, Nothing)
    End Function

    ''' <summary>
    ''' Only the user profile folder is checked. Callers treat Nothing as "skip the INI fallback".
    ''' </summary>
    Friend Shared Function DB2IniFile() As String
        Dim fileName As String
        fileName = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\db2cli.ini"
        If File.Exists(fileName) Then
            Return fileName
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' In the "ODBC Data Sources" key each value name is a DSN and its data is the driver name. The
    ''' empty check guards StartsWith and avoids querying the key's default value.
    ''' </summary>
    Friend Shared Function DsnDriver(ByVal dsnName As String) As String
        Dim returnValue As String
        If String.IsNullOrEmpty(dsnName) Then
            Return Nothing
        End If
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        returnValue = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\ODBC Data Sources", dsnName, Nothing))
        If String.IsNullOrEmpty(returnValue) Then
            returnValue = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources", dsnName, Nothing))
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' The argument is used as a key under ODBCINST.INI, which is the form of name that DsnDriver
    ''' returns. The Wow6432Node path holds 32-bit driver registrations on 64-bit Windows.
    ''' </summary>
    Friend Shared Function OdbcDriverFile(ByVal dsnName As String) As String
        Dim returnValue As String
        If dsnName.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
            dsnName = dsnName.Substring(4)
        End If

        returnValue = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBCINST.INI\" & dsnName, "Driver", Nothing))
        If String.IsNullOrEmpty(returnValue) Then
            returnValue = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBCINST.INI\" & dsnName, "Driver", Nothing))
        End If
        Return returnValue
    End Function


    Private Shared Function IniReadString(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal defVal As String) As String
        Dim sb As StringBuilder
        Dim ret As Integer
        sb = New StringBuilder(MAX_ENTRY)
        ret = NativeMethods.GetPrivateProfileString(section, key, defVal, sb, MAX_ENTRY, fileName)
        ' A zero return covers a missing file, section or key and an empty value. All of these map
        ' to String.Empty, so defVal never reaches the caller through this path.
        If (ret = 0) Then
            Return String.Empty
        Else
            Return sb.ToString()
        End If
    End Function
End Class
