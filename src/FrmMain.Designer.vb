<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.MenuMain = New System.Windows.Forms.MenuStrip()
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuConfigura = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuServerSMTP = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCentrale = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuLingua = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuUscita = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuVisualizza = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuNormale = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSintetica = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDati = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEventi = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEmailDaSpedire = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDatiSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuReadConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuServizio = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuRemoto = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFinestre = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCascata = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOrizzontale = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuVerticale = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerDelete = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.MenuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuMain
        '
        resources.ApplyResources(Me.MenuMain, "MenuMain")
        Me.MenuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile, Me.MenuVisualizza, Me.MenuDati, Me.MenuServizio, Me.MenuFinestre, Me.MenuInfo})
        Me.MenuMain.Name = "MenuMain"
        '
        'MenuFile
        '
        resources.ApplyResources(Me.MenuFile, "MenuFile")
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuConfigura, Me.ToolStripSeparator2, Me.MenuUscita})
        Me.MenuFile.Name = "MenuFile"
        '
        'MenuConfigura
        '
        resources.ApplyResources(Me.MenuConfigura, "MenuConfigura")
        Me.MenuConfigura.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuDatabase, Me.MenuServerSMTP, Me.MenuEmail, Me.MenuCentrale, Me.MenuLingua})
        Me.MenuConfigura.Name = "MenuConfigura"
        '
        'MenuDatabase
        '
        resources.ApplyResources(Me.MenuDatabase, "MenuDatabase")
        Me.MenuDatabase.Name = "MenuDatabase"
        '
        'MenuServerSMTP
        '
        resources.ApplyResources(Me.MenuServerSMTP, "MenuServerSMTP")
        Me.MenuServerSMTP.Name = "MenuServerSMTP"
        '
        'MenuEmail
        '
        resources.ApplyResources(Me.MenuEmail, "MenuEmail")
        Me.MenuEmail.Name = "MenuEmail"
        '
        'MenuCentrale
        '
        resources.ApplyResources(Me.MenuCentrale, "MenuCentrale")
        Me.MenuCentrale.Name = "MenuCentrale"
        '
        'MenuLingua
        '
        resources.ApplyResources(Me.MenuLingua, "MenuLingua")
        Me.MenuLingua.Name = "MenuLingua"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'MenuUscita
        '
        resources.ApplyResources(Me.MenuUscita, "MenuUscita")
        Me.MenuUscita.Name = "MenuUscita"
        '
        'MenuVisualizza
        '
        resources.ApplyResources(Me.MenuVisualizza, "MenuVisualizza")
        Me.MenuVisualizza.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNormale, Me.MenuSintetica})
        Me.MenuVisualizza.Name = "MenuVisualizza"
        '
        'MenuNormale
        '
        resources.ApplyResources(Me.MenuNormale, "MenuNormale")
        Me.MenuNormale.Name = "MenuNormale"
        '
        'MenuSintetica
        '
        resources.ApplyResources(Me.MenuSintetica, "MenuSintetica")
        Me.MenuSintetica.Name = "MenuSintetica"
        '
        'MenuDati
        '
        resources.ApplyResources(Me.MenuDati, "MenuDati")
        Me.MenuDati.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEventi, Me.MenuEmailDaSpedire, Me.MenuDatiSep1, Me.MenuReadConfig})
        Me.MenuDati.Name = "MenuDati"
        '
        'MenuEventi
        '
        resources.ApplyResources(Me.MenuEventi, "MenuEventi")
        Me.MenuEventi.Name = "MenuEventi"
        '
        'MenuEmailDaSpedire
        '
        resources.ApplyResources(Me.MenuEmailDaSpedire, "MenuEmailDaSpedire")
        Me.MenuEmailDaSpedire.Name = "MenuEmailDaSpedire"
        '
        'MenuDatiSep1
        '
        resources.ApplyResources(Me.MenuDatiSep1, "MenuDatiSep1")
        Me.MenuDatiSep1.Name = "MenuDatiSep1"
        '
        'MenuReadConfig
        '
        resources.ApplyResources(Me.MenuReadConfig, "MenuReadConfig")
        Me.MenuReadConfig.Name = "MenuReadConfig"
        '
        'MenuServizio
        '
        resources.ApplyResources(Me.MenuServizio, "MenuServizio")
        Me.MenuServizio.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuRemoto})
        Me.MenuServizio.Name = "MenuServizio"
        '
        'MenuRemoto
        '
        resources.ApplyResources(Me.MenuRemoto, "MenuRemoto")
        Me.MenuRemoto.Name = "MenuRemoto"
        '
        'MenuFinestre
        '
        resources.ApplyResources(Me.MenuFinestre, "MenuFinestre")
        Me.MenuFinestre.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuCascata, Me.MenuOrizzontale, Me.MenuVerticale})
        Me.MenuFinestre.Name = "MenuFinestre"
        '
        'MenuCascata
        '
        resources.ApplyResources(Me.MenuCascata, "MenuCascata")
        Me.MenuCascata.Name = "MenuCascata"
        '
        'MenuOrizzontale
        '
        resources.ApplyResources(Me.MenuOrizzontale, "MenuOrizzontale")
        Me.MenuOrizzontale.Name = "MenuOrizzontale"
        '
        'MenuVerticale
        '
        resources.ApplyResources(Me.MenuVerticale, "MenuVerticale")
        Me.MenuVerticale.Name = "MenuVerticale"
        '
        'MenuInfo
        '
        resources.ApplyResources(Me.MenuInfo, "MenuInfo")
        Me.MenuInfo.Name = "MenuInfo"
        '
        'TimerDelete
        '
        Me.TimerDelete.Interval = 60000
        '
        'FolderBrowserDialog1
        '
        resources.ApplyResources(Me.FolderBrowserDialog1, "FolderBrowserDialog1")
        '
        'FrmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MenuMain)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuMain
        Me.Name = "FrmMain"
        Me.SaveSize = True
        Me.MenuMain.ResumeLayout(False)
        Me.MenuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuVisualizza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDati As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuServizio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFinestre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCascata As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOrizzontale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuVerticale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuConfigura As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCentrale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuServerSMTP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuUscita As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNormale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSintetica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEventi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDatiSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuReadConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRemoto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEmailDaSpedire As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerDelete As System.Windows.Forms.Timer
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MenuLingua As System.Windows.Forms.ToolStripMenuItem
End Class
