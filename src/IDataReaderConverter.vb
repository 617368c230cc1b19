' Declares a converter that takes an IDataReader and exposes its output as a String Result.
Option Strict On
Option Explicit On

Friend Interface IDataReaderConverter
  Sub ConvertDataReader(reader As IDataReader)
  Property Result As String
End Interface
