' Shows the event log of one control unit, picked by NCen from Centrali, in a grid that can be
' filtered by event type, sensor and date range, and prints it as a report. On load the two combos
' are filled and the grid is loaded once. RiempiGriglia builds one WHERE tail from the controls
' and adds it to two queries. The short query feeds the grid, and the full one is copied into the
' report dataset. Printing refreshes first, then passes that dataset and the heading strings to
' the report. NCen must be set before the form loads, because loading reads Centrali(NCen).
Imports SW700NETClient.TCSDB
Imports CrystalDecisions.Shared

Public Class FrmEventi
    ''' <summary>
    ''' Index into Centrali, used by FillSensori and by both queries in RiempiGriglia.
    ''' </summary>
    Private _nCen As Integer
    Public Property NCen() As Integer
        Get
            Return _nCen
        End Get
        Set(value As Integer)
            _nCen = value
        End Set
    End Property
    Private Sub FrmEventi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillTipiEvento()
        FillSensori()
        ' Both dates are set to today and checked only for the first fill, so the form opens with
        ' today's events. They are then unchecked, so later refreshes apply no date filter unless
        ' the user checks a date again.
        DataInizio.Value = Date.Today
        DataFine.Value = Date.Today
        DataInizio.Checked = True
        DataFine.Checked = True
        RiempiGriglia()
        DataInizio.Checked = False
        DataFine.Checked = False
    End Sub
    Private Sub FillTipiEvento()
        Try
            CmbEvento.Items.Clear()
            ' Item 0 is ALL with tag -1. The filters test SelectedIndex > 0, so this first item
            ' always means no filter.
            Dim El As Elemento = New Elemento(-1, ResMan.GetString("ALL"))
            CmbEvento.Items.Add(El)
            ' TipiEvento is read from 1 to Count, and each item's tag is that index. The tag is
            ' later used both to look up Ha_Sensore and as the TipoEvento value in the query.
            For i As Integer = 1 To TipiEvento.Count
                El = New Elemento(i, TipiEvento(i).Descrizione)
                CmbEvento.Items.Add(El)
            Next
            CmbEvento.Enabled = False
            Elemento.SelectComboElement(CmbEvento, -1)
            CmbEvento.Enabled = True
        Catch ex As Exception
            ClTrace.PutMessage("FillTipiEvento", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub
    Private Sub CmbEvento_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CmbEvento.SelectedIndexChanged
        ' A tag below 0 means ALL. ALL, or a type without a sensor, resets the sensor choice to
        ' ALL and disables the sensor combo, so no hidden sensor filter is left.
        If CType(CmbEvento.SelectedItem, Elemento).IntTag >= 0 Then
            ' Only event types that carry a sensor keep the sensor combo usable.
            If TipiEvento(CType(CmbEvento.SelectedItem, Elemento).IntTag).Ha_Sensore Then
                CmbSensore.Enabled = True
            Else
                Elemento.SelectComboElement(CmbSensore, -1)
                CmbSensore.Enabled = False
            End If
        Else
            Elemento.SelectComboElement(CmbSensore, -1)
            CmbSensore.Enabled = False
        End If
    End Sub
    Private Sub FillSensori()
        Try
            CmbSensore.Items.Clear()
            Dim El As Elemento = New Elemento(-1, ResMan.GetString("ALL"))
            CmbSensore.Items.Add(El)
            ' The first 200 sensor slots are scanned, and unconfigured ones are skipped. The tag
            ' keeps the 0-based index used for the Numero filter, while the label shows it
            ' 1-based. For example, slot 4 named Pump is listed as "5 Pump" and filters on
            ' Numero=4.
            For i As Integer = 0 To 199
                If Centrali(NCen).Sensori(i).Configurato Then
                    El = New Elemento(i, String.Format("{0} {1}", i + 1, Centrali(NCen).Sensori(i).Nome))
                    CmbSensore.Items.Add(El)
                End If
            Next
            ' The combo starts disabled, and only CmbEvento_SelectedIndexChanged enables it, when
            ' the chosen type has a sensor.
            CmbSensore.Enabled = False
            Elemento.SelectComboElement(CmbSensore, -1)
        Catch ex As Exception
            ClTrace.PutMessage("FillSensori", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub
    Private firstTime As Boolean = True
    ''' <summary>
    ''' Report dataset kept for the life of the form. RiempiGriglia refills it, and CmdStampa hands
    ''' it to the report.
    ''' </summary>
    Private dset As DS_RptEventi = New DS_RptEventi()
    Private Sub RiempiGriglia()
        Dim strDG As String
        Dim strDset As String
        Dim rowSet As DataRow
        Dim WhereCond As String = ""
        Try
            ' The grid query keeps only two columns, renamed for display, while the report query
            ' takes every column. Both get the same filter tail, so grid and report show the same
            ' rows.
            strDG = String.Format("SELECT Data as [Date], Testo as Message FROM Eventi WHERE NumeroCentrale = {0}", Centrali(NCen).NrCentrale)
            strDset = String.Format("SELECT * FROM Eventi WHERE NumeroCentrale = {0}", Centrali(NCen).NrCentrale)
            If CmbEvento.SelectedIndex > 0 Then
                WhereCond = " AND TipoEvento=" & CType(CmbEvento.SelectedItem, Elemento).IntTag & " "
            End If
            If CmbSensore.SelectedIndex > 0 Then
                WhereCond = WhereCond & " AND Numero=" & CType(CmbSensore.SelectedItem, Elemento).IntTag & " "
            End If
            ' The start bound is written as a month/day/year literal with no time, so it begins at
            ' midnight of the chosen day.
            If DataInizio.Checked Then WhereCond = WhereCond & " AND Data>=#" & String.Format("{0:00}/{1:00}/{2:0000}", DataInizio.Value.Month, DataInizio.Value.Day, DataInizio.Value.Year) & "# "
            ' The end bound carries 23:59:00 on the chosen day, so that day's events up to that
            ' minute are included.
            If DataFine.Checked Then WhereCond = WhereCond & " AND Data<=#23:59:00 " & String.Format("{0:00}/{1:00}/{2:0000}", DataFine.Value.Month, DataFine.Value.Day, DataFine.Value.Year) & "# "
            If WhereCond <> "" Then
                strDG &= WhereCond
                strDset &= WhereCond
            End If
            strDG &= " ORDER BY Data"
            strDset &= " ORDER BY Data"
            'We put the query inside the USING statement:
            ' when Rs goes out of the using scope, its own Dispose method is called
            Using Rs As New Recordset(MainCn, strDG, False, True)
                GrigliaEventi.DataSource = Rs.Ds.Tables(0)
            End Using
            ' Column sizing runs on the first fill and when the refresh regenerated the columns
            ' (as Mono does), so later refreshes keep any widths the user has changed. Column 1
            ' takes the rest of the grid less 40 px. For example, an 800 px grid gives
            ' 800 - (140 + 40) = 620.
            If firstTime OrElse GrigliaEventi.Columns(0).AutoSizeMode <> DataGridViewAutoSizeColumnMode.None Then
                firstTime = False
                For i As Integer = 0 To GrigliaEventi.ColumnCount - 1
                    GrigliaEventi.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                Next
                GrigliaEventi.Columns(0).Width = 140
                GrigliaEventi.Columns(1).Width = GrigliaEventi.Width - (GrigliaEventi.Columns(0).Width + 40)
            End If
            Using Rs1 As New Recordset(MainCn, strDset, False, True)
                ' The report dataset is rebuilt on every refresh. Printing refreshes first, so the
                ' rows and the headings both follow the controls at print time.
                dset.Clear()
                ' Each record is copied field by field with typed readers into a new row of the
                ' report table.
                While Not Rs1.EOF
                    rowSet = dset.Tables(0).NewRow
                    rowSet.Item("NumeroCentrale") = Rs1.FieldsInt("NumeroCentrale")
                    rowSet.Item("Data") = Rs1.FieldsDate("Data")
                    rowSet.Item("Progressivo") = Rs1.FieldsInt("Progressivo")
                    rowSet.Item("TipoEvento") = Rs1.FieldsInt("TipoEvento")
                    rowSet.Item("Numero") = Rs1.FieldsInt("Numero")
                    rowSet.Item("Valore") = Rs1.FieldsSingle("Valore")
                    rowSet.Item("Testo") = Rs1.FieldsStr("Testo")
                    rowSet.Item("DataTesto") = Rs1.FieldsStr("DataTesto")
                    dset.Tables(0).Rows.Add(rowSet)
                    Rs1.MoveNext()
                End While
            End Using
        Catch ex As Exception
            ' Any failure is only traced. The grid and dataset keep whatever they held when the
            ' error occurred.
            ClTrace.PutMessage("RiempiGriglia", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub
    Private Sub CmdAggiorna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAggiorna.Click
        RiempiGriglia()
    End Sub

    Private Sub CmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStampa.Click
        Dim aFormule(7) As Formula
        Dim sSelectCriteria As String = ""
        Dim ResMan1 As System.Resources.ResourceManager
        ' Report labels come from a separate resource set named after the application title plus
        ' RptEventi, not from the shared ResMan.
        ResMan1 = New System.Resources.ResourceManager(String.Format("{0}.RptEventi", My.Application.Info.Title), System.Reflection.Assembly.GetExecutingAssembly)
        ' Refreshing here rebuilds dset from the current controls, so the printed rows match the
        ' filters the headings describe.
        RiempiGriglia()
        'Tipo evento
        aFormule(0).Nome = "FTipoEventi"
        ' Each value is wrapped in single quotes so the report reads it as a string literal. When
        ' the filter is ALL, the heading text is followed by the resource string Tutti.
        aFormule(0).Valore = String.Format("'{0}{1}'", ResMan1.GetString("FTipoEventi"), ResMan1.GetString("Tutti"))
        If CmbEvento.SelectedIndex > 0 Then
            ' Every clause ends in " AND ", and the trailing one is cut off below.
            sSelectCriteria = " {Eventi.TipoEvento}=" & CType(CmbEvento.SelectedItem, Elemento).IntTag & " AND "
            aFormule(0).Valore = String.Format("'{0}{1}'", ResMan1.GetString("FTipoEventi"), CmbEvento.Text)
        End If
        'Numero Sensore
        aFormule(1).Nome = "FNumeroSensore"
        aFormule(1).Valore = String.Format("'{0}{1}'", ResMan1.GetString("FNumeroSensore"), ResMan1.GetString("Tutti"))
        If CmbSensore.SelectedIndex > 0 Then
            sSelectCriteria &= " {Eventi.Numero}=" & CType(CmbSensore.SelectedItem, Elemento).IntTag & " AND "
            aFormule(1).Valore = String.Format("'{0}{1}'", ResMan1.GetString("FNumeroSensore"), CmbSensore.Text)
        End If
        'Data Inizio
        aFormule(2).Nome = "DataInizio"
        aFormule(2).Valore = String.Format("'{0}{1}'", ResMan1.GetString("DataInizio"), ResMan1.GetString("Tutte"))
        If DataInizio.Checked Then
            sSelectCriteria &= " {Eventi.DataOra}>=Date(" & String.Format("{0:0000},{1:00},{2:00}", DataInizio.Value.Year, DataInizio.Value.Month, DataInizio.Value.Day) & ") AND "
            aFormule(2).Valore = String.Format("'{0}{1}'", ResMan1.GetString("DataInizio"), DataInizio.Value.ToShortDateString())
        End If
        'Data Fine
        aFormule(3).Nome = "DataFine"
        aFormule(3).Valore = String.Format("'{0}{1}'", ResMan1.GetString("DataFine"), ResMan1.GetString("Tutte"))
        If DataFine.Checked Then
            sSelectCriteria &= " {Eventi.DataOra}<= Date(" & String.Format("{0:0000},{1:00},{2:00}", DataFine.Value.Year, DataFine.Value.Month, DataFine.Value.Day) & ") AND "
            aFormule(3).Valore = String.Format("'{0}{1}'", ResMan1.GetString("DataFine"), DataFine.Value.ToShortDateString())
        End If
        aFormule(4).Nome = "Data"
        aFormule(5).Nome = "Messaggio"
        aFormule(6).Nome = "StampatoIl"
        aFormule(7).Nome = "NrPag"
        ' Entries 4 to 7 are fixed labels, each read from the resource key equal to its formula
        ' name.
        For i As Integer = 4 To aFormule.GetUpperBound(0)
            aFormule(i).Valore = String.Format("'{0}'", ResMan1.GetString(aFormule(i).Nome))
        Next
        If sSelectCriteria.Length > 0 Then
            ' Removes the last four characters when they are "AND ". For example, "
            ' {Eventi.Numero}=4 AND " becomes " {Eventi.Numero}=4 ".
            If sSelectCriteria.Substring(sSelectCriteria.Length - 4, 4) = "AND " Then
                sSelectCriteria = sSelectCriteria.Substring(0, sSelectCriteria.Length - 4)
            End If
        End If
        ' The report is filled from dset with the eight formulas, in portrait orientation, titled
        ' by the REPORT_EVENTS string.
        Reports.AVideoDaDataset("RptEventi.rpt", ResMan.GetString("REPORT_EVENTS"), "", PaperOrientation.Portrait, dset, aFormule)
    End Sub
    Private Sub CmdChiudi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdChiudi.Click
        Me.Close()
    End Sub

End Class
