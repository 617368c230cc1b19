Imports System.Text

' C07_S05_20090503
' http://social.msdn.microsoft.com/forums/en-US/vsto/thread/c7597a6f-d941-4d82-84fa-4ce2fee2a332/

Public Class DbInfoMessageEventArgs
    Inherits EventArgs

    Private _Message As String

    ''' <summary>
    ''' Gets the full text of the error messages that are
    ''' sent from the data source.
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the class.
    ''' </summary>
    Public Sub New(ByVal message As String)
        _Message = message
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the class.
    ''' </summary>
    Public Sub New(ByVal eventArgs As System.EventArgs)
        ' With no event args, Message stays Nothing.
        If eventArgs Is Nothing Then Exit Sub

        ' A missing member or a bad argument leaves Message as Nothing instead of failing the
        ' event.
        Try
            ' Provider types are matched by name and read with CallByName, so no provider
            ' assembly is referenced.
            Select Case eventArgs.GetType().ToString()
                Case "MySql.Data.MySqlClient.MySqlInfoMessageEventArgs"
                    ' When multiple error messages were sent from the data source, this represents
                    ' the last message.

                    Dim errors As Object() = DirectCast(CallByName(eventArgs, "errors", CallType.Get), Object())
                    Dim sb As StringBuilder = New StringBuilder()

                    ' Every error is kept, one per line. An empty array gives an empty string.
                    For i = 0 To errors.Length - 1
                        sb.AppendLine(CStr(CallByName(errors(i), "Message", CallType.Get)))
                    Next

                    _Message = sb.ToString()
                Case "Npgsql.NpgsqlNoticeEventArgs"
                    Dim notice As Object = CallByName(eventArgs, "Notice", CallType.Get)

                    If notice Is Nothing Then
                        Exit Sub
                    Else
                        ' Npgsql 4 and later name the text MessageText.
                        _Message = CStr(CallByName(notice, If(notice.GetType().GetProperty("MessageText") Is Nothing, "Message", "MessageText"), CallType.Get))
                    End If
                ' The SqlClient, OleDb and ODBC info-message args all expose a Message
                ' property.
                Case Else
                    _Message = CStr(CallByName(eventArgs, "Message", CallType.Get))
            End Select
        Catch ex As ArgumentException
        Catch ex As MissingMemberException
            ' Object does not have a member named memberName, or it is not an accessible member.
        End Try
    End Sub

End Class
