' Turns text into a 2-D array and reports any next-page URL, both through ByRef arguments.
Option Strict On
Option Explicit On

Friend Interface IParser
  Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String)
  Sub GetNextUrl(ByVal text As String, ByRef nextUrl As String)
End Interface
