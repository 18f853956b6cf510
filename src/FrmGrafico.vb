' Plots the stored history of one sensor on one central as a ZedGraph line chart, together with
' three constant threshold lines, and exports the same records to a CSV file. The refresh button
' handler runs once when the form loads and again on each click. It reads StoricoValori for the
' date and time range in the pickers, builds one point list per curve and attaches all four curves
' to a single Y axis scaled to the sensor's full-scale range. NCen and NSen select the central and
' sensor and must be set before the form loads. The day buttons shift both range ends, and the
' start picker is clamped so it never passes the end date.
Imports ZedGraph
Imports System.Drawing
Imports SW700NETClient.TCSDB

''' <summary>
''' Every chart, query and export reads Globale.Centrali(NCen).Sensori(NSen), so both properties
''' must point at existing entries before Load runs.
''' </summary>
Public Class FrmGrafico

#Region " Membri "
  '/+
  '/ Colori predefiniti per il grafico
  '/-
  Private ColoriGrafico(4) As Color
  '/+
  '/ Colori predefiniti per il grafico
  '/-
  Private ColoriRiempimento(4) As Color
#End Region

#Region " Proprietà "
  Private _NCen As Integer = 0
  Private _NSen As Integer = 0

  ''' <summary>
  ''' Index into Globale.Centrali. The queries filter on that entry's NrCentrale, not on this index.
  ''' </summary>
  Public Property NCen() As Integer
    Get
      Return _NCen
    End Get
    Set(ByVal value As Integer)
      _NCen = value
    End Set
  End Property

  ''' <summary>
  ''' Zero-based index into the central's Sensori list, while NumeroSensore in the table is
  ''' one-based: NSen 0 queries sensor 1.
  ''' </summary>
  Public Property NSen() As Integer
    Get
      Return _NSen
    End Get
    Set(ByVal value As Integer)
      _NSen = value
    End Set
  End Property
#End Region

#Region " Eventi Form "
  Private Sub FrmGrafico_Load(ByVal sender As Object, _
                             ByVal e As System.EventArgs) Handles MyBase.Load


    ' Only the dates are set here; the times of day come from TInizio and TFine.
    DTInizio.Value = Date.Now
    DTFine.Value = Date.Now


    Me.Grafico.GraphPane.Fill = New Fill(Color.White, Color.Green, 45.0F)
    Me.Grafico.GraphPane.Chart.Fill = New Fill(Color.White, Color.Gray, 45.0F)
    Me.Grafico.GraphPane.XAxis.Title.IsVisible = False


    ' Index 0 colours the measured curve and 1 to 3 the thresholds; the fill colours below use the
    ' same hues at alpha 80 so the filled areas stay translucent.
    ColoriGrafico(0) = Color.FromArgb(255, Color.Blue)
    ColoriGrafico(1) = Color.FromArgb(255, Color.Yellow)
    ColoriGrafico(2) = Color.FromArgb(255, Color.Orange)
    ColoriGrafico(3) = Color.FromArgb(255, Color.Red)

    ColoriRiempimento(0) = Color.FromArgb(80, Color.Blue)
    ColoriRiempimento(1) = Color.FromArgb(80, Color.Yellow)
    ColoriRiempimento(2) = Color.FromArgb(80, Color.Orange)
    ColoriRiempimento(3) = Color.FromArgb(80, Color.Red)

    ' Index 0 draws plain lines; index 1 makes the refresh handler add gradient fills.
    CmbTipoLinea.SelectedIndex = 0

    ' The handler supplies the tooltip text for a point under the mouse.
    AddHandler Grafico.PointValueEvent, AddressOf ValueHandler


    ' Draws the chart as soon as the form opens, which is why NCen and NSen must already be valid.
    BtnAggiorna_Click(Nothing, Nothing)

  End Sub


  ''' <summary>
  ''' Permette di tradurre il valore cliccato sul grafico
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="pane"></param>
  ''' <param name="curve"></param>
  ''' <param name="idx"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function ValueHandler(sender As ZedGraphControl, pane As GraphPane, curve As CurveItem, idx As Integer) As String

    ' X is stored as a ZedGraph XL date, so it is converted back to a DateTime for display; Y gets
    ' two decimals, and curve.Tag is appended as is (Nothing formats as empty).
    Return String.Format("{0} {1}={2:0.00}{3}", XDate.XLDateToDateTime(curve.Points(idx).X), _
                                                curve.Label.Text, _
                                                curve.Points(idx).Y, _
                                                curve.Tag)

  End Function
#End Region

#Region " Eventi Grafico "
  ''' <summary>
  ''' Permette di cambiare le visualizzazioni in base al livello di zoom.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="oldState"></param>
  ''' <param name="newState"></param>
  ''' <remarks></remarks>
  Private Sub Grafico_ZoomEvent(ByVal sender As ZedGraph.ZedGraphControl, _
                                ByVal oldState As ZedGraph.ZoomState, _
                                ByVal newState As ZedGraph.ZoomState) Handles Grafico.ZoomEvent

    'Determina la scala per l'asse X
    Grafico.GraphPane.XAxis.Scale.Format = "HH:mm dd/MMM/yy"
  End Sub
#End Region


#Region " Controlli su data e ora "
  Private Sub DTInizio_ValueChanged(sender As Object, e As EventArgs) Handles DTInizio.ValueChanged
    ' Disabled marks the control's own reassignment below, so the nested ValueChanged it raises
    ' exits here instead of recursing.
    If DTInizio.Enabled = False Then
      Exit Sub
    End If
    ' If the start date is after the end date, the start is clamped to the end date. Only the date
    ' picker is compared; the times live in TInizio and TFine.
    If DTInizio.Value > DTFine.Value Then
      DTInizio.Enabled = False
      DTInizio.Value = DTFine.Value
      DTInizio.Enabled = True
    End If
  End Sub
#End Region

#Region " Eventi Botti "
  Private Sub BtnAggiorna_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles BtnAggiorna.Click

    Dim SQLQuery As String
    Dim Ps As PointPairList
    Dim Xd As XDate
    Dim Curva As LineItem

    ' Both lists are cleared so repeated refreshes do not stack curves or axes; after AddYAxis
    ' below the new axis is the only one.
    Grafico.GraphPane.CurveList.Clear()
    Grafico.GraphPane.YAxisList.Clear()

    'Prepara Query record dello storico
    SQLQuery = String.Format("SELECT * FROM StoricoValori WHERE NumeroCentrale= {0} AND NumeroSensore= {1}", _
                                                         Globale.Centrali(NCen).NrCentrale, NSen + 1)

    ' Builds a #month/day/year hour:minute:00# date literal with unpadded parts; day 14 of month 3
    ' at 08:05 becomes #3/14/<year> 8:5:00#.
    SQLQuery &= String.Format(" AND DataOra>=#{0}/{1}/{2} {3}:{4}:00# ", DTInizio.Value.Month, DTInizio.Value.Day, _
                                                                         DTInizio.Value.Year, TInizio.Value.Hour, _
                                                                         TInizio.Value.Minute)
    SQLQuery &= String.Format(" AND DataOra<=#{0}/{1}/{2} {3}:{4}:00# ", DTFine.Value.Month, DTFine.Value.Day, _
                                                                         DTFine.Value.Year, TFine.Value.Hour, _
                                                                         TFine.Value.Minute)
    ' The previous literal ends with a space, so the clause concatenates correctly. Rows arrive
    ' newest first, so points are added in descending time.
    SQLQuery &= "ORDER BY DataOra DESC"

    Using Rs As New Recordset(Globale.MainCn, SQLQuery, False, True)
      'Punti portata
      Ps = New PointPairList()

      'Punti soglie
      Dim PsP1 As PointPairList
      Dim PsP2 As PointPairList
      Dim PsAl As PointPairList

      PsP1 = New PointPairList()
      PsP2 = New PointPairList()
      PsAl = New PointPairList()
      Dim CPSo1 As LineItem
      Dim CPSo2 As LineItem
      Dim CAlar As LineItem


      ' Each record adds one point to each of the four lists; an empty result leaves all curves
      ' empty, but the title and axis are still set.
      Do While Not Rs.EOF
        'Converte in data
        Xd = XDate.DateTimeToXLDate(Rs.FieldsDate("DataOra"))

        'Raggruppa i valori per sensore
        If Rs.FieldsDouble("Valore") >= Globale.Centrali(NCen).Sensori(NSen).FsMin Then
          ' Values below FsMin are raised to FsMin: with FsMin 0, a reading of -1.3 is plotted as
          ' 0 and sits on the bottom edge of the axis.
          Ps.Add(Xd.XLDate, Rs.FieldsDouble("Valore"))
        Else
          Ps.Add(Xd.XLDate, Globale.Centrali(NCen).Sensori(NSen).FsMin)
        End If


        ' Each threshold is repeated at every record's timestamp, so the threshold lines span
        ' exactly the time range of the data.
        PsP1.Add(Xd.XLDate, Globale.Centrali(NCen).Sensori(NSen).Soglie(0))
        PsP2.Add(Xd.XLDate, Globale.Centrali(NCen).Sensori(NSen).Soglie(1))
        PsAl.Add(Xd.XLDate, Globale.Centrali(NCen).Sensori(NSen).Soglie(2))

        Rs.MoveNext()
      Loop


      'Imposta il titolo del grafico
      Grafico.GraphPane.Title.Text = Globale.Centrali(NCen).Sensori(NSen).Nome


      'Valori
      Grafico.GraphPane.AddYAxis(String.Format("Valore [{0}]", Globale.Centrali(NCen).Sensori(NSen).Unita))
      'Crea la curva da aggiungere al grafico
      Curva = Grafico.GraphPane.AddCurve(Globale.Centrali(NCen).Sensori(NSen).Nome, Ps, ColoriGrafico(0), SymbolType.None)

      'Curva delle soglie

      'Soglia preallarme 1
      CPSo1 = Grafico.GraphPane.AddCurve(Globale.ResMan.GetString("PREALARM1"), PsP1, ColoriGrafico(1), SymbolType.None)
      CPSo2 = Grafico.GraphPane.AddCurve(Globale.ResMan.GetString("PREALARM2"), PsP2, ColoriGrafico(2), SymbolType.None)
      CAlar = Grafico.GraphPane.AddCurve(Globale.ResMan.GetString("ALARM"), PsAl, ColoriGrafico(3), SymbolType.None)

      ' With index 1, each curve gets a white-to-colour gradient fill.
      If CmbTipoLinea.SelectedIndex = 1 Then
        'Riempimenti delle curve
        Curva.Line.Fill = New Fill(Color.White, ColoriRiempimento(0), 45.0F)
        CPSo1.Line.Fill = New Fill(Color.White, ColoriRiempimento(1), 45.0F)
        CPSo2.Line.Fill = New Fill(Color.White, ColoriRiempimento(2), 45.0F)
        CAlar.Line.Fill = New Fill(Color.White, ColoriRiempimento(3), 45.0F)
      End If

      'Imposta l'indice dell'asse Y
      Curva.YAxisIndex = Grafico.GraphPane.YAxisList.Count - 1
      ' The Y axis list was cleared and then got one new axis, so Count - 1 is 0 and all four
      ' curves share it.
      CPSo1.YAxisIndex = Grafico.GraphPane.YAxisList.Count - 1
      CPSo2.YAxisIndex = Grafico.GraphPane.YAxisList.Count - 1
      CAlar.YAxisIndex = Grafico.GraphPane.YAxisList.Count - 1

      With Grafico.GraphPane.YAxisList(Curva.YAxisIndex)
        ' The axis is fixed to the sensor's full scale instead of auto-scaling. Only the lower
        ' bound is enforced on the data, so readings above FsMax can plot outside the visible
        ' range.
        .Scale.Min = Globale.Centrali(NCen).Sensori(NSen).FsMin
        .Scale.Max = Globale.Centrali(NCen).Sensori(NSen).FsMax
        .Scale.FontSpec.Size = 10.0F
        .Title.FontSpec.Size = 10.0F
      End With


      'Imposto il tipo di curva
      Curva.Line.Width = 2.0F
      Curva.Line.StepType = StepType.NonStep


      CPSo1.Line.Width = 2.0F
      CPSo1.Line.StepType = StepType.NonStep

      CPSo2.Line.Width = 2.0F
      CPSo2.Line.StepType = StepType.NonStep

      CAlar.Line.Width = 2.0F
      CAlar.Line.StepType = StepType.NonStep

    End Using


    Grafico.GraphPane.XAxis.Type = AxisType.Date
    Grafico.GraphPane.XAxis.Scale.FontSpec.Size = 10.0F

    ' Recomputes the scales after the X axis switches to dates and before the scroll ranges are
    ' adjusted.
    Grafico.AxisChange()

    ' ScrollRange is a structure, so each entry is copied, changed and written back; changing the
    ' copy alone would have no effect.
    For i As Integer = 0 To Grafico.YScrollRangeList.Count - 1
      Dim rt As ScrollRange
      rt = Grafico.YScrollRangeList(i)
      rt.IsScrollable = True
      Grafico.YScrollRangeList(i) = rt
    Next

    Grafico.Refresh()
  End Sub

  Private Sub BtnEsporta_Click(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles BtnEsporta.Click

    ' The central's description and sensor name are added as quoted constant columns, with single
    ' quotes doubled so they fit inside SQL string literals. The rows use the same sensor number
    ' and date filter as the chart.
    Dim SQLQuery As String

    'Prepara Query record dello storico
    SQLQuery = String.Format("SELECT DataOra, NumeroCentrale, '{0}'  AS NomeCentrale, NumeroSensore, '{1}' AS NomeSensore, Valore FROM StoricoValori WHERE NumeroCentrale= {2} AND NumeroSensore= {3}", _
                                                         Replace(Globale.Centrali(NCen).Descrizione, "'", "''"), _
                                                         Replace(Globale.Centrali(NCen).Sensori(NSen).Nome, "'", "''"), _
                                                         Globale.Centrali(NCen).NrCentrale, NSen + 1)

    SQLQuery &= String.Format(" AND DataOra>=#{0}/{1}/{2} {3}:{4}:00# ", DTInizio.Value.Month, DTInizio.Value.Day, _
                                                                         DTInizio.Value.Year, TInizio.Value.Hour, _
                                                                         TInizio.Value.Minute)
    SQLQuery &= String.Format(" AND DataOra<=#{0}/{1}/{2} {3}:{4}:00# ", DTFine.Value.Month, DTFine.Value.Day, _
                                                                         DTFine.Value.Year, TFine.Value.Hour, _
                                                                         TFine.Value.Minute)
    SQLQuery &= "ORDER BY DataOra DESC"
    Dim sf As String
    Try
      Using Rs As New Recordset(Globale.MainCn, SQLQuery, False, True)

        'Controlla se ci sono dati da esportare
        If Rs.EOF() = True Then
          ' Warns and returns before the file dialog, so no file is created when there is nothing
          ' to export.
          MessageBox.Show(Globale.ResMan.GetString("EXPORT_NODATA"), Globale.ResMan.GetString("ATTENTION"), _
                          MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Exit Sub
        End If


        Using fd As New SaveFileDialog()
          fd.CheckPathExists = True
          fd.DefaultExt = ".csv"
          fd.Filter = "Files CSV|*.csv"
          ' Cancelling the dialog ends the export without a message.
          If fd.ShowDialog() <> DialogResult.OK Then
            Exit Sub
          End If
          sf = fd.FileName
        End Using

        ' A false result from ExportCSV is traced with the target path; exceptions go to the Catch
        ' below.
        If Not Rs.ExportCSV(sf) Then ClTrace.PutMessage("BtnEsporta", sf, ClTrace.LevelEnum.Errors)


      End Using
    Catch ex As Exception
      ' Export failures are shown in ClTrace's error box.
      ClTrace.PutMessage("BtnEsporta", ex.Message, ClTrace.LevelEnum.Errors)
    End Try


  End Sub

  Private Sub BtnGiornoPiu_Click(sender As Object, e As EventArgs) Handles BtnGiornoPiu.Click
    ' End moves first: moving the start first could put it past the old end, and the start
    ' picker's clamp would then collapse the range.
    DTFine.Value = DTFine.Value.AddDays(1)
    DTInizio.Value = DTInizio.Value.AddDays(1)
  End Sub

  Private Sub BtnGiornoMeno_Click(sender As Object, e As EventArgs) Handles BtnGiornoMeno.Click
    ' Start moves first for the same reason, so the start never passes the end during the shift.
    DTInizio.Value = DTInizio.Value.AddDays(-1)
    DTFine.Value = DTFine.Value.AddDays(-1)
  End Sub
#End Region

End Class
