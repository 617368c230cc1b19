' Renders every result set of an IDataReader as a markup table and appends it to Result.
' ConvertDataReader walks the result sets and hands each one to ConvertDataReaderToHtmlTable. That
' method builds the start and end tags for each column once, writes an optional header row and
' row-number column, and formats each value by its runtime type using the format properties.
' Strings and generic values are escaped, while dates, times, GUIDs and byte arrays are formatted
' directly. Two shared helpers put the generated text into a page template and rewrite a meta
' charset.
Imports System.Globalization
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions


Public Class DataReaderToXmlConverter
    Implements IDataReaderConverter

    ''' <summary>
    ''' TableTag and RowTag are used in both modes, while CellTag is used only when IsHtml is True.
    ''' </summary>
    Public Sub New()
        Me.IsHtml = True
        Me.TableTag = "table"
        Me.RowTag = "tr"
        Me.CellTag = "td"
    End Sub

    Public Property IsHtml() As Boolean

    Public Property TableTag() As String

    Public Property RowTag() As String

    Public Property CellTag() As String


    Private _DateTimeFormat As String = "G"
    Public Property DateTimeFormat() As String
        Get
            Return Me._DateTimeFormat
        End Get
        Set(ByVal value As String)
            ' The format is tried on the current time with the invariant culture. If that throws
            ' FormatException or ArgumentOutOfRangeException, the previous format is kept and no
            ' error reaches the caller.
            Try
                DateTime.Now.ToString(value, CultureInfo.InvariantCulture)
                Me._DateTimeFormat = value
            Catch ex As FormatException
            Catch ex As ArgumentOutOfRangeException
            End Try
        End Set
    End Property

    Private _DateFormat As String = String.Empty
    Public Property DateFormat() As String
        Get
            ' An unset or empty date format falls back to DateTimeFormat.
            If String.IsNullOrEmpty(Me._DateFormat) Then
                Return DateTimeFormat
            Else
                Return Me._DateFormat
            End If
        End Get
        Set(ByVal value As String)
            Me._DateFormat = value
        End Set
    End Property

    Private _TimeFormat As String = "HH\:mm\:ss"
    Public Property TimeFormat() As String
        Get
            Return Me._TimeFormat
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty string restores the default 24-hour format, whose escaped colons
            ' stay literal.
            If String.IsNullOrEmpty(value) Then
                Me._TimeFormat = "HH\:mm\:ss"
            Else
                Me._TimeFormat = value
            End If
        End Set
    End Property

    Public Property SkipRowNumber() As Boolean = True

    Public Property SkipHeaderOutput() As Boolean = False

    ''' <summary>
    ''' Each table is appended here, so output from earlier conversions by this instance stays in
    ''' front.
    ''' </summary>
    Public Property Result() As String Implements IDataReaderConverter.Result


    Public Sub ConvertDataReader(ByVal reader As IDataReader) Implements IDataReaderConverter.ConvertDataReader
        If reader Is Nothing Then
            Return
        End If
        ' The current result set is handled before NextResult advances, so each result set becomes
        ' its own table element.
        Do
            Me.ConvertDataReaderToHtmlTable(reader)
        Loop While reader.NextResult()
    End Sub


    Private Sub ConvertDataReaderToHtmlTable(ByVal reader As IDataReader)
        ' A result set with no columns adds nothing, not even an empty table.
        If reader Is Nothing OrElse reader.FieldCount = 0 Then
            Return
        End If
        Dim columnCount As Integer = reader.FieldCount
        Dim colStarts(columnCount - 1) As String
        Dim colEnds(columnCount - 1) As String
        If Me.IsHtml Then
            For c As Integer = 0 To columnCount - 1
                colStarts(c) = "<" & Me.CellTag & ">"
                colEnds(c) = "</" & Me.CellTag & ">"
            Next
        Else
            For c As Integer = 0 To columnCount - 1
                Dim colName As String = System.Xml.XmlConvert.EncodeLocalName(reader.GetName(c))
                ' In XML mode each value is wrapped in an element named after its column, with
                ' characters not allowed in a name encoded, so "a b" gives "a_x0020_b".
                colStarts(c) = "<" & colName & ">"
                colEnds(c) = "</" & colName & ">"
            Next
        End If

        Dim html As New StringBuilder()
        html.Append("<")
        html.Append(Me.TableTag)
        html.Append(">")
        html.AppendLine()

        ' The header row is written only in HTML mode. Its literal tr and th tags ignore RowTag
        ' and CellTag, and column names are escaped like cell text.
        If Me.IsHtml AndAlso Not Me.SkipHeaderOutput Then
            html.Append("<tr>")
            If Not Me.SkipRowNumber Then
                html.Append("<th>")
                html.Append("#")
                html.Append("</th>")
            End If
            For c As Integer = 0 To columnCount - 1
                colStarts(c) = "<" & Me.CellTag & ">"
                colEnds(c) = "</" & Me.CellTag & ">"
                html.Append("<th>")
                html.Append(SecurityElement.Escape(reader.GetName(c)))
                html.Append("</th>")
            Next
            html.Append("</tr>")
            html.AppendLine()
        End If

        ' This is the OLE automation base date; adding a TimeSpan to it lets DateTime formatting
        ' print the span.
        Dim ole As New DateTime(1899, 12, 30)
        Dim rowNumber As Integer = 0
        While reader.Read()
            rowNumber += 1
            html.Append("<")
            html.Append(Me.RowTag)
            html.Append(">")
            If Not Me.SkipRowNumber Then
                html.Append("<td>")
                html.Append(rowNumber)
                html.Append("</td>")
            End If
            For c As Integer = 0 To columnCount - 1
                Dim field As Object
                Dim colValue As String
                ' DBNull leaves colValue as Nothing, which StringBuilder ignores, so a null value
                ' gives an empty pair such as <td></td>.
                If Not reader.IsDBNull(c) Then
                    field = reader(c)
                    If field Is Nothing Then
                        colValue = Nothing
                    Else
                        ' The match is on the exact runtime type name, so any other type takes the
                        ' Case Else path.
                        Select Case field.GetType().ToString()
                            Case "System.DateTime"
                                Dim d As DateTime = field
                                colValue = d.ToString(Me.DateTimeFormat, CultureInfo.InvariantCulture)
                            Case "System.String"
                                colValue = SecurityElement.Escape(CStr(field))
                                ' The value is wrapped only when it has at least two line feeds.
                                ' For "a\nb\nc" the first and last indexes are 1 and 3; one line
                                ' feed gives equal indexes, and none gives -1 for both.
                                If colValue.IndexOf(ControlChars.Lf) <> colValue.LastIndexOf(ControlChars.Lf) Then
                                    colValue = "<pre>" & colValue & "</pre>"
                                End If
                            Case "System.TimeSpan"
                                ' With the default format, 1:30:05 prints as 01:30:05, but HH
                                ' shows only the hour of the day, so 25 hours prints as 01:00:00.
                                Dim d As DateTime = ole.Add(field)
                                colValue = d.ToString(Me.TimeFormat, CultureInfo.InvariantCulture)
                            Case "System.Guid"
                                Dim g As Guid = field
                                colValue = g.ToString()
                            Case "System.Byte[]"
                                ' Bytes 1 and 171 give 0x01AB, because BitConverter writes 01-AB
                                ' and the dashes are removed.
                                colValue = "0x" & BitConverter.ToString(CType(field, Byte())).Replace("-", "")
                            Case Else
                                colValue = SecurityElement.Escape(String.Format(CultureInfo.InvariantCulture, "{0}", field))
                        End Select
                    End If
                Else
                    If Me.IsHtml Then
                        colValue = Nothing
                    Else
                        colValue = Nothing
                    End If
                End If
                html.Append(colStarts(c))
                html.Append(colValue)
                html.Append(colEnds(c))
            Next

            html.Append("</")
            html.Append(Me.RowTag)
            html.Append(">")
            html.AppendLine()
        End While

        html.Append("</")
        html.Append(Me.TableTag)
        html.Append(">")
        html.AppendLine()

        Me.Result += html.ToString()
    End Sub


    ''' <summary>
    ''' With no template, the text is returned alone. Only the first {title}, matched
    ''' case-insensitively, is replaced, and an empty title just removes the token. The body goes at
    ''' the first placeholder (default {table}) with trailing whitespace trimmed. Without a
    ''' placeholder, it is inserted before the first &lt;/body&gt;, or appended when there is none.
    ''' </summary>
    Public Shared Function MakeHtml(ByVal [template] As String, ByVal title As String, ByVal placeHolder As String, ByVal text As String) As String
        If String.IsNullOrEmpty([template]) Then
            Return text
        End If
        Dim pos As Integer
        Dim s As String = [template]
        ' ------ TITLE -------
        pos = s.IndexOf("{title}", StringComparison.OrdinalIgnoreCase)
        If pos >= 0 Then
            s = s.Remove(pos, "{title}".Length)
            If Not String.IsNullOrEmpty(title) Then
                s = s.Insert(pos, title)
            End If
        End If

        ' ------ BODY CONTENT -------
        If String.IsNullOrEmpty(placeHolder) Then
            placeHolder = "{table}"
        End If
        pos = s.IndexOf(placeHolder, StringComparison.OrdinalIgnoreCase)
        If pos >= 0 Then
            s = s.Remove(pos, placeHolder.Length)
            If Not String.IsNullOrEmpty(text) Then
                s = s.Insert(pos, text.TrimEnd())
            End If
        ElseIf Not String.IsNullOrEmpty(text) Then
            pos = s.IndexOf("</body>", StringComparison.OrdinalIgnoreCase)
            If pos >= 0 Then
                s = s.Insert(pos, text)
            Else
                s = s & text
            End If
        End If
        Return s
    End Function


    Public Shared Function SetHtmlCharset(ByVal text As String, ByVal charset As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        ' In each meta tag, the value after charset= is replaced up to the next quote. So
        ' content="text/html; charset=iso-8859-1" takes the new charset, and the rest of the tag
        ' stays as it was.
        Return Regex.Replace(text, "(<meta [^<]*?charset=)([^""']+)", "$1" & charset)
    End Function

End Class
