' Describes one field of a database object, with every attribute held as a String: position, name,
' type, length, precision, scale and parameter mode. It also holds translated labels and the
' schema, name and code of a value query, whose type is read-only. SetValues takes a list of
' string-keyed object pairs.
Option Strict On
Option Explicit On

Public Interface IDbFieldBaseInfo
  Property OrdinalPosition As String
  Property Name As String
  Property DataType As String
  Property MaxLength As String
  Property Precision As String
  Property Scale As String
  Property ParameterMode As String
  ' Properties for value lists.
  Property TranslatedName As String
  Property TranslatedDescription As String
  ReadOnly Property ValueQueryType As DbObjectType
  Property ValueQuerySchema As String
  Property ValueQueryName As String
  Property ValueQueryCode As String
  Property HasValueNames As Boolean

  Sub SetValues(ByVal values As IList(Of KeyValuePair(Of String, Object)))
End Interface
