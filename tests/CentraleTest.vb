Imports System.IO
Imports System.Threading

''' <summary>
''' Server polling: each panel is the stand-in of stubs/CE700Panel on a pty linked as COM&lt;n&gt; in
''' the working directory, or, for wrong replies, a peer of the test's own behind socat.
''' </summary>
Public Class CentraleTest

    Private Shared ReadOnly Radice As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))

    ' CO in alarm, CH4 normal, O2 (lower is worse) in pre-alarm 1, NH3 disabled.
    Private Shared ReadOnly Quattro() As String = {
        "0;CO box 1;ppm;0;1;0;300;50;100;200;250",
        "1;CH4 box 2;%LIE;0;1;0;100;10;20;40;3",
        "2;O2 box 3;%vol;1;1;0;25;19.5;18;17;18.5",
        "3;NH3 box 4;ppm;0;0;0;100;25;35;50;10"}

    Private FileSensori As String
    ''' <summary>
    ''' Data part of each packet the socat peer received, starting with the command letter; filled
    ''' by Pari's thread and read by the test, hence the SyncLock around each use.
    ''' </summary>
    Private ReadOnly Richieste As New List(Of Byte())

    <Fact>
    Public Sub Server_ValoriStatiStoricoEdEventiDallaCentrale()
        NuovoDb()
        Configura(61, Quattro)
        ' Users and the event types they want by mail: anna types 1 and 10, bruno 1, carla 5;
        ' anna's second EMail row is ignored, so she keeps one address.
        For Each r As String In {"anna|1", "anna|10", "bruno|1", "carla|5"}
            Dim u() As String = r.Split("|"c)
            Globale.MainCn.Execute(String.Format("INSERT OR IGNORE INTO EMail (Utente, EMail) VALUES ('{0}', '{0}@example.com')", u(0)))
            Globale.MainCn.Execute(String.Format("INSERT INTO EventiAbilitati (Utente, TipoEvento) VALUES ('{0}', {1})", u(0), u(1)))
        Next
        ' The mail thread runs on an empty database of its own, so it sleeps and the queued rows stay.
        Dim posta As ClEMail = Globale.EMailEngine
        Dim cnPosta As New SW700NETClient.TCSDB.Connection()
        Dim dbPosta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".accdb")
        File.Copy(Path.Combine(Radice, "src", "bin", "Debug", "SW700Net.accdb"), dbPosta)
        Assert.True(cnPosta.OpenAccessDatabase(dbPosta, "x"))
        cnPosta.Execute("INSERT INTO EMailConfig (NomeMittente, EmailMittente, SMTP, Autenticazione) VALUES ('', 'sw@example.com', 'localhost', 0)")
        Dim pannello As Process = Centrale(61, Quattro)
        ' A new engine for this test; the program's own is kept in posta and put back in the
        ' Finally.
        Globale.EMailEngine = New ClEMail()
        Try
            Globale.EMailEngine.StartThread(cnPosta)
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            Dim cicli As Integer
            ' Counts EventoAggiornaCentrale raisings, used below as a count of polling cycles;
            ' they come from the worker thread, hence Interlocked.
            AddHandler c.EventoAggiornaCentrale, Sub(a, b) Interlocked.Increment(cicli)
            ' Waits up to 10 s for the three events checked below and at least two cycles.
            Assert.True(Attendi(Function() CInt(Valore("SELECT COUNT(*) FROM Eventi")) = 3 And cicli >= 2, 10), "eventi")
            Assert.True(c.Online)
            Assert.InRange(c.Sensori(0).Valore, 249.5F, 250.5F)
            Assert.InRange(c.Sensori(1).Valore, 2.9F, 3.1F)
            Assert.InRange(c.Sensori(2).Valore, 18.45F, 18.55F)
            ' CO at 250 is at or above its top threshold 200, so alarm; CH4 at 3 is under 10,
            ' normal; O2 is of type 1, lower is worse, and 18.5 lies between 18 and 19.5, so
            ' pre-alarm 1; NH3 is disabled and reads normal.
            Assert.Equal({S_ALARM, S_NORMAL, S_PREALL1, S_NORMAL}, c.Sensori.Take(4).Select(Function(s) s.Stato))
            ' Only CO's change into alarm sets Allarmato.
            Assert.Equal({1, 0, 0, 0}, c.Sensori.Take(4).Select(Function(s) s.Allarmato))
            ' AbilFlag is the fifth field of each line, 0 for NH3.
            Assert.Equal({1, 1, 1, 0}, c.Sensori.Take(4).Select(Function(s) s.AbilFlag))
            ' History: one row for each enabled sensor, the first write at once (or 30 s later if
            ' that came before LoadConfig had filled in the sensors).
            Assert.True(Attendi(Function() CInt(Valore("SELECT COUNT(*) FROM StoricoValori")) > 0, 35), "storico")
            ' NH3, sensor 4, is disabled and gets no history rows.
            Assert.Equal({"1", "2", "3"}, Righe("SELECT DISTINCT NumeroSensore FROM StoricoValori ORDER BY NumeroSensore"))
            ' Columns: progressive, event type, Numero (the sensor index from 0, 2 for O2) and
            ' text, where the sensor is numbered from 1; the normal CH4 and the disabled NH3 give
            ' no event.
            Assert.Equal({"1|10|0|Control panel POWER ON", "2|1|0|ALARM sensor (1) CO box 1 Value 250.00 ppm", "3|8|2|PRE ALARM1 sensor (3) O2 box 3 Value 18.50 %vol"},
                         Righe("SELECT Progressivo, TipoEvento, Numero, Testo FROM Eventi WHERE NumeroCentrale = 1 ORDER BY Progressivo"))
            Dim sogg As String = String.Format(ResMan.GetString("STATION_EVENT"), 1)
            ' Queued mails sorted by message, then user: the alarm (type 1) goes to anna and
            ' bruno, the power-on (type 10) only to anna; no type 5 event occurs, so carla gets
            ' nothing, and NrTentativi stays 0 as nothing is sent.
            Assert.Equal({"anna|anna@example.com|" & sogg & "|ALARM sensor (1) CO box 1 Value 250.00 ppm|0",
                          "bruno|bruno@example.com|" & sogg & "|ALARM sensor (1) CO box 1 Value 250.00 ppm|0",
                          "anna|anna@example.com|" & sogg & "|Control panel POWER ON|0"},
                         Righe("SELECT Utente, IndirizzoEMail, Soggetto, Messaggio, NrTentativi FROM InvioEMail ORDER BY Messaggio, Utente"))
            ' Waits up to 7 s for the saved rows (sensor number, state, Allarmato) to follow the
            ' live ones, with Allarmato 1 only for sensor 1.
            Assert.True(Attendi(Function() String.Join(" ", Righe("SELECT NumeroSensore, Stato, Allarmato FROM Sensori ORDER BY NumeroSensore")) = "1|5|1 2|2|0 3|3|0 4|2|0", 7), "sensori nel database")
            Assert.Equal(True, Valore("SELECT Online FROM Centrali WHERE NumeroCentrale = 1"))

            ' Allarmato is set again only on a change into fault or alarm.
            c.Sensori(0).Allarmato = 0
            Dim n As Integer = cicli
            ' Two more cycles with CO still in alarm leave Allarmato at 0.
            Assert.True(Attendi(Function() cicli >= n + 2, 5))
            Assert.Equal(0, c.Sensori(0).Allarmato)
            ' CO falls to 12.5, under its first threshold 50, and CH4 rises to 150, above its full
            ' scale of 100, which the next assertion expects as S_FAULTOVER.
            File.WriteAllLines(FileSensori, {Quattro(0).Replace(";250", ";12.5"), Quattro(1).Replace(";3", ";150"), Quattro(2), Quattro(3)})
            Assert.True(Attendi(Function() c.Sensori(1).Stato = S_FAULTOVER, 5), "guasto")
            Assert.Equal({S_NORMAL, S_FAULTOVER}, c.Sensori.Take(2).Select(Function(s) s.Stato))
            ' The change into fault sets Allarmato for CH4; CO's return to normal does not.
            Assert.Equal({0, 1}, c.Sensori.Take(2).Select(Function(s) s.Allarmato))
            Assert.True(Attendi(Function() Valore("SELECT Stato FROM Sensori WHERE NumeroSensore = 2").ToString() = "7", 7), "stato nel database")
        Finally
            ' Ferma stops the worker and the panel before the mail thread is stopped; then the
            ' program's engine comes back and the extra connection is closed.
            Ferma(pannello, 61)
            Globale.EMailEngine.StopThread()
            Globale.EMailEngine = posta
            cnPosta.CloseDatabase()
        End Try
    End Sub

    <Fact>
    Public Sub Server_RisposteErrateContateFinoAOfflineDopo15()
        NuovoDb()
        Configura(62, {"0;CO;ppm;0;1;0;100;50;60;70;0"})
        ' Replies to M in turn: good, good, short, wrong letter, bad checksum, none, wrong letter;
        ' then wrong letters until guarito.
        Dim copione() As Integer = {0, 0, 1, 2, 3, 4, 2}
        ' m counts M requests, modo is the reply mode of the latest one and also shapes the next e
        ' reply, and guarito is set by the test to end the failures.
        Dim m As Integer = 0, modo As Integer = 0, guarito As Boolean = False
        Dim socat As Process = Pari(62, Function(d)
                                           ' An e request, the event log, is answered without
                                           ' moving m.
                                           If d(0) = AscW("e"c) Then
                                               ' Events: an empty log after a good reading, a short reply after a failed one.
                                               Dim e(100) As Byte
                                               e(0) = d(0)
                                               ' After a good reading, 101 bytes: the letter and
                                               ' ten empty records of ten bytes; otherwise just the
                                               ' letter.
                                               Return Pacchetto(If(modo = 0, e, e.Take(1)))
                                           End If
                                           ' Past the script the mode stays 2, wrong letter, until
                                           ' guarito, then 0.
                                           modo = If(m < copione.Length, copione(m), If(guarito, 0, 2))
                                           m += 1
                                           ' The same word for each sensor: S_NORMAL from bit 12
                                           ' up, bit 11 set and 491 below; the check after the
                                           ' first readings expects it to read as about 50.
                                           Dim w As Integer = (S_NORMAL << 12) Or &H800 Or 491
                                           Dim r As New List(Of Byte) From {d(0)}
                                           ' One two-byte word, low byte first, for each request
                                           ' byte after the letter.
                                           For i As Integer = 1 To d.Length - 1
                                               r.AddRange({CByte(w And 255), CByte(w >> 8)})
                                           Next
                                           ' Mode 1 drops the last byte, 2 swaps the letter for N,
                                           ' 3 spoils the checksum and 4 sends nothing.
                                           If modo = 1 Then r.RemoveAt(r.Count - 1)
                                           If modo = 2 Then r(0) = AscW("N"c)
                                           If modo = 4 Then Return New Byte() {}
                                           Return Pacchetto(r, modo = 3)
                                       End Function)
        Try
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            ' After the k-th event request the k-th reading has been counted.
            Dim dopo As Func(Of Integer, Boolean) = Function(k) Attendi(Function() Conta("e"c) >= k, 5)
            ' Two good readings: online, with the value.
            Assert.True(dopo(2))
            Assert.True(c.Online)
            Assert.InRange(c.Sensori(0).Valore, 49.9F, 50.1F)
            ' Readings 3 to 5 are short, wrong letter and bad checksum: each adds one to
            ' NumTimeout, giving 1, 2 and 3, and the panel stays online.
            For k As Integer = 3 To 5
                Assert.True(dopo(k))
                Assert.Equal(k - 2, c.NumTimeout)
                Assert.True(c.Online)
            Next
            ' Jump ahead: the sixth reading, with no reply, brings it to 14 and the panel stays
            ' online; the seventh, a wrong letter, is the fifteenth failure, which sets the panel
            ' offline and the counter back to 0.
            c.NumTimeout = 13
            Assert.True(dopo(6))
            Assert.Equal(14, c.NumTimeout)
            Assert.True(c.Online)
            Assert.True(dopo(7))
            Assert.Equal(0, c.NumTimeout)
            Assert.False(c.Online)
            Assert.True(Attendi(Function() Valore("SELECT Online FROM Centrali WHERE NumeroCentrale = 1").Equals(False), 7), "offline nel database")
            ' From now on each reading is good, so the panel comes back online with the counter at
            ' 0.
            guarito = True
            Assert.True(Attendi(Function() c.Online, 5))
            Assert.Equal(0, c.NumTimeout)
        Finally
            Ferma(socat, 62)
        End Try
    End Sub

    <Fact>
    Public Sub Server_EventiDieciPerLetturaUnaVoltaSolaAncheAMezzanotte()
        NuovoDb()
        Configura(63, {"0;CO;ppm;0;1;0;300;50;100;200;0"})
        ' Data of an e reply: the letter, four records of ten bytes and sixty zero bytes, so ten
        ' records in all.
        Dim blocco As New List(Of Byte) From {AscW("e"c)}
        blocco.AddRange(Record(E_AVVIO, 0, 5, 0, 1, 0))
        blocco.AddRange(Record(E_ALARM, 13, 45, 0, 2, 250))
        ' Hour 24: no row with progressive 3 is expected below.
        blocco.AddRange(Record(E_ALARM, 24, 0, 0, 3, 250))
        blocco.AddRange(Record(E_TACIT, 13, 46, 0, 4, 0))
        blocco.AddRange(New Byte(59) {})
        ' M: the sensor normal and enabled. Every e gets the same ten records, but the second a short reply.
        Dim socat As Process = Pari(63, Function(d)
                                           ' Take caps the reply at the letter and one word, 0
                                           ' then &H28, which fits the request of a one-sensor
                                           ' panel; longer requests get no more.
                                           If d(0) = AscW("M"c) Then Return Pacchetto(d.Take(1).Concat({CByte(0), CByte(&H28)}).Take(d.Length * 2 - 1))
                                           ' Pari records a request only after its reply is built,
                                           ' so during the second e request Conta gives 1 and that
                                           ' reply is cut to the letter.
                                           If Conta("e"c) = 1 Then Return Pacchetto(d.Take(1))
                                           Return Pacchetto(blocco)
                                       End Function)
        Try
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            ' Five M requests leave time for several e requests.
            Assert.True(Attendi(Function() Conta("M"c) >= 5, 10))
            SyncLock Richieste
                ' Each e request carries a start index, low byte first: 0, then 10; the short
                ' reply makes the program ask for 10 again, and only then does it go on to 20.
                Assert.Equal({0, 10, 10, 20}, Richieste.Where(Function(d) d(0) = AscW("e"c)).Take(4).Select(Function(d) d(1) + d(2) * 256))
            End SyncLock
            ' The replies repeat the same records, yet each is stored once; the date comes from
            ' the date word, 14 March 2024, and the record with hour 24 gives no row.
            Assert.Equal({"1|10|#0:5:0 3/14/2024#|Control panel POWER ON", "2|1|#13:45:0 3/14/2024#|ALARM sensor (1) CO Value 250.00 ppm", "4|3|#13:46:0 3/14/2024#|ALARM RESET"},
                         Righe("SELECT Progressivo, TipoEvento, DataTesto, Testo FROM Eventi WHERE NumeroCentrale = 1 ORDER BY Progressivo"))
        Finally
            Ferma(socat, 63)
        End Try
    End Sub

    <Fact>
    Public Sub Server_LetturaConfigurazioneSalvataESegnalata()
        NuovoDb()
        Configura(64, {"0;vecchio;ppm;0;1;0;100;10;20;30;0", "4;tolto;ppm;0;1;0;100;10;20;30;0"})
        Globale.MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome) VALUES (2, 5, 'altra')")
        Dim pannello As Process = Centrale(64, Quattro)
        Try
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            Dim segnalate As New List(Of Integer)
            AddHandler c.EventoAggiornaControlli, Sub(n) segnalate.Add(n)
            ' Asks the worker to read the panel's configuration; when done it clears the flag and
            ' raises EventoAggiornaControlli with the panel number.
            c.ReadConfig = True
            Assert.True(Attendi(Function() segnalate.Count > 0, 10), "EventoAggiornaControlli")
            Assert.Equal({1}, segnalate)
            Assert.False(c.ReadConfig)
            ' Sensors 1 to 4 now come from the panel; sensor 5, the old tolto, is no longer
            ' configured.
            Assert.Equal({True, True, True, True, False}, c.Sensori.Take(5).Select(Function(s) s.Configurato))
            ' O2's thresholds as the panel reports them in its third line.
            Assert.Equal({19.5F, 18.0F, 17.0F}, c.Sensori(2).Soglie)
            ' Mark and sweep: the panel's sensors rewritten, the one it no longer has deleted,
            ' another panel's left alone.
            Dim salvati() As String = {"1|1|CO box 1|ppm|0|1|300|200|0", "1|2|CH4 box 2|%LIE|0|1|100|40|0", "1|3|O2 box 3|%vol|1|1|25|17|0", "1|4|NH3 box 4|ppm|0|0|100|50|0", "2|5|altra||||||"}
            Const Sql As String = "SELECT NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, AbilFlag, FsMax, Soglia2, UpdateFlag FROM Sensori ORDER BY NumeroCentrale, NumeroSensore"
            ' UpdateFlag is 0 in each row of panel 1, and panel 2's row keeps its empty fields.
            Assert.Equal(salvati, Righe(Sql))

            ' One failed write rolls the whole change back.
            Assert.True(c.SuspendBackground(5000))
            ' Makes the save fail on sensor 3: an update leaving its UpdateFlag at 0 is aborted
            ' with the message bloccato.
            Globale.MainCn.Execute("CREATE TRIGGER Blocca BEFORE UPDATE ON Sensori WHEN NEW.NumeroSensore = 3 AND NEW.UpdateFlag = 0 BEGIN SELECT RAISE(ABORT, 'bloccato'); END")
            c.Sensori(0).Nome = "nuovo"
            c.Sensori(3).Configurato = False
            ' The error box must name SaveConfig and the trigger's message, and the table must
            ' equal the earlier save, with neither the new name of sensor 1 nor the removal of
            ' sensor 4.
            Rispondi(Sub() c.SaveConfig(), "OK")
            Assert.Contains(Messaggi, Function(m) m.Contains("SaveConfig") And m.Contains("bloccato"))
            Assert.Equal(salvati, Righe(Sql))
            c.ResumeBackground()
        Finally
            Ferma(pannello, 64)
        End Try
    End Sub

    <Fact>
    Public Sub FrmCentrale_IndicatoriStatiContatoriERipristino()
        NuovoDb()
        ' CO normal, CH4 over full scale (fault), O2 normal, NH3 disabled.
        Dim righe() As String = {Quattro(0).Replace(";250", ";12.5"), Quattro(1).Replace(";3", ";150"), Quattro(2).Replace(";18.5", ";20.9"), Quattro(3)}
        Configura(65, righe)
        Dim pannello As Process = Centrale(65, righe)
        ' An MDI host, since FrmCentrale is shown as a child window.
        Dim principale As New Form With {.IsMdiContainer = True, .Size = New Drawing.Size(900, 700)}
        Dim frm As New FrmCentrale With {.NCen = 1, .MdiParent = principale}
        Try
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            principale.Show()
            frm.Show()
            Dim cicli As Integer
            AddHandler c.EventoAggiornaCentrale, Sub(a, b) Interlocked.Increment(cicli)
            ' Find with True also searches nested controls.
            Dim pan As Control = frm.Controls.Find("Pannello", True).Single()
            Dim barra As ToolStripItemCollection = frm.Controls.OfType(Of StatusStrip)().Single().Items
            Dim g() As AGauge = pan.Controls.OfType(Of AGauge)().ToArray()
            Assert.Equal({"Indicatore0", "Indicatore1", "Indicatore2", "Indicatore3"}, g.Select(Function(x) x.Name))
            Assert.Equal({"CO box 1", "ppm", "0", "300"}, {g(0).GaugeLabels(0).Text, g(0).GaugeLabels(1).UM, g(0).MinValue.ToString(), g(0).MaxValue.ToString()})
            Dim bande As Func(Of AGauge, String) = Function(x) String.Join(" ", x.GaugeRanges.Select(Function(r) r.StartValue & "-" & r.EndValue))
            ' Bands run from the bottom of the scale through Soglia0, Soglia1 and Soglia2 to
            ' FsMax: 0-50 50-100 100-200 200-300 for CO; for O2, where lower is worse, they run
            ' downwards from FsMax 25 through 19.5, 18 and 17 to 0.
            Assert.Equal("0-50 50-100 100-200 200-300", bande(g(0)))
            Assert.Equal("19.5-25 18-19.5 17-18 0-17", bande(g(2)))

            ' View > Compact and Normal.
            frm.ShowSintetico()
            ' Compact: height 20 and Sintetico True, which CInt turns into -1; normal: height 150
            ' and False.
            Assert.All(g, Sub(x) Assert.Equal({20, -1}, {x.Height, CInt(x.Sintetico)}))
            frm.ShowNormal()
            Assert.All(g, Sub(x) Assert.Equal({150, 0}, {x.Height, CInt(x.Sintetico)}))

            ' First reading: the status bar shows ONLINE and only CH4, over full scale, is in
            ' fault.
            Assert.True(Attendi(Function() barra("LblStato").Text = "ONLINE" And g(1).InManomissione And Not g(0).InManomissione, 10), "prima lettura")
            Assert.InRange(g(0).Value, 12.0F, 13.0F)
            ' The second label shows the value with two decimals.
            Assert.Equal(String.Format("{0:0.00}", g(0).Value), g(0).GaugeLabels(1).Text)
            Assert.Equal({False, True, False, False}, g.Select(Function(x) x.InManomissione))
            Assert.Equal({False, False, False, False}, g.Select(Function(x) x.InAllarme))
            Assert.Equal({False, False, False, True}, g.Select(Function(x) x.Disabilitato))
            ' STATION_BAR is filled with 0 and 1 here, and with 1 and 1 once CO is in alarm below.
            Assert.Equal(String.Format(ResMan.GetString("STATION_BAR"), 0, 1), barra("LblErrori").Text)

            ' Minimized, the window stays so while nothing changes and comes back on a new alarm.
            frm.WindowState = FormWindowState.Minimized
            Dim n As Integer = cicli
            ' Two cycles without a change leave the window minimized.
            Assert.True(Attendi(Function() cicli >= n + 2, 5))
            Assert.Equal(FormWindowState.Minimized, frm.WindowState)
            ' Only CO goes back to its line from Quattro, with the value 250, which is an alarm.
            File.WriteAllLines(FileSensori, {Quattro(0)}.Concat(righe.Skip(1)))
            Assert.True(Attendi(Function() g(0).InAllarme, 5), "allarme")
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
            Assert.Equal(String.Format(ResMan.GetString("STATION_BAR"), 1, 1), barra("LblErrori").Text)

            ' Line down: OFFLINE, and the window comes back too.
            frm.WindowState = FormWindowState.Minimized
            ' Killing the panel stops the replies; NumTimeout is pushed up to 14 on each check, so
            ' the next failed reading is the fifteenth and takes the panel offline.
            pannello.Kill()
            Assert.True(Attendi(Function()
                                    If c.NumTimeout < 14 Then c.NumTimeout = 14
                                    Return barra("LblStato").Text = "OFFLINE"
                                End Function, 10), "offline")
            Assert.Equal(FormWindowState.Normal, frm.WindowState)

            ' The user cannot close it; the program can.
            frm.Close()
            Assert.False(frm.IsDisposed)
            frm.AutoClosing = True
            frm.Close()
            Assert.True(frm.IsDisposed)
            ' VB keeps an event's handlers in a private field named after it with Event added; the
            ' disposed window must have left that list.
            Assert.DoesNotContain(CType(Campo(c, "EventoAggiornaCentraleEvent"), [Delegate]).GetInvocationList(), Function(d) d.Target Is frm)
        Finally
            Ferma(pannello, 65)
            ' Lets the child close when its MDI parent closes.
            frm.AutoClosing = True
            principale.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FrmRemote_RigheDelDisplayETastoInviatoUnaVolta()
        NuovoDb()
        Configura(66, Quattro)
        Dim pannello As Process = Centrale(66, Quattro)
        Dim frm As New FrmRemote With {.NCen = 1}
        Try
            Rispondi(Sub() Globale.LoadConfig())
            Dim c As ClCentrale = Globale.Centrali(1)
            frm.Show()
            ' Showing the remote window puts the panel into remote mode.
            Assert.True(c.Remote)
            Dim mostrate As New List(Of String), cicli As Integer
            ' Each display update's text is kept; it comes from another thread, hence the lock.
            AddHandler c.EventoAggiornaRemoto, Sub(a, b)
                                                   SyncLock mostrate
                                                       mostrate.Add(b)
                                                   End SyncLock
                                               End Sub
            AddHandler c.EventoAggiornaCentrale, Sub(a, b) Interlocked.Increment(cicli)
            Dim riga0 As Control = frm.Controls("LblRiga0"), riga1 As Control = frm.Controls("LblRiga1")
            Assert.True(Attendi(Function() riga1.Text.StartsWith("CO box 1"), 5), "display")
            Assert.StartsWith("GAS DETECTION PANEL", riga0.Text)
            ' Both display lines are 40 characters.
            Assert.Equal({40, 40}, {riga0.Text.Length, riga1.Text.Length})

            ' A key typed in the window: the panel shows its next sensor, and the key goes once.
            Chiama(frm, "OnKeyPress", New KeyPressEventArgs("x"c))
            Assert.True(Attendi(Function() riga1.Text.StartsWith("CH4 box 2"), 5), "tasto")
            SyncLock mostrate
                mostrate.Clear()
            End SyncLock
            ' Four more display updates, all still on CH4, show that the key went only once, and
            ' RemoteKey is back at 0.
            Assert.True(Attendi(Function() mostrate.Count >= 4, 5))
            SyncLock mostrate
                Assert.All(mostrate, Sub(r) Assert.StartsWith("CH4 box 2", r))
            End SyncLock
            Assert.Equal(0, c.RemoteKey)

            ' Closing gives the panel back to the polling.
            Dim n As Integer = cicli
            ' Closing ends remote mode, removes the window's handler and lets the normal readings
            ' resume.
            DirectCast(frm.Controls("CmdChiudi"), Button).PerformClick()
            Assert.False(c.Remote)
            Assert.DoesNotContain(CType(Campo(c, "EventoAggiornaRemotoEvent"), [Delegate]).GetInvocationList(), Function(d) d.Target Is frm)
            Assert.True(Attendi(Function() cicli > n, 5), "lettura ripresa")
        Finally
            Ferma(pannello, 66)
            frm.Dispose()
        End Try
    End Sub

