Option Strict On
Option Explicit On

''' <summary>
''' One row of a query list, as made by DbObjectFactoryDefault.CreateQueryListInfo.
''' </summary>
Public Class DbQueryListInfo
    Implements IDbQueryListInfo

    Public Property ObjectSchema As String Implements IDbQueryListInfo.ObjectSchema
    Public Property ObjectName As String Implements IDbQueryListInfo.ObjectName
    Public Property QueryObject As String Implements IDbQueryListInfo.QueryObject
    Public Property TranslatedName As String Implements IDbQueryListInfo.TranslatedName
    Public Property Version As String Implements IDbQueryListInfo.Version
End Class
