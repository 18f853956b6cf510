Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks

Public Class AvvioTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this holds the language in force before that
    ''' test; Chiudi puts it back after Avvia has switched to English.
    ''' </summary>
    Private linguaPrima As Integer = Impostazioni.Lingua
    ''' <summary>
    ''' Set by the handler in Avvia when a FrmLicenza appears during the start; the server test
    ''' expects it and the client test expects it unset.
    ''' </summary>
    Private licenzaVista As Boolean

    <Fact>
    Public Sub Client_LoadConfigCaricaCentraliESensoriDalDatabase()
        NuovoDb()
        ' Client mode for LoadConfig; the Finally restores server mode, which Chiudi also sets, as
        ' the state the other tests start from.
        Impostazioni("Server") = False
        Try
            ' NuovoDb loaded the event types from the empty database: sixteen of them, with
            ' E_ALARM tied to a sensor and E_AVVIO not.
            Assert.Equal(16, Globale.TipiEvento.Count)
            Assert.True(Globale.TipiEvento(E_ALARM).Ha_Sensore)
            Assert.False(Globale.TipiEvento(E_AVVIO).Ha_Sensore)
            Globale.MainCn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (2, 'Reparto', 5, 0)")
            ' Sensor number 3 of panel 2; the panel keeps it at index 2, so Sensori(2) is
            ' configured and index 0 is not.
            Globale.MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, FsMin, FsMax, Soglia0, Soglia1, Soglia2, AbilFlag) VALUES (2, 3, 'CO', 'ppm', 0, 0, 300, 50, 100, 200, 1)")
            ' Run under Rispondi so that a message box is recorded and answered instead of
            ' blocking; the next assertion requires that none appeared.
            Rispondi(Sub() Globale.LoadConfig())
            Assert.Equal("", String.Join("|", Messaggi))
            Dim c As ClCentrale = Globale.Centrali(2)
            Assert.Equal("Reparto", c.Descrizione)
            Assert.Equal(5, c.NrPorta)
            Assert.True(c.Sensori(2).Configurato)
            Assert.Equal("CO", c.Sensori(2).Nome)
            Assert.Equal(200.0F, c.Sensori(2).Soglie(2))
            Assert.False(c.Sensori(0).Configurato)
            c.Chiudi()
        Finally
            Impostazioni("Server") = True
        End Try
    End Sub

    <Fact>
    Public Sub Lingua_SceltaSalvataEUsataDalRiavvioSuccessivo()
        ' The culture and the saved language are put back in the Finally so that later tests see
        ' their usual texts.
        Dim cultura As Globalization.CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim lingua As Integer = Impostazioni.Lingua
        Try
            ' Each case gives the language index to pick, the expected texts of the Configure and
            ' Windows menus and the licence message in that language; index 1 is English.
            For Each prova In {Tuple.Create(0, "&Configura", "Fi&nestre", "Il codice di licenza non è valido."),
                               Tuple.Create(1, "&Configure", "&Windows", "The licence code is not valid.")}
                Messaggi.Clear()
                Using prima As New FrmMain
                    ' The handler is called by reflection as a click would; the language window
                    ' goes to altre, which posts the choice and the save with BeginInvoke so they
                    ' run in that window's modal loop after the timer tick returns, and the
                    ' message box that follows is answered OK.
                    Rispondi(Sub() Chiama(prima, "MenuLingua_Click", Nothing, EventArgs.Empty), "OK",
                             Sub(f) f.BeginInvoke(Sub()
                                                      CType(f, FrmSelLingua).CmbLingua.SelectedIndex = prova.Item1
                                                      CType(f, FrmSelLingua).CmdSalva.PerformClick()
                                                  End Sub))
                End Using
                Assert.Equal(prova.Item1, Impostazioni.Lingua)
                ' Exactly one message box is shown during the change.
                Assert.Single(Messaggi)
                ' A fresh main window reads the saved setting, as the next start would, so its
                ' menu texts and the resource strings follow the choice.
                Using dopo As New FrmMain
                    Assert.Equal(prova.Item2, dopo.MenuConfigura.Text)
                    Assert.Equal(prova.Item3, dopo.MenuFinestre.Text)
                    Assert.Equal(prova.Item4, Globale.ResMan.GetString("LICENSE_NOTVALID"))
                End Using
            Next
        Finally
            Impostazioni.Lingua = lingua
            Impostazioni.Save()
            Thread.CurrentThread.CurrentUICulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub Licenza_CodiceErratoRifiutatoEscIAnnulla()
        NuovoDb()
        ' Filled in order: the trial button's state, whether the dialog stayed open after the bad
        ' code, then ShowDialog's result, which comes last because it returns only when the dialog
        ' closes.
        Dim esito As New List(Of Object)
        Using dlg As New FrmLicenza
            Rispondi(Sub() esito.Add(dlg.ShowDialog()), "OK",
                     Sub(f) f.BeginInvoke(Sub()
                                              esito.Add(dlg.BtnAttivaDemo.Enabled)
                                              ' An invalid code: its error box opens inside this
                                              ' handler and is answered OK by the same timer, so
                                              ' it is the single entry of Messaggi checked below.
                                              dlg.TxtLicenza.Text = "0123ABCD"
                                              dlg.BtnLicenza.PerformClick()
                                              esito.Add(dlg.Visible And dlg.DialogResult = DialogResult.None)
                                              dlg.BtnEsci.PerformClick()
                                          End Sub))
        End Using
        Assert.Equal(New Object() {True, True, DialogResult.Cancel}, esito.ToArray())
        Assert.Equal(New String() {Globale.ResMan.GetString("LICENSE_NOTVALID")}, Messaggi.ToArray())
    End Sub

    <Fact>
    Public Sub Server_ProvaPoiUnaFinestraPerCentrale()
        Dim main As FrmMain = Avvia(True)
        Try
            ' In server mode the start shows the licence dialog, answered with the trial, and two
            ' message boxes naming ConnessioneCentrale, matching the two panels Avvia added.
            Assert.True(licenzaVista)
            Assert.Equal(2, Messaggi.Count)
            Assert.All(Messaggi, Sub(m) Assert.Contains("ConnessioneCentrale", m))
            Assert.Contains("SERVER", main.Text)
            ' Sorted by title, since only the set of panel windows is checked, not their order.
            Assert.Equal(New String() {"Caldaia", "Magazzino"}, main.MdiChildren.Select(Function(c) c.Text).OrderBy(Function(t) t).ToArray())
            Assert.True(main.MenuCentrale.Available)
            Assert.True(main.TimerDelete.Enabled)
        Finally
            Chiudi(main)
        End Try
    End Sub

    <Fact>
    Public Sub Server_MoveDBPathSpostaIlDatabaseNellaCartellaScelta()
        NuovoDb()
        Dim origine As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim meta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(origine)
        Directory.CreateDirectory(meta)
        Dim db As String = Path.Combine(origine, "SW700Net.accdb")
        File.WriteAllText(db, "x")
        Dim esito As Boolean
        ' MoveDBPath gets the variable db by reference: the assertion on db below needs it to be
        ' set to the new location.
        Rispondi(Sub() esito = Globale.MoveDBPath(db), "OK",
                 Sub(f)
                     ' The modal window is a host form whose private field owner holds the
                     ' FolderBrowserDialog; the folder is set and its private okButton clicked
                     ' after the tick returns.
                     Dim dlg As FolderBrowserDialog = CType(Campo(f, "owner"), FolderBrowserDialog)
                     f.BeginInvoke(Sub()
                                       dlg.SelectedPath = meta
                                       CType(Campo(dlg, "okButton"), Button).PerformClick()
                                   End Sub)
                 End Sub)
        Assert.True(esito)
        Assert.Equal(meta & "\SW700Net.accdb", db)
        Assert.True(File.Exists(Path.Combine(meta, "SW700Net.accdb")))
        ' Moved, not copied: the file is gone from the old folder.
        Assert.False(File.Exists(Path.Combine(origine, "SW700Net.accdb")))
    End Sub

    <Fact>
    Public Sub Client_FinestreDelleCentraliEMenuServerNascosti()
        Dim main As FrmMain = Avvia(False)
        Try
            Assert.Equal("", String.Join("|", Messaggi))
            Assert.False(licenzaVista)
            Assert.Contains("CLIENT", main.Text)
            Assert.Equal(2, main.MdiChildren.Length)
            ' Available rather than Visible, because Visible also reports whether the item's
            ' parents are shown; these server-only items must be switched off in client mode.
            For Each voce As ToolStripItem In {main.MenuServerSMTP, main.MenuEmail, main.MenuCentrale, main.MenuReadConfig, main.MenuServizio, main.MenuDatiSep1}
                Assert.False(voce.Available, voce.Name)
            Next
        Finally
            Chiudi(main)
        End Try
    End Sub

    <Fact>
    Public Sub Finestre_CascataAffiancaEInformazioni()
        Dim main As FrmMain = Avvia(True)
        Try
            Dim figli() As Form = main.MdiChildren
            Chiama(main, "MenuCascata_Click", Nothing, EventArgs.Empty)
            Dim dx As Integer = figli(1).Left - figli(0).Left
            ' Cascade: the second window is offset by the same amount across and down and keeps
            ' the first one's width.
            Assert.True(dx <> 0 And dx = figli(1).Top - figli(0).Top And figli(0).Width = figli(1).Width)
            Chiama(main, "MenuVerticale_Click", Nothing, EventArgs.Empty)
            ' Vertical tiling puts the windows side by side with the same top; horizontal tiling,
            ' next, stacks them with the same left.
            Assert.True(figli(0).Top = figli(1).Top And figli(0).Left <> figli(1).Left)
            Chiama(main, "MenuOrizzontale_Click", Nothing, EventArgs.Empty)
            Assert.True(figli(0).Left = figli(1).Left And figli(0).Top <> figli(1).Top)
            Dim info As New List(Of String)
            ' The About box goes to altre, which reads its three labels and closes it; they must
            ' match the assembly's product and company attributes and its version formatted with
            ' the VERSION resource.
            Rispondi(Sub() Chiama(main, "MenuInfo_Click", Nothing, EventArgs.Empty), "OK",
                     Sub(f)
                         Dim a As FrmAbout = CType(f, FrmAbout)
                         info.AddRange({a.LabelProductName.Text, a.LabelVersion.Text, a.LabelCompanyName.Text})
                         f.Close()
                     End Sub)
            Dim asm As Reflection.Assembly = GetType(FrmAbout).Assembly
            Assert.Equal(New String() {
                CType(Attribute.GetCustomAttribute(asm, GetType(Reflection.AssemblyProductAttribute)), Reflection.AssemblyProductAttribute).Product,
                String.Format(Globale.ResMan.GetString("VERSION"), asm.GetName().Version),
                CType(Attribute.GetCustomAttribute(asm, GetType(Reflection.AssemblyCompanyAttribute)), Reflection.AssemblyCompanyAttribute).Company}, info.ToArray())
        Finally
            Chiudi(main)
        End Try
    End Sub

    ' Main window started on a new database with two panels; in server mode the licence dialog is
    ' answered with the trial.
    Private Function Avvia(ByVal server As Boolean) As FrmMain
        NuovoDb()
        ' Two panels on ports 91 and 92, titled Caldaia and Magazzino, which become the titles of
        ' the panel windows the tests check.
        Globale.MainCn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (1, 'Caldaia', 91, 0)")
        Globale.MainCn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (2, 'Magazzino', 92, 0)")
        Impostazioni("Server") = server
        ' Language 1 is English, so the texts follow the English resources; Chiudi restores the
        ' earlier language.
        Impostazioni.Lingua = 1
        ' Load reads the event types again, as at a real start.
        Globale.TipiEvento.Clear()
        Dim main As New FrmMain
        ' Show runs Load, so each modal window of the start is served here: the licence dialog
        ' gets its trial button pressed after the tick returns, any other window is closed, and
        ' message boxes are answered OK.
        Rispondi(Sub() main.Show(), "OK",
                 Sub(f)
                     If TypeOf f Is FrmLicenza Then
                         licenzaVista = True
                         f.BeginInvoke(Sub() CType(f, FrmLicenza).BtnAttivaDemo.PerformClick())
                     Else
                         f.Close()
                     End If
                 End Sub)
        Return main
    End Function

    ' Stops what the main window started without closing it, since its FormClosing ends the process.
    Private Sub Chiudi(ByVal main As FrmMain)
        ' The main window stays open until Dispose, so its timer is stopped here by hand.
        main.TimerDelete.Stop()
        ' The panels' workers update their windows through Invoke, so this thread keeps
        ' serving them until they have stopped.
        Dim fermi As List(Of Task) = Globale.Centrali.Values.Select(Function(c) Task.Run(AddressOf c.StopBackground)).ToList()
        ' The wait and FermaTutto run inside Rispondi, so a message box raised while the workers
        ' stop is answered instead of blocking.
        Rispondi(Sub()
                     Do Until fermi.All(Function(t) t.IsCompleted)
                         Application.DoEvents()
                         Thread.Sleep(20)
                     Loop
                     Globale.FermaTutto(main)
                 End Sub)
        ' The global state the start changed is reset: the panels, the mail engine, server mode
        ' and the language.
        Globale.Centrali.Clear()
        Globale.EMailEngine = New ClEMail
        Impostazioni("Server") = True
        Impostazioni.Lingua = linguaPrima
        main.Hide()
        main.Dispose()
    End Sub

End Class
