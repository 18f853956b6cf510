Imports System.Globalization
Imports System.IO
Imports ZedGraph

''' <summary>
''' Tests for the event list, the e-mail resend queue and the trend chart; each test first calls
''' NuovoDb and then inserts only the rows it needs.
''' </summary>
Public Class DatiTest

    ' Panel 2 loaded in client mode and stopped: sensor 3 "CO" (0..300 ppm, thresholds 50/100/200), sensor 5 "CH4".
    Private Sub Centrale()
        MainCn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (2, 'Reparto', 5, 0)")
        MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, FsMin, FsMax, Soglia0, Soglia1, Soglia2, AbilFlag) VALUES (2, 3, 'CO', 'ppm', 0, 0, 300, 50, 100, 200, 1)")
        MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, FsMin, FsMax, Soglia0, Soglia1, Soglia2, AbilFlag) VALUES (2, 5, 'CH4', '%LIE', 0, 0, 100, 10, 20, 30, 1)")
        ' Setting Server to False makes LoadConfig load in client mode; the Finally block sets it
        ' back to True even if loading or closing throws, so later tests see the server setting.
        Impostazioni("Server") = False
        Try
            Rispondi(Sub() Globale.LoadConfig())
            ' Centrali(2) can only be reached after LoadConfig has read the rows above, so the
            ' inserts must come before loading.
            Globale.Centrali(2).Chiudi()
        Finally
            Impostazioni("Server") = True
        End Try
    End Sub

    ' A date literal in one of the forms the program writes.
    Private Function Data(ByVal d As Date) As String
        ' Uses no leading zeros, month before day and a 24-hour clock; for example 9:05:07 becomes
        ' 9:5:7, and the result is wrapped in # as an Access date literal.
        Return d.ToString("#M/d/yyyy H:m:s#", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Writes one event row with fixed Progressivo 1, Valore 0 and an empty DataTesto; the text
    ''' goes into the SQL between single quotes as given, so test texts must not contain a quote.
    ''' </summary>
    Private Sub Evento(ByVal cen As Integer, ByVal d As Date, ByVal tipo As Integer, ByVal numero As Integer, ByVal testo As String)
        MainCn.Execute(String.Format("INSERT INTO Eventi (NumeroCentrale, Data, DataTesto, Progressivo, TipoEvento, Numero, Valore, Testo) VALUES ({0}, {1}, '', 1, {2}, {3}, 0, '{4}')", cen, Data(d), tipo, numero, testo))
    End Sub

    ''' <summary>
    ''' Joins one column of every row with "|" in row order, so one assertion checks both the
    ''' contents and the order; an empty table gives "".
    ''' </summary>
    Private Function Testi(ByVal t As DataTable, ByVal colonna As String) As String
        Return String.Join("|", t.Rows.Cast(Of DataRow).Select(Function(r) r(colonna).ToString()))
    End Function

    <Fact>
    Public Sub Eventi_OggiPoiFiltriTipoSensoreDateEStampa()
        NuovoDb()
        Centrale()
        ' The base is today at 10:00; the events fall at 11:00, 10:00 and 10:30 today, at 10:00
        ' three days earlier, and one more on panel 7 that no filter should ever return.
        Dim oggi As Date = Date.Today.AddHours(10)
        Evento(2, oggi.AddHours(1), E_AVVIO, 0, "Avvio")
        Evento(2, oggi, E_ALARM, 2, "Allarme CO")
        Evento(2, oggi.AddMinutes(30), E_ALARM, 4, "Allarme CH4")
        Evento(2, oggi.AddDays(-3), E_ALARM, 2, "Allarme vecchio")
        Evento(7, oggi, E_ALARM, 2, "Altra centrale")
        Dim titolo As String = Nothing, formule As String() = Nothing, righe As DataTable = Nothing
        Using f As New FrmEventi With {.NCen = 2}
            Rispondi(Sub()
                         f.Show()
                         ' On opening, only today's panel 2 events are listed, in time order:
                         ' 10:00 CO, 10:30 CH4, 11:00 Avvio.
                         Assert.Equal("Allarme CO|Allarme CH4|Avvio", Testi(f.GrigliaEventi.DataSource, "Message"))
                         ' Two sensors plus the "all" entry, which sits at index 0 (see the end of
                         ' this test).
                         Assert.Equal(3, f.CmbSensore.Items.Count)
                         Elemento.SelectComboElement(f.CmbEvento, E_AVVIO)
                         Assert.False(f.CmbSensore.Enabled)
                         Elemento.SelectComboElement(f.CmbEvento, E_ALARM)
                         Assert.True(f.CmbSensore.Enabled)
                         ' Value 2 selects the CO events, whose Numero is 2; the printed filter
                         ' later reads "Sensor: 3 CO", so the combo value is the event number and
                         ' not NumeroSensore.
                         Elemento.SelectComboElement(f.CmbSensore, 2)
                         f.CmdAggiorna.PerformClick()
                         ' The dates are unchecked after the first query, so older events come back.
                         Assert.Equal("Allarme vecchio|Allarme CO", Testi(f.GrigliaEventi.DataSource, "Message"))
                         Assert.Equal(140, f.GrigliaEventi.Columns(0).Width)
                         ' A type without a sensor drops the sensor filter.
                         Elemento.SelectComboElement(f.CmbEvento, E_AVVIO)
                         f.CmdAggiorna.PerformClick()
                         Assert.Equal("Avvio", Testi(f.GrigliaEventi.DataSource, "Message"))
                         Elemento.SelectComboElement(f.CmbEvento, E_ALARM)
                         Elemento.SelectComboElement(f.CmbSensore, 2)
                         ' Dates are set before they are checked; the range from four to three
                         ' days ago includes the event at 10:00 three days ago, so the end day
                         ' counts in full.
                         f.DataInizio.Value = Date.Today.AddDays(-4)
                         f.DataFine.Value = Date.Today.AddDays(-3)
                         f.DataInizio.Checked = True
                         f.DataFine.Checked = True
                         f.CmdAggiorna.PerformClick()
                         Assert.Equal("Allarme vecchio", Testi(f.GrigliaEventi.DataSource, "Message"))
                         ' Printing opens FrmReport; the handler below reads it and closes it.
                         f.CmdStampa.PerformClick()
                         ' Back to all types: the sensor choice returns to all and is disabled.
                         Elemento.SelectComboElement(f.CmbEvento, -1)
                         Assert.Equal(0, f.CmbSensore.SelectedIndex)
                         Assert.False(f.CmbSensore.Enabled)
                     End Sub, "OK",
                     Sub(r)
                         ' The report viewer's private fields are read through Campo to capture
                         ' its formulas and the grid it was given.
                         Dim viewer As Object = CType(r, FrmReport).Viewer
                         titolo = r.Text
                         formule = CType(Campo(viewer, "TxtFormule"), TextBox).Lines
                         righe = CType(Campo(viewer, "_Griglia"), DataGridView).DataSource
                         r.Close()
                     End Sub)
        End Using
        ' No message box may have appeared anywhere in the run.
        Assert.Equal("", String.Join("|", Messaggi))
        Assert.Equal(Globale.ResMan.GetString("REPORT_EVENTS"), titolo)
        ' The formulas carry the filters chosen on screen, with dates in the current culture's
        ' short format.
        Assert.Equal({"FTipoEventi = 'Event type: Alarm'", "FNumeroSensore = 'Sensor: 3 CO'",
                      "DataInizio = 'From date: " & Date.Today.AddDays(-4).ToShortDateString() & "'",
                      "DataFine = 'To date: " & Date.Today.AddDays(-3).ToShortDateString() & "'",
                      "Data = 'Date'", "Messaggio = 'Message'", "StampatoIl = 'Printed on'", "NrPag = 'Page'"}, formule)
        Assert.Equal("Allarme vecchio", Testi(righe, "Testo"))
        ' Report rows keep the event Numero (2), not the sensor number.
        Assert.Equal(2, righe.Rows(0)("Numero"))
    End Sub

    <Fact>
    Public Sub EmailDaSpedire_OltreCinquantaTentativiRispedisciEdElimina()
        NuovoDb()
        ' Tries 51, 50 and 60; only 51 and 60 are listed below, so the form shows rows with more
        ' than 50 tries, and 50 itself is left out.
        For Each n As Integer In {51, 50, 60}
            MainCn.Execute(String.Format("INSERT INTO InvioEMail (Utente, IndirizzoEMail, Soggetto, Messaggio, NrTentativi) VALUES ('U{0}', 'u{0}@x.it', 'S', 'M', {0})", n))
        Next
        Dim elenco As Func(Of ListView, String) = Function(l) String.Join("|", l.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Using f As New FrmEmailDaSpedire()
            Rispondi(Sub()
                         f.Show()
                         Assert.Equal("U51|U60", elenco(f.ListaEmail))
                         ' With no selection, both Resend and Delete only warn with
                         ' EMAIL_SELECT_ITEM.
                         f.CmdSpedisci.PerformClick()
                         f.CmdElimina.PerformClick()
                         Dim avviso As String = Globale.ResMan.GetString("EMAIL_SELECT_ITEM")
                         Assert.Equal({avviso, avviso}, Messaggi)
                         f.ListaEmail.Items(0).Selected = True
                         f.CmdSpedisci.PerformClick()
                         ' Resend keeps the row but resets its tries to 0, which also drops it
                         ' from the list.
                         Assert.Equal(0, CInt(Valore("SELECT NrTentativi FROM InvioEMail WHERE Utente = 'U51'")))
                         Assert.Equal("U60", elenco(f.ListaEmail))
                         f.ListaEmail.Items(0).Selected = True
                         ' Delete removes the row itself; at the end only U50 and U51 remain,
                         ' hence the count of 2.
                         f.CmdElimina.PerformClick()
                         Assert.Equal("", elenco(f.ListaEmail))
                     End Sub, "OK")
        End Using
        Assert.Equal(2, Messaggi.Count)
        Assert.Equal(0, CInt(Valore("SELECT COUNT(*) FROM InvioEMail WHERE Utente = 'U60'")))
        Assert.Equal(2, CInt(Valore("SELECT COUNT(*) FROM InvioEMail")))
    End Sub

    <Fact>
    Public Sub Grafico_CurveSoglieGiorniRiempimentoEdEsportazione()
        NuovoDb()
        Centrale()
        Dim oggi As Date = Date.Today.AddHours(8)
        ' Invariant culture keeps the decimal point in the values for the SQL text.
        Dim storico = Sub(sen As Integer, d As Date, v As Double) MainCn.Execute(String.Format(CultureInfo.InvariantCulture, "INSERT INTO StoricoValori (NumeroCentrale, NumeroSensore, DataOra, Valore) VALUES (2, {0}, {1}, {2})", sen, Data(d), v))
        ' Sensor 3 has 20 at 8:00 and -5 at 9:00 today, and 40 at 8:00 yesterday; the sensor 5
        ' value must not show on this chart.
        storico(3, oggi, 20)
        storico(3, oggi.AddHours(1), -5)
        storico(3, oggi.AddDays(-1), 40)
        storico(5, oggi, 7)
        Dim csv As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        ' NSen 2 selects CO, the same numbering as the event filter above.
        Using f As New FrmGrafico With {.NCen = 2, .NSen = 2}
            Rispondi(Sub()
                         f.Show()
                         Dim curve As CurveList = f.Grafico.GraphPane.CurveList
                         ' The sensor curve comes first, then one curve for each threshold
                         ' Soglia0..Soglia2.
                         Assert.Equal({"CO", "Pre-alarm 1", "Pre-alarm 2", "Alarm"}, curve.Select(Function(c) c.Label.Text))
                         ' Newest first; -5 is below FsMin and is drawn at FsMin.
                         Assert.Equal({0.0, 20.0}, Enumerable.Range(0, curve(0).Points.Count).Select(Function(i) curve(0).Points(i).Y))
                         ' Threshold curves are flat at 50, 100 and 200, with one point for each
                         ' sample in range (two today).
                         Assert.Equal({50.0, 50.0, 100.0, 200.0}, {curve(1).Points(0).Y, curve(1).Points(1).Y, curve(2).Points(0).Y, curve(3).Points(1).Y})
                         ' The default line type draws no fill; index 1 turns fill on for every
                         ' curve.
                         Assert.False(CType(curve(0), LineItem).Line.Fill.IsVisible)

                         ' Each day button moves both ends of the range by one day.
                         f.BtnGiornoMeno.PerformClick()
                         Assert.Equal({Date.Today.AddDays(-1), Date.Today.AddDays(-1)}, {f.DTInizio.Value.Date, f.DTFine.Value.Date})
                         f.CmbTipoLinea.SelectedIndex = 1
                         f.BtnAggiorna.PerformClick()
                         curve = f.Grafico.GraphPane.CurveList
                         Assert.Equal(40.0, curve(0).Points(0).Y)
                         ' Yesterday holds one sample, so the threshold curves shrink to one
                         ' point.
                         Assert.Equal(1, curve(3).Points.Count)
                         Assert.True(curve.All(Function(c) CType(c, LineItem).Line.Fill.IsVisible))

                         ' The export asks for the file name only when the range holds data.
                         f.BtnGiornoMeno.PerformClick()
                         ' Two days back there is no data, so export only reports EXPORT_NODATA
                         ' and no save dialog opens.
                         f.BtnEsporta.PerformClick()
                         Assert.Equal({Globale.ResMan.GetString("EXPORT_NODATA")}, Messaggi)
                         f.BtnGiornoPiu.PerformClick()
                         f.BtnGiornoPiu.PerformClick()
                         Assert.Equal({Date.Today, Date.Today}, {f.DTInizio.Value.Date, f.DTFine.Value.Date})
                         ' A file that cannot be written is reported.
                         f.BtnEsporta.PerformClick()
                         ' The first dialog run created a directory at the file path, so writing
                         ' failed and the error text names the handler and the path.
                         Assert.Equal(2, Messaggi.Count)
                         Assert.Contains("BtnEsporta: " & csv, Messaggi(1))
                         Directory.Delete(csv)
                         ' Once the directory is gone, the same path is written normally; by then
                         ' two messages exist, so the handler creates no directory.
                         f.BtnEsporta.PerformClick()
                     End Sub, "OK",
                     Sub(d)
                         ' The standard save dialog is reached through its owner field; the
                         ' handler fills the file name box and presses its save button.
                         Dim dlg As Object = Campo(d, "owner")
                         CType(Campo(dlg, "fileNameComboBox"), ComboBox).Text = csv
                         CType(Campo(dlg, "openSaveButton"), Button).PerformClick()
                         ' Only on the first export, with just the no-data message shown, is the
                         ' path blocked.
                         If Messaggi.Count = 1 Then Directory.CreateDirectory(csv)
                     End Sub)
        End Using
        Assert.Equal(2, Messaggi.Count)
        ' The header names are quoted and separated by ";", with a trailing ";"; rows come newest
        ' first, with the date in the current culture, quoted names and unquoted numbers.
        Assert.Equal({"""DataOra"";""NumeroCentrale"";""NomeCentrale"";""NumeroSensore"";""NomeSensore"";""Valore"";",
                      oggi.AddHours(1).ToString() & ";2;""Reparto"";3;""CO"";-5;",
                      oggi.ToString() & ";2;""Reparto"";3;""CO"";20;"}, File.ReadAllLines(csv))
        File.Delete(csv)
    End Sub

End Class
