Option Strict On
Option Explicit On

''' <summary>
''' Every property is read-write, holding a field's name, type text and three Boolean flags.
''' </summary>
Public Interface IDbCreateTableFieldInfo
  Property FieldName As String
  Property DataType As String
  ' Properties.
  Property IsPrimaryKey As Boolean
  Property IsIdentity As Boolean
  Property IsRowGuidCol As Boolean
End Interface
