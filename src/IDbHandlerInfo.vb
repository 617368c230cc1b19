' Describes a handler bound to an event on a database object or column. It holds where the handler
' lives, its code and read-only type, the target sheet, translated labels, menu order and edit
' parameters.
Option Strict On
Option Explicit On

Public Interface IDbHandlerInfo
  Property ObjectSchema As String
  Property ObjectName As String
  Property ColumnName As String
  Property EventName As String
  Property HandlerSchema As String
  Property HandlerName As String
  Property HandlerCode As String
  ReadOnly Property HandlerType As DbObjectType
  Property TargetSheet As String
  ' Translated fields.
  Property TranslatedHandlerName As String
  Property TranslatedHandlerDescription As String
  Property TranslatedHandlerComment As String
  Property MenuOrder As String
  Property EditParameters As String
End Interface
