' Describes a database object: its schema, name, code, read-only type and translated type, plus
' the insert, update and delete procedures and their type. It also holds translated labels.
' CopyFromObjectInfo takes another description to copy from.
Option Strict On
Option Explicit On

Public Interface IDbObjectInfo
  Property ObjectSchema As String
  Property ObjectName As String
  Property ObjectCode As String
  ReadOnly Property ObjectType As DbObjectType
  ReadOnly Property TranslatedType As String
  Property InsertProcedure As String
  Property UpdateProcedure As String
  Property DeleteProcedure As String
  Property EditProcedureType As String
  ' Translated fields.
  Property TranslatedName As String
  Property TranslatedDescription As String
  Property TranslatedComment As String

  Sub CopyFromObjectInfo(ByVal objectInfo As IDbObjectInfo)
End Interface
