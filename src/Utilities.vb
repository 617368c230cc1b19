Option Strict On
Option Explicit On
Imports System.Globalization

Public NotInheritable Class Utilities
  Private Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' Returns the match for the first listed value found, not the earliest position. Matching
  ''' ignores case.
  ''' </summary>
  Private Shared Function GetIndexOfAny(ByVal s As String, ByVal values() As String, ByVal startIndex As Integer) As Integer
    Dim i, j As Integer
    For i = 0 To values.Length - 1
      j = s.IndexOf(values(i), startIndex, StringComparison.OrdinalIgnoreCase)
      If j >= 0 Then Return j
    Next
    Return -1
  End Function
  ''' <summary>
  ''' Advances the start parameter by the limit. For example, "?$top=100&amp;$skip=200" becomes
  ''' "?$top=100&amp;$skip=300". Returns Nothing when the query string, either parameter or an
  ''' integer value is absent.
  ''' </summary>
  Public Shared Function GetNextPageUrl(ByVal url As String) As String
    If String.IsNullOrEmpty(url) Then Return Nothing
    Dim i As Integer = url.IndexOf("?"c)
    If i < 0 Then Return Nothing
    Dim limitId As Integer = GetIndexOfAny(url, New String() {"$limit=", "$top=", "max-results=", "toIndex="}, i)
    If limitId < 0 Then Return Nothing
    Dim startId As Integer = GetIndexOfAny(url, New String() {"$start=", "$offset=", "$skip=", "start-index=", "fromIndex="}, i)
    If startId < 0 Then Return Nothing
    Dim limitValue As Integer
    Dim startValue As Integer
    Dim index1 As Integer = url.IndexOf("="c, limitId)
    Dim index2 As Integer = url.IndexOf("&"c, index1)
    If index2 = -1 Then index2 = url.Length
    limitValue = 0
    If Not Integer.TryParse(url.Substring(index1 + 1, index2 - index1 - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, limitValue) Then Return Nothing
    index1 = url.IndexOf("="c, startId)
    index2 = url.IndexOf("&"c, index1)
    If index2 = -1 Then index2 = url.Length
    startValue = 0
    If Not Integer.TryParse(url.Substring(index1 + 1, index2 - index1 - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, startValue) Then Return Nothing
    startValue += limitValue
    ' Only the start value's text is replaced, because index1 and index2 still bound it here.
    Return url.Remove(index1 + 1, index2 - index1 - 1).Insert(index1 + 1, startValue.ToString("G", CultureInfo.InvariantCulture))
  End Function
End Class
