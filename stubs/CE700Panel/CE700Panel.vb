' Stand-in for the gas-detection control panel: answers the protocol of CE700Proto and ClCentrale
' on stdin/stdout (socat links them to a pty), with the sensors of a text file it re-reads.
Imports System.IO
Imports System.Globalization

''' <summary>
''' Main takes the sensor file from args(0), logs a start event and loads the sensors, then a
''' background thread re-runs Aggiorna every second while the main loop reads framed packets from
''' stdin; once the thread runs, the shared arrays and Mostrato are only touched under Blocco. A
''' packet is answered only when its XOR matches, its destination is 1 and its length is not zero.
''' Risposta picks the reply by the first data byte and echoes that byte: C gives the map of
''' configured sensors, S one sensor's setup, M the measures, e ten event records, F two display
''' rows, and K moves to the next sensor. An unknown command gets no reply at all. Replies go back
''' framed with destination 0, and events are kept in a ring of 1000 records of ten bytes, indexed
''' by NumEventi Mod 1000.
''' </summary>
Module CE700Panel

    Const STX As Byte = &HFF
    Const NUM_EVENTI = 1000
    Const S_FAULTUNDER = 0, S_NORMAL = 2, S_PREALL1 = 3, S_PREALL2 = 4, S_ALARM = 5, S_FAULTOVER = 7
    Const E_AVVIO = 10
    ' Event type for each state entered (E_FAULTUNDER, -, E_NORMAL, E_PREALL1, E_PREALL2, E_ALARM, -, E_FAULTOVER).
    ReadOnly TipoEvento() As Integer = {7, 0, 2, 8, 9, 1, 0, 6}
    ReadOnly NomeStato() As String = {"FAULT UNDER", "UNDERFLOW", "NORMAL", "PRE ALARM1", "PRE ALARM2", "ALARM", "OVERFLOW", "FAULT OVER"}

    Class Sensore
        Public Nome As String = ""
        Public Unita As String = ""
        Public Tipo, Abil As Integer
        Public FsMin, FsMax, Valore As Single
        Public Soglie(2) As Single
    End Class

    Dim Sensori(199) As Sensore
    Dim Stati(199) As Integer
    Dim Eventi(NUM_EVENTI - 1)() As Byte
    Dim NumEventi As Integer
    Dim FileSensori As String
    Dim DataFile As Date
    Dim Mostrato As Integer
    Dim Blocco As New Object

    Sub Main(ByVal args() As String)
        FileSensori = args(0)
        For k As Integer = 0 To 199
            Stati(k) = S_NORMAL
        Next
        Dim inp As Stream = Console.OpenStandardInput()
        Dim outp As Stream = Console.OpenStandardOutput()
        SyncLock Blocco
            Evento(E_AVVIO, 0, 0)
            Aggiorna()
        End SyncLock
        Dim t As New Threading.Thread(Sub()
                                          Do
                                              Threading.Thread.Sleep(1000)
                                              SyncLock Blocco
                                                  Aggiorna()
                                              End SyncLock
                                          Loop
                                      End Sub) With {.IsBackground = True}
        t.Start()

        Do
            ' Packet: STX, destination, length, data, XOR of destination, length and data.
            Dim ch As Integer
            Do
                ch = inp.ReadByte()
                If ch < 0 Then Return
            Loop While ch <> STX
            Dim dest As Integer = inp.ReadByte()
            Dim sz As Integer = inp.ReadByte()
            If sz < 0 Then Return
            Dim dati(sz - 1) As Byte
            Dim cs As Integer = dest Xor sz
            For i As Integer = 0 To sz - 1
                ch = inp.ReadByte()
                If ch < 0 Then Return
                dati(i) = CByte(ch)
                cs = cs Xor ch
            Next
            If inp.ReadByte() <> cs Or dest <> 1 Or sz = 0 Then Continue Do

            Dim risp As List(Of Byte)
            SyncLock Blocco
                risp = Risposta(dati)
            End SyncLock
            If risp Is Nothing Then Continue Do
            Dim pkt As New List(Of Byte) From {STX, 0, CByte(risp.Count)}
            cs = risp.Count
            For Each b As Byte In risp
                pkt.Add(b)
                cs = cs Xor b
            Next
            pkt.Add(CByte(cs))
            outp.Write(pkt.ToArray(), 0, pkt.Count)
            outp.Flush()
        Loop
    End Sub

    Private Function Risposta(ByVal dati() As Byte) As List(Of Byte)
        Dim r As New List(Of Byte) From {dati(0)}
        Select Case Chr(dati(0))
            Case "C"
                Dim mappa(24) As Byte
                For k As Integer = 0 To 199
                    If Sensori(k) IsNot Nothing Then mappa(k \ 8) = mappa(k \ 8) Or CByte(1 << (k Mod 8))
                Next
                r.AddRange(mappa)
            Case "S"
                Dim s As Sensore = If(Sensori(dati(1)), New Sensore)
                r.AddRange(Testo(s.Nome, 10))
                r.AddRange(Testo(s.Unita, 5))
                r.Add(CByte((s.Tipo And 7) Or (s.Abil << 3)))
                For Each v As Single In {s.FsMin, s.FsMax, s.Soglie(0), s.Soglie(1), s.Soglie(2)}
                    r.AddRange(BitConverter.GetBytes(v))
                Next
                ' Three outputs, fault output, three weights, zone.
                r.AddRange(New Byte(7) {})
            Case "M"
                For i As Integer = 1 To dati.Length - 1
                    Dim s As Sensore = Sensori(dati(i))
                    Dim w As Integer = 0
                    If s IsNot Nothing Then
                        ' Raw sample 163.68 is FsMin and 818.4 is FsMax.
                        Dim c As Integer = CInt(163.68 + (s.Valore - s.FsMin) * 654.72 / (s.FsMax - s.FsMin))
                        w = (Stati(dati(i)) << 12) Or (s.Abil << 11) Or Math.Max(0, Math.Min(1023, c))
                    End If
                    r.Add(CByte(w And 255))
                    r.Add(CByte(w >> 8))
                Next
            Case "e"
                Dim off As Integer = dati(1) + dati(2) * 256
                For i As Integer = off To off + 9
                    If i < NUM_EVENTI AndAlso Eventi(i) IsNot Nothing Then r.AddRange(Eventi(i)) Else r.AddRange(New Byte(9) {})
                Next
            Case "F"
                Dim riga1 As String = ""
                If Sensori(Mostrato) IsNot Nothing Then
                    With Sensori(Mostrato)
                        riga1 = String.Format(CultureInfo.InvariantCulture, "{0,-10} {1,8:0.00} {2,-5} {3}", .Nome, .Valore, .Unita, NomeStato(Stati(Mostrato)))
                    End With
                End If
                r.AddRange(Testo("GAS DETECTION PANEL".PadRight(32) & Now.ToString("HH:mm:ss"), 40, " "c))
                r.AddRange(Testo(riga1, 40, " "c))
            Case "K"
                Prossimo()
            Case Else
                Return Nothing
        End Select
        Return r
    End Function

    ' Any key shows the next configured sensor.
    Private Sub Prossimo()
        For i As Integer = 1 To 200
            If Sensori((Mostrato + i) Mod 200) IsNot Nothing Then
                Mostrato = (Mostrato + i) Mod 200
                Exit For
            End If
        Next
    End Sub

    Private Function Testo(ByVal s As String, ByVal n As Integer, Optional ByVal riemp As Char = ChrW(0)) As Byte()
        Return Text.Encoding.GetEncoding(28591).GetBytes(Left(s, n).PadRight(n, riemp))
    End Function

    ''' <summary>
    ''' Re-reads the sensor file when its time stamp changes, then logs an event for each sensor
    ''' whose state has changed.
    ''' </summary>
    Private Sub Aggiorna()
        Dim d As Date = File.GetLastWriteTimeUtc(FileSensori)
        If d <> DataFile Then
            Try
                Dim nuovi(199) As Sensore
                For Each riga As String In File.ReadAllLines(FileSensori)
                    If riga.Trim() = "" OrElse riga.TrimStart().StartsWith("#") Then Continue For
                    Dim c() As String = riga.Split(";"c)
                    Dim n As New Sensore With {.Nome = c(1).Trim(), .Unita = c(2).Trim(), .Tipo = CInt(c(3)), .Abil = CInt(c(4)),
                        .FsMin = Num(c(5)), .FsMax = Num(c(6)), .Valore = Num(c(10))}
                    n.Soglie = {Num(c(7)), Num(c(8)), Num(c(9))}
                    nuovi(CInt(c(0))) = n
                Next
                Sensori = nuovi
                DataFile = d
            Catch ex As Exception
                Console.Error.WriteLine("{0}: {1}", FileSensori, ex.Message)
            End Try
        End If
        If Sensori(Mostrato) Is Nothing Then Prossimo()

        For k As Integer = 0 To 199
            Dim st As Integer = S_NORMAL
            If Sensori(k) IsNot Nothing Then st = Stato(Sensori(k))
            If st <> Stati(k) Then
                Stati(k) = st
                If Sensori(k) IsNot Nothing Then Evento(TipoEvento(st), k, Sensori(k).Valore)
            End If
        Next
    End Sub

    Private Function Num(ByVal s As String) As Single
        Return Single.Parse(s.Trim(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Off scale is a fault; type 0 (Normale) goes to alarm as the value rises, the other types
    ''' as it falls. A disabled sensor stays normal.
    ''' </summary>
    Private Function Stato(ByVal s As Sensore) As Integer
        If s.Abil = 0 Then Return S_NORMAL
        If s.Valore < s.FsMin Then Return S_FAULTUNDER
        If s.Valore > s.FsMax Then Return S_FAULTOVER
        Dim segno As Single = If(s.Tipo = 0, 1, -1)
        If s.Valore * segno >= s.Soglie(2) * segno Then Return S_ALARM
        If s.Valore * segno >= s.Soglie(1) * segno Then Return S_PREALL2
        If s.Valore * segno >= s.Soglie(0) * segno Then Return S_PREALL1
        Return S_NORMAL
    End Function

    ''' <summary>
    ''' Record of 10 bytes: w0 = type, hour &lt;&lt; 5, minutes &lt;&lt; 10; w1 = day, month &lt;&lt; 5,
    ''' two-digit year &lt;&lt; 9; sensor index; ID (rising, one byte); value as a Single.
    ''' </summary>
    Private Sub Evento(ByVal tipo As Integer, ByVal sensore As Integer, ByVal valore As Single)
        Dim d As Date = Now
        Dim w0 As Integer = tipo Or (d.Hour << 5) Or (d.Minute << 10)
        Dim w1 As Integer = d.Day Or (d.Month << 5) Or ((d.Year Mod 100) << 9)
        Dim r As New List(Of Byte) From {CByte(w0 And 255), CByte(w0 >> 8), CByte(w1 And 255), CByte(w1 >> 8), CByte(sensore), CByte((NumEventi + 1) Mod 256)}
        r.AddRange(BitConverter.GetBytes(valore))
        Eventi(NumEventi Mod NUM_EVENTI) = r.ToArray()
        NumEventi += 1
    End Sub

End Module
