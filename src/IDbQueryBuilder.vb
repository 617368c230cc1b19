' Builds data-change queries from rows of two-dimensional arrays: inserts from edited rows,
' updates from edited rows (optionally with matching loaded rows), and deletes from loaded rows.
' The row methods are Subs and return nothing, so their results surface only through HasData,
' Query and BatchCommands. InverseArray and GroupSize are settable options.
Option Strict On
Option Explicit On
Imports System
Imports System.Collections
Imports System.Collections.Generic

Public Interface IDbQueryBuilder
  Sub InsertQuery(ByVal tableData As Object(,), ByVal tableRow As Integer)
  Sub UpdateQuery(ByVal tableData As Object(,), ByVal tableRow As Integer)
  Sub UpdateQuery(ByVal tableData As Object(,), ByVal tableRow As Integer, ByVal loadedData As Object(,), ByVal loadedRow As Integer)
  Sub DeleteQuery(ByVal loadedData As Object(,), ByVal loadedRow As Integer)
  Function HasData() As Boolean
  Function Query() As String
  ReadOnly Property BatchCommands As IList(Of DbBatchCommand)
  Property InverseArray As Boolean
  Property GroupSize As Integer
End Interface
