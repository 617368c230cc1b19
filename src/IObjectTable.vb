' Read-only grid of values addressed by row and column, with first and last indexes for each
' dimension.
Option Strict On

Public Interface IObjectTable
  ReadOnly Property FirstColumn As Integer
  ReadOnly Property LastColumn As Integer
  ReadOnly Property FirstRow As Integer
  ReadOnly Property LastRow As Integer
  Function GetValue(ByVal row As Integer, ByVal column As Integer) As Object
End Interface
