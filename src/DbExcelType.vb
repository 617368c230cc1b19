''' <summary>
''' Value categories for database data types, including unknown, unsupported and null cases.
''' </summary>
Public Enum DbExcelType
  Unknown
  NotSupported
  NullType
  StringType
  IntegerType
  DoubleType
  BooleanType
  DateTimeType
  DateType
  TimeType
  DateTimeOffsetType
  GuidType
  VariantType
  RefCursor
  ImageType
End Enum
