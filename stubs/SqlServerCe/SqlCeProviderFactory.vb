' Stand-in for the Windows-only SQL Server Compact engine: the provider factory that the
' machine configuration registers for System.Data.SqlServerCe.3.5 and System.Data.SqlServerCe.4.0.
' It creates nothing; callers take the engine type from its assembly.
Imports System.Data.Common

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlCeProviderFactory()

        Private Sub New()
        End Sub
    End Class

End Namespace
