' Holds the shared SQL text and command count for the query builders. A subclass calls
' IncrementCommandCount and then appends one command to TotalQuery. Commands are split into groups
' by the server's group terminator. Query finishes the script, adding the identity-insert wrapper
' when a subclass has set HasInsertIdentity.
Imports System.Globalization

Public Class DbQueryBuilderBase

    Protected Property Server As DbServer
    Protected Property QueryObject As String

    Protected Property TotalCount As Integer
    Protected Property TotalQuery As New System.Text.StringBuilder
    Protected Property HasInsertIdentity As Boolean


    Public Sub New(ByVal server As DbServer)
        Me.Server = server
    End Sub


    Public Function Query() As String
        If Me.TotalQuery.Length = 0 Then Return String.Empty
        If Me.HasInsertIdentity AndAlso Not String.IsNullOrEmpty(Me.QueryObject) Then
            Me.TotalQuery.Insert(0, String.Format(CultureInfo.InvariantCulture, Me.Server.InsertIdentityOnFormat, Me.QueryObject))
            Me.TotalQuery.Append(String.Format(CultureInfo.InvariantCulture, Me.Server.InsertIdentityOffFormat, Me.QueryObject))
        End If
        Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
        Return Me.Server.QueryPreamble & Me.TotalQuery.ToString
    End Function


    Public Function HasData() As Boolean
        Return Me.TotalQuery.Length > 0
    End Function

    '============================================================================================================================

    Protected Friend Property BaseGroupSize As Integer = 1000

    Public Sub IncrementCommandCount()
        Me.TotalCount += 1
        If Me.BaseGroupSize = 1 AndAlso Me.TotalCount > 1 Then
            Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
        ElseIf Me.BaseGroupSize > 0 AndAlso (Me.TotalCount Mod Me.BaseGroupSize) = 1 AndAlso Me.TotalCount > 1 Then
            Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
        End If
    End Sub

End Class
