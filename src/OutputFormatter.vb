' Holds the options that shape query output: timeouts, transaction and trace flags, encodings,
' input and output separators, quoting, date and time formats, and HTML template settings. Most
' members are plain properties that the caller fills in. CommandValues parses the SqlParameters
' text only on first read and caches the dictionary, so SqlParameters and OutputEncoding must be
' set before that read; later changes to them are not picked up. ParseAddedData splits the Add
' text into name/value pairs and runs them through ArrayToCsvConverter to get one header line and
' one data line.
Imports System.Text
Class OutputFormatter
    Public Sub New()
    End Sub

    Public Property TraceEnabled As Boolean
    Public Property ConnectionTimeout As Integer = -1
    Public Property CommandTimeout As Integer = -1
    Public Property NoTransaction As Boolean

    Friend Property InputEncoding As Encoding
    Friend Property OutputEncoding As Encoding

    Public Property SqlParameters As String
    Public ReadOnly Property CommandValues As Dictionary(Of String, Object)
        Get
            ' The dictionary is built and parsed once. Keys ignore case, and a repeated key
            ' overwrites the earlier value, so "ID=1;id=2" leaves one entry with value 2.
            If _CommandValues Is Nothing Then
                _CommandValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ParseCommandValues(SqlParameters)
            End If
            Return _CommandValues
        End Get
    End Property
    Private _CommandValues As Dictionary(Of String, Object)
    Private Sub ParseCommandValues(ByVal values As String)
        _CommandValues.Clear()
        If String.IsNullOrEmpty(values) Then Exit Sub
        ' Empty pieces such as those from ";;" or a trailing ";" are dropped. Each entry is split
        ' at its first "=", so "a=b=c" gives key "a" with the text "b=c" expanded.
        Dim entries() As String = values.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To entries.Length - 1
            Dim index As Integer = entries(i).IndexOf("="c)
            ' A bare name such as "flag" and a name with nothing after "=" such as "name=" both
            ' map to Nothing.
            If index < 0 Then
                _CommandValues.Item(entries(i)) = Nothing
            ElseIf index = entries(i).Length - 1 Then
                _CommandValues.Item(entries(i).Substring(0, index)) = Nothing
            Else
                _CommandValues.Item(entries(i).Substring(0, index)) = CommandLineFunctions.GetExpandedParameterValue(entries(i).Substring(index + 1), Nothing, OutputEncoding)
            End If
        Next
    End Sub

#Region "Csv-file parsing parameters"
    Private _InputSeparator As String
    Public Property InputSeparator As String
        Get
            Return _InputSeparator
        End Get

        Set(value As String)
            ' The word "tab", in any letter case, becomes a real tab character; any other value,
            ' including Nothing, is stored unchanged.
            If String.Equals(value, "tab", StringComparison.OrdinalIgnoreCase) Then
                _InputSeparator = vbTab
            Else
                _InputSeparator = value
            End If
        End Set
    End Property
#End Region

#Region "General parameters"
    Friend Enum DataFormat
        Auto
        TXT
        CSV
        HTM
    End Enum
    Friend Property OutputFormat As DataFormat = DataFormat.Auto
    Public Property Append As Boolean = False
    Public Property Add As String
#End Region

#Region "DateTimeFormat"
    Public Property AddRowNum As Boolean = False
    Public Property DateTimeFormat As String
    Public Property DateFormat As String
    Public Property TimeFormat As String

#End Region

#Region "TXT-files parsing parameters"
    Private _OutputSeparator As String = ";"
    Public Property OutputSeparator As String
        Get
            Return _OutputSeparator
        End Get

        Set(value As String)
            If String.Equals(value, "tab", StringComparison.OrdinalIgnoreCase) Then
                _OutputSeparator = vbTab
            Else
                _OutputSeparator = value
            End If
        End Set
    End Property

    Public Property QuoteChar As String = """"
    Public Property EscapeChar As String = """"
    Public Property SkipHeaders As Boolean = False
#End Region

#Region "HTM-files parsing parameters"
    Public Property NoTemplate As Boolean
    Public Property Template As String
    Public Property Title As String
    Public Property PlaceHolder As String
#End Region

#Region "Helper functions"

    ''' <summary>
    ''' An empty Add leaves addHeader and addData as the caller passed them. Pairs are split on
    ''' OutputSeparator, not on ";", and each name/value pair becomes one row of a two-column array.
    ''' </summary>
    Friend Sub ParseAddedData(ByVal [add] As String, ByRef addHeader As String, ByRef addData As String)
        If String.IsNullOrEmpty([add]) Then Exit Sub
        Dim addedData() As String = [add].Split(New String() {OutputSeparator}, StringSplitOptions.RemoveEmptyEntries)
        Dim dataArray(addedData.Length - 1, 1) As Object
        For i As Integer = 0 To addedData.Length - 1
            Dim index As Integer = addedData(i).IndexOf("="c)
            If index < 0 Then
                dataArray(i, 0) = addedData(i)
            ElseIf index = addedData(i).Length - 1 Then
                dataArray(i, 0) = addedData(i).Substring(0, index)
            Else
                dataArray(i, 0) = addedData(i).Substring(0, index)
                dataArray(i, 1) = CommandLineFunctions.GetExpandedParameterValue(addedData(i).Substring(index + 1), Nothing, OutputEncoding)
            End If
        Next
        Dim converter As New ArrayToCsvConverter
        converter.DateTimeFormat = DateTimeFormat
        converter.Separator = OutputSeparator
        converter.AddRowNumber = False
        ' Line breaks are normalized to vbCrLf so the searches below find the break whatever
        ' Environment.NewLine is.
        Dim headerAndData As String = converter.ConvertTransposedArrayToCsv(dataArray, Nothing).Replace(Environment.NewLine, vbCrLf)
        ' Output is written only if a line break follows at least one character. The header is the
        ' text before the first break, and the data is everything after it (the +2 skips CR and
        ' LF) with trailing whitespace trimmed.
        If headerAndData.IndexOf(vbCrLf, StringComparison.Ordinal) > 0 Then
            addHeader = headerAndData.Substring(0, headerAndData.IndexOf(vbCrLf, StringComparison.Ordinal))
            addData = headerAndData.Substring(headerAndData.IndexOf(vbCrLf, StringComparison.Ordinal) + 2).TrimEnd()
        End If
    End Sub
#End Region

End Class
