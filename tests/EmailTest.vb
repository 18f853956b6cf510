Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' SMTP settings, user e-mail settings and the ClEMail sender thread, tested against the small
''' loopback server below.
''' </summary>
Public Class EmailTest

    ''' <summary>
    ''' Kept as a field so that the Finally blocks can stop the listener even when an assertion
    ''' fails.
    ''' </summary>
    Private Smtp As TcpListener

    ' Minimal SMTP server on 127.0.0.1:25 (SmtpClient's port) for one message: gives the DATA text.
    Private Function Ascolta() As Task(Of String)
        Smtp = New TcpListener(IPAddress.Loopback, 25)
        ' The listener starts before Task.Run, so a client can connect as soon as Ascolta returns.
        Smtp.Start()
        Return Task.Run(Function()
                            ' Accepts a single connection; the task ends when that session ends.
                            Using c As TcpClient = Smtp.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                                Dim r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                                Dim dati As New Text.StringBuilder()
                                ' The client waits for the 220 greeting before sending anything.
                                w.WriteLine("220 prova")
                                Do
                                    Dim riga As String = r.ReadLine()
                                    ' A closed stream (Nothing) ends the session just as QUIT
                                    ' does.
                                    If riga Is Nothing OrElse riga.StartsWith("QUIT") Then Exit Do
                                    ' After DATA, 354 invites the message, whose lines are kept up
                                    ' to the lone "." terminator; the dot line itself is not
                                    ' stored.
                                    If riga.StartsWith("DATA") Then
                                        w.WriteLine("354 avanti")
                                        riga = r.ReadLine()
                                        Do Until riga = "."
                                            dati.AppendLine(riga)
                                            riga = r.ReadLine()
                                        Loop
                                    End If
                                    ' Every other command and the end of DATA get 250, so any
                                    ' command sequence from the client is accepted.
                                    w.WriteLine("250 ok")
                                Loop
                                w.WriteLine("221 ciao")
                                Return dati.ToString()
                            End Using
                        End Function)
    End Function

    Private Sub Configura()
        MainCn.Execute("INSERT INTO EMailConfig (NomeMittente, EmailMittente, SMTP, Autenticazione, NomeAccount, PasswordAccount) VALUES ('Impianto', 'allarmi@impianto.it', '127.0.0.1', 0, '', '')")
    End Sub

    <Fact>
    Public Sub ConfigSMTP_SalvaERileggeConControlli()
        NuovoDb()
        Dim letti As String() = Nothing
        Rispondi(Sub()
                     Using f As New FrmConfigSMTP()
                         f.Show()
                         ' With every field empty, saving stops at SMTP_ADDR_MISS.
                         f.CmdSalva.PerformClick()
                         f.TxtEMail.Text = "allarmi@impianto.it"
                         f.TxtMittente.Text = "Impianto"
                         f.TxtSmtp.Text = "posta.impianto.it"
                         f.ChkServer.Checked = True
                         f.TxtAccount.Text = "utente"
                         f.TxtPwd.Text = "segreta"
                         f.TxtPwd2.Text = "segreto"
                         f.CmdSalva.PerformClick()
                         ' Passwords that differ give SMTP_PWD_WRONG, and nothing is written.
                         Assert.Equal(0, CInt(Valore("SELECT COUNT(*) FROM EMailConfig")))
                         f.TxtPwd2.Text = "segreta"
                         f.CmdSalva.PerformClick()
                         ' A successful save closes and disposes the form itself.
                         Assert.True(f.IsDisposed)
                     End Using
                     Using f As New FrmConfigSMTP()
                         f.Show()
                         ' The reopened form reads back the stored values, with the stored
                         ' password in both password boxes.
                         letti = {f.TxtEMail.Text, f.TxtMittente.Text, f.TxtSmtp.Text, f.ChkServer.Checked.ToString(), f.TxtAccount.Text, f.TxtPwd.Text, f.TxtPwd2.Text}
                     End Using
                 End Sub, "OK")
        Assert.Equal({"SMTP_ADDR_MISS", "SMTP_PWD_WRONG", "SMTP_SAVED"}.Select(Function(k) Globale.ResMan.GetString(k)), Messaggi)
        Assert.Equal({"allarmi@impianto.it", "Impianto", "posta.impianto.it", "True", "utente", "segreta", "segreta"}, letti)
    End Sub

    <Fact>
    Public Sub ConfigEMail_UtentiConEventiAggiornaEliminaEProva()
        Dim db As String = NuovoDb()
        Configura()
        ' A second connection to the same database file, separate from MainCn, used by the sender
        ' thread.
        Dim cn As New SW700NETClient.TCSDB.Connection()
        Assert.True(cn.OpenAccessDatabase(db, "YOUR_DB_PASSWORD"))
        ' The test e-mail needs the sender started, as the server starts it.
        Globale.EMailEngine = New ClEMail()
        Globale.EMailEngine.StartThread(cn)
        Dim posta As Task(Of String) = Nothing
        Try
            Using f As New FrmConfigEMail()
                Dim utenti As Func(Of String) = Function() String.Join(",", f.ListaUser.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                Dim spunte As Func(Of String) = Function() String.Join(",", f.ListaEventi.CheckedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
                Dim salva = Sub(nome As String, indirizzo As String, tipi As Integer())
                                f.TxtNomeUtente.Text = nome
                                f.TxtEmail.Text = indirizzo
                                For Each it As ListViewItem In f.ListaEventi.Items
                                    it.Checked = tipi.Contains(CInt(it.Text))
                                Next
                                f.CmdMemo.PerformClick()
                            End Sub
                Rispondi(Sub()
                             f.Show()
                             Assert.Equal(16, f.ListaEventi.Items.Count)
                             ' The name is checked before the address; each failed save adds one
                             ' message and saves nothing.
                             salva("", "rossi@impianto.it", {})
                             salva("Rossi", "", {})
                             salva("Rossi", "rossi@impianto.it", {E_ALARM, E_NORETE})
                             salva("Bianchi", "bianchi@impianto.it", {E_PREALL1})
                             Assert.Equal({"EMAIL_NAME_MISS", "EMAIL_ADDR_MISS", "EMAIL_SAVED", "EMAIL_SAVED"}.Select(Function(k) Globale.ResMan.GetString(k)), Messaggi)
                             ' Bianchi is listed before Rossi, the reverse of the save order.
                             Assert.Equal("Bianchi,Rossi", utenti())
                             f.ListaUser.Items(1).Selected = True
                             ' Selecting a user loads their address and checks their saved event
                             ' types.
                             Assert.Equal("rossi@impianto.it", f.TxtEmail.Text)
                             Assert.Equal("1,11", spunte())
                             f.ListaUser.Items(0).Selected = True
                             Assert.Equal("8", spunte())

                             Messaggi.Clear()
                             ' Saving an existing name asks for EMAIL_UPDATE confirmation
                             ' (answered "Yes"), then replaces the address and the enabled event
                             ' rows, giving 2 rows.
                             salva("Bianchi", "b@impianto.it", {E_ALARM, E_PREALL1})
                             Assert.Equal({String.Format(Globale.ResMan.GetString("EMAIL_UPDATE"), "Bianchi"), Globale.ResMan.GetString("EMAIL_SAVED")}, Messaggi)
                             Assert.Equal("b@impianto.it", Valore("SELECT EMail FROM EMail WHERE Utente = 'Bianchi'"))
                             Assert.Equal(2, CInt(Valore("SELECT COUNT(*) FROM EventiAbilitati WHERE Utente = 'Bianchi'")))

                             f.ListaUser.Items(1).Selected = True
                             Messaggi.Clear()
                             ' Delete confirms, then removes the user and their EventiAbilitati
                             ' rows.
                             f.CmdElimina.PerformClick()
                             Assert.Equal({String.Format(Globale.ResMan.GetString("EMAIL_DELETE"), "Rossi")}, Messaggi)
                             Assert.Equal("Bianchi", utenti())
                             Assert.Equal(0, CInt(Valore("SELECT COUNT(*) FROM EventiAbilitati WHERE Utente = 'Rossi'")))

                             f.ListaUser.Items(0).Selected = True
                             ' The listener starts only now, so that the test e-mail is the
                             ' message it receives.
                             posta = Ascolta()
                             Messaggi.Clear()
                             f.CmdTestEmail.PerformClick()
                             Assert.Equal({Globale.ResMan.GetString("EMAIL_SENT")}, Messaggi)
                         End Sub, "Yes")
            End Using
            ' The send finishes off the UI call, so the test waits up to 10 s for the server task.
            Assert.True(posta.Wait(10000))
            Assert.Contains("From: ""Impianto"" <allarmi@impianto.it>", posta.Result)
            Assert.Contains("To: ""Bianchi"" <b@impianto.it>", posta.Result)
            Assert.Contains("Subject: " & Globale.ResMan.GetString("EMAIL_TEST"), posta.Result)
        Finally
            ' The engine is stopped and replaced by an unstarted ClEMail so later tests do not
            ' find a running thread; the second connection is closed last.
            If Smtp IsNot Nothing Then Smtp.Stop()
            Globale.EMailEngine.StopThread()
            Globale.EMailEngine = New ClEMail()
            cn.CloseDatabase()
        End Try
    End Sub

    <Fact>
    Public Sub ClEMail_SpedisceEcancellaOppureContaITentativi()
        Dim db As String = NuovoDb()
        Configura()
        MainCn.Execute("INSERT INTO InvioEMail (Utente, IndirizzoEMail, Soggetto, Messaggio, NrTentativi) VALUES ('Rossi', 'rossi@impianto.it', 'Centrale 2', 'Allarme CO', 0)")
        Dim cn As New SW700NETClient.TCSDB.Connection()
        Assert.True(cn.OpenAccessDatabase(db, "YOUR_DB_PASSWORD"))
        Dim motore As New ClEMail()
        ' Reads the private m_Thread field on each call, so it reflects the field as it is after
        ' StartThread.
        Dim trd As Func(Of Thread) = Function() CType(Campo(motore, "m_Thread"), Thread)
        ' The server is listening before StartThread, so the queued row at 0 tries is sent on the
        ' first pass.
        Dim posta As Task(Of String) = Ascolta()
        Try
            motore.StartThread(cn)
            Rispondi(Sub()
                         ' Sent and deleted; the empty queue puts the thread to sleep until WakeupThread.
                         Assert.True(Attendi(Function() posta.IsCompleted AndAlso CInt(Valore("SELECT COUNT(*) FROM InvioEMail")) = 0 AndAlso trd().ThreadState = ThreadState.WaitSleepJoin, 15))
                         ' With the server stopped, the next send must fail.
                         Smtp.Stop()
                         MainCn.Execute("INSERT INTO InvioEMail (Utente, IndirizzoEMail, Soggetto, Messaggio, NrTentativi) VALUES ('Rossi', 'rossi@impianto.it', 'Centrale 2', 'Guasto', 3)")
                         ' No server now: the failure is shown from the thread, the try is counted, the
                         ' row stays, and the thread waits 30 s before the next try.
                         motore.WakeupThread()
                         Assert.True(Attendi(Function() Messaggi.Count > 0 AndAlso Campo(motore, "m_Stato").ToString() = "Wait" AndAlso trd().ThreadState = ThreadState.WaitSleepJoin, 15))
                     End Sub, "OK")
            ' The queued row's address, subject (Soggetto) and body (Messaggio) all reach the
            ' message.
            Assert.Contains("To: ""Rossi"" <rossi@impianto.it>", posta.Result)
            Assert.Contains("Subject: Centrale 2", posta.Result)
            Assert.Contains("Allarme CO", posta.Result)
            ' Exactly one failure is shown, and its text starts with the thread's handler name.
            Assert.Equal(1, Messaggi.Count)
            Assert.Contains("ThreadEmail:", Messaggi(0))
            ' The failed try raises the count from 3 to 4, and the row stays in the queue.
            Assert.Equal(4, CInt(Valore("SELECT NrTentativi FROM InvioEMail WHERE Messaggio = 'Guasto'")))
        Finally
            Smtp.Stop()
            ' Bounded, so that a thread stuck in a failing send does not hang the run.
            Task.Run(AddressOf motore.StopThread).Wait(5000)
            cn.CloseDatabase()
        End Try
    End Sub

End Class
