' Reads typed values from .NET configuration files and builds the paths of the configuration files
' the program uses. The GetAssembly* methods read the config next to the executing assembly, and
' the GetAppSettings* methods read the running executable's config. Each call opens the
' configuration again rather than caching it. String lookups return the default when a key or its
' value is missing, and the Integer and Boolean wrappers then parse that string, falling back to
' the default when parsing fails. A separate set of Get* helpers reads from a
' KeyValueConfigurationCollection the caller has already loaded.
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Reflection

Friend NotInheritable Class ConfigurationHelper

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Check $(application).exe.config
    ''' </summary>
    Friend Shared Function GetAssemblyConfiguration() As Configuration
        ' CodeBase is a file URI, so LocalPath turns it into a file-system path; ".config" is
        ' appended to the full assembly name, e.g. tool.exe gives tool.exe.config.
        Dim currentAssembly As New Uri(Assembly.GetExecutingAssembly.CodeBase)
        Dim fileMap As New ExeConfigurationFileMap()
        fileMap.ExeConfigFilename = currentAssembly.LocalPath & ".config"
        Return ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None)
    End Function

    Friend Shared Function GetAssemblySettingsString(
                                 ByVal name As String,
                                 ByVal defaultValue As String) As String
        Dim config As Configuration = GetAssemblyConfiguration()
        Return GetAppSettingsString(config, name, defaultValue)
    End Function

    Friend Shared Function GetAssemblySettingsInteger(
                                 ByVal name As String,
                                 ByVal defaultValue As Integer) As Integer
        ' Passing Nothing as the default lets ParseInteger tell an absent setting apart from a
        ' present one.
        Dim stringValue As String = GetAssemblySettingsString(name, Nothing)
        Return ParseInteger(stringValue, defaultValue)
    End Function

    Friend Shared Function GetAssemblySettingsBoolean(
                                 ByVal name As String,
                                 ByVal defaultValue As Boolean) As Boolean
        Dim stringValue As String = GetAssemblySettingsString(name, Nothing)
        Return ParseBoolean(stringValue, defaultValue)
    End Function

    ''' <summary>
    ''' Absent and non-numeric strings both yield defaultValue: "12" gives 12, while "12a" gives the
    ''' default.
    ''' </summary>
    Private Shared Function ParseInteger(ByVal s As String, ByVal defaultValue As Integer) As Integer
        If s Is Nothing Then
            Return defaultValue
        Else
            Dim i As Integer
            If Integer.TryParse(s, i) = True Then
                Return i
            Else
                Return defaultValue
            End If
        End If
    End Function

    ''' <summary>
    ''' Text such as "true" or "FALSE" parses as a Boolean first; otherwise an integer counts as
    ''' True only when positive, so "1" is True, "0" and "-1" are False, and "yes" falls back to
    ''' defaultValue.
    ''' </summary>
    Friend Shared Function ParseBoolean(ByVal s As String, ByVal defaultValue As Boolean) As Boolean
        If s Is Nothing Then
            Return defaultValue
        End If
        Dim b As Boolean
        If Boolean.TryParse(s, b) = True Then
            Return b
        End If
        Dim i As Integer
        If Integer.TryParse(s, i) = True Then
            Return i > 0
        End If
        Return defaultValue
    End Function

    Friend Shared Function GetAppSettingsString(
                                 ByVal Config As Configuration,
                                 ByVal name As String,
                                 ByVal defaultValue As String) As String

        Dim settings As AppSettingsSection = Config.AppSettings
        Dim setting As KeyValueConfigurationElement = settings.Settings.Item(name)
        ' A missing key and a key with a Nothing value both yield defaultValue; an empty value
        ' comes back as an empty string.
        If setting Is Nothing Then
            Return defaultValue
        End If
        If setting.Value Is Nothing Then
            Return defaultValue
        End If
        Return setting.Value
    End Function

    Friend Shared Function GetAppSettingsString(
                                 ByVal name As String,
                                 ByVal defaultValue As String) As String
        ' Opens the configuration of the running executable, which can differ from the assembly's
        ' own config read by GetAssemblyConfiguration when this code is loaded by another process.
        Dim config As Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Return GetAppSettingsString(config, name, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsInteger(
                                 ByVal Config As Configuration,
                                 ByVal name As String,
                                 ByVal defaultValue As Integer) As Integer

        Dim stringValue As String = GetAppSettingsString(Config, name, Nothing)
        Return ParseInteger(stringValue, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsInteger(
                                 ByVal name As String,
                                 ByVal defaultValue As Integer) As Integer
        Dim stringValue As String = GetAppSettingsString(name, Nothing)
        Return ParseInteger(stringValue, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(
            ByVal Config As Configuration,
            ByVal name As String,
            ByVal defaultValue As Boolean) As Boolean
        Dim stringValue As String = GetAppSettingsString(Config, name, Nothing)
        Return ParseBoolean(stringValue, defaultValue)
    End Function

    Friend Shared Function GetAppSettingsBoolean(
                                 ByVal name As String,
                                 ByVal defaultValue As Boolean) As Boolean
        Dim stringValue As String = GetAppSettingsString(name, Nothing)
        Return ParseBoolean(stringValue, defaultValue)
    End Function

    ''' <summary>
    ''' Only a FormatException counts as a missing value; other exceptions propagate, and a present
    ''' key with a Nothing value returns Nothing rather than the default.
    ''' </summary>
    Friend Shared Function GetString(
                                ByVal settings As KeyValueConfigurationCollection,
                                ByVal name As String,
                                ByVal defaultValue As String) As String
        Try
            Dim setting As KeyValueConfigurationElement = settings(name)
            If setting Is Nothing Then
                Return defaultValue
            Else
                Return setting.Value
            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

    Friend Shared Function GetInteger(
                                ByVal settings As KeyValueConfigurationCollection,
                                ByVal name As String,
                                ByVal defaultValue As Integer) As Integer
        Try
            Dim setting As KeyValueConfigurationElement = settings(name)
            If setting Is Nothing Then
                Return defaultValue
            Else
                ' Parses with the invariant culture; a non-numeric value raises FormatException
                ' and yields the default.
                Return Convert.ToInt32(setting.Value, CultureInfo.InvariantCulture)
            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

    Friend Shared Function GetBoolean(
                                ByVal settings As KeyValueConfigurationCollection,
                                ByVal name As String,
                                ByVal defaultValue As Boolean) As Boolean
        Try
            Dim setting As KeyValueConfigurationElement = settings(name)
            If setting Is Nothing Then
                Return defaultValue
            Else
                ' Convert.ToBoolean accepts only True or False text, so "1" yields the default
                ' here, unlike ParseBoolean.
                Return Convert.ToBoolean(setting.Value, CultureInfo.InvariantCulture)
            End If
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

    Friend Shared Function GetTimeSpan(
                                ByVal settings As KeyValueConfigurationCollection,
                                ByVal name As String,
                                ByVal defaultValue As TimeSpan) As TimeSpan
        Dim setting As KeyValueConfigurationElement = Nothing
        Try
            setting = settings(name)
            If setting Is Nothing Then
                Return defaultValue
            End If
            If setting.Value Is Nothing Then
                Return defaultValue
            End If
            Dim dt As DateTime
            Dim ts As TimeSpan
            ' TimeSpan syntax is tried first, so "01:30" is ninety minutes; a value that parses
            ' only as a date-time contributes its time of day, e.g. "2:30 PM" gives 14:30:00.
            If TimeSpan.TryParse(setting.Value, CultureInfo.InvariantCulture, ts) Then
                Return ts
            End If
            If DateTime.TryParse(setting.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                Return dt.TimeOfDay
            End If
            Return defaultValue
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

    Friend Shared Function GetAppCulture() As CultureInfo
        ' An unset or empty appCulture and an unknown culture name both fall back to the current
        ' thread's culture.
        Dim name As String = GetAppSettingsString("appCulture", Nothing)
        If String.IsNullOrEmpty(name) Then
            Return CultureInfo.CurrentCulture
        End If
        Try
            Return CultureInfo.GetCultureInfo(name)
        Catch ex As CultureNotFoundException
            Return CultureInfo.CurrentCulture
        End Try
    End Function

    ''' <summary>
    ''' Looks in the current working directory, not beside the assembly, for a config named after
    ''' the assembly file, e.g. tool.exe.config.
    ''' </summary>
    Friend Shared Function GetLocalConfigurationFileName() As String
        Return IO.Path.Combine(
                              Environment.CurrentDirectory,
                              System.IO.Path.GetFileName(
                                  Assembly.GetExecutingAssembly.Location) & ".config")
    End Function

    Friend Shared Function GetConfigurationFileName() As String
        ' Location is the path of the loaded assembly, so the result sits next to it.
        Return System.Reflection.Assembly.GetExecutingAssembly.Location & ".config"
    End Function

    Friend Shared Function GetUserConfigurationFileName(ByVal appRoot As String) As String
        Dim s As String
        ' appRoot is joined with no separator after it, so it supplies its own: "Tool\" gives
        ' ...\Tool\tool.exe.config, while "Tool" gives ...\Tooltool.exe.config.
        s = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) &
            "\" &
            appRoot &
            System.IO.Path.GetFileName(
                Assembly.GetExecutingAssembly.Location) & ".config"
        Return s
    End Function

End Class
