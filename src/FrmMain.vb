' Hosts the main MDI window. The constructor sets the interface language from saved settings. Load
' then runs in one of two modes: as server (licence check, database path setup, a separate e-mail
' connection and the e-mail thread) or as client (server-only menus hidden, database chosen by the
' user). Both modes then open the shared main connection and show one child panel per entry in
' Globale.Centrali. Each panel raises EventoAggiornaControlli, which is marshalled through Invoke
' to the matching FrmCentrale. A timer purges old history at most once a day, and closing stops
' everything through Globale.FermaTutto and ends the process.
Imports SW700NETClient.TCSDB

Public Class FrmMain
    Inherits TCS.TCSForm2008

    ''' <summary>
    ''' Signature used with Invoke so the panel number can pass from the raising thread to the UI
    ''' thread.
    ''' </summary>
    Delegate Sub AggiornaControlli(ByVal nCen As Integer)
    Dim myDelegate As AggiornaControlli

    ''' <summary>
    ''' When already True as Load starts, the server licence check is skipped; Load sets it only
    ''' after the main database has opened.
    ''' </summary>
    Public LicenzaOK As Boolean = False

    Public Sub New()

        ' Copies values saved by a previous build into the current settings, then clears and saves
        ' the flag so this happens once per new build.
        If My.Settings.UpgradeRequired Then
            My.Settings.Upgrade()
            My.Settings.UpgradeRequired = False
            My.Settings.Save()
        End If


        ' 0 selects Italian; 1 and the first-run value -1 select English; any other value leaves
        ' the current culture. This must run before the resource manager and InitializeComponent
        ' so both load resources in the chosen culture.
        Select Case My.Settings.Lingua
            Case 0
                My.Application.ChangeUICulture("IT")
            Case -1, 1
                My.Application.ChangeUICulture("EN")
        End Select

        ' Messages come from the resource named after the assembly title; title X reads
        ' X.Messaggi.
        Globale.ResMan = New System.Resources.ResourceManager(String.Format("{0}.Messaggi", My.Application.Info.Title), System.Reflection.Assembly.GetExecutingAssembly)

        InitializeComponent()

    End Sub 'New

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The culture is applied only in the constructor, so after the language dialog the program
        ' ends and the new Lingua takes effect on the next start.
        If My.Settings.Lingua = -1 Then  'prima volta che si accede al programma
            MenuLingua_Click(Nothing, Nothing)
            End
        End If

        If My.Settings.Server Then

            If LicenzaOK = False Then
                ' Or evaluates both calls. The licence form opens when the check fails or demo
                ' days remain, and Cancel ends the program.
                If (Not Licenza.CheckLicenza()) Or Licenza.GiorniDemoRimanenti() > 0 Then
                    If FrmLicenza.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        End
                    End If
                End If
            End If

            If My.Settings.DBPath = "" Then
                'dati non impostati. Imposto il percorso in Application.StartupPath
                My.Settings.DBPath = Application.StartupPath & "\SW700Net.accdb"
                ' The default path is saved only if MoveDBPath succeeds; on False the program
                ' stops with nothing saved.
                If Not Globale.MoveDBPath(My.Settings.DBPath) Then
                    MessageBox.Show(Globale.ResMan.GetString("STOP_PROG"),
                                    Globale.ResMan.GetString("DBCOPY_FAILED"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                My.Settings.Save()
            End If

            Me.Text = "SW700 NET - SERVER - by Prinorix srl"

            myDelegate = New AggiornaControlli(AddressOf AggiornaControlliMethod)

            ' The server keeps a second connection for the e-mail engine, separate from MainCn,
            ' which the UI and the timer use.
            Globale.EmailCn = New Connection

            ' MenuDatabase_Click lets the user correct the path; in server mode it ends the
            ' program itself.
            If Not Globale.EmailCn.OpenAccessDatabase(My.Settings.DBPath, "YOUR_DB_PASSWORD") Then
                MenuDatabase_Click(Nothing, Nothing)
                MessageBox.Show(Globale.ResMan.GetString("STOP_PROG"),
                    Globale.ResMan.GetString("DBCONN_FAILED"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        Else   'Client
            'Nascondi voci di menu riservate al server SMTP
            MenuServerSMTP.Visible = False
            MenuEmail.Visible = False
            MenuCentrale.Visible = False
            MenuReadConfig.Visible = False
            MenuServizio.Visible = False
            MenuDatiSep1.Visible = False

            Me.Text = "SW700 NET - CLIENT - by Prinorix srl"

            If My.Settings.DBPath = "" Then
                'dati non impostati. 
                My.Settings.DBPath = Globale.SelectDBPath(My.Settings.DBPath)

                If My.Settings.DBPath = "" Then
                    MessageBox.Show(Globale.ResMan.GetString("STOP_PROG"),
                                    Globale.ResMan.GetString("DBSEL_FAILED"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                My.Settings.Save()
            End If
        End If

        Globale.MainCn = New Connection

        ' In client mode MenuDatabase_Click shows the dialog and returns, so the message below is
        ' shown and the new path is used on the next start.
        If Not Globale.MainCn.OpenAccessDatabase(My.Settings.DBPath, "YOUR_DB_PASSWORD") Then
            MenuDatabase_Click(Nothing, Nothing)
            MessageBox.Show(Globale.ResMan.GetString("STOP_PROG"),
                Globale.ResMan.GetString("DBCONN_FAILED"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If

        LicenzaOK = True
        ' Started only after MainCn is open, because each tick deletes through it.
        TimerDelete.Start()

        If My.Settings.Server Then
            ' The e-mail thread runs only on the server. It starts before the panels are loaded,
            ' because their workers wake it as soon as they store an event.
            Globale.EMailEngine.StartThread(Globale.EmailCn)
        End If

        ' Both are loaded before MostraCentrali, which reads Globale.Centrali.
        Globale.GetTipiEvento()
        Globale.LoadConfig()

        MostraCentrali()

        'centro la finestra
        Try
            ' Integer division centres the form on the primary screen; a 1920-wide area and an
            ' 800-wide form give Left = 960 - 400 = 560. Any error leaves the default position.
            Me.Left = Screen.PrimaryScreen.WorkingArea.Width \ 2 - Me.Width \ 2
            Me.Top = Screen.PrimaryScreen.WorkingArea.Height \ 2 - Me.Height \ 2
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Runs on the thread that raised the event; Invoke blocks it until the UI thread has finished
    ''' AggiornaControlliMethod.
    ''' </summary>
    Private Sub EventoAggiornaControlli(nCen As Integer)
        Me.Invoke(myDelegate, nCen)
        Return
    End Sub

    Private Sub AggiornaControlliMethod(nCen As Integer)

        ' The first child whose NCen matches rebuilds its indicators and the scan stops; if no
        ' child matches, nothing happens.
        For Each frm As Form In Me.MdiChildren
            If TypeOf frm Is FrmCentrale Then
                If DirectCast(frm, FrmCentrale).NCen = nCen Then
                    DirectCast(frm, FrmCentrale).CreaIndicatori()
                    Return
                End If
            End If
        Next

    End Sub

    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' All threads are stopped before End terminates the process.
        Globale.FermaTutto(Me)
        End
    End Sub

    Private Sub MenuDatabase_Click(sender As System.Object, e As System.EventArgs) Handles MenuDatabase.Click
        'Qualunque sia il motivo per cui il database viene riconfigurato è meglio fermare 
        'tutti i threads che sono basati sul database per evitare contemporaneità.
        'Ad esempio in client si cambia DB e si intende salvare l'ultimo rapporto trasmesso su un altro DB.
        'Se il thread non è bloccato rischio di trasmettere e salvare il rapporto su uno dei due DB in modo incontrollato
        If My.Settings.Server Then Globale.FermaTutto(Me)

        ' The connections and threads stopped above are not restarted in this handler.
        Using frmconfig As New FrmConfigDB
            frmconfig.ShowDialog()
        End Using

        'Se è il server tutto sarà ripartito all'uscita e al lancio successivo
        If My.Settings.Server Then
            MessageBox.Show(Globale.ResMan.GetString("STOP_PROG"),
            "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End
        End If
    End Sub


    Private Sub MenuEmail_Click(sender As System.Object, e As System.EventArgs) Handles MenuEmail.Click
        Using frmconfig As New FrmConfigEMail
            frmconfig.ShowDialog()
        End Using
    End Sub

    Private Sub MenuServerSMTP_Click(sender As System.Object, e As System.EventArgs) Handles MenuServerSMTP.Click
        Using frmconfig As New FrmConfigSMTP
            frmconfig.ShowDialog()
        End Using
    End Sub

    Private Sub MenuCentrale_Click(sender As System.Object, e As System.EventArgs) Handles MenuCentrale.Click
        Using frmconfig As New FrmConfigCentrale
            frmconfig.ShowDialog()
        End Using
    End Sub

    Private Sub MenuLingua_Click(sender As System.Object, e As System.EventArgs) Handles MenuLingua.Click
        Using frmLingua As New FrmSelLingua
            frmLingua.ShowDialog()
        End Using
    End Sub

    Private Sub MenuEmailDaSpedire_Click(sender As System.Object, e As System.EventArgs) Handles MenuEmailDaSpedire.Click
        Using frmEmail As New FrmEmailDaSpedire
            frmEmail.ShowDialog()
        End Using
    End Sub

    Private Sub MenuEventi_Click(sender As System.Object, e As System.EventArgs) Handles MenuEventi.Click
        ' The cast assumes the active child is a FrmCentrale, the only kind MostraCentrali
        ' creates.
        If Me.ActiveMdiChild Is Nothing Then Return
        Using frmEventi As New FrmEventi
            frmEventi.NCen = DirectCast(Me.ActiveMdiChild, FrmCentrale).NCen
            frmEventi.ShowDialog()
        End Using
    End Sub

    Private Sub MenuRemoto_Click(sender As System.Object, e As System.EventArgs) Handles MenuRemoto.Click
        If Me.ActiveMdiChild Is Nothing Then Return

        Using frmremote As New FrmRemote
            frmremote.NCen = DirectCast(Me.ActiveMdiChild, FrmCentrale).NCen
            frmremote.ShowDialog()
        End Using
    End Sub

    Private Sub MenuInfo_Click(sender As System.Object, e As System.EventArgs) Handles MenuInfo.Click
        Using frmabout As New FrmAbout
            frmabout.ShowDialog()
        End Using
    End Sub

    Private Sub MenuCascata_Click(sender As System.Object, e As System.EventArgs) Handles MenuCascata.Click
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub MenuOrizzontale_Click(sender As System.Object, e As System.EventArgs) Handles MenuOrizzontale.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub MenuVerticale_Click(sender As System.Object, e As System.EventArgs) Handles MenuVerticale.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub MenuUscita_Click(sender As System.Object, e As System.EventArgs) Handles MenuUscita.Click
        Me.Close()
    End Sub

    Private Sub MostraCentrali()
        ' One child per key, named with its number (FrmCentrale3 for key 3). A handler is attached
        ' to each panel's event and is not removed in this file.
        For Each nCen As Integer In Globale.Centrali.Keys
            Dim frm As New FrmCentrale
            frm.Name = String.Format("FrmCentrale{0}", nCen)
            frm.MdiParent = Me
            frm.NCen = nCen
            frm.Show()
            AddHandler Globale.Centrali(nCen).EventoAggiornaControlli, AddressOf EventoAggiornaControlli
        Next

    End Sub

    Private Sub MenuNormale_Click(sender As System.Object, e As System.EventArgs) Handles MenuNormale.Click
        If Me.ActiveMdiChild Is Nothing Then Return
        DirectCast(Me.ActiveMdiChild, FrmCentrale).ShowNormal()
    End Sub

    Private Sub MenuSintetica_Click(sender As System.Object, e As System.EventArgs) Handles MenuSintetica.Click
        If Me.ActiveMdiChild Is Nothing Then Return
        DirectCast(Me.ActiveMdiChild, FrmCentrale).ShowSintetico()
    End Sub

    Private Sub MenuReadConfig_Click(sender As System.Object, e As System.EventArgs) Handles MenuReadConfig.Click
        If Me.ActiveMdiChild Is Nothing Then Return
        ' Only raises the panel's ReadConfig flag; the reading itself is left to code that checks
        ' that flag.
        Globale.Centrali(DirectCast(Me.ActiveMdiChild, FrmCentrale).NCen).ReadConfig = True
    End Sub

    Private Sub TimerDelete_Tick(sender As System.Object, e As System.EventArgs) Handles TimerDelete.Tick
        ' Static keeps the value between ticks; Date(0) is the minimum date, so the first tick
        ' always deletes.
        Static nextDelete As New Date(0)

        ' Stopping the timer keeps ticks from piling up while the delete runs; it restarts
        ' afterwards, even after an error.
        TimerDelete.Stop()

        Try
            If Date.Now > nextDelete Then
                ' The cutoff is six months back and includes that whole day up to 23:59:00. The
                ' Access literal is written as #month/day/year#, so day D of month M removes rows
                ' up to day D of month M minus 6.
                Dim dataOra As Date = Date.Now.AddMonths(-6)
                Globale.MainCn.Execute(String.Format("DELETE FROM StoricoValori WHERE DataOra <=#{0}/{1}/{2} 23:59:00# ", dataOra.Month, dataOra.Day, dataOra.Year))
                ' Set only after a successful delete, so a failure is retried on the next tick
                ' instead of a day later.
                nextDelete = Date.Now.AddDays(1)
            End If
        Catch ex As Exception
            ClTrace.PutMessage("TimerDelete_Tick", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

        TimerDelete.Start()

    End Sub


End Class
