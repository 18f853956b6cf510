' Wraps a single DbConnection that is opened through one of four Open methods: Access, Pervasive
' via OleDb, ODBC, or SQL Server. Each Open method first closes any previous connection and then
' builds the connection string from its arguments. Open failures are shown in a message box and
' reported as False instead of being thrown. Execute runs commands one at a time under a Mutex and
' attaches the current transaction. BeginTrans, CommitTrans and RollBackTrans manage at most one
' transaction. An Open method must run before Execute, because that is where the Mutex is created.
' TableField is an attribute that maps a field to a column name and carries two flags.
Imports System.Data.Common
Imports System.Threading

Namespace TCSDB
''' <summary>
''' Classe per l'accesso al database
''' </summary>
''' <remarks></remarks>
Public Class Connection
    Implements IDisposable

    '--------------------------------------------------------------------------
    ' Attributi privati
    '--------------------------------------------------------------------------
    Private m_mtx As Mutex
    ''' <summary>
    ''' Holds the current connection, or Nothing after CloseDatabase.
    ''' </summary>
    Private m_db As DbConnection
    ''' <summary>
    ''' Holds the active transaction, or Nothing. It is set only by BeginTrans and cleared by
    ''' CommitTrans, RollBackTrans or CloseDatabase.
    ''' </summary>
    Private m_tr As DbTransaction
    Private m_factory As DbProviderFactory

    Public Function OpenAccessDatabase(str As String, Optional Password As String = "") As Boolean
        'Variabili======================================================================
        If m_mtx Is Nothing Then m_mtx = New Mutex
        'Begin=========================================================================
        ' A connection left open by an earlier Open is closed first.
        CloseDatabase()
        ' GetFactory runs outside the Try, so an unknown provider name in the settings throws to
        ' the caller instead of returning False.
        m_factory = DbProviderFactories.GetFactory(My.Settings.AccessProvider)
        m_db = m_factory.CreateConnection
        Try
            'Imposto la connectionstring per le comuni installazioni di access
            m_db.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0}", str)
            'Se presente aggiungo la password di accesso al database
            If (Password <> "") Then
                ' A password of "p" with the path "a.accdb" gives
                ' "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=a.accdb;Jet OLEDB:Database
                ' Password=p".
                m_db.ConnectionString &= String.Format(";Jet OLEDB:Database Password={0}", Password)
            End If
            'Apertura del database
            m_db.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' m_db keeps the unopened connection object, so TransazioneAttiva and Db still behave
            ' as after a failed open.
            Return False
        End Try
        Return True

    End Function

    Public Function OpenPervasiveDatabase(Server As String, DataBase As String, Optional Utente As String = "", Optional Password As String = "") As Boolean
        'Variabili======================================================================
        If m_mtx Is Nothing Then m_mtx = New Mutex
        'Begin=========================================================================
        CloseDatabase()
        m_factory = DbProviderFactories.GetFactory("System.Data.OleDb")
        m_db = m_factory.CreateConnection
        Try
            ' Server "srv", DataBase "db" and Utente "u" give "Provider=PervasiveOLEDB;Data
            ' Source=db;Location=srv;User ID=u". Empty optional values add nothing.
            m_db.ConnectionString = String.Format("Provider=PervasiveOLEDB;Data Source={0};Location={1}", DataBase, Server)
            If Utente <> "" Then
                m_db.ConnectionString &= String.Format(";User ID={0}", Utente)
            End If
            If (Password <> "") Then
                m_db.ConnectionString &= String.Format(";Password={0}", Password)
            End If
            m_db.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Function OpenODBCDatabase(datasource As String, Optional user As String = "", Optional password As String = "") As Boolean
        'Variabili======================================================================
        If m_mtx Is Nothing Then m_mtx = New Mutex
        'Begin=========================================================================
        CloseDatabase()
        m_factory = DbProviderFactories.GetFactory("System.Data.Odbc")
        m_db = m_factory.CreateConnection
        Try
            ' Connects through a configured DSN name, appending UID and PWD only when they are not
            ' empty.
            m_db.ConnectionString = String.Format("DSN={0}", datasource)
            If user <> "" Then
                m_db.ConnectionString &= String.Format(";UID={0}", user)
            End If
            If (password <> "") Then
                m_db.ConnectionString &= String.Format(";PWD={0}", password)
            End If
            m_db.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Function OpenSQLDatabase(Server As String, DataBase As String, Utente As String, Password As String) As Boolean
        'Variabili======================================================================
        If m_mtx Is Nothing Then m_mtx = New Mutex
        'Begin=========================================================================
        CloseDatabase()
        m_factory = DbProviderFactories.GetFactory("System.Data.SqlClient")
        m_db = m_factory.CreateConnection
        Try
            ' All four parts are always included, even when empty, because this method has no
            ' optional parameters.
            m_db.ConnectionString = "Data Source=" & Server & ";Initial Catalog=" & DataBase & ";Persist Security Info=True;User ID=" & Utente & ";Password=" & Password
            m_db.Open()
            ' Makes later date literals in this session be read as day-month-year. If this step
            ' fails, the method returns False even though the connection is already open.
            Execute("SET DATEFORMAT dmy")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Sub CloseDatabase()
        If m_db IsNot Nothing Then
            m_db.Close()
            m_db.Dispose()
            ' The transaction reference is dropped without being committed or disposed here.
            m_tr = Nothing
            m_db = Nothing
        End If
    End Sub

    Public Function Execute(str As String) As Integer
        ' Makes calls from different threads wait for each other. Rows affected come from
        ' ExecuteNonQuery, and exceptions still reach the caller after the Finally blocks release
        ' the command and the Mutex.
        m_mtx.WaitOne()
        Try
            Dim cmd As DbCommand = m_db.CreateCommand
            Try
                cmd.CommandText = str
                ' When no transaction is active, Tr is Nothing and the command runs on its own.
                cmd.Transaction = Tr
                Execute = cmd.ExecuteNonQuery()
            Finally
                cmd.Dispose()
            End Try
        Finally
            m_mtx.ReleaseMutex()
        End Try
        Return Execute
    End Function

    Public Sub BeginTrans(isolevel As IsolationLevel)
        If (m_tr Is Nothing) Then
            ' BeginTrans does not take the Mutex. A second call while a transaction is active
            ' shows an error box and keeps the existing transaction.
            m_tr = m_db.BeginTransaction(isolevel)
        Else
            MessageBox.Show("Transazione già attiva!", "BeginTrans", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    Public Sub BeginTrans()
        ' Uses Serializable when no isolation level is given.
        BeginTrans(IsolationLevel.Serializable)
    End Sub

    Public Sub CommitTrans()
        If (m_tr IsNot Nothing) Then
            m_tr.Commit()
            m_tr.Dispose()
            ' Clearing the reference lets BeginTrans start a new transaction. The same holds after
            ' RollBackTrans.
            m_tr = Nothing
        Else
            MessageBox.Show("Nessuna transazione attiva !", "CommitTrans", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Sub RollBackTrans()
        If (m_tr IsNot Nothing) Then
            m_tr.Rollback()
            m_tr.Dispose()
            m_tr = Nothing
        Else
            MessageBox.Show("Nessuna transazione attiva !", "RollBackTrans", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Function TransazioneAttiva() As Boolean
        ' Returns True from BeginTrans until CommitTrans, RollBackTrans or CloseDatabase runs.
        If (m_tr IsNot Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property Factory As DbProviderFactory
        Get
            Return m_factory
        End Get
    End Property

    Public ReadOnly Property Db As DbConnection
        Get
            Return m_db
        End Get
    End Property

    Public ReadOnly Property Mtx As Mutex
        Get
            ' Lets callers wait on the same Mutex as Execute when they use Db directly.
            Return m_mtx
        End Get
    End Property

    Public ReadOnly Property Tr As DbTransaction
        Get
            Return m_tr
        End Get
    End Property

    ' Per rilevare chiamate ridondanti
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The Mutex is not disposed here. Only the transaction and the connection are.
                If m_tr IsNot Nothing Then m_tr.Dispose()
                If m_db IsNot Nothing Then m_db.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class


''' <summary>
''' Attributo da utilizzare per definire il collegamento tra un campo e la relativa colonna
''' nella tabella.
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Field)>
Friend Class TableField
    Inherits Attribute
    ''' <summary>
    ''' The column name tied to the field the attribute is applied to.
    ''' </summary>
    Public FieldName As String
    Public Leggi As Boolean
    Public Scrivi As Boolean

    ''' <summary>
    ''' With only a column name, both Leggi and Scrivi default to True.
    ''' </summary>
    Public Sub New(fieldname As String)
        Me.FieldName = fieldname
        Me.Leggi = True
        Me.Scrivi = True
    End Sub

    Public Sub New(fieldname As String, leggi As Boolean, scrivi As Boolean)
        Me.FieldName = fieldname
        Me.Leggi = leggi
        Me.Scrivi = scrivi
    End Sub

End Class
End Namespace
