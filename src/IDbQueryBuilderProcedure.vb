' Builds a query string for a procedure from values keyed by name.
Option Strict On
Option Explicit On
Imports System
Imports System.Collections
Imports System.Collections.Generic

Public Interface IDbQueryBuilderProcedure
  Function Query(ByVal values As IDictionary(Of String, Object)) As String
End Interface
