<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGrafico
  Inherits TCS.TCSForm2008

  'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Richiesto da Progettazione Windows Form
  Private components As System.ComponentModel.IContainer

  'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
  'Può essere modificata in Progettazione Windows Form.  
  'Non modificarla mediante l'editor del codice.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGrafico))
    Me.Grafico = New ZedGraph.ZedGraphControl()
    Me.GrpDati = New System.Windows.Forms.GroupBox()
    Me.BtnGiornoMeno = New System.Windows.Forms.Button()
    Me.BtnGiornoPiu = New System.Windows.Forms.Button()
    Me.TFine = New System.Windows.Forms.DateTimePicker()
    Me.TInizio = New System.Windows.Forms.DateTimePicker()
    Me.LblOraFine = New System.Windows.Forms.Label()
    Me.LblOraInizio = New System.Windows.Forms.Label()
    Me.LblAspetto = New System.Windows.Forms.Label()
    Me.CmbTipoLinea = New System.Windows.Forms.ComboBox()
    Me.DTFine = New System.Windows.Forms.DateTimePicker()
    Me.DTInizio = New System.Windows.Forms.DateTimePicker()
    Me.LblDataFine = New System.Windows.Forms.Label()
    Me.LblDataInizio = New System.Windows.Forms.Label()
    Me.BtnChiudi = New System.Windows.Forms.Button()
    Me.BtnEsporta = New System.Windows.Forms.Button()
    Me.BtnAggiorna = New System.Windows.Forms.Button()
    Me.GrpDati.SuspendLayout()
    Me.SuspendLayout()
    '
    'Grafico
    '
    resources.ApplyResources(Me.Grafico, "Grafico")
    Me.Grafico.IsAutoScrollRange = True
    Me.Grafico.IsShowHScrollBar = True
    Me.Grafico.IsShowPointValues = True
    Me.Grafico.IsShowVScrollBar = True
    Me.Grafico.IsSynchronizeYAxes = True
    Me.Grafico.IsZoomOnMouseCenter = True
    Me.Grafico.Name = "Grafico"
    Me.Grafico.ScrollGrace = 0.0R
    Me.Grafico.ScrollMaxX = 0.0R
    Me.Grafico.ScrollMaxY = 0.0R
    Me.Grafico.ScrollMaxY2 = 0.0R
    Me.Grafico.ScrollMinX = 0.0R
    Me.Grafico.ScrollMinY = 0.0R
    Me.Grafico.ScrollMinY2 = 0.0R
    '
    'GrpDati
    '
    resources.ApplyResources(Me.GrpDati, "GrpDati")
    Me.GrpDati.Controls.Add(Me.BtnGiornoMeno)
    Me.GrpDati.Controls.Add(Me.BtnGiornoPiu)
    Me.GrpDati.Controls.Add(Me.TFine)
    Me.GrpDati.Controls.Add(Me.TInizio)
    Me.GrpDati.Controls.Add(Me.LblOraFine)
    Me.GrpDati.Controls.Add(Me.LblOraInizio)
    Me.GrpDati.Controls.Add(Me.LblAspetto)
    Me.GrpDati.Controls.Add(Me.CmbTipoLinea)
    Me.GrpDati.Controls.Add(Me.BtnChiudi)
    Me.GrpDati.Controls.Add(Me.BtnEsporta)
    Me.GrpDati.Controls.Add(Me.DTFine)
    Me.GrpDati.Controls.Add(Me.DTInizio)
    Me.GrpDati.Controls.Add(Me.BtnAggiorna)
    Me.GrpDati.Controls.Add(Me.LblDataFine)
    Me.GrpDati.Controls.Add(Me.LblDataInizio)
    Me.GrpDati.Name = "GrpDati"
    Me.GrpDati.TabStop = False
    '
    'BtnGiornoMeno
    '
    resources.ApplyResources(Me.BtnGiornoMeno, "BtnGiornoMeno")
    Me.BtnGiornoMeno.Name = "BtnGiornoMeno"
    Me.BtnGiornoMeno.UseVisualStyleBackColor = True
    '
    'BtnGiornoPiu
    '
    resources.ApplyResources(Me.BtnGiornoPiu, "BtnGiornoPiu")
    Me.BtnGiornoPiu.Name = "BtnGiornoPiu"
    Me.BtnGiornoPiu.UseVisualStyleBackColor = True
    '
    'TFine
    '
    resources.ApplyResources(Me.TFine, "TFine")
    Me.TFine.Format = System.Windows.Forms.DateTimePickerFormat.Time
    Me.TFine.MaxDate = New Date(2060, 12, 31, 0, 0, 0, 0)
    Me.TFine.MinDate = New Date(2007, 1, 1, 0, 0, 0, 0)
    Me.TFine.Name = "TFine"
    Me.TFine.Value = New Date(2014, 6, 19, 23, 59, 0, 0)
    '
    'TInizio
    '
    resources.ApplyResources(Me.TInizio, "TInizio")
    Me.TInizio.Format = System.Windows.Forms.DateTimePickerFormat.Time
    Me.TInizio.MaxDate = New Date(2060, 12, 31, 0, 0, 0, 0)
    Me.TInizio.MinDate = New Date(2007, 1, 1, 0, 0, 0, 0)
    Me.TInizio.Name = "TInizio"
    Me.TInizio.Value = New Date(2014, 6, 19, 0, 1, 0, 0)
    '
    'LblOraFine
    '
    resources.ApplyResources(Me.LblOraFine, "LblOraFine")
    Me.LblOraFine.Name = "LblOraFine"
    '
    'LblOraInizio
    '
    resources.ApplyResources(Me.LblOraInizio, "LblOraInizio")
    Me.LblOraInizio.Name = "LblOraInizio"
    '
    'LblAspetto
    '
    resources.ApplyResources(Me.LblAspetto, "LblAspetto")
    Me.LblAspetto.Name = "LblAspetto"
    '
    'CmbTipoLinea
    '
    resources.ApplyResources(Me.CmbTipoLinea, "CmbTipoLinea")
    Me.CmbTipoLinea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CmbTipoLinea.FormattingEnabled = True
    Me.CmbTipoLinea.Items.AddRange(New Object() {resources.GetString("CmbTipoLinea.Items"), resources.GetString("CmbTipoLinea.Items1")})
    Me.CmbTipoLinea.Name = "CmbTipoLinea"
    '
    'DTFine
    '
    resources.ApplyResources(Me.DTFine, "DTFine")
    Me.DTFine.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.DTFine.MaxDate = New Date(2060, 12, 31, 0, 0, 0, 0)
    Me.DTFine.MinDate = New Date(2007, 1, 1, 0, 0, 0, 0)
    Me.DTFine.Name = "DTFine"
    '
    'DTInizio
    '
    resources.ApplyResources(Me.DTInizio, "DTInizio")
    Me.DTInizio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.DTInizio.MaxDate = New Date(2060, 12, 31, 0, 0, 0, 0)
    Me.DTInizio.MinDate = New Date(2007, 1, 1, 0, 0, 0, 0)
    Me.DTInizio.Name = "DTInizio"
    '
    'LblDataFine
    '
    resources.ApplyResources(Me.LblDataFine, "LblDataFine")
    Me.LblDataFine.Name = "LblDataFine"
    '
    'LblDataInizio
    '
    resources.ApplyResources(Me.LblDataInizio, "LblDataInizio")
    Me.LblDataInizio.Name = "LblDataInizio"
    '
    'BtnChiudi
    '
    resources.ApplyResources(Me.BtnChiudi, "BtnChiudi")
    Me.BtnChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.BtnChiudi.Image = My.Resources.Resources.back
    Me.BtnChiudi.Name = "BtnChiudi"
    Me.BtnChiudi.UseVisualStyleBackColor = True
    '
    'BtnEsporta
    '
    resources.ApplyResources(Me.BtnEsporta, "BtnEsporta")
    Me.BtnEsporta.Image = My.Resources.Resources.database_next
    Me.BtnEsporta.Name = "BtnEsporta"
    Me.BtnEsporta.UseVisualStyleBackColor = True
    '
    'BtnAggiorna
    '
    resources.ApplyResources(Me.BtnAggiorna, "BtnAggiorna")
    Me.BtnAggiorna.Image = My.Resources.Resources.process
    Me.BtnAggiorna.Name = "BtnAggiorna"
    Me.BtnAggiorna.UseVisualStyleBackColor = True
    '
    'FrmGrafico
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.BtnChiudi
    Me.Controls.Add(Me.GrpDati)
    Me.Controls.Add(Me.Grafico)
    Me.Name = "FrmGrafico"
    Me.SavePosition = True
    Me.SaveSize = True
    Me.GrpDati.ResumeLayout(False)
    Me.GrpDati.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Grafico As ZedGraph.ZedGraphControl
  Friend WithEvents GrpDati As System.Windows.Forms.GroupBox
  Friend WithEvents LblAspetto As System.Windows.Forms.Label
  Friend WithEvents CmbTipoLinea As System.Windows.Forms.ComboBox
  Friend WithEvents BtnChiudi As System.Windows.Forms.Button
  Friend WithEvents BtnEsporta As System.Windows.Forms.Button
  Friend WithEvents DTFine As System.Windows.Forms.DateTimePicker
  Friend WithEvents DTInizio As System.Windows.Forms.DateTimePicker
  Friend WithEvents BtnAggiorna As System.Windows.Forms.Button
  Friend WithEvents LblDataFine As System.Windows.Forms.Label
  Friend WithEvents LblDataInizio As System.Windows.Forms.Label
  Friend WithEvents TFine As System.Windows.Forms.DateTimePicker
  Friend WithEvents TInizio As System.Windows.Forms.DateTimePicker
  Friend WithEvents LblOraFine As System.Windows.Forms.Label
  Friend WithEvents LblOraInizio As System.Windows.Forms.Label
  Friend WithEvents BtnGiornoMeno As System.Windows.Forms.Button
  Friend WithEvents BtnGiornoPiu As System.Windows.Forms.Button
End Class
