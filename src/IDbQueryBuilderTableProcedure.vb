' Builds a query string from one row of a two-dimensional array.
Option Strict On
Option Explicit On
Imports System

Public Interface IDbQueryBuilderTableProcedure
  Property InverseArray As Boolean
  Function Query(ByVal data As Object(,), ByVal row As Integer) As String
End Interface
