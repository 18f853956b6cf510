' Stand-in for the Access database engine (ACE OLEDB): a provider factory whose connections open
' the Access file of the connection string as an SQLite database through Mono.Data.Sqlite.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public NotInheritable Class AccessProviderFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New AccessProviderFactory

    Public Overrides Function CreateConnection() As DbConnection
        Return New AccessConnection
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New AccessCommand
    End Function

    ' The adapter and the command builder work with AccessConnection and AccessCommand as they are.
    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New SqliteDataAdapter
    End Function

    Public Overrides Function CreateCommandBuilder() As DbCommandBuilder
        Return New SqliteCommandBuilder
    End Function

End Class
