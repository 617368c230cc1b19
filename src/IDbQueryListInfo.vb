' Describes one query list entry: schema, name, query object, translated name and version.
Option Strict On
Option Explicit On

Public Interface IDbQueryListInfo
  Property ObjectSchema As String
  Property ObjectName As String
  Property QueryObject As String
  Property TranslatedName As String
  Property Version As String
End Interface
