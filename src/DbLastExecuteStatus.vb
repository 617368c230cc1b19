''' <summary>
''' Holds the status and message of the last execution in shared fields for the whole process. Only
''' code in the same assembly can set them. The status starts as NotInitialized, and the private
''' constructor prevents instances.
''' </summary>
Public NotInheritable Class DbLastExecuteStatus
    Private Shared _LastMessage As String
    Private Shared _LastStatus As DbExecuteStatus = DbExecuteStatus.NotInitialized

    Private Sub New()

    End Sub

    Public Shared Property LastStatus As DbExecuteStatus
        Get
            Return _LastStatus
        End Get
        Friend Set(value As DbExecuteStatus)
            _LastStatus = value
        End Set
    End Property

    Public Shared Property LastMessage As String
        Get
            Return _LastMessage
        End Get
        Friend Set(value As String)
            _LastMessage = value
        End Set
    End Property


End Class
