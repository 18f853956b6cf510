<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLicenza
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLicenza))
        Me.BoxLicenza = New System.Windows.Forms.GroupBox()
        Me.LblCodRicLic = New System.Windows.Forms.Label()
        Me.TxtLicenza = New TCS.TCSEdit2005()
        Me.LblCodRic = New System.Windows.Forms.Label()
        Me.LblInsCodLic = New System.Windows.Forms.Label()
        Me.BtnAttivaDemo = New System.Windows.Forms.Button()
        Me.BtnLicenza = New System.Windows.Forms.Button()
        Me.BtnEsci = New System.Windows.Forms.Button()
        Me.BoxLicenza.SuspendLayout()
        Me.SuspendLayout()
        '
        'BoxLicenza
        '
        resources.ApplyResources(Me.BoxLicenza, "BoxLicenza")
        Me.BoxLicenza.Controls.Add(Me.LblCodRicLic)
        Me.BoxLicenza.Controls.Add(Me.TxtLicenza)
        Me.BoxLicenza.Controls.Add(Me.LblCodRic)
        Me.BoxLicenza.Name = "BoxLicenza"
        Me.BoxLicenza.TabStop = False
        '
        'LblCodRicLic
        '
        resources.ApplyResources(Me.LblCodRicLic, "LblCodRicLic")
        Me.LblCodRicLic.Name = "LblCodRicLic"
        '
        'TxtLicenza
        '
        resources.ApplyResources(Me.TxtLicenza, "TxtLicenza")
        Me.TxtLicenza.BackColor = System.Drawing.SystemColors.Window
        Me.TxtLicenza.CaratteriConsentiti = Nothing
        Me.TxtLicenza.Name = "TxtLicenza"
        '
        'LblCodRic
        '
        resources.ApplyResources(Me.LblCodRic, "LblCodRic")
        Me.LblCodRic.Name = "LblCodRic"
        '
        'LblInsCodLic
        '
        resources.ApplyResources(Me.LblInsCodLic, "LblInsCodLic")
        Me.LblInsCodLic.Name = "LblInsCodLic"
        '
        'BtnAttivaDemo
        '
        resources.ApplyResources(Me.BtnAttivaDemo, "BtnAttivaDemo")
        Me.BtnAttivaDemo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnAttivaDemo.Name = "BtnAttivaDemo"
        Me.BtnAttivaDemo.UseVisualStyleBackColor = True
        '
        'BtnLicenza
        '
        resources.ApplyResources(Me.BtnLicenza, "BtnLicenza")
        Me.BtnLicenza.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnLicenza.Name = "BtnLicenza"
        Me.BtnLicenza.UseVisualStyleBackColor = True
        '
        'BtnEsci
        '
        resources.ApplyResources(Me.BtnEsci, "BtnEsci")
        Me.BtnEsci.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnEsci.Name = "BtnEsci"
        Me.BtnEsci.UseVisualStyleBackColor = True
        '
        'FrmLicenza
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.BoxLicenza)
        Me.Controls.Add(Me.LblInsCodLic)
        Me.Controls.Add(Me.BtnAttivaDemo)
        Me.Controls.Add(Me.BtnLicenza)
        Me.Controls.Add(Me.BtnEsci)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLicenza"
        Me.BoxLicenza.ResumeLayout(False)
        Me.BoxLicenza.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BoxLicenza As System.Windows.Forms.GroupBox
    Friend WithEvents LblCodRicLic As System.Windows.Forms.Label
    Friend WithEvents TxtLicenza As TCS.TCSEdit2005
    Friend WithEvents LblCodRic As System.Windows.Forms.Label
    Friend WithEvents LblInsCodLic As System.Windows.Forms.Label
    Friend WithEvents BtnAttivaDemo As System.Windows.Forms.Button
    Friend WithEvents BtnLicenza As System.Windows.Forms.Button
    Friend WithEvents BtnEsci As System.Windows.Forms.Button
End Class
