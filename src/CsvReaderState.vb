''' <summary>
''' Positions reported while stepping through CSV text, from file start through rows and columns to
''' file end.
''' </summary>
Public Enum CsvReaderState
  FileStart
  RowStart
  ColumnStart
  ColumnEnd
  RowEnd
  FileEnd
End Enum
