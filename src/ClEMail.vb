' Runs a background worker that drains a database queue of outgoing e-mails one row at a time,
' sending each over SMTP with settings read from the EMailConfig table, and also offers a
' synchronous test send. The worker loop moves among three states: Check tries a send at once,
' Sleep blocks until an interrupt arrives, and Wait pauses 30 seconds after a send error.
' StartThread must run first, because it stores the connection and thread that the other members
' use. WakeupThread is what ends a Sleep, so a newly queued row waits until it is called or
' StopThread runs.
Imports System.Net.Mail
Imports Conv = SW700NETClient.Conv
Imports System.Threading
Imports SW700NETClient.TCSDB

Public Class ClEMail
    Private m_Thread As Thread
    Private m_Stop As Boolean
    Private m_Cn As Connection
    ''' <summary>
    ''' Read by the worker at the top of each pass; only StartThread and the worker itself change
    ''' it.
    ''' </summary>
    Private m_Stato As StatoThread

    Private Enum StatoThread
        Check
        Wait
        Sleep
    End Enum

    ''' <summary>
    ''' Only the first call creates the worker; later calls are ignored, including the connection
    ''' they pass.
    ''' </summary>
    Public Sub StartThread(ByVal cn As Connection)
        If (m_Thread Is Nothing) Then
            m_Cn = cn
            m_Stato = StatoThread.Check
            m_Thread = New Thread(AddressOf ThreadEmail)
            ' Resource lookups on the worker then use the application's UI culture.
            m_Thread.CurrentUICulture = My.Application.UICulture
            m_Thread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Sets the stop flag, then interrupts any sleep until the thread has ended, so a worker that
    ''' goes to sleep just after checking the flag is woken too. It returns only after the worker
    ''' has exited.
    ''' </summary>
    Public Sub StopThread()
        If (m_Thread Is Nothing) Then Return
        If (m_Thread.IsAlive) Then
            m_Stop = True
            While m_Thread.IsAlive
                WakeupThread()
            End While
        End If
    End Sub

    ''' <summary>
    ''' Requires StartThread to have run, since m_Thread is used without a check.
    ''' </summary>
    Public Sub WakeupThread()
        ' A worker that is busy sending is not interrupted; after a successful send it stays in
        ' Check and takes the next row anyway.
        If (m_Thread.ThreadState = ThreadState.WaitSleepJoin) Then
            m_Thread.Interrupt()
        End If
    End Sub

    ''' <summary>
    ''' Maps the first EMailConfig row onto SmtpConfig through LoadClass; an empty table or a
    ''' failing query both give Nothing, which callers treat as not configured.
    ''' </summary>
    Private Function GetSMTPConfig() As SmtpConfig
        Dim conf As SmtpConfig = New SmtpConfig()
        Try
            Using r = New Recordset(m_Cn, "SELECT * FROM EMailConfig", False, False)
                If Not r.EOF Then
                    r.LoadClass(conf)
                    Return conf
                End If
            End Using
        Catch ex As Exception
            ' tabella non ancora creata  ;-)
        End Try
        Return Nothing
    End Function

    Private Sub ThreadEmail()
        While Not m_Stop
            Try

                ' An interrupt during either sleep raises an exception caught below: with the stop
                ' flag set the worker exits, otherwise it returns to Check and polls the queue.
                Select Case (m_Stato)
                    Case StatoThread.Check
                        ' non fare nulla
                    Case StatoThread.Sleep
                        Thread.Sleep(Timeout.Infinite)
                    Case StatoThread.Wait
                        Thread.Sleep(30000)
                End Select
            Catch ex As Exception
                If (m_Stop) Then
                    Return ' ESCE...
                Else
                    m_Stato = StatoThread.Check
                End If
            End Try


            If (m_Cn Is Nothing) Then
                ' non fare nulla
                Continue While
            End If

            Dim conf As SmtpConfig = GetSMTPConfig()
            If (conf Is Nothing) Then
                ' ho guai con il DB
                Continue While
            End If
            ' Fewest attempts first, then lowest Id, so a failing message falls behind fresher
            ' ones; for example a row with Id 9 and 0 attempts goes before a row with Id 5 and 2.
            ' Rows above 50 attempts are never selected again and stay in the table.
            Using r = New Recordset(m_Cn, "SELECT TOP 1 * FROM InvioEMail WHERE NrTentativi <= 50 ORDER BY NrTentativi ASC, Id ASC", True, True)
                ' Empty queue: sleep with no timeout until WakeupThread or StopThread interrupts.
                If (r.EOF) Then
                    m_Stato = StatoThread.Sleep
                    Continue While
                End If
                Try
                    ' The count is saved before sending, so a send that throws still uses up an
                    ' attempt.
                    r("NrTentativi") = r.FieldsInt("NrTentativi") + 1
                    r.Update()

                    Using client As SmtpClient = New SmtpClient(conf.SMTPName)
                        If (conf.Autenticazione) Then
                            client.Credentials = New System.Net.NetworkCredential(conf.NomeAcconunt, conf.PasswordAccount)
                        End If
                        Dim da_str As String
                        Dim a_str As String
                        da_str = conf.EmailMittente
                        If (conf.NomeMittente <> "") Then
                            ' Gives the "Name" <address> form; with an empty name only the bare
                            ' address is used.
                            da_str = String.Format("""{0}"" <{1}>", conf.NomeMittente, da_str)
                        End If
                        a_str = r.FieldsStr("IndirizzoEMAIL")
                        If (r.FieldsStr("Utente") <> "") Then
                            a_str = String.Format("""{0}"" <{1}>", r.FieldsStr("Utente"), a_str)
                        End If
                        client.Send(da_str, a_str, r.FieldsStr("Soggetto"), r.FieldsStr("Messaggio"))
                    End Using
                    ' The row is removed only after Send returns; on an exception it stays, with
                    ' its count already raised.
                    r.Delete()
                Catch ex As ThreadInterruptedException

                Catch ex As Exception
                    ' PutMessage at Errors level also shows a message box; Wait then delays the
                    ' retry by 30 seconds. An interrupt during the send is swallowed and leaves
                    ' the state unchanged.
                    ClTrace.PutMessage("ThreadEmail", ex.Message, ClTrace.LevelEnum.Errors)
                    m_Stato = StatoThread.Wait
                End Try
            End Using
        End While
    End Sub

    ''' <summary>
    ''' Sends synchronously on the caller's thread. Without a connection it returns silently;
    ''' send errors go to ClTrace. Display names are quoted here, as in the queue sender.
    ''' </summary>
    Public Sub TestEMail(ByVal indirizzo_Dest As String, ByVal nome_Dest As String, ByVal soggetto As String, ByVal messaggio As String)
        If (m_Cn Is Nothing) Then Return
        Dim conf As SmtpConfig = GetSMTPConfig()
        If (conf Is Nothing) Then
            ' ho guai con il DB
            MessageBox.Show(Globale.ResMan.GetString("SMTP_NOT_CONFIG"), Globale.ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Try
            Using client As SmtpClient = New SmtpClient(conf.SMTPName)
                If (conf.Autenticazione) Then
                    client.Credentials = New System.Net.NetworkCredential(conf.NomeAcconunt, conf.PasswordAccount)
                End If
                Dim da_str As String
                Dim a_str As String
                da_str = conf.EmailMittente
                If (conf.NomeMittente <> "") Then
                    da_str = String.Format("""{0}"" <{1}>", conf.NomeMittente, da_str)
                End If
                a_str = indirizzo_Dest
                If (nome_Dest <> "") Then
                    a_str = String.Format("""{0}"" <{1}>", nome_Dest, indirizzo_Dest)
                End If
                client.Send(da_str, a_str, soggetto, messaggio)
            End Using
            ' Reached only when Send did not throw.
            MessageBox.Show(Globale.ResMan.GetString("EMAIL_SENT"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Catch ex As ThreadInterruptedException

        Catch ex As Exception
            ClTrace.PutMessage("TestEMail", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' LoadClass fills each field from the column named in its TableField attribute, so
    ''' NomeAcconunt comes from the NomeAccount column.
    ''' </summary>
    Private Class SmtpConfig
        <TableField("NomeMittente")>
        Public NomeMittente As String
        <TableField("EmailMittente")>
        Public EmailMittente As String
        <TableField("SMTP")>
        Public SMTPName As String
        <TableField("Autenticazione")>
        Public Autenticazione As Boolean
        <TableField("NomeAccount")>
        Public NomeAcconunt As String
        <TableField("PasswordAccount")>
        Public PasswordAccount As String
    End Class

End Class
