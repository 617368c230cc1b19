' Read-only view of one column for query building: its name, type details, and key, identity,
' nullability and computed flags. It also says whether the column is a context or output
' parameter. Only SkipSelect can be set.
Option Strict On
Option Explicit On
Imports System

Public Interface IDbQueryBuilderField
  ReadOnly Property IsContextParameter As Boolean
  ReadOnly Property IsOutputParameter As Boolean
  Property SkipSelect As Boolean
  ReadOnly Property Name As String
  ReadOnly Property DataType As String
  ReadOnly Property MaxLength As String
  ReadOnly Property DataTypeProperties As DbDataTypeProperties
  ReadOnly Property IsPrimaryKey As Boolean
  ReadOnly Property IsIdentity As Boolean
  ReadOnly Property IsNullable As Boolean
  ReadOnly Property IsComputed As Boolean
End Interface