#Region "Aiuti"

    ' An event record of 14 March 2024 as the panel sends it.
    Private Function Record(ByVal tipo As Integer, ByVal ore As Integer, ByVal minuti As Integer, ByVal sensore As Integer, ByVal id As Integer, ByVal v As Single) As Byte()
        ' w0 holds the type in bits 0-4, the hour from bit 5 and the minutes from bit 10; w1 holds
        ' day 14, month 3 from bit 5 and year 24 from bit 9. For 13:45, 13 << 5 = 416 and 45 << 10
        ' = 46080 are added to the type. A record is these two words low byte first, the sensor,
        ' the id and the four bytes of v: ten bytes.
        Dim w0 As Integer = tipo Or (ore << 5) Or (minuti << 10), w1 As Integer = 14 Or (3 << 5) Or (24 << 9)
        Return {CByte(w0 And 255), CByte(w0 >> 8), CByte(w1 And 255), CByte(w1 >> 8), CByte(sensore), CByte(id)}.Concat(BitConverter.GetBytes(v)).ToArray()
    End Function

    ' Panel 1 on COM<porta>, with the sensors of the stand-in's lines.
    Private Sub Configura(ByVal porta As Integer, ByVal righe() As String)
        Globale.MainCn.Execute(String.Format("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (1, 'Reparto', {0}, 0)", porta))
        For Each r As String In righe
            Dim c() As String = r.Split(";"c)
            Globale.MainCn.Execute(String.Format("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, AbilFlag, FsMin, FsMax, Soglia0, Soglia1, Soglia2) VALUES (1, {0}, '{1}', '{2}', {3}, {4}, {5}, {6}, {7}, {8}, {9})",
                                                 CInt(c(0)) + 1, c(1), c(2), c(3), c(4), c(5), c(6), c(7), c(8), c(9)))
        Next
    End Sub

    Private Function Centrale(ByVal porta As Integer, ByVal righe() As String) As Process
        ' A fresh lines file for each start; FileSensori keeps its path for later rewrites.
        FileSensori = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(FileSensori, righe)
        Dim p As Process = Process.Start(New ProcessStartInfo("sh", String.Format("""{0}"" ""{1}"" {2} ""{3}""",
            Path.Combine(Radice, "stubs", "CE700Panel", "start-panel.sh"), Environment.CurrentDirectory, porta, FileSensori)) With {.UseShellExecute = False})
        Assert.True(Attendi(Function() File.Exists("COM" & porta), 5), "pty")
        Return p
    End Function

    ''' <summary>
    ''' A peer of the test's own on COM&lt;porta&gt;: socat passes the program's packets to it, and
    ''' risposta gives the bytes sent back for the data of each one (kept in Richieste).
    ''' </summary>
    Private Function Pari(ByVal porta As Integer, ByVal risposta As Func(Of Byte(), Byte())) As Process
        ' socat makes a pty linked as COM<porta>, raw and without echo, and joins it to its
        ' standard input and output, which this thread reads and writes.
        Dim p As Process = Process.Start(New ProcessStartInfo("socat", String.Format("PTY,link=COM{0},raw,echo=0 STDIO", porta)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Dim t As New Thread(Sub()
                                Try
                                    Dim inp As Stream = p.StandardOutput.BaseStream, outp As Stream = p.StandardInput.BaseStream
                                    ' Each packet is STX, a destination byte, the length, that
                                    ' many data bytes and a checksum byte, which is read but not
                                    ' checked.
                                    Do
                                        Do
                                        Loop Until CByte(inp.ReadByte()) = CE700Proto.STX
                                        inp.ReadByte()
                                        Dim dati(CByte(inp.ReadByte()) - 1) As Byte
                                        For i As Integer = 0 To dati.Length - 1
                                            dati(i) = CByte(inp.ReadByte())
                                        Next
                                        inp.ReadByte()
                                        ' The reply is built before the request is added, so Conta
                                        ' inside risposta does not yet count the current request.
                                        Dim r() As Byte = risposta(dati)
                                        SyncLock Richieste
                                            Richieste.Add(dati)
                                        End SyncLock
                                        outp.Write(r, 0, r.Length)
                                        outp.Flush()
                                    Loop
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
        ' Waits for socat's link in the working directory.
        Assert.True(Attendi(Function() File.Exists("COM" & porta), 5), "pty")
        Return p
    End Function

    Private Function Conta(ByVal lettera As Char) As Integer
        SyncLock Richieste
            ' Counts requests by their first data byte, the command letter.
            Return Richieste.Where(Function(d) d(0) = AscW(lettera)).Count()
        End SyncLock
    End Function

    ' A reply: STX, destination 0, length, data, XOR of length and data (spoiled on request).
    Private Function Pacchetto(ByVal dati As IEnumerable(Of Byte), Optional ByVal guasto As Boolean = False) As Byte()
        Dim r As New List(Of Byte) From {CE700Proto.STX, 0, CByte(dati.Count())}
        r.AddRange(dati)
        Dim cs As Byte = 0
        ' The XOR starts after STX, and the destination 0 leaves it unchanged. For data {1, 2} the
        ' length is 2, so 2 Xor 1 Xor 2 = 1.
        For i As Integer = 1 To r.Count - 1
            cs = cs Xor r(i)
        Next
        ' A spoiled checksum is the bitwise inverse, so it cannot match.
        r.Add(If(guasto, Not cs, cs))
        Return r.ToArray()
    End Function

    Private Function Righe(ByVal sql As String) As String()
        Dim res As New List(Of String)
        Using rs As New SW700NETClient.TCSDB.Recordset(Globale.MainCn, sql, False, True)
            Do Until rs.EOF
                ' Fields joined with bars; an empty field shows as nothing between them, as in
                ' panel 2's row in the configuration test.
                res.Add(String.Join("|", Enumerable.Range(0, rs.FieldsCount()).Select(Function(i) rs.FieldsStr(i))))
                rs.MoveNext()
            Loop
        End Using
        Return res.ToArray()
    End Function

    ''' <summary>
    ''' Stops the workers while the windows are served (their refresh is an Invoke), closes them
    ''' as the program does, and ends the peer.
    ''' </summary>
    Private Sub Ferma(ByVal p As Process, ByVal porta As Integer)
        For Each c As ClCentrale In Globale.Centrali.Values
            ' StopBackground runs on its own thread while Attendi pumps the messages its Invoke
            ' needs, for up to 10 s.
            Dim t As New Thread(AddressOf c.StopBackground)
            t.Start()
            Attendi(Function() Not t.IsAlive, 10)
            ' Chiudi runs under Rispondi, so a message box it raises is answered.
            Rispondi(Sub() c.Chiudi())
        Next
        Globale.Centrali.Clear()
        ' The peer is ended if still running, and the COM link is removed.
        If Not p.HasExited Then p.Kill()
        p.WaitForExit(2000)
        File.Delete("COM" & porta)
    End Sub

#End Region

End Class
