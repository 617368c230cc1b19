Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Splits the command line into positional parameters and /name, /name:value or /name=value
''' options. An option sets the public property of the same name, ignoring case; one that names
''' no property is kept in UnknownOptions. Also holds the file and console helpers.
''' </summary>
Friend Class CommandLine

    Private _Parameters As New List(Of String)
    Private _UnknownOptions As New List(Of String)
    Private _ArgumentCount As Integer

    ''' <summary>The executable, the mode and the other positional arguments, in order.</summary>
    Friend ReadOnly Property Parameters As IList(Of String)
        Get
            Return _Parameters
        End Get
    End Property

    Friend ReadOnly Property UnknownOptions As IList(Of String)
        Get
            Return _UnknownOptions
        End Get
    End Property

    ''' <summary>Nothing past the last parameter.</summary>
    Default Friend ReadOnly Property Item(ByVal index As Integer) As String
        Get
            If index < 0 OrElse index >= _Parameters.Count Then Return Nothing
            Return _Parameters(index)
        End Get
    End Property

    ''' <summary>
    ''' The parameters with the executable; options count too when no parameter is given, so 1
    ''' means no arguments at all.
    ''' </summary>
    Friend ReadOnly Property Count As Integer
        Get
            If _Parameters.Count <= 1 Then Return _ArgumentCount
            Return _Parameters.Count
        End Get
    End Property

    Friend ReadOnly Property MinParameterCount As Integer
        Get
            Dim attribute As ParameterCountAttribute = GetParameterCount()
            Return If(attribute Is Nothing, 0, attribute.Min)
        End Get
    End Property

    Friend ReadOnly Property MaxParameterCount As Integer
        Get
            Dim attribute As ParameterCountAttribute = GetParameterCount()
            Return If(attribute Is Nothing, 0, attribute.Max)
        End Get
    End Property

    ''' <summary>The ParameterCount attribute of the current value of the Mode property.</summary>
    Private Function GetParameterCount() As ParameterCountAttribute
        Dim modeProperty As PropertyInfo = Me.GetType().GetProperty("Mode")
        If modeProperty Is Nothing Then Return Nothing
        Dim mode As Object = modeProperty.GetValue(Me, Nothing)
        Dim field As FieldInfo = mode.GetType().GetField(mode.ToString())
        If field Is Nothing Then Return Nothing
        Return DirectCast(Attribute.GetCustomAttribute(field, GetType(ParameterCountAttribute)), ParameterCountAttribute)
    End Function

    ''' <summary>
    ''' args(0) is the executable and args(1) the mode, which sets the Mode property when it
    ''' names one of its values.
    ''' </summary>
    Protected Sub ParseCommandLine(ByVal args() As String)
        _Parameters.Clear()
        _UnknownOptions.Clear()
        If args Is Nothing Then Return
        _ArgumentCount = args.Length
        For Each arg As String In args
            If IsOption(arg) Then
                SetOption(arg.Substring(1))
            Else
                _Parameters.Add(arg)
            End If
        Next

        Dim modeProperty As PropertyInfo = Me.GetType().GetProperty("Mode")
        If modeProperty IsNot Nothing AndAlso Item(1) IsNot Nothing Then
            For Each name As String In [Enum].GetNames(modeProperty.PropertyType)
                If String.Equals(name, Item(1), StringComparison.OrdinalIgnoreCase) Then
                    modeProperty.SetValue(Me, [Enum].Parse(modeProperty.PropertyType, name), Nothing)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' An option starts with a slash and its name holds no path characters, so a path such as
    ''' /tmp/data.csv stays a parameter.
    ''' </summary>
    Private Shared Function IsOption(ByVal arg As String) As Boolean
        If String.IsNullOrEmpty(arg) OrElse arg.Length < 2 OrElse arg(0) <> "/"c Then Return False
        Dim name As String = arg.Substring(1).Split(":"c, "="c)(0)
        Return name.IndexOfAny(New Char() {"/"c, "\"c, "."c}) < 0
    End Function

    Private Sub SetOption(ByVal text As String)
        Dim separator As Integer = text.IndexOfAny(New Char() {":"c, "="c})
        Dim name As String = If(separator < 0, text, text.Substring(0, separator))
        Dim value As String = If(separator < 0, Nothing, text.Substring(separator + 1))

        Dim optionProperty As PropertyInfo = Me.GetType().GetProperty(name,
            BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        If optionProperty Is Nothing OrElse Not optionProperty.CanWrite OrElse optionProperty.GetIndexParameters().Length > 0 Then
            _UnknownOptions.Add(text)
            Return
        End If

        If optionProperty.PropertyType Is GetType(Boolean) Then
            optionProperty.SetValue(Me, If(value Is Nothing, True, Convert.ToBoolean(value, CultureInfo.InvariantCulture)), Nothing)
        Else
            optionProperty.SetValue(Me, Convert.ChangeType(If(value, ""), optionProperty.PropertyType, CultureInfo.InvariantCulture), Nothing)
        End If
    End Sub

#Region "Files and console"

    Friend Shared Function ReadAllText(ByVal fileName As String, ByVal encoding As Encoding) As String
        If encoding Is Nothing Then encoding = DetectFileEncoding(fileName, Encoding.Default)
        Return File.ReadAllText(fileName, encoding)
    End Function

    Friend Shared Function ReadAllLines(ByVal fileName As String, ByVal encoding As Encoding) As String()
        If encoding Is Nothing Then encoding = DetectFileEncoding(fileName, Encoding.Default)
        Return File.ReadAllLines(fileName, encoding)
    End Function

    ''' <summary>An empty file name writes to the console in the given encoding.</summary>
    Friend Shared Sub WriteAllText(ByVal fileName As String, ByVal text As String, ByVal encoding As Encoding)
        If encoding Is Nothing Then encoding = Encoding.Default
        If String.IsNullOrEmpty(fileName) Then
            WriteConsole(text, encoding)
        Else
            File.WriteAllText(fileName, text, encoding)
        End If
    End Sub

    Friend Shared Sub AppendAllText(ByVal fileName As String, ByVal text As String, ByVal encoding As Encoding)
        If encoding Is Nothing Then encoding = Encoding.Default
        If String.IsNullOrEmpty(fileName) Then
            WriteConsole(text, encoding)
        Else
            File.AppendAllText(fileName, text, encoding)
        End If
    End Sub

    Private Shared Sub WriteConsole(ByVal text As String, ByVal encoding As Encoding)
        If String.IsNullOrEmpty(text) Then Return
        Console.Out.Flush()
        Dim bytes As Byte() = encoding.GetBytes(text)
        Using output As Stream = Console.OpenStandardOutput()
            output.Write(bytes, 0, bytes.Length)
            output.Flush()
        End Using
    End Sub

    ''' <summary>The encoding of the file's byte-order mark, else defaultEncoding.</summary>
    Friend Shared Function DetectFileEncoding(ByVal fileName As String, ByVal defaultEncoding As Encoding) As Encoding
        Dim bom(3) As Byte
        Dim length As Integer
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            length = stream.Read(bom, 0, 4)
        End Using
        If length >= 3 AndAlso bom(0) = &HEF AndAlso bom(1) = &HBB AndAlso bom(2) = &HBF Then Return New UTF8Encoding(True)
        If length >= 4 AndAlso bom(0) = &HFF AndAlso bom(1) = &HFE AndAlso bom(2) = 0 AndAlso bom(3) = 0 Then Return Encoding.UTF32
        If length >= 2 AndAlso bom(0) = &HFF AndAlso bom(1) = &HFE Then Return Encoding.Unicode
        If length >= 2 AndAlso bom(0) = &HFE AndAlso bom(1) = &HFF Then Return Encoding.BigEndianUnicode
        Return defaultEncoding
    End Function

#End Region

#Region "Processes and help"

    Friend Shared Sub StartProcess(ByVal fileName As String, ByVal arguments As String)
        Dim startInfo As New ProcessStartInfo(fileName)
        If arguments IsNot Nothing Then startInfo.Arguments = arguments
        Process.Start(startInfo)
    End Sub

    ''' <summary>
    ''' The help file named baseName.chm in the folder of the culture, of its parent culture or
    ''' in the folder itself; Nothing when there is none.
    ''' </summary>
    Friend Shared Function FindHelpFile(ByVal folder As String, ByVal baseName As String, ByVal culture As CultureInfo) As String
        Dim fileName As String = baseName & ".chm"
        Dim culturesFolders As New List(Of String)
        If culture IsNot Nothing AndAlso Not String.IsNullOrEmpty(culture.Name) Then
            culturesFolders.Add(Path.Combine(folder, culture.Name))
            If culture.Parent IsNot Nothing AndAlso Not String.IsNullOrEmpty(culture.Parent.Name) Then
                culturesFolders.Add(Path.Combine(folder, culture.Parent.Name))
            End If
        End If
        culturesFolders.Add(folder)
        For Each candidate As String In culturesFolders
            Dim path As String = IO.Path.Combine(candidate, fileName)
            If File.Exists(path) Then Return path
        Next
        Return Nothing
    End Function

#End Region

End Class
