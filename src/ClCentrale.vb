' Manages one control panel, identified by NrCentrale, with 200 sensor slots. In server mode a
' background thread polls the panel over a serial port through CE700Proto, decodes sensor
' readings, states and event blocks, and writes them to the database through TCSDB. Otherwise the
' same thread only reloads that state from the database. The constructor opens the database, then
' the port, then starts the thread; Chiudi stops the thread before closing either. RunBG is the
' one state flag shared by the worker and its callers for suspend, resume and stop, and
' ReadConfig, Remote and RemoteKey are requests the worker reads on each cycle.
Imports SW700NETClient.Conv
Imports System.Runtime.InteropServices

Public Class ClCentrale


    ''' <summary>
    ''' Panel address passed to Proto.Selecting when the configured-sensor bitmap is read, and the
    ''' key for every row this class reads or writes in Centrali, Sensori, Eventi and StoricoValori.
    ''' </summary>
    Public NrCentrale As Integer
    Public Descrizione As String
    Public NrPorta As Integer
    ''' <summary>
    ''' Set True by any successful value or event read; set False only after MAX_TIMEOUT failures in
    ''' a row (see ComunicazioneFallita), or from the database in client mode.
    ''' </summary>
    Public Online As Boolean
    Public NumTimeout As Integer
    ''' <summary>
    ''' Fixed 200 slots indexed by zero-based sensor number; database rows use the number plus one.
    ''' The constructor fills every slot, so code here never checks for Nothing.
    ''' </summary>
    Public Sensori(199) As ClSensore

    Public Cn As TCSDB.Connection
    Public Proto As CE700Proto
    Public Porta As IO.Ports.SerialPort
    Private Trd As Threading.Thread
    ''' <summary>
    ''' Written both by callers and by the worker thread. Callers set Running, SuspendRequested or
    ''' StopRequested; only the worker sets Suspended and Stopped.
    ''' </summary>
    Private RunBG As Threading.ThreadState = Threading.ThreadState.Unstarted
    ''' <summary>
    ''' One-shot request: the worker clears it before reading the sensor list, so a failed read is
    ''' not retried unless the flag is set again.
    ''' </summary>
    Public ReadConfig As Boolean = False
    Public Remote As Boolean = False
    ''' <summary>
    ''' Key code waiting to be sent in remote mode; 0 means none, so a key with code 0 can never be
    ''' sent.
    ''' </summary>
    Public RemoteKey As Integer = 0
    ''' <summary>
    ''' Last two 40-character LCD lines read by GetFullLCD; they are passed on through
    ''' EventoAggiornaRemoto.
    ''' </summary>
    Public riga0 As String = ""
    Public riga1 As String = ""

    ''' <summary>
    ''' First sensor index in the most recent poll window, or -1 when the window held no configured
    ''' sensor.
    ''' </summary>
    Private firstPolled As Integer = -1
    ''' <summary>
    ''' Next sensor index at which ListaSensori starts scanning; ReloadCentrale sets it to
    ''' MAX_SENSORI so the next scan starts from 0.
    ''' </summary>
    Private lastPolled As Integer = 0

    ''' <summary>
    ''' Start index of the next block of 10 events requested from the panel; it advances by 10 after
    ''' each good read and wraps to 0 at MAX_EVENTI.
    ''' </summary>
    Private lastEvento As Integer = 0
    ''' <summary>
    ''' Reused buffer for one block of 10 events; GetMultiEvento creates the entries on first use
    ''' and overwrites them on every read.
    ''' </summary>
    Private eventi(9) As ClEvento

    ''' <summary>
    ''' Each of these three holds the UTC time before which the matching periodic task is skipped.
    ''' </summary>
    Private m_dataUpdateCentrale As Date = Date.UtcNow
    Private m_dataUpdateStorico As Date = Date.UtcNow
    Private m_dataReloadCentrale As Date = Date.UtcNow

    ''' <summary>
    ''' All three events are raised on the background thread, so UI handlers must marshal to their
    ''' own thread themselves.
    ''' </summary>
    Public Event EventoAggiornaRemoto(remoteRiga0 As String, remoteRiga1 As String)
    Public Event EventoAggiornaCentrale(primoSensoreLetto As Integer, ultimoSensoreLetto As Integer)
    Public Event EventoAggiornaControlli(nCen As Integer)

    Public Sub New(ByVal numeroCentrale As Integer, ByVal descrizioneCentrale As String, ByVal numeroPorta As Integer, Optional newProto As Boolean = True)
        Me.NrCentrale = numeroCentrale
        Me.Descrizione = descrizioneCentrale
        Me.NrPorta = numeroPorta
        For k As Integer = 0 To 199
            Me.Sensori(k) = New ClSensore()
        Next

        ' Order matters: Background needs both Cn and, in server mode, Porta and Proto before the
        ' thread starts.
        Me.ConnessioneDatabase()
        Me.ConnessioneCentrale(newProto)
        Me.RunBackground()
    End Sub

    Public Sub Chiudi()
        ' The thread is stopped first, so no poll can touch the port or the connection while they
        ' are closed.
        Me.StopBackground()
        Me.DisconnessioneDatabase()
        Me.DisconnessioneCentrale()
    End Sub

    Private Sub ConnessioneDatabase()
        Try
            Me.Cn = New TCSDB.Connection()
            ' On failure the user picks a new path, which is saved for the next start, and End
            ' then ends the process at once. A thrown exception is only logged, leaving Cn
            ' unopened.
            If Not Me.Cn.OpenAccessDatabase(My.Settings.DBPath, "DB_PASSWORD") Then
                My.Settings.DBPath = Globale.SelectDBPath(My.Settings.DBPath)
                My.Settings.Save()
                MessageBox.Show(ResMan.GetString("STOP_PROG"), ResMan.GetString("DBCONN_FAILED"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        Catch ex As Exception
            ClTrace.PutMessage("ConnessioneDatabase", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    Private Sub ConnessioneCentrale(newProto As Boolean)
        Try
            ' In client mode no port is opened and Proto stays Nothing; Background never calls
            ' Proto then.
            If Not My.Settings.Server Then
                Return
            End If
            If Me.Porta IsNot Nothing Then
                If Me.Porta.IsOpen Then
                    Me.Porta.Close()
                End If
            End If
            ' Fixed settings 9600 baud, 8 data bits, no parity, one stop bit, no handshake, 800 ms
            ' read timeout, on COM followed by NrPorta (e.g. 3 gives COM3).
            Me.Porta = New System.IO.Ports.SerialPort() With {.PortName = String.Format("COM{0}", Me.NrPorta), .BaudRate = 9600, .DataBits = 8, .Handshake = IO.Ports.Handshake.None, .Parity = IO.Ports.Parity.None, .ReadBufferSize = 1024, .ReadTimeout = 800, .StopBits = IO.Ports.StopBits.One, .WriteBufferSize = 1024, .WriteTimeout = 1000}
            ' If Open throws, Porta exists but stays closed and Proto is never built; Background
            ' then just waits one second per cycle and never retries the open.
            Me.Porta.Open()
            Me.Proto = New CE700Proto(Me.Porta, newProto)
        Catch ex As Exception
            ClTrace.PutMessage("ConnessioneCentrale", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub DisconnessioneDatabase()
        Try
            Me.Cn.CloseDatabase()
            Me.Cn.Dispose()
        Catch ex As Exception
            ClTrace.PutMessage("DisconnessioneDatabase", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub DisconnessioneCentrale()
        Try
            If Not My.Settings.Server Then
                Return
            End If
            If Me.Porta IsNot Nothing Then
                If Me.Porta.IsOpen Then
                    Me.Porta.Close()
                End If
            End If
        Catch ex As Exception
            ClTrace.PutMessage("DisconnessioneCentrale", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the raw shared flag, so a caller may see transient values such as SuspendRequested
    ''' or StopRequested.
    ''' </summary>
    Public ReadOnly Property StatoProcesso() As Threading.ThreadState
        Get
            Return Me.RunBG
        End Get
    End Property

    Public Sub RunBackground()
        Me.Trd = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Me.Background)) With {.Name = String.Format("CE700NET {0} {1}", ResMan.GetString("CONTROL_PANEL"), Me.NrCentrale), .CurrentUICulture = My.Application.UICulture}
        ' Set before Start so the worker's loop condition is already true when it first runs.
        Me.RunBG = Threading.ThreadState.Running
        Me.Trd.Start()
    End Sub

    Public Sub StopBackground()
        If Me.Trd Is Nothing Then
            Return
        End If
        ' Once Stopped, the flag is not pushed back to StopRequested, so the wait loop below ends
        ' at once.
        If Me.RunBG <> Threading.ThreadState.Stopped Then
            Me.RunBG = Threading.ThreadState.StopRequested
        End If

        ' Busy-waits with no timeout: it returns only after Background has left its loop, which
        ' may take a full poll cycle (up to 10 s in client mode).
        Do Until Me.RunBG = Threading.ThreadState.Stopped
            Threading.Thread.Sleep(10)
        Loop

    End Sub

    ''' <summary>
    ''' Returns True once the worker reports Suspended, or False after about timeout milliseconds in
    ''' 50 ms steps, putting the flag back to Running. For example, a timeout of 120 gives up after
    ''' three sleeps, at 20, -30.
    ''' </summary>
    Public Function SuspendBackground(ByVal timeout As Integer) As Boolean
        If Me.Trd Is Nothing Then
            Return True
        End If
        Me.RunBG = Threading.ThreadState.SuspendRequested
        ' The worker only sees the request at the top of its loop, so the wait includes the rest
        ' of the cycle in progress.
        Do Until Me.RunBG = Threading.ThreadState.Suspended
            Threading.Thread.Sleep(50)
            timeout -= 50
            If timeout <= 0 Then
                Me.RunBG = Threading.ThreadState.Running
                Return False
            End If
        Loop
        Return True
    End Function

    Public Sub ResumeBackground()
        If Me.Trd Is Nothing Then
            Return
        End If
        ' Also serves to cancel a suspension: the worker's inner sleep loop ends within one second
        ' of this change.
        Me.RunBG = Threading.ThreadState.Running
    End Sub

    Public Function IsRunning() As Boolean
        Return (Me.RunBG = Threading.ThreadState.Running)
    End Function

    Private Sub Background()
        ' Keeps running while the flag is Running or SuspendRequested; StopRequested or Stopped
        ' ends the loop.
        Do While Me.RunBG = Threading.ThreadState.Running Or Me.RunBG = Threading.ThreadState.SuspendRequested

            If Me.RunBG = Threading.ThreadState.SuspendRequested Then
                ' The acknowledgement lets SuspendBackground return; the worker then sleeps in
                ' one-second steps until a caller changes the flag again.
                Me.RunBG = Threading.ThreadState.Suspended
                Do While Me.RunBG = Threading.ThreadState.Suspended
                    Threading.Thread.Sleep(1000)
                Loop
            End If
            ' Needed because a stop can be requested while suspended; without this check the
            ' worker would run one more poll after waking.
            If Me.RunBG = Threading.ThreadState.StopRequested Then
                Exit Do
            End If

            If My.Settings.Server Then
                If Not Me.Porta.IsOpen Then
                    Threading.Thread.Sleep(1000)
                    Continue Do
                End If

                If Me.Remote Then
                    ' The key is sent before the screen is read, so the LCD lines shown already
                    ' reflect the key press.
                    If Me.RemoteKey <> 0 Then
                        Me.SendKey(Me.RemoteKey)
                        Me.RemoteKey = 0
                    End If
                    If Me.GetFullLCD() Then
                        RaiseEvent EventoAggiornaRemoto(riga0, riga1)
                    End If
                    Threading.Thread.Sleep(250)

                Else


                    'leggo la lista dei sensori se richiesto
                    If Me.ReadConfig Then
                        Me.ReadConfig = False
                        ' The sensor configuration is saved and controls are rebuilt only if the
                        ' whole list and every configured sensor were read.
                        If Me.GetSensori() Then
                            Me.SaveConfig()
                            RaiseEvent EventoAggiornaControlli(Me.NrCentrale)
                        End If
                    Else
                        'leggo i valori

                        Me.GetMultiValore(Me.ListaSensori())
                        ' Raised even when the value read failed, so the UI refreshes the same
                        ' window with the old values.
                        RaiseEvent EventoAggiornaCentrale(firstPolled, lastPolled)

                        'leggo gli eventi
                        If Me.GetMultiEvento(eventi) Then
                            Me.MemorizzaEventi()
                        End If
                        ' Both database updates keep their own timers and return at once when not
                        ' yet due, so calling them on every cycle is cheap.
                        Me.UpdateCentrale()
                        Me.UpdateStorico()

                    End If
                    Threading.Thread.Sleep(1000)
                End If
            Else
                ' In client mode the event fires only when a reload was due, about every 10 s.
                If Me.ReloadCentrale() Then
                    RaiseEvent EventoAggiornaCentrale(firstPolled, lastPolled)
                End If
                Threading.Thread.Sleep(10000)
            End If
        Loop
        Me.RunBG = Threading.ThreadState.Stopped
    End Sub

    ''' <summary>
    ''' Builds the request list for GetMultiValore: one character per configured sensor, whose code
    ''' is the zero-based sensor index, starting at lastPolled. When every sensor is configured and
    ''' lastPolled is 0, the list holds sensors 0 to 20 (21 entries) and lastPolled becomes 21.
    ''' </summary>
    Private Function ListaSensori() As String
        Dim List As String = ""
        Dim s As Integer = 0
        firstPolled = -1

        If Me.lastPolled >= MAX_SENSORI Then
            Me.lastPolled = 0
        End If

        ' The window ends only where the sensor at exactly lastPolled + 20 is configured;
        ' otherwise the scan goes on to 199, and after a full pass s is 200, which pushes
        ' lastPolled past 199.
        For s = lastPolled To 199
            If Me.Sensori(s).Configurato Then
                List += Chr(s)
                If firstPolled = -1 Then
                    firstPolled = s
                End If
                If s = lastPolled + 20 Then
                    Exit For
                End If
            End If
        Next

        lastPolled = s + 1

        Return List
    End Function

    ''' <summary>
    ''' Reads the panel's bitmap of configured sensors: reply of 26 characters, a leading command
    ''' byte, then 25 bytes holding 200 bits, least significant bit first. Sensor 13 is tested in
    ''' byte 13\8+1 = 2 with mask 2^(13 Mod 8) = 32.
    ''' </summary>
    Private Function GetListaConfigurati() As Boolean
        Try
            Dim Messaggio As String = "C"
            Dim Risp As Integer = Me.Proto.Selecting(Me.NrCentrale, Messaggio, Len(Messaggio), 150)
            If Risp <> 0 Then
                Return False
            End If
            ' The reply length is checked, but its first character is dropped without being
            ' compared to "C".
            If Len(Messaggio) <> 26 Then
                Return False
            End If
            Messaggio = Mid(Messaggio, 2)
            ' Every slot is overwritten, so sensors dropped on the panel stop being polled and
            ' saved.
            For k As Integer = 0 To 199
                If ((Asc(Mid(Messaggio, (k \ 8) + 1, 1))) And (2 ^ (k Mod 8))) <> 0 Then
                    Me.Sensori(k).Configurato = True
                Else
                    Me.Sensori(k).Configurato = False
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads one sensor's setup, trying the request up to 3 times. The reply after the leading "S"
    ''' holds a 10-character name, a 5-character unit, then binary fields from zero-based offset 15:
    ''' a flags byte, five singles, eight bytes, 44 characters in all.
    ''' </summary>
    Private Function GetSensore(ByVal n As Integer) As Boolean
        Dim Messaggio As String = ""
        Try
            Dim codoff As Integer, tent As Integer, res As Integer
            For tent = 1 To 3
                Messaggio = "S" + Chr(n)
                res = Me.Proto.Selecting(1, Messaggio, Len(Messaggio), 150)
                If res = 0 Then Exit For
            Next
            If res <> 0 Then
                Return False
            End If
            If Left(Messaggio, 1) <> "S" Then
                Return False
            End If
            Messaggio = Mid(Messaggio, 2)

            With Me.Sensori(n)
                .Nome = Left(Messaggio, 10)
                .Unita = Mid(Messaggio, 11, 5)
                ' Name and unit are fixed-width fields padded with NUL, cut at the first NUL.
                StripPadding(.Nome)
                StripPadding(.Unita)

                codoff = 15
                ' Low 3 bits give the type and bit 3 the enable flag; for example b = 13 (binary
                ' 1101) gives Tipo 5 and AbilFlag 1.
                Dim b As Integer = GetByte(Messaggio, codoff)
                .Tipo = b And 7
                .AbilFlag = (b And 8) \ 8
                ' Each Get call moves codoff past the bytes it reads, so the field order here must
                ' match the reply layout exactly; a short reply throws and the method returns
                ' False.
                .FsMin = GetSingle(Messaggio, codoff)
                .FsMax = GetSingle(Messaggio, codoff)
                .Soglie(0) = GetSingle(Messaggio, codoff)
                .Soglie(1) = GetSingle(Messaggio, codoff)
                .Soglie(2) = GetSingle(Messaggio, codoff)
                .Uscite(0) = GetByte(Messaggio, codoff)
                .Uscite(1) = GetByte(Messaggio, codoff)
                .Uscite(2) = GetByte(Messaggio, codoff)
                .FaultOut = GetByte(Messaggio, codoff)
                .Peso(0) = GetByte(Messaggio, codoff)
                .Peso(1) = GetByte(Messaggio, codoff)
                .Peso(2) = GetByte(Messaggio, codoff)
                .Zona = GetByte(Messaggio, codoff)

            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops at the first sensor that cannot be read, leaving earlier slots updated in memory but
    ''' nothing saved, since the caller saves only on True.
    ''' </summary>
    Private Function GetSensori() As Boolean
        If Not Me.GetListaConfigurati() Then
            ClTrace.PutMessage("GetSensori", String.Format(ResMan.GetString("SENS_READ_FAILED"), Descrizione), ClTrace.LevelEnum.Warnings)
            Return False
        End If
        For k As Integer = 0 To 199
            If Me.Sensori(k).Configurato Then
                If Not Me.GetSensore(k) Then
                    ClTrace.PutMessage("GetSensori", String.Format(ResMan.GetString("SEN_READ_FAILED"), k + 1, Descrizione), ClTrace.LevelEnum.Warnings)
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sends "M" plus the list from ListaSensori and expects "M" plus two bytes per listed sensor,
    ''' in the same order. Any mismatch counts as one communication failure and leaves every sensor
    ''' value unchanged.
    ''' </summary>
    Private Function GetMultiValore(ByVal list As String) As Boolean
        Dim Messaggio As String
        Dim s, t As Integer, risp As Integer
        Dim oldStato As Integer
        Try
            Messaggio = "M" & list
            risp = Proto.Selecting(1, Messaggio, Len(Messaggio), 250)
            If risp <> 0 Then
                Me.ComunicazioneFallita()
                Return False
            End If
            If Left(Messaggio, 1) <> "M" Then
                Me.ComunicazioneFallita()
                Return False
            End If
            Messaggio = Mid(Messaggio, 2)

            If Len(Messaggio) <> Len(list) * 2 Then
                Me.ComunicazioneFallita()
                Return False
            End If

            For t = 1 To Len(list)
                ' Mid without a length returns the rest of the list; Asc takes only its first
                ' character, the sensor index.
                s = Asc(Mid(list, t))
                With Me.Sensori(s)
                    ' The offset is an expression, so ByRef has no effect here; each sensor's word
                    ' sits at byte (t - 1) * 2.
                    risp = GetShort(Messaggio, (t - 1) * 2)
                    oldStato = .Stato
                    ' Packed word: bits 12 to 15 give the state, bit 11 the enable flag and bits 0
                    ' to 9 the raw sample. For example &H2A05 gives Stato 2, AbilFlag 1 and
                    ' LastSample &H205 = 517.
                    .Stato = risp \ 4096
                    If oldStato <> .Stato Then
                        Select Case .Stato
                            ' Allarmato latches to 1 only on a change into one of these states and
                            ' is never cleared by this class.
                            Case S_FAULTUNDER, S_ALARM, S_FAULTOVER
                                .Allarmato = 1
                        End Select
                    End If
                    If (risp And &H800) Then
                        .AbilFlag = 1
                    Else
                        .AbilFlag = 0
                    End If
                    .LastSample = risp And &H3FF
                    .Valore = .LastSample
                    ' Linear scaling: a sample equal to QUATTROmAF gives FsMin, and each further
                    ' 654.72 counts adds the whole span FsMax - FsMin.
                    .Valore = ((.Valore - QUATTROmAF) * (.FsMax - .FsMin)) / 654.72F + .FsMin
                End With
            Next

            Me.ComunicazioneRiuscita()
            Return True
        Catch ex As Exception
            Me.ComunicazioneFallita()
        End Try
        Return False
    End Function

   
    ''' <summary>
    ''' Asks for 10 events starting at lastEvento, sent as a low byte then a high byte (300 is sent
    ''' as Chr(44) and Chr(1)). Each record in the reply is 12 bytes: two packed words, the sensor
    ''' number, an ID byte and a single.
    ''' </summary>
    Private Function GetMultiEvento(ByVal ev As ClEvento()) As Boolean
        Try
            If (Me.lastEvento < 0) Or (Me.lastEvento >= MAX_EVENTI) Then
                Me.lastEvento = 0
            End If
            Dim Messaggio As String = "e" & Chr((Me.lastEvento Mod 256)) & Chr(Me.lastEvento \ 256)
            Dim codoff As Integer, k As Integer
            ' Unlike GetMultiValore, failures here do not count toward taking the panel offline.
            Dim risp As Integer = Me.proto.Selecting(1, Messaggio, Len(Messaggio), 150)
            If risp <> 0 Then
                Return False
            End If
            If Left(Messaggio, 1) <> "e" Then
                Return False
            End If
            Messaggio = Mid(Messaggio, 2)

            codoff = 0
            For k = 0 To 9
                If (ev(k) Is Nothing) Then
                    ev(k) = New ClEvento
                End If
                With ev(k)
                    ' First word: type in bits 0 to 4, hour in bits 5 to 9, minutes in bits 10 to
                    ' 15; for example type 3 at 14:30 is 3 + 14*32 + 30*1024 = 31171. The second
                    ' word packs day, month and a two-digit year the same way, at 5, 4 and 7 bits.
                    Dim w0 As UInt16 = GetUShort(Messaggio, codoff)
                    Dim w1 As UInt16 = GetUShort(Messaggio, codoff)
                    .Tipo = w0 And &H1F
                    .Ore = (w0 \ 32) And &H1F
                    .Minuti = (w0 \ 1024) And &H3F
                    .Giorno = w1 And &H1F
                    .Mese = (w1 \ 32) And &HF
                    .Anno = (w1 \ 512) And &H7F

                    .Numero = GetByte(Messaggio, codoff)
                    .ID = GetByte(Messaggio, codoff)
                    .Valore = GetSingle(Messaggio, codoff)
                End With
            Next
            Me.ComunicazioneRiuscita()
            ' The index advances only after all 10 records were parsed; a short reply throws out
            ' of the loop and the block is requested again.
            Me.lastEvento += 10
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the panel display as 80 characters after the leading "F", split into two 40-character
    ''' lines stored in riga0 and riga1.
    ''' </summary>
    Private Function GetFullLCD() As Boolean
        Dim risp As Integer
        Try
            Dim Messaggio As String = "F"

            risp = Proto.Selecting(1, Messaggio, Len(Messaggio), 150)
            If risp <> 0 Then
                Return False
            End If
            If Left(Messaggio, 1) <> "F" Then
                Return False
            End If
            Messaggio = Mid(Messaggio, 2)
            If Len(Messaggio) <> 80 Then
                Return False
            End If
            riga0 = Left(Messaggio, 40)
            riga1 = Right(Messaggio, 40)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The result of Selecting is returned but unused by Background, and an exception is reported
    ''' as 0.
    ''' </summary>
    Private Function SendKey(ByVal key As Integer) As Integer
        Try
            Dim Messaggio As String = "K" + Chr(key)
            Return Proto.Selecting(1, Messaggio, Len(Messaggio), 150)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Class ClEvento
        Public Ore As Integer
        Public Minuti As Integer
        Public Giorno As Integer
        Public Mese As Integer
        Public Anno As Integer
        Public ID As Integer
        Public Tipo As Integer
        Public Numero As Integer
        Public Valore As Single
    End Class

    ''' <summary>
    ''' Rejects blank or out-of-range records before they reach the database. Only ranges are
    ''' checked: a day that does not exist in its month, such as 30 in month 2, passes here and
    ''' later makes New Date throw in MemorizzaEventi.
    ''' </summary>
    Private Function EventoValido(ByVal ev As ClEvento) As Boolean
        If ev.Tipo < 1 Then Return False
        If ev.Ore > 23 Then Return False
        If ev.Ore < 0 Then Return False
        If ev.Minuti > 59 Then Return False
        If ev.Giorno > 31 Then Return False
        If ev.Giorno < 1 Then Return False
        If ev.Mese > 12 Then Return False
        If ev.Mese < 1 Then Return False
        If ev.Anno > 99 Then Return False
        If ev.Numero < 0 Then Return False
        ' This bound is what keeps the Sensori(ev.Numero) lookups in TipoEvento2Str inside the
        ' array.
        If ev.Numero >= MAX_SENSORI Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Builds the stored and mailed event text; sensor numbers are shown one-based, and unknown
    ''' types give an empty string.
    ''' </summary>
    Private Function TipoEvento2Str(ByVal ev As ClEvento) As String
        Select Case ev.Tipo
            Case E_ALARM
                Return String.Format("ALARM sensor ({0}) {1} Value {2:0.00} {3}", ev.Numero + 1, Sensori(ev.Numero).Nome, ev.Valore, Sensori(ev.Numero).Unita)
            Case E_NORMAL
                Return String.Format("NORMALIZATION sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_TACIT
                Return "ALARM RESET"
            Case E_ABIL
                Return String.Format("ENABLING sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_DISAB
                Return String.Format("DISABLING sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_FAULTOVER
                Return String.Format("FAULT OVER sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_FAULTUNDER
                Return String.Format("FAULT UNDER sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_PREALL1
                Return String.Format("PRE ALARM1 sensor ({0}) {1} Value {2:0.00} {3}", ev.Numero + 1, Sensori(ev.Numero).Nome, ev.Valore, Sensori(ev.Numero).Unita)
            Case E_PREALL2
                Return String.Format("PRE ALARM2 sensor ({0}) {1} Value {2:0.00} {3}", ev.Numero + 1, Sensori(ev.Numero).Nome, ev.Valore, Sensori(ev.Numero).Unita)
            Case E_AVVIO
                Return "Control panel POWER ON"
            Case E_NORETE
                Return "NO MAINS"
            Case E_OKRETE
                Return "MAINS RETURN"
            Case E_OVERFLOW
                Return String.Format("OVERFLOW sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome)
            Case E_UNDERFLOW
                Return (String.Format("UNDERFLOW sensor ({0}) {1}", ev.Numero + 1, Sensori(ev.Numero).Nome))
            Case E_SABIL
                Return (String.Format("ENABLING board ({0})", ev.Numero + 1))
            Case E_SDISAB
                Return (String.Format("DISABLING board ({0})", ev.Numero + 1))
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Counts failures in a row; at MAX_TIMEOUT the panel is marked offline and the count starts
    ''' again, so Online stays False until a read succeeds.
    ''' </summary>
    Private Sub ComunicazioneFallita()
        Me.NumTimeout += 1
        If Me.NumTimeout >= MAX_TIMEOUT Then
            Me.NumTimeout = 0
            Me.Online = False
        End If
    End Sub

    Private Sub ComunicazioneRiuscita()
        Me.Online = True
        Me.NumTimeout = 0
    End Sub

    ''' <summary>
    ''' Queues one row per subscribed address in InvioEMail with a retry count of 0, then wakes the
    ''' mail thread. With no subscriber for this event type it returns before waking it.
    ''' </summary>
    Private Sub ScriviTabellaInvioEMail(ByVal Soggetto As String, ByVal Messaggio As String, ByVal TipoEvento As Integer)
        Try
            Dim Sql As String = String.Format("SELECT EMail.EMail,EMail.Utente FROM EMail, EventiAbilitati WHERE EMail.Utente = EventiAbilitati.Utente AND EventiAbilitati.TipoEvento = {0}", TipoEvento)

            Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, False, True)

                If (rs.EOF) Then
                    Exit Sub
                End If

                ' A condition that is never true opens an empty, writable recordset used only to
                ' append rows.
                Sql = "SELECT  * FROM InvioEMail WHERE 0=1"

                Using rs1 As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, True, True)

                    Do Until rs.EOF
                        rs1.AddNew()
                        rs1("Utente") = rs.FieldsStr("Utente")
                        rs1("IndirizzoEMail") = rs.FieldsStr("EMail")
                        rs1("Messaggio") = Messaggio
                        rs1("Soggetto") = Soggetto
                        rs1("NrTentativi") = 0
                        rs1.Update()
                        rs.MoveNext()
                    Loop
                End Using

            End Using
            Globale.EMailEngine.WakeupThread()

        Catch ex As Exception
            ClTrace.PutMessage("ScriviTabellaInvioEMail", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the Sensori table with the panel's configuration in one transaction: every row of this
    ''' station is flagged, each configured sensor is inserted or updated with the flag cleared, and
    ''' rows still flagged are deleted. Any error rolls everything back.
    ''' </summary>
    Public Sub SaveConfig()
        Try
            Me.Cn.BeginTrans(IsolationLevel.Unspecified)

            Dim Sql As String = String.Format("UPDATE Sensori SET UpdateFlag=1 WHERE NumeroCentrale= {0}", Me.NrCentrale)
            Me.Cn.Execute(Sql)

            For k As Integer = 0 To 199
                If Me.Sensori(k).Configurato Then
                    Sql = String.Format("SELECT * FROM Sensori WHERE NumeroCentrale= {0} AND NumeroSensore = {1}", Me.NrCentrale, k + 1)
                    Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, True, True)

                        ' Inserts when the sensor has no row yet, otherwise updates the existing
                        ' one.
                        If rs.EOF Then
                            rs.AddNew()
                        End If

                        With Me.Sensori(k)
                            rs("NumeroCentrale") = Me.NrCentrale
                            rs("NumeroSensore") = k + 1
                            rs("AbilFlag") = .AbilFlag
                            rs("FaultOut") = .FaultOut
                            rs("FsMax") = .FsMax
                            rs("FsMin") = .FsMin
                            rs("Nome") = .Nome
                            rs("Peso0") = .Peso(0)
                            rs("Peso1") = .Peso(1)
                            rs("Peso2") = .Peso(2)
                            rs("Soglia0") = .Soglie(0)
                            rs("Soglia1") = .Soglie(1)
                            rs("Soglia2") = .Soglie(2)
                            rs("Tipo") = .Tipo
                            rs("Unita") = .Unita
                            rs("Uscita0") = .Uscite(0)
                            rs("Uscita1") = .Uscite(1)
                            rs("Uscita2") = .Uscite(2)
                            rs("Valore") = .Valore
                            rs("Zona") = .Zona
                            rs("UpdateFlag") = 0

                        End With
                        rs.Update()
                    End Using
                End If
            Next
            ' Rows left with UpdateFlag = 1 are sensors no longer configured on the panel.
            Me.Cn.Execute("DELETE FROM Sensori WHERE UpdateFlag=1")

            Me.Cn.CommitTrans()
        Catch ex As Exception
            Me.Cn.RollBackTrans()
            ClTrace.PutMessage("SaveConfig", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Stores each valid event of the last block, skipping any already in Eventi. An event that
    ''' fails to build its date or its row ends processing for the rest of the block, since the
    ''' Catch is outside the loop.
    ''' </summary>
    Private Sub MemorizzaEventi()
        Dim dat As Date
        Dim Sql As String = ""
        Try
            For k As Integer = 0 To eventi.Length - 1
                If (eventi(k).Giorno < 0) Or (eventi(k).Giorno > 31) Then
                    Debug.Print("")
                End If
                If Not EventoValido(eventi(k)) Then
                    Continue For
                End If
                With eventi(k)
                    ' The event year is stored as two digits and is taken to be after 2000.
                    dat = New Date(.Anno + 2000, .Mese, .Giorno, .Ore, .Minuti, 0)
                    ' A match within one second either way with the same ID counts as the same
                    ' event, so re-reading a block does not store it twice.
                    Sql = String.Format("SELECT * FROM Eventi WHERE NumeroCentrale = {0} AND Data >= {1} AND Data <= {2} AND " & _
                                        "Progressivo = {3}", NrCentrale, Date2AccessDate(dat.AddSeconds(-1)), Date2AccessDate(dat.AddSeconds(1)), .ID)

                    Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, True, True)

                        If rs.EOF Then
                            rs.AddNew()
                            rs("NumeroCentrale") = Me.NrCentrale
                            rs("Data") = dat
                            rs("DataTesto") = Date2AccessDate(dat)
                            rs("Progressivo") = .ID
                            rs("TipoEvento") = .Tipo
                            rs("Numero") = .Numero
                            rs("Valore") = .Valore
                            Dim Testo As String = Me.TipoEvento2Str(eventi(k))
                            rs("Testo") = Testo
                            rs.Update()

                            ' Mail goes out only for newly inserted events, never for ones already
                            ' stored.
                            Me.ScriviTabellaInvioEMail(String.Format(ResMan.GetString("STATION_EVENT"), Me.NrCentrale), Testo, .Tipo)
                        End If
                    End Using
                End With
            Next k
        Catch ex As Exception
            ClTrace.PutMessage("MemorizzaEventi", String.Format("{0} ({1})", ex.Message, Sql), ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Runs at most every 5 s: it writes the Online flag and each configured sensor's live state
    ''' into existing rows. Rows missing from Sensori are skipped and not created here.
    ''' </summary>
    Private Sub UpdateCentrale()
        If Date.UtcNow < m_dataUpdateCentrale Then
            ' A due time 10 s or more ahead can only follow a backward clock change, since it is
            ' set 5 s ahead; it is reset so the update is not blocked.
            If DateDiff(DateInterval.Second, Date.UtcNow, m_dataUpdateCentrale) >= 10 Then
                m_dataUpdateCentrale = Date.UtcNow
            End If
            Return
        End If
        Try

            Dim Sql As String = String.Format("UPDATE Centrali SET Online= {0} WHERE NumeroCentrale= {1}", Me.Online, Me.NrCentrale)
            Me.Cn.Execute(Sql)
            For k As Integer = 0 To 199
                With Me.Sensori(k)
                    If .Configurato Then
                        Sql = String.Format("SELECT * FROM Sensori WHERE NumeroCentrale={0} AND NumeroSensore= {1}", Me.NrCentrale, (k + 1))
                        Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, True, True)

                            If Not rs.EOF Then
                                rs("Stato") = Me.Sensori(k).Stato
                                rs("AbilFlag") = Me.Sensori(k).AbilFlag
                                rs("Allarmato") = Me.Sensori(k).Allarmato
                                rs("Valore") = Me.Sensori(k).Valore
                                rs.Update()
                            End If
                        End Using
                    End If
                End With
            Next
        Catch ex As Exception
            ClTrace.PutMessage("UpdateCentrale", ex.Message, ClTrace.LevelEnum.Errors)

        End Try
        ' Rescheduled even after an error, so a failing database is tried again only every 5 s.
        m_dataUpdateCentrale = Date.UtcNow.AddSeconds(5)
    End Sub

    ''' <summary>
    ''' Every 30 s while online, appends one StoricoValori row per enabled sensor with its current
    ''' scaled value.
    ''' </summary>
    Private Sub UpdateStorico()
        If Date.UtcNow < m_dataUpdateStorico Then
            If DateDiff(DateInterval.Second, Date.UtcNow, m_dataUpdateStorico) >= 60 Then
                m_dataUpdateStorico = Date.UtcNow
            End If
            Return
        End If
        Try
            If Me.Online Then
                For k As Integer = 0 To 199
                    With Me.Sensori(k)
                        If .AbilFlag <> 0 Then

                            Dim Sql As String = "SELECT * FROM StoricoValori WHERE 0=1"
                            Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, True, True)

                                rs.AddNew()
                                rs("NumeroCentrale") = Me.NrCentrale
                                rs("NumeroSensore") = (k + 1)
                                ' The row time is local Now, while the schedule uses UTC.
                                rs("DataOra") = Now
                                rs("Valore") = Me.Sensori(k).Valore
                                rs.Update()
                            End Using
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
            ClTrace.PutMessage("UpdateStorico", ex.Message, ClTrace.LevelEnum.Errors)

        End Try
        m_dataUpdateStorico = Date.UtcNow.AddSeconds(30)
    End Sub

    ''' <summary>
    ''' Client-mode counterpart of polling: about every 10 s it copies Online and each sensor's
    ''' state from the database into memory and returns True so Background raises the update event.
    ''' </summary>
    Private Function ReloadCentrale() As Boolean

        If Date.UtcNow < m_dataReloadCentrale Then
            ' Same guard as in UpdateCentrale: a due time 20 s or more ahead means the clock moved
            ' back, so it is reset.
            If DateDiff(DateInterval.Second, Date.UtcNow, m_dataReloadCentrale) >= 20 Then
                m_dataReloadCentrale = Date.UtcNow
            End If
            Return False
        End If

        Try
            firstPolled = -1
            Dim Sql As String = String.Format("SELECT * FROM Centrali WHERE NumeroCentrale= {0}", Me.NrCentrale)
            Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, False, True)

                If Not rs.EOF Then
                    If rs.FieldsInt("Online") = 0 Then
                        Me.Online = False
                    Else
                        Me.Online = True
                    End If
                End If
            End Using

            Sql = String.Format("SELECT * FROM Sensori WHERE NumeroCentrale={0} ORDER BY NumeroSensore", Me.NrCentrale)

            Using rs As TCSDB.Recordset = New TCSDB.Recordset(Me.Cn, Sql, False, True)

                Do While Not rs.EOF

                    ' Rows are ordered by NumeroSensore, so firstPolled ends up as the lowest
                    ' stored sensor index.
                    If firstPolled = -1 Then firstPolled = rs.FieldsInt("NumeroSensore") - 1

                    ' Assumes NumeroSensore is between 1 and 200; any other value throws, and the
                    ' Catch ends the reload with the earlier rows already applied.
                    With Me.Sensori(rs.FieldsInt("NumeroSensore") - 1)
                        .AbilFlag = rs.FieldsInt("AbilFlag")
                        .Allarmato = rs.FieldsInt("Allarmato")
                        .Stato = rs.FieldsInt("Stato")
                        .Valore = rs.FieldsSingle("Valore")
                    End With
                    rs.MoveNext()
                Loop
            End Using

            ' With firstPolled, this marks the updated range as the lowest stored sensor up to
            ' MAX_SENSORI for the EventoAggiornaCentrale handler.
            lastPolled = MAX_SENSORI

        Catch ex As Exception
            ClTrace.PutMessage("ReloadCentrale", ex.Message, ClTrace.LevelEnum.Errors)

        End Try
        m_dataReloadCentrale = Date.UtcNow.AddSeconds(10)
        ' Reached after a logged error too, so the update event is raised after every attempt.
        Return True
    End Function

#Region "Primitive di conversione"

    ''' <summary>
    ''' Each of these readers takes a zero-based character index, converts that character with Asc
    ''' and moves off past the bytes read, so successive calls walk a reply field by field.
    ''' </summary>
    Private Function GetByte(ByVal msg As String, ByRef off As Integer) As Byte
        Dim value As Byte = Asc(msg(off))
        off += 1
        Return value
    End Function

    Private Function GetShort(ByVal msg As String, ByRef off As Integer) As Short
        Dim value As ConversionStructure
        ' b0 sits at the lowest address; on a little-endian machine the first character becomes
        ' the low byte, so characters &H34 then &H12 read as &H1234 = 4660.
        value.b0 = Asc(msg(off))
        value.b1 = Asc(msg(off + 1))
        off += 2
        Return value.s
    End Function

    Private Function GetUShort(ByVal msg As String, ByRef off As Integer) As UInt16
        Dim value As ConversionStructure
        value.b0 = Asc(msg(off))
        value.b1 = Asc(msg(off + 1))
        off += 2
        Return value.us
    End Function

    Private Function GetInteger(ByVal msg As String, ByRef off As Integer) As Integer
        Dim value As ConversionStructure
        value.b0 = Asc(msg(off))
        value.b1 = Asc(msg(off + 1))
        value.b2 = Asc(msg(off + 2))
        value.b3 = Asc(msg(off + 3))
        off += 4
        Return value.i
    End Function

    Private Function GetSingle(ByVal msg As String, ByRef off As Integer) As Single
        Dim value As ConversionStructure
        value.b0 = Asc(msg(off))
        value.b1 = Asc(msg(off + 1))
        value.b2 = Asc(msg(off + 2))
        value.b3 = Asc(msg(off + 3))
        off += 4
        Return value.v
    End Function

    ''' <summary>
    ''' Cuts the string at its first NUL, for example "ABC", NUL, "xx" becomes "ABC"; a leading NUL
    ''' gives an empty string and a string with no NUL is unchanged.
    ''' </summary>
    Private Sub StripPadding(ByRef str As String)
        For k As Integer = 1 To Len(str)
            If (Mid(str, k, 1) = vbNullChar) Then
                str = Mid(str, 1, k - 1)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every field starts at offset 0 except b1 to b3, so writing the four bytes and reading v, s,
    ''' us, i or ui reinterprets the same memory without arithmetic.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Private Structure ConversionStructure
        <FieldOffset(0)> _
        Dim b0 As Byte              ' byte
        <FieldOffset(1)> _
        Dim b1 As Byte              ' byte
        <FieldOffset(2)> _
        Dim b2 As Byte              ' byte
        <FieldOffset(3)> _
        Dim b3 As Byte              ' byte
        <FieldOffset(0)> _
        Dim v As Single             ' single
        <FieldOffset(0)> _
        Dim s As Short              ' int16
        <FieldOffset(0)> _
        Dim i As Integer            ' int32
        <FieldOffset(0)> _
        Dim us As UInt16            ' uint16
        <FieldOffset(0)> _
        Dim ui As UInt32            ' uint32
    End Structure

#End Region

End Class
