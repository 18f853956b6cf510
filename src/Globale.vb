Imports System.Reflection
Imports System.IO

Module Globale

    Public Const MAX_CENTRALI = 20
    Public Const MAX_SENSORI = 200
    Public Const MAX_EVENTI = 999
    Public Const MAX_TIMEOUT = 15
    ''' <summary>
    ''' Main database connection: GetTipiEvento and LoadConfig read from it, and FermaTutto closes
    ''' it, so it must be open before either loader runs.
    ''' </summary>
    Public MainCn As TCSDB.Connection
    Public EmailCn As TCSDB.Connection
    ''' <summary>
    ''' Must be assigned before MoveDBPath or SelectDBPath run, because both read their dialog texts
    ''' from it.
    ''' </summary>
    Public ResMan As Resources.ResourceManager
    Public EMailEngine As New ClEMail

    ''' <summary>
    ''' Event types keyed by their Tipo column and filled by GetTipiEvento.
    ''' </summary>
    Public TipiEvento As New Dictionary(Of Integer, ClTipoEvento)
    ''' <summary>
    ''' Centrals keyed by NumeroCentrale, filled by LoadConfig and closed one by one in FermaTutto.
    ''' </summary>
    Public Centrali As New Dictionary(Of Integer, ClCentrale)

    ' Costanti unità di misura
    Public Const QUATTROmAF As Single = 163.68F
    Public Const VENTImAF As Single = 818.4F

    'Stati sensore 3000SW (mantenuto alier com nei vecchi 700SW)
    Public Const S_FAULTUNDER = 0
    Public Const S_UNDERFLOW = 1
    Public Const S_NORMAL = 2
    Public Const S_PREALL1 = 3
    Public Const S_PREALL2 = 4
    Public Const S_ALARM = 5
    Public Const S_OVERFLOW = 6
    Public Const S_FAULTOVER = 7

    'Messaggi evento
    Public Const E_ALARM = 1 'E_ALLARME
    Public Const E_NORMAL = 2 'E_RIENTRO_ALLARME
    Public Const E_TACIT = 3 'E_TACITAZIONE
    Public Const E_ABIL = 4 'E_RIABILITAZIONE
    Public Const E_DISAB = 5 'E_DISABILITAZIONE
    Public Const E_FAULTOVER = 6 'E_FUORI_SCALA_POS
    Public Const E_FAULTUNDER = 7 'E_FUORI_SCALA_NEG
    Public Const E_PREALL1 = 8 'E_PREALLARME1
    Public Const E_PREALL2 = 9 'E_PREALLARME2
    Public Const E_AVVIO = 10 'E_AVVIO
    Public Const E_NORETE = 11 'E_NO_RETE
    Public Const E_OKRETE = 12 'E_ANNULLO_GUASTORETE
    Public Const E_OVERFLOW = 13
    Public Const E_UNDERFLOW = 14
    Public Const E_SABIL = 15
    Public Const E_SDISAB = 16


    Public Const MINPOLLINTERVAL = 1000
    ''' <summary>
    ''' Filters a typed key for an e-mail field. Backspace (8) and Enter (13) pass unchanged, as do
    ''' underscore, hyphen, dot, at sign and ASCII digits or letters. Any other key yields the empty
    ''' string converted to Char instead of itself.
    ''' </summary>
    Public Function KeyEmail(ByVal KeyChar As Char) As Char
        '"_", "-", ".", "@" o alfanumerici
        If KeyChar = Chr(8) Or KeyChar = Chr(13) Then
            Return KeyChar
        ElseIf KeyChar <> "_" And KeyChar <> "-" And KeyChar <> "." And KeyChar <> "@" Then
            ' The three ranges are tested together, so a key is rejected only when it falls
            ' outside all of them.
            If (KeyChar < "0" Or KeyChar > "9") And (KeyChar < "a" Or KeyChar > "z") And (KeyChar < "A" Or KeyChar > "Z") Then
                Return ""
            End If
        End If
        Return KeyChar
    End Function

    ''' <summary>
    ''' Blocks both quote characters, double (34) and single, by returning the empty-string
    ''' conversion in their place; every other key comes back as typed.
    ''' </summary>
    Public Function KeyStr(ByVal KeyChar As Char) As Char
        If KeyChar = Chr(34) Or KeyChar = "'" Then
            Return ""
        Else
            Return KeyChar
        End If
    End Function

    ''' <summary>
    ''' Alternates row colours: even indices keep the list's own background and odd ones get
    ''' AliceBlue, so row 0 is plain and row 1 is tinted. Item style is applied to sub-items, so the
    ''' colour covers the whole row.
    ''' </summary>
    Public Sub ColoraLista(ByVal Lista As ListView)
        Dim Item As ListViewItem
        For Each Item In Lista.Items
            Item.UseItemStyleForSubItems = True
            If Item.Index Mod 2 = 0 Then
                Item.BackColor = Lista.BackColor
            Else
                Item.BackColor = Color.AliceBlue
            End If
        Next Item
    End Sub

    Public Sub GetTipiEvento()
        ' The dictionary is not cleared first, so a second call finds each Tipo already present
        ' and logs one error per row.
        Using rs As TCSDB.Recordset = New TCSDB.Recordset(MainCn, "SELECT * FROM TipiEvento ORDER BY Tipo", False, True)
            While Not rs.EOF
                ' A failing row, such as a duplicate Tipo that makes Add throw, is logged and
                ' skipped. MoveNext sits outside the Try, so the loop still advances.
                Try
                    TipiEvento.Add(rs.FieldsInt("Tipo"), _
                                    New ClTipoEvento _
                                    (rs.FieldsInt("Tipo"), rs.FieldsStr("Descrizione"), rs.FieldsBoolean("HaSensore")))
                Catch ex As Exception
                    ClTrace.PutMessage("GetTipiEvento", ex.Message, ClTrace.LevelEnum.Errors)
                End Try
                rs.MoveNext()
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Moves the database file at filePath into a folder the user picks, always naming it
    ''' SW700Net.accdb there, and on success writes the new location back through filePath. Returns
    ''' False when the source is missing, the dialog is cancelled or an exception is logged.
    ''' </summary>
    Public Function MoveDBPath(ByRef filePath As String) As Boolean

        Try

            Using folderDlg As New FolderBrowserDialog

                With folderDlg
                    .ShowNewFolderButton = True
                    .Description = ResMan.GetString("DB_PATH")
                    .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

                    ' The source is checked before the dialog is shown, so a missing file never
                    ' opens the folder picker.
                    If Not File.Exists(filePath) Then
                        MessageBox.Show(ResMan.GetString("NO_ORIGIN_DB"), ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                    If (.ShowDialog = DialogResult.OK) Then
                        If File.Exists(.SelectedPath & "\SW700Net" & ".accdb") Then
                            ' Declining the overwrite leaves both files in place and returns True
                            ' without moving anything. filePath switches to the existing
                            ' destination only if the user then agrees to use it.
                            If MessageBox.Show(ResMan.GetString("OVERWRITE_DB"), ResMan.GetString("QUESTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                                If MessageBox.Show(System.String.Format(ResMan.GetString("USE_DEST_DB"), .SelectedPath), ResMan.GetString("QUESTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                    filePath = .SelectedPath & "\SW700Net" & ".accdb"
                                End If
                                Return True
                            ElseIf Not String.Equals(Path.GetFullPath(filePath), Path.GetFullPath(.SelectedPath & "\SW700Net" & ".accdb"), StringComparison.OrdinalIgnoreCase) Then
                                File.Delete(.SelectedPath & "\SW700Net" & ".accdb")
                            End If
                        End If
                        File.Move(filePath, .SelectedPath & "\SW700Net" & ".accdb")
                        filePath = .SelectedPath & "\SW700Net" & ".accdb"
                        Return True
                    End If
                End With

            End Using

        Catch ex As Exception
            'Anormal end
            ClTrace.PutMessage("CopyDBPath", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Lets the user pick an .accdb or .mdb file and returns its path. A cancelled dialog or a
    ''' logged exception returns filePath unchanged.
    ''' </summary>
    Public Function SelectDBPath(ByVal filePath As String) As String

        Try

            Using openDlg As New OpenFileDialog

                With openDlg

                    .Title = ResMan.GetString("DB_SELECT")
                    .AddExtension = True
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Filter = "Database|*.accdb;*.mdb"
                    .Multiselect = False

                    Dim path As String = filePath
                    ' When filePath is not an existing file, the dialog starts in the user's
                    ' documents folder, or in its SW700NET subfolder if that exists.
                    If Not File.Exists(path) Then
                        path = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                        If Directory.Exists(IO.Path.Combine(path, "SW700NET")) Then
                            path = IO.Path.Combine(path, "SW700NET")
                        End If
                    End If
                    ' path is a file only when the given filePath existed, and then its folder is
                    ' used; otherwise path is already a folder.
                    .InitialDirectory = If(File.Exists(path), IO.Path.GetDirectoryName(path), path)

                    If (.ShowDialog = DialogResult.OK) Then
                        If File.Exists(.FileName) Then
                            filePath = .FileName
                        End If
                    End If

                End With

            End Using

        Catch ex As Exception
            'Anormal end
            ClTrace.PutMessage("SelectDBPath", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

        Return filePath

    End Function


    ''' <summary>
    ''' Builds Centrali from the Centrali table and fills each central's sensors from the Sensori
    ''' rows with the same NumeroCentrale.
    ''' </summary>
    Public Sub LoadConfig()

        ' Any exception, for example a repeated NumeroCentrale or a sensor number outside the
        ' array, is logged and stops loading all later rows. The centrals read so far stay in
        ' place.
        Try


            Using rs As New TCSDB.Recordset(MainCn, "SELECT * FROM Centrali ORDER BY NumeroCentrale", False, True)
                If rs.EOF Then Exit Sub


                While Not rs.EOF

                    'Carica la centrale in memoria
                    Centrali.Add(rs.FieldsInt("NumeroCentrale"), New ClCentrale(rs.FieldsInt("NumeroCentrale"), rs.FieldsStr("Descrizione"), rs.FieldsInt("Porta"), True))
                    Dim oC As ClCentrale = Centrali(rs.FieldsInt("NumeroCentrale"))

                    'Carica i sensori configurati
                    Using rsSens As New TCSDB.Recordset(MainCn, String.Format("SELECT * FROM Sensori WHERE NumeroCentrale= {0}", rs.FieldsInt("NumeroCentrale")), False, True)
                        While Not rsSens.EOF
                            ' NumeroSensore is 1-based while the array is 0-based, so sensor 1
                            ' fills Sensori(0) and sensor 5 fills Sensori(4).
                            With oC.Sensori(rsSens.FieldsInt("NumeroSensore") - 1)
                                .AbilFlag = rsSens.FieldsInt("AbilFlag")
                                .Configurato = True
                                .FaultOut = rsSens.FieldsInt("FaultOut")
                                .FsMax = rsSens.FieldsSingle("FsMax")
                                .FsMin = rsSens.FieldsSingle("FsMin")
                                .Nome = rsSens.FieldsStr("Nome")
                                .Peso(0) = rsSens.FieldsInt("Peso0")
                                .Peso(1) = rsSens.FieldsInt("Peso1")
                                .Peso(2) = rsSens.FieldsInt("Peso2")
                                .Soglie(0) = rsSens.FieldsSingle("Soglia0")
                                .Soglie(1) = rsSens.FieldsSingle("Soglia1")
                                .Soglie(2) = rsSens.FieldsSingle("Soglia2")
                                .Tipo = rsSens.FieldsInt("Tipo")
                                .Unita = rsSens.FieldsStr("Unita")
                                .Uscite(0) = rsSens.FieldsInt("Uscita0")
                                .Uscite(1) = rsSens.FieldsInt("Uscita1")
                                .Uscite(2) = rsSens.FieldsInt("Uscita2")
                                .Valore = rsSens.FieldsSingle("Valore")
                                .Zona = rsSens.FieldsInt("Zona")
                                ' These runtime fields start from zero on each load rather than
                                ' coming from the table.
                                .LastPoll = 0
                                .Allarmato = 0
                            End With
                            rsSens.MoveNext()
                        End While
                    End Using
                    oC = Nothing
                    rs.MoveNext()
                End While
            End Using

        Catch ex As Exception
            ClTrace.PutMessage("LoadConfig", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    ''' <summary>
    ''' Shuts down in order: the e-mail thread first, then each central, then every MDI child
    ''' window, and the database connections last, so they are still open while the other parts
    ''' close.
    ''' </summary>
    Public Sub FermaTutto(ByVal mdiForm As FrmMain)

        'Stop email thread
        EMailEngine.StopThread()

        'chiudi le centrali
        For Each i As Integer In Centrali.Keys
            Centrali(i).Chiudi()
        Next

        'Chiudi le finestre MDI
        For Each frm As Form In mdiForm.MdiChildren
            If TypeOf frm Is FrmCentrale Then
                CType(frm, FrmCentrale).AutoClosing = True
            End If
            frm.Close()
        Next
        MainCn.CloseDatabase()
        If Not EmailCn Is Nothing Then EmailCn.CloseDatabase()
    End Sub

End Module
