''' <summary>
''' Callback signature that handles an IDataReader and may update a caller context passed ByRef.
''' </summary>
Public Delegate Sub DbDataReaderProcessor(Of T)(ByVal dataReader As IDataReader, ByRef context As T)
