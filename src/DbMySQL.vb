''' <summary>
''' MySQL helpers.
''' </summary>
Friend NotInheritable Class DbMySQL

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Turns the param_list text of a MySQL routine into a parameter rowset.
    ''' </summary>
    Friend Shared Function ParamListParser(ByVal schema As String, ByVal name As String, ByVal paramList As String) As String
        Throw New NotImplementedException()
    End Function
End Class
