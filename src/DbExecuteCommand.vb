''' <summary>
''' One command of a parsed script. An internal command, such as a print line, is not sent to
''' the server: its text is handed to the info message handler.
''' </summary>
Public Class DbExecuteCommand

    Friend Sub New(ByVal commandText As String, ByVal isInternal As Boolean, ByVal isNonQuery As Boolean)
        Me.CommandText = commandText
        Me.IsInternal = isInternal
        Me.IsNonQuery = isNonQuery
    End Sub

    Public ReadOnly Property CommandText As String
    Public ReadOnly Property IsInternal As Boolean
    Public ReadOnly Property IsNonQuery As Boolean
End Class
