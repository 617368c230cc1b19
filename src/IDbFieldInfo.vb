' Adds column attributes to the base field description: default value, and nullable, identity,
' computed and primary-key flags, all as Strings.
Option Strict On
Option Explicit On
Public Interface IDbFieldInfo
  Inherits IDbFieldBaseInfo
  '' Properties.
  Property ColumnDefault As String
  Property IsNullable As String
  Property IsIdentity As String
  Property IsComputed As String
  Property IsPrimaryKey As String
End Interface
