' Stand-in for the Access database engine: a connection that takes an Access connection string
' (Provider=...;Data Source=<file>;Jet OLEDB:Database Password=...) and opens <file> with SQLite.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Public Class AccessConnection
    Inherits DbConnection

    Friend ReadOnly Inner As New SqliteConnection
    Private m_cs As String = ""

    ''' <summary>
    ''' Provider and password are accepted and ignored. As with Access, the file must exist.
    ''' </summary>
    Public Overrides Property ConnectionString As String
        Get
            Return m_cs
        End Get
        Set(value As String)
            m_cs = value
            Dim acc As New DbConnectionStringBuilder With {.ConnectionString = value}
            Dim sb As New SqliteConnectionStringBuilder With {.FailIfMissing = True}
            If acc.ContainsKey("Data Source") Then
                sb.DataSource = CStr(acc("Data Source")).Replace("\"c, Path.DirectorySeparatorChar)
            End If
            Inner.ConnectionString = sb.ConnectionString
        End Set
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return Inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return Inner.DataSource
        End Get
    End Property

    ''' <summary>
    ''' Returns the SQLite engine's version, not the Access engine version that the OLE DB provider
    ''' reports.
    ''' </summary>
    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return Inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub

    Public Overrides Sub Open()
        Inner.Open()
    End Sub

    Public Overrides Sub Close()
        Inner.Close()
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return Inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New AccessCommand With {.Connection = Me}
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
