Option Strict On
Option Explicit On
Imports System

Public Interface IDbQueryBuilderField
  ''' <summary>
  ''' Both parameter flags are read-only. Only SkipSelect can be changed by callers.
  ''' </summary>
  ReadOnly Property IsContextParameter As Boolean
  ReadOnly Property IsOutputParameter As Boolean
  Property SkipSelect As Boolean
End Interface
