Imports SW700NETClient.TCSDB

Public Class DatabaseTest

    <Fact>
    Public Sub Recordset_CursoreAggiuntaModificaECancellazione()
        NuovoDb()
        For n As Integer = 1 To 3
            Globale.MainCn.Execute(String.Format("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES ({0}, 'C{0}', {0}, 0)", n))
        Next
        Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Centrali ORDER BY NumeroCentrale", True)
            ' A freshly opened recordset with rows sits on the first row at Position 0, with
            ' neither EOF nor BOF.
            Assert.Equal({0, False, False}, {rs.Position, rs.EOF, rs.BOF})
            rs.MoveNext()
            rs.MoveNext()
            Assert.Equal(3, rs.FieldsInt("NumeroCentrale"))
            ' Moving past the third row gives Position -1 with EOF. MovePrevious from there goes
            ' back to the last row, 3.
            rs.MoveNext()
            Assert.Equal({-1, True, False}, {rs.Position, rs.EOF, rs.BOF})
            rs.MovePrevious()
            Assert.Equal(3, rs.FieldsInt("NumeroCentrale"))
            rs.MoveLast()
            rs.MovePrevious()
            rs.MovePrevious()
            Assert.Equal(1, rs.FieldsInt("NumeroCentrale"))
            ' Moving before the first row gives Position -1 with BOF. A second MovePrevious stays
            ' there instead of failing.
            rs.MovePrevious()
            Assert.Equal({-1, False, True}, {rs.Position, rs.EOF, rs.BOF})
            rs.MovePrevious()
            Assert.Equal({-1, False, True}, {rs.Position, rs.EOF, rs.BOF})

            rs.MoveFirst()
            ' Deleting the first row leaves the cursor at Position 0 on the next row (2), not on
            ' an empty slot.
            rs.Delete()
            Assert.Equal({0, False, False}, {rs.Position, rs.EOF, rs.BOF})
            Assert.Equal(2, rs.FieldsInt("NumeroCentrale"))
            ' The new value only reaches the table through Update. The second recordset reads it
            ' back as "2 Nuova".
            rs("Descrizione") = "Nuova"
            rs.Update()
            rs.MoveLast()
            ' Deleting the last row moves past the end, so Position is -1 and EOF is set.
            rs.Delete()
            Assert.Equal({-1, True, False}, {rs.Position, rs.EOF, rs.BOF})

            ' AddNew enters add mode. A successful Update returns True and leaves that mode, so
            ' IsAddNew is False.
            rs.AddNew()
            rs("NumeroCentrale") = 7
            rs("Porta") = 9
            rs("Descrizione") = "Aggiunta"
            rs("Online") = 1
            Assert.True(rs.Update())
            Assert.False(rs.IsAddNew)
        End Using
        Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Centrali ORDER BY NumeroCentrale", False)
            ' Rows 1 and 3 were deleted and 7 was added, so exactly rows 2 and 7 remain in
            ' NumeroCentrale order.
            Assert.Equal(2, rs.RecordCount)
            Assert.Equal("2 Nuova", rs.FieldsInt("NumeroCentrale") & " " & rs.FieldsStr("Descrizione"))
            rs.MoveNext()
            ' FieldsInt takes a column index as well as a name. FieldsBoolean turns the stored 1
            ' in Online into True.
            Assert.Equal("7 9 Aggiunta True", String.Join(" ", rs.FieldsInt(0), rs.FieldsInt("Porta"), rs.FieldsStr("Descrizione"), rs.FieldsBoolean("Online")))
        End Using
    End Sub

    <Fact>
    Public Sub Recordset_QueryErrataOVuotaDaEOFeBOFSenzaEccezione()
        NuovoDb()
        Rispondi(Sub()
                     ' A query on a table that does not exist must not throw and must leave both
                     ' EOF and BOF set. Assert.Empty below also requires that no message was
                     ' shown.
                     Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Inesistente", False, False)
                         Assert.True(rs.EOF And rs.BOF)
                     End Using
                     Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Centrali", True, False)
                         ' On an empty table, MoveNext and Delete change nothing. Position stays
                         ' -1 with EOF and BOF both set, and Update returns False.
                         rs.MoveNext()
                         rs.Delete()
                         Assert.Equal({-1, True, True}, {rs.Position, rs.EOF, rs.BOF})
                         Assert.False(rs.Update())
                     End Using
                 End Sub)
        Assert.Empty(Messaggi)
        ' A row already deleted by someone else: the failure is shown and thrown, and the row stays readable.
        Globale.MainCn.Execute("INSERT INTO EMail (Utente, EMail) VALUES ('Rossi', 'rossi@impianto.it')")
        Rispondi(Sub()
                     Using rs As New Recordset(Globale.MainCn, "SELECT * FROM EMail", True, False)
                         Globale.MainCn.Execute("DELETE FROM EMail")
                         Assert.ThrowsAny(Of Exception)(Sub() rs.Delete())
                         Assert.Equal("Rossi", rs.FieldsStr("Utente"))
                     End Using
                 End Sub, "OK")
        Assert.Single(Messaggi)
    End Sub

    <Fact>
    Public Sub Recordset_BindSullaRigaCorrente()
        NuovoDb()
        Globale.MainCn.Execute("INSERT INTO Eventi (NumeroCentrale, Data, Testo) VALUES (1, #1/1/2026 0:0:0#, 'primo')")
        Globale.MainCn.Execute("INSERT INTO Eventi (NumeroCentrale, Data, Testo) VALUES (1, #2/2/2026 0:0:0#, 'secondo')")
        ' The form is shown so its controls get a binding context and the bindings fill them with
        ' the row's values.
        Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Eventi ORDER BY Id", True), frm As New Form(), txt As New TextBox With {.Name = "TxtTesto"}, dt As New DateTimePicker()
            frm.Controls.AddRange({txt, dt})
            frm.Show()
            rs.MoveNext()
            ' Bind attaches to the current row, which is the second one after MoveNext, so the
            ' text box shows "secondo".
            rs.Bind(txt, "Testo")
            rs.Bind(dt, "Data", Date.Today)
            Assert.Equal({"secondo", "02/02/2026"}, {txt.Text, dt.Value.ToString("dd/MM/yyyy")})
            txt.Text = "cambiato"
            dt.Value = New Date(2026, 3, 3)
            ' WriteValue pushes the edited control values into the row, and Update then stores
            ' them. The checks below require that only row 2 changed.
            txt.DataBindings(0).WriteValue()
            dt.DataBindings(0).WriteValue()
            rs.Update()
        End Using
        Assert.Equal("primo", Valore("SELECT Testo FROM Eventi WHERE Id = 1"))
        Assert.Equal("cambiato", Valore("SELECT Testo FROM Eventi WHERE Id = 2"))
        Assert.Equal(New Date(2026, 3, 3), CDate(Valore("SELECT Data FROM Eventi WHERE Id = 2")))
    End Sub

    <Fact>
    Public Sub Connection_TransazioneAnnullataOConfermata()
        NuovoDb()
        Dim cn As Connection = Globale.MainCn
        cn.BeginTrans()
        cn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (1, 'A', 1, 0)")
        Assert.True(cn.TransazioneAttiva())
        cn.RollBackTrans()
        Assert.False(cn.TransazioneAttiva())
        ' The rollback undid the insert, so the table is empty again.
        Assert.Equal(0L, CLng(Valore("SELECT COUNT(*) FROM Centrali")))

        cn.BeginTrans()
        ' A second BeginTrans while one is open must not throw; it shows exactly one message. The
        ' outer transaction stays open: the commit below stores both inserted rows, for a count of
        ' 2.
        Rispondi(Sub() cn.BeginTrans())
        Assert.Single(Messaggi)
        cn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (1, 'A', 1, 0)")
        ' WHERE 0=1 opens an empty recordset used only to add a row through the same connection,
        ' so that row is part of the open transaction.
        Using rs As New Recordset(cn, "SELECT * FROM Centrali WHERE 0=1", True)
            rs.AddNew()
            rs("NumeroCentrale") = 2
            rs.Update()
        End Using
        cn.CommitTrans()
        Assert.False(cn.TransazioneAttiva())
        Assert.Equal(2L, CLng(Valore("SELECT COUNT(*) FROM Centrali")))
    End Sub

    <Fact>
    Public Sub ConfigDB_MostraESalvaIlPercorso()
        Dim db As String = NuovoDb()
        Dim visto As String = Nothing
        Try
            Using frm As New FrmConfigDB
                ' ShowDialog blocks, so the checks are queued with BeginInvoke. They run on the
                ' dialog's UI thread once it is showing: read the path shown, type a new one, then
                ' press save.
                Rispondi(Sub() frm.ShowDialog(), "OK",
                         Sub(f) f.BeginInvoke(Sub()
                                                  visto = frm.TxtDatabase.Text
                                                  frm.TxtDatabase.Text = "/tmp/altro.accdb"
                                                  frm.CmdSalva.PerformClick()
                                              End Sub))
            End Using
            ' The dialog must show the database path that NuovoDb returned.
            Assert.Equal(db, visto)
            Assert.Equal("/tmp/altro.accdb", Impostazioni.DBPath)
            ' Saving shows only the restart notice.
            Assert.Equal(New String() {Globale.ResMan.GetString("APP_RESTART")}, Messaggi.ToArray())
        Finally
            ' Restoring DBPath in Finally keeps a failed assertion from leaving the setting on the
            ' test path.
            Impostazioni.DBPath = db
        End Try
    End Sub

    <Fact>
    Public Sub TimerDelete_CancellaLoStoricoOltreSeiMesi()
        NuovoDb()
        Dim limite As Date = Date.Now.AddMonths(-6).Date
        ' Dates are relative to midnight six months ago. Thirty days before that, and 23:00 on
        ' that same day, must be deleted. One minute past the next midnight, and now, must be
        ' kept. So the cut falls between the limit day's 23:00 and the following 00:01.
        Dim date_() As Date = {limite.AddDays(-30), limite.AddHours(23), limite.AddDays(1).AddMinutes(1), Date.Now}
        Using rs As New Recordset(Globale.MainCn, "SELECT * FROM StoricoValori WHERE 0=1", True, True)
            For i As Integer = 0 To date_.Length - 1
                rs.AddNew()
                rs("NumeroCentrale") = 1
                rs("NumeroSensore") = 1
                rs("DataOra") = date_(i)
                rs("Valore") = i
                rs.Update()
            Next
        End Using
        Using main As New FrmMain
            ' The tick handler is called directly with a Nothing sender. Afterwards the timer must
            ' still be enabled, and it is then stopped so it cannot fire after the test.
            Rispondi(Sub() Chiama(main, "TimerDelete_Tick", Nothing, EventArgs.Empty))
            Assert.True(main.TimerDelete.Enabled)
            main.TimerDelete.Stop()
        End Using
        ' Joining the messages into one string makes any unexpected message text visible when the
        ' assertion fails.
        Assert.Equal("", String.Join("|", Messaggi))
        Assert.Equal(2L, CLng(Valore("SELECT COUNT(*) FROM StoricoValori")))
        ' Only the rows with Valore 2 and 3, the two recent dates, survive the purge.
        Assert.Equal(2L, CLng(Valore("SELECT COUNT(*) FROM StoricoValori WHERE Valore >= 2")))
    End Sub

    <Fact>
    Public Sub ConfigCentrale_AggiungeAggiornaEliminaConControlli()
        NuovoDb()
        ' Station 2 gets a sensor and an event while station 1 keeps one sensor. The final counts
        ' check that deleting station 2 also removes its sensor and event rows, but not station
        ' 1's sensor.
        Globale.MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome) VALUES (1, 1, 'CO')")
        Globale.MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome) VALUES (2, 1, 'CH4')")
        Globale.MainCn.Execute("INSERT INTO Eventi (NumeroCentrale, TipoEvento) VALUES (2, 10)")
        Dim liste As New List(Of String)
        Using frm As New FrmConfigCentrale
            Dim memo = Sub(numero As String, porta As String, descrizione As String)
                           frm.TxtNumero.Text = numero
                           frm.TxtPorta.Text = porta
                           frm.TxtDescrizione.Text = descrizione
                           frm.CmdMemo.PerformClick()
                       End Sub
            Dim lista = Sub() liste.Add(String.Join(";", frm.ListaCentrali.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(si) si.Text)))))
            Rispondi(Sub() frm.ShowDialog(), "Yes",
                     Sub(f) f.BeginInvoke(Sub()
                                              ' Number "0" and an empty number each give
                                              ' STATION_NOTVALID, and an empty port gives
                                              ' COMPORT_NOTVALID. Each rejected save shows one
                                              ' message and adds no row.
                                              memo("0", "3", "X")
                                              memo("", "3", "X")
                                              memo("1", "", "X")
                                              memo("1", "3", "Caldaia")
                                              memo("2", "4", "Magazzino")
                                              ' Saving number 1 again updates that station's port
                                              ' and description instead of adding a duplicate. The
                                              ' list then holds "1|5|Caldaia nord;2|4|Magazzino".
                                              memo("1", "5", "Caldaia nord")
                                              lista()
                                              ' Selecting the second list item loads station 2
                                              ' into the text boxes, which is recorded as
                                              ' "2|4|Magazzino".
                                              frm.ListaCentrali.Items(1).Selected = True
                                              liste.Add(frm.TxtNumero.Text & "|" & frm.TxtPorta.Text & "|" & frm.TxtDescrizione.Text)
                                              ' Deleting shows the STATION_DEL message formatted
                                              ' with number 2, then the list keeps only station 1.
                                              frm.CmdElimina.PerformClick()
                                              lista()
                                              frm.CmdChiudi.PerformClick()
                                          End Sub))
        End Using
        Dim r As Resources.ResourceManager = Globale.ResMan
        ' The messages must appear in this order: two invalid numbers, the invalid port, the
        ' delete message for station 2, then the restart notice.
        Assert.Equal({r.GetString("STATION_NOTVALID"), r.GetString("STATION_NOTVALID"), r.GetString("COMPORT_NOTVALID"),
                      String.Format(r.GetString("STATION_DEL"), 2), r.GetString("APP_RESTART")}, Messaggi.ToArray())
        Assert.Equal({"1|5|Caldaia nord;2|4|Magazzino", "2|4|Magazzino", "1|5|Caldaia nord"}, liste.ToArray())
        Using rs As New Recordset(Globale.MainCn, "SELECT * FROM Centrali", False)
            Assert.Equal(1, rs.RecordCount)
            ' A station saved through the form is stored with Online False.
            Assert.Equal("1 5 Caldaia nord False", String.Join(" ", rs.FieldsInt("NumeroCentrale"), rs.FieldsInt("Porta"), rs.FieldsStr("Descrizione"), rs.FieldsBoolean("Online")))
        End Using
        Assert.Equal(1L, CLng(Valore("SELECT COUNT(*) FROM Sensori")))
        Assert.Equal("CO", Valore("SELECT Nome FROM Sensori"))
        Assert.Equal(0L, CLng(Valore("SELECT COUNT(*) FROM Eventi")))
    End Sub

End Class
