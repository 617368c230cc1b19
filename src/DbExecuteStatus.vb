''' <summary>Represents an error during connection try.</summary>
Public Enum DbExecuteStatus
  ''' <summary>
  ''' NotInitialized is 0, the default, and Ok is 1. Reordering members changes numeric values and
  ''' the comment groups.
  ''' </summary>
  NotInitialized
  ' Execute success.
  Ok
  ' Database provider returned error.
  BadConnectionString
  ServerNotFound
  DatabaseNotFound
  LoginNotFound
  SqlError
  GeneralError
  ' Terminating the program error.
  CertificateNotTrusted
  EncryptionNotSupported
  ' A process of this errors may continue with the limited functionality of the program.
  SysNotSupported
  BracketsNotSupported
  ProviderNotInstalled
  NoPermission
  UnknownProviderName
  EmptyConnectionString
  UnhandledException
End Enum
