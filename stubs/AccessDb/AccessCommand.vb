' Stand-in for the Access database engine: a command that runs the program's Access SQL on SQLite,
' rewriting what SQLite lacks (#...# date literals, DELETE * FROM, SELECT TOP n).
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class AccessCommand
    Inherits DbCommand

    Private ReadOnly m_cmd As New SqliteCommand
    Private m_conn As AccessConnection
    Private m_sql As String = ""

    ' Forms the program writes: #H:m:s M/d/yyyy#, #MM/dd/yyyy#, #M/d/yyyy H:m:ss#.
    Private Shared ReadOnly FormatiData() As String = {"H:m:s M/d/yyyy", "M/d/yyyy H:m:s", "M/d/yyyy"}

    Private Shared Function ConvertiSql(sql As String) As String
        If sql Is Nothing Then Return sql
        ' String literals are matched first so that a # inside them is left alone.
        sql = Regex.Replace(sql, "'(?:[^']|'')*'|#([0-9/: ]+)#", AddressOf ConvertiData)
        sql = Regex.Replace(sql, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
        Dim m As Match = Regex.Match(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        ' Access's TOP n with ORDER BY also returns rows tied with the last one, while LIMIT n
        ' here returns exactly n rows.
        If m.Success Then sql = String.Format("SELECT {0} LIMIT {1}", m.Groups(2).Value, m.Groups(1).Value)
        Return sql
    End Function

    ''' <summary>
    ''' Mono.Data.Sqlite stores a DateTime as text "yyyy-MM-dd HH:mm:ss.FFFFFFF" (no fraction when
    ''' it is zero), so a literal in whole seconds compares as text in the same order as the dates.
    ''' </summary>
    Private Shared Function ConvertiData(m As Match) As String
        If Not m.Groups(1).Success Then Return m.Value
        ' Only these three forms parse here. Any other #...# literal, such as #2020-01-31#, throws
        ' a FormatException, although Access accepts it.
        Dim d As Date = Date.ParseExact(m.Groups(1).Value.Trim(), FormatiData, CultureInfo.InvariantCulture, DateTimeStyles.None)
        Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function

    Public Overrides Property CommandText As String
        Get
            Return m_sql
        End Get
        Set(value As String)
            m_sql = value
            m_cmd.CommandText = ConvertiSql(value)
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return m_cmd.CommandTimeout
        End Get
        Set(value As Integer)
            m_cmd.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return m_cmd.CommandType
        End Get
        Set(value As CommandType)
            m_cmd.CommandType = value
        End Set
    End Property

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return m_cmd.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            m_cmd.UpdatedRowSource = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean
        Get
            Return m_cmd.DesignTimeVisible
        End Get
        Set(value As Boolean)
            m_cmd.DesignTimeVisible = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return m_conn
        End Get
        Set(value As DbConnection)
            m_conn = DirectCast(value, AccessConnection)
            m_cmd.Connection = If(m_conn Is Nothing, Nothing, m_conn.Inner)
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return m_cmd.Transaction
        End Get
        Set(value As DbTransaction)
            m_cmd.Transaction = DirectCast(value, SqliteTransaction)
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return m_cmd.Parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return m_cmd.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return m_cmd.ExecuteReader(behavior)
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Return m_cmd.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Return m_cmd.ExecuteScalar()
    End Function

    Public Overrides Sub Prepare()
        m_cmd.Prepare()
    End Sub

    Public Overrides Sub Cancel()
        m_cmd.Cancel()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then m_cmd.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
