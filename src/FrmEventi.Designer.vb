<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEventi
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEventi))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.DataFine = New System.Windows.Forms.DateTimePicker()
        Me.DataInizio = New System.Windows.Forms.DateTimePicker()
        Me.LblDataFine = New System.Windows.Forms.Label()
        Me.LblDataInizio = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CmbSensore = New System.Windows.Forms.ComboBox()
        Me.CmbEvento = New System.Windows.Forms.ComboBox()
        Me.LblSensore = New System.Windows.Forms.Label()
        Me.LblTipo = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CmdAggiorna = New System.Windows.Forms.Button()
        Me.GrigliaEventi = New System.Windows.Forms.DataGridView()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.CmdStampa = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.GrigliaEventi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GrigliaEventi, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CmdChiudi, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CmdStampa, 3, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Controls.Add(Me.DataFine)
        Me.Panel3.Controls.Add(Me.DataInizio)
        Me.Panel3.Controls.Add(Me.LblDataFine)
        Me.Panel3.Controls.Add(Me.LblDataInizio)
        Me.Panel3.Name = "Panel3"
        '
        'DataFine
        '
        resources.ApplyResources(Me.DataFine, "DataFine")
        Me.DataFine.Checked = False
        Me.DataFine.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DataFine.Name = "DataFine"
        Me.DataFine.ShowCheckBox = True
        '
        'DataInizio
        '
        resources.ApplyResources(Me.DataInizio, "DataInizio")
        Me.DataInizio.Checked = False
        Me.DataInizio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DataInizio.Name = "DataInizio"
        Me.DataInizio.ShowCheckBox = True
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
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Controls.Add(Me.CmbSensore)
        Me.Panel2.Controls.Add(Me.CmbEvento)
        Me.Panel2.Controls.Add(Me.LblSensore)
        Me.Panel2.Controls.Add(Me.LblTipo)
        Me.Panel2.Name = "Panel2"
        '
        'CmbSensore
        '
        resources.ApplyResources(Me.CmbSensore, "CmbSensore")
        Me.CmbSensore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSensore.FormattingEnabled = True
        Me.CmbSensore.Name = "CmbSensore"
        '
        'CmbEvento
        '
        resources.ApplyResources(Me.CmbEvento, "CmbEvento")
        Me.CmbEvento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbEvento.FormattingEnabled = True
        Me.CmbEvento.Name = "CmbEvento"
        '
        'LblSensore
        '
        resources.ApplyResources(Me.LblSensore, "LblSensore")
        Me.LblSensore.Name = "LblSensore"
        '
        'LblTipo
        '
        resources.ApplyResources(Me.LblTipo, "LblTipo")
        Me.LblTipo.Name = "LblTipo"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.CmdAggiorna)
        Me.Panel1.Name = "Panel1"
        '
        'CmdAggiorna
        '
        resources.ApplyResources(Me.CmdAggiorna, "CmdAggiorna")
        Me.CmdAggiorna.Image = My.Resources.Resources.process
        Me.CmdAggiorna.Name = "CmdAggiorna"
        Me.CmdAggiorna.UseVisualStyleBackColor = True
        '
        'GrigliaEventi
        '
        resources.ApplyResources(Me.GrigliaEventi, "GrigliaEventi")
        Me.GrigliaEventi.AllowUserToAddRows = False
        Me.GrigliaEventi.AllowUserToDeleteRows = False
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Lavender
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GrigliaEventi.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.GrigliaEventi.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.GrigliaEventi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel1.SetColumnSpan(Me.GrigliaEventi, 5)
        Me.GrigliaEventi.MultiSelect = False
        Me.GrigliaEventi.Name = "GrigliaEventi"
        Me.GrigliaEventi.RowHeadersVisible = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GrigliaEventi.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.GrigliaEventi.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'CmdStampa
        '
        resources.ApplyResources(Me.CmdStampa, "CmdStampa")
        Me.CmdStampa.Image = My.Resources.Resources.StampaConfigurazione
        Me.CmdStampa.Name = "CmdStampa"
        Me.CmdStampa.UseVisualStyleBackColor = True
        '
        'FrmEventi
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FrmEventi"
        Me.SaveList = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.GrigliaEventi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents DataFine As System.Windows.Forms.DateTimePicker
    Friend WithEvents DataInizio As System.Windows.Forms.DateTimePicker
    Friend WithEvents LblDataFine As System.Windows.Forms.Label
    Friend WithEvents LblDataInizio As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CmbSensore As System.Windows.Forms.ComboBox
    Friend WithEvents CmbEvento As System.Windows.Forms.ComboBox
    Friend WithEvents LblSensore As System.Windows.Forms.Label
    Friend WithEvents LblTipo As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CmdAggiorna As System.Windows.Forms.Button
    Friend WithEvents GrigliaEventi As System.Windows.Forms.DataGridView
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
    Friend WithEvents CmdStampa As System.Windows.Forms.Button
End Class
