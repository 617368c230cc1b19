' Shared helpers for paging through URLs. GetNextPageUrl finds a page-size parameter and a start
' parameter after the "?", adds the size to the start, and returns the URL with the new start
' value. It returns Nothing when there is no query string, when either parameter is missing, or
' when a value is not an integer. The private constructor stops instances from being created.
Option Strict On
Option Explicit On
Imports System.Globalization

Public NotInheritable Class Utilities
  Private Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' Values are tried in array order and the first one found wins, even if a later value occurs
  ''' earlier in the string; matching ignores case.
  ''' </summary>
  Private Shared Function GetIndexOfAny(ByVal s As String, ByVal values() As String, ByVal startIndex As Integer) As Integer
    Dim i, j As Integer
    For i = 0 To values.Length - 1
      j = s.IndexOf(values(i), startIndex, StringComparison.OrdinalIgnoreCase)
      If j >= 0 Then Return j
    Next
    Return -1
  End Function
  Public Shared Function GetNextPageUrl(ByVal url As String) As String
    If String.IsNullOrEmpty(url) Then Return Nothing
    Dim i As Integer = url.IndexOf("?"c)
    If i < 0 Then Return Nothing
    ' Both searches begin at the "?", so text in the path is not matched.
    Dim limitIndex As Integer = GetIndexOfAny(url, New String() {"$limit=", "$top=", "max-results=", "toIndex="}, i)
    If limitIndex < 0 Then Return Nothing
    Dim startIndex As Integer = GetIndexOfAny(url, New String() {"$start=", "$offset=", "$skip=", "start-index=", "fromIndex="}, i)
    If startIndex < 0 Then Return Nothing
    Dim limitValue As Integer
    Dim startValue As Integer
    Dim equalsIndex As Integer = url.IndexOf("="c, limitIndex)
    Dim endIndex As Integer = url.IndexOf("&"c, equalsIndex)
    If endIndex = -1 Then endIndex = url.Length
    limitValue = 0
    If Not Integer.TryParse(url.Substring(equalsIndex + 1, endIndex - equalsIndex - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, limitValue) Then Return Nothing
    equalsIndex = url.IndexOf("="c, startIndex)
    endIndex = url.IndexOf("&"c, equalsIndex)
    If endIndex = -1 Then endIndex = url.Length
    startValue = 0
    If Not Integer.TryParse(url.Substring(equalsIndex + 1, endIndex - equalsIndex - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, startValue) Then Return Nothing
    ' For example, "...?$top=50&$skip=100" gives "$skip=150", and the limit text is left
    ' unchanged.
    startValue += limitValue
    ' Only the start value's text is replaced, because equalsIndex and endIndex still bound it here.
    Return url.Remove(equalsIndex + 1, endIndex - equalsIndex - 1).Insert(equalsIndex + 1, startValue.ToString("G", CultureInfo.InvariantCulture))
  End Function
End Class
