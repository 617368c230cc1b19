''' <summary>
''' Builds a script of procedure or SQL-code calls, one per row, by handing each insert, update and
''' delete to the command object passed for that operation. Each call first counts the command, so
''' the base builder can insert group terminators, and then appends the text that command returns.
''' InverseArray lives on the command objects, not here, and GroupSize maps directly onto
''' BaseGroupSize.
''' </summary>
Public Class DbQueryBuilderProcedures
    Inherits gsqlcmd.DbQueryBuilderBase
    Implements gsqlcmd.IDbQueryBuilder

    Private InsertCommand As gsqlcmd.IDbQueryBuilderTableProcedure
    Private UpdateCommand As gsqlcmd.IDbQueryBuilderTableProcedure
    Private DeleteCommand As gsqlcmd.IDbQueryBuilderTableProcedure

    Public Property InverseArray As Boolean Implements gsqlcmd.IDbQueryBuilder.InverseArray
        Get
            ' The orientation is read from the first non-null command, checked in the order
            ' insert, update, delete. If all three are Nothing, the getter returns False and the
            ' setter stores nothing.
            If Me.InsertCommand IsNot Nothing Then Return Me.InsertCommand.InverseArray
            If Me.UpdateCommand IsNot Nothing Then Return Me.UpdateCommand.InverseArray
            If Me.DeleteCommand IsNot Nothing Then Return Me.DeleteCommand.InverseArray
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Me.InsertCommand IsNot Nothing Then Me.InsertCommand.InverseArray = value
            If Me.UpdateCommand IsNot Nothing Then Me.UpdateCommand.InverseArray = value
            If Me.DeleteCommand IsNot Nothing Then Me.DeleteCommand.InverseArray = value
        End Set
    End Property


    Public Sub New(ByVal server As DbServer, ByVal insertProcedure As IDbQueryBuilderTableProcedure,
    ByVal updateProcedure As IDbQueryBuilderTableProcedure, ByVal deleteProcedure As IDbQueryBuilderTableProcedure)
        MyBase.New(server)
        Me.InsertCommand = insertProcedure
        Me.UpdateCommand = updateProcedure
        Me.DeleteCommand = deleteProcedure
    End Sub

    '=====================================================================================================

    Public Property GroupSize() As Integer Implements gsqlcmd.IDbQueryBuilder.GroupSize
        Get
            Return MyBase.BaseGroupSize
        End Get
        Set(ByVal value As Integer)
            MyBase.BaseGroupSize = value
        End Set
    End Property

    Public Shadows Function Query() As String Implements gsqlcmd.IDbQueryBuilder.Query
        Return MyBase.Query()
    End Function

    Public ReadOnly Property BatchCommands() As System.Collections.Generic.IList(Of gsqlcmd.DbBatchCommand) Implements gsqlcmd.IDbQueryBuilder.BatchCommands
        Get
            Return Nothing
        End Get
    End Property

    Public Shadows Function HasData() As Boolean Implements gsqlcmd.IDbQueryBuilder.HasData
        Return MyBase.HasData()
    End Function

    '=====================================================================================================

    Public Sub InsertQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer) Implements gsqlcmd.IDbQueryBuilder.InsertQuery
        ' Counting comes before appending so that any group terminator lands before this command's
        ' text. InsertCommand must be non-null for this call, as must the matching command in the
        ' update and delete methods.
        MyBase.IncrementCommandCount()
        MyBase.TotalQuery.Append(Me.InsertCommand.Query(tableData, tableRow))
    End Sub

    Public Sub UpdateQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer) Implements gsqlcmd.IDbQueryBuilder.UpdateQuery
        UpdateQuery(tableData, tableRow, Nothing, 0)
    End Sub

    Public Sub UpdateQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer, ByVal loadedData(,) As Object, ByVal loadedRow As Integer) Implements gsqlcmd.IDbQueryBuilder.UpdateQuery
        MyBase.IncrementCommandCount()
        ' loadedData and loadedRow are not used here: the update command is built from the table
        ' row alone, so both overloads produce the same text.
        MyBase.TotalQuery.Append(Me.UpdateCommand.Query(tableData, tableRow))
    End Sub

    Public Sub DeleteQuery(ByVal loadedData(,) As Object, ByVal loadedRow As Integer) Implements gsqlcmd.IDbQueryBuilder.DeleteQuery
        MyBase.IncrementCommandCount()
        ' The delete command reads its bound columns from loadedData at loadedRow, using its own
        ' InverseArray setting.
        MyBase.TotalQuery.Append(Me.DeleteCommand.Query(loadedData, loadedRow))
    End Sub

End Class
